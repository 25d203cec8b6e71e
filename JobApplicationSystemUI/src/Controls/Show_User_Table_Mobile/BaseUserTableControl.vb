#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_User_Table_Mobile

''' <summary>
''' Lists users one page at a time, with a last-name filter, type-ahead search and sorting. Filters,
''' sort and paging are kept in session and ViewState.
''' </summary>
Public Class BaseUserTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        

        ' Setup the filter and search events.
        
          If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
    ' Adding the saved value as a list item first lets SelectedValue be set before the list is
    ' populated. DropDownList rejects a value that is not among its items.
    If Me.InSession(Me.OrderSort) Then
      initialVal = Me.GetFromSession(Me.OrderSort)
    End If
      If initialVal <> "" Then
      Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
      Me.OrderSort.SelectedValue = initialVal
      End If
    End If
          If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
    If Me.InSession(Me.LastnameFilter) Then
      initialVal = Me.GetFromSession(Me.LastnameFilter)
    Else
      ' When no filter is in session, the "Lastname" URL parameter can preset the filter.
      initialVal = Me.EvaluateFormula("URL(""Lastname"")")
    End If
      If initialVal <> "" Then
      Me.LastnameFilter.Items.Add(New ListItem(initialVal, initialVal))
      Me.LastnameFilter.SelectedValue = initialVal
      End If
    End If
          If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
    If Me.InSession(Me.SearchText) Then
      initialVal = Me.GetFromSession(Me.SearchText)
    End If
      If initialVal <> "" Then
      Me.SearchText.Text = initialVal
      End If
    End If

              
        ' Setup the pagination events.

          If Me.InSession(Me, "Order_By") Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
                    
          Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        
        End If

        ' The page size defaults to 20. CInt throws if the stored value is not numeric.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))

      End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' This runs on every load, before any handler, so the type-ahead lookup sees the current
    ' last-name filter and search text.
    Me.SaveControlsToSession_Ajax()
        Dim pageRef As String
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
       pageRef = ""
       pageRef = "" 
 
        AddHandler Me.NewButton.Click, AddressOf NewButton_Click
        AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click
        AddHandler Me.MenuButton.Button.Click, AddressOf MenuButton_Click
        AddHandler Me.SearchButton.Button.Click, AddressOf SearchButton_Click

     AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
     AddHandler Me.LastnameFilter.SelectedIndexChanged, AddressOf LastnameFilter_SelectedIndexChanged


    End Sub


        Public Overridable Sub LoadData()
      Try
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
      
        Dim join As CompoundFilter = CreateCompoundJoinFilter()
        Dim where As WhereClause = CreateWhereClause()

          If where IsNot Nothing AndAlso Not where.RunQuery Then
          ' Earlier Steps in wizard control prevented executing the query.
            Dim emptyRecords As New ArrayList(0)
            Me.DataSource = DirectCast(emptyRecords.ToArray(GetType(UserRecord)), UserRecord())
            ' Ensure all new records reside at the beginning of the set.
            Me.AddNewRecords()
            Me._TotalRecords = 0
            Me._TotalPages = 0
            Return
          End If

        Dim orderBy As OrderBy = CreateOrderBy()
    
        Me.GetPageSize()
        If Me.DisplayLastPage Then
          ' For example, 45 records at 20 per page give Ceiling(2.25) = 3 pages, so the last page
          ' index is 2. With no records the index becomes -1 and is raised to 0 just below.
          Dim totalRecordCount As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
          Dim totalPages As Integer = CInt(Math.Ceiling(CDbl(totalRecordCount) / CDbl(PageSize)))
          PageIndex = totalPages - 1
        End If
        If PageIndex < 0 Then
          PageIndex = 0
        End If

        If PageSize < 1 Then
          PageSize = 1
        End If
    
        ' While rows are being added, the existing rows are rebuilt from their controls instead of
        ' the database, so unsaved edits are kept. AddNewRecords then puts the blank rows in
        ' front.
        If Me.AddNewRecord > 0 Then
          Dim newRecordList As ArrayList = New ArrayList()

          For Each rc As UserTableControlRow In Me.GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              newRecordList.Add(rc.DataSource)
              Me.UIData.Add(rc.PreservedUIData())
            End If
          Next

          Me.DataSource = DirectCast(newRecordList.ToArray(GetType(UserRecord)), UserRecord())
        Else
          Me.DataSource = Me.GetRecords(join, where, orderBy, PageIndex, PageSize)
        End If

        ' If the requested page came back empty, for example after the last record on it was
        ' deleted, the method reloads once with DisplayLastPage set. That second call cannot
        ' recurse again because the flag is already True.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
          Me.DisplayLastPage = True
          Me.LoadData()
          Return
        End If
    
        ' Ensure all new records reside at the beginning of the set.
        
    
        Me.AddNewRecords()
 
      Catch ex As Exception
        Dim message As String = ex.Message
        If ex.InnerException IsNot Nothing Then
          message &= " InnerException: " & ex.InnerException.Message
        End If
        ' The new exception carries both messages but keeps only the inner exception, not ex
        ' itself.
        Throw New Exception(message, ex.InnerException)
      End Try
    End Sub
        
  
        
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()

      Dim columns As ColumnList = New ColumnList()
      If columns.Count = 0 Then
        Return BaseUserTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
      Else
        Dim bt As UserTable = New UserTable()
        bt.SelectedColumns.Clear()

        bt.SelectedColumns.AddRange(columns)

        orderBy.ExpandForeignKeyColums = False

    
        Dim recList As ArrayList = bt.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

        Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
      End If
    
    End Function

        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
      Dim columns As ColumnList = New ColumnList()
      If columns.Count = 0 Then
        Return BaseUserTable.GetRecordCount(join, where)
      Else
        Dim bt As UserTable = New UserTable()
        bt.SelectedColumns.Clear()

        bt.SelectedColumns.AddRange(columns)
        Return CInt(bt.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
      End If
    
    End Function

        ''' <summary>
        ''' The base DataBind runs only on the first page, so the markup expressions of the repeater
        ''' items are evaluated once.
        ''' </summary>
        Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' of the current record. Calling this method will overwrite any changes 
        ' that the user has made. It is called from PreRender, if DataChanged 
        ' is set. It can also be called any other time that rebinding is desired.

      ' For initial page-load, the PageIndex is set to 0.
      ' Unless the a record control is expanded/edited in the every page
      ' it is initialized using the declaration HTML.
      ' DataBind is called once to initialize each of them so that the 
      ' ASP code in declaration HTML is invoked.
      If PageIndex = 0 Then
        MyBase.DataBind()
      End If

      ' Clears all session values for the row controls on the page
        Me.ClearControlsFromSession()

      ' Nothing is bound when there is no data source, and the pagination controls keep their
      ' previous state.
      If Me.DataSource Is Nothing Then
        Return
      End If
      Me.BindPaginationControls()

      Dim recCtlRepeater As Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "UserTableControlRepeater"), Repeater)
      If recCtlRepeater Is Nothing Then
        Return
      End If
    
      Dim rptDataList As List(Of Object)
      If Me.PageIndex = 0 OrElse Me.PageIndex >= recCtlRepeater.Items.Count Then
        rptDataList = New List(Of Object)()

        ' The outer repeater gets one placeholder item per page, at least 101 (0 to 100). The
        ' current page's rows are bound into the item at PageIndex. It is rebuilt on the first page,
        ' and for a page past its last item, so other pages add their rows to the items already
        ' rendered.
        For i As Integer = 0 To Math.Max(100, Me.PageIndex)
          rptDataList.Add(New Object())
        Next i

        recCtlRepeater.DataSource = rptDataList
        recCtlRepeater.DataBind()
      End If

      ' Each page has its own inner repeater inside the outer item for that page.
      Dim rptPagerCtl As Repeater = DirectCast(MiscUtils.FindControlRecursively(recCtlRepeater.Items(Me.PageIndex), "UserTableControlRepeater1"), Repeater)

      rptPagerCtl.DataSource = Me.DataSource
      rptPagerCtl.DataBind()

      Dim itemIndex As Integer = 0
      Dim recControl As UserTableControlRow

    For Each repItem As RepeaterItem In rptPagerCtl.Items
      recControl = DirectCast(repItem.FindControl("UserTableControlRow"), UserTableControlRow)
        recControl.DataSource = Me.DataSource(itemIndex)
                ' UIData is indexed in step with DataSource. AddNewRecords prepends to both lists
                ' in the same order so that each row gets back its own preserved input.
                If Me.UIData.Count > itemIndex Then
          recControl.PreviousUIData = Me.UIData(itemIndex)
        End If
        recControl.DataBind()

      ' Rows waiting for deferred deletion are bound but kept hidden.
      recControl.Visible = Not Me.InDeletedRecordIds(recControl)

      itemIndex += 1
    Next
    Me.SetLastnameFilter()
    Me.SetLastnameLabel()
    Me.SetOrderSort()
    Me.SetSearchText()
    Me.SetSortByLabel()


      ' bind buttons

      Me.SetNewButton()
      Me.SetFilterButton()
      Me.SetMenuButton()
      Me.SetSearchButton()

      ' Show Formula Controls
      Me.SetFormulaControls()
    End Sub

        Public Overridable Sub SetFormulaControls()
        End Sub
    
        Public Overridable Sub RegisterPostback()
    
    End Sub

      ' Evaluates the formula and returns the value.
      ' Parameters:
      '    formula: formula to be evaluated
      '    dataSourceForEvaluate: DataSource record to use for evaluating $ variables
      '    format: Format the result according to this Format string
      '    variables: Any parameter variables in the form of Hashtable of name and values.
      '    e: Formula Evaluator object. Use this to add external functions and objects
      ' Returns: String value after evaluating the formula.
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If
      
      ' The evaluator may be passed in and reused, so earlier variables are cleared first.
      e.Variables.Clear()
    
    If variables IsNot Nothing Then
      For Each pair As KeyValuePair(Of String, Object) In variables
        e.Variables.Add(pair.Key, pair.Value)
      Next
    End If
    
      e.DataSource = dataSourceForEvaluate
      e.CallingControl = Me      
      Dim value As Object = e.Evaluate(formula)
      ' A formula that evaluates to Nothing gives an empty string.
      If value Is Nothing Then
        Return ""
      End If
            ' The format string is applied only when the formula has no Format( call of its own.
            If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse (Not formula.IndexOf("Format(") >= 0) Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
        End If
      End If
      Return value.ToString()
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    
          
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
        ''' <summary>
        ''' Clears filters and search and goes back to the first page. The sort order is taken again
        ''' from session, or a new default is used.
        ''' </summary>
        Public Overridable Sub ResetControl()
      
            Me.LastnameFilter.ClearSelection()   
            Me.OrderSort.ClearSelection()   
            Me.SearchText.Text = ""
      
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

      ' Bind the buttons for UserTableControl pagination.

    
      If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then

        Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.Pagination.CurrentPage.Text = "0"
      End If
      Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)   

      ' If the TotalPages is not available (count was turned off) then set
      ' the Next and Last page buttons optimistically to true; loading the next
      ' page will result in disabling of the buttons if appropriate.
      If _TotalPages < 0 Then
        Me.Pagination.LastPage.Enabled = True
      ElseIf _TotalPages = 0 Then
        Me.Pagination.LastPage.Enabled = False
      Else
        Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If

      If _TotalPages < 0 Then
          Me.Pagination.NextPage.Enabled = True
      ElseIf _TotalPages = 0 Then
          Me.Pagination.NextPage.Enabled = False
      Else
          Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If

      Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)   
    
    End Sub

        Public Overridable Sub SaveData()
      ' This calls SaveData for each row. It also deletes the appropriate rows.

      ' Delete records that have been marked for deletion.
    
      
              For Each rc as UserTableControlRow in Me.GetRecordControls()

                  ' Rows marked for deletion are deleted, and visible rows are saved. Rows hidden
                  ' without a deletion mark are neither.
                  If Me.InDeletedRecordIds(rc) Then
            rc.Delete()
          ElseIf rc.Visible Then
            rc.SaveData()
          End If
        Next

      ' The flags make PreRender reload from the database. Clearing the ID list keeps already
      ' deleted records from being deleted again.
      Me.DataChanged = True
      Me.ResetData = True
    
      For Each rc as UserTableControlRow in Me.GetRecordControls()

      ' Make the new row as non-new.
      rc.IsNewRecord = False
        Next
    
      Me.DeletedRecordIds = Nothing
    End Sub


        ''' <summary>
        ''' No joins apply to this list, so the filter is empty.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
      Dim join As CompoundFilter = New CompoundFilter()
      
     
      Return join
    End Function

        Public Overridable Function CreateOrderBy() As OrderBy
        Return CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As WhereClause
    ' The inner filter is cleared so that no relationship filter from a previous call is carried
    ' over.
    UserTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
	Dim filterPresent as Boolean
	filterPresent = False
    ' Compose the where clause for LastnameFilter filter.
    If MiscUtils.IsValueSelected(LastnameFilter) Then
      filterPresent = true
      
        wc.iAND(BaseUserTable.Lastname, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(LastnameFilter, Me.GetFromSession(LastnameFilter)), False, False)   
       
     End If
    ' Compose the where clause for SearchText search text box.
    If MiscUtils.IsValueSelected(SearchText) Then
      ' The placeholder text counts as no search and is cleared.
      If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
        SearchText.Text = ""
      Else
        'Strip the "..." from the user input before the search operation
        If SearchText.Text.StartsWith("...") Then
          SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)            
        End If
      
        ' A trailing "..." marks text cut from a suggestion, so it is removed together with the
        ' last, possibly partial, word. "Smith Jo..." becomes "Smith Jo", the scan back stops at
        ' the space at index 5, and the text becomes "Smith". Text without whitespace is kept
        ' whole.
        If SearchText.Text.EndsWith("...") Then
            'First strip the ... out
            SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
            
            ' Search for the last word and remove it only is is incomplete.            
            Dim index as Integer = SearchText.Text.Length - 1
            While (index > 0 AndAlso NOT char.IsWhiteSpace(Me.SearchText.Text(index)))
                index = index - 1
            End While
            If index > 0
                SearchText.Text = SearchText.Text.Substring(0, index)            
            End If            
        End If
      End If
      Dim searchTextFilter As WhereClause
      Dim columns As ColumnList 
      
      Dim paramValue As String = MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText))
      If MiscUtils.IsValueSelected(SearchText) Then
      searchTextFilter = New WhereClause()
      
      columns = New ColumnList()
      columns.Add(BaseUserTable.Lastname, True)
      
        For Each column As BaseColumn In columns
            ' The filter uses the value read back from the control or session, not paramValue.
            searchTextFilter.iOR(column, BaseFilter.ComparisonOperator.CONTAINS, MiscUtils.GetSelectedValue(SearchText, 
                    Me.GetFromSession(SearchText)), True, False)
        Next
      wc.iAND(searchTextFilter)
    
      End If
      
    End If
      
        Return wc
    End Function

    ' Create a where clause for the filter UserTableControlFilter.
    ' It is created using the supplied parameters and the  control data.
    ' The returned where clause does not include the selections already made in the UI controls.
        Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String _
                , ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As WhereClause
    ' Always reset the InnerFilter for the base table.
    ' This is to ensure that no relationship filters are carried over from the previous call.
    UserTable.Instance.InnerFilter = Nothing
    Dim selectedValue As String
    Dim wc As WhereClause = New WhereClause()
    Dim filterPresent as Boolean
	filterPresent = False
    Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")
    ' Type-ahead calls have no posted controls, so the last-name filter comes from the value
    ' SaveControlsToSession_Ajax stored on the last page load.
    selectedValue = HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "LastnameFilter_Ajax")
    If MiscUtils.IsValueSelected(selectedValue)Then   
        filterPresent = True
      
        wc.iAND(BaseUserTable.Lastname, BaseFilter.ComparisonOperator.EqualsTo, selectedValue, False, False)
      End If
    
      ' The search condition applies only when the request names "SearchText" as its source
      ' control.
      If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
      
        Dim searchTextFilter As WhereClause

        Dim paramValue as String = searchText
        If searchText.StartsWith("...") Then
          paramValue = searchText.Substring(3, searchText.Length - 3)

        End If
        If paramValue.EndsWith("...") Then
          paramValue = paramValue.Substring(0, paramValue.Length - 3)
                      
            Dim index as Integer = paramValue.Length - 1
            While (index > 0 AndAlso NOT char.IsWhiteSpace(paramValue.Chars(index)))
                index = index - 1
            End While
            If index > 0
                paramValue = paramValue.Substring(0, index)
            End If           
	    
        End If
        paramValue = paramValue.Trim()

        If MiscUtils.IsValueSelected(paramValue) Then
          searchTextFilter = New WhereClause()

          
            ' Word-start mode matches values that begin with the text, or that contain the
            ' separator string followed by the text.
            If (StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring"))
                Dim columns As ColumnList 
                columns = New ColumnList
                columns.Add(BaseUserTable.Lastname, True)
                 
                For Each column As BaseColumn In columns
                    searchTextFilter.iOR(column, BaseFilter.ComparisonOperator.STARTS_WITH, paramValue, True, False)
                    searchTextFilter.iOR(column, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & paramValue, True, False)
                Next
            Else
                Dim columns As ColumnList 
                columns = New ColumnList()      
                columns.Add(BaseUserTable.Lastname, True)
            
                For Each column As BaseColumn In columns
                    searchTextFilter.iOR(column, BaseFilter.ComparisonOperator.CONTAINS, paramValue, True, False)
                Next
            End If
          wc.iAND(searchTextFilter)

        End If
      
      End If
      
        Return wc
    End Function

        Public Overridable Function GetAutoCompletionList_SearchText(prefixText As String, count As Integer) As String()
      Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
      
        Dim resultList As ArrayList = New ArrayList()
        Dim resultItems As ArrayList = New ArrayList()

        ' A count of 0 means the default of 10 suggestions.
        If count = 0 Then
          count = 10
      End If

      Dim wc As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString","[^a-zA-Z0-9]")

      Dim records() As UserRecord = BaseUserTable.GetRecords(joinFilter, wc, Nothing, 0, count, count)
		
      Dim rec As UserRecord = Nothing       
      Dim resultItem As String = ""
      For Each rec In records
        If resultList.Count >= count Then
          Exit For
        End If
        resultItem = rec.Format(BaseUserTable.Lastname)     
 
        If Not resultItem Is Nothing Then
                      ' If column defines FTS for the column then try to use the literal being searched for
            Dim prefixtextFirstTerm As String = prefixText
            If (BaseUserTable.Lastname.IsFullTextSearchable)
                Dim expr As FullTextExpression = New FullTextExpression()

                prefixtextFirstTerm = expr.GetFirstNonExcludedTerm(prefixtextFirstTerm)
            End If
            ' Proceed with this row only if we found a non-excluded first term
            If (Not String.IsNullOrEmpty(prefixtextFirstTerm))
            
            ' The culture-aware upper-case check skips records that do not contain the term, so
            ' FormatSuggestions always gets a value that matches.
            If resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixtextFirstTerm.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
			   
                ' Suggestions are at most 20 characters, centred on the match. FormatSuggestions
                ' drops duplicates.
                Dim added As Boolean = FormatSuggestions(prefixtextFirstTerm, resultItem, 20, "InMiddleOfMatchedString" _
                        , "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList _
                        , BaseUserTable.Lastname.IsFullTextSearchable())
            End If
            End If
            
        End If
      Next
      ' Suggestions come back in alphabetical order, not in database order.
      resultList.Sort()   

        Dim resultArray As String() = New String(resultList.Count - 1) {}
        Array.Copy(resultList.ToArray(), resultArray, resultList.Count)

      Return resultArray
    End Function
    
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
         Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
    
    ''' <summary>
    ''' This method finds a matching substring in resultItem starting with the prefixText and then
    ''' extends it such that the extension begins at whole word boundary and contains at most columnLen characters.
    ''' </summary>
    ''' <param name="prefixText">search text as typed by the user in autocomplete control</param>
    ''' <param name="resultItem">string to be formatted and added to the resultList</param>
    ''' <param name="columnLength">max length of substring expected</param>
    ''' <param name="AutoTypeAheadDisplayFoundText">setting that specifies where the matching text must appear in the substring</param>
    ''' <param name="autoTypeAheadSearch">setting that specifies if substring must begin with search text or just contain it</param>
    ''' <param name="AutoTypeAheadWordSeparators">regex string containing all valid word separator characters (used when substring must begin with search text)</param>
    ''' <param name="resultList">output list: substring is appended to this if not already present</param>
    ''' <param name="stripHTML">should html tags be removed from the html before matching it with searchtext</param>
    ''' <returns>boolean which says whether value was appended to resultList</returns>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

          ' HTML is removed from both strings so tags cannot prevent or shift a match.
          If (stripHTML) Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
          End If
          ' find the index of prefixText in resultItem (0 for STARTS_WITH, > 0 for CONTAINS)
          Dim idx As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
          
          Dim suggestion As String = ""
          Dim addedToResultList As Boolean
          Dim foundWholeWordMatch As Boolean = False
          addedToResultList = False

          ' If required, find "WholeWord" matches of the prefixText and make them as the match index(start string)of the resultItem
          If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And idx <> 0)

              Dim wholeWordRegExp As Regex
              wholeWordRegExp = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

              'Note that matching starts from the beginning of resultItem (as least recently used)
              If (wholeWordRegExp.IsMatch(resultItem))
                  'If we find a whole word match, set the match start index to wholeword index of the text
                  idx = wholeWordRegExp.Match(resultItem).Index
                  'Set this flag so that after STARTS_WITH prefix matching we dont reset the idx to 0 even if we do have a match
                  foundWholeWordMatch = True
              End if

              ' Match should NOT begin at word start,  Try to match from whole text instead.
                If (idx >= 0 AndAlso resultItem(idx).ToString() <> " ")

                  Dim wholeWordSeparator As Regex = New Regex("\S*" & _
                        AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

              'Note that matching starts from the beginning of resultItem (as least recently used)
              If (wholeWordSeparator.IsMatch(resultItem))
                  'If we find a whole word match, set the match start index to wholeword index of the text
                  idx = wholeWordSeparator.Match(resultItem).Index
                  'Set this flag so that after STARTS_WITH prefix matching we dont reset the idx to 0 even if we do have a match
                  foundWholeWordMatch = True
              End if
                End if
          End if

          ' end-if stmt ignores searches in the middle of some word
          If (idx = 0 Or foundWholeWordMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
          ' result items start from the matched portion of the string so that they are short (DB storage) 
          ' while also containing the matched portion somewhere in the string
           If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring"))
            ' means include remainder of the string starting from the first occurence of prefix
            Dim prefixTextInAnywhereSearchRegEx As Regex = New Regex("\S*" & _
                        Regex.Escape(prefixText), RegexOptions.IgnoreCase)

            ' if this value is calculated then find alternative best guess of the most recent occurence
            ' of the prefix (this is done because the start of the search results could be coming form 
            ' the middle of some other column value e.g. search text john and disply text after first occurence john
            ' could also display a string "lucky johnson" because john occured somewhere in the String
            Dim SearchTextIndexInResultItem as integer = -1

            ' In "anywhereinstring" mode the start is moved to the pattern's first match.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso prefixTextInAnywhereSearchRegEx.IsMatch(resultItem))
                SearchTextIndexInResultItem = prefixTextInAnywhereSearchRegEx.Match(resultItem).Index                    
                idx = SearchTextIndexInResultItem
                foundWholeWordMatch = True
            End If

            ' if display text is less than the max permissible suggestion display
            If (Len(resultItem) - idx <= columnLength) Then
                If (idx = 0) Then
                    suggestion = resultItem
                Else
                    suggestion = resultItem.Substring(idx)
                End If
            Else
                ' remaining portion of the results may have more text than allowed 
                ' in a suggestion to make sure we display only as much as feasibale
                suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, idx, idx + columnLength _
                        , StringUtils.Direction.Forward)
            End If
            
	    ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then

            ' Assigning the result of "/" to an Integer rounds it; with the caller's columnLength
            ' of 20, half is 10.
            Dim half as Integer = columnLength / 2
            If (Len(resultItem) <= columnLength) Then
                suggestion = resultItem
            Else
                ' decide if we want to page back from the end of the string or from the 
                ' found prefix text index position

                ' if the prefix is too close to the end of the string then revert to searching backwards
                ' from the end of the strong to display as much of the actual string as permissible
                If (idx + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem)-idx < half) Then
                      suggestion = _
                        StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem)-1-columnLength, Len(resultItem)-1 _
                            , StringUtils.Direction.Backward)
                ' if we have enough room before the prefix index position then start display text somewhat before it so that 
                '   (a) it is in the middle of the string, AND
                '   (b) user knows that the actual columns start differently from what's in the suggestion to avoid confusion
                ElseIf (idx <= half) Then
                      suggestion = _
                          StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength _
                            , StringUtils.Direction.Forward)           
                Else
                      suggestion = _
                          StringUtils.GetSubstringWithWholeWords(resultItem, idx - half, idx - half + columnLength _
                            , StringUtils.Direction.Both)
                End If
            End If

	    ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then

            ' We want the suggestion to be a substring of resultItem such that it ends at end of matched string
	        ' but either:
	        '  begins at word boundary and contains at most columlen characters.
	        '  or
	        '  begins at beginning of resultItem and contains column length or less characters
	        '  whichever is shorter
	        ' e.g. looking for tes in Ms test will give suggestion Ms test
	        
        ' first find beginning index of end of word where the matched text ends
        Dim wholeEndWordRegExp As Regex = New Regex("\s", RegexOptions.IgnoreCase)
        
            ' find first whole word index after end of prefix string
            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(idx, 0), StringComparison.CurrentCultureIgnoreCase)
            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), idx + 1) Else endOfMatch = idx + 1
            If (wholeEndWordRegExp.IsMatch(resultItem, endOfMatch)) Then
                idx = wholeEndWordRegExp.Match(resultItem, endOfMatch).Index
            Else
                idx = resultItem.Length
            End If
	    
        ' none of these should happen normally because this method is not
        ' called if the end of phrase has already been reached but this code
        ' will always give a valid suggestion irrespective of the input
        If (idx > Len(resultItem)) Then idx = Len(resultItem)
        
        If (idx <= columnLength) Then
        ' If (end of phrase) chars fits in column capacity then show from beginning of phrase
         suggestion = resultItem.Substring(0, idx)
        Else
        ' Show column length strings with end of phrase being end of string
          suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, idx - columnLength, idx _
	            , StringUtils.Direction.Backward)
        End If

        
        End If
	
            ' We may have lost the searchtext in the returned suggestion, correct that now.
            Dim displayStartIdx As Integer = suggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            
            If (displayStartIdx < 0) Then
                Return False   ' prefix text may be beyond the one-word rng of tolerance which may cause matched string to be out of the displayed range - SKIP THIS ITEM
            End If
       

            ' Remove (leading) carriage returns and newline characters from the suggestion
            Dim forwardNewlineRegExp As Regex = New Regex("(" & ControlChars.CrLf & _
                    "|" & ControlChars.Lf & _
                    ")", RegexOptions.IgnoreCase)
            Dim forwardNewlineIdx As Integer
            forwardNewlineIdx = -1
            
            ' Everything from the first line break after the match is cut off, so a suggestion
            ' never runs onto a following line.
            If (forwardNewlineRegExp.IsMatch(suggestion, displayStartIdx)) Then
                forwardNewlineIdx = forwardNewlineRegExp.Match(suggestion, displayStartIdx).Index
            End If
            
            If (forwardNewlineIdx > -1) Then
                suggestion = suggestion.Substring(0, forwardNewlineIdx)
            End If

            ' Remove (trailing) carriage returns and newline characters from the suggestion
            Dim backwardNewlineRegExp As Regex = New Regex("(" & ControlChars.CrLf & _
                    "|" & ControlChars.Lf & _
                    ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim backwardNewlineIdx As Integer
            backwardNewlineIdx = -1
            
            ' The right-to-left search starts at the match and looks backwards. Everything up to
            ' and including the nearest earlier line break is dropped.
            If (backwardNewlineRegExp.IsMatch(suggestion, displayStartIdx)) Then
                backwardNewlineIdx = backwardNewlineRegExp.Match(suggestion, displayStartIdx).Index
            End If

            If (backwardNewlineIdx > -1) Then
                suggestion = suggestion.Substring(backwardNewlineRegExp.Match(suggestion, displayStartIdx).Length + backwardNewlineIdx)
            End If

            If (Not String.IsNullOrEmpty(suggestion)) Then
                 ' if the same suggestion isn't already there in resultList then add it and return true
                If (Not resultList.Contains(suggestion)) Then
                    resultList.Add(suggestion)
                    addedToResultList = True
                End If
            End If
            
       End If

       Return addedToResultList
       
    End Function

    
        Protected Overridable Sub GetPageSize()
      If Me.Pagination.PageSize.Text.Trim() <> "" Then
        Try
        Catch ex As Exception
        End Try
      End If
        End Sub

    
        
        Protected Overridable Sub AddNewRecords()

      Dim newRecordList As ArrayList = New ArrayList()
      Dim newUIDataList As New List(Of System.Collections.Hashtable)()

      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
      Dim recCtlRepeater As Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "UserTableControlRepeater"), Repeater)
      If recCtlRepeater Is Nothing Then
        Return
      End If

      
               Dim recControl As UserTableControlRow
        For Each recControl In Me.GetRecordControls()

                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

            Dim rec As New UserRecord()
            
                        If recControl.Firstname.Text <> "" Then
                            rec.Parse(recControl.Firstname.Text, BaseUserTable.Firstname)
                        End If
                        If recControl.UserName0.Text <> "" Then
                            rec.Parse(recControl.UserName0.Text, BaseUserTable.UserName0)
                        End If
            newUIDataList.Add(recControl.PreservedUIData())
            newRecordList.Add(rec)

          End If
        Next
      End If
      
      ' Add any new record to the list.
      Dim index As Integer = 0
      ' AddNewRecord blank records are inserted at the front, and the counter is reset so a reload
      ' does not add them again.
      For index = 1 To Me.AddNewRecord 
 
        newRecordList.Insert(0, New UserRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      'reset the AddNewRecord count after adding new rows 
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)

        finalList.InsertRange(0, newRecordList)

        Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRecord)), UserRecord())
      End If

      'Add to UIData
      If newUIDataList.Count > 0 Then
        ' UIData gets the same prefix as DataSource, one hashtable per new record, so the indexes
        ' in DataBind still line up.
        Me.UIData.InsertRange(0, newUIDataList)
      End If
    End Sub


        
        Private _DeletedRecordIds As String

        Public Sub AddToDeletedRecordIds(ByVal rec As UserTableControlRow)
      ' New rows have no stored record, so there is nothing to delete later.
      If rec.IsNewRecord() Then
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
        Me.DeletedRecordIds = Me.DeletedRecordIds & ","
      End If

      ' IDs are stored as "[id1],[id2]". The brackets keep id "1" from matching inside "[12]" in
      ' InDeletedRecordIds.
      Me.DeletedRecordIds = Me.DeletedRecordIds & "[" & rec.RecordUniqueId & "]"
    End Sub
    
        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserTableControlRow) As Boolean
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If

      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function
    
        
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
    
    
        Public Overridable Sub SetLastnameLabel()
    End Sub

        Public Overridable Sub SetSortByLabel()
    End Sub

        Public Overridable Sub SetOrderSort()
        Me.PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
    End Sub

        Public Overridable Sub SetLastnameFilter()
        Me.PopulateLastnameFilter(MiscUtils.GetSelectedValue(Me.LastnameFilter, Me.GetFromSession(Me.LastnameFilter)), 500)
    End Sub

        Public Overridable Sub SetSearchText()
    End Sub


        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

      
      Me.OrderSort.Items.Clear()
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
  
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("First Name {Txt:Ascending}"), "Firstname Asc"))
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("First Name {Txt:Descending}"), "Firstname Desc"))
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "Lastname Asc"))
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Last Name {Txt:Descending}"), "Lastname Desc"))
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Username {Txt:Ascending}"), "Username Asc"))
      Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Username {Txt:Descending}"), "Username Desc"))
      ' Errors from selecting a value are swallowed, and a selection that is not in the list is
      ' cleared just below, so a stale session value cannot break rendering.
      Try
        MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
      Catch
      End Try
      If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
        Me.OrderSort.SelectedValue = Nothing
      End If
    End Sub

        Protected Overridable Sub PopulateLastnameFilter(ByVal selectedValue As String, ByVal maxItems As Integer)

      Me.LastnameFilter.Items.Clear()
      Dim itemValue As String           
      Dim wc As WhereClause = CreateWhereClause_LastnameFilter()

      ' Add the All item.
      Me.LastnameFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
              
        Dim OrderBy As OrderBy = New OrderBy(False, False)
      
      OrderBy.Add(BaseUserTable.Lastname, OrderByItem.OrderDir.Asc)
        
      Dim lastnameFilterData() As String = New String(-1){}
        If wc.RunQuery Then   
        ' At most maxItems distinct last names are fetched, sorted ascending. No query runs when
        ' the where clause says not to.
        lastnameFilterData = BaseUserTable.GetValues(BaseUserTable.Lastname, wc, OrderBy, maxItems)
      End If
        
        Dim itemCache As ArrayList = New ArrayList
        For Each itemValue In lastnameFilterData         
            Dim itemText As String 
            If BaseUserTable.Lastname.IsColumnValueTypeBoolean()  Then
              itemText = itemValue
        Else
              itemText = BaseUserTable.Lastname.Format(itemValue)
        End If

    If IsNothing(itemText)  Then
        itemText = ""
    End If
            itemText = itemText.Trim()
    ' Display text is cut to 50 characters plus "..."; the item value is left whole.
    If itemText.Length > 50 Then
      itemText = itemText.Substring(0, 50) & "..."
    End If

            ' Check if item's display text already exists, and if so, append the value to the text to differentiate the list items
            Dim listItem As ListItem = LastnameFilter.Items.FindByText(itemText)
            ' Duplicate display texts get " (ID value)" appended, with the value cut to 38
            ' characters. Both the earlier item and the new one are relabelled. itemCache keeps
            ' the plain text, so a third duplicate is still found after the first item's text has
            ' changed.
            If (Not IsNothing(listItem)) Then
                 itemCache.Add(itemText)
                If (Not String.IsNullOrEmpty(listItem.Value)) Then
                    listItem.Text = itemText & " (ID " & listItem.Value.Substring(0, Math.Min(listItem.Value.Length, 38)) & ")"
                End If
            End If

            ' Add the item and then check if the display text equals any already added text, and then append the value to the text to differentiate the list items
            Dim newListItem As New ListItem(itemText, itemValue)
            LastnameFilter.Items.Add(newListItem)
            If (itemCache.Contains(itemText) AndAlso (Not String.IsNullOrEmpty(itemValue))) Then
                newListItem.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"
            End If
      Next

            Try
              MiscUtils.SetSelectedValue(Me.LastnameFilter, selectedValue)
            Catch
            End Try

      If Me.LastnameFilter.SelectedValue IsNot Nothing AndAlso Me.LastnameFilter.Items.FindByValue(Me.LastnameFilter.SelectedValue) Is Nothing Then
        Me.LastnameFilter.SelectedValue = Nothing
      End If
    End Sub

        ' Create a where clause for the filter LastnameFilter.
    ' This function is called by the PopulateLastnameFilter function
    ' to populate the list items for the filter.
    ' The created where clause does not contain the selections already made in the UI controls.
    ' This where clause contains the selections made in other Filter UI controls. This is
    ' required to ensure the condition that Other Filter selections restrict the population
    ' of list items in the list items of a given Filter.
        Public Overridable Function CreateWhereClause_LastnameFilter() As WhereClause
          Dim filterPresent as Boolean
	filterPresent = False
    Dim wc As WhereClause = New WhereClause()
    
    Return wc
    End Function

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

      Try
        DbUtils.StartTransaction
      RegisterPostback()
        ' Data loads and binds only when something changed and no handler reported an error. A
        ' failing pagination handler therefore leaves the previous rows on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          
      
      ' Load the data from the database. The loaded data will be
      ' saved in the DataSource property. It is not bound to the 
      ' display table at this time. This allows us to interrogate
          ' the DataSource in case a delete was clicked and the deleted
      ' record deleted.
      LoadData()
      
      ' Bind the data to the UI Controls. If any of the records were deleted, then
      ' it is reset to the database values. If a delete did take place,
      ' the DataBind gets called again at the end of this function, otherwise
      ' none of the records are deleted and the "if" part is skipped.
      DataBind()

        End If
      Catch ex As Exception
      ' A failure during load or bind is shown as a script alert instead of an error page.
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try

    End Sub 'Control_PreRender


        ''' <summary>
        ''' Filters, sort, paging and pending deletions go to session so the list looks the same
        ''' when the user returns.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
        
    Me.SaveToSession(OrderSort, Me.OrderSort.SelectedValue)
    
    Me.SaveToSession(LastnameFilter, Me.LastnameFilter.SelectedValue)
    
    Me.SaveToSession(Me.SearchText, Me.SearchText.Text)      

      
      If Not (Me.CurrentSortOrder Is Nothing) Then 
      Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())      
      End If
      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

      Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

        Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession(OrderSort, Me.OrderSort.SelectedValue)


        Me.SaveToSession("LastnameFilter_Ajax", Me.LastnameFilter.SelectedValue)
    
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)      
    
            ' The CreateWhereClause overload reads the filter value under a key built from the
            ' session ID, this stored path and "LastnameFilter_Ajax". Storing the path here lets
            ' that lookup find this page's entry outside the page lifecycle.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

    End Sub

      
        ''' <summary>
        ''' Called from DataBind, so session copies last only until the next bind. ViewState carries
        ''' the state across postbacks.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
      
    Me.RemoveFromSession(OrderSort)
    
    Me.RemoveFromSession(LastnameFilter)
    
    Me.RemoveFromSession(Me.SearchText)
      
      Me.RemoveFromSession(Me, "Order_By")
      Me.RemoveFromSession(Me, "Page_Index")
      Me.RemoveFromSession(Me, "Page_Size")
      
      Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      ' ViewState takes priority here over the sort order that Control_Init read from session.
      Dim orderByStr As String = CType(ViewState("UserTableControl_OrderBy"), String)
      
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If
                    Dim paginationType As System.Web.UI.Control = Me.FindControl("Pagination")
            Dim pagination As String = ""
            If paginationType IsNot Nothing Then
                Dim pg As System.Web.UI.Control = paginationType.FindControl("_Summary")
                If pg IsNot Nothing Then
                    If CType(pg, TextBox).Text.Equals("Infinite Pagination") Then
                        pagination = "Infinite Pagination"
                    End If
                    If CType(pg, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        pagination = "Infinite Pagination Mobile"
                    End If
                End If
            End If
            ' Page_Index is restored from ViewState except in "Infinite Pagination" mode. In
            ' "Infinite Pagination Mobile" mode outside the InfiIframe request, it is set to 0
            ' first, so every such postback restarts at the first page.
            If Not pagination.Equals("Infinite Pagination") Then
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") Then
                    If pagination.Equals("Infinite Pagination Mobile")
                        Me.ViewState("Page_Index") = 0
                    End If
                End If
            Dim pageStr As String
            pageStr = CType(Me.ViewState("Page_Index"), String)
            If pageStr IsNot Nothing Then
            Me.PageIndex = CInt(pageStr)
            End If
            End If
      Dim pageSizeStr As String = CType(Me.ViewState("Page_Size"), String)
      If pageSizeStr IsNot Nothing Then
        Me.PageSize = CInt(pageSizeStr)
      End If

      DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
     
    End Sub

        ''' <summary>
        ''' Sort, page index, page size and pending deletions are stored in ViewState so they
        ''' survive postbacks. LoadViewState restores them.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
      ' The BasePage takes the ViewState for the BaseUserTableControl and saves
      ' it as part of the ViewState for the page. This ViewState is restored
      ' when the view state for the page is restored. Any information that needs
      ' to be preserved for the life of the application needs to be saved int the
      ' ViewState.

      If Me.CurrentSortOrder IsNot Nothing Then
        Me.ViewState("UserTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      End If

      Me.ViewState("Page_Index") = Me.PageIndex
      Me.ViewState("Page_Size") = Me.PageSize

      Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

      Return MyBase.SaveViewState()
    End Function 'SaveViewState


    
        Public Overridable Sub SetNewButton()
    End Sub
        Public Overridable Sub SetFilterButton()
    End Sub
        Public Overridable Sub SetMenuButton()
    End Sub
        Public Overridable Sub SetSearchButton()
    End Sub

    
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


      ' "First Page" changes the DataSource and the controls on the page.
      ' Setting DataChanged to True will cause LoadData to be called
      ' which will retrieve the data for the current page.
      Try
    
        Me.PageIndex = 0
        Me.DataChanged = True
      
    
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
     
    End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


    ' "Last Page" changes the DataSource and the controls on the page.
      ' Setting DataChanged to True will cause LoadData to be called
      ' which will retrieve the data for the current page.
      Try
      
        Me.DisplayLastPage = True
        Me.DataChanged = True
    
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


    ' "Next Page" changes the DataSource and the controls on the page.
      ' Setting DataChanged to True will cause LoadData to be called
      ' which will retrieve the data for the current page.
      Try
      
        Me.PageIndex += 1
        Me.DataChanged = True
    
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub
    
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)


        Try
                         
        ' DataChanged is set before parsing, but a parse failure sets ErrorOnPage, and that stops
        ' PreRender from reloading.
        Me.DataChanged = True
      
        Me.PageSize = Me.Pagination.GetCurrentPageSize()

        ' The page box is 1-based; PageIndex is 0-based.
        Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


      ' "Previous Page" changes the DataSource and the controls on the page.
      ' Setting DataChanged to True will cause LoadData to be called
      ' which will retrieve the data for the current page.
      Try
      ' Guards against a negative index if the request arrives while Previous is disabled.
      If Me.PageIndex > 0 Then
          
        ' Proceed only if the Previous button is enabled.
        Me.PageIndex -= 1
        Me.DataChanged = True
      End If
    
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub

        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
    ' RedirectStyle is passed on so the target page keeps the same layout.
    Dim pageRef As String = "../User/Add-User-Mobile.aspx"
    ' Add any params passed from Mobile View Page to New Page
    If Not Me.Page.Request("RedirectStyle") = "" Then
        pageRef = pageRef & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
        Dim transfer As Boolean = True
        Dim redirect As String = ""
      Try
        DbUtils.StartTransaction

        ' The URL is expanded first by this control for its own row parameters, and then by the
        ' page.
        pageRef = ModifyRedirectUrl(pageRef, "", True)
        pageRef = Page.ModifyRedirectUrl(pageRef, "", True)

      Catch ex As Exception
        ' On failure the transaction is rolled back and the redirect is cancelled.
        Page.RollBackTransaction(sender)
        transfer = False
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try


      ' Finally, if all goes well, set the Page's ShouldSaveControlsToSession property to true
      ' and transfer/redirect to the appropriate page.
      If transfer Then
        ' Setting this before leaving keeps filters, sort and paging for the return trip.
        Page.ShouldSaveControlsToSession = True
    
        ' Response.Redirect ends the response. It sits outside the Try, so the resulting abort is
        ' not reported as an error.
        Response.Redirect(pageRef)
           
      End If
    
    End Sub
    
        Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)


        Try
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub

        Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    
    Dim pageRef As String = "../Menu Panels/StartMobile.aspx"
    ' Add any params passed from Mobile View Page to New Page
    If Not Me.Page.Request("RedirectStyle") = "" Then
        pageRef = pageRef & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
        Dim transfer As Boolean = True
        Dim redirect As String = ""
      Try
        DbUtils.StartTransaction

        pageRef = ModifyRedirectUrl(pageRef, "", True)
        pageRef = Page.ModifyRedirectUrl(pageRef, "", True)

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        transfer = False
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try


      ' Finally, if all goes well, set the Page's ShouldSaveControlsToSession property to true
      ' and transfer/redirect to the appropriate page.
      If transfer Then
        Page.ShouldSaveControlsToSession = True
    
        Response.Redirect(pageRef)
           
      End If
    
    End Sub
    
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)


        Try
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    
      End Try
    End Sub    
    
    
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    ' A value such as "Lastname Asc" becomes "LASTNAME ASC". The last token "ASC" gives the
    ' direction, and removing it leaves "LASTNAME", which is matched against column names without
    ' regard to case and replaced by the column's internal name.
    Dim selectedVal As String = Me.OrderSort.SelectedValue.ToUpper
    Dim sortDirStringArray() As String = Split(selectedVal," ")
    Dim sortOrderByItem As OrderByItem
    
    If selectedVal <> "" Then
        selectedVal = selectedVal.Replace(sortDirStringArray(sortDirStringArray.Length-1),"").TrimEnd
           For Each col As BaseColumn In BaseUserTable.GetColumns()
                If col.Name.ToUpper() = selectedVal Then selectedVal = col.InternalName.ToString
            Next col
    End If

    sortOrderByItem = Me.CurrentSortOrder.Find(BaseUserTable.GetColumnByName(selectedVal))

    If sortOrderByItem Is Nothing Or (Not Me.CurrentSortOrder.Items Is Nothing)
        ' The previous sort is cleared only when the selection resolves to a column, so a single
        ' column sort is kept at a time.
        If Not BaseUserTable.GetColumnByName(selectedVal) Is Nothing Then Me.CurrentSortOrder.Reset()
        
        ' A GeoOrderBy is swapped for a plain OrderBy before a column sort is added to it.
        If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        
        If selectedVal <> "--PLEASE_SELECT--" AndAlso Not BaseUserTable.GetColumnByName(selectedVal) Is Nothing Then
           ' Only the last token decides the direction. A token with neither ASC nor DESC adds no
           ' sort item.
           If sortDirStringArray(sortDirStringArray.Length-1).Contains("ASC") Then
             Me.CurrentSortOrder.Add(BaseUserTable.GetColumnByName(selectedVal), OrderByItem.OrderDir.Asc)
           ElseIf sortDirStringArray(sortDirStringArray.Length-1).Contains("DESC") Then
             Me.CurrentSortOrder.Add(BaseUserTable.GetColumnByName(selectedVal), OrderByItem.OrderDir.Desc)
           End If
        End If
    End If
    Me.DataChanged = True
    
        
    
    End Sub
    
        Protected Overridable Sub LastnameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

    Me.DataChanged = True

  End Sub
  

      
  
      
        Public Property TotalRecords() As Integer
      Get
    ' The count is fetched once per request and cached in _TotalRecords.
    If Me._TotalRecords < 0 Then
          Me._TotalRecords = BaseUserTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
        End If
        Return Me._TotalRecords
      End Get
      Set(ByVal value As Integer)
      ' Setting the record count also sets the page count: 45 records at 20 per page give 3 pages.
      ' With a page size of 0, only the record count is stored.
      If PageSize > 0 Then 
                Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(PageSize)))
            End If
            Me._TotalRecords = value
      End Set
    End Property
    
        Public Property TotalPages() As Integer
      Get
          If Me._TotalPages < 0 Then
              Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(PageSize)))
          End If
          Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property


        
        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1

        
        Protected _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
    
        
        Public Property DataSource() As UserRecord()
            Get
                Return CType(Me._DataSource, UserRecord())
            End Get
            Set(ByVal value As UserRecord())
                Me._DataSource = value
            End Set
        End Property

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
       Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
       Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)    
      If (needToProcess) Then
        Dim recCtl As UserTableControlRow = Me.GetSelectedRecordControl()
        ' A URL with "{" placeholders needs a selected row. The first checked row is used.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As UserRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If

    
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url
    End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As UserTableControlRow = Me.GetSelectedRecordControl()
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As UserRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If

        ' includeSession False uses the overload that leaves session values out.
        If includeSession Then
          
          Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
          
          Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
        End If
      End If
      Return url
    End Function

        
        ''' <summary>
        ''' Counts all row controls, hidden ones included, so the index is the row's position among
        ''' the controls.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer

      ' Enter the Current Page Row Number:
      '    the Row Number values start with 0 for the top
      '    row and increase for each additional row up to PageSize - 1
      '    or the [Row Number] text for some table control row.

      Dim counter As Integer = 0
      Dim rc As UserTableControlRow      
      For Each rc In GetRecordControls()
      If rc.SelectRow.Checked Then
          Return counter
        End If
        counter += 1
      Next
      Return -1

    End Function


        Public Overridable Function GetSelectedRecordControl() As UserTableControlRow

      Dim list As UserTableControlRow() = Me.GetSelectedRecordControls()
      If list.Length = 0 Then
        Return Nothing
      End If
      Return list(0)
    End Function

        Public Overridable Function GetSelectedRecordControls() As UserTableControlRow()


      Dim selectedList As ArrayList = New ArrayList(25)
      Dim rc As UserTableControlRow      
      For Each rc In GetRecordControls()
        If rc.SelectRow IsNot Nothing AndAlso rc.SelectRow.Checked Then
          selectedList.Add(rc)
        End If
      Next
      Return DirectCast(selectedList.ToArray(GetType(UserTableControlRow)), UserTableControlRow())

    End Function


        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

      Dim recList() As UserTableControlRow  = Me.GetSelectedRecordControls()
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      
      Dim recCtl As UserTableControlRow
      For Each recCtl In recList
      ' Deferred deletion only hides the row and records its ID. The delete runs in SaveData, so
      ' it can still be cancelled by not saving.
      If deferDeletion Then
          If Not recCtl.IsNewRecord Then
            
            Me.AddToDeletedRecordIds(recCtl)
  
          End If
          recCtl.Visible = False
      
          recCtl.SelectRow.Checked = False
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


        Public Overridable Function GetRecordControls() As UserTableControlRow()

      Dim recList As ArrayList = New ArrayList
      Dim recControls() As Control = MiscUtils.FindControlsRecursively(Me, "UserTableControlRow")

    Dim rc As UserTableControlRow
    For Each ctl As Control In recControls
        rc = DirectCast(ctl, UserTableControlRow)
        recList.Add(rc)
    Next
      Return CType(recList.ToArray(GetType(UserTableControlRow)), UserTableControlRow())
    End Function


        
        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
      
    
        Public ReadOnly Property Pagination() As JobApplicationSystem.UI.IInfinitePaginationMobile
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), JobApplicationSystem.UI.IInfinitePaginationMobile)
            End Get
        End Property
        
    
        Public ReadOnly Property FilterButton() As JobApplicationSystem.UI.IThemeButtonMobile
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), JobApplicationSystem.UI.IThemeButtonMobile)
            End Get
        End Property
        
    
        Public ReadOnly Property LastnameFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastnameFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        
    
        Public ReadOnly Property LastnameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastnameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
    
        Public ReadOnly Property MenuButton() As JobApplicationSystem.UI.IThemeButtonMobile
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "MenuButton"), JobApplicationSystem.UI.IThemeButtonMobile)
            End Get
        End Property
        
    
        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
    
        Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        
    
        Public ReadOnly Property SearchButton() As JobApplicationSystem.UI.IThemeButtonMobile
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), JobApplicationSystem.UI.IThemeButtonMobile)
            End Get
        End Property
        
    
        Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
    
        Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        
    
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

    End Class
  
End Namespace
