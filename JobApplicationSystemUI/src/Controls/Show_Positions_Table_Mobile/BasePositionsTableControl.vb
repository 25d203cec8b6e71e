#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_Positions_Table_Mobile


''' <summary>
''' This is the table control for the mobile positions list. It handles search, the exact title
''' filter, sort order, endless-scroll paging, session and view-state persistence, and autosuggest.
''' </summary>
Public Class BasePositionsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' This delegate points at the EvaluateFormula overload that matches its signature. It lets
        ''' data-source code evaluate formulas in the context of this control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Section 1: Do not modify this section."

        ''' <summary>
        ''' On the first request only, this restores the filters, sort order and page size saved in
        ''' the session.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Control Initializations.

    ' Populate OrderSort

    If Not Me.Page.IsPostBack Then
      Dim value As String = ""
      If InSession(OrderSort) Then
        value = GetFromSession(OrderSort)
      End If
      ' Only the saved value is added, so it can be selected before the full list is built in
      ' DataBind. An empty value restores nothing.
      If value <> "" Then
        OrderSort.Items.Add(New ListItem(value, value))
        OrderSort.SelectedValue = value
      End If
    End If

    ' Populate SearchText

    If Not Me.Page.IsPostBack Then
      Dim value As String = ""
      If InSession(SearchText) Then
        value = GetFromSession(SearchText)
      End If
      If value <> "" Then
        SearchText.Text = value
      End If
    End If

    ' Populate TitleFilter

    If Not Me.Page.IsPostBack Then
      Dim value As String = ""
      If InSession(TitleFilter) Then
        value = GetFromSession(TitleFilter)
      Else
        ' With no saved filter, the title filter starts from the "Title" URL parameter.
        value = EvaluateFormula("URL(""Title"")")
      End If
      If value <> "" Then
        TitleFilter.Items.Add(New ListItem(value, value))
        TitleFilter.SelectedValue = value
      End If
    End If

    ' Initialize the table's current sort order.
    If InSession(Me, "Order_By") Then
      CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
    Else
      ' Without a saved sort order, this starts with an empty OrderBy.
      CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
    End If

    ' Page size defaults to 20. CInt throws if the session holds non-numeric text.
    Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "20"))

        End Sub

        ''' <summary>
        ''' Handlers added at run time are not kept between requests, so they are wired again on
        ''' every Load before the postback events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' This runs first on every load, so the autosuggest request sees the current search text and
    ' title filter.
    SaveControlsToSession_Ajax() 'session variables will be accessed by Ajax autosuggest

    ' Setup the pagination events.
     AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click 

     AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click 

     AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click 

     AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click 

     AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click 

  ' Set the default redirect for the name New.
  Dim redUrl As String = ""

  ' set the redirect
  redUrl = "" 

    AddHandler NewButton.Click, AddressOf NewButton_Click 

    ' Setup the button events.
    
      AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click 

        
    AddHandler MenuButton.Button.Click, AddressOf MenuButton_Click 

          
        AddHandler SearchButton.Button.Click, AddressOf SearchButton_Click 

    AddHandler OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged


    AddHandler TitleFilter.SelectedIndexChanged, AddressOf TitleFilter_SelectedIndexChanged


        End Sub

#End Region

  

#Region "Section 2: Do not modify this section."

    Public Overridable Sub LoadData()
      ' Read data from database. Returns an array of records that can be assigned
      ' to the DataSource table control property.
      Try

        Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

        ' The WHERE clause will be empty when displaying all records in table.
        Dim wc As WhereClause = CreateWhereClause()
        ' When RunQuery is False, the table shows no rows and both totals are 0, without querying
        ' the database.
        If wc IsNot Nothing AndAlso Not wc.RunQuery Then
          ' Initialize an empty array of records
          Dim alist As New ArrayList(0)
          Me.DataSource = CType(alist.ToArray(GetType(PositionsRecord)), PositionsRecord())
          ' Add records to the list if needed.
          Me.AddNewRecords()
          'Set Pagination Info
          Me._TotalRecords = 0
          Me._TotalPages = 0
          Return
        End If

        ' Call OrderBy to determine the order-by 
        ' Use CurrentSortOrder to store the sort order for the browse table.
        Dim orderBy As OrderBy = CreateOrderBy()

        'Get the pagesize from the pagesize control.
        Me.GetPageSize()

        ' Get the total number of records to be displayed.
        Dim recordCount As Integer = 0
  
        If Me.DisplayLastPage Then
          If Me._TotalRecords < 0 Then
            recordCount = Me.GetRecordCount(Me.CreateCompoundJoinFilter, CreateWhereClause)
          Else
            recordCount = Me._TotalRecords
          End If
          ' This works out the last page from the record count. For example, 45 records at 20 per
          ' page gives Ceiling(2.25) = 3 pages, so PageIndex becomes 2. With 0 records it becomes
          ' -1, which the clamp below raises to 0.
          Dim pageCount As Integer = CInt(Math.Ceiling((recordCount / Me.PageSize)))
          Me.PageIndex = pageCount - 1

        End If
  
        'Make sure we are not showing a negative page index
        If Me.PageIndex < 0 Then
          Me.PageIndex = 0
        End If
  
        ' A page size below 1 is raised to 1 before records are fetched. This happens after the
        ' last-page computation above.
        If Me.PageSize < 1 Then Me.PageSize = 1

        ' Get the records from the database
        ' If Me.AddNewRecord is positive, then the records already displayed are reloaded
        ' and new records are added to them afterwards.
        
        If Me.AddNewRecord > 0 Then
          'First load the records from the database
        
          Dim recList As New ArrayList
          For Each rc As PositionsTableControlRow In GetRecordControls()
            If rc.IsNewRecord Then
              Continue For
            End If
            rc.DataSource = rc.GetRecord()
            rc.GetUIData()
            recList.Add(rc.DataSource)
            Me.UIData.Add(rc.PreservedUIData())
          Next
  
          Me.DataSource = CType(recList.ToArray(GetType(Business.PositionsRecord)), PositionsRecord())
  
        Else
          Me.DataSource = GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
         
        End If
  
        ' Despite its name, this counts the records that GetCreatedRecords returns for the loaded
        ' page. When a page comes back with none of those records, for example after the last
        ' record on a later page was deleted, the table jumps to the last page and reloads once.
        ' The recursion stops because DisplayLastPage is then True.
        Dim deletedRows As Integer = DbUtils.GetCreatedRecords(Me.DataSource).Length
  
        If deletedRows = 0 AndAlso Not Me.DisplayLastPage Then
          Me.DisplayLastPage = True
          LoadData()
          Exit Sub
        End If
  
        ' Add any new records
        Me.AddNewRecords()
      Catch ex As Exception
        ' The rethrown message includes the inner exception's message, so the alert shown in
        ' PreRender carries both.
        Dim message As String = ex.Message
        If (Not (ex.InnerException) Is Nothing) Then
          message = (message + " InnerException: " + ex.InnerException.Message)
        End If
        Throw New Exception(message, ex.InnerException)
      End Try
    End Sub


  '
  '    Returns the data from one page of the table.
  '    This function encapsulates the data source call.
  '    The site developer may override this function and provide the data by other means.
  '
   Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause,ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
      ' Create an Instance of the ColumnList object that may be used to 
      ' specify the columns to be loaded for the Lookup fields.
      Dim joinColumns As ColumnList = New ColumnList
      If (joinColumns.Count = 0) Then
        Return PositionsTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
      End If
      ' Load the joined table objects. Only columns in the column list
      ' will be retrieved from the database.
      Dim table As PositionsTable = New PositionsTable
      table.SelectedColumns.Clear
      table.SelectedColumns.AddRange(joinColumns)
      orderBy.ExpandForeignKeyColums = false
      Dim listOfRecords As ArrayList = table.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
      Return CType(listOfRecords.ToArray(GetType(PositionsRecord)), PositionsRecord())
    End Function


  '
  '    Call this function to return the count of records that may be returned
  '    when this table's GetRecords function is called with the same parameters.
  '    The primary use of this function is for pagination.
  '
   Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer
      ' Create an Instance of the ColumnList object that may be used to 
      ' specify the columns to be loaded for the Lookup fields.
      Dim joinColumns As ColumnList = New ColumnList
      If (joinColumns.Count = 0) Then
        Return PositionsTable.GetRecordCount(join, [where])
      End If
      ' Load the joined table objects. Only columns in the column list
      ' will be retrieved from the database.
      Dim table As PositionsTable = New PositionsTable
      table.SelectedColumns.Clear
      table.SelectedColumns.AddRange(joinColumns)
      Return CType(table.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing), Integer)
    End Function


    ''' <summary>
    ''' The base DataBind runs only on page 0, so later endless-scroll pages add rows instead of
    ''' rebinding the whole table.
    ''' </summary>
    Public Overrides Sub DataBind()
      ' The DataBind method binds the user interface controls to the values from the DataSource,
      ' one record at a time. It then calls the PositionsTableControlRow.DataBind()
      ' method that is responsible for setting the data binding for the controls in each
      ' table row.
      ' If you need to modify the way the web page is displaying, consider overriding
      ' PositionsTableControlRow.DataBind() instead
      If Me.PageIndex = 0 Then
        MyBase.DataBind()
      End If

      ' Clearing all the controls from the session.
      ClearControlsFromSession()

      If Me.DataSource Is Nothing Then
        Return
      End If

      ' Setup the pagination controls.
      BindPaginationControls()

      ' Bind the repeater with the list of records to expand the UI.
      Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), System.Web.UI.WebControls.Repeater)

      'Repeater for the infinite pagination. We are creating a parent PositionsTableControlRepeater1 repeater to hold the child "PositionsTableControlRepeater" repeaters.
      Dim repInfinite As System.Web.UI.WebControls.Repeater = Nothing

      If rep Is Nothing Then
        Return
      End If
      If (Me.PageIndex = 0 OrElse Me.PageIndex >= rep.Items.Count) Then
  
        ' Create a list with one placeholder item for each page of the infinite pagination.
        Dim datasourcelist As New List(Of Object)
        Dim index As Integer = 0

        ' This creates placeholder items from index 0 through 100, or through PageIndex when that
        ' is higher, one per page of endless scrolling.
        While (index <= Math.Max(100, Me.PageIndex))
          datasourcelist.Add(New Object)
          index = (index + 1)
        End While

        rep.DataSource = datasourcelist
        rep.DataBind()
      End If

      ' Each page of records binds into the child repeater inside the outer item at PageIndex. The
      ' outer repeater is rebound only on page 0 or past its last item, so rows already shown for
      ' earlier pages stay in place as the list grows.
      repInfinite = CType(MiscUtils.FindControlRecursively(rep.Items(Me.PageIndex), "PositionsTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
  
      repInfinite.DataSource = Me.DataSource
      repInfinite.DataBind()

      Dim index0 As Integer = 0

      'Loop through the parent objects and bind them
      For Each repItem As System.Web.UI.WebControls.RepeaterItem In repInfinite.Items

        ' Loop through all rows in the table, set its DataSource and call DataBind().
        Dim recCtl As PositionsTableControlRow = CType(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
        ' Rows and records are paired by position: the nth repeater item gets the nth record.
        recCtl.DataSource = Me.DataSource(index0)

        ' MODIFY DATA BEFORE BINDING RECORD: Use the PositionsTableControlRow.DataSource 
        ' or DbUtils.StartTransaction, .Commit and .Rollback to search and modify 
        ' the database.

        If Me.UIData.Count > index0 Then
          recCtl.PreviousUIData = Me.UIData(index0)
        End If
        recCtl.DataBind()
        ' Rows queued for deferred deletion stay hidden until SaveData deletes them.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
  
        index0 += 1
      Next


      ' Set the Sort Order
      Me.SetOrderSort()

      'Set Search Text
      SetSearchText()

      Me.SetSortByLabel()

      ' Setup other controls.
      Me.SetTitleFilter()
    
      Me.SetTitleLabel()
    
      Me.SetNewButton()
      Me.SetFilterButton()
      Me.SetMenuButton()
    
      Me.SetSearchButton()

      Me.SetFormulaControls()
    End Sub

    Public Overridable Sub SetFormulaControls()
    End Sub

    Public Overridable Sub RegisterPostback()
    End Sub


      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
          e = New FormulaEvaluator(Nothing)
        End If
    
        ' Variables are cleared on each call, so a reused evaluator does not keep values from an
        ' earlier formula.
        e.Variables.Clear()
        ' Load custom declared variables. 
        If (variables IsNot Nothing) Then
          For Each entry As KeyValuePair(Of String, Object) In variables
            e.Variables.Add(entry.Key, entry.Value)
          Next
        End If
    
        ' The data source must be assigned before Evaluate so the formula can read record fields.
        e.DataSource = dataSourceForEvaluate ' This must be before the call to Evaluate.
        e.CallingControl = Me
        Dim result As Object = e.Evaluate(formula)
    
        If result Is Nothing Then ' probably not reached.
          Return ""
        End If
    
        If Not (String.IsNullOrEmpty(format)) Then
          ' Format is applied only when the formula does not already call Format(, so values are
          ' not formatted twice.
          If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(result, format)
          End If
        End If
    
        Return result.ToString()
      End Function


      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
      End Function

      Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
      End Function

    ''' <summary>
    ''' Clears filters, search text and page index. The sort order is taken from the session when
    ''' one is saved there.
    ''' </summary>
    Public Overridable Sub ResetControl()
      ' Normally called only once when the page loads, immediately after the control is created.
      ' It is called before the page's load event and so, in its call, the 
      ' DataSource for this control's child table will not be set.
      Me.TitleFilter.ClearSelection()
      Me.OrderSort.ClearSelection()
      
      ' Initialize the table's current sort order.
      SearchText.Text = ""
      Me.CurrentSortOrder.Reset()
      If (InSession(Me, "Order_By")) Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If

      ' Setup default pagination settings.

      Me.PageIndex = 0


    End Sub

    Public Overridable Sub ResetPageControl()
      ' Setup default pagination settings.
    
      Me.PageIndex = 0
    End Sub


    Protected Overridable Sub BindPaginationControls()
      ' Bind the buttons for PositionsTableControl pagination.

      If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
          ' The shown page is 1-based. It reads "0" when the page holds no records.
          Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString
      Else
        Me.Pagination.CurrentPage.Text = "0"
      End If


      Me.Pagination.PageSize.Text = Me.PageSize.ToString()

      Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      ' An unknown total keeps Last enabled. A total of 0 pages disables it. Otherwise it is
      ' enabled except on the last page.
      If (Me._TotalPages < 0) Then
        ' The total number of pages is not known yet.
        Me.Pagination.LastPage.Enabled = True
      
     
      ElseIf (Me._TotalPages = 0) Then
        Me.Pagination.LastPage.Enabled = False
      
      Else
        Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
      
      End If



      If (Me._TotalPages < 0) Then
        ' The total number of pages is not known yet.
        Me.Pagination.NextPage.Enabled = True
      
      ElseIf (Me._TotalPages = 0) Then
        Me.Pagination.NextPage.Enabled = False
      
      Else
        Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
      
      End If


      Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    Public Overridable Sub SaveData()
      ' Save the data from all rows in the Table to the database. Also deletes any
      ' rows which were marked for deletion.
      ' Loop through all rows in the table, set its DataSource and call SaveData().
      For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
        ' The rows that are marked for deletion will not be available after the Rows property 
        ' is called. Therefore the DeletedRecordIds property maintains the list of 
        ' rows that need to be deleted.
        If Me.InDeletedRecordIds(recCtl) Then
          ' Delete the primary record in the row.
          recCtl.Delete()
        Else
          If recCtl.Visible Then
            recCtl.SaveData()
          End If
        End If

      Next

      ' Setting the DataChanged to true results in the page being refreshed with the
      ' most recent data from the database. This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      Me.ResetData = True
    
      ' After the data is saved, set IsNewRecord to False for all records because now they exist in the database, are no longer "new" records.
      For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
        ' Saved rows now exist in the database, so they must not be rebuilt as new rows by
        ' AddNewRecords.
        recCtl.IsNewRecord = false
      Next

      ' Set DeletedRecordsIds to Nothing, since all records marked for deletion are now deleted from the database.
      Me.DeletedRecordIds = Nothing
    End Sub

  ''' <summary>
  ''' This returns an empty join filter. LoadData and the autosuggest combine it with the WHERE
  ''' clause.
  ''' </summary>
  Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter

    ' this filter will be used in the Load Data

    Dim whereClauseThis As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
    Return whereClauseThis

  End Function

  Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
    Return Me.CurrentSortOrder
    End Function

  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

    ' Creates a WhereClause object with one or more filters to define the subset
    ' of records to be displayed in the table, based on the search text and the
    ' title filter.

    PositionsTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    Dim hasSearchExpression As Boolean = False
  

    'Using MiscUtils.GetSelectedValue will work here for both Dropdownlists or a textbox
    If MiscUtils.IsValueSelected(SearchText) Then
        ' Chop leading and trailing "..." if any before search
        If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
            SearchText.Text = ""
        Else
            ' Leading and trailing ellipses are removed, and then the partial word at the end is
            ' dropped. For example, "senior man..." becomes "senior man", then "senior" is cut at
            ' the last space. A single word such as "manager..." has no space and stays "manager".
            If SearchText.Text.StartsWith("...") Then
                SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
            End If
            If SearchText.Text.EndsWith("...") Then
                SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
                Dim n As Integer = SearchText.Text.Length - 1
                While n > 0 AndAlso Not Char.IsWhiteSpace(SearchText.Text.Chars(n))
                    n -= 1
                End While
                ' n stops at 0 when no whitespace is found, so a text with no space keeps its
                ' whole last word.
                If n > 0 Then
                    SearchText.Text = SearchText.Text.Substring(0, n)
                End If
            End If
        End If

        Dim SearchText_CriteriaList As String = MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText))
        If MiscUtils.IsValueSelected(SearchText) Then
            Dim SearchText_skWhereClause As WhereClause = New WhereClause()
            Dim SearchText_Cols As ColumnList = new BaseClasses.Data.ColumnList()
            SearchText_Cols.Add(PositionsTable.Title0, True)
            For Each SearchText_Col As BaseClasses.Data.BaseColumn In SearchText_Cols
            ' This matches titles that contain the search text anywhere.
            SearchText_skWhereClause.iOR(SearchText_Col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText)), true, false)
            Next
            wc.iAND(SearchText_skWhereClause)
        End If
    End If


    If MiscUtils.IsValueSelected(TitleFilter) Then
      hasSearchExpression = True

      ' The title filter requires an exact match on the title.
      wc.iAND(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(TitleFilter, GetFromSession(TitleFilter)), False, False)

  
    End If


    Return wc

  End Function

 ''' <summary>
 ''' This builds the WHERE clause for the autosuggest web request, where the filter controls are not
 ''' available. It uses the typed text and the session copy of the title filter.
 ''' </summary>
 Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) as WhereClause

    ' Creates the WhereClause used by the autosuggest of the search text box,
    ' based on the typed text and the title filter saved in the session.

    PositionsTable.Instance.InnerFilter = Nothing
    Dim wc as WhereClause = new WhereClause()
    Dim hasSearchExpression As Boolean = false 
    Dim sessionFilter As String
    Dim appPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
  

    ' Add Search Text Expression
    If (MiscUtils.IsValueSelected( searchText) And fromSearchControl = "SearchText") Then
      Dim newSearchText As String = searchText
      If searchText.StartsWith("...")
        newSearchText = searchText.Substring(3,searchText.Length-3)
      End If
      If newSearchText.EndsWith("...")
        newSearchText = newSearchText.Substring(0, newSearchText.Length-3)
        Dim n As Integer = newSearchText.Length - 1
        While n > 0 AndAlso Not Char.IsWhiteSpace(newSearchText.Chars(n))
          n -= 1
        End While
        If n > 0
          newSearchText = newSearchText.Substring(0, n)
        End If
      End If
      newSearchText=newSearchText.Trim()
      If MiscUtils.IsValueSelected(newSearchText) Then
        Dim sourceSearchWhereClause As WhereClause  = new WhereClause()
    
        ' In word-start mode, a title matches if it starts with the text or contains it right
        ' after a separator.
        If (StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
      
          Dim cols As ColumnList = new BaseClasses.Data.ColumnList()
          cols.Add(PositionsTable.Title0, True)
          For Each col As BaseClasses.Data.BaseColumn In cols
            sourceSearchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Starts_With, newSearchText, true, false)
            sourceSearchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators+newSearchText, true, false)

          Next
    
        Else ' AnywhereInString
      
          Dim cols As ColumnList = new BaseClasses.Data.ColumnList()
          cols.Add(PositionsTable.Title0, True)
          For Each col As BaseClasses.Data.BaseColumn In cols
            sourceSearchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, newSearchText, true, False)
          Next
    
        End If
  
        wc.iAND(sourceSearchWhereClause)
      
      End If
    End If 

    ' Add Option Filter Expression
    sessionFilter = CStr(HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appPath + "TitleFilter_Ajax"))
  
    If MiscUtils.IsValueSelected(sessionFilter) Then
      hasSearchExpression = True

      wc.iAND(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, sessionFilter, False, False)
    
    End If

    Return wc

  End Function


  Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) as String()

  Dim MyWhereClauseItems As ArrayList = New ArrayList()
  Dim MyRecords As ArrayList = New ArrayList()

  Dim MyJoinClause As CompoundFilter = CreateCompoundJoinFilter()
  ' A count of 0 falls back to 10 suggestions.
  If (count = 0) Then
    count = 10
  End If
  
  'create a where clause using the prefixText
  Dim MyWhereClause As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString" , "[^a-zA-Z0-9]")

  Dim MyRecord As PositionsRecord() = PositionsTable.GetRecords(MyJoinClause, MyWhereClause, Nothing, 0, count, count)

  Dim tmpPositionsRecord As PositionsRecord = Nothing
  Dim Items As String = ""

  'Loop through the records that we got
  For Each tmpPositionsRecord In  MyRecord

    'Add to the suggestion list, the value of the TEXT field that is returned and is in the format that has been specified for this control
    If MyWhereClauseItems.Count >= count Then
        Exit For
    End If
    Items = tmpPositionsRecord.Format (PositionsTable.Title0)
    If (Not Items Is Nothing) Then
      Dim prefixstring As String = prefixText
      If PositionsTable.Title0.IsFullTextSearchable Then ' decide the first Non Excluded Term To Search For
        Dim fte As New FullTextExpression ' object to parse full text expression
        prefixstring = fte.GetFirstNonExcludedTerm(prefixstring) 
      End If

      'make sure the prefix string is not null
      If Not String.IsNullOrEmpty(prefixstring) Then
        If Items.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixstring.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
          ' Suggestions are cut to 20 characters around the middle of the match.
          Dim AddedItems As Boolean = FormatSuggestions(prefixstring, Items, 20,"InMiddleOfMatchedString", "WordsStartingWithSearchString" , "[^a-zA-Z0-9]", MyWhereClauseItems, PositionsTable.Title0.IsFullTextSearchable)
        End If
      End If
    End If

  Next tmpPositionsRecord 

  'Sorts an array of objects based on their default value and displays them in alphabetical order in ascending value
  MyWhereClauseItems.Sort()


  'now return the results in an array of string.
  Dim returnresults As String() = new String( ( MyWhereClauseItems.Count) - (1)){}
  
  ' Copy the elements of MyWhereClauseItems (ArrayList) to an array of strings
  Array.Copy (MyWhereClauseItems.ToArray(),returnresults , MyWhereClauseItems.Count)
  Return returnresults 
  
    
    
  End Function

  ''' <summary>
  ''' With no stripHTML argument, HTML is not stripped.
  ''' </summary>
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) as Boolean
   Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList,False)
  End Function
  Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML as Boolean) as Boolean
    Dim matchBeg as Integer
    If stripHTML Then
      prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
      resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
    End If
    ' matchBeg is -1 when the prefix is not found, and 0 when the item starts with the prefix.
    matchBeg = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    Dim text As String = ""
    Dim ReturnValue As Boolean
    Dim matchWordsStartingWith as Boolean = False
    ReturnValue = False
    
    'matchBeg = 0, first characters found matches prefixText
    'Search for search text pattern at the beginning of a word
    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not(matchBeg = 0)) Then
  	
      ' The word separators are used as a regex prefix, so the match lands at the start of a word.
      Dim patternStringP As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
      If (patternStringP.IsMatch(resultItem)) Then
        matchBeg = patternStringP.Match(resultItem).Index
        matchWordsStartingWith = True
      End If
		  
      'ensure that found text is beginning of word not some other pattern that matches i.e., delimiters, like '.' between a number in middle of a word
      If (matchBeg >= 0 AndAlso Not resultItem.Chars(matchBeg).ToString.Equals(" ")) Then
        Dim patternStringF As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        
        If (patternStringF.IsMatch(resultItem)) Then
          matchBeg = patternStringF.Match(resultItem).Index
          matchWordsStartingWith = True
        End If
		  
      End If 
    End If 

    'Search for search text pattern anywhere in the string
    If (matchBeg = 0 Or matchWordsStartingWith Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
      
      'matchWordsStartingWith = true if the matching text was found in the middle of the resultItem 
      'DisplayFoundText represents the location of the autoSuggested string relative to the found row
      
      'Display text rule 1: Find the word which begins with the pattern match closest to the left of the matched pattern
                   
      If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
	 
        Dim patternStringA As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso (patternStringA.IsMatch(resultItem))) Then 'This search is slow and uses the resultItem prefixed with nonwhitespace 
          matchBeg = patternStringA.Match(resultItem).Index
          matchWordsStartingWith = True
        End If
        
        If (Len(resultItem) - matchBeg <= columnLength) Then 'string fits to end of resultItem from matchBeg
          If matchBeg = 0 Then
            text = resultItem
          Else
            text = resultItem.Substring(matchBeg)
          End If
        Else
          'string from matchBeg fits in column starting with matchBeg and without truncating word at end of the column; get substring starting with matchBeg
          text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchBeg, matchBeg + columnLength, StringUtils.Direction.forward)

        End If
      
      'Display text rule 2: Find the word which begins with the pattern match at middle left of the matched pattern
      
      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
        ' With the columnLength of 20 passed from the autosuggest, the offset is 10. CInt rounds
        ' half to even, so an odd length of 25 gives 12.
        Dim offset As Integer = CInt(columnLength/2)
        
        ' Worked cases for a length of 20: a 15-character item is shown whole. A 60-character item
        ' matched at 30 shows the words around characters 20 to 40. A match at 5 shows the first
        ' 20 characters, trimmed to whole words.
        If (Len(resultItem) <= columnLength) Then
          text = resultItem 'return the resultItem
        
        ElseIf (matchBeg + Len(prefixText) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - matchBeg < offset)) Then 'match time and end of string is too close to right end of column				
          text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords (resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward) 'get full column
        
        ElseIf (matchBeg <= offset) Then 'match too close to left end of column as much as offset length
          text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
        Else 'ideal case
          'Displaying Second Substring of Autosuggest with correct number of left-side words
           text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchBeg - offset, matchBeg - offset + columnLength, StringUtils.Direction.both) 	
        End If
      
      'DisplayFoundText rule 3: Find the word which begins with the pattern match at right of the then matched pattern
        
      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
        'Note: Do not convert resultItem to HTML because AutoTypeAheadWordSeparators characters could occur within in html
        'For example, white space might occur before text to bold and the white space could match a character in the whitespace in the HTML bold tags <b>
        
        Dim patternTmp As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase) 'find a whitespace character followed by one or more characters
        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchBeg, 0), System.StringComparison.CurrentCultureIgnoreCase)
        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchBeg + 1) Else endOfMatch = matchBeg + 1
        If (patternTmp.IsMatch(resultItem, endOfMatch)) Then 'found character other the matched prefixText
          matchBeg = patternTmp.Match(resultItem, endOfMatch).Index
        Else 'no character other the matched prefixText 
          matchBeg = resultItem.Length 'column length
        End If
        
        If (matchBeg > Len(resultItem)) Then 'match is after end of string
           matchBeg = Len(resultItem)'return the length of column
        End If

        If (matchBeg <= columnLength) Then 'string ends to left of column
          text = resultItem.Substring(0, matchBeg)
        Else
          text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchBeg - columnLength, matchBeg, StringUtils.Direction.backward)
        End If
      End If

      'Strip any match HTML line-breaks
      Dim i As Integer = text.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
      ' If trimming the text to whole words cut off the match, the item is not suggested.
      If (i < 0) Then 'first characters of text may have had some characters cut off by text.Substring()					   
        Return False
      Else
        ' The text is cut down to the line that holds the match. It runs from the nearest CrLf or
        ' Lf before the match to the first one after it. For example, "A\nSales Lead\nB" matched
        ' on "Lead" gives "Sales Lead".
        Dim htmlLineBreakPatternStringF As New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase) 'html line-break  
        Dim FirstLineBreakIndex As Integer = -1 'first occurance of html line-break index 
        If (htmlLineBreakPatternStringF.IsMatch(text, i)) Then 'search for first html line-break in text starting at the match point i
          FirstLineBreakIndex = htmlLineBreakPatternStringF.Match(text, i).Index
        End If
        
        If (FirstLineBreakIndex > -1) Then
          text = text.Substring(0, FirstLineBreakIndex) 'return the substring from the beginning till first line break
        End If
        
        Dim htmlLineBreakPatternStringL As New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft) 'html line-break                                           
        Dim NearestLineBreakIndex As Integer = -1 'nearest occurance of html line-break index
        If (htmlLineBreakPatternStringL.IsMatch(text, i)) Then 'search for html line-break in text starting from the left of the match point
          NearestLineBreakIndex = htmlLineBreakPatternStringL.Match(text, i).Index
        End If
        
        If (NearestLineBreakIndex > -1) Then
          text = text.Substring(NearestLineBreakIndex + htmlLineBreakPatternStringL.Match(text, i).Length) 'return the substring from the happening of html line-break
        End If
      End If
      
      ' Empty or duplicate suggestions are skipped. The return value is True only when an item was
      ' actually added.
      If (Not String.IsNullOrEmpty(text) AndAlso Not resultList.Contains(text)) Then
        resultList.Add(text)
        ReturnValue = True
      End If
         
    End If
    Return ReturnValue
  End Function

    Protected Overridable Sub GetPageSize()

      If (Not Me.Pagination.PageSize.Text.Trim = "") Then
        Try 
        Catch ex As Exception
        End Try
      End If      
    End Sub


    '
    '  Appends new records (table rows) to DataSource, and UIData.
    '  The new records will be baked from the selected table rows with new table rows
    '  being appended at the end.
    '  
    Protected Overridable Sub AddNewRecords()
      '  when new records are baked they must be added to this list.
    
      Dim newRecordList As ArrayList = new ArrayList()
      Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not ResetData Then
			
        Dim _Repeater As Repeater = CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"),Repeater)
			
        If (_Repeater Is Nothing) Then
          Return
        End If

        For Each recCtl As PositionsTableControlRow in Me.GetRecordControls()
          ' Only visible new rows are carried over. A new row hidden by a deferred delete is
          ' therefore dropped here instead of being tracked in DeletedRecordIds.
          If Not (recCtl.Visible AndAlso recCtl.IsNewRecord()) then
            Continue For
          End If
    
          Dim rec As PositionsRecord = New PositionsRecord()
    
  
          If recCtl.Title.Text <> "" Then
            rec.Parse(recCtl.Title.Text, PositionsTable.Title0)
          End If
    
          newUIDataList.Add(recCtl.PreservedUIData())
          ' Add the existing record to the newRecordList.
          newRecordList.Add(rec)

          
        Next
      End If
      Dim idx As Integer = 0
      For idx = 1 To Me.AddNewRecord
        ' Each blank record is inserted at the front, so newly added rows show above the existing
        ' ones. The matching empty Hashtable keeps UIData aligned by position with DataSource.
        newRecordList.Insert(0, New PositionsRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      ' This is reset so the same requested rows are not added again on the next LoadData.
      Me.AddNewRecord = 0
      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        ' DataSource must already be set here. The early-return path assigns an empty array before
        ' calling this method for that reason.
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)

        finalList.InsertRange(0, newRecordList)

  
        Me.DataSource = CType(finalList.ToArray(GetType(PositionsRecord)), PositionsRecord())
      End If

      ' UIData is matched to rows by index when DataBind runs, so the new entries go in front, in
      ' the same order as the new records.
      If newUIDataList.Count > 0 Then
        ' Add the "new" UIData to the very beginning of the outstanding UIData
        ' so that they are processed last in ApplyPreservedUIDataToRows
        Me.UIData.InsertRange(0, newUIDataList)
      End If

    End Sub
  
    Public Sub AddToDeletedRecordIds(ByVal rec As PositionsTableControlRow)
      ' New rows have no database record yet, so nothing is queued for them. DeleteSelectedRecords
      ' just hides them.
      If rec.IsNewRecord() Then
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
          Me.DeletedRecordIds &= ","
      End If

      ' Ids are wrapped in brackets and joined with commas, for example "[3],[12]". Because of the
      ' brackets, InDeletedRecordIds matches "[1]" exactly and not inside "[12]".
      Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As PositionsTableControlRow) As Boolean
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If

      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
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

      ' Set Label Control Value in Template "SortByLabel"
      Public Overridable Sub SetSortByLabel()
      
      End Sub


      ' Set Label Control Value in Template "TitleLabel"
      Public Overridable Sub SetTitleLabel()
      
      End Sub

      Public Overridable Sub SetOrderSort()
        ' The value saved in the session is used when the control has no selection.
        PopulateOrderSort(MiscUtils.GetSelectedValue(OrderSort, GetFromSession(OrderSort)), 500)
      End Sub

    'SetSearchText
      Public Overridable Sub SetSearchText()
    
      End Sub
    
     
      Public Overridable Sub SetTitleFilter()
        PopulateTitleFilter(MiscUtils.GetSelectedValue(TitleFilter, GetFromSession(TitleFilter)), 500)
      End Sub

    '
    ' Fill the OrderSort list.
    '
    Protected Overridable Sub PopulateOrderSort( ByVal selectedValue As String, ByVal maxItems As Integer )
      ' These item values, such as "Title Asc", are parsed by OrderSort_SelectedIndexChanged.
      OrderSort.Items.Clear()
      OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))  
      OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))  
      OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))  
      OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Ascending}"), "Title Asc"))  
      OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Descending}"), "Title Desc"))  
      Try
        ' A value that cannot be selected is ignored, so a stale session value does not stop
        ' rendering.
        MiscUtils.SetSelectedValue(OrderSort, selectedValue)
      Catch ex As Exception
        ' ignore the error
      End Try
      If OrderSort.SelectedValue IsNot Nothing AndAlso OrderSort.Items.FindByValue(OrderSort.SelectedValue) Is Nothing Then
        OrderSort.SelectedValue = Nothing
      End If
      ' This is where the web page author / designer may set the list selection based on 
      ' other logic.
    End Sub

    '
    ' Fill the TitleFilter list.
    '
    Protected Overridable Sub PopulateTitleFilter( ByVal selectedValue As String, ByVal maxItems As Integer )
      TitleFilter.Items.Clear()
  
      ' Setup the WHERE clause and perform the query to get the data.
      Dim wc As WhereClause = CreateWhereClause_TitleFilter()

      ' Add the All item.
      TitleFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))  
      ' Setup the order by to ensure the values are in the same order as the list.
      Dim orderBy As New OrderBy(False, False)
      orderBy.Add(PositionsTable.Title0, OrderByItem.OrderDir.Asc)
      ' Get the values for the list, passing in the OrderBy object
      ' so that the order by in the database table is sorted in the same
      ' order as the items will be added to the list control.
      Dim values() As String = {}
      ' When RunQuery is False, no query runs and the list holds only the "All" item.
      If wc.RunQuery Then values = PositionsTable.GetValues(PositionsTable.Title0, wc, orderBy, maxItems)

      ' Now cycle through the list of returned values and add to the list control.  
      ' Save the number rows returned.  

      'We want other values in the column not to be appended to the first n rows. Instead we want them every where in the sort order
      'Before we add values to the list control, check if the value exists and add the corresponding column
      Dim RowsAdded as New ArrayList()
      Dim value As String
      For Each value In values

        Dim listItemText As String
    
        ' Make sure the value is formatted for display.
  
        If PositionsTable.Title0.IsColumnValueTypeBoolean() Then
          listItemText = value
        Else
        listItemText = PositionsTable.Title0.Format(value)
        End If
      
        If IsNothing(listItemText) Then listItemText = ""
        listItemText = (listItemText.Trim())

        'The dropdownlistbox does not wrap. It displays only the first only 50 characters by default, add the elipses to indicate that more data is present
        If listItemText.Length > 50 Then listItemText = listItemText.Substring(0, 50) + "..."
        
        ' Check if an Item with the same ListItem.Text value exists already
        Dim ExistingItem As ListItem = TitleFilter.Items.FindByText(listItemText)
        If (Not IsNothing(ExistingItem)) Then
          'Save the formatted Value in a list, we will search this list before adding the Items to the DropDown
          RowsAdded.Add(listItemText)
          ' If the the value column in ExistingItem is different than the new ID that we have, then add this new ID to the Text column and the ListItem also
          If Not String.IsNullOrEmpty(ExistingItem.Value) Then
            ' When two titles format to the same text, the list shows both with " (ID value)"
            ' added. The value is cut to 38 characters. This happens, for example, when two long
            ' titles share their first 50 characters.
            ExistingItem.Text = listItemText + " (ID " + (ExistingItem.Value).Substring(0, System.Math.Min(ExistingItem.Value.Length, 38)) + ")"
          End If

        End If

        ' Create the new list Item object/value pair.
        Dim newItem As New ListItem(listItemText, value)
        TitleFilter.Items.Add(newItem)

        ' Check if the Value was already Added to the Dropdown List
        ' Make sure that the value is not null or value is not an empty string
        If (RowsAdded.Contains(listItemText) AndAlso Not String.IsNullOrEmpty(value)) Then
          newItem.Text = listItemText + " (ID " + (value).Substring(0, System.Math.Min(value.Length, 38)) + ")"
        End If

      Next 

      ' Set the selection to the given value if it is is in the DB.
      Try
        MiscUtils.SetSelectedValue(TitleFilter, selectedValue)
      Catch ex As Exception
        ' ignore the error
      End Try
      ' A selection whose value is not in the rebuilt list is cleared instead of being kept as
      ' stale.
      If TitleFilter.SelectedValue IsNot Nothing AndAlso TitleFilter.Items.FindByValue(TitleFilter.SelectedValue) Is Nothing Then
        TitleFilter.SelectedValue = Nothing
      End If
    End Sub  

    Public Overridable Function CreateWhereClause_TitleFilter() As WhereClause

      ' Create a where clause for the filter TitleFilter.
      ' This function is called by the method PopulateTitleFilter
      ' to load the items in the list.
      Dim wc As WhereClause = new WhereClause()
		
      Return wc

    End Function

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

      Try
      DbUtils.StartTransaction()
      ' Register the postback of the row that was clicked, if any.
      RegisterPostback()
    
      'If there is any Error on page then the data is not reloaded
      If Page.ErrorOnPage Then
        Return
      End If
      ' A page refresh always reloads, even when nothing is marked as changed.
      If Page.IsPageRefresh Then
        LoadData()
        DataBind()
        Return
      End If
      If DataChanged OrElse ResetData Then
        LoadData()
        DataBind()
      End If

    Catch ex As Exception
      ' Errors while loading or binding are shown as a browser alert instead of being thrown.
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction()
    End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

  
      ' Save filter controls to values to session.
        
                  SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
       
      SaveToSession(Me.SearchText, Me.SearchText.Text)
  
      SaveToSession(Me.TitleFilter, Me.TitleFilter.SelectedValue)
  
      
      ' Save table control properties to the session.
      if(Not Me.CurrentSortOrder is Nothing) Then
        SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())        
      End If
      
      SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
      
      SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub

    Protected Sub SaveControlsToSession_Ajax()
    ' Saves controls on the Session which require Ajax 
    ' Save filter controls to values to session.
      SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
      ' These session keys are read by the autosuggest request. The app-relative path is part of
      ' the session key it rebuilds.
      SaveToSession("SearchText_Ajax", Me.SearchText.Text)
      SaveToSession("TitleFilter_Ajax", Me.TitleFilter.SelectedValue)
      HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub


    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
  
      ' Clear filter controls values from the session.			
      RemoveFromSession(Me.OrderSort)
      RemoveFromSession(Me.SearchText)
      RemoveFromSession(Me.TitleFilter)

      ' Clear table properties from the session.
      RemoveFromSession(Me, "Order_By")
      RemoveFromSession(Me, "Page_Index")
      RemoveFromSession(Me, "Page_Size")

      RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState( ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
      Dim orderByStr As String = CType(ViewState("PositionsTableControl_OrderBy"), String)
      
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If

      'Fetch the Page_Index from the ViewState
      'only if the pagination style is not equal to "Infinite Pagination"

      Dim currentPageIndexString as String = Nothing

      Dim PaginationControl as Control = Me.FindControl("Pagination")
      Dim PaginationStyle as String = ""

      if (PaginationControl IsNot Nothing)
        Dim objPaginationStyle as Control = PaginationControl.FindControl("_Summary")
	    If (objPaginationStyle IsNot Nothing) Then 
	      If (CType(objPaginationStyle,TextBox).Text.Equals("Infinite Pagination")) Then 
		      PaginationStyle = "Infinite Pagination"
	      End If

	      If (CType(objPaginationStyle,TextBox).Text.Equals("Infinite Pagination Mobile")) Then 
		      PaginationStyle = "Infinite Pagination Mobile"
	      End If
	    End If
	  End If	

	  ' For the desktop infinite pagination style, the page index is never restored from view
	  ' state.
	  If (PaginationStyle.Equals("Infinite Pagination")) Then 
		'Do Nothing
	  Else  
        ' A mobile infinite-pagination page opened without "InfiIframe" in the query string is a
        ' new window, so it starts at page 0. Otherwise the page index comes back from view state.
        If (Me.Page.ClientQueryString.Contains("InfiIframe") = False AndAlso (PaginationStyle.Equals("Infinite Pagination Mobile"))) Then
          ' It is a new window and we should set the pageindex to 0
          ViewState("Page_Index") = 0
        End If	

        currentPageIndexString = CType(ViewState("Page_Index"), String)

        If currentPageIndexString IsNot Nothing Then
          Me.PageIndex = CInt(currentPageIndexString)
        End If
	  End IF

      Dim PageSizeString as String = CType(ViewState("Page_Size"), String)
      If PageSizeString IsNot Nothing Then
        Me.PageSize = CInt(PageSizeString)
      End If

      Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    End Sub

    
    Protected Overrides Function SaveViewState() As Object
      'Save the previous sorting state into the view state.
      If Not Me.CurrentSortOrder Is Nothing Then
        Me.ViewState("PositionsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      End If
      
      ' Page index and size go into view state so the next postback continues from the same page.
      Me.ViewState("Page_Index") = Me.PageIndex
      Me.ViewState("Page_Size") = Me.PageSize
      ViewState("DeletedRecordIds") = Me.DeletedRecordIds
      
      Return MyBase.SaveViewState()
    End Function
 
#End Region

      
      Public Overridable Sub SetNewButton() 
        ' Set visibility for the New button based on Custom/System Permission
        
		
      End Sub

      Public Overridable Sub SetFilterButton() 
        ' Set visibility for the Filter button based on Custom/System Permission
        

      End Sub

      Public Overridable Sub SetMenuButton() 
        ' Set visibility for the Menu button based on Custom/System Permission
        

      End Sub

      Public Overridable Sub SetSearchButton() 
        ' Set visibility for the Search button based on Custom/System Permission
        

      End Sub

#Region "Event Handler Methods"

      Public Overridable Sub Pagination_FirstPage_Click(sender As Object, args As ImageClickEventArgs)
        Try
          
          ' This click results in the form being reloaded with the 
          ' grid showing the first page.
          Me.PageIndex = 0
          Me.DataChanged = True

        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub

      Public Overridable Sub Pagination_LastPage_Click(sender As Object, args As ImageClickEventArgs)
        Try
    
          ' This click results in the form being reloaded with the 
          ' grid showing the last page.
          ' Setting the display last page to true will set the page index
          ' to the last page of data automatically in LoadData.
          Me.DisplayLastPage = True
          Me.DataChanged = True

        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally 
        
        End Try
      End Sub

      Public Overridable Sub Pagination_NextPage_Click(sender As Object, args As ImageClickEventArgs)
        Try
    
          ' This click results in the form being reloaded with the 
          ' grid showing the next page.

          Me.PageIndex += 1
          Me.DataChanged = True
    

        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub

      Public Overridable Sub Pagination_PageSizeButton_Click(sender As Object, args As EventArgs)
        Try
      
          'This methods get called on the Pagesize button's click event. It marks the data in the 
          'table to be refreshed as per the new page size entered by the user.
         
          Me.DataChanged = True
          Me.PageSize = Me.Pagination.GetCurrentPageSize
          ' The current page text is 1-based. Entering "0" gives -1, which LoadData clamps to 0.
          Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1
    

        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub

      Public Overridable Sub Pagination_PreviousPage_Click(sender As Object, args As ImageClickEventArgs)
        Try
      
          ' This click results in the form being reloaded with the 
          ' grid showing the previous page or first page if already at the first page.
          If Me.PageIndex > 0 Then
            Me.PageIndex -= 1
            Me.DataChanged = True
          End If
    

        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub

      Public Overridable Sub NewButton_Click(sender As Object, args As ImageClickEventArgs)
        Dim redUrl As String = "../Positions/Add-Positions-Mobile.aspx"
    
        ' RedirectStyle from the current request is passed on to the target page.
        If Page.Request("RedirectStyle") <> "" Then
          redUrl = redUrl & "?RedirectStyle=" & Page.Request("RedirectStyle")
        End If
    
        Dim shouldRedirect As Boolean = True
        Dim resultEval As String = ""
  
        Try
          DbUtils.StartTransaction()
          ' Expressions in the URL are evaluated first by this control and then by the page. If
          ' either fails, the transaction is rolled back and no redirect happens.
          redUrl = ModifyRedirectUrl(redUrl,"",True)
          redUrl = Page.ModifyRedirectUrl(redUrl, "",  True )
       
        Catch ex As Exception
          Page.RollBackTransaction(sender)
          shouldRedirect = False
          Page.ErrorOnPage = True
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          DbUtils.EndTransaction()
        End Try  
            
        ' Redirect runs only after the transaction has ended and outside the Try.
        ' Response.Redirect ends the response by throwing ThreadAbortException, which the Catch
        ' above would otherwise treat as a failure.
        If shouldRedirect Then
          Page.ShouldSaveControlsToSession = True
          Page.Response.Redirect(redUrl)
        End If
      End Sub

      Public Overridable Sub FilterButton_Click(sender As Object, args As EventArgs)
        Try
    
          Me.DataChanged = True
          
        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub

      Public Overridable Sub MenuButton_Click(sender As Object, args As EventArgs)
        Dim redUrl As String = "../Menu Panels/StartMobile.aspx"
    
        If Page.Request("RedirectStyle") <> "" Then
          redUrl = redUrl & "?RedirectStyle=" & Page.Request("RedirectStyle")
        End If
    
        Dim shouldRedirect As Boolean = True
        Dim resultEval As String = ""
  
        Try
          DbUtils.StartTransaction()
          redUrl = ModifyRedirectUrl(redUrl,"",True)
          redUrl = Page.ModifyRedirectUrl(redUrl, "",  True )
       
        Catch ex As Exception
          Page.RollBackTransaction(sender)
          shouldRedirect = False
          Page.ErrorOnPage = True
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          DbUtils.EndTransaction()
        End Try  
            
        ' As with New, the redirect happens after EndTransaction, so its ThreadAbortException is
        ' not caught as an error.
        If shouldRedirect Then
          Page.ShouldSaveControlsToSession = True
          Page.Response.Redirect(redUrl)
        End If
      End Sub

      Public Overridable Sub SearchButton_Click(sender As Object, args As EventArgs)
        Try
    
          Me.DataChanged = True
          
        Catch ex As Exception
          Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      End Sub


'OrderSortSelectedIndexChanged()
'
Protected Overridable Sub OrderSort_SelectedIndexChanged( ByVal sender As Object ,  ByVal args As EventArgs ) 
  
  Dim sortExp As String = OrderSort.SelectedValue.ToUpper()
  Dim strParts() As String = Split(sortExp)

  'Evaluate sortExp as per the database tablename 
  'e.g. , return from Sort Items will look like 'AccountManager_Name ASC' whereas order by clause for query must be based on sort column name
  'In this case return 'Name' as sortExp
  If (Not sortExp = "") Then 'if sortExp is not Select
      ' For example, "Title Asc" becomes "TITLE ASC". The last word, "ASC", is removed, which
      ' leaves "TITLE". That is matched against column names in upper case and replaced with the
      ' column's InternalName.
      Dim buildSortExp As String = sortExp.Replace(strParts(strParts.Length - 1), "").TrimEnd() ' isolate the string without 'ASC' or 'DESC' that indicates the sort direction
      For Each whereCol As BaseClasses.Data.BaseColumn In Business.PositionsTable.GetColumns
          If (whereCol.Name.ToUpper() = buildSortExp) Then
              buildSortExp = whereCol.InternalName.ToString 'get the column InternalName equivalent to the SQL name for the order-by column
          End If
      Next
      sortExp = buildSortExp
  End If

  ' Set the column selected in the sort order collection with the selected sort direction.
  Dim col As BaseClasses.Data.OrderByItem = CurrentSortOrder.Find(Business.PositionsTable.GetColumnByName(sortExp)) 'get the particular column in the order by object  requiring sort
  If col Is Nothing Or Not CurrentSortOrder.Items Is Nothing Then
    If Not Business.PositionsTable.GetColumnByName(sortExp) Is Nothing Then
        ' The sort order is reset so that only the newly chosen column sorts the table.
        CurrentSortOrder.Reset()
    End If
    ' Do away with look ups for geo column.
    If (TypeOf CurrentSortOrder Is BaseClasses.Data.GeoOrderBy) Then
        CurrentSortOrder = New OrderBy(True, False)
    End If
      
    If Not sortExp = "--PLEASE_SELECT--" AndAlso Not Business.PositionsTable.GetColumnByName(sortExp) Is Nothing Then
        ' "DESC" does not contain "ASC", so checking "ASC" first cannot misread a descending
        ' choice.
        If strParts(strParts.Length - 1).Contains("ASC") Then
            CurrentSortOrder.Add(Business.PositionsTable.GetColumnByName(sortExp), OrderByItem.OrderDir.Asc)
        ElseIf strParts(strParts.Length - 1).Contains("DESC") Then
            CurrentSortOrder.Add(Business.PositionsTable.GetColumnByName(sortExp), OrderByItem.OrderDir.Desc)
        End If
    End If
  End If
  Me.DataChanged = True
End Sub

      Protected Overridable Sub TitleFilter_SelectedIndexChanged( ByVal sender as Object, ByVal args as EventArgs) 
        ' The table is reloaded in PreRender with the new title filter.
        Me.DataChanged = True
      End Sub

#End Region

    
#Region "Helper Properties"
    
    Public Property TotalRecords() As Integer
      Get
        If (Me._TotalRecords < 0) Then
          Me._TotalRecords = PositionsTable.GetRecordCount(CreateCompoundJoinFilter, CreateWhereClause)
        End If
        Return Me._TotalRecords
      End Get
      Set
          ' Setting the record count also sets the page count, for example 45 records at 20 per
          ' page gives 3 pages. The page count is left as it is when PageSize is 0.
          If Me.PageSize > 0 Then
            Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
          End If
          Me._TotalRecords = Value
      End Set
    End Property
    ''' <summary>
    ''' -1 means the count is not known yet. The getter then queries the database once and caches
    ''' the result.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    Public Property TotalPages() As Integer
      Get
        If (Me._TotalPages < 0) Then
          ' The page count is computed lazily from TotalRecords, which may itself run a count
          ' query.
          Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
        End If
        Return Me._TotalPages
    
      End Get
      Set
        Me._TotalPages = value
      End Set
    End Property
    ''' <summary>
    ''' -1 means unknown. BindPaginationControls then keeps Next and Last enabled.
    ''' </summary>
    Protected _TotalPages As Integer = -1

    
    Public Property DisplayLastPage() As Boolean
    
      Get
        Return Me._DisplayLastPage
      End Get
    
      Set
        Me._DisplayLastPage = value
      End Set
    End Property
    Protected _DisplayLastPage As Boolean 

    
    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set
        Me._CurrentSortOrder = value
      End Set
    End Property

    ' Create Property for Datasource
    
    Public Shadows Property DataSource() As JobApplicationSystem.Business.PositionsRecord()
      Get
        Return CType(Me._DataSource,JobApplicationSystem.Business.PositionsRecord())
      End Get
      Set
        Me._DataSource = value
      End Set
    End Property


    
      Public ReadOnly Property FilterButton() As JobApplicationSystem.UI.IThemeButtonMobile
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), JobApplicationSystem.UI.IThemeButtonMobile)
        End Get
      End Property

          
      Public ReadOnly Property MenuButton() As JobApplicationSystem.UI.IThemeButtonMobile
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MenuButton"), JobApplicationSystem.UI.IThemeButtonMobile)
        End Get
      End Property

          
      Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
      End Property

      
      Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList)
        End Get
      End Property
      
        Public ReadOnly Property Pagination() As JobApplicationSystem.UI.IInfinitePaginationMobile
          Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), JobApplicationSystem.UI.IInfinitePaginationMobile)
          End Get
        End Property
    
          
      Public ReadOnly Property SearchButton() As JobApplicationSystem.UI.IThemeButtonMobile
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), JobApplicationSystem.UI.IThemeButtonMobile)
        End Get
      End Property

        
      Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
        End Get
      End Property
            
    
      Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label 
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label)
        End Get
      
      End Property
      

      
      Public ReadOnly Property Title2() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title2"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      
      Public ReadOnly Property TitleFilter() As System.Web.UI.WebControls.DropDownList 
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleFilter"), System.Web.UI.WebControls.DropDownList)
        End Get
      
      End Property
      
    
      Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal 
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
      
      End Property
      



