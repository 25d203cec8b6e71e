' Shows a paged, filterable table of application records. On each request it restores filter, sort
' and paging state from session and view state. It turns the last-name selector, the department
' selector and the search box into a WhereClause, loads one page of ApplicationsRecord rows and
' binds them to a repeater of ApplicationsTableControlRow controls. Button and pagination handlers
' only change state and set DataChanged; the query and bind happen once, in Control_PreRender,
' inside a transaction. The same join, where clause and sort order feed the Excel/CSV, PDF and
' Word exports, and a session-based overload of CreateWhereClause serves search-box autocompletion
' without the control tree.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Buttons = BaseClasses.Web.UI.ButtonControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


Imports System.Web.UI.WebControls.WebControl
#End Region

  
Namespace Controls.Group_By_Applications_Table

''' <summary>
''' Keeps the table-level state here: sort order, page index and size, cached record and page
''' counts, and the bracketed list of pending deletions. Each row's data stays in its
''' ApplicationsTableControlRow. Child controls are not held in fields; the helper properties find
''' them by ID every time they are read.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl
    
        ''' <summary>
        ''' Delegate bound with AddressOf to this control's EvaluateFormula, so code that holds only
        ''' the delegate still evaluates formulas with this control as the calling control. The
        ''' overload used is the one whose signature matches the delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula 

  
    
        ''' <summary>
        ''' A value of -1 means "not counted yet". The TotalRecords getter runs a count query on its
        ''' first read and caches the result here. LoadData sets it to 0 when the where clause says
        ''' no query should run.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        
        ''' <summary>
        ''' A value of -1 means the page count is unknown, and BindPaginationControls then leaves
        ''' Next and Last enabled. A value of 0 disables both buttons. It is set through the
        ''' TotalPages property, either directly or from the TotalRecords setter.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        
        ''' <summary>
        ''' Set by the LastPage button, or by LoadData when the requested page comes back empty.
        ''' While it is True, LoadData computes PageIndex from the record count instead of using the
        ''' stored index.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
        
#Region "Section for the Order By Actions event"

    ''' <summary>
    ''' Starts as Nothing. Control_Init or LoadViewState gives it a value,
    ''' OrderSort_SelectedIndexChanged and the reset paths change it, and CreateOrderBy hands this
    ''' same object to every query and export.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing
    
#End Region

#Region "Initialize Control"
        
        ''' <summary>
        ''' Runs on Init, which comes before view state is loaded. On the first request only, it
        ''' seeds the sort list, both quick selectors and the search box from session; when nothing
        ''' is in session, the selectors fall back to a URL formula. On every request it then
        ''' restores sort order, page size and page index from session, and on postbacks
        ''' LoadViewState may override these values afterwards.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Initialize the filter and sort controls from the session.
    
            
        If Not Me.Page.IsPostBack Then
                
            Dim initValues As String = ""
                
            ' OrderSort has only one saved value, the SelectedValue written by
            ' SaveControlsToSession, so no splitting is needed here.
            If Me.InSession(Me.OrderSort) Then
                initValues = Me.GetFromSession(Me.OrderSort)
            End If
                
            ' A saved value equal to the literal "Search for" or to the localized
            ' Txt:SearchForEllipsis text is the search-box hint, not a user choice, so it is
            ' dropped. The comparison ignores case.
            If (StringUtils.InvariantEquals(initValues, "Search for", True)) Or (StringUtils.InvariantEquals(initValues, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initValues = ""
            End If
            If (initValues <> "") Then
                ' The saved value is added as an item before it is selected, because setting
                ' SelectedValue to a value that is not in a DropDownList throws. The full option
                ' list is built later by PopulateOrderSort, during DataBind.
                Me.OrderSort.Items.Add(New ListItem(initValues, initValues)) 
                Me.OrderSort.SelectedValue = initValues
            End If
            
        End If
    
        
        If Not Me.Page.IsPostBack Then
                
            Dim initValues As String = ""
                
            If Me.InSession(Me.LastNameFilter) Then
                initValues = Me.GetFromSession(Me.LastNameFilter)
            Else
                ' With no session entry, the initial selection comes from evaluating the formula
                ' URL("LastName") through EvaluateFormula. An empty result leaves the selector
                ' unselected.
                initValues = Me.EvaluateFormula("URL(""LastName"")")
            End If
                
            If (StringUtils.InvariantEquals(initValues, "Search for", True)) Or (StringUtils.InvariantEquals(initValues, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initValues = ""
            End If
            If (initValues <> "") Then
                ' The saved form carries a comma before every value. For example, ",Smith,Lee"
                ' splits into "", "Smith" and "Lee", and the leading empty piece is skipped by the
                ' check below.
                Dim initValuesArr As String() = initValues.Split(",")
            
                Dim idx As Integer = 0
            
                For Each initValue As String In initValuesArr               
                    ' Only an empty piece met before any item has been added is skipped. An empty
                    ' piece later in the string is added as an empty item.
                    If (idx = 0) AndAlso (initValue.ToString().Equals("")) Then
                        Continue For
                    End If
            
            
                    Me.LastNameFilter.Items.Add(initValue)
                    ' Items(idx) is the item that was just added, as long as the selector started
                    ' the request with no items.
                    Me.LastNameFilter.Items(idx).Selected = True
                    idx += 1
                Next
             
                Dim li As ListItem
                ' Every item that was restored ends up selected, whatever the loop above did, so
                ' the selector shows exactly the saved values as chosen.
                For Each li In Me.LastNameFilter.Items
                    li.Selected = True
                Next
            End If
            
        End If
    
        
        If Not Me.Page.IsPostBack Then
                
            Dim initValues As String = ""
                
            If Me.InSession(Me.NameFilter) Then
                initValues = Me.GetFromSession(Me.NameFilter)
            Else
                ' The department selector follows the same rules as the last-name selector:
                ' session value first, then the URL("Name") formula, comma-split with the leading
                ' empty piece skipped.
                initValues = Me.EvaluateFormula("URL(""Name"")")
            End If
                
            If (StringUtils.InvariantEquals(initValues, "Search for", True)) Or (StringUtils.InvariantEquals(initValues, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initValues = ""
            End If
            If (initValues <> "") Then
                Dim initValuesArr As String() = initValues.Split(",")
            
                Dim idx As Integer = 0
            
                For Each initValue As String In initValuesArr               
                    If (idx = 0) AndAlso (initValue.ToString().Equals("")) Then
                        Continue For
                    End If
            
            
                    Me.NameFilter.Items.Add(initValue)
                    Me.NameFilter.Items(idx).Selected = True
                    idx += 1
                Next
             
                Dim li As ListItem
                For Each li In Me.NameFilter.Items
                    li.Selected = True
                Next
            End If
            
        End If
    
        
        If Not Me.Page.IsPostBack Then
                
            Dim initValues As String = ""
                
            If Me.InSession(Me.SearchText) Then
                initValues = Me.GetFromSession(Me.SearchText)
            End If
                
            If (StringUtils.InvariantEquals(initValues, "Search for", True)) Or (StringUtils.InvariantEquals(initValues, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initValues = ""
            End If
            If (initValues <> "") Then
                ' Only a real saved search string is put back into the box. An empty value leaves
                ' the box for the client-side hint script registered in Control_Load.
                Me.SearchText.Text = initValues
            End If
            
        End If
    
            ' The sort order is kept in session as XML from OrderBy.ToXmlString. Without it, a
            ' fresh OrderBy(True, False) is used, and ResetControl and LoadViewState use the same
            ' constructor.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
                
            ' Page size defaults to "10" and page index to "0" when nothing is in session. CInt
            ' throws if the stored text is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    
        End Sub
    
        ''' <summary>
        ''' Runs on every request. First it copies the current filter and search values into the
        ''' _Ajax session entries that the autocompletion path reads. Then it attaches the click and
        ''' change handlers, which has to happen again on each request because handlers added with
        ''' AddHandler do not carry over between requests.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup the event handlers.
        
        SaveControlsToSession_Ajax()
        
        ' Setup the pagination events.
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        ' The pagination handlers only change PageIndex, PageSize or DisplayLastPage and set
        ' DataChanged. The new page is fetched later, in Control_PreRender.
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        
        
        Dim ajaxCallBackScript As String = ""
        
        ajaxCallBackScript &= ""
        
        ' Setup the button events.
        
        AddHandler ExcelButton.Click, AddressOf ExcelButton_Click
        
        AddHandler ImportButton.Click, AddressOf ImportButton_Click
        
        AddHandler NewButton.Click, AddressOf NewButton_Click
        
        AddHandler PDFButton.Click, AddressOf PDFButton_Click
        
        AddHandler ResetButton.Click, AddressOf ResetButton_Click
        
        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        
        AddHandler WordButton.Click, AddressOf WordButton_Click
        
        
        ' ActionsButton, FilterButton and FiltersButton are theme wrappers, so the handler goes on
        ' the inner Button they expose rather than on the wrapper itself.
        AddHandler ActionsButton.Button.Click, AddressOf ActionsButton_Click
        
        AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click
        
        AddHandler FiltersButton.Button.Click, AddressOf FiltersButton_Click
        
        
        ' Setup the filter and sort events.
        
        AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
        ' A change in either quick selector only sets DataChanged. The new selection is read by
        ' CreateWhereClause when PreRender reloads the data.
        AddHandler Me.LastNameFilter.SelectedIndexChanged, AddressOf LastNameFilter_SelectedIndexChanged
        AddHandler Me.NameFilter.SelectedIndexChanged, AddressOf NameFilter_SelectedIndexChanged
        
               ' Registers a startup script that gives the setSearchBoxText client function the
               ' localized hint text and the search box's client ID. It pairs with the onfocus and
               ' onblur handlers set in SetSearchText.
               ScriptManager.RegisterStartupScript(Me, Me.GetType, "SearchTextSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & SearchText.ClientID & """);", True)
                   
        End Sub


        ''' <summary>
        ''' Fills DataSource with the current page of records. The order is: build the join and
        ''' where clause, stop early if the where clause forbids a query, get the sort order, fix
        ''' PageIndex for last-page requests and invalid values, then either re-read pending rows or
        ''' query one page. An empty page triggers one retry on the last page, and finally the new
        ''' blank rows are put on top. Any failure is re-thrown with the inner exception's message
        ''' added.
        ''' </summary>
        Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
        
        ' Use a compound join filter to join the tables used by the filters.
        
        Dim join As CompoundFilter = CreateCompoundJoinFilter() 
        
        
        ' CreateWhereClause reads the live selector and search controls, so LoadData has to run
        ' after the postback values have been loaded into those controls.
        Dim where As WhereClause = CreateWhereClause()
        
        ' RunQuery False on the where clause means the filters cannot match anything. The database
        ' is not queried at all, and the table shows only rows that are being added.
        If where IsNot Nothing AndAlso Not where.RunQuery Then
            Dim _ArrList As New System.Collections.ArrayList(0)
        
            ' Converting an empty ArrayList gives a typed, zero-length ApplicationsRecord array,
            ' so DataSource is empty rather than Nothing.
            Me.DataSource = DirectCast(_ArrList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            
            ' AddNewRecords still runs here, so rows the user is in the middle of adding survive a
            ' filter that matches nothing.
            Me.AddNewRecords()
        
            ' With both counts at 0, BindPaginationControls shows page "0" and disables Next and
            ' Last.
            Me._TotalRecords = 0
            Me._TotalPages = 0
            
            Return
        End If
        
        ' Create the order by
        
        Dim sortOrder As OrderBy = CreateOrderBy()
        
        ' Get the pagesize from the pagesize control.
        Me.GetPageSize()
        
        ' Check to see if the DisplayLastPage flag is set
        If Me.DisplayLastPage Then
            ' The record count is reused if it was already computed in this request; otherwise it
            ' is counted with freshly built filters. For example, 23 records with PageSize 10 give
            ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
            Dim recordCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
            Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
            ' With no records, pageCount is 0 and PageIndex becomes -1, which the check just below
            ' raises back to 0.
            Me.PageIndex = pageCount - 1
        End If
        
        ' Make sure the pageindex is valid
        If Me.PageIndex < 0 Then Me.PageIndex = 0
        
        ' Make sure the PageSize is more than 1
        If Me.PageSize < 1 Then Me.PageSize = 1
        
        ' When blank rows were requested, the database is not queried again. The rows on screen
        ' are rebuilt from their controls instead, so edits the user has not saved are kept while
        ' the new rows are added.
        If Me.AddNewRecord > 0 Then
            Dim arrayList As New ArrayList
            Dim recCtl As Group_By_Applications_Table.ApplicationsTableControlRow
            For Each recCtl In Me.GetRecordControls()
        
                If Not recCtl.IsNewRecord Then
                
                    ' Each existing row re-reads its record and copies the values from its input
                    ' controls into it. The edited record then becomes that row's DataSource.
                    recCtl.DataSource = recCtl.GetRecord()
                    recCtl.GetUIData()
        
                    arrayList.Add(recCtl.DataSource)
                    ' UIData is filled in the same order as the array below, because DataBind
                    ' pairs UIData(i) with DataSource(i).
                    Me.UIData.Add(recCtl.PreservedUIData())
                End If
            Next
            Me.DataSource = DirectCast(arrayList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
        
        Else
            ' Get the records from the database
            Me.DataSource = Me.GetRecords(join, where, sortOrder, Me.PageIndex, Me.PageSize)
        
        End If
        
        ' Turn on the DisplayLastPage flag if the current page is empty.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
            ' If the requested page came back empty, for example after Next was pressed on the
            ' last page or the last record on a page was deleted, LoadData runs once more showing
            ' the last page. The recursion stops because DisplayLastPage is now True.
            Me.DisplayLastPage = True
            Me.LoadData()
            Return
        End If
        
        ' Add the new record after sorting, so it doesn't get sorted right away.
        Me.AddNewRecords()
        
        Catch ex As Exception
           ' The new exception gets ex.InnerException, not ex, as its inner exception. Its message
           ' joins the outer and inner messages, which Control_PreRender then shows as an alert.
           Dim errorMessage As String = ex.Message
           If Not ex.InnerException Is Nothing Then
              errorMessage = errorMessage & " InnerException: " & ex.InnerException.Message
           End If
           Throw New Exception(errorMessage, ex.InnerException)
        End Try
                  
          
        End Sub
        
#Region "Get Records from Database"
        ' This region includes code to read records from the database.
        ' Two of the methods are just helper functions.
        ' The primary method is GetRecords. 
            
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
        
        ' Select only the columns that will be displayed, removing Expensive un-necessary columns
        Dim _SelectedColumns As ColumnList = New ColumnList
        
        ' _SelectedColumns is created empty just above, so this branch runs: the query returns all
        ' columns and passes Me.PageIndex and Me.PageSize rather than the pageIndex and pageSize
        ' parameters.
        If _SelectedColumns.Count = 0 Then
            ' Return all records
            Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End If
        
        Dim t As New JobApplicationSystem.Business.ApplicationsTable
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(_SelectedColumns)
        ' Ordering by Expression column not supported when ExpandForeignKeyColumns is True
        orderBy.ExpandForeignKeyColums = False
        ' When specific columns are chosen, foreign-key expansion is turned off on the shared sort
        ' order, because ordering by an expression column is not allowed while it is on.
        ' CreateOrderBy returns CurrentSortOrder itself, so this flag stays set on that object.
        Dim recList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return DirectCast(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
        
        End Function
  
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        
            ' Select only the columns that will be displayed, removing Expensive un-necessary columns
            Dim _SelectedColumns As ColumnList = New ColumnList
        
            ' As in GetRecords, the column list starts empty, so the count comes from
            ' BaseApplicationsTable.GetRecordCount with the same join and where clause.
            If _SelectedColumns.Count = 0 Then
                ' Return all records
                Return BaseApplicationsTable.GetRecordCount(join, where)
            End If
        
            Dim t As New ApplicationsTable
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(_SelectedColumns)
            Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function
        
#End Region
  
    
        ''' <summary>
        ''' Binds the loaded page to the screen. It clears this control's session entries, stops if
        ''' nothing was loaded, prefetches foreign-key display values, sets up pagination, binds
        ''' each repeater row to its record and any preserved UI data, hides rows that are marked
        ''' for deletion, refreshes the filter, sort and button controls, and finally sets which
        ''' rows are expanded.
        ''' </summary>
        Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from
        ' the database record. The following code transfers data from the
        ' DataSource property into the user inteface controls (text boxes, labels, etc.)
        ' You may modify this method, but typically this is not required.
        
        MyBase.DataBind()
        ' The session entries are cleared once the values are back in the controls.
        ' SaveControlsToSession writes them again when the page needs them, for example before the
        ' New popup opens.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
            
        ' Setup the pre-fetch behavior of this database query
        Me.PreFetchForeignKeyValues()
        
        ' Pagination is bound from DataSource, PageIndex and the cached page count, so it must run
        ' after LoadData and does not depend on the repeater.
        Me.BindPaginationControls() 
    

        ' Setup the repeater control.
        ' Bind the record controls to data from the records
        Dim myRepeater As Repeater = CType(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
        
        ' Without the repeater in the template there is nothing to bind rows to, so the filter and
        ' button setup below is skipped as well.
        If myRepeater Is Nothing Then Return
        myRepeater.DataSource = DataSource
        myRepeater.DataBind()
                    
        Dim recordIndex As Integer = 0
        For Each repItem As RepeaterItem In myRepeater.Items      
            
            ' Get the DataControl at the current index and bind it to its record
            Dim recControl As Group_By_Applications_Table.ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), Group_By_Applications_Table.ApplicationsTableControlRow)
            
            ' Repeater items are created one per DataSource element in order, so recordIndex
            ' points at the record that produced this item.
            recControl.DataSource = Me.DataSource(recordIndex)
            If Me.UIData.Count > recordIndex Then
                ' UIData only has entries for rows that were rebuilt or added in LoadData or
                ' AddNewRecords. Rows with a higher index get no preserved UI data.
                recControl.PreviousUIData = Me.UIData(recordIndex)
            End If
            recControl.DataBind()
                
            ' A row whose id is in DeletedRecordIds is still bound but hidden, so the user no
            ' longer sees it while the actual delete waits for SaveData.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            
            recordIndex += 1
        Next
            
        ' The selectors and sort list are repopulated after the rows are bound. They read their
        ' previous selection from the controls or from session, so the values restored in
        ' Control_Init are not lost.
        Me.SetLastNameFilter() 
        Me.SetLastNameLabel1() 
        Me.SetNameFilter() 
        Me.SetNameLabel() 
        Me.SetOrderSort() 
        Me.SetSearchText() 
        Me.SetSortByLabel() 
        Me.SetExcelButton() 
        Me.SetImportButton() 
        Me.SetNewButton() 
        Me.SetPDFButton() 
        Me.SetResetButton() 
        Me.SetSearchButton() 
        Me.SetWordButton() 
        Me.SetActionsButton() 
        Me.SetFilterButton() 
        Me.SetFiltersButton() 

        ' Only the first row, at index 0, shows its alternate detail row with the expanded icon;
        ' every other row hides it and uses the collapsed icon. isFirstRowInTable is never changed
        ' from True, so the test depends only on rowIndex.
        Dim isFirstRowInTable As Boolean = True
        Dim recControls() As ApplicationsTableControlRow = Me.GetRecordControls()
        For rowIndex As Integer = 0 To recControls.Length - 1
            Dim altRow As Control = MiscUtils.FindControlRecursively(recControls(rowIndex), "ApplicationsTableControlAltRow")
            If altRow IsNot Nothing Then
                If isFirstRowInTable AndAlso rowIndex = 0 Then
                    altRow.Visible = True
                    recControls(rowIndex).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                    recControls(rowIndex).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
                    recControls(rowIndex).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
                Else
                    altRow.Visible = False
                    recControls(rowIndex).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                    recControls(rowIndex).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
                    recControls(rowIndex).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
                End If
            End If
        Next
            
        
        SetFormulaControls()
        SetFiltersButton()
        
    End Sub

    
        Public Overridable Sub SetFormulaControls()
            
        ' Set Formula controls on the panel
    End Sub
    
        ''' <summary>
        ''' Gives the page the whole DataSource, so JobOpeningID display values for every row can be
        ''' looked up before each row binds, instead of one row at a time.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If
        
            Me.Page.PregetDfkaRecords(ApplicationsTable.JobOpeningID, Me.DataSource)
          
    End Sub

    
        ''' <summary>
        ''' The three export buttons write a file straight into Page.Response, so they are
        ''' registered to cause a full postback rather than a partial one.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
        
    End Sub
    
#End Region

    
#Region "Formula Related Overridables"

        ''' <summary>
        ''' Every overload ends here. If no evaluator is passed, a new one is created. The variables
        ''' are cleared before the given ones are copied in, so nothing is left over when an
        ''' evaluator is reused. Then the record and this control are attached and the formula is
        ''' evaluated. A Nothing result becomes an empty string.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator
        End If
        e.Variables.Clear()
        If Not variables Is Nothing Then
            Dim keyValue As KeyValuePair(Of String, Object)
            For Each keyValue In variables
                e.Variables.Add(keyValue.Key, keyValue.Value)
            Next
        End If
        
        ' The record can be Nothing, as in SetNameLabel and the URL formulas in Control_Init. The
        ' formula then has no record fields to read from.
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        Dim result As Object
        result = e.Evaluate(formula)

        If result Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula does not format its own result. For
            ' example, a formula with no "Format(" and a format of "d" gets formatted here, while
            ' a formula that already contains "Format(" is returned through ToString unchanged.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
    
        Return result.ToString
    
        End Function
    
        ''' <summary>
        ''' Each shorter overload fills in defaults before calling the six-argument version:
        ''' includeDS True unless it is given, and format, variables and evaluator Nothing unless
        ''' they are given.
        ''' </summary>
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
  
#End Region

#Region "Helper Functions"
        
        ''' <summary>
        ''' Used to clear the table back to its start state. It clears both selectors, the sort list
        ''' and the search box, restores the sort order from session (or uses a new default), and
        ''' goes back to the first page.
        ''' </summary>
        Public Overridable Sub ResetControl()
        Me.LastNameFilter.ClearSelection()
        Me.NameFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = ""
        ' The current sort order is cleared before it is replaced, so an OrderBy object that other
        ' code still holds also ends up empty.
        Me.CurrentSortOrder.Reset()
    
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(true, false)
        
        End If
        
            ' Going back to page 0 keeps the index inside the range of the unfiltered result,
            ' which may have a different number of pages.
            Me.PageIndex = 0
            
        End Sub

        Public Overridable Sub ResetPageControl()
        
            ' Sets only the page index. Filters and sort order are left as they are.
            Me.PageIndex = 0
            
        End Sub
        
#End Region

#Region "Update Database contents."
' This region includes generated methods used to create, update, and delete
' records in the UI, as they are attached to the database. 
        
        Protected Overridable Sub BindPaginationControls()
        
            ' Setup the pagination controls.

            ' Bind the buttons for ApplicationsTableControl pagination.

        Dim currentRecordCount As Integer = DbUtils.GetCreatedRecords(Me.DataSource).Length
        ' Fills the pagination controls from the current state. The page number shown is 1-based,
        ' and "0" is shown when the current page holds no records from GetCreatedRecords. First
        ' and Previous are disabled on index 0.
        If currentRecordCount > 0 Then
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        
        ' FirstPage
        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        
        ' LastPage
        If Me._TotalPages < 0 Then
            ' A negative _TotalPages means the pages were not counted in this request, so Last
            ' stays enabled rather than running a count query just to decide.
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' For example, with TotalPages 3 the button is disabled only when PageIndex is 2. The
            ' comparison uses the TotalPages property, which here just returns the positive cached
            ' value.
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        
        ' NextPage
        If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            
        
        ' PreviousPage
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            
        End Sub
        
        ''' <summary>
        ''' Writes the table's pending work to the database. Rows marked for deletion are deleted.
        ''' Visible rows save themselves, and hidden rows that are not marked are skipped. Then the
        ''' control sets itself to reload, treats every row as existing, and forgets the deletion
        ''' list.
        ''' </summary>
        Public Overridable Sub SaveData()
        ' The following code saves the data from the DataSource property into the
        ' database and into any other persistant storage that may be appropriate.
        ' You may modify this method, but typically this is not required.
        
        
        Dim recCtl As ApplicationsTableControlRow 
        For Each  recCtl  In Me.GetRecordControls()
        
            ' The deletion check comes first, so a marked row is deleted even though DataBind has
            ' hidden it. Hiding alone would otherwise make the row be skipped.
            If Me.InDeletedRecordIds(recCtl) Then
                ' Delete any pending deletes
                recCtl.Delete()
            
            ElseIf recCtl.Visible Then
            
                recCtl.SaveData()
            
            End If
            
        Next
        
           
        ' DataChanged and ResetData make Control_PreRender reload and rebind. ResetData also makes
        ' AddNewRecords skip collecting new rows from the old controls, since those rows are now
        ' saved.
        Me.DataChanged = True
        Me.ResetData = True
           
        Dim recControl As Group_By_Applications_Table.ApplicationsTableControlRow
                For Each  recControl  In Me.GetRecordControls()
                    ' Rows that were just saved are no longer new, so AddToDeletedRecordIds and
                    ' AddNewRecords treat them as stored records from now on.
                    recControl.IsNewRecord = False
                Next
            
            ' The deletions have been carried out, so the list is cleared and SaveViewState and
            ' SaveControlsToSession store Nothing for it.
            Me.DeletedRecordIds = Nothing
           
    End Sub
    
#End Region

        
#Region "Create Filter and Where Expression"
        
        ''' <summary>
        ''' Builds the table joins the filters need. The department selector compares
        ''' BaseDepartmentsTable.Name, so when it has a selection the query joins Applications to
        ''' Job Openings on JobOpeningID = ID0, and Job Openings to Departments on DepartmentID =
        ''' ID0. With no department selection, the filter is empty.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        
            ' Create Compound Join Filter. This join filter is used to join tables.
            Dim compoundFilter As CompoundFilter = New CompoundFilter()
        
            ' Add joins for Tables "Job Openings" and "Departments" when a department is selected.
            
            If MiscUtils.IsValueSelected(Me.NameFilter) Then
                compoundFilter.AddJoin(ApplicationsTable.JobOpeningID, Nothing, BaseJobOpeningsTable.ID0, Nothing)
                compoundFilter.AddJoin(BaseJobOpeningsTable.DepartmentID, Nothing, BaseDepartmentsTable.ID0, Nothing)
            End If
            
        
            Return compoundFilter
        
        End Function

        
        
        ''' <summary>
        ''' Returns CurrentSortOrder itself, not a copy, so any change a caller makes to the result,
        ''' such as GetRecords turning off foreign-key expansion, also changes the table's sort
        ''' state.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
        
            Return CurrentSortOrder
        
        End Function

        
        
        ''' <summary>
        ''' Builds the filter from the live controls. Selected last names are combined with OR,
        ''' selected department names with OR, and the search text becomes a Contains test on
        ''' LastName; the three groups are combined with AND. The department group needs the join
        ''' from CreateCompoundJoinFilter.
        ''' </summary>
        Public Overridable Overloads Function CreateWhereClause() As WhereClause
            ' Clears InnerFilter on the shared ApplicationsTable.Instance, so a filter left there
            ' by earlier code is not added to this query.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
                        
            Dim isAdded As Boolean = False
            ' Compose the other web controls into the WhereClause.
        
            If MiscUtils.IsValueSelected(Me.LastNameFilter) Then
            
                isAdded = True
            
                ' Create a where clause for the values selected within the filter control "LastNameFilter".
                Dim anyValueSelectedCount_LastNameFilter As Integer = 0
                
                Dim eachItem As ListItem
                ' The selected items are counted first, so the next loop can tell whether a
                ' placeholder value was chosen together with real values.
                For Each eachItem In Me.LastNameFilter.Items
                    If eachItem.Selected Then
                        anyValueSelectedCount_LastNameFilter += 1
                    End If
                Next
            
                Dim whereFilter_LastNameFilter As WhereClause = New WhereClause()
                
                For Each eachItem In Me.LastNameFilter.Items
                    If eachItem.Selected Then
                        ' The "--ANY--" or "--PLEASE_SELECT--" placeholder is deselected when
                        ' other values are also selected. For example, {--ANY--, Smith} gives a
                        ' count of 2, so --ANY-- is dropped and only LastName = 'Smith' is added.
                        ' This changes the control's own selection.
                        If eachItem.Value = "--ANY--" OrElse eachItem.Value = "--PLEASE_SELECT--" Then
                            If anyValueSelectedCount_LastNameFilter > 1 Then
                                eachItem.Selected = False
                            End If
                        End If
                        If eachItem.Selected Then
                                whereFilter_LastNameFilter.iOR(ApplicationsTable.LastName, BaseFilter.ComparisonOperator.EqualsTo, eachItem.Value, False, False)
                             
                        End If
                        
                    End If
                Next
                ' All selected last names are combined with OR into one group, and the group is
                ' added to the main clause with AND, so a record must match one of the names and
                ' also the other filters.
                wc.iAND(whereFilter_LastNameFilter)
                
            End If
            If MiscUtils.IsValueSelected(Me.NameFilter) Then
            
                isAdded = True
            
                ' Create a where clause for the values selected within the filter control "NameFilter".
                Dim anyValueSelectedCount_NameFilter As Integer = 0
                
                Dim eachItem As ListItem
                For Each eachItem In Me.NameFilter.Items
                    If eachItem.Selected Then
                        anyValueSelectedCount_NameFilter += 1
                    End If
                Next
            
                Dim whereFilter_NameFilter As WhereClause = New WhereClause()
                
                For Each eachItem In Me.NameFilter.Items
                    If eachItem.Selected Then
                        If eachItem.Value = "--ANY--" OrElse eachItem.Value = "--PLEASE_SELECT--" Then
                            If anyValueSelectedCount_NameFilter > 1 Then
                                eachItem.Selected = False
                            End If
                        End If
                        If eachItem.Selected Then
                                ' The department names are compared on BaseDepartmentsTable.Name.
                                ' That only works with the two joins that CreateCompoundJoinFilter
                                ' adds when this selector has a value.
                                whereFilter_NameFilter.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, eachItem.Value, False, False)
                             
                        End If
                        
                    End If
                Next
                wc.iAND(whereFilter_NameFilter)
                
            End If
            If MiscUtils.IsValueSelected(Me.SearchText) Then
            
                ' A search box still showing the hint text, or text that starts with it, is
                ' treated as an empty search. The box is cleared in place.
                If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                    SearchText.Text = ""
                ElseIf SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                    SearchText.Text = ""
                Else
                    ' Suggestions can carry ellipses, so they are removed here. For example,
                    ' "...son Street Apart..." loses the leading dots and becomes "son Street
                    ' Apart...", then loses the trailing dots and is cut back to the last
                    ' whitespace, giving "son Street".
                    If SearchText.Text.StartsWith("...") Then
                        SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
                    End If
                    If SearchText.Text.EndsWith("...") Then
                        SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
                        Dim spaceIndex As Integer = SearchText.Text.Length - 1
                        ' The scan stops at index 1. Text with no whitespace after position 0,
                        ' such as "Smith" left from "Smith...", is therefore kept whole.
                        Do While (spaceIndex > 0) AndAlso (Not Char.IsWhiteSpace(SearchText.Text.Chars(spaceIndex)))
                            spaceIndex = spaceIndex - 1
                        Loop
                        If spaceIndex > 0 Then
                            SearchText.Text = SearchText.Text.Substring(0, spaceIndex)
                        End If
                    End If
                End If
                Dim selectedValue_SearchText As String = MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText))
                
                ' The check is repeated because the cleanup above may have emptied the box. With
                ' an empty box, no search condition is added.
                If MiscUtils.IsValueSelected(SearchText) Then
                    Dim whereFilter_SearchText As WhereClause = New WhereClause()
                            
                    Dim columnList_SearchText As new ColumnList()
                    columnList_SearchText.Add(ApplicationsTable.LastName, True)
                    For Each selectedColumn_SearchText As BaseColumn In columnList_SearchText
        
                         ' The search value is read again through MiscUtils.GetSelectedValue with
                         ' the session value as second argument, and LastName is tested with
                         ' Contains.
                         whereFilter_SearchText.iOR(selectedColumn_SearchText, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText)), True, False)
                    Next
                
                    wc.iAND(whereFilter_SearchText)
                
                End If
                
            End If
        
        
            Return wc
                
        End Function
  
        ''' <summary>
        ''' The overload used by autocompletion, which runs without the posted control tree. The
        ''' filter values come from session entries whose names combine the session id, the page
        ''' path saved by SaveControlsToSession_Ajax and an _Ajax suffix. The search term is taken
        ''' from the parameters, and the AutoTypeAheadSearch mode decides between a prefix test and
        ''' a plain Contains test.
        ''' </summary>
        Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
                        
            Dim isAdded As Boolean = False
              
            ' Compose the other web controls into the WhereClause.
            
            ' Create a where clause for the filter LastNameFilter.
            ' This code creates the where clause based on the selected values of the filter control LastNameFilter.
            Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            ' CType returns Nothing when the entry is missing. MiscUtils.IsValueSelected then
            ' decides whether the filter applies at all.
            Dim selectedValue_LastNameFilter As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "LastNameFilter_Ajax"), String)
            
            If MiscUtils.IsValueSelected(selectedValue_LastNameFilter) Then
            
                isAdded = True
            
                If Not IsNothing(selectedValue_LastNameFilter) Then
                    Dim filterValues_LastNameFilter As String() = selectedValue_LastNameFilter.Split(",")
                
                    Dim anyValueSelectedCount_LastNameFilter As Integer = 0
                    Dim filterControlDistinctValue_LastNameFilter As String
                    Dim whereFilter_LastNameFilter As WhereClause = New WhereClause()
                    For Each filterControlDistinctValue_LastNameFilter In filterValues_LastNameFilter
                        ' The saved value starts with a comma, for example ",Smith,Lee", so only
                        ' the empty piece met before any value has been used is skipped. The
                        ' result is LastName = 'Smith' OR LastName = 'Lee'.
                        If anyValueSelectedCount_LastNameFilter = 0 AndAlso filterControlDistinctValue_LastNameFilter.ToString().Equals("") Then
                            Continue For
                        End If
                    
                        whereFilter_LastNameFilter.iOR(ApplicationsTable.LastName, BaseFilter.ComparisonOperator.EqualsTo, filterControlDistinctValue_LastNameFilter, False, False)
                        anyValueSelectedCount_LastNameFilter += 1
                    Next
                
                    wc.iAND(whereFilter_LastNameFilter)
                End If
            End If
        
            Dim selectedValue_NameFilter As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "NameFilter_Ajax"), String)
            
            If MiscUtils.IsValueSelected(selectedValue_NameFilter) Then
            
                isAdded = True
            
                If Not IsNothing(selectedValue_NameFilter) Then
                    Dim filterValues_NameFilter As String() = selectedValue_NameFilter.Split(",")
                
                    Dim anyValueSelectedCount_NameFilter As Integer = 0
                    Dim filterControlDistinctValue_NameFilter As String
                    Dim whereFilter_NameFilter As WhereClause = New WhereClause()
                    For Each filterControlDistinctValue_NameFilter In filterValues_NameFilter
                        If anyValueSelectedCount_NameFilter = 0 AndAlso filterControlDistinctValue_NameFilter.ToString().Equals("") Then
                            Continue For
                        End If
                    
                        ' As in the parameterless overload, comparing on BaseDepartmentsTable.Name
                        ' needs the Job Openings and Departments joins.
                        ' GetAutoCompletionList_SearchText adds them for this case.
                        whereFilter_NameFilter.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, filterControlDistinctValue_NameFilter, False, False)
                        anyValueSelectedCount_NameFilter += 1
                    Next
                
                    wc.iAND(whereFilter_NameFilter)
                End If
            End If
        
        
            ' The search term applies only when the caller names SearchText as its source. The And
            ' here evaluates both conditions.
            If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
                Dim selectedValue_SearchText As String = searchText
                
                If searchText.StartsWith("...") Then
                    selectedValue_SearchText = searchText.Substring(3, searchText.Length - 3)
                End If
                
                ' The same ellipsis cleanup as the parameterless overload, but done on a local
                ' copy, with the result also trimmed. For example, "Smith Jo..." becomes "Smith
                ' Jo" and is then cut at the space to "Smith".
                If selectedValue_SearchText.EndsWith("...") Then
                    selectedValue_SearchText = selectedValue_SearchText.Substring(0, selectedValue_SearchText.Length - 3)
                    Dim spaceIndex As Integer = selectedValue_SearchText.Length - 1
                    Do While (spaceIndex > 0) AndAlso (Not Char.IsWhiteSpace(selectedValue_SearchText.Chars(spaceIndex)))
                        spaceIndex = spaceIndex - 1
                    Loop
                    
                    If spaceIndex > 0 Then
                        selectedValue_SearchText = selectedValue_SearchText.Substring(0, spaceIndex)
                    End If
                End If
                
                ' trim spaces around text
                selectedValue_SearchText = selectedValue_SearchText.Trim()
                If MiscUtils.IsValueSelected(selectedValue_SearchText) Then
                    Dim whereFilter_SearchText As WhereClause = New WhereClause()
                    
                    ' In the word-start mode a record matches when LastName starts with the term,
                    ' or contains the separator text followed by the term. For "sm" that means a
                    ' starts-with test on "sm" OR a contains test on AutoTypeAheadWordSeparators &
                    ' "sm".
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                
                        Dim columnList_SearchText As New ColumnList()
                        columnList_SearchText.Add(ApplicationsTable.LastName, True)
                        For Each selectedColumn_SearchText As BaseColumn In columnList_SearchText
        
                            whereFilter_SearchText.iOR(selectedColumn_SearchText, BaseFilter.ComparisonOperator.Starts_With, selectedValue_SearchText, True, False)
                            whereFilter_SearchText.iOR(selectedColumn_SearchText, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & selectedValue_SearchText, True, False)
                        Next
                
                    Else
                
                        Dim columnList_SearchText As New ColumnList()
                        columnList_SearchText.Add(ApplicationsTable.LastName, True)
                        For Each selectedColumn_SearchText As BaseColumn In columnList_SearchText
        
                            ' Any other mode falls back to a plain Contains test of the cleaned
                            ' term on LastName.
                            whereFilter_SearchText.iOR(selectedColumn_SearchText, BaseFilter.ComparisonOperator.Contains, selectedValue_SearchText, True, False)
                        Next
                    End If
                    wc.iAND(whereFilter_SearchText)
                
                End If
            End If
            
            Return wc
                
        End Function
        
        ''' <summary>
        ''' Returns sorted, distinct suggestions for the search box. It queries the first page of up
        ''' to count records with the session-based filters, formats each LastName, keeps the ones
        ''' that contain the typed prefix (ignoring case), and lets FormatSuggestions cut each one
        ''' to a window of at most 50 characters around the match.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String() 
            
            Dim resultList As New ArrayList()
            Dim wc As WhereClause
            Dim join As CompoundFilter = CreateCompoundJoinFilter()
            
            ' The session-driven where clause below can compare department names even when the
            ' selector itself has no selection, so the same two joins are added for that case.
            Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            Dim selectedValue_NameFilter As String = CType(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "NameFilter_Ajax"), String)
            If MiscUtils.IsValueSelected(selectedValue_NameFilter) AndAlso Not MiscUtils.IsValueSelected(Me.NameFilter) Then
                join.AddJoin(ApplicationsTable.JobOpeningID, Nothing, BaseJobOpeningsTable.ID0, Nothing)
                join.AddJoin(BaseJobOpeningsTable.DepartmentID, Nothing, BaseDepartmentsTable.ID0, Nothing)
            End If
              
            ' A count of 0 means the caller set no limit, so 10 suggestions are used.
            If count = 0 Then count = 10
            ' The separator argument is the regular-expression text "[^a-zA-Z0-9]".
            ' CreateWhereClause only adds it in front of the term, while FormatSuggestions uses it
            ' as a pattern.
            wc = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
            ' Requests page 0 with count records, so no more than count rows are checked. The loop
            ' below also stops once count suggestions have been collected.
            Dim list_DisplayField As ApplicationsRecord() = ApplicationsTable.GetRecords(join, wc, Nothing, 0, count, count)
        
            Dim rec As ApplicationsRecord = Nothing
            Dim outStrSearchText As String = ""
        
            
             For Each rec In list_DisplayField
                
                If resultList.Count >= count Then
                    Exit For
                End If
            
                outStrSearchText = rec.Format(ApplicationsTable.LastName)
                If outStrSearchText IsNot Nothing Then
            
            Dim prefixText_Iteration2 As String = prefixText
            
            ' For full-text searchable columns, only the first term that FullTextExpression does
            ' not exclude is used to find and place the match.
            If ApplicationsTable.LastName.IsFullTextSearchable Then
                        Dim fullTextExprObjectSTxt As New FullTextExpression
                        prefixText_Iteration2 = fullTextExprObjectSTxt.GetFirstNonExcludedTerm(prefixText_Iteration2)
                    End If
                    
            ' The non-empty Search String validation has been already done.
            If Not String.IsNullOrEmpty(prefixText_Iteration2) AndAlso outStrSearchText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixText_Iteration2.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
    
                ' Duplicates and blank strings are dropped inside FormatSuggestions, so resultList
                ' only grows when a new string is found.
                Dim formatSuggestionStatus As Boolean = FormatSuggestions(prefixText_Iteration2, outStrSearchText, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList, ApplicationsTable.LastName.IsFullTextSearchable)
                    If formatSuggestionStatus Then
                    
                        ' This means that we have found the maximum suggestions required, no need to process more records
                    
                    End If
                End If
            End If 
            
                Next
                
            ' Sorted in the default ArrayList order before being copied. An empty list gives a
            ' zero-length array, because retList is declared with an upper bound of -1.
            resultList.Sort()
            ' copy all of the strings into an array and return it
        
            Dim retList(resultList.Count - 1) As String
            Array.Copy(resultList.ToArray, retList, resultList.Count)
            Return retList
        End Function


        ''' <summary>
        ''' Same as the eight-argument overload, with stripHTML set to False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Turns one matching value into a display string. It finds where the prefix matches
        ''' (moving to a word start in word-start mode), cuts a window of at most columnLength
        ''' characters according to the display mode, drops the lines that do not hold the match,
        ''' and adds the result to resultList if it is new. It returns True only when an item was
        ''' added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            If stripHTML = True Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' The first position of the prefix, ignoring case in the current culture, or -1 when
            ' it is not found.
            Dim prefixIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim outStr As String = ""
            Dim regexFound As Boolean = False
            Dim isItemAddedToList As Boolean = False
            ' If autotype ahead search is set to WordsStartingWithSearchString and search text is not the first string in the resultitem then loop for the occurance of " SearchText"
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And prefixIndex <> 0 Then
                
                ' In word-start mode, when the match is not at position 0, the search looks for a
                ' separator followed by the escaped prefix. A match moves prefixIndex to the
                ' separator character and marks the match as found.
                Dim ex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If ex.IsMatch(resultItem) Then
                    prefixIndex = ex.Match(resultItem).Index
                    regexFound = True
                End If
                
                If prefixIndex >= 0 AndAlso resultItem.Chars(prefixIndex).ToString <> " " Then
                    
                    ' When the separator found is not a space, the position moves back to the
                    ' start of the non-space run. For example, "Mary-Jane Smith" with "jane" first
                    ' gives index 4 (the hyphen), and then "\S*" widens the match to "Mary-Jane",
                    ' so prefixIndex becomes 0.
                    Dim regex2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regex2.IsMatch(resultItem) Then
                        prefixIndex = regex2.Match(resultItem).Index
                        regexFound = True
                    End If
                End If
            End If
            
            ' Nothing is added unless the match is at the start, a word-start match was found, or
            ' the mode allows a match anywhere in the string.
            If prefixIndex = 0 Or regexFound = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        
                ' Display up to columnLength characters from the string
                ' Four options here: AtBeginningOfMatchedString : Search String = "xyz" and Found in "xyz def". Display "xyz def"
                '                    InMiddleOfMatchedString : Search String = "xyz" and Found in "abc xyz def". Display "... abc xyz def"
                '                    AtEndOfMatchedString : Search String = "xyz" and Found in "abc xyz". Display "abc xyz..."
                ' If number of characters is greater than column length, display ... before string and after String Depending on the where the str is found.
                
                ' ~~~~~~~~~~~~~~~~~~~ Display Found text at beginning of the matched string ~~~~~~~~~~~~~~~~~~~
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
            
                    Dim exp As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso exp.IsMatch(resultItem) Then
                        prefixIndex = exp.Match(resultItem).Index
                        regexFound = True
                    End If
                
                    ' For example, with columnLength 50, a 40-character value matched at index 5
                    ' leaves 35 characters, so the output is simply the value from index 5 onward.
                    If Len(resultItem) - prefixIndex <= columnLength Then
                        If prefixIndex = 0 Then
                            outStr = resultItem
                        Else
                            outStr = resultItem.Substring(prefixIndex)
                        End If
                       
                    Else
                        ' Longer tails are cut to about columnLength characters starting at the
                        ' match, and StringUtils.GetSubstringWithWholeWords keeps whole words.
                        outStr = StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex, prefixIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' With columnLength 50 the half offset is 25, and it is used to center the
                    ' window on the match.
                    Dim halfColumnLengthOffset As Integer = CInt(columnLength / 2)
                    
                    If Len(resultItem) <= columnLength Then
                        outStr = resultItem
                    ElseIf (prefixIndex + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - prefixIndex < halfColumnLengthOffset) Then ' Since prepending with ..., using -1 instead of -3 for offset
                        ' When the match ends at the very end of the value, or fewer than half a
                        ' window of characters follow it, the last columnLength characters are
                        ' shown, cut backward on whole words.
                        outStr = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    Else
                        If prefixIndex <= halfColumnLengthOffset Then
                            outStr = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            ' For example, a 120-character value with the match at index 60 gives
                            ' a window from 35 to 85 that extends in both directions. A match at
                            ' index 25 or earlier shows the first 50 characters instead.
                            outStr = StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex - halfColumnLengthOffset, prefixIndex - halfColumnLengthOffset + columnLength, StringUtils.Direction.Both)
                        End If
                    End If
                    
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim exp As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' Searches for the prefix again from prefixIndex onward, so the end of the
                    ' match is known. For "abc xyz def" with "xyz" at index 4, endOfMatch becomes
                    ' Max(4 + 3, 5) = 7.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(prefixIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), prefixIndex + 1) Else endOfMatch = prefixIndex + 1
                    ' The display ends at the first whitespace at or after the match's end, or at
                    ' the end of the value. In the example, the space at index 7 gives "abc xyz".
                    If exp.IsMatch(resultItem, endOfMatch) Then
                        prefixIndex = exp.Match(resultItem, endOfMatch).Index
                    Else
                        prefixIndex = resultItem.Length
                    End If
                    
                    If prefixIndex > Len(resultItem) Then
                        prefixIndex = Len(resultItem)
                    End If
                    
                    If prefixIndex <= columnLength Then
                        outStr = resultItem.Substring(0, prefixIndex)
                    Else
                        outStr = StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex - columnLength, prefixIndex, StringUtils.Direction.Backward)
                    End If
                End If
                        
                ' A match cut off by the window, or lost to the HTML stripping, means the item is
                ' not added.
                Dim relativePos As Integer = outStr.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If relativePos < 0 Then
                    Return False
                End If
            
                ' If a newline character is in the string before the search text, then remove all characters before
                Dim newLineExp As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
                Dim newLineIndexBefore As Integer = -1
                ' Matching from relativePos scans forward, so this finds the first line break at
                ' or after the start of the search text and keeps only what comes before it. For
                ' "Line one\nSmith here\nmore" with "Smith", relativePos 9 keeps "Line one\nSmith
                ' here".
                If newLineExp.IsMatch(outStr, relativePos) Then
                    newLineIndexBefore = newLineExp.Match(outStr, relativePos).Index
                End If
                If newLineIndexBefore > -1 Then ' String newline found before search text
                    outStr = outStr.Substring(0, newLineIndexBefore)
                End If
            
                ' If a newline is in the string after the search text, then remove all characters after
                Dim newLineExpAfter As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim newLineIndexAfter As Integer = -1
                ' With RightToLeft, matching from relativePos scans backward and finds the last
                ' line break before the search text; everything up to and including it is dropped.
                ' In the example, the break at index 8 leaves "Smith here".
                If newLineExpAfter.IsMatch(outStr, relativePos) Then
                    newLineIndexAfter = newLineExpAfter.Match(outStr, relativePos).Index
                End If
                If newLineIndexAfter > -1 Then ' String newline found after search text
                    outStr = outStr.Substring(newLineIndexAfter + newLineExpAfter.Match(outStr, relativePos).Length)
                End If
  
                ' Exclude blank values and duplicates
                If (Not String.IsNullOrEmpty(outStr)) AndAlso (Not resultList.Contains(outStr)) Then 
                    resultList.Add(outStr)
                    isItemAddedToList = True
                End If

            End If
            ' False also covers blanks and duplicates, so a caller cannot tell "no match" apart
            ' from "already listed".
            Return isItemAddedToList
        End Function
        
        Protected Overridable Sub GetPageSize()
        
            If Me.Pagination.PageSize.Text.Trim <> "" Then
                Try
                    
                Catch ex As Exception
            End Try
            End If
        
        End Sub 
        
        ''' <summary>
        ''' Puts rows that are not yet saved at the front of DataSource. Unless ResetData is set,
        ''' every visible repeater row still marked new becomes a fresh record built from its
        ''' non-empty inputs. Then AddNewRecord blank records go before those. The UIData of both
        ''' kinds goes in front in the same order.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
        
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(of Hashtable)
              
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
            
            ' ResetData is skipped over this whole block. After SaveData or an immediate delete,
            ' the old row controls are not collected again.
            Dim rep As Repeater= CType(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
            If rep Is Nothing Then
                Return
            End If
            
            Dim repItem As RepeaterItem
                For Each repItem In rep.Items
                    ' Loop through all rows in the table and collect the new records.
                    Dim recControl As Group_By_Applications_Table.ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), Group_By_Applications_Table.ApplicationsTableControlRow)
                    
            
                ' Hidden rows, such as new rows removed with deferred deletion, are left out, so
                ' they disappear on the next bind.
                If Not recControl.Visible Then
                    Continue For
                End If
            
                    If recControl.IsNewRecord() Then
                
                        
                            Dim rec As ApplicationsRecord = new ApplicationsRecord()
                            
                            ' Only non-empty inputs are parsed into the record. Empty inputs keep
                            ' the new record's default, and rec.Parse converts the text for the
                            ' column's type.
                            If recControl.Address.Text <> "" Then
                                rec.Parse(recControl.Address.Text, ApplicationsTable.Address)
                            End If
                            If recControl.AvaliableToStart.Text <> "" Then
                                rec.Parse(recControl.AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
                            End If
                            If recControl.City.Text <> "" Then
                                rec.Parse(recControl.City.Text, ApplicationsTable.City)
                            End If
                            If recControl.EmailAddress.Text <> "" Then
                                rec.Parse(recControl.EmailAddress.Text, ApplicationsTable.EmailAddress)
                            End If
                            If recControl.FirstName.Text <> "" Then
                                rec.Parse(recControl.FirstName.Text, ApplicationsTable.FirstName)
                            End If
                            If recControl.HomePhone.Text <> "" Then
                                rec.Parse(recControl.HomePhone.Text, ApplicationsTable.HomePhone)
                            End If
                            If recControl.JobOpeningID.Text <> "" Then
                                rec.Parse(recControl.JobOpeningID.Text, ApplicationsTable.JobOpeningID)
                            End If
                            If recControl.SSN.Text <> "" Then
                                rec.Parse(recControl.SSN.Text, ApplicationsTable.SSN)
                            End If
                            If recControl.State.Text <> "" Then
                                rec.Parse(recControl.State.Text, ApplicationsTable.State)
                            End If
                            If recControl.WorkPhone.Text <> "" Then
                                rec.Parse(recControl.WorkPhone.Text, ApplicationsTable.WorkPhone)
                            End If
                            If recControl.ZIP.Text <> "" Then
                                rec.Parse(recControl.ZIP.Text, ApplicationsTable.ZIP)
                            End If
                            
                            ' Each row's UI data is added next to its record, so index i in
                            ' newUIDataList matches index i in newRecordList.
                            newUIDataList.Add (recControl.PreservedUIData())
                            newRecordList.Add(rec)
                        End If
                        
                    Next
        
            End If
            
            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each blank record is inserted at index 0. For example, collected rows [A, B] and
            ' AddNewRecord = 1 give [blank, A, B].
            For index = 1 To Me.AddNewRecord
            
                newRecordList.Insert(0, New ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable)
            Next
            ' The request counter is reset so the next load does not add blank rows again.
            Me.AddNewRecord = 0
        
            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
            
                ' The new records go in front of the current DataSource. With [blank, A, B] and
                ' two database rows the result is [blank, A, B, row1, row2], which matches the
                ' UIData order.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                
                finalList.InsertRange(0, newRecordList)
            
                Me.DataSource = DirectCast(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            
            End If
                
        
            ' Add the existing UI data to this hash table
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
                
        End Sub

        
    ''' <summary>
    ''' Marks a stored row for a later delete. New rows are never added, since they have nothing in
    ''' the database. Ids are kept as bracketed values joined by commas, for example "[12],[15]".
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
    
        If rec.IsNewRecord Then
            Return
        End If
        
        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If
        
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets make the substring test exact: looking for "[1]" does not match inside
        ' "[12]".
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    Private _DeletedRecordIds As String
    ''' <summary>
    ''' Written to view state in SaveViewState and to session in SaveControlsToSession, read back in
    ''' LoadViewState, and cleared by SaveData after the deletes run.
    ''' </summary>
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property

            
        Public Overridable Sub SetLastNameLabel1()
        
        End Sub
            
        Public Overridable Sub SetNameLabel()
            ' The formula is a quoted literal, so the label always shows the text Department.
            Me.NameLabel.Text = Me.EvaluateFormula("""Department""")
        End Sub
        
        Public Overridable Sub SetSortByLabel()
        
        End Sub
        
        Public Overridable Sub SetOrderSort()
            ' Rebuilds the sort list with the current selection or, failing that, the session
            ' value. The 500 limit is not used by PopulateOrderSort.
            Me.PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
        End Sub
        
        ''' <summary>
        ''' Refreshes the last-name quick selector. The session value is split into a list, combined
        ''' with the control's own selection through MiscUtils.GetSelectedValueList, and used to
        ''' repopulate the selector. Then its click is wired to open the Applications quick-selector
        ''' popup.
        ''' </summary>
        Public Overridable Sub SetLastNameFilter()
        
            Dim selectedLastNameFilterList As ArrayList = New ArrayList
            Dim selectedValue As String = Nothing
            If Me.InSession(Me.LastNameFilter) Then
                selectedValue = Me.GetFromSession(Me.LastNameFilter)
            End If
            If Not selectedValue Is Nothing Then
                Dim values As String() = selectedValue.Split(","c)
                Dim s As String
                For Each s In values
                    selectedLastNameFilterList.Add(s)
                Next
            End If
            Me.PopulateLastNameFilter(MiscUtils.GetSelectedValueList(Me.LastNameFilter, selectedLastNameFilterList), 500)
            
        Dim url As String = ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "", True)
        url = Page.ModifyRedirectUrl(url, "", True)
        ' The popup learns through encrypted query parameters which client control to fill, that
        ' LastName is the index field, that "--ANY--" is the empty value with the localized
        ' Txt:All text, and that it runs as a popup.
        url &= "?Target=" & Me.LastNameFilter.ClientID & "&IndexField=" & Page.Encrypt("LastName", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        ' The click handler opens the popup and returns false, so the control's own click does
        ' nothing. The AutoPostBack flag is lowercased so the script receives true or false.
        Me.LastNameFilter.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & System.Convert.ToString(Me.LastNameFilter.AutoPostBack).ToLower & ", event); return false;"
            
        End Sub
        
        ''' <summary>
        ''' Same as SetLastNameFilter for the department selector, but the popup is the Departments
        ''' quick selector with Name as its index field.
        ''' </summary>
        Public Overridable Sub SetNameFilter()
        
            Dim selectedNameFilterList As ArrayList = New ArrayList
            Dim selectedValue As String = Nothing
            If Me.InSession(Me.NameFilter) Then
                selectedValue = Me.GetFromSession(Me.NameFilter)
            End If
            If Not selectedValue Is Nothing Then
                Dim values As String() = selectedValue.Split(","c)
                Dim s As String
                For Each s In values
                    selectedNameFilterList.Add(s)
                Next
            End If
            Me.PopulateNameFilter(MiscUtils.GetSelectedValueList(Me.NameFilter, selectedNameFilterList), 500)
            
        Dim url As String = ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
        url = Page.ModifyRedirectUrl(url, "", True)
        url &= "?Target=" & Me.NameFilter.ClientID & "&IndexField=" & Page.Encrypt("Name", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        Me.NameFilter.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & System.Convert.ToString(Me.NameFilter.AutoPostBack).ToLower & ", event); return false;"
            
        End Sub
        
        Public Overridable Sub SetSearchText()
            ' These two handlers toggle the hint text. Focusing a box that shows the hint clears
            ' it and sets class Search_Input; leaving it empty puts the hint back with class
            ' Search_InputHint. CreateWhereClause removes the hint if it is ever posted.
            SearchText.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "') {this.value='';this.className='Search_Input';}")
            SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "';this.className='Search_InputHint';}")
        End Sub
        
        ''' <summary>
        ''' Refills the sort list with a "--PLEASE_SELECT--" entry and an Asc/Desc pair for each
        ''' sortable column. Then it reselects the given value, if that value is still in the list.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            Me.OrderSort.Items.Clear()
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
                        
            ' Each value has the form "<column name> Asc|Desc". OrderSort_SelectedIndexChanged
            ' depends on this: it takes the last word as the direction and the rest as the column
            ' name.
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Address {Txt:Ascending}"), "Address Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Address {Txt:Descending}"), "Address Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Ascending}"), "AvaliableToStart Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Descending}"), "AvaliableToStart Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("City {Txt:Ascending}"), "City Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("City {Txt:Descending}"), "City Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("First Name {Txt:Ascending}"), "FirstName Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("First Name {Txt:Descending}"), "FirstName Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Home Phone {Txt:Ascending}"), "HomePhone Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Home Phone {Txt:Descending}"), "HomePhone Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Job Opening {Txt:Ascending}"), "JobOpeningID Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Job Opening {Txt:Descending}"), "JobOpeningID Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Ascending}"), "SSN Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Descending}"), "SSN Desc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("State {Txt:Ascending}"), "State Asc"))
            Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("State {Txt:Descending}"), "State Desc"))
            ' Try to reselect the selected value.
            Try
                ' A value that cannot be selected is ignored, and the check below clears any
                ' selection that points outside the list.
                MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
            Catch
            End Try
            
            If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
                Me.OrderSort.SelectedValue = Nothing
            End If
            
        End Sub
        
        ''' <summary>
        ''' Lists the values chosen for the last-name filter. The where clause is built only from
        ''' selected values, so the query returns those names, sorted ascending and limited to
        ''' maxItems, and each one becomes an item. Texts longer than 50 characters are cut. When
        ''' nothing is selected, a single "--ANY--" All item is shown. Every item ends up selected.
        ''' </summary>
        Protected Overridable Sub PopulateLastNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
            Dim filterWhereClause As WhereClause = CreateWhereClause_LastNameFilter()
        
            Me.LastNameFilter.Items.Clear()
            
            '-----------------------------------------------
            ' Look up the data, be sure to exclude null values.
            '-----------------------------------------------
            Dim filterOrderBy As OrderBy = New OrderBy(false, false)
            filterOrderBy.Add(ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
            
            Dim values As String() = New String(-1) {}
            ' RunQuery is False when nothing is selected. No query runs then, and the list falls
            ' through to the All item.
            If filterWhereClause.RunQuery Then
                values = ApplicationsTable.GetValues(ApplicationsTable.LastName, filterWhereClause, filterOrderBy, maxItems)
            End If
                
            Dim uniqueTextList As ArrayList = New ArrayList()
            ' For each value found in the database, add a list item.
            Dim itemValue As String
            For Each itemValue In values
            
                ' Create the text of the ListItem.
                Dim itemText As String
                If ApplicationsTable.LastName.IsColumnValueTypeBoolean() Then
                    itemText = itemValue
                Else
                    itemText = ApplicationsTable.LastName.Format(itemValue)
                End If
                
                If IsNothing(itemText) Then 
                    itemText=""   
                End If
                itemText=itemText.Trim()
                
                ' For example, a 60-character name is shown as its first 50 characters followed by
                ' "...", while the item value stays the full name.
                If itemText.Length > 50 Then
                    itemText = itemText.Substring(0, 50) & "..."
                End If
            
                ' Get the item corresponding to the FK or Non-FK controls which needs to be selected.
                Dim fkItem As ListItem = Me.LastNameFilter.Items.FindByText(itemText)
                ' When two values give the same display text, both the earlier item and the new
                ' one get an " (ID value)" suffix, with the value cut to 38 characters, so they
                ' can be told apart.
                If Not IsNothing(fkItem) Then
                    uniqueTextList.Add(itemText)

                    ' Update the value for the Foreign Key if foreign key is involved
                    If Not (String.IsNullOrEmpty(fkItem.Value)) Then
                        fkItem.Text = itemText & " (ID " & fkItem.Value.Substring(0, Math.Min(fkItem.Value.Length, 38)) & ")"
                    End If
                End If

                ' Get the item corresponding to the column.
                Dim li As ListItem = New ListItem(itemText, itemValue)
                Me.LastNameFilter.Items.Add(li)
            
                If uniqueTextList.Contains(itemText) AndAlso Not (String.IsNullOrEmpty(itemValue)) Then
                    li.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"                      
                    
                End If

            Next
                
            Try
        
            Catch 
            End Try
        
            Me.LastNameFilter.SetFieldMaxLength(50)
            
            ' If no values found, then add a All item.
            If Me.LastNameFilter.Items.Count = 0 Then
                Me.LastNameFilter.Items.Add(New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            End If
        
            ' Set the selected value.
            Dim li2 As ListItem
            ' Every listed item is marked selected, so the selector shows the chosen filter values
            ' as its selection.
            For Each li2 In Me.LastNameFilter.Items
                li2.Selected = True
            Next
                
        End Sub
        
        ''' <summary>
        ''' Same as PopulateLastNameFilter, but it reads distinct department names from
        ''' BaseDepartmentsTable.Name, restricted to the names currently selected.
        ''' </summary>
        Protected Overridable Sub PopulateNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
            Dim filterWhereClause As WhereClause = CreateWhereClause_NameFilter()
        
            Me.NameFilter.Items.Clear()
            
            '-----------------------------------------------
            ' Look up the data, be sure to exclude null values.
            '-----------------------------------------------
            Dim filterOrderBy As OrderBy = New OrderBy(false, false)
            filterOrderBy.Add(BaseDepartmentsTable.Name, OrderByItem.OrderDir.Asc)
            
            Dim values As String() = New String(-1) {}
            If filterWhereClause.RunQuery Then
                values = BaseDepartmentsTable.GetValues(BaseDepartmentsTable.Name, filterWhereClause, filterOrderBy, maxItems)
            End If
                
            Dim uniqueTextList As ArrayList = New ArrayList()
            ' For each value found in the database, add a list item.
            Dim itemValue As String
            For Each itemValue In values
            
                ' Create the text of the ListItem.
                Dim itemText As String
                If BaseDepartmentsTable.Name.IsColumnValueTypeBoolean() Then
                    itemText = itemValue
                Else
                    itemText = BaseDepartmentsTable.Name.Format(itemValue)
                End If
                
                If IsNothing(itemText) Then 
                    itemText=""   
                End If
                itemText=itemText.Trim()
                
                If itemText.Length > 50 Then
                    itemText = itemText.Substring(0, 50) & "..."
                End If
            
                ' Get the item corresponding to the FK or Non-FK controls which needs to be selected.
                Dim fkItem As ListItem = Me.NameFilter.Items.FindByText(itemText)
                If Not IsNothing(fkItem) Then
                    uniqueTextList.Add(itemText)

                    ' Update the value for the Foreign Key if foreign key is involved
                    If Not (String.IsNullOrEmpty(fkItem.Value)) Then
                        fkItem.Text = itemText & " (ID " & fkItem.Value.Substring(0, Math.Min(fkItem.Value.Length, 38)) & ")"
                    End If
                End If

                ' Get the item corresponding to the column.
                Dim li As ListItem = New ListItem(itemText, itemValue)
                Me.NameFilter.Items.Add(li)
            
                If uniqueTextList.Contains(itemText) AndAlso Not (String.IsNullOrEmpty(itemValue)) Then
                    li.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"                      
                    
                End If

            Next
                
            Try
        
            Catch 
            End Try
        
            Me.NameFilter.SetFieldMaxLength(50)
            
            ' If no values found, then add a All item.
            If Me.NameFilter.Items.Count = 0 Then
                Me.NameFilter.Items.Add(New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            End If
        
            ' Set the selected value.
            Dim li2 As ListItem
            For Each li2 In Me.NameFilter.Items
                li2.Selected = True
            Next
                
        End Sub
        
        ''' <summary>
        ''' Builds the lookup filter for PopulateLastNameFilter. It takes the session value split on
        ''' commas, combines it with the control's selection, and ORs an equality test on LastName
        ''' for each resulting value. An empty or missing list gives RunQuery False.
        ''' </summary>
        Public Overridable Function CreateWhereClause_LastNameFilter() As WhereClause
            Dim hasWhereClauseBeenCreated As Boolean = False
            Dim isWhereClauseOutOfSync As Boolean = False
            Dim isFilterApplicable As Boolean = False
    
            Dim selectedLastNameFilterList As ArrayList = New ArrayList
            Dim selectedValue As String = Nothing
            If Me.InSession(Me.LastNameFilter) Then
                selectedValue = Me.GetFromSession(Me.LastNameFilter)
            End If
            If Not selectedValue Is Nothing Then
                Dim values As String() = selectedValue.Split(","c)
                Dim s As String
                For Each s In values
                    selectedLastNameFilterList.Add(s)
                Next
            End If
            selectedLastNameFilterList = MiscUtils.GetSelectedValueList(Me.LastNameFilter, selectedLastNameFilterList)
            
            Dim wc As WhereClause = New WhereClause()
    
            If selectedLastNameFilterList Is Nothing OrElse selectedLastNameFilterList.Count = 0 Then
                '-------------------------------------------------------------------
                'There are no selected values so don't perform a query
                '-------------------------------------------------------------------
                wc.RunQuery = False             
            Else
                '-------------------------------------------------------------------
                '    Add a WhereClause based on the values selected
                '-------------------------------------------------------------------                        
                Dim selectedLastNameFilterValue As String
                For Each selectedLastNameFilterValue In selectedLastNameFilterList             
                    ' The leading comma in the saved string can produce an empty value in this
                    ' list. It is compared like any other value, unless GetSelectedValueList
                    ' removes it first.
                    wc.iOR(ApplicationsTable.LastName, BaseFilter.ComparisonOperator.EqualsTo, selectedLastNameFilterValue)             
                Next
            End If
            
            Return wc
            
        End Function
        
        ''' <summary>
        ''' Same as CreateWhereClause_LastNameFilter, but the equality tests are on
        ''' BaseDepartmentsTable.Name.
        ''' </summary>
        Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
            Dim hasWhereClauseBeenCreated As Boolean = False
            Dim isWhereClauseOutOfSync As Boolean = False
            Dim isFilterApplicable As Boolean = False
    
            Dim selectedNameFilterList As ArrayList = New ArrayList
            Dim selectedValue As String = Nothing
            If Me.InSession(Me.NameFilter) Then
                selectedValue = Me.GetFromSession(Me.NameFilter)
            End If
            If Not selectedValue Is Nothing Then
                Dim values As String() = selectedValue.Split(","c)
                Dim s As String
                For Each s In values
                    selectedNameFilterList.Add(s)
                Next
            End If
            selectedNameFilterList = MiscUtils.GetSelectedValueList(Me.NameFilter, selectedNameFilterList)
            
            Dim wc As WhereClause = New WhereClause()
    
            If selectedNameFilterList Is Nothing OrElse selectedNameFilterList.Count = 0 Then
                '-------------------------------------------------------------------
                'There are no selected values so don't perform a query
                '-------------------------------------------------------------------
                wc.RunQuery = False             
            Else
                '-------------------------------------------------------------------
                '    Add a WhereClause based on the values selected
                '-------------------------------------------------------------------                        
                Dim selectedNameFilterValue As String
                For Each selectedNameFilterValue In selectedNameFilterList             
                    wc.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, selectedNameFilterValue)             
                Next
            End If
            
            Return wc
            
        End Function
        
        
        ''' <summary>
        ''' This is the single place where the table reloads. After the click and change handlers
        ''' have run, it registers the export buttons for full postbacks and reloads and rebinds
        ''' inside a transaction when the page is refreshed, the data changed or a reset was asked
        ''' for. A failure becomes a script alert, and the transaction is always ended.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender occurs after LoadViewState, so any changes to DataChanged will
        ' be reflected in viewstate at the end of this event.
            
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                
                ' A handler that set ErrorOnPage blocks the reload, so the data the user entered
                ' and the error stay visible.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                    Me.LoadData()
                    Me.DataBind()
            
                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
                
        End Sub
            
      
        ''' <summary>
        ''' Saves the filters, sort order, paging and pending deletions to session under this
        ''' control's own keys. Control_Init and the Populate methods read them back when the page
        ''' is shown again.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            
            MyBase.SaveControlsToSession()
            
            ' Save filter controls to values to session. 
            
        
            Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
                
          
            Dim LastNameFilterSelectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.LastNameFilter, Nothing)
            Dim LastNameFilter_val As String = ""
            If Not LastNameFilterSelectedVals Is Nothing Then
                For Each listItemVar As String In LastNameFilterSelectedVals
                    ' Each value is written with a comma in front, so {Smith, Lee} is saved as
                    ' ",Smith,Lee". Every reader skips or copes with the leading empty piece.
                    LastNameFilter_val &= "," & listItemVar 
                Next
            End If
            Me.SaveToSession(Me.LastNameFilter, LastNameFilter_val)
        
          
            Dim NameFilterSelectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
            Dim NameFilter_val As String = ""
            If Not NameFilterSelectedVals Is Nothing Then
                For Each listItemVar As String In NameFilterSelectedVals
                    NameFilter_val &= "," & listItemVar 
                Next
            End If
            Me.SaveToSession(Me.NameFilter, NameFilter_val)
        
          
            Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
                
        
            ' Save table control properties to the session.
            If Not CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
        End Sub
        
        ''' <summary>
        ''' Called at the start of every Control_Load. It copies the same filter values into session
        ''' under fixed _Ajax names, and stores the page's app-relative path, so the autocompletion
        ''' overload of CreateWhereClause can rebuild the filters without the control tree.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
             
        ' Save filter controls to values to session.
          
        
            Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
                
          
            Dim LastNameFilterSelectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.LastNameFilter, Nothing)
            Dim LastNameFilter_val As String = ""
            If Not LastNameFilterSelectedVals Is Nothing Then
                For Each listItemVar As String In LastNameFilterSelectedVals
                    LastNameFilter_val &= "," & listItemVar 
                Next
            End If
            Me.SaveToSession("LastNameFilter_Ajax", LastNameFilter_val)
            
                
          
            Dim NameFilterSelectedVals As ArrayList = MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
            Dim NameFilter_val As String = ""
            If Not NameFilterSelectedVals Is Nothing Then
                For Each listItemVar As String In NameFilterSelectedVals
                    NameFilter_val &= "," & listItemVar 
                Next
            End If
            Me.SaveToSession("NameFilter_Ajax", NameFilter_val)
                
                
          
            Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
                
            ' This session value is the page path that CreateWhereClause and
            ' GetAutoCompletionList_SearchText put into their session key names.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub

          
        ''' <summary>
        ''' Removes the entries written by SaveControlsToSession once DataBind has put the values
        ''' back into the controls. The _Ajax entries are not touched here.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
            ' Clear filter controls values from the session.
            
            Me.RemoveFromSession(Me.OrderSort)
               
            Me.RemoveFromSession(Me.LastNameFilter) 
            Me.RemoveFromSession(Me.NameFilter) 
            Me.RemoveFromSession(Me.SearchText) 
            
            ' Clear table properties from the session.
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub
          
            
        ''' <summary>
        ''' Runs on postbacks after Init. The sort order is restored from view state (or a new
        ''' default is used), then page index and size and the pending deletions, so these values
        ''' replace the session values Control_Init applied.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)

            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If
              
            ' Try to find the Pagination object on the page.
            Dim paginationCtl As Control = Me.FindControl("Pagination")
            Dim EnableInfinitePagination As String = ""
             
            If Not paginationCtl Is Nothing Then
                Dim summary As Control = paginationCtl.FindControl("_Summary")
                
                If summary IsNot Nothing Then
                    ' The pagination control's hidden _Summary text box names the pagination
                    ' style, and this decides how the page index is restored.
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination") Then
                        EnableInfinitePagination = "Infinite Pagination"
                    End If
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        EnableInfinitePagination = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' In "Infinite Pagination" mode the page index from view state is ignored, and the
            ' value from Control_Init is kept.
            If Not EnableInfinitePagination.Equals("Infinite Pagination") Then
                ' In the mobile style the index is reset to 0 unless the query string contains
                ' "InfiIframe".
                If Me.Page.ClientQueryString.Contains("InfiIframe") = False AndAlso EnableInfinitePagination.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                
                ' SaveViewState stores PageIndex as an Integer. CType turns it into a string, and
                ' CInt turns it back.
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If pageIndexStr IsNot Nothing Then 
                Me.PageIndex = CInt(pageIndexStr)
                End If
            End If
            
            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then 
                Me.PageSize = CInt(pageSizeStr)
            End If

            
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
           
        End Sub
    
        ''' <summary>
        ''' The values are put into ViewState before MyBase.SaveViewState runs, because anything
        ''' added after the base call would not be saved.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            
            ' Save the current sort order in view state:
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize 
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            
            Return MyBase.SaveViewState()
        End Function
        
            
        Public Overridable Sub SetExcelButton()
              
        End Sub
            
  
        Public Overridable Sub SetImportButton()
        
            
            ' PostBackUrl here only supplies the address for window.open; the onClick handler
            ' returns false, so no postback happens.
            Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Applications"
            ' Opens the import page in a 700 by 500 window centered on the screen. For example, a
            ' 900-pixel-high available screen gives top = (900 - 500) / 2 = 200.
            Me.ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
            
        End Sub  
            
        ''' <summary>
        ''' Sets the New button to open the add page in a popup on the client. The URL goes through
        ''' this control's and then the page's ModifyRedirectUrl, and gets the popup style and the
        ''' postback tracker as the target. If anything fails, the exception is swallowed and
        ''' onClick is left as it was.
        ''' </summary>
        Public Overridable Sub SetNewButton()
            Try
        ' Setup the onClick property for the New button.
        
            Dim redirectUrl0 As String = "../Applications/Add-Applications.aspx?TabVisible=False&SaveAndNewVisible=False"
            redirectUrl0 = ModifyRedirectUrl(redirectUrl0, "", True)
            redirectUrl0 = Page.ModifyRedirectUrl(redirectUrl0, "", True) 
            
            ' The target is the client ID of ApplicationsTableControl_PostbackTracker. Both it and
            ' the popup style are encrypted by the page before going into the URL.
            redirectUrl0 &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)
            Dim script As String = ""
            script &= "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID & "'), '" & redirectUrl0 & "', true, event);"
            
            ' Add the mouse down event
            NewButton.Attributes("onClick") = script & "return false;"
            Catch
            End Try
        
        End Sub 
            
        Public Overridable Sub SetPDFButton()
              
        End Sub
            
        Public Overridable Sub SetResetButton()
              
        End Sub
            
        Public Overridable Sub SetSearchButton()
              
        End Sub
            
        Public Overridable Sub SetWordButton()
              
        End Sub
            
    
        Public Overridable Sub SetActionsButton()
        
        End Sub
            
        Public Overridable Sub SetFilterButton()
        
        End Sub
            
        Public Overridable Sub SetFiltersButton()
   
            ' The Filters button shows an expand arrow, or a checkmark when either quick selector
            ' has a value, so the user can see that a filter is active.
            Dim FiltersButtonActionsButton As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
            
            ' arrowImage assignments
                    
            FiltersButtonActionsButton.ArrowImage.ImageUrl =  "../Images/ButtonExpandArrow.png"
                    
            ' Select from QuickSelector LastNameFilter
            
            If MiscUtils.isValueSelected(Me.LastNameFilter) Then
                ' At least one of the listitems is selected.
                FiltersButtonActionsButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
            ' Select from QuickSelector NameFilter
            
            If MiscUtils.isValueSelected(Me.NameFilter) Then
                ' At least one of the listitems is selected.
                FiltersButtonActionsButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
            
            
        End Sub    
            
        
