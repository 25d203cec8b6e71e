#Region "Imports statements"

Imports BaseClasses.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

    
Namespace Controls.Show_Departments_Mobile

Public Class BaseJobOpeningsTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#Region "Inner Classes"


#End Region

#Region "Event Handlers"
        
        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
            ' Setup the filter and search events.

            If (Me.InSession(Me, "Order_By")) Then 
              ' Init runs before LoadViewState, so on a postback these session or default values
              ' are overridden by view state.
              Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
              Me.CurrentSortOrder = New OrderBy(true, false)
            End If
            ' The defaults are 20 rows per page, starting at the first page.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
          SaveControlsToSession_Ajax()

          ' Setup the pagination events.
          
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        
        End Sub

#End Region

  
#Region "Helper Properties"
        
Public Overridable Sub LoadData()
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    Try
        Dim jc As BaseFilter = CreateCompoundJoinFilter ()

        ' The WHERE clause will be empty when displaying all records in table.
        Dim wc As WhereClause = CreateWhereClause()
        
        ' The totals are set to 0 rather than left at -1, so TotalRecords and TotalPages do not
        ' run a count query for a query that was never meant to run.
        If wc IsNot Nothing AndAlso Not wc.RunQuery Then
            ' Initialize an empty array of records
            Dim alist As New ArrayList(0)
            Me.DataSource = DirectCast(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
            
            ' Add records to the list if needed.
            Me.AddNewRecords()
            
            ' Set the TotalRecords property to the number of records found.
            _TotalRecords = 0			
            ' Set the total number of pages.
            _TotalPages = 0
            
            Return
        End If

        ' Compose the ORDER BY clause.
        Dim ob As OrderBy = CreateOrderBy()
        
        ' Remember that in order to set the DataSource property, a LOT of records get INSTANTIATED
        ' as records, whether they are displayed or not.  If your table has a lot of records, then
        ' your "default where clause" SHOULD reflect that.  DO NOT USE THIS EVENT TO HOLD THE WHERE CLAUSE,
        ' or you will be INSTANTIATING A LOT OF RECORDS AS RECORDS, and LOTS OF RECORDs WILL BE ACTIVATED,
        ' WHICH WILL SLOW THINGS DOWN!!  Try to give the user a WHERE clause option as early as possible
        ' (i.e in the FilterWhereClause event) to help the user refine the where clause and reduce the records
        ' instantiated to only those that the user will actually use.
        Me.GetPageSize()
        
        Dim recordCount As Integer
        Dim pageCount As Integer
        
        ' An already known _TotalRecords is reused. Otherwise a separate count query runs before
        ' the page query.
        If (Me.DisplayLastPage) Then
          ' We want to display the last page of data.  We don't know how many pages of data we have until
          ' we know how many total records satisfy the WHERE clause of this query.  We'll run a query
          ' to get the count.  Yes, this will result in 2 DB queries being run for this data.
          
          recordCount = If(_TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter (), CreateWhereClause()), _TotalRecords)
          ' VB's "/" divides as Double here, so a partial page counts as a whole one. For example,
          ' 45 records at 20 per page gives Ceiling(2.25) = 3 pages and PageIndex 2. Zero records
          ' gives PageIndex -1, which the clamp below turns into 0.
          pageCount = CInt(Math.Ceiling(recordCount / Me.PageSize))
          Me.PageIndex = pageCount - 1
        End If

        ' Page index and size are clamped after the last-page step, before any rows are fetched.
        If (Me.PageIndex < 0) Then
          Me.PageIndex = 0
        End If

        If (Me.PageSize < 1) Then
          Me.PageSize = 1
        End If

      ' Retrieve the records and set the table DataSource property to the records.
      
  If(Me.AddNewRecord > 0) Then
      ' NOTE: AddNewRecord property adds a specified number of records to the table
      ' You can set the AddNewRecord property from the Properties' of the
      ' table in the Web Layout Designer, or programmatically.

      ' Get the records, including only those previously loaded.
      
      Dim allList As ArrayList = New ArrayList()
      Dim ctl As JobOpeningsTableControlRow
      ' While blank rows are being added, the existing rows are rebuilt from their own controls
      ' instead of being queried again. This keeps the user's unsaved edits. New rows are skipped
      ' here because AddNewRecords re-adds them.
      For Each ctl In Me.GetRecordControls()
      
          If (Not ctl.IsNewRecord) Then
          
              ctl.DataSource = ctl.GetRecord()
              ctl.GetUIData()
              allList.Add(ctl.DataSource)
              ' The entry is appended in the same order as allList, so UIData(i) matches
              ' DataSource(i).
              Me.UIData.Add(ctl.PreservedUIData())
          End If
      
      Next ctl
      
      Me.DataSource = DirectCast(allList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
	  
    Else
      ' Set the DataSource to the appropriate values.  Note that "LoadData" is called from within the getter.
      
        Me.DataSource = GetRecords(jc, wc, ob, Me.PageIndex, Me.PageSize)
    End If


      ' An empty page while not already showing the last page means the rows on this page were
      ' deleted, or the page index ran past the end. Reloading with DisplayLastPage set jumps to
      ' the last page that still has data. The second call cannot recurse again, because
      ' DisplayLastPage is then True. For example, with 41 records and a page size of 20, deleting
      ' the single record on page index 2 leaves 40 records, so the reload lands on index 1.
      If (DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage) Then
        ' The record just got deleted.
        Me.DisplayLastPage = true
        LoadData
        Return
      End If

      ' Add records to the list if needed. Make sure to add new records every time.
      AddNewRecords()

    Catch ex as Exception
      ' The new exception wraps ex.InnerException, not ex. The message carries both texts, and the
      ' inner chain starts one level below ex.
      Dim exMessage As String = ex.Message
      If ex.InnerException IsNot Nothing Then
          exMessage = exMessage & " InnerException: " & ex.InnerException.Message
      End If
      Throw New Exception(exMessage, ex.InnerException)
    End Try
End Sub

Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()

      Dim recordList As ArrayList
      Dim cols As ColumnList = New ColumnList()

      ' Retrieve the list of records.
      If (cols.Count = 0) Then
      
        Return BaseJobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        
      Else
        Dim tbl As JobOpeningsTable = New JobOpeningsTable()
        tbl.SelectedColumns.Clear()
        tbl.SelectedColumns.AddRange(cols)
        orderBy.ExpandForeignKeyColums = false
        recordList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        
      End If


      Return DirectCast(recordList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
      Dim recordCount As Integer
      Dim cols As ColumnList = New ColumnList()

      ' Retrieve the list of records.
      If (cols.Count = 0) Then
      
        recordCount = BaseJobOpeningsTable.GetRecordCount(join, where)
        
      Else
        Dim tbl As JobOpeningsTable = New JobOpeningsTable()
        tbl.SelectedColumns.Clear()
        tbl.SelectedColumns.AddRange(cols)
        
        recordCount = CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        
      End If

      Return recordCount
    End Function

Public Overrides Sub DataBind()
	      ' The DataBind method binds the user interface controls to
      ' the values from the database record for each row in the table.  To do this, it calls the
      ' DataBind for each of the rows.  The DataBind method also sets the data for the pagination control.

      ' Let's make sure that our DataSource is valid.
      MyBase.DataBind()

      ' After binding, the session copies of sort, page and deletion state are removed. Later
      ' requests use view state or the defaults in Control_Init.
      Me.ClearControlsFromSession()

      ' Make sure that the DataSource is initialized.
      If (Me.DataSource Is Nothing) Then
        Return
      End If
      
      PreFetchForeignKeyValues()
      
      ' Setup the pagination controls.
      BindPaginationControls()

      Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If rep Is Nothing Then
        Return
      End If
      rep.DataSource = Me.DataSource
      rep.DataBind()

        Dim i As Integer = 0
			For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
			
		        ' Loop through all rows in the table, set its DataSource and call DataBind().
		        Dim recControl As JobOpeningsTableControlRow = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
		
		        ' Repeater items and DataSource entries correspond by index. A row gets UIData
		        ' only when an entry exists at its position.
		        recControl.DataSource = Me.DataSource(i)
				If (UIData.Count > i) Then
					recControl.PreviousUIData = UIData(i)
				End If
		        recControl.DataBind()
				' Rows pending a deferred delete stay in the repeater but are hidden until
				' SaveData deletes them.
				recControl.Visible = not InDeletedRecordIds(recControl) 
				
		        i += 1
    		Next

      ' Call the Set methods for each controls on the panel
      SetFormulaControls()

    End Sub
	
Public Overridable Sub SetFormulaControls()

    End Sub
    
Public Sub PreFetchForeignKeyValues()
    If IsNothing(Me.DataSource)  Then
        Return
    End If
    
        ' Display values for JobPosition are fetched for all rows in one call before the rows
        ' bind.
        Me.Page.PregetDfkaRecords(JobOpeningsTable.JobPosition, Me.DataSource)
		  
End Sub
    
    
Public Overridable Sub RegisterPostback()
    
    End Sub

  
Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , ByVal format As String _
        , ByVal variables As IDictionary(Of String, Object) _
        , ByVal includeDS As Boolean _
        , ByVal e As FormulaEvaluator) As String

        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        
        ' Clear the Variables
        e.Variables.Clear()

        ' Add Variables
        Dim result As Object
        If Not variables Is Nothing Then
            For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If

        ' Setup the evaluator.
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        ' Evaluate the formula.
        result = e.Evaluate(formula)
        ' A null result is shown as an empty string and is never formatted.
        If result Is Nothing Then
            Return ""
        ElseIf (Not String.IsNullOrEmpty(format)) Then
            ' Apply the format string.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
        Return result.ToString()
    End Function

Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , ByVal format As String _
        , ByVal variables As IDictionary(Of String, Object) _
        , ByVal includeDS As Boolean) As String
        
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , ByVal format As String _
        , ByVal variables As IDictionary(Of String, Object)) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , ByVal variables As IDictionary(Of String, Object) _
        , ByVal e As FormulaEvaluator) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String _
        , ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
  