#End Region

  
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) as String
      ' This function is a Callback used to make final changes to the url
      ' before redirect occurs. It follows the same logic as the
      ' EvaluateExpressions function making it possible to specify expressions
      ' that are evaluated at runtime in the URL.
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) as String
      ' This function is a Callback used to make final changes to the url
      ' before redirect occurs. It follows the same logic as the
      ' EvaluateExpressions function making it possible to specify expressions
      ' that are evaluated at runtime in the URL.
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      ' This function is used on the same lines as Modify Redirect URL, but is used
      ' to evaluate expressions in controls. For example, this function is used by
      ' by a EditRecord Button's URL to evaluate the parameter.
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl
        ' A URL with "{" expressions needs a selected row to supply the record. Without one, this
        ' throws a localized error.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As PositionsRecord = Nothing
        if recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      return url
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
      ' This function is used on the same lines as Modify Redirect URL, but is used
      ' to evaluate expressions in controls. For example, this function is used by
      ' by a EditRecord Button's URL to evaluate the parameter.
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As PositionsRecord = Nothing
        if recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        If includeSession Then
          Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
          Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
        End If
      End If
      return url
    End Function

    Public Overridable Function GetSelectedRecordIndex() As Integer
      Dim counter As Integer = 0
      Dim recControl As PositionsTableControlRow
      For Each recControl In Me.GetRecordControls()
        If recControl.SelectRow.Checked Then
          Return counter
        End If
        counter += 1
      Next
      ' The index counts all row controls, on every loaded page, in control-tree order. It is -1
      ' when no row is checked.
      Return -1
    End Function

    Public Overridable Function GetSelectedRecordControl() As PositionsTableControlRow
      Dim selectedList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If
      ' Only the first checked row is used when several are checked.
      return selectedList(0)
    End Function

    Public Overridable Function GetSelectedRecordControls() As PositionsTableControlRow()

      Dim selectedList As ArrayList = New ArrayList(25)
      Dim recControl As PositionsTableControlRow
      For Each recControl In Me.GetRecordControls()
        If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
          selectedList.Add(recControl)
        End If
      Next
      Return CType(selectedList.ToArray(GetType(PositionsTableControlRow)), PositionsTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      Dim recList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
      ' At least one row must be selected, or this throws a localized error.
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      
      Dim recCtl As PositionsTableControlRow
      For Each recCtl In recList
        ' A deferred delete only hides the row and records its id. The database delete happens in
        ' SaveData.
        If deferDeletion Then
          If Not recCtl.IsNewRecord Then
            
            Me.AddToDeletedRecordIds(recCtl)
          End If
          recCtl.Visible = false
          
          recCtl.SelectRow.Checked = False
        Else
        
          ' An immediate delete reloads the table in PreRender using the current sort, search and
          ' filter.
          recCtl.Delete()
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the most recent data from the database. This happens in PreRender event
          ' based on the current sort, search and filter criteria.
          Me.DataChanged = True
          Me.ResetData = True
        End If
      Next
  
    End Sub

    Public Overridable Function GetRecordControls() As PositionsTableControlRow()
      Dim recList As List(Of PositionsTableControlRow) = New List(Of PositionsTableControlRow)()
      Dim recControl As PositionsTableControlRow
      ' This collects rows from every page's child repeater, in control-tree order.
      For Each ctl As Control In BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "PositionsTableControlRow")
        recControl = CType(ctl,PositionsTableControlRow)
        recList.Add(recControl)
      Next

      Return recList.ToArray()
    End Function

    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
      Get 
        ' The hosting page must derive from BaseApplicationPage, or this cast throws
        ' InvalidCastException.
        return CType(MyBase.Page,JobApplicationSystem.UI.BaseApplicationPage)
      End Get
    End Property

End Class

  
End Namespace
