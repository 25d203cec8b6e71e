' Shows Positions records as a paged, sortable grid with a quick search box, a multi-select Title
' filter and export buttons for CSV or Excel, PDF and Word. Control_Init restores filter, sort and
' paging state from session on a first load, Control_Load wires the handlers, and most click
' handlers only change state and set DataChanged. Control_PreRender then calls LoadData, which
' builds the WHERE clause from the filter controls and reads one page, and DataBind pushes each
' record into a repeater row. Filter values travel in session as comma-joined strings with a
' leading comma; sort order, page index, page size and pending deletions also ride in ViewState.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports ReportTools.[Shared]
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Group_By_Positions_Table

''' <summary>
''' Base for the Positions table control; nearly every member is Overridable, so a derived control
''' can replace a single step such as where-clause building or an export without copying the rest.
''' </summary>
Public Class BasePositionsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Delegate form of EvaluateFormula for data-source code that takes an evaluator callback;
        ''' AddressOf binds it to whichever overload matches the DataSource.EvaluateFormulaDelegate
        ''' signature.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#Region "Event Handlers"
    
        ''' <summary>
        ''' Runs on Init, before view state is loaded, so restored values are in place before the
        ''' first LoadData. Only on the first request does it copy session values back into
        ''' OrderSort, SearchText and TitleFilter; on postbacks the posted values are kept. Sort
        ''' order, page size and page index are read from session on every request, and
        ''' LoadViewState later replaces them on postbacks.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
            ' Setup the filter and search events.
            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.OrderSort) Then
                    initialVal = CType(Me.GetFromSession(Me.OrderSort), String)
                End If
                ' A stored value equal to the search hint, either the literal text or the
                ' localized hint resource, compared without regard to case, counts as no value, so
                ' the hint never becomes a real selection. The same test guards SearchText and
                ' TitleFilter below.
                If(StringUtils.InvariantEquals(initialVal, "Search for", true) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), true)) Then
                    initialVal = ""
                End If
                If initialVal <> "" Then
                    
                    ' The saved sort value is added as a list item so SelectedValue can be set
                    ' now; PopulateOrderSort clears and rebuilds the full list later during
                    ' DataBind.
                    Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
                    Me.OrderSort.SelectedValue = initialVal
                End If
            End If
            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.SearchText) Then
                    initialVal = CType(Me.GetFromSession(Me.SearchText), String)
                End If
                If(StringUtils.InvariantEquals(initialVal, "Search for", true) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), true)) Then
                    initialVal = ""
                End If
                If initialVal <> "" Then
                    
                    Me.SearchText.Text = initialVal
                End If
            End If
            ' Setup the filter and search events.
            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.TitleFilter) Then
                    initialVal = CType(Me.GetFromSession(Me.TitleFilter), String)
                Else
                    
                    ' With nothing in session, the filter is seeded from the Title URL parameter,
                    ' so a link can open the list already filtered.
                    initialVal = Me.EvaluateFormula("URL(""Title"")")
                    
                End If
                If(StringUtils.InvariantEquals(initialVal, "Search for", true) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), true)) Then
                    initialVal = ""
                End If
                If initialVal <> "" Then
    ' Values are comma-joined, and SaveControlsToSession writes them with a leading comma, so
    ' ',Engineer,Analyst' splits into '', 'Engineer' and 'Analyst' and the empty first piece is
    ' skipped.
    Dim initialVal_array() As String = initialVal.Split(","c)
    Dim itemCount As Integer = 0

    For Each initialValueToSelect As String In initialVal_array    
							If itemCount = 0 AndAlso initialValueToSelect.ToString.Equals("") Then Continue For
                
                Me.TitleFilter.Items.Add(initialValueToSelect)
                
            ' itemCount counts only items actually added, so it is the index of the item just
            ' appended as long as the list started empty.
            Me.TitleFilter.Items.Item(itemCount).Selected = true
                        itemCount = itemCount + 1
    Next


            
    ' Every item is then selected, which also covers any item that was already in the list before
    ' the loop above.
    For Each li as ListItem in Me.TitleFilter.Items
	li.Selected = True
    Next
                End If
            End If
            ' Sort state is stored as XML under Order_By; without it a fresh OrderBy is used.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(CType(Me.GetFromSession(Me, "Order_By"), String))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
    
            End If
            
            ' Session values are strings; CInt converts them, and the defaults '10' and '0' apply
            ' when the keys are missing.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            
        End Sub
        
        ''' <summary>
        ''' Attaches the pagination, button and selection handlers in code, so they must be
        ''' reattached on every request before ASP.NET raises postback events, which happens after
        ''' Load. The Ajax copies of the filters are stored first, before any handler runs.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            ' Records SearchText, TitleFilter and the page's virtual path in session so the
            ' four-argument CreateWhereClause, used for search suggestions, can rebuild the filter
            ' without the controls.
            Me.SaveControlsToSession_Ajax()
            ' Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
            
            'Setting the Default Order
            Dim defaultOrderSort As String = ""
                
            
						defaultOrderSort = ""
                    
            ' Setup the event handlers.
            
            AddHandler ExcelButton.Click , AddressOf ExcelButton_Click
        
            AddHandler ImportButton.Click , AddressOf ImportButton_Click
        
            AddHandler NewButton.Click , AddressOf NewButton_Click
        
            AddHandler PDFButton.Click , AddressOf PDFButton_Click
        
            AddHandler ResetButton.Click , AddressOf ResetButton_Click
        
            AddHandler SearchButton.Click , AddressOf SearchButton_Click
        
            AddHandler WordButton.Click , AddressOf WordButton_Click
        
            ' Setup the event handlers.
            AddHandler ActionsButton.Button.Click , AddressOf ActionsButton_Click
            AddHandler FilterButton.Button.Click , AddressOf FilterButton_Click
            AddHandler FiltersButton.Button.Click , AddressOf FiltersButton_Click
            
            
            ' Changing the sort dropdown or the Title selector only marks data as changed; the
            ' actual reload happens in Control_PreRender.
            AddHandler OrderSort.SelectedIndexChanged , AddressOf OrderSort_SelectedIndexChanged
            AddHandler TitleFilter.SelectedIndexChanged , AddressOf TitleFilter_SelectedIndexChanged
            
            ' Automatically add a hint into the Quick Search box
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + """, """ + Me.SearchText.ClientID + """);", True)
            
        End Sub
#End Region

#Region "Helper Properties"
    
    ''' <summary>
    ''' Current page of records, held in the base class field _DataSource and cast back to
    ''' PositionsRecord(); DataBind binds rows to it by index.
    ''' </summary>
    Public Property DataSource() As PositionsRecord()
        Get
                Return CType(Me._DataSource,PositionsRecord())
        End Get
        Set
            Me._DataSource = Value
        End Set
    End Property
    ''' <summary>
    ''' -1 means not yet counted; the getter runs a count query only then, and LoadData sets 0 when
    ''' the where clause says not to run.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    ' Records Count
    Public Property TotalRecords() As Integer
        Get
            ' Get Total Records only when needed and not on every postback
            If (_TotalRecords < 0) Then
                ' Counts with the same join filter and where clause LoadData uses, so the total
                ' matches the filtered list.
                _TotalRecords = PositionsTable.GetRecordCount(Me.CreateCompoundJoinFilter, Me.CreateWhereClause)
            End If
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                ' Setting a total also fixes the page count: 23 records at PageSize 10 gives 23 /
                ' 10 = 2.3, rounded up to 3 pages. With PageSize 0 or less the page count is left
                ' as it was.
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property
    
    ''' <summary>
    ''' -1 means not yet known; BindPaginationControls reads this field directly so it can tell an
    ''' unknown count from zero pages.
    ''' </summary>
    Protected _TotalPages As Integer = -1

    ' Page Count
    Public Property TotalPages() As Integer
        Get
            ' Get Total Pages only when needed and not on every postback
            If (_TotalPages < 0) Then
                ' Goes through TotalRecords, which may itself run the count query on first use.
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    ' pagination
    Protected _DisplayLastPage As Boolean
    ''' <summary>
    ''' When True, the next LoadData ignores the current page index and moves to the last page; set
    ''' by the Last button and by LoadData itself when the requested page comes back empty.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    ''' <summary>
    ''' Sort order returned by CreateOrderBy; carried across requests in session under Order_By and
    ''' in ViewState.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing    

    ' Sort Order
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get

        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these accessors searches the control subtree by ID and casts the result on every
    ''' access, so renaming a control in the markup breaks the lookup at run time rather than at
    ''' compile time.
    ''' </summary>
    Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property FilterButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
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

    Public ReadOnly Property Title2() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Title2"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    ''' <summary>
    ''' Multi-select selector over Title values; its selected values become an OR list in
    ''' CreateWhereClause.
    ''' </summary>
    Public ReadOnly Property TitleFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "TitleFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property

    Public ReadOnly Property TitleLabel1() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "TitleLabel1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

#End Region

#Region "Actions"


    ''' <summary>
    ''' Fills DataSource with the page to show. It builds the join filter and where clause, handles
    ''' the no-query case, settles the page index including the jump to the last page, then either
    ''' rebuilds records from the rows on screen when blank rows are being added or reads one page
    ''' from the database. AddNewRecords then prepends unsaved and blank rows. Control_PreRender
    ''' calls it before DataBind.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
        
            Dim mainJoinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
                Dim mainWhereClause As WhereClause = Me.CreateWhereClause()

                ' A where clause with RunQuery False means the filters rule out any result, so the
                ' list is emptied without a query and both counts are set to 0, which disables
                ' Next and Last in BindPaginationControls.
                If mainWhereClause IsNot Nothing AndAlso Not mainWhereClause.RunQuery Then
                    Dim filteredRecords As ArrayList = New ArrayList(0)
                    Me.DataSource = CType(filteredRecords.ToArray(GetType(JobApplicationSystem.Business.PositionsRecord)),PositionsRecord())

                    ' Still called so blank rows requested through AddNewRecord appear on an
                    ' otherwise empty grid.
                    Me.AddNewRecords()

                    'Reset Records Count
                    _TotalRecords = 0
                    _TotalPages = 0

                    Return
                End If

                Dim mainOrderBy As OrderBy = Me.CreateOrderBy()

            Me.GetPageSize()

            ' Last-page jump: with 23 matching records at PageSize 10, thisTotalPages is 3 and
            ' PageIndex becomes 2. An already known _TotalRecords avoids a second count query.
            If Me.DisplayLastPage Then
                Dim thisTotalRecords As Integer 
                
                    If _TotalRecords < 0 then
                        thisTotalRecords = Me.GetRecordCount(Me.CreateCompoundJoinFilter,Me.CreateWhereClause()) 
                    Else
                        thisTotalRecords = _TotalRecords
                    End If
                
                Dim thisTotalPages As Integer = CInt(Math.Ceiling(thisTotalRecords / Me.PageSize))
                ' With a count of 0 this gives -1, which the check below raises to 0.
                Me.PageIndex = thisTotalPages - 1
            
            End If

            If Me.PageIndex < 0 Then
                Me.PageIndex = 0
            End If

            ' Keeps the paging query from receiving a zero or negative page size.
            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If

            ' While blank rows are being added, the rows already on screen are kept instead of
            ' re-reading the page, so unsaved edits survive: each existing row re-reads its
            ' record, takes the user's input back with GetUIData, and its preserved UI data is
            ' appended to UIData at the same index as its record.
            If AddNewRecord > 0 Then
            
                Dim recordList As New ArrayList()

                    Dim ctl As PositionsTableControlRow
                    For Each ctl In Me.GetRecordControls()
                        ' New rows are left out here; AddNewRecords puts them back at the front.
                        If Not ctl.IsNewRecord Then
                            ctl.DataSource = ctl.GetRecord()
                            ctl.GetUIData()
                            recordList.Add(ctl.DataSource)
                            UIData.Add(ctl.PreservedUIData())
                        End If
                    Next

                Me.DataSource = CType(recordList.ToArray(GetType(PositionsRecord)),PositionsRecord())
            
            Else

                ' Get the records from the database
                    Me.DataSource = Me.GetRecords(mainJoinFilter , mainWhereClause, mainOrderBy, PageIndex, PageSize)
                        

            End If
            
            ' If the requested page is empty, for instance page 5 after a filter leaves only 2
            ' pages, the load is repeated once with DisplayLastPage set, landing on the last page.
            ' The second call cannot recurse again because DisplayLastPage is then True.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length  = 0 AndAlso Not Me.DisplayLastPage Then  
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If  
            
            Me.AddNewRecords()

        Catch e As Exception
            'Insert code to handle error.
            Dim msg As String = e.Message
            
                If e.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & e.InnerException.Message 
                End If
            
            ' Rethrows with the inner message appended, as in 'Query failed InnerException:
            ' timeout'; Control_PreRender shows the message as a script alert.
            Throw New Exception(msg, e.InnerException)
        End Try
    End Sub
        
    ''' <summary>
    ''' With an empty column list the call goes to PositionsTable.GetRecords with the control's
    ''' PageIndex and PageSize. With columns listed, only those columns are selected and foreign-key
    ''' expansion in the sort order is turned off before reading the page.
    ''' </summary>
    Public Overridable Function GetRecords(join As BaseFilter, where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As PositionsRecord()
       
        
        Dim columns As ColumnList = New ColumnList()
        
        If columns.Count = 0 Then
            Return PositionsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        Else
            Dim table As PositionsTable = New PositionsTable
            table.SelectedColumns.Clear
            table.SelectedColumns.AddRange(columns)
            
            orderBy.ExpandForeignKeyColums = False
            Dim recordList As ArrayList = table.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
            
            Return CType(recordList.ToArray(GetType(PositionsRecord)),PositionsRecord())
        End If
        
    End Function
    

    ''' <summary>
    ''' Same column-list choice as GetRecords, returning a count instead of records; LoadData uses
    ''' it for the last-page calculation.
    ''' </summary>
    Public Overridable Function GetRecordCount(join As BaseFilter, where As WhereClause) As Integer
        
        Dim columns As ColumnList = New ColumnList()
        
        If columns.Count = 0 Then
            Return PositionsTable.GetRecordCount(join, where)
        Else
            Dim table As PositionsTable = New PositionsTable
            table.SelectedColumns.Clear
            table.SelectedColumns.AddRange(columns)
            
            Return CInt(table.GetRecordListCount(join, where.GetFilter, Nothing, Nothing))
        End If
        
      End Function

       
      ''' <summary>
      ''' Binds the loaded page to the repeater and refreshes every filter, button and pagination
      ''' control. Rows are matched to records and to UIData purely by position, so DataSource and
      ''' UIData must be in the same order, as LoadData and AddNewRecords keep them.
      ''' </summary>
      Public Overrides Sub DataBind()
        MyBase.DataBind()

        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' Nothing to bind until LoadData has filled DataSource.
            Return
        End If
        
        ' Setup the pagination controls.
        BindPaginationControls()

        ' Bind the repeater with the list of records to expand the UI.
        Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"),Repeater)
        ' Without the repeater nothing further is bound, including the filter and button setup
        ' below.
        If rep Is Nothing  Then Return

        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem  In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As PositionsTableControlRow = CType(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
            
            recControl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource; rows past its end are bound from the
                ' record alone.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                Call recControl.DataBind()
                ' Rows queued for deferred deletion stay hidden until SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
        Next
        
        ' Load data for each record and table UI control.
        ' Ordering is important because child controls get
        ' their parent ids from their parent UI controls.
        
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Order By Sort Form" checkbox is unchecked
                Me.SetOrderSort()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Enable Search Filter Functionality" checkbox is unchecked
                Me.SetSearchText()
            
                Me.SetSortByLabel()
                
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "ShowIn" checkbox is unchecked for entire column i.e. Title
                ' ModifyControlFieldVisibility method sets ShowInFieldVisibility to hidden when "Title" column is present in Extended Search Form Layout
                Me.SetTitleFilter()
            
                    Me.SetTitleLabel1()
                
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Excel button
                Me.SetExcelButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Import button
                Me.SetImportButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for New button
                Me.SetNewButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for PDF button
                Me.SetPDFButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Reset button
                Me.SetResetButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Search button
                Me.SetSearchButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Word button
                Me.SetWordButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Links" option is unchecked for ActionsButton button
                Me.SetActionsButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Filter button
                Me.SetFilterButton()
            
                ' ShowInFieldVisibility is set to hidden in ModifyControlFieldVisibility method when "Show In Quick Buttons" option is unchecked for Filters button
                Me.SetFiltersButton()
            
        ' Setting the AlternatingItemTemplate visibility for showing Alternate color in list
        Dim renderAlternate As Boolean = True 
        ' Only the first row shows its PositionsTableControlAltRow part and the first expand icon;
        ' every other row hides it and uses the '2' icon set, with matching hover images.
        Dim recCtls As PositionsTableControlRow() = Me.GetRecordControls()

        If renderAlternate Then
            For i As Integer = 0 To recCtls.Length - 1
                Dim ctl As Control = MiscUtils.FindControlRecursively(recCtls(i), "PositionsTableControlAltRow")

                If ctl IsNot Nothing Then
                            ' For the top line
		                    If  renderAlternate AndAlso i = 0 Then
                            ctl.Visible = true
                            recCtls(i).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                            recCtls(i).ExpandRowButton.Attributes.Add("onmouseover","this.src='../Images/icon_expandcollapserow_over.gif'")
                            recCtls(i).ExpandRowButton.Attributes.Add("onmouseout","this.src='../Images/icon_expandcollapserow.gif'")
                        Else
                            ctl.Visible = false
                            recCtls(i).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                            recCtls(i).ExpandRowButton.Attributes.Add("onmouseover","this.src='../Images/icon_expandcollapserow_over2.gif'")
                            recCtls(i).ExpandRowButton.Attributes.Add("onmouseout","this.src='../Images/icon_expandcollapserow2.gif'")
                        End If
                    End If
                Next
        End If
        ' SetFiltersButton runs again after the alternate-row pass, so the Filters icon ends in
        ' the state matching the current Title selection.
        Me.SetFormulaControls()
    
        Me.SetFiltersButton()
    End Sub

    Public Overridable Sub SetFormulaControls()
    End Sub


    ''' <summary>
    ''' Marks the Excel, PDF and Word buttons as full postback triggers. Their handlers write a file
    ''' into Page.Response, which needs a full page request rather than a partial update.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        'Register the controls which initiate postback in Case of file upload
         
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
         
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
         
            Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
         
    End Sub

#Region "Formula Evaluation"
'start redundant code block (GEN0075)

            
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord,
        ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, e As FormulaEvaluator) As String
        ' Reuses the caller's evaluator or makes a new one. Variables are cleared before the given
        ' ones are copied in, so a reused evaluator never carries values from an earlier call.
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        e.Variables.Clear
        If variables IsNot Nothing Then
            For Each entry As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(entry.Key, entry.Value)
            Next
        End If
                ' The formula is evaluated against dataSourceForEvaluate, with this control set as
                ' the caller.
                e.DataSource = dataSourceForEvaluate
                e.CallingControl = Me
        Dim val As Object = e.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers such as Control_Init can compare
        ' the result with '' directly.
        If val is Nothing Then 
            Return ""
        End If

        ' The format is applied only when one is given and the formula has no Format( call of its
        ' own; a formula like 'Format(x, ...)' with format 'n2' keeps the formula's own formatting
        ' and returns the value's ToString.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        ' apply the specified formating operation to the result of the evaluation
            Return BaseFormulaUtilsGEN.Format(val, format)
        Else
            ' return the evaluation result without affecting it.
            Return val.ToString
        End If
    End Function
        
            
    ''' <summary>
    ''' Each shorter overload fills the missing arguments with defaults (no format, no variables,
    ''' includeDS True, no evaluator) and ends in the six-argument version.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord,
        ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function 
    
        
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord,
        ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord,
        ByVal format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function 

        
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord,
        ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function 
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function 

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function 
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

'End redundant code block (GEN0075)
#End Region

    ''' <summary>
    ''' Clears the Title filter, sort dropdown and search box, restores the sort order from session
    ''' or a fresh default, and returns to the first page. It does not set DataChanged, so the
    ''' caller decides when the list reloads.
    ''' </summary>
    Public Overridable Sub ResetControl()
    
        TitleFilter.ClearSelection()
                    
        OrderSort.ClearSelection()

        
        SearchText.Text = ""
            
        CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            CurrentSortOrder = OrderBy.FromXmlString(CType(Me.GetFromSession(Me, "Order_By"), String))
        Else
            CurrentSortOrder = New OrderBy(true, false)
    
        End If
        
           
        PageIndex = 0
    End Sub

    Public Overridable Sub ResetPageControl()
        PageIndex = 0
    End Sub
    
    ' Bind pagination controls
    Protected Overridable Sub BindPaginationControls()
        
        ' The current-page box shows PageIndex + 1, or 0 when the page holds no records.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then            
            Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Pagination.CurrentPage.Text = "0"
        End If
        
        Pagination.PageSize.Text = Me.PageSize.ToString()
        ' First and Previous are disabled only on page index 0.
        Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

        ' Reading _TotalPages directly avoids a count query: at -1 the total is unknown and Next
        ' and Last stay enabled, 0 pages disables both, and otherwise they are disabled on the
        ' last page, e.g. PageIndex 2 of 3 pages.
        If _TotalPages < 0  Then
            Pagination.LastPage.Enabled = True
        ElseIf _TotalPages = 0 Then
            Pagination.LastPage.Enabled = False
        Else
            Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
        End If 
            
        If _TotalPages < 0  Then
            Pagination.NextPage.Enabled = True
        ElseIf _TotalPages = 0 Then
            Pagination.NextPage.Enabled = False
        Else
            Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
        End If
                    
        Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)      
          
        
    End Sub

    ''' <summary>
    ''' Writes the grid back: rows queued for deletion are deleted, other visible rows save
    ''' themselves, and hidden rows that are not queued are skipped. Afterwards DataChanged and
    ''' ResetData make Control_PreRender reload from the database, and ResetData also stops
    ''' AddNewRecords from reviving rows that were new.
    ''' </summary>
    Public Overridable Sub SaveData()
    Dim recCtl As PositionsTableControlRow
        For Each recCtl In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next
        Me.DataChanged = True
        Me.ResetData = True
        For Each recCtl In Me.GetRecordControls()
            ' Rows saved above are no longer new and the deletion queue has been processed, so
            ' both are cleared.
            recCtl.IsNewRecord = False
        Next
        Me.DeletedRecordIds = Nothing
       
   
   
   End Sub

    ' Create a filter keeping into account To & From search boxes
    ' Create where clause for tables other than search table
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        
        ' Create Filter Expressions
        Dim compoundFilter As CompoundFilter = New CompoundFilter
        
        ' Do not modify CompoundFilter
        ' Override this method to alter the CompoundFilter
        ' To specify filter expressions to be used in display page like joins/UserFilter.
        ' Write Return compoundFilter inside method override
            
        Return compoundFilter
        
    End Function
    
    ' Return sort expression for main grid
    ' override this and create sort expression for other grids on this page
    Public Overridable Function CreateOrderBy() As OrderBy
       
        ' Return MainOrderBy
        Return CurrentSortOrder
                
    End Function
    

    ' Create where clause for tables other than search table
    Public Overridable Function CreateWhereClause() As WhereClause
        
        ' Builds the grid filter from the quick search box and the Title selector, ANDing their
        ' parts; with neither set it returns an empty clause. PositionsTable.Instance is shared,
        ' so its InnerFilter is reset before building.
        PositionsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        
            ' CreateWhereClause for Search parameters.
        Dim iTitleFilter As Boolean = false
        Dim iSearchText As Boolean = false
        

	' Compose the WHERE clause consiting of:
	' 1. Static clause defined at design time.
	' 2. User selected search criteria.
	' 3. User selected column-specific filter criteria.

    
            ' Limit search text to search clause defined in quick searchbox 
            If Utils.MiscUtils.IsValueSelected(SearchText) Then
                ' Hint text counts as no search, both when it is the whole value and when it
                ' starts the value.
                If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                    ' Reset value to Nothing if hint value present
                    SearchText.Text = ""
                ElseIf SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                    ' Reset value to Nothing if hint value present at the beginning of string
                    SearchText.Text = ""
                Else
                    ' Leading '...' is removed, and trailing '...' is removed together with the
                    ' cut-off last word: '...Senior Developer Posit...' becomes 'Senior Developer
                    ' Posit', then the scan back to the space at index 16 leaves 'Senior
                    ' Developer'. The box's own Text is changed, so the trimmed value is what the
                    ' user sees and what session saves.
                    If SearchText.Text.StartsWith("...") Then
                        ' Remove the first three dots that were added in the search text
                        SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
                    End If

                    If SearchText.Text.EndsWith("...") Then
                        ' Remove the last three dots and trailing text that were added in the search text
                        SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
                        Dim tmpInt As Int32 = SearchText.Text.Length - 1
                        Do While tmpInt > 0 AndAlso Not Char.IsWhiteSpace(SearchText.Text.Chars(tmpInt))
                            tmpInt = tmpInt - 1
                        Loop
                        
                        ' If no whitespace is found after index 0, the text is kept whole, so a
                        ' single truncated word survives.
                        If tmpInt > 0 Then
                            SearchText.Text = SearchText.Text.Substring(0, tmpInt)
                        End If
                    End If
                End If
                ' The value comes from the control, with the session copy as fallback, after the
                ' trimming above.
                Dim formatedSearchText As String = MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText))
                If MiscUtils.IsValueSelected(SearchText) Then
            Dim clause As WhereClause
                clause = New WhereClause()
                Dim cols As ColumnList = new ColumnList()
                    cols.Add(BasePositionsTable.Title0, True)

                   
                    For Each col As BaseColumn In cols
                        ' Each listed column gets a Contains test and the tests are ORed; with
                        ' only Title0 listed this is one condition.
                        clause.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText)),True)
                    Next
                wc.iAND(clause)
                End If
    
        End If
        
    
    
                ' Example: ShowIn or User Filter column, boolean 
        
        ' Change code to generate the WHERE clause with other logical operators (AND/OR) or no comparison operator (= is default).
    
     If Utils.MiscUtils.IsValueSelected(TitleFilter) Then
        iTitleFilter = true
        ' Selected items are counted first so the All and Please Select items can be judged
        ' against the rest.
        Dim ctr As Int32 = 0
    For Each li As ListItem  In TitleFilter.Items
        If li.Selected Then
            ctr = ctr + 1
        End If
    Next
        Dim clause As WhereClause = New WhereClause()
            For Each li As ListItem In TitleFilter.Items
                If li.Selected Then 
    ' '--ANY--' or '--PLEASE_SELECT--' selected together with real titles is deselected and left
    ' out, so selecting All, Engineer and Analyst gives Title = Engineer OR Title = Analyst.
    If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
        If ctr > 1 Then
            ' ListItem 'All' or 'Please Select' appeared to be selected along with other items. 
            ' Selection of other item(s) should deselect 'All'/'Please Select' item
            li.Selected = false
        End If
    End If
            End If
    If li.Selected Then
        clause.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False)
    End If
            Next
        ' The OR group is ANDed with the search condition: search 'dev' with titles A and B gives
        ' Title contains 'dev' AND (Title = A OR Title = B).
        wc.iAND(clause)
     End If
    
    
        Return wc
    End Function


    ' Create where clause for tables other than search table
    Public Overridable Function CreateWhereClause(ByVal searchText As String,
                                                  ByVal fromSearchControl As String,
                                                  ByVal AutoTypeAheadSearch As String,
                                                  ByVal AutoTypeAheadWordSeparators As String) As WhereClause

    ' Override this method to alter the WhereClause
    
        PositionsTable.Instance.InnerFilter = Nothing
        ' Variant used by GetAutoCompletionList_SearchText: the search text and matching mode come
        ' in as arguments instead of from the box, and the Title selection is read from session
        ' instead of from the selector control.
        Dim wc As WhereClause = New WhereClause()
        
            ' CreateWhereClause for Search parameters.
        Dim iTitleFilter As Boolean = false
        Dim iSearchText As Boolean = false
        
	' Compose the WHERE clause consiting of:
	' 1. Static clause defined at design time.
	' 2. User selected search criteria.
	' 3. User selected column-specific filter criteria.

    Dim appRelativeVirtualPath as String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

        ' Search terms are applied only when the request names SearchText as its source.
        If MiscUtils.IsValueSelected(searchText) And (fromSearchControl = "SearchText") Then
            ' Works on a copy, so unlike the parameterless version the box text is left alone; the
            ' same '...' trimming is applied, then surrounding spaces are removed.
            Dim likeSearchText As String = searchText
            If searchText.StartsWith("...") Then
                ' Remove the first three dots that were added in the search text
                likeSearchText = searchText.Substring(3, searchText.Length - 3)
            End If

            If likeSearchText.EndsWith("...") Then
                ' Remove the last three dots and trailing text that were added in the search text
                likeSearchText = likeSearchText.Substring(0, likeSearchText.Length - 3)
                Dim tmpInt As Int32 = likeSearchText.Length - 1
                Do While tmpInt > 0 AndAlso Not Char.IsWhiteSpace(likeSearchText.Chars(tmpInt))
                    tmpInt = tmpInt - 1
                Loop
                
                If tmpInt > 0 Then
                    likeSearchText = likeSearchText.Substring(0, tmpInt)
                End If
            End If
            ' Trim trailing space
            
            likeSearchText = likeSearchText.Trim()
        
                    If MiscUtils.IsValueSelected(likeSearchText) Then
                        Dim clause As WhereClause = New WhereClause()
                        ' Words-starting mode matches titles that start with the text or contain
                        ' the separator pattern followed by it; with separators '[^a-zA-Z0-9]' and
                        ' text 'dev' the second condition uses '[^a-zA-Z0-9]dev'. Any other mode
                        ' uses a plain Contains.
                        If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
    Dim cols As ColumnList = new ColumnList()
        cols.Add(BasePositionsTable.Title0, True)
            
        For Each col As BaseColumn In cols
    clause.iOR(col, BaseFilter.ComparisonOperator.Starts_With, likeSearchText, True)
    clause.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & likeSearchText, True)
    Next
                        Else 
    Dim cols As ColumnList = new ColumnList()
        cols.Add(BasePositionsTable.Title0, True)
            
        For Each col As BaseColumn In cols
        clause.iOR(col, BaseFilter.ComparisonOperator.Contains, likeSearchText, true)
        
        Next
                        End If
                        wc.iAND(clause)
                    End If
        End If

    
    
        
        ' Change code to generate the WHERE clause with other logical operators (AND/OR) or no comparison operator (= is default).
    
    Dim TitleFilter As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & _
                                                                              appRelativeVirtualPath & "TitleFilter_Ajax"), String)
    ' The local TitleFilter string hides the TitleFilter property inside this method; it is read
    ' from session under the session ID, the virtual path saved by SaveControlsToSession_Ajax and
    ' 'TitleFilter_Ajax'.
    If MiscUtils.IsValueSelected(TitleFilter) Then
        iTitleFilter = True
        Dim columnValue As String
        If Not IsNothing(TitleFilter) Then

        dim valuesArray As String () = TitleFilter.Split( ","c )
    
            Dim itemCount As Integer = 0
            Dim clause As WhereClause = New WhereClause()
           
            For Each columnValue In valuesArray
                ' As in Control_Init, the empty piece before the leading comma is skipped; each
                ' remaining value becomes an EqualsTo alternative.
                If itemCount = 0 AndAlso columnValue.ToString.Equals("") Then Continue For
                clause.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, columnValue, False)
                itemCount = itemCount + 1
            Next
            wc.iAND(clause)
        End If
    End If
        Return wc
    End Function

 ''' <summary>
 ''' Returns up to count sorted, distinct suggestion strings for text typed in SearchText. It reuses
 ''' the four-argument CreateWhereClause in words-starting mode to fetch at most count records,
 ''' formats each Title, and lets FormatSuggestions cut a window of at most 50 characters around the
 ''' match. No matches give a zero-length array.
 ''' </summary>
 Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()

        Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
        Dim resultList As ArrayList = New ArrayList


            Dim exactMatchList As ArrayList = New ArrayList
			' A count of 0 is taken as 10.
			If count = 0 Then
				count = 10
			End If

            Dim where As WhereClause = CreateWhereClause(prefixText, "SearchText",  "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
            
            Dim records as PositionsRecord() = PositionsTable.GetRecords(joinFilter, where, Nothing, 0, count, count)

        Dim currentRecord As PositionsRecord = Nothing
        Dim resultItem As String = ""
        For Each currentRecord In records
        ' Stops once enough suggestions are gathered; duplicates rejected by FormatSuggestions do
        ' not count toward the limit.
        If resultList.Count >= count Then
            Exit For
        End If
            
                resultItem = currentRecord.Format(BasePositionsTable.Title0)
            
            If resultItem IsNot Nothing Then
                Dim prefix As String = prefixText
                
                ' For full-text columns only the first term that full-text search does not exclude
                ' is used to match and cut the suggestion, so a multi-word prefix is reduced to
                ' that term.
                If BasePositionsTable.Title0.IsFullTextSearchable Then
                    Dim fulltextExpression As FullTextExpression = new FullTextExpression()
                    prefix = fulltextExpression.GetFirstNonExcludedTerm(prefix)
                End If
                ' Display matched item found in middle of string (CONTAINS)    
                
                If Not String.IsNullOrEmpty(prefix) AndAlso resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(prefix.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                    Dim Limitedname As Boolean = FormatSuggestions(prefix, resultItem, 50,
                                                                "InMiddleOfMatchedString",
                                                                "WordsStartingWithSearchString",
                                                                "[^a-zA-Z0-9]",
                                                                resultList,
                                                                BasePositionsTable.Title0.IsFullTextSearchable)
                    If Limitedname Then
                        
                    End If
                End If 
            End If
                
        Next
        resultList.Sort()
        ' New String(Count - 1) with Count 0 is New String(-1), an empty array.
        Dim result As String() = New String(resultList.Count - 1) {}
        System.Array.Copy(resultList.ToArray, result, resultList.Count)
        Return result

    End Function
    
    ''' <summary>
    ''' Overload that leaves HTML in both strings.
    ''' </summary>
    Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer ,
                    AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String,
                    AutoTypeAheadWordSeparators As String,
                    resultList As ArrayList) As Boolean
        
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    
    End Function

    ''' <summary>
    ''' Cuts a display string of about columnLength characters from resultItem around where
    ''' prefixText matches, adds it to resultList if new, and returns whether it did. The match
    ''' position is found without regard to case, and in words-starting mode moved to the start of
    ''' the word; one of three display modes then picks the window, and the result is cut to the
    ''' single line holding the match.
    ''' </summary>
    Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer ,
                    AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String,
                    AutoTypeAheadWordSeparators As String,
                    resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        ' Both strings become plain text so tags do not count toward the match position or the
        ' window length.
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        
        Dim indexToDisplay As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim stringToDisplay As String = ""
        Dim wordStartsWithSearchStrings As Boolean = False
        Dim added As Boolean = False
        ' In words-starting mode a match not at position 0 is moved to the separator before the
        ' word, then, if that character is not a space, back to the start of the whole non-space
        ' run. 'Senior-Developer' with prefix 'dev': IndexOf gives 7, the separator regex matches
        ' '-Dev' at 6, '-' is not a space, so '\S*' extends the match to 'Senior-Dev' and the
        ' index becomes 0.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (indexToDisplay = 0) Then
            Dim regExp As Regex = new Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regExp.IsMatch(resultItem) Then
                indexToDisplay = regExp.Match(resultItem).Index
                wordStartsWithSearchStrings = True
            End If
            If indexToDisplay >= 0 AndAlso Not resultItem.Chars(indexToDisplay).ToString = " " Then
                Dim regularExpression As Regex = new Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                if regularExpression.IsMatch(resultItem)
                    indexToDisplay = regularExpression.Match(resultItem).Index
                    wordStartsWithSearchStrings = True
                End If
                
            End If
        End If
        
        ' A window is built only for a match at position 0, a match at a word start, or in
        ' anywhere mode; otherwise nothing is added and False is returned.
        If indexToDisplay = 0 Or wordStartsWithSearchStrings Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            
            ' Beginning mode starts the window at the match: the rest of the string if it fits in
            ' columnLength, else a whole-word cut from the match onward.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode the start moves back to the beginning of the non-space run
                ' holding the match.
                Dim regularExpression As Regex = new Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso _
                    regularExpression.IsMatch(resultItem) Then
                    indexToDisplay = regularExpression.Match(resultItem).Index
                    wordStartsWithSearchStrings = True
                End If
                If (len(resultItem) - indexToDisplay) <= columnLength Then
                    If indexToDisplay = 0 Then
                        stringToDisplay = resultItem
                    Else
                        stringToDisplay = resultItem.Substring(indexToDisplay)    
                    End If
                    
                Else
                    stringToDisplay = StringUtils.GetSubstringWithWholeWords(resultItem,indexToDisplay,indexToDisplay + columnLength,
                                                                             StringUtils.Direction.Forward)
                        
                End If
            elseif StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Middle mode with columnLength 50 gives centerPoint 25. Items of 50 characters or
                ' fewer are shown whole; a match near the end shows the last 50; a match within
                ' the first 25 shows the first 50; otherwise the window is centred on the match,
                ' so a match at 60 in a 120-character item gives the range 35 to 85.
                Dim certerPoint As Integer = CInt(columnLength / 2)
                If len(resultItem) <= columnLength Then
                    stringToDisplay = resultItem
                Elseif (indexToDisplay + len(prefixText) >= len(resultItem) - 1) _
                    OrElse (len(resultItem) - indexToDisplay < certerPoint) Then
                    stringToDisplay = StringUtils.GetSubstringWithWholeWords(resultItem,
                            len(resultItem) - 1 - columnLength, len(resultItem) - 1, StringUtils.Direction.Backward)
                Else
                    If indexToDisplay <= certerPoint Then
                        stringToDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        stringToDisplay = StringUtils.GetSubstringWithWholeWords(resultItem,
                                                                                 indexToDisplay - certerPoint,
                                                                                 indexToDisplay - certerPoint + columnLength,
                                                                                 StringUtils.Direction.Both)
                    End If    

                End If
    
            Elseif StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' The window is extended to the next whitespace after the matched text, or to the
                ' end of the item if there is none.
                Dim regularExpression As Regex = new Regex("\s", RegexOptions.IgnoreCase)
                ' End mode finds the match end from the match start; the window then ends at the
                ' next whitespace after it, or at the end of the string, and reaches back up to
                ' columnLength characters. 'Lead Developer Role' with prefix 'dev': the match ends
                ' at 8, the next space is at 14, so 'Lead Developer' is shown.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexToDisplay, 0), StringComparison.CurrentCultureIgnoreCase)
                ' Math.Max keeps the end past the start even when the search fails, so the
                ' whitespace search always starts after the match start.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexToDisplay + 1) Else endOfMatch = indexToDisplay + 1
                If regularExpression.IsMatch(resultItem, endOfMatch) Then 
                    indexToDisplay = regularExpression.Match(resultItem, endOfMatch).Index
                Else
                    indexToDisplay = resultItem.Length
                End If
                If indexToDisplay > len(resultItem) Then
                    indexToDisplay = len(resultItem)
                End If
                if indexToDisplay <= columnLength Then
                    stringToDisplay = resultItem.Substring(0, indexToDisplay)   
                Else
                    stringToDisplay = StringUtils.GetSubstringWithWholeWords(resultItem,
                            indexToDisplay - columnLength, indexToDisplay, StringUtils.Direction.Backward)

                End If
            End If

            
            ' If the window lost the match, for example after whole-word trimming, nothing is
            ' added.
            Dim indexOfPrefixTextInString As Integer = stringToDisplay.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If indexOfPrefixTextInString < 0 then
                return false
            End If

            Dim newLineFirstIndex As Integer
            ' Keeps only the line holding the match: the first line break after the match ends the
            ' string. The tail is cut first so the match index stays valid for the backward search
            ' below.
            Dim newLineFirstRegexMatch as Regex = new Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
            newLineFirstIndex = -1
            If newLineFirstRegexMatch.IsMatch(stringToDisplay, indexOfPrefixTextInString) Then
                newLineFirstIndex = newLineFirstRegexMatch.Match(stringToDisplay, indexOfPrefixTextInString).Index
            End If

            If newLineFirstIndex > -1 Then
                stringToDisplay = stringToDisplay.Substring(0, newLineFirstIndex)
            End If

            Dim newLineLastIndex As Integer
            ' RightToLeft from the match index finds the last line break before the match; the
            ' text after it is kept, skipping 2 characters for CRLF or 1 for LF.
            Dim newLineLastRegexMatch As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            newLineLastIndex = -1
            
            If newLineLastRegexMatch.IsMatch(stringToDisplay, indexOfPrefixTextInString) Then
                newLineLastIndex = newLineLastRegexMatch.Match(stringToDisplay, indexOfPrefixTextInString).Index
            End If

            If newLineLastIndex > -1 Then
                stringToDisplay = stringToDisplay.Substring(newLineLastIndex + newLineLastRegexMatch.Match(stringToDisplay, indexOfPrefixTextInString).Length)
            End If

            ' Empty results and strings already in the list are not added, which keeps the limit
            ' in GetAutoCompletionList_SearchText to distinct entries.
            If Not String.IsNullOrEmpty(stringToDisplay) AndAlso Not resultList.Contains(stringToDisplay) Then
                resultList.Add(stringToDisplay)
                added = True
            End If
        End If
        Return added

    End Function
        
     
    Protected Overridable Sub GetPageSize()
        
        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
                
            End Try

        End If
    End Sub

        
    ''' <summary>
    ''' Pending deletions as bracketed IDs joined by commas, such as '[7],[12]'; kept in ViewState
    ''' and in session.
    ''' </summary>
    Private _DeletedRecordIds As String
    
    Public Property DeletedRecordIds As String
        Get
            Return Me._DeletedRecordIds
        End Get

        Set (ByVal value As String)
            Me._DeletedRecordIds = value
        End Set 
    End Property
    
    
    ''' <summary>
    ''' Puts unsaved rows back at the top of DataSource. Unless ResetData is set, every visible row
    ''' still marked new becomes a fresh PositionsRecord parsed from its Title text, with its
    ''' preserved UI data kept alongside. AddNewRecord blank records are then inserted before those
    ''' and the counter is reset, so they are added once. Two unsaved rows A and B with AddNewRecord
    ''' 1 give blank, A, B, then the loaded page.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
    
        Dim newRecordList As ArrayList = New ArrayList()
        Dim UIDataList As New List(Of Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not ResetData Then 
            Dim recCtl As RepeaterItem 
            Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"),Repeater)
            ' Without the repeater the method ends here, before any blank records are added.
            If  rep Is Nothing Then Return
        
            For Each recCtl In rep.Items
                Dim recControl As PositionsTableControlRow = CType(recCtl.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
        
                If recControl.Visible AndAlso recControl.IsNewRecord() Then

                    Dim rec As PositionsRecord = New PositionsRecord()

                    ' Parse turns the typed text into the Title0 value; empty text leaves the
                    ' field unset.
                    if recControl.Title.Text <> "" Then
                        rec.Parse(recControl.Title.Text, BasePositionsTable.Title0)
                    End If
                    
                    UIDataList.Add(recControl.PreservedUIData)
                    newRecordList.Add(rec)

                End If
            Next
        End If

        ' Add any new record to the list.
        For index As Int32 = 1 To Me.AddNewRecord
            ' Create records in descending order so that they are
            ' added in the grid in ascending order.
            newRecordList.Insert(0, New PositionsRecord())
            UIDataList.Insert(0, new Hashtable())
        Next
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)

            finalList.InsertRange(0,newRecordList)

            Me.DataSource = CType(finalList.ToArray(GetType(PositionsRecord)),PositionsRecord())
             
        End If
        
        ' UI data goes to the front in the same order as the records, keeping UIData aligned with
        ' DataSource for DataBind.
        If UIDataList.Count > 0 Then
            UIData.InsertRange(0, UIDataList)
        End If
    
   End Sub

    ''' <summary>
    ''' Queues a row for deletion by appending '[id]', with a comma first when the list is not
    ''' empty. New rows are not queued.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(rec As PositionsTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= "," 
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub
    
    ''' <summary>
    ''' The bracketed form is searched so ID '1' does not match '[12]'.
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(rec As PositionsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function
    

    ' Populate the UI controls.
    Public Overridable Sub SetSortByLabel()
        
    End Sub
    
    ' Populate the UI controls.
    Public Overridable Sub SetTitleLabel1()
        
    End Sub
    
    ' Populate the UI controls.
    Public Overridable Sub SetOrderSort()
    
          ' Rebuilds the sort list and selects the control's value or, failing that, the session
          ' copy; 500 is passed as the item limit.
          PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)),500)
            
    End Sub
    
    ' Populate the UI controls.
    Public Overridable Sub SetSearchText()
    
          ' Show hint in Quick Search box
          Me.SearchText.Attributes.Add("onfocus","if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "') {this.value='';this.className='Search_Input';}")
          ' Focus clears the hint and switches to the normal input style; leaving the box empty
          ' puts the hint and hint style back. CreateWhereClause treats the hint as no search.
          Me.SearchText.Attributes.Add("onblur","if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "';this.className='Search_InputHint';}")
          
            
    End Sub
    
    ' Populate the UI controls.
    Public Overridable Sub SetTitleFilter()
        
    ' Setting the QuickSelector
    Dim selectedTitleFilterValue As String  = Nothing
    
        ' The stored selection is split back into a list, including the empty first piece from the
        ' leading comma, and merged with the control's own selection before PopulateTitleFilter
        ' runs.
        Dim selectedTitleFilterArrayList As Arraylist = new Arraylist
        If Me.InSession(Me.TitleFilter) Then
            selectedTitleFilterValue = CType(Me.GetFromSession(Me.TitleFilter), String)
        
        End If' End of firstSelectedValueString Validation

        If selectedTitleFilterValue IsNot Nothing Then
            Dim valuesArray As String () = selectedTitleFilterValue.Split( ","c )
            Dim columnValue As String
            For Each columnValue In valuesArray
                'This is required for Multiselect QuickSelector
                selectedTitleFilterArrayList.Add(columnValue)
            Next
        End If
        
        ' Populate the DropDownList UI Control or QuickSelector UI Control
        PopulateTitleFilter(MiscUtils.GetSelectedValueList(Me.TitleFilter, selectedTitleFilterArrayList),500)

        
        ' Setting QuickSelector Target
        Dim TitleFilterTarget As String = ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", true)
        ' Popup selector URL: expressions are evaluated by this control and then by the page, and
        ' the encrypted query values tell the popup which control to fill, which field to list,
        ' and the value and text for the All item.
        TitleFilterTarget = Page.ModifyRedirectUrl(TitleFilterTarget, "", true)
        TitleFilterTarget = TitleFilterTarget & "?Target=" & TitleFilter.ClientID & "&IndexField=" & _
           Page.Encrypt("Title",True) & "&EmptyValue=" & Page.Encrypt("--ANY--",True) & "&EmptyDisplayText=" & _
           Page.Encrypt(Page.GetResourceValue("Txt:All"),True) & "&RedirectStyle=" & Page.Encrypt("Popup",True)
        ' Clicking opens the popup instead of posting back; AutoPostBack is passed to the script
        ' as lowercase 'true' or 'false'.
        Me.TitleFilter.Attributes("onClick") = "initializePopupPage(this, '" & TitleFilterTarget & "', " & Convert.ToString(TitleFilter.AutoPostBack).ToLower() & ", event); return false;"
        
    End Sub
    
    ' Populate the UI controls used for the expression OrderSort
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

        ' Setup the OrderSort list control.
        Me.OrderSort.Items.Clear()
        
            ' The list is fixed: a Please Select item plus ascending and descending entries for
            ' Image and Title. Values such as 'Title Desc' are parsed by
            ' OrderSort_SelectedIndexChanged.
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
    
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Ascending}"), "Title Asc"))
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Descending}"), "Title Desc"))
    

        ' A value that cannot be selected is ignored; the check below then clears a selection that
        ' still matches no item.
        Try
           
            'setting selection
            MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
            
        Catch ex As Exception
            'return silently
        
        End Try

        '******************************************************************
        ' Setting the default values of the controls 
        '******************************************************************
        If Me.OrderSort.SelectedValue IsNot Nothing AndAlso _
           Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
            
            ' Make sure the control doesnt throw an Exception.
            Me.OrderSort.SelectedValue = Nothing
        End If
        
    End Sub

    ' Populate the UI controls used for the expression TitleFilter
    Protected Overridable Sub PopulateTitleFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

        ' Fills the Title selector with only the currently selected titles, read from the database
        ' and all left selected. With no selection the query is skipped and a single selected All
        ' item with value '--ANY--' is shown.
        Dim whereClause As WhereClause = CreateWhereClause_TitleFilter()
        
        Me.TitleFilter.Items.Clear()
                
        '******************************************************************
        ' Setting the default values of the controls 
        '******************************************************************
            
        ' Setting the SortBy for the Drop Down List
        Dim orderByDropDownList As OrderBy = new OrderBy(false, false)
                    
        ' Values come back in ascending Title order, at most maxItems of them.
        orderByDropDownList.Add(BasePositionsTable.Title0, OrderByItem.OrderDir.Asc)
        
        ' Store the SelectedRecord values, since we are loading from database. 
        Dim dropDownSelectedRecords() As String = New String () {} 
            
            If(whereClause.RunQuery)
                ' Get the selected records from the Database
            dropDownSelectedRecords = PositionsTable.GetValues(BasePositionsTable.Title0, whereClause, orderByDropDownList, maxItems)
        
            End If
        
        Dim newListItem As ListItem
        Dim thisFormattedValue As String
        
            Dim listDuplicates As ArrayList = new ArrayList()
            For Each thisValue As String In dropDownSelectedRecords
                    ' Boolean columns keep the raw value; other values use the column's display
                    ' format, then are trimmed and cut to 50 characters plus '...'.
                    If BasePositionsTable.Title0.IsColumnValueTypeBoolean
                        thisFormattedValue = thisValue
                    Else
                        thisFormattedValue = BasePositionsTable.Title0.Format(thisValue)
                    End If
                
                    If IsNothing(thisFormattedValue) Then
                        thisFormattedValue = ""
                    End If
                    
                    thisFormattedValue = thisFormattedValue.Trim
                    If thisFormattedValue.Length > 50 Then
                        thisFormattedValue = thisFormattedValue.Substring(0, 50) & "..."
                    End If
                
                ' When two values display the same text, both items get ' (ID value)' appended,
                ' using up to 38 characters of the value, so they stay distinguishable.
                newListItem = TitleFilter.Items.FindByText(thisFormattedValue)
                If (Not IsNothing(newListItem)) Then
                    listDuplicates.Add( thisFormattedValue )
                    If (Not String.IsNullOrEmpty(newListItem.Value))
                        newListItem.Text = thisFormattedValue & _
                            " (ID " & newListItem.Value.Substring(0, Math.Min(newListItem.Value.Length, 38)) & ")"
                    End If
                End If
                
                newListItem = New ListItem (thisFormattedValue, thisValue)
                Me.TitleFilter.Items.Add(newListItem)
                If (listDuplicates.Contains(thisFormattedValue) AndAlso Not string.IsNullOrEmpty( thisValue ))
                    newListItem.Text = thisFormattedValue & " (ID " & thisValue.Substring(0, Math.Min(thisValue.Length, 38)) & ")"
                End If
                
                
            Next
        Try
        Catch ex As Exception
            'continue regardless of error
        End Try
        
        Me.TitleFilter.SetFieldMaxLength(50)
                
        ' If selected value is the only value, clear all items and add select item
        If Me.TitleFilter.Items.Count = 0 Then
            Me.TitleFilter.Items.Add(New ListItem (Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If
        
        Dim listItemTitleFilter  As ListItem 
        For Each listItemTitleFilter In Me.TitleFilter.Items
            listItemTitleFilter.Selected = true
        Next
            
    End Sub

    
    ''' <summary>
    ''' Builds Title = v1 OR Title = v2 from the session selection merged with the control by
    ''' GetSelectedValueList. With nothing selected RunQuery is set False, which PopulateTitleFilter
    ''' uses to skip the query.
    ''' </summary>
    Public Overridable Function CreateWhereClause_TitleFilter() As WhereClause
        
        ' Create a where clause.
        Dim whereClause As WhereClause = New WhereClause()
        Dim addFilter As Boolean = False
        Dim whereAdded As Boolean = False

        ' Get Filter
        Dim selectedValue As String  = Nothing
        
        Dim selectedArrayList As Arraylist = New ArrayList()
        If Me.InSession(Me.TitleFilter) Then
            selectedValue = CType(Me.GetFromSession(Me.TitleFilter), String)
        
        End If
        If selectedValue IsNot Nothing Then
            Dim valuesArray As String () = selectedValue.Split( ","c )
            Dim columnValue As String
            For Each columnValue In valuesArray
            
                selectedArrayList.Add(columnValue)
            Next
        End If
            
        selectedArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, selectedArrayList)
        
        If (selectedArrayList Is Nothing OrElse selectedArrayList.Count = 0) Then
            whereClause.RunQuery = False
        Else
            Dim selectedValueitem As String
                For Each selectedValueitem In selectedArrayList
                    whereClause.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, selectedValueitem) 
                Next
        End If
        
        Return whereClause
    
    End Function
    
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Reloads and rebinds only when the page is refreshed or a handler set DataChanged or
    ''' ResetData, and not when a handler flagged an error, leaving the controls as posted. The work
    ''' runs inside a transaction that is always ended, and an exception becomes a script alert.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    Try
        DBUtils.StartTransaction
        ' Registered on every PreRender so the export buttons keep doing full postbacks.
        Me.RegisterPostback
        If (Not Me.Page.ErrorOnPage) AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from database
            Me.LoadData()

            ' Data Bind calls PreRender for each control.
            Me.DataBind()
                
        End If
    Catch ex As Exception
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DBUtils.EndTransaction
    End Try
    End Sub

    ''' <summary>
    ''' Stores filters, sort, paging and pending deletions in session so Control_Init can restore
    ''' them on a later first load. The Title selection is joined with a leading comma: values A and
    ''' B give ',A,B', which is why every reader skips an empty first piece.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
        
        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
                  
        Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
                  
        Dim TitleFilterSelectedValueList As ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
        Dim TitleFilterSelectedValueString As String = ""
        If TitleFilterSelectedValueList IsNot Nothing Then
            Dim selectedValue As String
            For Each selectedValue In TitleFilterSelectedValueList
                TitleFilterSelectedValueString  = TitleFilterSelectedValueString & "," & selectedValue
            Next
        End If
        Me.SaveToSession(Me.TitleFilter, TitleFilterSelectedValueString)
                  
        'save table state information to session.
        If CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", CurrentSortOrder.ToXmlString())
        End If
        
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub
    
    Protected Sub SaveControlsToSession_Ajax()
        ' Save filter controls to values to session.

        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)            
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
        Dim TitleFilterSelectedValueList As ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
        Dim TitleFilterSelectedValueString As String = ""
        If TitleFilterSelectedValueList IsNot Nothing Then
            Dim selectedValue As String
            For Each selectedValue In TitleFilterSelectedValueList
                TitleFilterSelectedValueString  = TitleFilterSelectedValueString & "," & selectedValue
            Next
        End If
        Me.SaveToSession("TitleFilter_Ajax", TitleFilterSelectedValueString)
        ' One session entry for the whole session, not per control: the last page to load decides
        ' the path the four-argument CreateWhereClause uses.
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

    ''' <summary>
    ''' Called at the start of DataBind; from then on the controls hold the state until
    ''' SaveControlsToSession writes it again.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
        
        Me.RemoveFromSession(Me.OrderSort)
                  
        Me.RemoveFromSession(Me.SearchText)
                  
        Me.RemoveFromSession(Me.TitleFilter)
                  
        ' Clear table state from the session.
        
        'Clear the control state.
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        ' Clear the state of any hidden columns.
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub
  
    ' Restore state of member variables from prior invocation.
    ' Ideally we would implement this on the Table level and
    ' just override at the Control level
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' Restores sort, page size and pending deletions from SaveViewState, replacing the session
        ' values read in Control_Init. An empty stored sort gives a fresh default.
        MyBase.LoadViewState(savedState)
        
        Dim sortExpr As String = CType(ViewState("PositionsTableControl_OrderBy"), String)
        
        If sortExpr Is Nothing OrElse sortExpr.Trim = "" Then
            Me.CurrentSortOrder = New OrderBy(true, false)
            
        Else
            Me.CurrentSortOrder = OrderBy.FromXmlString(sortExpr)
        End If
        
        ' Modified for infinite pagination. For first load , always take page index value from ViewState
        ' This section will be processed from second load and for Infinite pagination, take page index value from QueryString
        Dim thisControl As Control = Me.FindControl("Pagination")
        ' The pagination type is the text of a '_Summary' TextBox inside the Pagination control.
        ' For 'Infinite Pagination' the page index is not restored. For 'Infinite Pagination
        ' Mobile' it is reset to 0 unless the query string contains 'InfiIframe'; otherwise the
        ' saved index is used.
        Dim PaginationType As String = ""
        If Not thisControl Is Nothing Then
            Dim thisControl1 As Control = thisControl.FindControl("_Summary")
            If Not thisControl1 Is Nothing Then
                If (CType(thisControl1, TextBox).Text.Equals("Infinite Pagination")) Then
                    PaginationType = "Infinite Pagination"
                End If
                If (CType(thisControl1, TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                    PaginationType = "Infinite Pagination Mobile"
                End If

            End If
        End If
        If PaginationType.Equals("Infinite Pagination") Then
            ' Do Nothing
        Else
            If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso PaginationType.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If

            ' SaveViewState stores an Integer; CType turns it into a String here and CInt back
            ' into a number.
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If Not pageIndexText Is Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If
        End If

        ' Modified for infinite pagination
        Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
        If Not pageSizeText Is Nothing Then
            Me.PageSize = CInt(pageSizeText)
        End If
        
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
                
    End Sub
  
    ' Save state of member variables for future invocations.
    ' Ideally we would implement this on the Table level and
    ' just override at the Control level
    Protected Overrides Function SaveViewState() As Object
      
        ' Written before MyBase.SaveViewState so these entries are part of the state it returns.
        If Me.CurrentSortOrder IsNot Nothing Then
            ViewState("PositionsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            
        End If
        
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize

        ViewState ("DeletedRecordIds") = Me.DeletedRecordIds
        
        Return MyBase.SaveViewState()
    End Function
    
    ' Support for Click or commandName + ID in the Init.Click property value in .aspx file gives
    ' Declarative Support for the following method
    ' Also Supports one parameter to be passed to the method called 
    ' via declaratively. e.g.  Init.Click="Page_Load" or Init.Click="Button_Click(10)"
    
        Public Overridable Sub SetExcelButton()
        
    End Sub
    
    ' Support for Click or commandName + ID in the Init.Click property value in .aspx file gives
    ' Declarative Support for the following method
    ' Also Supports one parameter to be passed to the method called 
    ' via declaratively. e.g.  Init.Click="Page_Load" or Init.Click="Button_Click(10)"
    
	    Public Overridable Sub SetImportButton()
	    ' The onClick script opens the import page in a 700 by 500 window centred on the screen,
	    ' with the URL parameters encrypted, and returns false so the button does not post back.
	    ImportButton.PostBackUrl=  "../Shared/SelectFileToImport.aspx?TableName=Positions" 
	    ImportButton.Attributes("onClick") =
	    "window.open('" & Me.Page.EncryptUrlParameter(ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    End Sub
    
    ' Support for Click or commandName + ID in the Init.Click property value in .aspx file gives
    ' Declarative Support for the following method
    ' Also Supports one parameter to be passed to the method called 
    ' via declaratively. e.g.  Init.Click="Page_Load" or Init.Click="Button_Click(10)"
    
	    Public Overridable Sub SetNewButton()
	' Builds the Add page URL with tabs and Save-and-New hidden, evaluates expressions through
	' this control and then the page, and appends the encrypted Popup style and the postback
	' tracker's client ID. The onClick opens it as a popup tied to that tracker and returns false.
	' Any failure, such as a missing tracker control, is caught and leaves the button without this
	' script.
	Try
				    Dim txt As String
                    txt = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
                        txt = ModifyRedirectUrl(txt, "", True)
    txt = Page.ModifyRedirectUrl(txt, "",True)
					txt  = txt & "&RedirectStyle=" & Page.Encrypt("Popup",True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID,True)
					Dim clientAction As String = ""
                    clientAction = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & txt & "', true, event);"
					NewButton.Attributes("onClick") = clientAction & "return false;"
	Catch e As Exception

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
    
        ''' <summary>
        ''' The arrow image is set on every call, then swapped for a checkmark when a Title value is
        ''' selected, so the icon always follows the current filter.
        ''' </summary>
        Public Overridable Sub SetFiltersButton()
        Dim ThemeButtonControl As IThemeButtonWithArrow
            ThemeButtonControl = CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
      
        ThemeButtonControl.ArrowImage.ImageUrl="../Images/ButtonExpandArrow.png"
        
        If Utils.MiscUtils.IsValueSelected(TitleFilter) Then
        
            ThemeButtonControl.ArrowImage.ImageUrl="../Images/ButtonCheckmark.png"
        End If
        
    End Sub
    
    
    ''' <summary>
    ''' Pagination handlers only change PageIndex or DisplayLastPage and set DataChanged;
    ''' Control_PreRender then reloads the page.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            
            Me.PageIndex = 0
            
            Me.DataChanged = True
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            
            ' The last index itself is computed in LoadData from the record count.
            Me.DisplayLastPage = True
            
            Me.DataChanged = True
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            
            Me.PageIndex = Me.PageIndex + 1
            
            Me.DataChanged = True
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object,  ByVal args As System.EventArgs)
        
        Try
            
            Me.DataChanged = True
            ' Page size comes from the control, and the page number text is 1-based, so '3' gives
            ' index 2; non-numeric text throws and is shown as an alert.
            PageSize = Pagination.GetCurrentPageSize()
            Me.PageIndex = Int32.Parse(Pagination.CurrentPage.Text) - 1                        
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            
            ' On page 0 nothing changes and no reload is requested.
            If Me.PageIndex > 0 Then
                Me.PageIndex = Me.PageIndex - 1
                
                Me.DataChanged = True
                
            End If
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Exports the filtered, sorted list. Over 10,000 matching records it streams CSV, otherwise it
    ''' builds an Excel workbook; both read rows in batches and stop when a batch is Nothing or
    ''' shorter than the batch size. Errors roll the transaction back, flag the page and show an
    ''' alert.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
    
        Try
            DBUtils.StartTransaction
            Dim evalWhereClause As WhereClause = CreateWhereClause()

            Dim evalOrderBy As OrderBy = Nothing
            
                evalOrderBy = Me.CreateOrderBy()
                    
            Dim maxLimitReached As Boolean = False
            Dim exptxt As Object = ""
            Dim tempRecordCount As Integer = 0
        
            Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
            
            ' Load data in batches to be kind to memory
            Me.TotalRecords = PositionsTable.GetRecordCount(joinFilter, evalWhereClause)

            ' 25,000 matches take the CSV path. Setting TotalRecords also recomputes TotalPages.
            If Me.TotalRecords > 10000 Then
                ' The Nothing entry in the column array is skipped when rows are written.
                Dim strReport() As BaseColumn  = _
                    New BaseColumn() {BasePositionsTable.Title0, 
            Nothing}
                Dim csvExport As ExportDataToCSV = New ExportDataToCSV(PositionsTable.Instance, evalWhereClause, evalOrderBy, strReport)
                csvExport.StartExport(Page.Response, True)
        	    Dim exportData As DataForExport = New DataForExport(PositionsTable.Instance, evalWhereClause, evalOrderBy, strReport, joinFilter)

            	Dim records As ArrayList
            
                While (maxLimitReached = False)

                    records = exportData.GetRows(csvExport.pageSize)
        			
                    If (records Is Nothing) Then
                    	Exit While
                    End If

        			tempRecordCount = records.Count()
                    Dim record As BaseRecord
                    For Each record In records
                    Dim column As BaseColumn 
                        For Each column In exportData.ColumnList
                            If column Is Nothing Then
                            	' Nothing to do
                            ElseIf Not exportData.IncludeInExport(column) Then
                                Continue For
                            Else
                                exptxt = record.GetValue(column).ToString      
                                csvExport.WriteColumnData(exptxt, exportData.IsString(column))
                            End If
                        Next column
                        csvExport.WriteNewRow()
                    Next record
            
        			' A short batch means the data has run out.
        			If tempRecordCount < csvExport.pageSize Then
        				maxLimitReached = True
        			End If
        		End While
            	
        
            	csvExport.FinishExport(Page.Response)
        
            Return
            End If
        
            Dim xls As ExportDataToExcel =
                        New ExportDataToExcel(PositionsTable.Instance, evalWhereClause, evalOrderBy)

            ' If violation has occured then Page.Response would be Nothing
            ' and attempting to do a Response.Write() would error out.
            
            If Page.Response Is Nothing Then
                Return
            End If
            
            xls.CreateExcelBook()
            
            Dim excelColWidth As Int32 = 0
	        Dim excelColumnIndex As Int32 = 0

            ' Export model for filling the record
            Dim exportRecord As DataForExport = New DataForExport(PositionsTable.Instance, evalWhereClause, evalOrderBy, Nothing, joinFilter)
            ' Only Title0 is exported, with the 'Default' format.
            exportRecord.ColumnList.Add(New ExcelColumn(BasePositionsTable.Title0, "Default"))

            Dim col As ExcelColumn
            For Each col In exportRecord.ColumnList
            ' specifies the column's width and datatype.  See the next few lines of code.
                excelColWidth = xls.GetExcelCellWidth(col)

                If Not exportRecord.IncludeInExport(col)  Then
                    Continue For
                End If

                ' Columns excluded from export get no Excel column, and excelColumnIndex advances
                ' only for included ones, so header and cell indices line up.
                xls.AddColumnToExcelBook(excelColumnIndex, col.ToString(), xls.GetExcelDataType(col), excelColWidth, xls.GetDisplayFormat(col) )

                excelColumnIndex = excelColumnIndex + 1
            Next

            While (maxLimitReached = False)

                Dim records As ArrayList = exportRecord.GetRows(xls.pageSize)
                If records Is Nothing Then
                    Exit While
                End If
                tempRecordCount = records.Count()
                
                Dim record As BaseRecord
                ' Flush the data queued in the Excel row buffer to the Excel report
                For Each record In records

                    xls.AddRowToExcelBook()

                ' Write data in the Excel row buffer for populating field cells
                    excelColumnIndex = 0
                    For Each col In exportRecord.ColumnList
                        If Not exportRecord.IncludeInExport(col) Then
                            Continue For
                        End If
            
                        Dim isFKA As Boolean 
                        
                            ' For an expandable foreign key with a display-as setting, the text
                            ' from GetDFKA is written, falling back to the record's formatted
                            ' value when the lookup gives Nothing.
                            isFKA = col.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(col.DisplayColumn)
                        
                        
                        If isFKA AndAlso col.DisplayColumn.IsApplyDisplayAs  Then
                            exptxt = PositionsTable.GetDFKA(record.GetValue(col.DisplayColumn).ToString, col.DisplayColumn, Nothing)
                            if exptxt Is Nothing Then
                                exptxt = record.Format(col.DisplayColumn)
                            End If
                        Else
                            exptxt = xls.GetValueForExcelExport(col, record)
                        End If
                      
                        ' Column data filled here
                        xls.AddCellToExcelRow(excelColumnIndex, xls.GetExcelDataType(col), exptxt, col.DisplayFormat)
                        excelColumnIndex = excelColumnIndex + 1
                    Next col
                Next
        	    If tempRecordCount < xls.pageSize Then
                    maxLimitReached = True
        	    End If
            End While

            ' Save to the response object buffer.
            xls.SaveExcelBook(Page.Response)
                        
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user

            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
            DBUtils.EndTransaction
        End Try
    
    End Sub
    
    Public Overridable Sub ImportButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
                    
        Try
    
            DBUtils.StartTransaction 
                    
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
            DBUtils.EndTransaction 
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Server-side route to the Add page: it builds the same URL as SetNewButton, passing on any
    ''' RedirectStyle from the current request, evaluates expressions inside a transaction, and on
    ''' success registers a startup script that opens the popup. The URL is JavaScript-encoded
    ''' before it goes into the script string.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
    Dim newWindowValue As String
        
    Dim FrontEndRedirectUrl As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
               
    If Page.Request("RedirectStyle") <> "" Then
        FrontEndRedirectUrl  = FrontEndRedirectUrl & "&RedirectStyle=" & Page.Request("RedirectStyle")
    End If
    Dim returnBoolean As Boolean = True 
    newWindowValue =  ""
    Try
        DBUtils.StartTransaction
        FrontEndRedirectUrl = ModifyRedirectUrl(FrontEndRedirectUrl, "",True)
        FrontEndRedirectUrl = Page.ModifyRedirectUrl(FrontEndRedirectUrl, "", True)
           
    Catch ex As Exception
        Page.RollBackTransaction(sender)
        returnBoolean = False
        ' Replace error message with your own message    
        ' This is developer error.  Developer should fix the issue.
        Page.ErrorOnPage = True
                   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DBUtils.EndTransaction
    End Try
               
    If returnBoolean Then
               
        Page.ShouldSaveControlsToSession = True
        FrontEndRedirectUrl = FrontEndRedirectUrl & "&RedirectStyle=" & Page.Encrypt("Popup",True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID,True)
        Dim clientAction As String = ""
        clientAction = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(FrontEndRedirectUrl) & "', true, event);"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", clientAction , True)
            
    End If

    
    End Sub

    ''' <summary>
    ''' Writes the filtered, sorted list into a PDF built from the report template beside the page
    ''' and sends it as 'Positions.pdf'. Records are read 5000 at a time: for 12,000 matches pages
    ''' 0, 1 and 2 return 5000, 5000 and 2000, recsRead reaches 12,000 and the loop ends. A where
    ''' clause with RunQuery False ends after one pass without rows.
    ''' </summary>
    Public Overridable Sub PDFButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            DBUtils.StartTransaction
                Dim rpt As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
                rpt.SpecificReportFileName = Page.Server.MapPath("Group-By-Positions-Table.PDFButton.report")
                rpt.Title = "Positions"
                
                
                rpt.AddColumn(BasePositionsTable.Title0.Name, ReportEnum.Align.LeftAlign, "${Title0}", ReportEnum.Align.LeftAlign, 28)
                Dim paginSize As Integer = 5000
                Dim recsRead As Integer = 0
                rpt.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                rpt.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                Dim where As WhereClause = CreateWhereClause()
                Dim orderby As OrderBy = CreateOrderBy() 
                Dim compound As CompoundFilter = CreateCompoundJoinFilter()
                
                Dim pageNo As Integer = 0
                Dim totalCount As Integer = BasePositionsTable.GetRecordCount(compound, where)
                Dim cols As ColumnList = BasePositionsTable.GetColumnList()
                Dim recs As PositionsRecord() = Nothing
                
                Do
                    recs = BasePositionsTable.GetRecords(compound, where, orderby, pageNo, paginSize)
                    If Not recs Is Nothing AndAlso recs.Length > 0 AndAlso where.RunQuery Then
                       
                        For Each rec As PositionsRecord In recs
            
                        rpt.AddData("${Title0}", rec.Format(BasePositionsTable.Title0), ReportEnum.Align.LeftAlign, 300) 
                            rpt.WriteRow()
                        Next
                   
                        pageNo = pageNo + 1
 
                        recsRead = recsRead + recs.Length
                    End If
                Loop While Not recs Is Nothing AndAlso recsRead < totalCount AndAlso where.RunQuery
                rpt.Close()
                NetUtils.WriteResponseBinaryAttachment(Page.Response, rpt.Title & ".pdf", rpt.ReportInByteArray, 0, true)
            
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
            DBUtils.EndTransaction 
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Same clearing as ResetControl but PageIndex is kept, and DataChanged is set so the list
    ''' reloads without filters.
    ''' </summary>
    Public Overridable Sub ResetButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
                    
            TitleFilter.ClearSelection()
                
            OrderSort.ClearSelection()
                    
            
            SearchText.Text = ""
		
            CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                CurrentSortOrder = OrderBy.FromXmlString(CType(Me.GetFromSession(Me, "Order_By"), String))
            Else
                CurrentSortOrder = new OrderBy(true, false)
    
            End If
            
            Me.DataChanged = True
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    ''' <summary>
    ''' The search box value is read by CreateWhereClause during the reload; the click only requests
    ''' it.
    ''' </summary>
    Public Overridable Sub SearchButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            
            Me.DataChanged = True
        
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Same paging and single Title column as PDFButton_Click, saved as a Word report and sent as
    ''' 'Positions.doc'.
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
        Try
            DBUtils.StartTransaction 
                    Dim rpt As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
                    rpt.SpecificReportFileName = Page.Server.MapPath("Group-By-Positions-Table.WordButton.word")
                    rpt.Title = "Positions"
                 
                rpt.AddColumn(BasePositionsTable.Title0.Name, ReportEnum.Align.LeftAlign, "${Title0}", ReportEnum.Align.LeftAlign, 28)
                Dim where As WhereClause = CreateWhereClause()
                Dim orderby As OrderBy = CreateOrderBy() 
                Dim compound As CompoundFilter = CreateCompoundJoinFilter()
                
                Dim paginSize As Integer = 5000
                Dim pageIndx As Integer = 0
                Dim recsRead As Integer = 0
                Dim totalCount As Integer = BasePositionsTable.GetRecordCount(compound, where)
                rpt.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                rpt.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                Dim cols As ColumnList = BasePositionsTable.GetColumnList()
                Dim recs As PositionsRecord() = Nothing
                
                Do
                    recs = BasePositionsTable.GetRecords(compound, where, orderby, pageIndx, paginSize)
                    If Not recs Is Nothing AndAlso recs.Length > 0 AndAlso where.RunQuery Then
                       
                        For Each rec As PositionsRecord In recs
            
                        rpt.AddData("${Title0}", rec.Format(BasePositionsTable.Title0), ReportEnum.Align.LeftAlign, 300) 
                            rpt.WriteRow()
                        Next
                        pageIndx = pageIndx + 1
                        recsRead = recsRead + recs.Length
                    End If
                Loop While Not recs Is Nothing AndAlso recsRead < totalCount AndAlso where.RunQuery
                rpt.save()
                NetUtils.WriteResponseBinaryAttachment(Page.Response, rpt.Title & ".doc", rpt.ReportInByteArray, 0, true)
            
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
            DBUtils.EndTransaction 
        End Try
    
    End Sub
    
    Public Overridable Sub ActionsButton_Click(ByVal sender As Object,  ByVal args As System.EventArgs)
    
        
        Try
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Applying the filter needs only a reload; CreateWhereClause reads the filter controls in
    ''' LoadData.
    ''' </summary>
    Public Overridable Sub FilterButton_Click(ByVal sender As Object,  ByVal args As System.EventArgs)
    
        
        Try
            
            Me.DataChanged = True
        
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    Public Overridable Sub FiltersButton_Click(ByVal sender As Object,  ByVal args As System.EventArgs)
    
        
        Try
            
            
        'Insert code to handle error.    
        Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
            
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
    
    End Sub
    
    ''' <summary>
    ''' Turns a value like 'Title Desc' into a sort: upper-cased to 'TITLE DESC', the last word is
    ''' the direction and the rest, 'TITLE', is matched against column names and replaced by the
    ''' column's internal name. When that column exists the current order is reset and the column is
    ''' added in the chosen direction.
    ''' </summary>
    Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        Dim currentSort As OrderByItem
        Dim selectedValue As String = Me.OrderSort.SelectedValue.ToUpper 
        Dim selectedValue_array() As String = Split(selectedValue," ")
        
        If selectedValue <> "" Then
            selectedValue = selectedValue.Replace(selectedValue_array(selectedValue_array.Length-1), "").TrimEnd()
            
         For Each col As BaseColumn In BasePositionsTable.GetColumns()
            If col.Name.ToUpper = selectedValue Then
                selectedValue = col.InternalName.ToString
            End If
         Next
        End If
        currentSort = CurrentSortOrder.Find(BasePositionsTable.GetColumnByName(selectedValue))
    
        If currentSort Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
            ' Reset order sort if target column name is not at all in current sort
            ' or if current sort contains more than one column.
            If BasePositionsTable.GetColumnByName(selectedValue) IsNot Nothing
                CurrentSortOrder.Reset()
            End If
            ' A GeoOrderBy is swapped for a plain OrderBy before the column is added.
            If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                CurrentSortOrder = New OrderBy(True, False)
            End If

            If selectedValue <> "--PLEASE_SELECT--" AndAlso BasePositionsTable.GetColumnByName(selectedValue) IsNot Nothing Then
                ' 'ASC' is tested first; 'DESC' does not contain 'ASC', so the two tests never
                ' overlap.
                If selectedValue_array(selectedValue_array.Length-1).Contains("ASC") Then
                    CurrentSortOrder.Add(BasePositionsTable.GetColumnByName(selectedValue), OrderByItem.OrderDir.Asc)
                ElseIf selectedValue_array(selectedValue_array.Length-1).Contains("DESC") Then
                    CurrentSortOrder.Add(BasePositionsTable.GetColumnByName(selectedValue), OrderByItem.OrderDir.Desc)
                End If
            End If
        End If
        Me.DataChanged = True
    End Sub

Protected Overridable Sub TitleFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      
        Me.DataChanged = True
    End Sub

#End Region

#Region "Redirect Url Evaluation"

    ''' <summary>
    ''' URL expressions are evaluated by the page with this control as context.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' Evaluates URL placeholders only when some are meant for this control. They need a selected
    ''' row; since GetSelectedRecordControl here returns Nothing, a URL containing '{' raises the
    ''' no-record-selected message unless a subclass supplies a selection.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As PositionsRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As PositionsRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' includeSession True uses the four-argument overload; False passes False explicitly.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
        Return url
    End Function

#End Region

#Region "Delete Selected Records"
    

    ' Get the selected records
    Public Overridable Function GetSelectedRecordControl() As PositionsTableControlRow
    
        Return Nothing
    
    End Function

    Public Overridable Function GetSelectedRecordControls() As PositionsTableControlRow()
    
        ' An empty array, so DeleteSelectedRecords reports that nothing is selected unless a
        ' subclass overrides this.
        Return CType((New ArrayList).ToArray(GetType(PositionsTableControlRow)), PositionsTableControlRow())
    
    End Function

    ''' <summary>
    ''' Deferred deletion hides the rows and queues existing ones in DeletedRecordIds for SaveData;
    ''' immediate deletion removes each record now and requests a full reload. Throws when no rows
    ''' are selected.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    
        Dim recList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
        
        If recList.Length = 0 Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected","JobApplicationSystem"))
        End If
        
        
        Dim recCtl As PositionsTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                
                End If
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



    Public Overridable Function GetRecordControls() As PositionsTableControlRow()
            
        ' Collects every control with the row ID in the subtree and casts each to the row type.
        Dim ctlList As Control() = 
            MiscUtils.FindControlsRecursively(Me, "PositionsTableControlRow")
        Dim recCtlList  As List(Of PositionsTableControlRow) = new List(Of PositionsTableControlRow)()
            
        Dim recordControl As PositionsTableControlRow
        For Each recordControl In ctlList
            recCtlList.Add(recordControl)
        Next

        Return recCtlList.ToArray()
    End Function


#End Region


    ''' <summary>
    ''' Typed access to the hosting page, used here for encryption, resources, error flags and
    ''' transactions; it shadows Control.Page.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

End Class

End Namespace