Public Overridable Sub ResetControl()

    ' Reset the sort criteria
    Me.CurrentSortOrder.Reset()
    
        If (Me.InSession(Me, "Order_By")) Then 
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
          Me.CurrentSortOrder = New OrderBy(true, false)
        End If
        
    ' Reset the current page index
    Me.PageIndex = 0
    
  End Sub

    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub
	
Protected Overridable Sub BindPaginationControls()

    ' Setup the pagination controls.

    ' Bind the buttons for JobOpeningsTableControl pagination.

    
    ' Account for the fact that data has been deleted (before repaginating the control)
    
    If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
    
      Me.Pagination.CurrentPage.Text = ((Me.PageIndex) + 1).ToString()
      
    Else
    
      ' "0" is shown when the page holds no records, for example after its last record was
      ' deleted.
      Me.Pagination.CurrentPage.Text = "0"
      
    End If
    Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      ' A negative _TotalPages means the count has not been taken yet. Last and Next then stay
      ' enabled rather than running a count query.
      If (_TotalPages < 0) Then
        Me.Pagination.LastPage.Enabled = true
      ElseIf ((_TotalPages) = 0) Then
        Me.Pagination.LastPage.Enabled = False
      Else
        Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If
    If (_TotalPages < 0) Then
        Me.Pagination.NextPage.Enabled = true
    ElseIf ((_TotalPages) = 0) Then
        Me.Pagination.NextPage.Enabled = false
    Else
        Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    End If
    Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

  End Sub
	
