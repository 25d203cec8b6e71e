#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports BaseClasses.Utils

#End Region


Namespace Controls.Show_Positions_Mobile

  #Region "Section 2: Do not modify this section."


''' <summary>
''' Lists the job openings for the position shown in PositionsRecordControl. Sort order, page index,
''' page size and pending deletions survive postbacks through view state, and are parked in session
''' between SaveControlsToSession and the next DataBind.
''' </summary>
Public Class BaseJobOpeningsTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

#Region "Section 3: You may modify this section."

  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    ' To customize the control, override this method or any other "Control_" method
    
    If Me.InSession(Me, "Order_By") Then
      ' Session holds the sort order as XML. Without it, the same default OrderBy is built here as
      ' in ResetControl and LoadViewState, so all three paths start from one sort.
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
      Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
    End If

    ' Session values are strings, so the defaults are strings too. CInt throws if a stored value
    ' is not numeric.
    Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
    Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
  End Sub

  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    
    ' The app-relative page path is written to session on every load, including postbacks.
    SaveControlsToSession_Ajax()

    ' Setup the pagination events.
    AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
    ' Handlers added in code are not kept across requests, so they are attached again on every
    ' Load.
    AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
    AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
    AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
    AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

    Dim url As String = ""
    
    url = ""

  End Sub
  
    Public Overridable Sub LoadData()
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    Try
      Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

      ' The WHERE clause will be empty when displaying all records in table.
      Dim wc As WhereClause = CreateWhereClause()
      ' RunQuery is False when no saved parent position exists. The table then shows no rows, only
      ' requested blank rows. Zero totals make BindPaginationControls disable Last and Next.
      If wc IsNot Nothing AndAlso Not wc.RunQuery Then
        ' Initialize an empty array of records
        Dim alist As New ArrayList(0)
        Me.DataSource = DirectCast(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        ' Add the new records to the datasource if specified.
        AddNewRecords()
        Me._TotalRecords = 0
        Me._TotalPages = 0
        Return
      End If

      ' Call OrderBy to determine the order to show the labels.
      Dim sortOrder As OrderBy = CreateOrderBy()

      ' Get the pagesize from the pagesize control.
      Me.GetPageSize()

      ' Call to Get the TotalPages value from where clause and the pagesize
      If Me.DisplayLastPage Then
        ' A negative _TotalRecords means the total has not been counted yet. Example: 45 records
        ' at page size 20 gives Ceiling(2.25) = 3 pages, so PageIndex becomes 2. With 0 records
        ' PageIndex becomes -1, which the next check raises to 0.
        Dim iTotalRecords As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
        Dim iTotalPages As Integer = CInt(Math.Ceiling(iTotalRecords / Me.PageSize))
        Me.PageIndex = iTotalPages - 1
      End If
      If Me.PageIndex < 0 Then
        Me.PageIndex = 0
      End If
      If Me.PageSize < 1 Then
        Me.PageSize = 1
      End If

        ' While blank rows are being added, the page is rebuilt from the existing row controls
        ' instead of the database. Unsaved edits survive this way. Each row's UIData goes into
        ' UIData at the same position as its record.
        If (Me.AddNewRecord > 0) Then
          Dim rArr As New ArrayList
          For Each rc As JobOpeningsTableControlRow In Me.GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              rArr.Add(rc.DataSource)
              UIData.Add(rc.PreservedUIData())
            End If
          Next
          Me.DataSource = DirectCast(rArr.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        Else
          ' Get the records from the database
          Me.DataSource = Me.GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
        End If
      
      ' A page past the end returns no created records, for example after deletes. In that case
      ' the last page is loaded instead. The second call cannot recurse again because
      ' DisplayLastPage is now True.
      If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
        Me.DisplayLastPage = True
        LoadData()
        Return
      End If

      ' Add the new records to the datasource if specified.
      AddNewRecords()
    Catch ex As Exception
      ' Report the error message to the end user
      Dim msg As String = ex.Message
      If ex.InnerException IsNot Nothing Then
        msg = msg & " InnerException: " & ex.InnerException.Message
      End If
      ' Only the message and the inner exception are kept. The caught exception's own stack is not
      ' carried into the new one.
      Throw New Exception(msg, ex.InnerException)
    End Try
  End Sub

  
      Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.JobOpeningsRecord()
    ' Select selected columns only.
    Dim whiteListColumns As ColumnList = New BaseClasses.Data.ColumnList()
    If whiteListColumns.Count = 0 Then
      Return BaseJobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
    Else
      Dim openingsTable As JobOpeningsTable = New JobOpeningsTable()
      openingsTable.SelectedColumns.Clear()
      openingsTable.SelectedColumns.AddRange(whiteListColumns)
      orderBy.ExpandForeignKeyColums = False
      Return CType(openingsTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize).ToArray(GetType(JobApplicationSystem.Business.JobOpeningsRecord)), JobApplicationSystem.Business.JobOpeningsRecord())
    End If
  End Function

  
      Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
    ' Select selected columns only.
    Dim whiteListColumns As ColumnList = New BaseClasses.Data.ColumnList()
    If whiteListColumns.Count = 0 Then
      Return BaseJobOpeningsTable.GetRecordCount(join, where)
    Else
      Dim openingsTable As JobOpeningsTable = New JobOpeningsTable()
      openingsTable.SelectedColumns.Clear()
      openingsTable.SelectedColumns.AddRange(whiteListColumns)
      Return CInt(openingsTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
    End If
  End Function

  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to 
    ' the values from the database record.
    ' It also sets the data for those controls which are data bound to the 
    ' table row control as a whole as opposed to one of its columns.
    
    MyBase.DataBind()

    ' Session copies are dropped once bound, because view state carries this state from here on.
    Me.ClearControlsFromSession()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Return
    End If
    
      ' Department foreign-key values for all rows are fetched in one go, before any row binds.
      Me.PreFetchForeignKeyValues()
    Me.BindPaginationControls()

    Dim rptr As Repeater = Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater")
    If rptr Is Nothing Then
      Return
    End If
    rptr.DataSource = Me.DataSource
    rptr.DataBind()

    Dim index As Integer = 0
    For Each repItem As RepeaterItem In rptr.Items
      ' Loop through all rows in the table, set its DataSource and call DataBind().
      Dim recControl As JobOpeningsTableControlRow = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
      ' Rows, DataSource and UIData are matched by position. AddNewRecords inserts into DataSource
      ' and UIData at the front together, which keeps them aligned.
      recControl.DataSource = Me.DataSource(index)
      If Me.UIData.Count > index Then
        recControl.PreviousUIData = Me.UIData(index)
      End If
      recControl.DataBind()
      ' Rows marked for deferred deletion stay bound but hidden until SaveData deletes them.
      recControl.Visible = Not Me.InDeletedRecordIds(recControl)
      index += 1
    Next
    
    Me.SetFormulaControls()
  End Sub
  
    Public Overridable Sub SetFormulaControls()
  End Sub
    Public Sub PreFetchForeignKeyValues()
    If IsNothing(Me.DataSource) Then
      Return
    End If
    
    Me.Page.PregetDfkaRecords(JobOpeningsTable.DepartmentID, Me.DataSource)
  End Sub

  
  Public Overridable Sub RegisterPostback()
  End Sub

    
  Public Overridable Function EvaluateFormula(ByVal formula As String,
                                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord,
                                              ByVal format As String, ByVal variables As IDictionary(Of String, Object),
                                              ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    ' Workaround for issue in code gen with global variables. Variables need to be cleared before they are re-added everytime - else leftover variables cause problems
    If e Is Nothing Then
      e = New FormulaEvaluator()
    End If
    ' A passed-in evaluator may still hold variables from an earlier call. Clearing them first
    ' keeps those from leaking into this formula.
    e.Variables.Clear()
    If variables IsNot Nothing Then
      For Each keyValue As KeyValuePair(Of String, Object) In variables
        e.Variables.Add(keyValue.Key, keyValue.Value)
      Next
    End If
    e.DataSource = dataSourceForEvaluate
    e.CallingControl = Me

    Dim retValue As Object = e.Evaluate(formula)

    ' A Nothing result renders as an empty string, not as an error.
    If retValue Is Nothing Then
      Return ""
    End If

    ' The format is applied only when the formula does not call Format( itself, so a value is
    ' never formatted twice. An empty formula with a format still gets formatted.
    If Not String.IsNullOrEmpty(format) Then
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return JobApplicationSystem.Data.BaseFormulaUtils.Format(retValue, format)
      End If
    End If
    Return retValue.ToString()

  End Function

  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
  End Function


  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
  End Function

  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
  End Function

  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
  End Function

  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
  End Function

  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
  End Function
  
  Public Overridable Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
  End Function

  ' Reset the control.
  Public Overridable Sub ResetControl()
    
    ' The sort is reset, then reloaded from session or the default, and paging goes back to the
    ' first page.
    Me.CurrentSortOrder.Reset()
    If Me.InSession(Me, "Order_By") Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
      Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
    End If
    
    
    Me.PageIndex = 0
  End Sub
  
  Public Overridable Sub ResetPageControl()
    Me.PageIndex = 0
  End Sub
  
  
  
  Protected Overridable Sub BindPaginationControls()
    ' Setup the pagination controls.

    ' Bind the buttons for JobOpeningsTableControl pagination.

    If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
      ' The page number is shown 1-based. "0" means there are no rows.
      Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
    Else
      Me.Pagination.CurrentPage.Text = "0"
    End If

      
    Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      
    ' A negative _TotalPages means the total is unknown, so Last stays enabled. Zero pages
    ' disables it.
    If Me._TotalPages < 0 Then
      Me.Pagination.LastPage.Enabled = True
    ElseIf Me._TotalPages = 0 Then
      Me.Pagination.LastPage.Enabled = False
    Else
      Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = TotalPages - 1)
    End If
      
    If Me._TotalPages < 0 Then
      Me.Pagination.NextPage.Enabled = True
    ElseIf Me._TotalPages = 0 Then
      Me.Pagination.NextPage.Enabled = False
    Else
      Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = TotalPages - 1)
    End If
    
    Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
  End Sub
  
  ''' <summary>
  ''' Rows marked as deleted are deleted, and visible rows are saved. Hidden rows not in
  ''' DeletedRecordIds are skipped, so a new row hidden by deferred deletion is never inserted.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Loop through all the records and save the data.
    Dim recCtl As JobOpeningsTableControlRow
    For Each recCtl In Me.GetRecordControls()
      If Me.InDeletedRecordIds(recCtl) Then
        recCtl.Delete()
      Else
        If recCtl.Visible Then
          recCtl.SaveData()
        End If
      End If
    Next
    ' Set the flag so that the the correct total number of
    ' pages are retrieved in LoadData(). Since rows could have been added/deleted.
    Me.DataChanged = True
    ' ResetData makes PreRender reload from the database. It also makes AddNewRecords drop unsaved
    ' blank rows instead of carrying them over.
    Me.ResetData = True

    ' Reset the record control IsNew flag after the data is saved.
    For Each recCtl In Me.GetRecordControls()
      recCtl.IsNewRecord = False
    Next
    ' The deletions have been carried out, so the pending list is cleared. This keeps them from
    ' being applied again.
    Me.DeletedRecordIds = Nothing
  End Sub

    
  Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
    Dim join As CompoundFilter
    join = New CompoundFilter()


    Return join
  End Function

  
  
  
  Public Overridable Function CreateOrderBy() As OrderBy
    Return Me.CurrentSortOrder
  End Function

  ''' <summary>
  ''' Limits openings to the JobPosition equal to the parent record's ID0. The parent must exist, be
  ''' created and have an ID0; otherwise RunQuery is False and nothing is queried.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    
    ' This CreateWhereClause is used for loading the data.
    JobOpeningsTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()

    Dim isRecordFound As Boolean = False
    Dim isAnyColumnAdded As Boolean = False

    Dim kv1 As New KeyValue()

    ' Add a filter so the the master-detail relationship is enforced.
    Dim positionsRecordControl1 As PositionsRecordControl = DirectCast(Utils.MiscUtils.FindControlRecursively(Me.Page, "PositionsRecordControl"), PositionsRecordControl)
    If Not IsNothing(positionsRecordControl1) AndAlso Not IsNothing(positionsRecordControl1.GetRecord()) AndAlso positionsRecordControl1.GetRecord().IsCreated AndAlso Not IsNothing(positionsRecordControl1.GetRecord().ID0) Then
      wc.iAND(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, positionsRecordControl1.GetRecord().ID0.ToString())
      kv1.AddElement(JobOpeningsTable.JobPosition.InternalName, positionsRecordControl1.GetRecord().ID0.ToString())
    Else
      wc.RunQuery = False
      Return wc
    End If    

    ' The filter key is kept in session for type-ahead requests, which have no page controls to
    ' read the parent from. There is one value per session, so the page loaded most recently sets
    ' it.
    System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause") = kv1.ToXmlString()

    Return wc
  End Function

    
  
  ''' <summary>
  ''' Rebuilds the position filter from the session key written by the other CreateWhereClause. With
  ''' no key, or a key without JobPosition, suggestions are not limited to a position.
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    ' This CreateWhereClause is used for loading list of suggestions for Auto Type-Ahead feature.
    JobOpeningsTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    Dim isRecordFound As Boolean = False
    Dim isAnyColumnAdded As Boolean = False

    Dim AppRelativeVirtualPath As String = System.Web.HttpContext.Current.Session("AppRelativeVirtualPath")

    Dim kv1 As KeyValue
    Dim masterDetailWhereClause As String = DirectCast(System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause"), String)
    If masterDetailWhereClause IsNot Nothing Then
      If KeyValue.IsXmlKey(masterDetailWhereClause) Then
        kv1 = KeyValue.XmlToKey(masterDetailWhereClause)
        If Not IsNothing(kv1) AndAlso kv1.ContainsColumn(JobOpeningsTable.JobPosition) Then
          wc.iAND(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, kv1.GetColumnValue(JobOpeningsTable.JobPosition).ToString())
        End If
      End If
    End If
    Return wc
  End Function

  ' Formats the autosuggestion 
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
    Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
  End Function

  ''' <summary>
  ''' Returns True only when a new, non-empty snippet containing the prefix is added to resultList.
  ''' Duplicates are not added. searchTextLoc is -1 when the prefix does not occur at all.
  ''' </summary>
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
    If stripHTML Then
      prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
      resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
    End If

    Dim searchTextLoc As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    Dim resultItemLocation As Integer
    Dim endResultItemLocation As Integer
    Dim truncteResult As String = ""
    Dim isFirstWordFound As Boolean = False
    Dim isFound As Boolean = False

    ' Search for the text from the beginning of the string. This is done before anything else.
    ' Get the rest of the string after the search string
    ' Get the length available in the column.
    ' If require display text from begining then set length to column length and return
    ' Else Call getSubstringWithWholeWords method.

    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchTextLoc <> 0 Then
      ' The separators string is used as regular-expression pattern text; prefixText is escaped.
      Dim autoTypeAheadWordSeparatorsExp As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      If autoTypeAheadWordSeparatorsExp.IsMatch(resultItem) Then
        searchTextLoc = CInt(autoTypeAheadWordSeparatorsExp.Match(resultItem).Index)
        isFirstWordFound = True
      End If
      If searchTextLoc >= 0 AndAlso Not resultItem.Chars(searchTextLoc).ToString().Equals(" ") Then
        Dim typeAheadWordStartsWith As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If typeAheadWordStartsWith.IsMatch(resultItem) Then
          searchTextLoc = CInt(typeAheadWordStartsWith.Match(resultItem).Index)
          isFirstWordFound = True
        End If
      End If
    End If
    ' Continues only for a match at position 0, a match at a word start, or "anywhereinstring"
    ' mode.
    If searchTextLoc = 0 Or isFirstWordFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
      If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
        ' Display from first word which starts with search string to end.
        Dim typeAheadWordStartsWith As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso typeAheadWordStartsWith.IsMatch(resultItem) Then
          searchTextLoc = CInt(typeAheadWordStartsWith.Match(resultItem).Index)
          isFirstWordFound = True
        End If
        ' Example: a 50-character item with the match at 10 and columnLength 30 leaves 40
        ' characters, more than 30. It is cut to whole words between 10 and 40.
        If Len(resultItem) - searchTextLoc <= columnLength Then
          If searchTextLoc = 0 Then
            truncteResult = resultItem
          Else
            truncteResult = resultItem.Substring(searchTextLoc)
          End If
        Else
          truncteResult = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc, searchTextLoc + columnLength)
        End If
      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
        ' Display in the middle of string
        Dim stringStartLoc As Integer = CInt(columnLength / 2)
        If Len(resultItem) <= columnLength Then
          truncteResult = resultItem
        ElseIf searchTextLoc + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - searchTextLoc < stringStartLoc Then
          ' If the resultItem is at the end of string then display the last x characters of resultItem
          truncteResult = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
        ElseIf searchTextLoc <= stringStartLoc Then
          truncteResult = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength)
        Else
          truncteResult = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc - stringStartLoc, (searchTextLoc - stringStartLoc) + columnLength, StringUtils.Direction.Both)
        End If
      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
        ' Display at the end of string
        ' Get the resultItemLocation but Dont subtract the needed chars from searchTextLoc here.  

        Dim autoTypeAheadWordSeparatorsExp As New Regex("\s", RegexOptions.IgnoreCase)
        ' The snippet ends at the first whitespace after the matched text, or at the end of the
        ' item. Example: "Senior Java Developer" with prefix "Ja" at 7 ends at 11, giving "Senior
        ' Java".
        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchTextLoc, 0), StringComparison.CurrentCultureIgnoreCase)
        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchTextLoc + 1) Else endOfMatch = searchTextLoc + 1
        If autoTypeAheadWordSeparatorsExp.IsMatch(resultItem, endOfMatch) Then
          searchTextLoc = autoTypeAheadWordSeparatorsExp.Match(resultItem, endOfMatch).Index
        Else
          searchTextLoc = resultItem.Length
        End If

        ' If the resultItemLocation is at the end of string then display to end of string
        If searchTextLoc > Len(resultItem) Then
          searchTextLoc = Len(resultItem)
        End If

        ' Now get the whole string to the left of the search string until columnLength is reached
        ' searchTextLoc... is just the left limit of where we're looking.
        If searchTextLoc <= columnLength Then
          truncteResult = resultItem.Substring(0, searchTextLoc)
        Else
          truncteResult = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc - columnLength, searchTextLoc, StringUtils.Direction.Backward)
        End If
      End If

      ' The index of the prefixText in truncteResult
      endResultItemLocation = CInt(truncteResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase))
      If endResultItemLocation < 0 Then
        Return isFound
      End If
      Dim textLineBreak1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
      resultItemLocation = -1
      ' The snippet is cut at the first line break after the match.
      If textLineBreak1.IsMatch(truncteResult, endResultItemLocation) Then
        resultItemLocation = CInt(textLineBreak1.Match(truncteResult, endResultItemLocation).Index)
      End If
      If resultItemLocation > -1 Then
        truncteResult = truncteResult.Substring(0, resultItemLocation)
      End If

      ' A right-to-left search from the match finds the last line break before it, and only the
      ' text after that break is kept. The result is the single line holding the match. The cut
      ' above happened after the match, so endResultItemLocation is still valid here.
      Dim textLineBreak2 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
      resultItemLocation = -1
      If textLineBreak2.IsMatch(truncteResult, endResultItemLocation) Then
        resultItemLocation = CInt(textLineBreak2.Match(truncteResult, endResultItemLocation).Index)
      End If
      If resultItemLocation > -1 Then
        truncteResult = truncteResult.Substring(resultItemLocation + textLineBreak2.Match(truncteResult, endResultItemLocation).Length)
      End If

      If (Not String.IsNullOrEmpty(truncteResult)) AndAlso (Not resultList.Contains(truncteResult)) Then
        resultList.Add(truncteResult)
        isFound = True
      End If
    End If

    Return isFound
  End Function

  ' Get the pagesize from the pagesize control.
  Protected Overridable Sub GetPageSize()
    
  End Sub
  
  
  
  
  ' Create an empty record for each item in the DataSource and add
  ' it to the datasource and UIData.
  Protected Overridable Sub AddNewRecords()

    ' Unsaved blank rows from the previous request are carried over unless ResetData is set.
    Dim newRecordList As ArrayList = New ArrayList()
    Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()
    
    ' Loop though all the record controls and if the record control
    ' does not have a unique record id set, then create a record
    ' and add to the list.
    If Not Me.ResetData Then

      Dim rptr As Repeater = Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater")
      If rptr Is Nothing Then
        Return
      End If

      ' Ignore the rows in deleted rows collection.
      Dim rc As JobOpeningsTableControlRow
      For Each repItem As RepeaterItem In rptr.Items
        rc = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
        
        If rc.Visible AndAlso rc.IsNewRecord Then
          Dim rec As JobOpeningsRecord = New JobOpeningsRecord()
          ' Only non-empty fields are parsed. A parse error reaches LoadData's handler.
          If rc.DepartmentID.Text <> "" Then
            rec.Parse(rc.DepartmentID.Text, JobOpeningsTable.DepartmentID)
          End If
          If rc.ExpirationDate.Text <> "" Then
            rec.Parse(rc.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
          End If
          If rc.OpenDate.Text <> "" Then
            rec.Parse(rc.OpenDate.Text, JobOpeningsTable.OpenDate)
          End If
          newUIDataList.Add(rc.PreservedUIData())
          newRecordList.Add(rec)
        End If
      Next
    End If
    ' Add the requested number of new empty records.
    Dim index As Integer = 0
    ' Requested blank rows go to the front, ahead of the carried-over rows. Resetting AddNewRecord
    ' means each request adds them only once.
    For index = 1 To Me.AddNewRecord
      newRecordList.Insert(0, New JobOpeningsRecord())
      newUIDataList.Insert(0, New Hashtable())
    Next
    Me.AddNewRecord = 0

    ' Finally, add any new records to the DataSource.
    If newRecordList.Count > 0 Then
      Dim finalList As ArrayList = New ArrayList(Me.DataSource)
      finalList.InsertRange(0, newRecordList)

      Me.DataSource = DirectCast(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End If

    ' Add the existing UI data
    If newUIDataList.Count > 0 Then
      Me.UIData.InsertRange(0, newUIDataList)
    End If
  End Sub

  Public Sub AddToDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow)
    ' New rows have no stored id, so they never enter the list. Deferred deletion only hides them.
    If rec.IsNewRecord Then
      Return
    End If

    If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
      Me.DeletedRecordIds &= ","
    End If

    ' The list looks like "[3],[17]". The brackets stop "[1]" from matching inside "[11]".
    Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
  End Sub

  Protected Overridable Function InDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow) As Boolean
    If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
      Return False
    End If

    Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
  End Function