#End Region

    
#Region "Event Handlers"
    ''' <summary>
    ''' Resets the page index and flags a reload. As in every handler below, an exception sets
    ''' ErrorOnPage, which stops the PreRender reload, and is shown as an alert.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            Me.PageIndex = 0
            Me.DataChanged = True
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    ''' <summary>
    ''' The index is not computed here. LoadData sees DisplayLastPage and computes the last index
    ''' from the record count.
    ''' </summary>
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            Me.DisplayLastPage = True
            Me.DataChanged = True   
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    ''' <summary>
    ''' There is no upper limit here. If the new index goes past the end, LoadData gets an empty
    ''' page and moves to the last page.
    ''' </summary>
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            Me.PageIndex += 1
            Me.DataChanged = True
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    ''' <summary>
    ''' Reads the page size the user chose and the page number typed into the pager. The number is
    ''' 1-based, so "3" becomes index 2. Text that is not a number makes Integer.Parse throw, and
    ''' the error is shown as an alert.
    ''' </summary>
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try

            ' This call is not required if autopostback is turned on.
        
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    ''' <summary>
    ''' Already on the first page, the click is ignored and nothing reloads.
    ''' </summary>
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            If Me.PageIndex > 0 Then
               Me.PageIndex -= 1
               Me.DataChanged = True
            End If
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    ''' <summary>
    ''' Exports all matching rows (not just the current page) with the table's join, filters and
    ''' sort order. More than 10,000 records are streamed as CSV in blocks; smaller results are
    ''' built into an Excel workbook, block by block, and saved to the response. Setting
    ''' TotalRecords also updates TotalPages.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            Utils.dbutils.StartTransaction()
            
                Dim where As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = Nothing
                
                sortOrder = CreateOrderBy()
                Dim completed As Boolean = false      
                Dim columnData As Object = ""
                Dim recordsRetrieved As Integer = 0
                ' Get the Joined Tables Filter
                Dim filter As CompoundFilter = CreateCompoundJoinFilter()
            
            ' Calculating TotalRecords to know whether the MultipleBlocks Export File needs to be initiated.
            TotalRecords = BaseApplicationsTable.GetRecordCount(filter, where)
           
           ' Export to CSV
            If TotalRecords > 10000 Then
                ' The trailing Nothing in the CSV column list is skipped by the null check inside
                ' the write loop.
                Dim _columnList As BaseColumn() = {BaseApplicationsTable.FirstName, BaseApplicationsTable.Address, BaseApplicationsTable.City, BaseApplicationsTable.State, BaseApplicationsTable.ZIP, BaseApplicationsTable.EmailAddress, BaseApplicationsTable.HomePhone, BaseApplicationsTable.WorkPhone, BaseApplicationsTable.SSN, BaseApplicationsTable.AvaliableToStart, BaseApplicationsTable.JobOpeningID, Nothing}
                Dim exp As ExportDataToCSV = New ExportDataToCSV(ApplicationsTable.Instance,where, sortOrder, _columnList)
                exp.StartExport(Page.Response, True)
                
                Dim exportData As DataForExport = New DataForExport(ApplicationsTable.Instance,where, sortOrder, _columnList,filter)
                While (Not completed)
                          
                    ' Rows are fetched in blocks of exp.pageSize. A block shorter than that, or
                    ' Nothing, ends the loop.
                    Dim _records As ArrayList = exportData.GetRows(exp.pageSize)
                    If (_records Is Nothing) Then
                        Exit While
                    End If
                    recordsRetrieved = _records.Count   
                    ' write each record into the CSV file.
                    For Each rec As BaseClasses.Data.BaseRecord In _records
        
                        ' write each field into the CSV file.
                        For Each selectedColumn As BaseColumn In exportData.ColumnList
                   
                            ' could happen, in case of XSLT
                            If selectedColumn Is Nothing Then
                                Continue For
                            End If
                 
                            ' see if it is included in export.
                            If Not exportData.IncludeInExport(selectedColumn) Then
            
                                Continue For
                            End If
                    
                            ' Each value is written as rec.GetValue(...).ToString(), and IsString
                            ' tells the writer whether to treat the column as text.
                            columnData = rec.GetValue(selectedColumn).ToString()
                            exp.WriteColumnData(columnData, exportData.IsString(selectedColumn))
                       
                        Next
                        exp.WriteNewRow()
            
                    Next
                    If (recordsRetrieved < exp.pageSize) Then
                        completed = True
                    End If
                End While
                exp.FinishExport(Page.Response)
            Else
          
            ' A missing response ends the method inside the Try, so the Finally block still ends
            ' the transaction.
            Dim exp As ExportDataToExcel = New ExportDataToExcel(ApplicationsTable.Instance,where, sortOrder)
            If Page.Response Is Nothing Then
                Return
            End If
            
            exp.CreateExcelBook()
            
            
            Dim charNum as Integer = 0     
            Dim colNum As integer = 0
            
            Dim exportData As DataForExport = New DataForExport(ApplicationsTable.Instance,where, sortOrder, Nothing, filter)    
           
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.FirstName, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.Address, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.City, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.State, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.ZIP, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.EmailAddress, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.HomePhone, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.WorkPhone, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.SSN, "Default"))
            ' The display format for each column is set here: "Default" for the text columns,
            ' "Short Date" for the start date and "0" for the job opening id.
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.AvaliableToStart, "Short Date"))
            exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.JobOpeningID, "0"))
                
            For Each excelCol As ExcelColumn In exportData.ColumnList
                ' Column widths come from the exporter. Columns that IncludeInExport rejects are
                ' neither added as headers nor written as cells, so header and cell positions line
                ' up.
                charNum = exp.GetExcelCellWidth(excelCol)            
                If exportData.IncludeInExport(excelCol) Then
                    exp.AddColumnToExcelBook(colNum, excelCol.ToString(), exp.GetExcelDataType(excelCol), charNum, exp.GetDisplayFormat(excelCol))
                    colNum = colNum + 1
                End If
            Next
    
            Do While (completed = False)
            
                Dim records As ArrayList = exportData.GetRows(exp.pageSize)                                
                If (records Is Nothing) Then
                    Exit Do
                End If
                recordsRetrieved = records.Count
                
                For Each rec As BaseClasses.Data.BaseRecord In records
                    exp.AddRowToExcelBook()
                    'Write each field into the Excel file.
                    colNum = 0
            
                    For Each excelCol As ExcelColumn In exportData.ColumnList
           
                        ' see if it is included in export.
                        If Not exportData.IncludeInExport(excelCol) Then
                            Continue For
                        End If
                    
                        ' For an expandable foreign key with display-as turned on, the cell shows
                        ' the related display value from GetDFKA. If that lookup gives Nothing,
                        ' the formatted key is shown instead.
                        Dim isApplyDisplayAsForExport As Boolean = excelCol.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(excelCol.DisplayColumn)
                     
                        If (isApplyDisplayAsForExport AndAlso excelCol.DisplayColumn.IsApplyDisplayAs) Then
                            columnData = BaseApplicationsTable.GetDFKA(rec.GetValue(excelCol.DisplayColumn).ToString(), excelCol.DisplayColumn, Nothing)
                            
                            If (columnData Is Nothing) Then
                                columnData = rec.Format(excelCol.DisplayColumn)
                            End If
                            
                        Else
                            columnData = exp.GetValueForExcelExport(excelCol, rec)
                        End If
                        
                        exp.AddCellToExcelRow(colNum, exp.GetExcelDataType(excelCol), columnData, excelCol.DisplayFormat)
            
                        colNum = colNum + 1
                    Next
                Next
        
                If (recordsRetrieved < exp.pageSize) Then
                    completed = True
                End If
       
            Loop
        
            exp.SaveExcelBook(Page.Response)
            
            End If
          
        Catch ex As Exception
            ' On failure the page's transaction is rolled back and the error is shown as an alert.
            ' The Finally block ends the transaction either way.
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            
            Utils.dbutils.EndTransaction()
        End Try
            
    End Sub
      
    Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            Utils.dbutils.StartTransaction()
          
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            
            Utils.dbutils.EndTransaction()
        End Try
            
    End Sub
      
    ''' <summary>
    ''' Builds the add-page URL, lets this control and the page expand it inside a transaction, and
    ''' then registers a startup script that opens the page in a popup. An error in the expansion
    ''' turns the popup off and shows an alert.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Dim showPageInPopup As Boolean = False
        
            Dim newWindowBtnUrl0 As String = "../Applications/Add-Applications.aspx?TabVisible=False&SaveAndNewVisible=False"
            
            
            If (Page.Request("RedirectStyle") <> "") Then
                ' A RedirectStyle from the incoming request is passed on, escaped with
                ' Uri.EscapeDataString.
                newWindowBtnUrl0 = newWindowBtnUrl0 & "&RedirectStyle=" & System.Uri.EscapeDataString(Page.Request("RedirectStyle"))
            End If
            
            showPageInPopup = True
                
        
        Dim jsAlert As String = ""
        Try
            DbUtils.StartTransaction

            newWindowBtnUrl0 = ModifyRedirectUrl(newWindowBtnUrl0, "", True)
            newWindowBtnUrl0 = Page.ModifyRedirectUrl(newWindowBtnUrl0, "", True) 
          
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            ' If the URL could not be built, the popup is not opened, so a half-built address is
            ' never loaded.
            showPageInPopup = False
            Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            
            DbUtils.EndTransaction
        End Try
        
        If showPageInPopup Then
            ' Asks the page to save control state to session, so the table's filters and paging
            ' are still there when the popup posts back through the tracker.
            Page.ShouldSaveControlsToSession = True
            
            newWindowBtnUrl0 &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)
            Dim script As String = ""
            script &= "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID & "'), '" & newWindowBtnUrl0 & "', true, event);"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", script, True)
  
        End If
        
    End Sub
      
    Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            Utils.dbutils.StartTransaction()
                
                Dim pDFReport As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
                pDFReport.SpecificReportFileName = Page.Server.MapPath("Group-By-Applications-Table.PDFButton.report")
                pDFReport.Title = "Applications"
                pDFReport.AddColumn(ApplicationsTable.FirstName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${FirstName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Address}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.City.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${City}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.State.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${State}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.ZIP.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ZIP}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.HomePhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${HomePhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.WorkPhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${WorkPhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.SSN.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SSN}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
                pDFReport.AddColumn(ApplicationsTable.AvaliableToStart.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AvaliableToStart}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.JobOpeningID.Name, ReportTools.Shared.ReportEnum.Align.RightAlign, "${JobOpeningID}", ReportTools.Shared.ReportEnum.Align.RightAlign, 15)
                ' Records are read in pages of 5,000. For example, 12,000 matches take pages 0, 1
                ' and 2 (5,000, 5,000 and 2,000 rows), and the loop stops once 12,000 rows have
                ' been read.
                Dim reportPageSize as Integer = 5000
                Dim recordsRetrieved As Integer = 0
                pDFReport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                pDFReport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                
                Dim where As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim _compoundFilter As BaseFilter = CreateCompoundJoinFilter()
                Dim reportPageIndex as Integer = 0
                
                ' The total is counted once, with the same join and where clause, and the loop
                ' compares against it.
                Dim _countTotal As integer = BaseApplicationsTable.GetRecordCount(_compoundFilter, where)
                Dim colList As ColumnList = BaseApplicationsTable.GetColumnList()
                
                Dim _recordList As ApplicationsRecord() = Nothing 
                Do 
                    
                    Dim dfkaValue As String
                    
                    _recordList = BaseApplicationsTable.GetRecords(_compoundFilter, where, sortOrder, reportPageIndex, reportPageSize)
                    
                    ' Nothing is written when the page is empty or the where clause says no query
                    ' should run. The loop condition also stops when RunQuery is False.
                    If _recordList IsNot Nothing AndAlso _recordList.Length > 0 AndAlso where.RunQuery Then
                        Dim rec As ApplicationsRecord
                        For each rec In _recordList
                          
                            pDFReport.AddData("${FirstName}", rec.Format(ApplicationsTable.FirstName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${Address}", rec.Format(ApplicationsTable.Address), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${City}", rec.Format(ApplicationsTable.City), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${State}", rec.Format(ApplicationsTable.State), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${ZIP}", rec.Format(ApplicationsTable.ZIP), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${EmailAddress}", rec.Format(ApplicationsTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${HomePhone}", rec.Format(ApplicationsTable.HomePhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${WorkPhone}", rec.Format(ApplicationsTable.WorkPhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${SSN}", rec.Format(ApplicationsTable.SSN), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${AvaliableToStart}", rec.Format(ApplicationsTable.AvaliableToStart), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            ' A null JobOpeningID gives an empty cell. Otherwise the related
                            ' display value is used when the key is expandable, display-as is on
                            ' and a value was found; if not, the formatted id is shown.
                            If MiscUtils.IsNull(rec.JobOpeningID) Then
                                pDFReport.AddData("${JobOpeningID}", "", ReportTools.Shared.ReportEnum.Align.RightAlign)
                            Else
                               dfkaValue = ""
                                Dim isApplyDisplayAsForExport As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
                                dfkaValue = BaseApplicationsTable.GetDFKA(rec.JobOpeningID.ToString(), ApplicationsTable.JobOpeningID, Nothing)
                                If (isApplyDisplayAsForExport AndAlso dfkaValue IsNot Nothing AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs) Then
                                    pDFReport.AddData("${JobOpeningID}", dfkaValue, ReportTools.Shared.ReportEnum.Align.RightAlign)
                                Else 
                                    pDFReport.AddData("${JobOpeningID}", rec.Format(BaseApplicationsTable.JobOpeningID), ReportTools.Shared.ReportEnum.Align.RightAlign)
                                End If
                            End If
                            
                            pDFReport.WriteRow()
                    
                        Next
                        reportPageIndex = reportPageIndex + 1
                        recordsRetrieved = recordsRetrieved + _recordList.Length
                    End If
                Loop While ((_recordList IsNot Nothing) AndAlso (recordsRetrieved < _countTotal) AndAlso where.RunQuery)
        
                ' The report is closed before its bytes are read, and they are sent as the
                ' attachment "Applications.pdf".
                pDFReport.Close()
    
                'Finally write the Report
                NetUtils.WriteResponseBinaryAttachment(Page.Response, pDFReport.Title & ".pdf", pDFReport.ReportInByteArray, 0, True)
          
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            
            Utils.dbutils.EndTransaction()
        End Try
            
    End Sub
      
    ''' <summary>
    ''' Does the same clearing as ResetControl, but leaves PageIndex unchanged. It flags a reload,
    ''' and LoadData moves to the last page if the old index is now past the end.
    ''' </summary>
    Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            Me.LastNameFilter.ClearSelection()
            Me.NameFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            Me.CurrentSortOrder.Reset()
            
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
        
            End If
 
            Me.DataChanged = True
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
      
    ''' <summary>
    ''' Only flags a reload. CreateWhereClause reads the search box and selectors when PreRender
    ''' reloads.
    ''' </summary>
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try

            Me.DataChanged = True
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
      
    ''' <summary>
    ''' Same paging, filtering and JobOpeningID display rules as PDFButton_Click, written to a Word
    ''' report and sent as "Applications.doc".
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            Utils.dbutils.StartTransaction()
                
                Dim pDFReport As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
                pDFReport.SpecificReportFileName = Page.Server.MapPath("Group-By-Applications-Table.WordButton.word")
                pDFReport.Title = "Applications"
                pDFReport.AddColumn(ApplicationsTable.FirstName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${FirstName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Address}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.City.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${City}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.State.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${State}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.ZIP.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ZIP}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                pDFReport.AddColumn(ApplicationsTable.HomePhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${HomePhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.WorkPhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${WorkPhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.SSN.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SSN}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
                pDFReport.AddColumn(ApplicationsTable.AvaliableToStart.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AvaliableToStart}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                pDFReport.AddColumn(ApplicationsTable.JobOpeningID.Name, ReportTools.Shared.ReportEnum.Align.RightAlign, "${JobOpeningID}", ReportTools.Shared.ReportEnum.Align.RightAlign, 15)
                
                Dim where As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim _compoundFilter As BaseFilter = CreateCompoundJoinFilter()
                Dim reportPageSize as Integer = 5000
                Dim reportPageIndex as Integer = 0
                Dim recordsRetrieved As Integer = 0
                Dim _countTotal As integer = BaseApplicationsTable.GetRecordCount(_compoundFilter, where)
                pDFReport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                pDFReport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                
                Dim colList As ColumnList = BaseApplicationsTable.GetColumnList()
                
                Dim _recordList As ApplicationsRecord() = Nothing 
                Do 
                    
                    Dim dfkaValue As String
                    
                    _recordList = BaseApplicationsTable.GetRecords(_compoundFilter, where, sortOrder, reportPageIndex, reportPageSize)
                    
                    If _recordList IsNot Nothing AndAlso _recordList.Length > 0 AndAlso where.RunQuery Then
                        Dim rec As ApplicationsRecord
                        For each rec In _recordList
                          
                            pDFReport.AddData("${FirstName}", rec.Format(ApplicationsTable.FirstName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${Address}", rec.Format(ApplicationsTable.Address), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${City}", rec.Format(ApplicationsTable.City), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${State}", rec.Format(ApplicationsTable.State), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${ZIP}", rec.Format(ApplicationsTable.ZIP), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${EmailAddress}", rec.Format(ApplicationsTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${HomePhone}", rec.Format(ApplicationsTable.HomePhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${WorkPhone}", rec.Format(ApplicationsTable.WorkPhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${SSN}", rec.Format(ApplicationsTable.SSN), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pDFReport.AddData("${AvaliableToStart}", rec.Format(ApplicationsTable.AvaliableToStart), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            If MiscUtils.IsNull(rec.JobOpeningID) Then
                                pDFReport.AddData("${JobOpeningID}", "", ReportTools.Shared.ReportEnum.Align.RightAlign)
                            Else
                               dfkaValue = ""
                                Dim isApplyDisplayAsForExport As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
                                dfkaValue = BaseApplicationsTable.GetDFKA(rec.JobOpeningID.ToString(), ApplicationsTable.JobOpeningID, Nothing)
                                If (isApplyDisplayAsForExport AndAlso dfkaValue IsNot Nothing AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs) Then
                                    pDFReport.AddData("${JobOpeningID}", dfkaValue, ReportTools.Shared.ReportEnum.Align.RightAlign)
                                Else 
                                    pDFReport.AddData("${JobOpeningID}", rec.Format(BaseApplicationsTable.JobOpeningID), ReportTools.Shared.ReportEnum.Align.RightAlign)
                                End If
                            End If
                            
                            pDFReport.WriteRow()
                    
                        Next
                        reportPageIndex = reportPageIndex + 1
                        recordsRetrieved = recordsRetrieved + _recordList.Length
                    End If
                Loop While ((_recordList IsNot Nothing) AndAlso (recordsRetrieved < _countTotal) AndAlso where.RunQuery)
        
                ' The Word report is finished with save() instead of Close() before its bytes are
                ' sent.
                pDFReport.save()
    
                'Finally write the Report
                NetUtils.WriteResponseBinaryAttachment(Page.Response, pDFReport.Title & ".doc", pDFReport.ReportInByteArray, 0, True)
          
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            
            Utils.dbutils.EndTransaction()
        End Try
            
    End Sub
      
    
    Public Overridable Sub ActionsButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
        Try
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
      
    ''' <summary>
    ''' Only flags a reload, so the current selector values take effect through CreateWhereClause.
    ''' </summary>
    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
        Try

            Me.DataChanged = True
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
      
    Public Overridable Sub FiltersButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
        Try
          
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
        
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          
        End Try
      
    End Sub
            
    
        ' Control the behavior of the sorting buttons here.
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Turns a sort-list value into a single-column sort. For example, "City Desc" is
            ' uppercased to "CITY DESC", the last word "DESC" is taken as the direction, the rest
            ' "CITY" is matched against column names ignoring case and replaced by the column's
            ' InternalName, and the column is added descending. For "--PLEASE_SELECT--", the only
            ' word is removed, so the column lookup gets an empty name.
            Dim eachcolumnname As String = Me.OrderSort.SelectedValue.ToUpper
            Dim columnNameSplitter() As String = Split(eachcolumnname, " ")
            If eachcolumnname <> "" Then
                ' Replacing last assending or descending keyword from selectedvalue and then trimming the string in the end.
                eachcolumnname = eachcolumnname.Replace(columnNameSplitter(columnNameSplitter.Length - 1), "").TrimEnd
                Dim tempCol As BaseColumn
                ' Display names are compared in uppercase, and eachcolumnname becomes the
                ' InternalName that GetColumnByName expects.
                For Each tempCol In ApplicationsTable.GetColumns
                    If tempCol.Name.ToUpper = eachcolumnname Then
                        eachcolumnname = tempCol.InternalName.ToString
                    End If
                Next
            End If
            ' Looks for the chosen column in the current sort, so the sort can be rebuilt with
            ' that column alone.
            Dim existing_sort As BaseClasses.Data.OrderByItem = Me.CurrentSortOrder.Find(ApplicationsTable.GetColumnByName(eachcolumnname))
            If existing_sort Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then
                If Not Applicationstable.GetColumnByName(eachColumnName) Is Nothing Then CurrentSortOrder.Reset()
                ' A geographic sort order is replaced with a plain OrderBy before the column is
                ' added.
                If TypeOf (Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy Then
                        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                    End If
                    If eachcolumnname <> "--PLEASE_SELECT--" Then
                        If Not Applicationstable.GetColumnByName(eachColumnName) Is Nothing Then
                        ' The direction is taken from the last word of the uppercased value: one
                        ' containing "ASC" sorts ascending, one containing "DESC" sorts
                        ' descending.
                        If columnNameSplitter(columnNameSplitter.Length - 1).Contains("ASC") = True Then
                                CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(eachColumnName), BaseClasses.Data.OrderByItem.OrderDir.Asc)
                        ElseIf columnNameSplitter(columnNameSplitter.Length - 1).Contains("DESC") = True Then
                                CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(eachColumnName), BaseClasses.Data.OrderByItem.OrderDir.Desc)
                        End If
                        End If
                    End If
                    End If
            ' Set dataChanged to True so that it updates the records.
            Me.DataChanged = True
      
        End Sub
    
    ''' <summary>
    ''' A change only flags a reload. CreateWhereClause reads the selector's new items.
    ''' </summary>
    Protected Overridable Sub LastNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
        ' Control the behavior of the filters here.
        Me.DataChanged = True
         
    End Sub
    
    Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
        ' Control the behavior of the filters here.
        Me.DataChanged = True
         
    End Sub
    

#End Region

#Region "Properties"
    
        ''' <summary>
        ''' Counted lazily from the current join and filters on first read, then cached. Setting it
        ''' also updates TotalPages when PageSize is positive: for example, 23 records with PageSize
        ''' 10 give Ceiling(2.3) = 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If _TotalRecords < 0 Then
                    _TotalRecords = ApplicationsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                
                Return _TotalRecords
            End Get
            Set
            If Me.PageSize > 0 Then
                TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            
                _TotalRecords = value
            End Set
        End Property
        
        ''' <summary>
        ''' When the page count is unknown (-1), it is computed from TotalRecords and PageSize,
        ''' which can trigger the count query.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If _TotalPages < 0 Then
                    TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
                End If

                Return _TotalPages
            End Get
            Set
                _TotalPages = value
            End Set
        End Property
        
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set
                _DisplayLastPage = value
            End Set
        End Property
    
     
        ''' <summary>
        ''' Plain access to the shared sort object. Callers that change the returned object, such as
        ''' GetRecords and the reset paths, change the table's sort directly.
        ''' </summary>
        Public Property CurrentSortOrder() As OrderBy 
            Get
                Return Me._CurrentSortOrder
            End Get
            Set
                Me._CurrentSortOrder = value
            End Set
        End Property
        
    
        ''' <summary>
        ''' Shadows the base DataSource with a typed array over the same _DataSource field. Anything
        ''' stored through the base that is not an ApplicationsRecord array makes DirectCast throw
        ''' here.
        ''' </summary>
        Public Shadows Property DataSource() As ApplicationsRecord()
            Get
                Return DirectCast(Me._DataSource, ApplicationsRecord())
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property
        
#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Each helper property searches the control tree by ID every time it is read, and CType of
        ''' a control that is not found gives Nothing. Shadows hides the base member of the same
        ''' name.
        ''' </summary>
        Public Shadows ReadOnly Property ActionsButton() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
            End Get
        End Property
        
        Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property 
        
        Public Shadows ReadOnly Property FilterButton() As IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
            End Get
        End Property
        
        Public Shadows ReadOnly Property FiltersButton() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
            End Get
        End Property
        
        Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property 
        
        Public ReadOnly Property LastNameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastNameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property
        
        Public ReadOnly Property LastNameLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastNameLabel1"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property NameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "NameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property
        
        Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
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
        
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        
        Public ReadOnly Property PDFButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property 
        
        Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ResetButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property 
        
        Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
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
        
        Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property 
        
#End Region  

#Region "Control Methods"

        '
        ' The following methods allow you to programmatically set the 
        ' values of the input controls on the page.
        '
      
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Both overloads pass this control as the context, so the page can hand the URL
            ' expressions that belong to this table back to EvaluateExpressions below.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' URLs that have no parameters for this control are returned unchanged.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                ' GetSelectedRecordControl returns Nothing in this class, so a URL with "{" that
                ' needs this control throws the localized "no record selected" error, unless an
                ' override returns a row.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function
        
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' The includeSession flag decides which base overload runs: the session-aware one,
                ' or the one given False.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
            Return url
        End Function
        

        ''' <summary>
        ''' Returns Nothing in this class, so EvaluateExpressions has no record unless an override
        ''' picks a row.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As ApplicationsTableControlRow
        
                        Return Nothing
                    
        End Function

        Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow()
        
                        ' Returns a typed, zero-length array in this class.
                        Return CType(New ArrayList().ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())
                    
        End Function

        ''' <summary>
        ''' With deferDeletion, each selected stored row is marked and hidden, and SaveData deletes
        ''' it later; without it, each row is deleted now and the table flags a full reload. With
        ''' this class's GetSelectedRecordControls, which returns an empty array, the method throws
        ''' before the loop, so an override has to return rows for deletion to happen.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
            ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    ' New rows are hidden too, without being marked. AddNewRecords skips hidden
                    ' rows, so they disappear on the next bind.
                    recCtl.Visible = False
                
                Else
                
                    recCtl.Delete()
                
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
          
        End Sub

        ''' <summary>
        ''' Collects every control with the ID ApplicationsTableControlRow anywhere under this
        ''' control, in the order MiscUtils.FindControlsRecursively returns them. A control with
        ''' that ID that is not an ApplicationsTableControlRow makes the cast throw.
        ''' </summary>
        Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
            Dim recCtls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
            Dim recCtlList As New System.Collections.Generic.List(Of ApplicationsTableControlRow)()
            Dim recCtl As Control
            For Each  recCtl  In recCtls
            
                recCtlList.Add(CType(recCtl, ApplicationsTableControlRow)) 
                
            Next
            Return recCtlList.ToArray()         
        End Function

        
#End Region

#Region "Helper Properties"
        
    ''' <summary>
    ''' DirectCast throws an InvalidCastException if this control sits on a page that is not a
    ''' BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region
    
End Class

End Namespace