Public Overridable Sub SaveData()

    ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
    ' that fields that are not displayed are also properly initialized.
    
    ' 2. Validate the data.  (Put in custom validation code in Validate() function in Row Control).
    ' 3. Set the values in the record with data from UI controls (Set methods in Row Control).
    ' 4. Save in the database.
    ' We should not save the record if the data did not change.  This
    ' will save a database hit and avoid triggering any database triggers.
    
    ' Save JobOpeningsRecord record.
    Dim recCtl As JobOpeningsTableControlRow
    For Each recCtl In Me.GetRecordControls()
        ' Rows marked for deferred deletion are deleted even though they are hidden. Other hidden
        ' rows, such as new rows removed by a deferred delete, are neither saved nor deleted.
        If Me.InDeletedRecordIds(recCtl) Then
           recCtl.Delete()
        ElseIf recCtl.Visible Then
           recCtl.SaveData()
        End If
        
    Next

    ' Tell the page that data changed: refresh data.
    Me.DataChanged = true
    ' ResetData makes PreRender reload the rows from the database, and makes AddNewRecords discard
    ' the pending new rows.
    Me.ResetData = true

    ' Reset the IsNewRecord flag for each record in the table
    Dim recCtl1 As JobOpeningsTableControlRow
    For Each recCtl1 In Me.GetRecordControls()
        recCtl1.IsNewRecord = False
    Next
    ' The pending deletions have been applied, so the list is cleared. Otherwise the same ids
    ' would be deleted again on the next save.
    Me.DeletedRecordIds = Nothing
    