#End Region


#Region "Section 4: Do not modify this section."


  
  Public Property DeletedRecordIds() As String
    Get
      Return Me._DeletedRecordIds
    End Get
    Set(ByVal value As String)
      Me._DeletedRecordIds = value
    End Set
  End Property
  Private _DeletedRecordIds As String


  ''' <summary>
  ''' Data is loaded here so that the view state saved afterwards reflects it. Errors become a
  ''' script alert instead of an exception, and the transaction is ended in every case.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' PreRender stage occurs before we save control data to the view state. So we need to actually load data in this stage
    ' before that happens. Also this makes the best use of Ajax stages. So perform the
    ' Load of the data here. 

    Try
      ' Start a new database transaction.
      DbUtils.StartTransaction()

      
      RegisterPostback()
      ' Load this table's data if data needs to be loaded.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Load Data from the database
        Me.LoadData()

        ' Bind the data with the associated UI Control.
        Me.DataBind()
      End If
    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction()
    End Try

  End Sub
  
#End Region

#Region "Section 5: Do not modify this section."

  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' Save filter controls to values to session.

    
    If Me.CurrentSortOrder IsNot Nothing Then
      Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If
    Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
    Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
    Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
  End Sub
  
  Protected Sub SaveControlsToSession_Ajax()
    System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
  End Sub
  

  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    
    Me.RemoveFromSession(Me, "Order_By")
    Me.RemoveFromSession(Me, "Page_Index")
    Me.RemoveFromSession(Me, "Page_Size")
    
    Me.RemoveFromSession(Me, "DeletedRecordIds")
    
  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim orderByStr As String = CType(ViewState("JobOpeningsTableControl_OrderBy"), String)
    
    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
      Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
    End If
    
    Dim pageIndexText As String
    Dim pageIndexIsIniFiniteMobile As Control = Me.FindControl("Pagination")
    Dim pageIndexIniFiniteMobileFlag As String = ""
    ' The "_Summary" text box inside Pagination selects the pagination mode.
    If pageIndexIsIniFiniteMobile IsNot Nothing Then
        Dim pageIndexIniFiniteMobile As Control = pageIndexIsIniFiniteMobile.FindControl("_Summary")
        If pageIndexIniFiniteMobile IsNot Nothing Then
            If DirectCast(pageIndexIniFiniteMobile, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                pageIndexIniFiniteMobileFlag = "Infinite Pagination"
            End If
            If DirectCast(pageIndexIniFiniteMobile, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                pageIndexIniFiniteMobileFlag = "Infinite Pagination Mobile"
            End If

        End If
    End If
    ' In "Infinite Pagination" mode the page index is not restored from view state. In "Infinite
    ' Pagination Mobile" mode it restarts at 0 unless the query string contains "InfiIframe".
    If (Not pageIndexIniFiniteMobileFlag.Equals("Infinite Pagination")) Then
        If ((Not Me.Page.ClientQueryString.Contains("InfiIframe")) AndAlso (pageIndexIniFiniteMobileFlag.Equals("Infinite Pagination Mobile"))) Then
            Me.ViewState("Page_Index") = 0
        End If
        ' SaveViewState stores an Integer, and CType turns it into a String here.
        pageIndexText = CType(ViewState("Page_Index"), String)
        If pageIndexText IsNot Nothing Then
            Me.PageIndex = CType(pageIndexText, Integer)
        End If
    End If
    Dim pageSizeText As String
    pageSizeText = CType(ViewState("Page_Size"), String)
    If pageSizeText IsNot Nothing Then
      Me.PageSize = CType(pageSizeText, Integer)
    End If

    
    DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    
  End Sub

  Protected Overrides Function SaveViewState() As Object
    If Me.CurrentSortOrder IsNot Nothing Then
      ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If
    ViewState("Page_Index") = Me.PageIndex
    ViewState("Page_Size") = Me.PageSize
    
    ViewState("DeletedRecordIds") = Me.DeletedRecordIds
    
    Return MyBase.SaveViewState()
  End Function

#End Region

#Region "Section 6: Do not modify this section."

    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' "Go to the first page" control code to perform the bound function if any:

    Try
      ' Set the current page number to first page
      Me.PageIndex = 0
      ' Set the flag so that the the correct total number of
      ' pages are retrieved in LoadData(). Since rows could have been added/deleted.
      Me.DataChanged = True
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.ErrorOnPage = True
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Perform clean-up code in all cases.
    End Try
    
  End Sub
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' "Go to the last page" control code to perform the bound function if any:

    Try
      ' Set a flag indicating that the last page should be displayed when data is loaded
      ' This flag is checked in LoadData method.
      Me.DisplayLastPage = True

      ' Set the flag so that the the correct total number of
      ' pages are retrieved in LoadData(). Since rows could have been added/deleted.
      Me.DataChanged = True
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.ErrorOnPage = True
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Perform clean-up code in all cases.
    End Try
    
  End Sub
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' "Go to the next page" control code to perform the bound function if any:

    Try
      ' Increment the current page number by one to navigate to
      ' the next page
      Me.PageIndex += 1

      ' Set the flag so that the the correct total number of
      ' pages are retrieved in LoadData(). Since rows could have been added/deleted.
      Me.DataChanged = True
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.ErrorOnPage = True
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Perform clean-up code in all cases.
    End Try
  End Sub
    ''' <summary>
    ''' Despite its name, this handler jumps to the page typed in the current-page box. A
    ''' non-numeric entry raises an alert, and ErrorOnPage then stops the reload. An index below
    ''' zero is raised to 0 in LoadData. One past the end is caught by the last-page reload there.
    ''' </summary>
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    ' "Set the pagination size" control code to perform the bound function if any:

    Try
      Me.DataChanged = True
      ' Go to the page number entered in the current page box.
      Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.ErrorOnPage = True
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Perform clean-up code in all cases.
    End Try
  End Sub
  
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' "Go to the previous page" control code to perform the bound function if any:

    Try
      ' Decrement the current page number by one to navigate
      ' to the previous page.
      If Me.PageIndex > 0 Then
        Me.PageIndex -= 1
        ' Set the flag so that the the correct total number of
        ' pages are retrieved in LoadData(). Since rows could have been added/deleted.
        Me.DataChanged = True
      End If
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.ErrorOnPage = True
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Perform clean-up code in all cases.
    End Try

  End Sub
  
  