End Sub
	
Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
    Dim compoundFilter As New CompoundFilter

    Return compoundFilter
  End Function

Public Overridable Function CreateOrderBy() As OrderBy
    Return Me.CurrentSortOrder
  End Function
	
''' <summary>
''' Rows are limited to the department shown by DepartmentsRecordControl on the same page. Without a
''' created department record that has an ID0, RunQuery is False and LoadData shows an empty table
''' without querying.
''' </summary>
Public Overridable Function CreateWhereClause() As WhereClause
        ' This CreateWhereClause is used for loading the data.
        JobOpeningsTable.Instance.InnerFilter = Nothing
        Dim whereClause As WhereClause = New WhereClause()
        
        Dim isPopulated As Boolean = False
        Dim isPrePopulated As Boolean = False
        Dim preDefinedWhereFilter As New KeyValue()
        
        Dim ctlDepartments As DepartmentsRecordControl
        ctlDepartments = CType(MiscUtils.FindControlRecursively(Page, "DepartmentsRecordControl"), DepartmentsRecordControl)
        If Not IsNothing(ctlDepartments) AndAlso Not IsNothing(ctlDepartments.GetRecord) AndAlso ctlDepartments.GetRecord.IsCreated _
                AndAlso Not IsNothing(ctlDepartments.GetRecord.ID0) Then
            whereClause.iAND(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, ctlDepartments.GetRecord.ID0.ToString)
            preDefinedWhereFilter.AddElement(JobOpeningsTable.DepartmentID.InternalName, ctlDepartments.GetRecord.ID0.ToString)
        Else
            whereClause.RunQuery = False
            Return whereClause
        End If

        ' The department filter is stored as XML under a fixed session key. The type-ahead
        ' overload of CreateWhereClause reads it back from there, because it runs without this
        ' page's controls.
        HttpContext.Current.Session("JobOpeningsTableControlWhereClause") = preDefinedWhereFilter.ToXmlString
         
        Return whereClause
        
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
                ' This CreateWhereClause is used for loading the list of suggestions for Auto-Type-Ahead feature.
        ' This is an performance enhanced function that only searches on the columns for which has Auto-Type-Ahed enabled.
        JobOpeningsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim isPopulated As Boolean = False
        Dim isPrePopulated As Boolean = False
        Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
	    Dim filterWhereClause As String = Nothing

	    filterWhereClause = DirectCast(HttpContext.Current.Session("JobOpeningsTableControlWhereClause"), String)
    	
        ' If LoadData has not stored the session key yet, no department condition is added and the
        ' suggestions are not limited to one department.
        If Not (filterWhereClause Is Nothing) Then
			If KeyValue.IsXmlKey(filterWhereClause) Then
                Dim kv As KeyValue = KeyValue.XmlToKey(filterWhereClause)
                If Not IsNothing(kv) AndAlso kv.ContainsColumn(JobOpeningsTable.DepartmentID) Then
                    wc.iAND(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValue(JobOpeningsTable.DepartmentID).ToString())
                End If

			End If
        End If    	
        
        Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        If stripHTML Then
            prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Find the Position of prefixText in the resultItem.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

        ' Initialize variables used.
        Dim substringMatchFound As Boolean
        Dim formattedResultItem As String = ""
        Dim isRegExMatchFound As Boolean = False
        substringMatchFound = False

        ' AutoTypeAheadWordSeparators is used as a regex fragment placed directly in front of the
        ' prefix.
        If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
            ' Find a (space or configured character) followed by word starts with (case independent) prefix text. 
            Dim regex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex.IsMatch(resultItem) Then
                index = regex.Match(resultItem).Index
                isRegExMatchFound = True
            End If
            If (index >= 0 AndAlso Not resultItem.Chars(index).ToString = " ") Then
                ' Find last separator character followed by non-empty string followed by search string 
                Dim defaultregex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If defaultregex.IsMatch(resultItem) Then
                    index = defaultregex.Match(resultItem).Index
                    isRegExMatchFound = True
                End If
            End If
        End If

        ' Formatting continues for a match at the start, for a word-start match found by the
        ' regex, or for any position in "anywhereinstring" mode. A match at index -1 counts only
        ' in that last mode.
        If index = 0 Or isRegExMatchFound Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' isRegExMatchFound is true:
            ' Substring found act as if index = 0 (beginning of string)
            '***************************************
            ' Substring found at the beginning of the string , display the string. 
            ' The following if- else statements work on Display string option for Auto-Type-Ahead. 
            ' Similar logic as above code for 'substring found at the beginning of string' can go in else if statements customized
            ' as per requirement 
            ' Basic logic for other Display string options:
            'If substring found  AND string is bigger than column length Then Trim the string to fit the column length
            'If substring found (not at the beginning) AND string is bigger than column length Then 
            'Display the string in such a way that the string fit the column length as well as display the string in the middle

            If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' Check if either search is set to "String Anywhere" or cursor is at the end (CaseEnd=-2) for Display option.
                ' Start the string at the Matching point and proceed forward (In both Column matching cases)
                ' Check if there is a separator character located earlier in the sentence (before prefix text).
                Dim defaultregex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso defaultregex.IsMatch(resultItem) Then
                    index = defaultregex.Match(resultItem).Index
                    isRegExMatchFound = True
                End If

                ' The rest of the item from the match fits in the column. For example, length 30,
                ' index 12 and columnLength 20 leave 18 characters, so Substring(12) is shown
                ' unchanged.
                If Len(resultItem) - index <= columnLength Then
                    ' Start at the first non-word/space character occuring before the prefixText within a limit of one 
                    ' word and column length.

                    If index = 0 Then
                        formattedResultItem = resultItem
                    Else
                        formattedResultItem = resultItem.Substring(index)
                    End If
                Else
                    formattedResultItem = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, Utils.StringUtils.Direction.Forward)
                End If

            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Case Center
                ' Check if either search is set to "String Anywhere" or cursor is at the middle for Display option.
                Dim center As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    formattedResultItem = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - index) < center Then
                    ' Start at the end and adjust for the whole word.
                    formattedResultItem = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                ElseIf index <= center Then
                    formattedResultItem = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                Else
                    formattedResultItem = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - center, index - center + columnLength, Utils.StringUtils.Direction.Both)
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' Case End
                ' Find the end of word occuring after the prefix text.
                ' Keep on adding words until the total words length less than the columnLength.
                Dim regexEnd As New Regex("\s", RegexOptions.IgnoreCase)
                ' The window is extended to the end of the word that holds the match, or to the
                ' end of the item when no whitespace follows.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If regexEnd.IsMatch(resultItem, endOfMatch) Then
                    index = regexEnd.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then ' Just safeguarding code.
                    index = Len(resultItem)
                End If
                ' For example, with the word ending at index 15 and columnLength 20, the first 15
                ' characters are shown. At index 35, the window covers characters 15 to 35,
                ' adjusted backward to whole words.
                If index <= columnLength Then
                    formattedResultItem = resultItem.Substring(0, index)
                Else
                    formattedResultItem = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, Utils.StringUtils.Direction.Backward)
                End If
            End If

            Dim prefixTextIndex As Integer
            prefixTextIndex = formattedResultItem.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

            ' Trimming to whole words can cut the prefix away. Such an item is not offered as a
            ' suggestion.
            If prefixTextIndex < 0 Then
                ' SubString doesnt contain the prefixText
                'since sometimes break relation exists between the prefix text and sub strings
                Return False
            End If

            ' Check if a newline character occurs before the suggestion; if so, we break on the newline.
            Dim regexStart As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)

            Dim newLinePosition As Integer
            newLinePosition = -1
            ' The item is cut at the first line break after the match, so a suggestion never spans
            ' lines.
            If regexStart.IsMatch(formattedResultItem, prefixTextIndex) Then
                newLinePosition = regexStart.Match(formattedResultItem, prefixTextIndex).Index
            End If

            ' If a newline exists, trim the formattedResultItem.
            If newLinePosition > -1 Then
                formattedResultItem = formattedResultItem.Substring(0, newLinePosition)
            End If

            Dim regexEnd1 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

            Dim newLinePositionLeft As Integer
            newLinePositionLeft = -1
            ' RightToLeft searches leftward from the match, and the text before the last line
            ' break in front of it is dropped. prefixTextIndex is still valid here, because the
            ' previous trim only removed text after it.
            If regexEnd1.IsMatch(formattedResultItem, prefixTextIndex) Then
                newLinePositionLeft = regexEnd1.Match(formattedResultItem, prefixTextIndex).Index
            End If

            ' If a newline exists, trim the formattedResultItem.
            If newLinePositionLeft > -1 Then
                formattedResultItem = formattedResultItem.Substring(newLinePositionLeft + regexEnd1.Match(formattedResultItem, prefixTextIndex).Length)
            End If

            ' resultList is shared across calls, so duplicate suggestions and empty strings are
            ' skipped.
            If Not String.IsNullOrEmpty(formattedResultItem) AndAlso Not resultList.Contains(formattedResultItem) Then
                resultList.Add(formattedResultItem)
                substringMatchFound = True
            End If

        End If

        Return substringMatchFound
    End Function

      Protected Overridable Sub GetPageSize()
        
      End Sub

      ' Add any additional records requested.
      Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = new ArrayList()

        Dim UIDataList As List(Of Hashtable) = New List(Of Hashtable)()

        ' Loop though all the record controls and if the record control
        ' does not have a unique record associated with it, create a record.
        ' and add it to the list
        If(Not Me.ResetData) Then 
            
        Dim recCtl As JobOpeningsTableControlRow
        Dim repItem As System.Web.UI.WebControls.RepeaterItem
        Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
		If (rep Is Nothing) Then
			Return
		End If
        For Each repItem In rep.Items 
            recCtl = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
            
            ' Only visible new rows are rebuilt from their text boxes, so values typed before a
            ' postback survive the reload. New rows hidden by a deferred delete are dropped here.
            If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
                
                Dim rec As JobOpeningsRecord = New JobOpeningsRecord()

                
                If (recCtl.ExpirationDate.Text <> "") Then
                    rec.Parse(recCtl.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
                End If
                If (recCtl.JobPosition.Text <> "") Then
                    rec.Parse(recCtl.JobPosition.Text, JobOpeningsTable.JobPosition)
                End If
                If (recCtl.OpenDate.Text <> "") Then
                    rec.Parse(recCtl.OpenDate.Text, JobOpeningsTable.OpenDate)
                End If
                UIDataList.Add(recCtl.PreservedUIData())
                newRecordList.Add(rec)
            End If
        Next

      End If

        ' Finally, add any new records based on the value supplied in the AddNew textbox     
        Dim newRecord As Integer = 0
        ' Each blank record goes in at position 0 with an empty Hashtable at the same index. This
        ' keeps UIData aligned with DataSource, which DataBind relies on when it pairs them by
        ' index.
        For newRecord = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New JobOpeningsRecord())

            ' Add an empty hashtable to the list to keep the indexes in sync with the records data source.       
            UIDataList.Insert(0, New Hashtable())
        Next
        
        
        ' Cleared so that the requested blank rows are added only once and not again on every
        ' later reload.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If (newRecordList.Count > 0) Then
          ' The final order is the blank rows, then the unsaved new rows kept from the previous
          ' request, then the loaded rows. UIData receives its entries at the same front
          ' positions, so DataSource(i) and UIData(i) describe the same repeater row.
          Dim finalList As ArrayList = New ArrayList(Me.DataSource)

          finalList.InsertRange(0, newRecordList)

          Me.DataSource = DirectCast(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End If

        If (UIDataList.Count > 0) Then
			Me.UIData.InsertRange(0, UIDataList) 
        End If
      
    End Sub
		
	public Sub AddToDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow)
      ' A new row has no database record, so there is nothing to delete later. The caller only
      ' hides it.
      If rec.IsNewRecord() Then
        Return
      End If

       ' DeletedRecordIds has the form "[id1],[id2]". Nothing and blank both mean "no pending
       ' deletions".
       If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
          Me.DeletedRecordIds += ","
       End If

       Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow) As Boolean
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = ""   Then
        Return False
      End If
      
      ' The brackets stop partial matches. "[1]" is not found inside "[12]", while a bare
      ' IndexOf("1") would be.
      return Me.DeletedRecordIds.IndexOf("[" &rec.RecordUniqueId &"]") >= 0    
    End Function

	Private _DeletedRecordIds As String
    Public Property DeletedRecordIds() As String
      Get
        Return Me._DeletedRecordIds
      End Get
      Set(ByVal value As String)
        Me._DeletedRecordIds = value
      End Set
    End Property
	
Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    
    Try
      DbUtils.StartTransaction
      ' Rows are reloaded only when there is no error and the data is stale. The whole reload and
      ' bind runs inside one transaction, which is always ended in Finally.
      If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
            ' Re-load the data, if necessary.
            
        Me.LoadData()
        Me.DataBind()
      End If

  	  RegisterPostback() 
  	    
    Catch ex As Exception
      ' Errors are shown to the user as a script alert and are not rethrown.
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    
        ' Save filter controls to values to session.
  
        If (CurrentSortOrder IsNot Nothing AndAlso TypeOf(CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy) Then
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
          
  
      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
      Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
    End Sub
          
          Protected Sub SaveControlsToSession_Ajax()
            
            ' The type-ahead path reads this session value, so it is refreshed on every load.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
          End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
  
          Me.RemoveFromSession(Me, "Order_By")
        

        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
      
        Me.RemoveFromSession(Me, "DeletedRecordIds")
      
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("JobOpeningsTableControl_OrderBy"), String)
            
            If (orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            
            ' *** Check the IsPagingInfinite and Index_Page ***
            Dim ctlPagination As Control = Me.FindControl("Pagination")
            Dim isPagingInfinite As String = ""
            If ctlPagination IsNot Nothing Then
                Dim ctlHidden As Control = ctlPagination.FindControl("_Summary")
                If ctlHidden IsNot Nothing Then
                    If DirectCast(ctlHidden, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                        isPagingInfinite = "Infinite Pagination"
                    End If
                    If DirectCast(ctlHidden, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        isPagingInfinite = "Infinite Pagination Mobile"
                    End If
                End If
            End If
        ' With "Infinite Pagination", the page index is not restored from view state. The value
        ' read in Control_Init is kept.
        If Not isPagingInfinite.Equals("Infinite Pagination") Then
            ' With "Infinite Pagination Mobile", the page resets to the first page unless the
            ' query string contains "InfiIframe".
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso isPagingInfinite.Equals("Infinite Pagination Mobile") Then
                Me.ViewState("Page_Index") = 0
             End If

            ' SaveViewState stores an Integer. CType converts it to a String here, and CInt
            ' converts it back.
            Dim pageIndex As String = CType(ViewState("Page_Index"), String)
            
            If (pageIndex IsNot Nothing) Then
                Me.PageIndex = CInt(pageIndex)
            End If
        End If
        
            Dim pageSize As String = CType(ViewState("Page_Size"), String)
            
            If (pageSize IsNot Nothing) Then
                Me.PageSize = CInt(pageSize)
            End If
            
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
            
    End Sub

    Protected Overrides Function SaveViewState() As Object
        If (Me.CurrentSortOrder IsNot Nothing) Then
          Me.ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
            
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize        
        
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds        
        
        Return MyBase.SaveViewState()
    End Function

    ' Generate the event handling functions for pagination events.
    
      ' event handler for ImageButton
      Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      Try
      
            Me.PageIndex = 0
        
            ' This calls LoadData
            Me.DataChanged = True
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
      
    End Sub
        
      ' event handler for ImageButton
      Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      Try
      
          Me.DisplayLastPage = True
        
            ' This calls LoadData
            Me.DataChanged = True
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
      
    End Sub
        
      ' event handler for ImageButton
      Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      Try
      
            ' There is no upper bound here. A page past the end comes back empty, and LoadData
            ' then falls back to the last page.
            Me.PageIndex += 1
        
            ' This calls LoadData
            Me.DataChanged = True
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
      
    End Sub
        
      ' event handler for Button with Layout
      Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      Try
      
            ' This calls LoadData
            Me.DataChanged = True
			
            ' CurrentPage is shown 1-based. Text that is not a number throws here. ErrorOnPage
            ' then stops the reload in PreRender, even though DataChanged is already True.
            Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
      
    End Sub
        
      ' event handler for ImageButton
      Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      Try
      
        ' The index never goes below 0. At the first page, nothing is reloaded.
        If (Me.PageIndex > 0) Then
        
            Me.PageIndex -= 1
        
            ' This calls LoadData
            Me.DataChanged = True
        
        End If
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        
      End Try
      
    End Sub
        

	
    Public Property TotalRecords() As Integer
      Get
        ' -1 means "not counted yet". The first read runs one count query and caches it.
        If _TotalRecords < 0 Then
          _TotalRecords = JobOpeningsTable.GetRecordCount(CreateCompoundJoinFilter (), CreateWhereClause())
        End If
        Return _TotalRecords
      End Get
      Set (ByVal value As Integer)
	  	' Setting the record count also sets TotalPages, for example 45 records at 20 per page
	  	' gives 3. This happens only when PageSize is positive.
	  	If (PageSize > 0) Then 
          Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
        End If
		_TotalRecords = value
      End Set
    End Property
    Protected _TotalRecords As Integer = -1
	
    Public Property TotalPages() As Integer
      Get
        If _TotalPages < 0 Then
          ' The page count is derived from TotalRecords, which may itself run the count query
          ' first.
          Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / PageSize))
        End If
        Return _TotalPages
      End Get
      Set (ByVal value As Integer)
        _TotalPages = value
      End Set
    End Property
    Protected _TotalPages As Integer = -1

    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal Value As Boolean)
        Me._DisplayLastPage = Value
      End Set
      End Property
    Protected _DisplayLastPage As Boolean

    
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal Value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = Value
            End Set
        End Property
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
      
        ''' <summary>
        ''' This is a typed view over the base _DataSource field. Assigning any other array type
        ''' through the base member would make this cast fail.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord()
            Get
                Return DirectCast(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord())
            End Get
            Set(ByVal value() As JobApplicationSystem.Business.JobOpeningsRecord)
                Me._DataSource = value
            End Set
        End Property
	
    
        Public ReadOnly Property Pagination() As IPaginationMobile
            Get
                ' The pagination control is looked up on each access and is Nothing if no control
                ' with ID "Pagination" exists.
                Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationMobile)
            End Get
        End Property

  
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' Modify the url (typically a redirect url to another page).
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        ' Modify the url (typically a redirect url to another page).
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        ' A URL with no parameters meant for this control is returned unchanged.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
            ' An exception is raised only when the URL has a "{" placeholder to fill and no row is
            ' selected. Otherwise selectedRec may stay Nothing.
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                ' No recCtl is selected
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim selectedRec As JobOpeningsRecord = Nothing
            If recCtl IsNot Nothing Then
              selectedRec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, selectedRec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                ' No recCtl is selected
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim selectedRec As JobOpeningsRecord = Nothing
            If recCtl IsNot Nothing Then
              selectedRec = recCtl.GetRecord()
            End If
            If includeSession Then
              Return EvaluateExpressions(url, arg, selectedRec, bEncrypt)
            Else
              Return EvaluateExpressions(url, arg, selectedRec, bEncrypt, False)
            End If
        End If
        Return url
    End Function
      Public Overridable Function GetSelectedRecordIndex() As Integer
        Dim counter As Integer
        counter = 0
        Dim recControl As JobOpeningsTableControlRow
        For Each recControl In Me.GetRecordControls()
            ' The counter includes hidden rows, because GetRecordControls returns every row
            ' control.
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

        ' When several rows are checked, only the first in control order is used.
        Return selectedList(0)
      End Function

      Public Overridable Function GetSelectedRecordControls() As JobOpeningsTableControlRow()

        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As JobOpeningsTableControlRow
        For Each recControl In Me.GetRecordControls()
              If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                  selectedList.Add(recControl)
              End If
        Next
        Return DirectCast(selectedList.ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())

      End Function

      Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        
        Dim recCtl As JobOpeningsTableControlRow
        For Each recCtl In recList
            ' A deferred delete only records the id and hides the row. The actual Delete runs in
            ' SaveData. An immediate delete hits the database now and forces a reload.
            If deferDeletion Then
              If Not recCtl.IsNewRecord Then
                
                  Me.AddToDeletedRecordIds(recCtl)
                
              End If
              recCtl.Visible = False

            
                ' Unchecked so the hidden row is not returned by later GetSelectedRecordControls
                ' calls.
                recCtl.SelectRow1.Checked = False
            
            
            Else
              
              recCtl.Delete()

              ' Tell the page to refresh the data.
              Me.DataChanged = true
              Me.ResetData = true
            End If
        Next
      End Sub

      Public Overridable Function GetRecordControls() As JobOpeningsTableControlRow()
        
        Dim recList As ArrayList = New ArrayList()
        ' Row controls are matched by ID, so every repeater row is included, visible or not.
        Dim recControlsArray() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
        Dim recCtl As JobOpeningsTableControlRow
        Dim recControl As Control
        For Each recControl In recControlsArray
            recCtl = CType(recControl, JobOpeningsTableControlRow)
            recList.Add(recCtl)
          Next
        Return DirectCast(recList.ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())

      End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' A cast that assumes the hosting page derives from BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region
  
End Class

End Namespace