#End Region

#Region "Section 7: You may modify this section."


''' <summary>
''' Setting the total also recomputes TotalPages when PageSize is positive. Example: 41 records at
''' page size 20 gives 3 pages.
''' </summary>
Public Property TotalRecords() As Integer
    Get
        If (Me._TotalRecords < 0) Then
            'costly to do an additional Query Execution than calling the Database
            Me._TotalRecords = JobOpeningsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
        End If
        Return Me._TotalRecords
    End Get
    Set(ByVal Value As Integer)
        If Me.PageSize > 0 Then
            Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
        End If
        Me._TotalRecords = Value
    End Set
End Property

  
  
  
  Public Property TotalPages() As Integer
    Get
      
      ' The count is run only while the total is unknown (negative). After that the cached value
      ' is returned.
      If Me._TotalPages < 0 Then
        'costly to do an additional Query Execution than calling the Database
        Me.TotalPages = CInt(Math.Ceiling(TotalRecords / Me.PageSize))
      End If
      Return Me._TotalPages
    End Get
    Set(ByVal Value As Integer)
      Me._TotalPages = Value
    End Set
  End Property

    
  
  Public Property DisplayLastPage() As Boolean
    Get
      Return Me._DisplayLastPage
    End Get
    Set(ByVal Value As Boolean)
      Me._DisplayLastPage = Value
    End Set
  End Property

    
  
  Protected _TotalRecords As Integer = -1      
  Protected _TotalPages As Integer = -1
  
  Protected _DisplayLastPage As Boolean
  

  ' Sort Order for the underlying formset of records
  Public Property CurrentSortOrder() As OrderBy
    Get
      Return Me._CurrentSortOrder
    End Get
    Set(ByVal Value As OrderBy)
      Me._CurrentSortOrder = Value
    End Set
  End Property
  Private _CurrentSortOrder As OrderBy = Nothing

  Public Overloads Property DataSource() As JobOpeningsRecord()
    Get
      Return CType(Me._DataSource, JobOpeningsRecord())
    End Get
    Set(ByVal Value As JobOpeningsRecord())
      Me._DataSource = Value
    End Set
  End Property


    
  Public ReadOnly Property Pagination() As IPaginationMobile
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationMobile)
    End Get
  End Property
  

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function


  Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then
      ' URL expressions use the first selected row. A URL containing "{" with no row selected
      ' throws the localized "no record selected" error.
      Dim recCtl As JobApplicationSystem.UI.Controls.Show_Positions_Mobile.JobOpeningsTableControlRow = GetSelectedRecordControl()
      Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
      
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      
      If recCtl IsNot Nothing Then
        rec = recCtl.GetRecord()
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End If
    Return url
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then
      Dim recCtl As JobApplicationSystem.UI.Controls.Show_Positions_Mobile.JobOpeningsTableControlRow = GetSelectedRecordControl()
      Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
      
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      
      If recCtl IsNot Nothing Then
        rec = recCtl.GetRecord()
      End If
      If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End If
    Return url
  End Function


  
  
  ''' <summary>
  ''' The index counts every row control, hidden rows included.
  ''' </summary>
  Public Overridable Function GetSelectedRecordIndex() As Integer
    Dim counter As Integer = 0
    Dim recControl As JobOpeningsTableControlRow
    For Each recControl In Me.GetRecordControls()
      If recControl.SelectRow1.Checked Then
          Return counter
      End If
      counter += 1
    Next
    Return -1
  End Function


  Public Overridable Function GetSelectedRecordControl() As JobOpeningsTableControlRow
    Dim selectedList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
    If selectedList.Length = 0 Then
      Return Nothing
    End If
    Return selectedList(0)

  End Function

  
  Public Overridable Function GetSelectedRecordControls() As JobOpeningsTableControlRow()
  
    Dim recList As ArrayList = New ArrayList(25)
    Dim recControl As JobOpeningsTableControlRow
    For Each recControl In Me.GetRecordControls()
      If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
        recList.Add(recControl)
      End If
    Next
    Return DirectCast(recList.ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())
  End Function

  ''' <summary>
  ''' Deferred deletion hides and unchecks the rows, so they are no longer picked up as selected.
  ''' Saved rows are also listed for SaveData. Immediate deletion deletes each row now and forces a
  ''' reload.
  ''' </summary>
  Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    Dim recList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
    If recList.Length = 0 Then
        ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      
    End If
    Dim recCtl As JobOpeningsTableControlRow
    For Each recCtl In recList
      If deferDeletion Then
        If Not recCtl.IsNewRecord Then
          
          Me.AddToDeletedRecordIds(recCtl)
          
        End If
        recCtl.Visible = False
    
        recCtl.SelectRow1.Checked = False
      
      Else
      
        recCtl.Delete()

        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database. This happens in PreRender event
        ' based on the current sort, search and filter criteria.
        Me.DataChanged = True
        Me.ResetData = True
      
      End If
    Next
  End Sub

    
  Public Overridable Function GetRecordControls() As JobOpeningsTableControlRow()
    Dim recList As System.Collections.Generic.List(Of JobOpeningsTableControlRow) = New System.Collections.Generic.List(Of JobOpeningsTableControlRow)

    Dim recControl As JobOpeningsTableControlRow
    Dim recCtlList() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
    For Each recControl In recCtlList
      recList.Add(DirectCast(recControl, JobOpeningsTableControlRow))
    Next
    Return recList.ToArray()
  End Function


  ' Access to the Page object in the ASPX file, which is of type
  ' "BaseApplicationPage".
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return DirectCast(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

  End Class

#End Region

End Namespace
