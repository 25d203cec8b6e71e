' Lists departments under one position row of an outer positions grid, with paging, sorting, a
' name quick-selector, a free-text search and a show-all versus included-only filter, and lets the
' user tick which departments have a job opening for that position. On each request Control_Init
' restores filter, sort and paging state from session, Control_Load wires the button and pager
' handlers, the event handlers set DataChanged or ResetData, and Control_PreRender then runs
' LoadData and DataBind inside a transaction. Pending ticks and unticks are read from two hidden
' fields as 'departmentKey;positionKey' entries. DataBind replays them onto the checkboxes, and
' SaveData turns them into inserted or deleted JobOpenings records when the session flag
' SelectRow1DataChanged reads True. Sort, page and deleted-row state travel between postbacks
' through view state, and filter values through session, including separate _Ajax copies read by
' the auto-complete where clause.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.Script.Serialization
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.DateUtils
Imports BaseClasses.Utils.NumberUtils
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Data
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Drawing
Imports System.Web.UI.HtmlControls


Namespace Controls.Group_By_Positions_Table
  
Public Class BaseDepartmentsTableControl
        Inherits BaseApplicationTableControl
 
#Region "Section 1. Declarations"
        ''' <summary>
        ''' Wraps this control's EvaluateFormula in the BaseClasses delegate type, so code holding
        ''' the delegate evaluates formulas through this control; which overload it binds to is
        ''' fixed by the delegate's signature.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        ''' <summary>
        ''' Backing store for DeletedRecordIds: row unique ids, each wrapped in square brackets and
        ''' joined by commas, for example '[4],[17]'. Rows listed here are hidden by DataBind and
        ''' deleted by SaveData; the string survives postbacks through view state and session.
        ''' </summary>
        Private _DeletedRecordIds As String
        'Topic: Pagination section
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' A value of -1, here and in _TotalRecords above, means not yet known: the TotalPages and
        ''' TotalRecords getters compute it on first read, and BindPaginationControls keeps Next and
        ''' Last enabled while it is unknown. LoadData sets both to 0 when the where clause says not
        ''' to query.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        ''' <summary>
        ''' Set by the Last page button or by LoadData's empty-page retry; while True, LoadData
        ''' replaces PageIndex with the index of the final page.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
        'Topic: Declarations for Sort
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

#End Region  'Section 1. Declarations
  
#Region "Section 2. Control Events"
    
        ''' <summary>
        ''' Runs before view state loads. On the first request only, each filter control is seeded
        ''' from the value this control left in session, or from a default, so returning to the page
        ''' shows the same filters. Sort order and paging are then restored from session on every
        ''' request, though LoadViewState runs later on postbacks and can overwrite them.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      
        ' Setup the filter and search events.
        If (Not Me.Page.IsPostBack) Then  
          
          Dim val As String = ""
          ' OrderSort1 holds only its restored value for now; PopulateOrderSort1 rebuilds the full
          ' option list during DataBind.
          If (Me.InSession(Me.OrderSort1)) Then
            val = Me.GetFromSession(Me.OrderSort1)
          End If
          ' A value equal to the literal 'Search for' or to the localized search hint, compared
          ' case-insensitively, is the textbox placeholder rather than a user choice, so it is
          ' discarded. The same test guards the NameFilter and SearchText1 blocks below.
          If (StringUtils.InvariantEquals(val, "Search for", True) Or StringUtils.InvariantEquals(val, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
            val = ""
          End If
          If (val <> "") Then
            ' The restored value is added as an item of its own and then selected, so the control
            ' carries that selection until PopulateOrderSort1 rebuilds the options in DataBind.
            Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(val, val))
            Me.OrderSort1.SelectedValue = val
          End If
        End If  
            If (Not Me.Page.IsPostBack) Then
          
          Dim val As String = ""
          If (Me.InSession(Me.NameFilter)) Then
            val = Me.GetFromSession(Me.NameFilter)
          Else  
            ' With nothing in session, the initial name selection comes from a 'Name' URL
            ' parameter, read through the formula evaluator's URL function.
            val = Me.EvaluateFormula("URL(""Name"")")
          End If  
          If (StringUtils.InvariantEquals(val, "Search for", True) Or StringUtils.InvariantEquals(val, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
            val = ""
          End If
          If (val <> "") Then
            ' Session values are stored with a leading comma (see SaveControlsToSession), so
            ' splitting ',Sales,HR' gives '', 'Sales', 'HR'. Empty pieces are skipped while
            ' nothing has been added yet, which leaves the items Sales and HR.
            Dim vals As String() = val.Split(",") 
            Dim i As Integer = 0 
            For Each s As String In vals
              If (i = 0 AndAlso s.ToString.Equals("")) Then
                Continue For
              End If
              Me.NameFilter.Items.Add(s)
              Me.NameFilter.Items(i).Selected = True
              i = i + 1
            Next
            ' Every restored item is then marked selected, whatever the loop above set.
            For Each foreignKeyListItem As ListItem In NameFilter.Items
              foreignKeyListItem.Selected = True 
            Next
          End If
        End If  
            If (Not Me.Page.IsPostBack) Then
          
          Dim val As String = ""
          If (Me.InSession(Me.SearchText1)) Then
            val = Me.GetFromSession(Me.SearchText1)
          End If
          If (StringUtils.InvariantEquals(val, "Search for", True) Or StringUtils.InvariantEquals(val, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
            val = ""
          End If
          If (val <> "") Then
            Me.SearchText1.Text = val
          End If
        End If  
            If (Not Me.Page.IsPostBack) Then
          
          Dim val As String = ""
          If (Me.InSession(Me.ShowSelectedFilter)) Then
            val = Me.GetFromSession(Me.ShowSelectedFilter)
          Else  
            ' With nothing in session the filter starts on the --Included-- value, so a first
            ' visit lists just the departments already linked to the parent position (see
            ' CreateCompoundJoinFilter and CreateWhereClause).
            val = Me.EvaluateFormula("""--Included--""")
          End If  
          If (val <> "") Then
            ' As with OrderSort1, a lone item holds the value until PopulateShowSelectedFilter
            ' rebuilds both options in DataBind.
            Me.ShowSelectedFilter.Items.Add(New System.Web.UI.WebControls.ListItem(val, val))
            Me.ShowSelectedFilter.SelectedValue = val
          End If
        End If  
      
        If (Me.InSession(Me, "Order_By")) Then
          ' Sort order is kept in session in the XML form produced by OrderBy.ToXmlString; without
          ' it a new default OrderBy is used, built the same way as in ResetControl and
          ' LoadViewState.
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
        Else  
          Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
        End If

        ' Absent session entries fall back to ten rows per page and the first page. The stored
        ' strings are converted with CType, so a non-numeric entry raises an exception during
        ' Init.
        Me.PageSize = CType(Me.GetFromSession(Me, "Page_Size", "10"), Integer)
        Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)
      
        End Sub

        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are attached again
        ''' on every Load, before ASP.NET raises the postback events that need them.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs before any event handler, so the _Ajax session copies and the page path used to key
        ' them reflect the values posted with this request.
        SaveControlsToSession_Ajax()
        AddHandler Me.Pagination1.FirstPage.Click, AddressOf Pagination1_FirstPage_Click
        AddHandler Me.Pagination1.LastPage.Click, AddressOf Pagination1_LastPage_Click
        AddHandler Me.Pagination1.NextPage.Click, AddressOf Pagination1_NextPage_Click
        AddHandler Me.Pagination1.PageSizeButton.Click, AddressOf Pagination1_PageSizeButton_Click
        AddHandler Me.Pagination1.PreviousPage.Click, AddressOf Pagination1_PreviousPage_Click

        Dim script as String = ""
        script = ""
        AddHandler Me.NewButton1.Click, AddressOf NewButton1_Click
        AddHandler Me.RefreshButton1.Click, AddressOf RefreshButton1_Click
        AddHandler Me.ResetButton1.Click, AddressOf ResetButton1_Click
        AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click
        AddHandler Me.SearchButton1.Click, AddressOf SearchButton1_Click
        AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
        AddHandler Me.FilterButton1.Button.Click, AddressOf FilterButton1_Click
        AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
        AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
        AddHandler Me.NameFilter.SelectedIndexChanged, AddressOf NameFilter_SelectedIndexChanged
        AddHandler Me.ShowSelectedFilter.SelectedIndexChanged, AddressOf ShowSelectedFilter_SelectedIndexChanged
      
        ' Registered on every load: a startup script passes the localized search hint and the
        ' textbox's client id to the page script setSearchBoxText.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchText1SearchBoxText", "setSearchBoxText(""" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + """, """ + Me.SearchText1.ClientID + """);", True)
      
        End Sub
        
        ''' <summary>
        ''' Fills DataSource with the current page of departments. It builds the join and where
        ''' clauses and decides the page, jumping to the last one when DisplayLastPage is set. It
        ''' then either requeries the database or, while new rows are being added, reuses the rows
        ''' already on screen. Finally AddNewRecords prepends new and blank rows. Any exception is
        ''' rethrown with the inner exception's message appended to its own.
        ''' </summary>
        Public Overridable Sub LoadData() 
        Try
      
        Dim join As CompoundFilter = CreateCompoundJoinFilter()

        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Dim command1Wc As WhereClause = Me.CreateWhereClause()
        ' A where clause marked not to run short-circuits to an empty page: DataSource becomes an
        ' empty array, pending new rows are still added, and both totals are set to 0 so the pager
        ' shows no pages.
        If (Not command1Wc Is Nothing AndAlso Not command1Wc.RunQuery) Then
          ' Initialize an empty array of records
          Dim alist As New ArrayList(0)
          Me.DataSource = DirectCast(alist.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
        
            AddNewRecords()

          ' Set Total Records and Total Pages to 0,
          Me._TotalRecords = 0
          Me._TotalPages = 0

          Return
        End If
        
        ' Create an OrderBy object with all the columns
        Dim orderBy As BaseClasses.Data.OrderBy = CreateOrderBy()

        GetPageSize()

        ' The last page index comes from the record count, using the cached total when it is
        ' known. With 23 records and PageSize 10, Ceiling(2.3) is 3 pages, so PageIndex becomes 2.
        If Me.DisplayLastPage Then
          Dim cnt As Integer
          If Me._TotalRecords < 0 Then
            cnt = GetRecordCount(CreateCompoundJoinFilter(), Me.CreateWhereClause())
          Else  
            cnt = Me._TotalRecords
          End If  
          Dim maxpages As Integer = CType(System.Math.Ceiling(CType(cnt, Double) / Me.PageSize), Integer)
          Me.PageIndex = maxpages - 1
        End If
        
        ' Range check PageIndex.
        If (Me.PageIndex < 0) Then
          ' When there are no records the last-page step yields 0 pages and PageIndex -1, which
          ' lands here and becomes 0.
          Me.PageIndex = 0
        End If

        ' At least one row per page is requested from GetRecords.
        If (Me.PageSize < 1) Then
          Me.PageSize = 1
        End If

        ' Get the records
        If Me.AddNewRecord > 0 Then
          
          ' New records are being explicitly added so we should not query for any more new records.
          Dim recList As ArrayList = New ArrayList
          ' While AddNewRecord is positive the database is not queried. Each saved row is rebuilt
          ' from its own record plus what the user typed, and its preserved UI data is appended to
          ' UIData at the same index as its record. New rows are skipped here because
          ' AddNewRecords adds them back, together with the requested blank rows.
          For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
            If Not recCtl.IsNewRecord Then
                recCtl.DataSource = recCtl.GetRecord()
                recCtl.GetUIData()
                recList.Add(recCtl.DataSource)
                Me.UIData.Add(recCtl.PreservedUIData())
            End If
          Next
          Me.DataSource = DirectCast(recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
        
        Else
          
          ' Get the records from the database
          Me.DataSource = Me.GetRecords(join, command1Wc, orderBy, Me.PageIndex, Me.PageSize)
        
        End If

  ' An empty page triggers one reload in last-page mode: PageIndex 3 with only 25 records at ten
  ' per page lands on PageIndex 2. The reload cannot repeat, because DisplayLastPage is then
  ' already True. It also runs AddNewRecords itself, hence the return.
  If (Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0) AndAlso Not Me.DisplayLastPage Then
    Me.DisplayLastPage = True
    Me.LoadData()  ' Re-load the data
    return
  End If
  
        AddNewRecords()

        Catch ex As Exception
          ' The rethrown exception carries this message plus the inner exception's message, and
          ' takes ex.InnerException, not ex, as its own inner exception.
          Dim msg As String = ex.Message
          If Not ex.InnerException Is Nothing Then
            msg = msg + " InnerException: " + ex.InnerException.Message
          End If  
          Throw New Exception(msg, ex.InnerException)
        End Try
      
        End Sub  

  ''' <summary>
  ''' The select list is created empty, so its count is 0 and the records come from the static
  ''' BaseDepartmentsTable.GetRecords using this control's PageIndex and PageSize; LoadData passes
  ''' those same values as arguments.
  ''' </summary>
  Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.DepartmentsRecord()
  
    ' Build the SELECT list.
    Dim select_list = New BaseClasses.Data.ColumnList
        
    ' 1. Form the Select List.
    If select_list.Count = 0 Then
      
      ' Read data from database.
      Return JobApplicationSystem.Business.BaseDepartmentsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
    
    End If
    
    Dim tbl As New JobApplicationSystem.Business.DepartmentsTable()

    tbl.SelectedColumns.Clear()
    tbl.SelectedColumns.AddRange(select_list)

    
    Dim gb As BaseClasses.Data.GroupBy = Nothing
    orderBy.ExpandForeignKeyColums = False
  
    ' Read data from database. Returns an array of records.
    Dim recordList As ArrayList = tbl.GetRecordList(join, where.GetFilter, gb, orderBy, pageIndex, pageSize)
              
    ' Convert the ArrayList into an array and return it.
    Return DirectCast(recordList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
  
  End Function

  ''' <summary>
  ''' Same pattern as GetRecords: with the empty select list, the count comes from the static
  ''' BaseDepartmentsTable.GetRecordCount for the given join and where clause. LoadData calls it
  ''' only to find the last page.
  ''' </summary>
  Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer

    ' Build the SELECT list.
    Dim select_list = New BaseClasses.Data.ColumnList
            
    ' Set the count for the query or return
    If select_list.Count = 0 Then
  
      ' Read data from database.
      Return JobApplicationSystem.Business.BaseDepartmentsTable.GetRecordCount(join, where)
    
    End If
    
    Dim tbl As New JobApplicationSystem.Business.DepartmentsTable()

    tbl.SelectedColumns.Clear()
    tbl.SelectedColumns.AddRange(select_list)

    ' Read data from database. Returns the number of records.
    Return tbl.GetRecordListCount(join, where.GetFilter, Nothing, Nothing)
  
  End Function

        ''' <summary>
        ''' Binds the loaded page to the repeater and derives each row's checkbox from, in order,
        ''' the pending additions, the pending removals and finally the JobOpenings table. Session
        ''' copies of the filters are cleared at the start. Afterwards rows listed in
        ''' DeletedRecordIds are hidden and the filter, sort and button controls are rebuilt.
        ''' </summary>
        Public Overrides Sub DataBind()
        
        MyBase.DataBind()   ' In most cases, this method does nothing. However, if a
                            ' base class from BaseClasses has been mapped to a subclass, then
                            ' control events may be automatically wired up to methods
                            ' in a subclass of this.

        ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
          ' Nothing is bound until LoadData has supplied a DataSource, so calling DataBind before
          ' LoadData leaves the rows and the filter controls untouched.
          Return
        End If
        
        ' Adjust the state of the pagination buttons
        BindPaginationControls()

        ' Without the repeater there are no rows to bind, and the filter and button setup below is
        ' skipped as well.
        Dim RepeaterControl As Repeater = DirectCast(FindControlRecursively(Me, "DepartmentsTableControlRepeater"), Repeater)
        If RepeaterControl Is Nothing Then
          Return
        End If
        
        RepeaterControl.DataSource = DataSource
        RepeaterControl.DataBind()

        'Get Values from Hidden Variable
        Dim controlPrimaryKey As String = GetParentControlPrimaryKey()
        ' controlPrimaryKey, just above, is the parent position's id, or an empty string when
        ' there is no saved parent record; each tracked entry is compared against it.
        Dim AddVar As ListItemCollection = New ListItemCollection
        Dim RemoveVar As ListItemCollection = New ListItemCollection

        ' Both collections are replaced by what the two hidden fields hold; the IsNothing checks
        ' below cover a collection that comes back as Nothing.
        GetValuesFromHiddenVariable(AddVar, RemoveVar)

        Dim icount As Integer = 0
        For Each repItem As RepeaterItem In RepeaterControl.Items

          Dim recControl As DepartmentsTableControlRow = DirectCast(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)

          ' Repeater items are created from DataSource in order, so item n is paired with record n
          ' and, when present, UIData entry n. AddNewRecords keeps UIData aligned by prepending in
          ' step with DataSource.
          recControl.DataSource = DataSource(icount)
          If UIData.Count > icount Then
            recControl.PreviousUIData = UIData(icount)
          End If
          recControl.DataBind()
                    Dim recId As String
          ' The row's department id as text, compared below with the 'ID' value decoded from each
          ' tracked key.
          recId = recControl.GetRecord().ID0.ToString
          Dim match As Boolean = False

          If Not IsNothing(AddVar) Then
            For Each addItem As ListItem In AddVar
              Dim addItem1 As String = addItem.ToString
              ' Each tracked entry is 'departmentKeyXml;positionKeyXml'. It checks the box only
              ' when both halves match, meaning this row's department and the parent position, so
              ' an entry made under another position row leaves this row alone.
              Dim splitId() As String = addItem1.Split(";")
              If recId = BaseClasses.Data.KeyValue.XmlToKey(splitId(0)).ColumnValueByName("ID") AndAlso _
                 controlPrimaryKey = BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                recControl.SelectRow1.Checked = True
                match = True
              End If
            Next
          End If  

          ' Removals are tested after additions, so an entry present in both lists leaves the box
          ' unchecked.
          If Not IsNothing(RemoveVar) Then
            For Each remItem As ListItem In RemoveVar
              Dim remItem1 As String = remItem.ToString
              Dim splitId() As String = remItem1.Split(";")
              If recId = BaseClasses.Data.KeyValue.XmlToKey(splitId(0)).ColumnValueByName("ID") AndAlso _
                 controlPrimaryKey = BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                recControl.SelectRow1.Checked = False
                match = True
              End If
            Next
          End If
        
          'If match is still false, check in the database whether it is there
          If match = False Then  
            ' No pending change covers this row, so the stored state decides: any JobOpenings row
            ' linking the parent position to this department checks the box. This costs one count
            ' query per such row on every bind.
            Dim findWhere As WhereClause = New WhereClause()
            Dim findFilterJoin As New BaseClasses.Data.CompoundFilter()
            findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, controlPrimaryKey)
            findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, recId)
            Dim _count As Integer = JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(findFilterJoin, findWhere)
            If _count > 0 Then
              recControl.SelectRow1.Checked = True
            Else  
              recControl.SelectRow1.Checked = False
            End If
          End If  

          ' Rows marked for deferred deletion stay in the repeater but are hidden, so SaveData can
          ' still find and delete them.
          recControl.Visible = Not Me.InDeletedRecordIds(recControl)
          icount += 1
        Next
        
        ' This code searches the item list for a WebControl that has the 
        ' CausesValidation property set and forces all Button, ImageButton, 
        ' and LinkButton controls to have CausesValidation = false.  This is 
        ' to resolve the problem where many IE browsers force validation to 
        ' run when ANY html button is clicked.
        Dim arr As ArrayList = New ArrayList()
        For Each ri As RepeaterItem In RepeaterControl.Items
          ' Because of Exit For, only the first row is inspected, to collect the server IDs of its
          ' Name and Photo1 controls, which every row shares; an empty repeater passes an empty
          ' list.
          Dim rc As DepartmentsTableControlRow = DirectCast(ri.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
          arr.Add(rc.Name.ID)
          arr.Add(rc.Photo1.ID)
            Exit For
        Next
        MyBase.InitializeDuplicateItems(arr)  
        ' The filter and button setup runs only after rows are bound; SetOrderSort1, SetNameFilter
        ' and SetShowSelectedFilter rebuild their option lists around the current selection.
        SetNameFilter()
        SetNameLabel1()
        SetOrderSort1()
        SetSearchText1()
        SetShowSelectedFilterLabel()
        SetSortByLabel1()
        SetNewButton1()
        SetRefreshButton1()
        SetResetButton1()
        SetSaveButton()
        SetSearchButton1()
        SetActions1Button()
        SetFilterButton1()
        SetFilters1Button()
        SetShowSelectedFilter()
        SetFormulaControls()
        SetFilters1Button()
      
        End Sub
  
        Public Overridable Sub SetFormulaControls()
      
        End Sub
           
        ''' <summary>
        ''' Called from Control_PreRender on every request, before any reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
          Page.RegisterPostBackTrigger(FindControlRecursively(Me, "SaveButton"))
        
        End Sub
  
  ''' <summary>
  ''' Evaluates a formula against an optional record. A missing evaluator is created. Its variables
  ''' are cleared and refilled from the caller's dictionary, so a reused evaluator never keeps
  ''' variables from an earlier call. A Nothing result becomes an empty string. Otherwise the format
  ''' is applied unless the formula already contains its own Format( call; in every other case the
  ''' plain ToString text is returned.
  ''' </summary>
  Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
	If e Is Nothing Then
		e = New FormulaEvaluator(Nothing)
	End If
	e.Variables.Clear()
	If (variables IsNot Nothing) Then
		Dim entry As KeyValuePair(Of String, Object)
		For Each entry In variables
			e.Variables.Add(entry.Key, entry.Value)
		Next
	End If
	e.DataSource = dataSourceForEvaluate
	' The evaluator is told which control is calling, in addition to the record.
	e.CallingControl = Me
	
	Dim obj As Object = e.Evaluate(formula)
	If (obj Is Nothing) Then
    	Return ""
  	End If
  
  	If Not String.IsNullOrEmpty(format) Then
		'Only apply the format if the original formula is not null or empty
		If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
			' Reached when the formula is empty or contains no Format( call, so a formula that
			' formats its own result is not formatted a second time.
			Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(obj, format)
		End If  
  	End If  
  	Return obj.ToString()
End Function 
		
	   ''' <summary>
	   ''' The shorter overloads below all forward to the six-argument form, filling the missing
	   ''' pieces with no format, no variables, includeDS True and a newly created evaluator.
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
	   
	   ''' <summary>
	   ''' The one-argument form, used by Control_Init for URL("Name") and the --Included-- default,
	   ''' evaluates with no record at all.
	   ''' </summary>
	   Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	   End Function

        ''' <summary>
        ''' Returns the table to its starting view: the ShowSelectedFilter selection is cleared, the
        ''' sort is reset and then replaced by the one saved in session if present, and the first
        ''' page is shown. Name and search filters are left as they are.
        ''' </summary>
        Public Overridable Sub ResetControl()
        Me.ShowSelectedFilter.ClearSelection()
        ' Reset the sort
        Me.CurrentSortOrder.Reset()
        
        If (Me.InSession(Me, "Order_By")) Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
        Else  
          Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
        End If
        
        Me.PageIndex = 0

        End Sub

        ''' <summary>
        ''' Moves back to the first page and keeps filters and sort.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
      
        Me.PageIndex = 0
      End Sub

        ''' <summary>
        ''' Shows a 1-based page number, or 0 when the page holds no created records, and enables
        ''' the buttons. First and Previous are off on page 0. Next and Last are on while the total
        ''' is unknown (-1), off when it is 0, and otherwise off only on the final page, so
        ''' TotalPages 3 with PageIndex 2 disables both. The checks read _TotalPages directly, so
        ''' binding never triggers a count query.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

        If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
          Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else  
          Me.Pagination1.CurrentPage.Text = "0"
        End If  
        Me.Pagination1.PageSize.Text = Me.PageSize.ToString()
        
        ' FirstPage, PreviousPage, LastPage, NextPage
        Me.Pagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
        If Me._TotalPages < 0 Then
          Me.Pagination1.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
          Me.Pagination1.LastPage.Enabled = False
        Else  
          Me.Pagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If  
        If Me._TotalPages < 0 Then
          Me.Pagination1.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
          Me.Pagination1.NextPage.Enabled = False
        Else  
          Me.Pagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If  
        Me.Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
      
        End Sub
                
        ''' <summary>
        ''' Walks up to the enclosing PositionsTableControlRow and returns its record's ID0 as text.
        ''' The result is an empty string when there is no such parent, no record, or a record not
        ''' yet saved (IsCreated False). The join, the included-only filter and the pending-change
        ''' matching all depend on it.
        ''' </summary>
        Public Overridable Function GetParentControlPrimaryKey() As String
        
        Dim parent As PositionsTableControlRow = DirectCast(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControlRow"), PositionsTableControlRow)
        GetParentControlPrimaryKey = ""  
        If Not IsNothing(parent) Then
          
          If Not IsNothing(parent.GetRecord()) Then 
            If parent.GetRecord().IsCreated Then
               GetParentControlPrimaryKey = parent.GetRecord().ID0.ToString()
            End if
          End If  
        End If
        
        End Function

        ''' <summary>
        ''' Drops from both hidden fields every pending entry whose position key equals the parent
        ''' position's id, and keeps the rest. With pending additions 'D1;P1' and 'D2;P2' under
        ''' parent P1, only 'D2;P2' remains. Each field is rewritten as JSON, or emptied when
        ''' nothing is left, and DataChanged is set so PreRender rebinds.
        ''' </summary>
        Public Overridable Sub DeleteValuesFromHiddenVariable()
          Dim controlPrimaryKey As String = GetParentControlPrimaryKey()
          'Declare AddValues variable.
          Dim AddValues As ListItemCollection = New ListItemCollection()
          'Declare RemoveValues variable.
          Dim RemoveValues As ListItemCollection = New ListItemCollection()

          'Check if there are any Added values
          Dim AddHiddenValue As HtmlInputHidden

          Dim oSerializer As JavaScriptSerializer = New JavaScriptSerializer()
          ' The ListItemCollectionConverter is registered before any Deserialize or Serialize call
          ' on this serializer; both directions below go through it.
          oSerializer.RegisterConverters(New JavaScriptConverter() {New ListItemCollectionConverter()})

          ' The hidden fields are found by a search over the whole page here, whereas
          ' GetValuesFromHiddenVariable looks them up through Me.FindControl.
          AddHiddenValue = DirectCast(Page.FindControlRecursively("_AddValuesDepartmentsTableControl"), HtmlInputHidden)
          If Not IsNothing(AddHiddenValue) Then
            AddValues = oSerializer.Deserialize(Of ListItemCollection)(AddHiddenValue.Value)
          End If

          'Check if there are any Removed values
          Dim RemoveHiddenValue As HtmlInputHidden

          RemoveHiddenValue = DirectCast(Page.FindControlRecursively("_RemoveValuesDepartmentsTableControl"), HtmlInputHidden)
          If Not IsNothing(RemoveHiddenValue) Then
            RemoveValues = oSerializer.Deserialize(Of ListItemCollection)(RemoveHiddenValue.Value)
          End If

          Dim newAddListItemCollection As ListItemCollection = New ListItemCollection()
          Dim newRemoveListItemCollection As ListItemCollection = New ListItemCollection()
          
          If Not IsNothing(AddValues) Then
            For Each _item As ListItem In AddValues
            Dim checkString As String = _item.ToString
            Dim splitId() As String = checkString.Split(";")
              ' splitId(1) is the position half of the entry; entries for any other position are
              ' copied over unchanged.
              If controlPrimaryKey <> BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                newAddListItemCollection.Add(_item)
              End If
            Next
          End If

          If Not IsNothing(RemoveValues) Then
            For Each _item As ListItem In RemoveValues
            Dim checkString As String = _item.ToString
            Dim splitId() As String = checkString.Split(";")
              If controlPrimaryKey <> BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                newRemoveListItemCollection.Add(_item)
              End If
            Next
          End If
          'Ready the variables to return
          If newRemoveListItemCollection.Count > 0 Then
            RemoveHiddenValue.Value = oSerializer.Serialize(newRemoveListItemCollection)
          Else
            RemoveHiddenValue.Value = ""
          End If

          If newAddListItemCollection.Count > 0 Then
            AddHiddenValue.Value = oSerializer.Serialize(newAddListItemCollection)
          Else  
            AddHiddenValue.Value = ""
          End If

          DataChanged = True
        End Sub

        ''' <summary>
        ''' Replaces both ByRef collections with the JSON contents of this control's two hidden
        ''' fields, located with Me.FindControl. The collections callers pass in are discarded by
        ''' the assignment.
        ''' </summary>
        Public Overridable Sub GetValuesFromHiddenVariable(ByRef addVar As ListItemCollection, ByRef removeVar As ListItemCollection)

          Dim AddHiddenValue As HtmlInputHidden
          Dim RemoveHiddenValue As HtmlInputHidden

          Dim oSerializer As JavaScriptSerializer = New JavaScriptSerializer()
          oSerializer.RegisterConverters(New JavaScriptConverter() {New ListItemCollectionConverter()})

          AddHiddenValue = DirectCast(Me.FindControl("_AddValuesDepartmentsTableControl"), HtmlInputHidden)
          addVar = oSerializer.Deserialize(Of ListItemCollection)(AddHiddenValue.Value)
          RemoveHiddenValue = DirectCast(Me.FindControl("_RemoveValuesDepartmentsTableControl"), HtmlInputHidden)
          removeVar = oSerializer.Deserialize(Of ListItemCollection)(RemoveHiddenValue.Value)

        End Sub

        ''' <summary>
        ''' Writes the user's changes. Pending checkbox entries for the parent position become new
        ''' or deleted JobOpenings records. Then each row is deleted if listed in DeletedRecordIds
        ''' or saved if visible, and state is reset so PreRender reloads from the database. Called
        ''' inside the transaction opened by SaveButton_Click, whose catch rolls back on any
        ''' exception thrown here.
        ''' </summary>
        Public Overridable Sub SaveData()
        
        Dim AddValues As ListItemCollection = New ListItemCollection
        Dim RemoveValues As ListItemCollection = New ListItemCollection
 
        'Code for Grid Behavior
        GetValuesFromHiddenVariable(AddValues, RemoveValues)
        Dim SelectRowValueDataChanged As String
        SelectRowValueDataChanged = CType(HttpContext.Current.Session("SelectRow1DataChanged"), String)
      ' Pending changes are applied only when the session flag reads "True". Whenever the flag is
      ' present at all and no write fails, it is set back to "False" and this position's pending
      ' items are cleared afterwards, so a later save does not apply the same changes again.
      If Not String.IsNullOrEmpty(SelectRowValueDataChanged) Then
            If SelectRowValueDataChanged.Equals("True") Then
              Dim positionId As String = ""
              Dim departmentID As String = ""
              ' All entries are matched against this one parent position; an unsaved parent gives
              ' an empty key.
              positionId = GetParentControlPrimaryKey()
              Try
                If Not IsNothing(AddValues) Then 
                  For Each _Item As ListItem In AddValues
                    Dim checkString As String = _Item.ToString
                    Dim splitId() As String = checkString.Split(";")
                    ' The department id is the 'ID' value of the first half of the entry.
                    departmentID = BaseClasses.Data.KeyValue.XmlToKey(splitId(0).ToString).ColumnValueByName("ID")
                    If positionId = BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                        'Check whether the record is already in the database
                        'which avoids primary key violations
                        Dim findWhere As WhereClause = New WhereClause()
                        Dim findFilterJoin As New BaseClasses.Data.CompoundFilter()
                        findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, positionId)
                        findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, departmentID)
                        Dim _count As Integer = JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(findFilterJoin, findWhere)
                        ' Counting first makes re-adding an existing link a no-op, so the same
                        ' department is never linked twice to one position from here.
                        If _count = 0 Then
                          Dim newJobOpeningsRecord As JobApplicationSystem.Business.JobOpeningsRecord = New JobApplicationSystem.Business.JobOpeningsRecord()
                          ' Both foreign keys are set by Parse from their text values, with the
                          ' columns looked up by name, before Save inserts the record.
                          newJobOpeningsRecord.Parse(departmentID, newJobOpeningsRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID"))
                          newJobOpeningsRecord.Parse(positionId, newJobOpeningsRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition"))
                          newJobOpeningsRecord.Save()
                        End If
                      End If
                  Next
                End If  

                If Not IsNothing(RemoveValues) Then 
                  For Each _Item As ListItem In RemoveValues
                    Dim checkString As String = _Item.ToString
                    Dim splitId() As String = checkString.Split(";")
                    departmentID = BaseClasses.Data.KeyValue.XmlToKey(splitId(0).ToString).ColumnValueByName("ID")
                    If positionId = BaseClasses.Data.KeyValue.XmlToKey(splitId(1)).ColumnValueByName("ID") Then
                      ' The key used for deletion holds JobPosition, DepartmentID and, when found,
                      ' the ID0 of the first matching JobOpenings row; GetValues is asked for at
                      ' most one id.
                      Dim pkList As KeyValue = New KeyValue()
                      pkList.AddElement(JobApplicationSystem.Business.JobOpeningsTable.JobPosition.InternalName, positionId)
                      pkList.AddElement(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID.InternalName, departmentID)

                      ' Generate the WHERE clause.
                      Dim findWhere As WhereClause = New WhereClause()
                      Dim findFilterJoin As New BaseClasses.Data.CompoundFilter()
                      findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, positionId)
                      findWhere.iAND(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, departmentID)

                      ' Read data from database. Returns an array of values.
                      Dim ids() As String = JobApplicationSystem.Business.JobOpeningsTable.GetValues(JobApplicationSystem.Business.JobOpeningsTable.ID0, findWhere, Nothing, 1)
                      If ids.Length > 0 Then
                        pkList.AddElement(JobApplicationSystem.Business.JobOpeningsTable.ID0.InternalName, ids(0))
                      End If
                      Dim _count As Integer = JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(findFilterJoin, findWhere)
                      'Remove the records in the database
                      If _count > 0 Then
                        ' Deletion runs only when a matching row exists, so removing a link that
                        ' is already gone does nothing.
                        JobApplicationSystem.Business.JobOpeningsTable.DeleteRecord(pkList)
                      End If  
                  End If
                  Next
                End If
              Catch ex As Exception
                ' The error is reported and rethrown, so SaveButton_Click rolls back instead of
                ' committing.
                Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Throw
              Finally
              
              End Try

            End If
            HttpContext.Current.Session.Remove("SelectRow1DataChanged")
            HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
            DeleteValuesFromHiddenVariable()
        End If
        
      'Update rows begin here
      For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
        
        'Delete the row if asked to.
        If Me.InDeletedRecordIds(recCtl) Then
          ' Rows listed in DeletedRecordIds are deleted, visible rows are saved, and hidden rows
          ' not listed are skipped.
          recCtl.Delete()
        ElseIf recCtl.Visible Then
          recCtl.SaveData()
        End If
      Next
          
        'Code for Grid Behavior
        Me.DataChanged = True
        ' ResetData makes PreRender reload from the database. Rows are no longer new, and the
        ' deletion list is cleared because those deletions have now been issued.
        Me.ResetData = True
        For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next
        Me.DeletedRecordIds = Nothing
      
        End Sub
                        
  ''' <summary>
  ''' The join from DepartmentsTable.ID0 to JobOpeningsTable.DepartmentID is added only when the
  ''' page exists, ShowSelectedFilter has a value and the parent position is saved.
  ''' CreateWhereClause adds the matching JobPosition condition under the same two conditions, and
  ''' together they restrict the list to departments linked to the parent position.
  ''' </summary>
  Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
    Dim compoundFilter As New BaseClasses.Data.CompoundFilter()

    If Not IsNothing(Page) Then

      Dim primaryKeyString As String = GetParentControlPrimaryKey()
      If IsValueSelected(ShowSelectedFilter) Then
        If Not String.IsNullOrEmpty(primaryKeyString) Then
            compoundFilter.AddJoin(JobApplicationSystem.Business.DepartmentsTable.ID0, Nothing, JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, Nothing)
        End If  
      End If
    End If
    Return compoundFilter
  End Function
  
  ''' <summary>
  ''' Returns the control's own CurrentSortOrder object, not a copy, so changes made through the
  ''' result change the control's sort.
  ''' </summary>
  Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
    
    ' Create an OrderBy object. The object is initialized with the 
    ' current sort order of the grid.
    Return Me.CurrentSortOrder
  End Function

  
  ''' <summary>
  ''' Builds the filter for LoadData and TotalRecords from the live controls: the Name selections
  ''' ORed together, the search text matched as Contains on Name or Image, and the parent-position
  ''' condition of the included-only view, all ANDed. The shared DepartmentsTable instance has its
  ''' InnerFilter cleared first.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    
    JobApplicationSystem.Business.DepartmentsTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
            Dim isNameFilterAny As Boolean = False
  Dim isSearchText1Any As Boolean = False
                          
        ' NameFilter field client control would be a QuickSelector control.
        If IsValueSelected(Me.NameFilter) Then
            isNameFilterAny = True
            
            Dim valueCount As Integer = 0
            For Each selItem As ListItem In Me.NameFilter.Items
                If selItem.Selected Then
                  valueCount = valueCount + 1
                End If
            Next  
            
            ' Create variables to setup the filter properly
      		Dim subFilter As WhereClause = New WhereClause()
      		
            ' When more than one item is selected, the --ANY-- and --PLEASE_SELECT-- entries are
            ' unselected. With --ANY-- and Sales selected the count is 2, so --ANY-- is dropped
            ' and the filter becomes Name = 'Sales'.
            For Each selItem As ListItem In Me.NameFilter.Items
                If selItem.Selected Then
                    If selItem.Value = "--ANY--" OrElse selItem.Value = "--PLEASE_SELECT--" Then
                      ' Other values are selected, so unselect this item
                      If valueCount > 1 Then
                        selItem.Selected = False
                      End If
                    End If
                End If
                
                If selItem.Selected Then
	                subFilter.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, selItem.Value, False, False)
                End If
            Next   
            
            wc.iAND(subFilter)
            
        End If
      
        'Setup the where clause
        If IsValueSelected(Me.SearchText1) Then
          
          ' Text equal to the hint, or starting with it, is the placeholder and is cleared.
          ' Otherwise a leading '...' is removed, and a trailing '...' is removed together with
          ' the partial word before it. '...quality assur...' becomes 'quality assur'; the loop
          ' then walks back from the last character to the space at index 7, and the text ends as
          ' 'quality'. With no space after index 0, the text keeps everything except the dots.
          If Me.SearchText1.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
            Me.SearchText1.Text = ""
          Else
            If Me.SearchText1.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
              Me.SearchText1.Text = ""
            Else
              If Me.SearchText1.Text.StartsWith("...") Then
                Me.SearchText1.Text = Me.SearchText1.Text.Substring(3, Me.SearchText1.Text.Length - 3)
              End If
              If Me.SearchText1.Text.EndsWith("...") Then
                Me.SearchText1.Text = Me.SearchText1.Text.Substring(0, Me.SearchText1.Text.Length - 3)
                Dim cursor As Integer = Me.SearchText1.Text.Length - 1
                While cursor > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText1.Text.Chars(cursor))
                  cursor = cursor - 1
                End While
                If cursor > 0 Then
                  Me.SearchText1.Text = Me.SearchText1.Text.Substring(0, cursor)
                End If
              End If
            End If
          End If

          Dim formatedSearchText As String = Utils.MiscUtils.GetSelectedValue(Me.SearchText1, Me.GetFromSession(Me.SearchText1))
      
            If IsValueSelected(Me.SearchText1) Then        
                
                ' Create variables to setup the filter properly
                    Dim fullTextSearchFilter As WhereClause = New WhereClause()
                Dim fullTextSearchColumns As ColumnList = New ColumnList
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
                
                For Each col As BaseColumn In fullTextSearchColumns
                    ' Each search column adds an ORed Contains condition on the value returned by
                    ' GetSelectedValue, so a department matches when its Name or Image contains
                    ' the text.
                    fullTextSearchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.SearchText1, Me.GetFromSession(Me.SearchText1)), True, False)
                Next
                wc.iAND(fullTextSearchFilter)
            End If
        End If
            If IsValueSelected(ShowSelectedFilter) Then
              Dim parentKey As String = GetParentControlPrimaryKey()
              If Not String.IsNullOrEmpty(parentKey) Then
                ' Pairs with the join in CreateCompoundJoinFilter to keep only departments that
                ' have a JobOpenings row for the parent position.
                wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, parentKey, False, False)
              End If
          End If
      
    Return wc
  End Function

  ''' <summary>
  ''' Where clause for the AJAX path, built from session values instead of live controls. The Name
  ''' selections are read from a session key made of the session id, the path stored by
  ''' SaveControlsToSession_Ajax, and 'NameFilter_Ajax'. Search text is applied only when
  ''' fromSearchControl is 'SearchText1', with the same ellipsis trimming as the other overload plus
  ''' a final Trim. No parent-position condition is added here.
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As BaseClasses.Data.WhereClause
  
    JobApplicationSystem.Business.DepartmentsTable.Instance.InnerFilter = Nothing
    Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
    Dim isNameFilterAny As Boolean = False
    Dim isSearchText1Any As Boolean = False
  
    Dim appRelativeVirtualPath as String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        ' NameFilter field declarations 
        Dim NameFilterControlValue As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "NameFilter_Ajax"), String)
        If IsValueSelected(NameFilterControlValue) Then
            isNameFilterAny = True
            
            ' Create variables to setup the filter properly
            If Not IsNothing(NameFilterControlValue) Then
              ' The stored string starts with a comma, so the first piece is empty and skipped;
              ' count rises only for values actually added.
              Dim values() As String = NameFilterControlValue.Split(",")
              Dim count As Integer = 0
              Dim subFilter As WhereClause = New WhereClause
              For Each aValue As String In values
                If count = 0 AndAlso aValue.ToString.Equals("") Then
                  Continue For
                End If 

	                subFilter.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, aValue, False, False)
					
                   count = count + 1
                Next
                wc.iAND(subFilter)
            End If
        End If
      
        ' SearchText1 field declarations 
        If IsValueSelected(searchText) And fromSearchControl = "SearchText1" Then
            Dim searchTextValue As String = searchText
            If searchText.StartsWith("...") Then
              searchTextValue = searchText.Substring(3, searchText.Length - 3)
            End If
            If searchTextValue.EndsWith("...") Then
              searchTextValue = searchTextValue.Substring(0, searchTextValue.Length - 3)
                Dim cursor As Integer = searchTextValue.Length - 1
                While cursor > 0 AndAlso Not Char.IsWhiteSpace(searchTextValue.Chars(cursor))
                  cursor = cursor - 1
                End While
                If cursor > 0 Then
                  searchTextValue = searchTextValue.Substring(0, cursor)
                End If
            End If
            ' Whitespace-only input trims to empty and then adds no search condition.
            searchTextValue = searchTextValue.Trim()
            If IsValueSelected(searchTextValue) Then
              ' Create variables to setup the filter properly
              Dim fullTextSearchFilter As WhereClause = New WhereClause()

              ' Decide which search
              If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                Dim fullTextSearchColumns As ColumnList = New ColumnList
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
                For Each col As BaseColumn In fullTextSearchColumns
                    fullTextSearchFilter.iOR(col, BaseFilter.ComparisonOperator.Starts_With, searchTextValue, True, False)
                   fullTextSearchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchTextValue, True, False)                  
                Next
              Else
                Dim fullTextSearchColumns As ColumnList = New ColumnList
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
                fullTextSearchColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
                For Each col As BaseColumn In fullTextSearchColumns
                    fullTextSearchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, searchTextValue, True, False)
                Next
                End If         
              wc.iAND(fullTextSearchFilter)
            End If
        End If
            
    Return wc
  End Function
  
    ''' <summary>
    ''' Returns at most count auto-complete suggestions for SearchText1, or 10 when count is 0.
    ''' Records are fetched with the session-based where clause in words-starting mode. For each
    ''' record the Name is tried first, and the Image only when Name produced no new suggestion.
    ''' recordList collects suggestion strings, not records, and is sorted before returning.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_SearchText1(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim joinFilter As CompoundFilter
        Dim recordList As ArrayList = New ArrayList
        Dim searchWhere As WhereClause
        Dim resultList As ArrayList = New ArrayList
      
        ' Create a CompoundFilter object with join condition.
        joinFilter = CreateCompoundJoinFilter()
        If (count = 0) Then  
          count = 10
        End If
        
        searchWhere = CreateWhereClause(prefixText, "SearchText1", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
        
        ' Read data from database. Returns an array of records.
        Dim records() As JobApplicationSystem.Business.DepartmentsRecord = JobApplicationSystem.Business.DepartmentsTable.GetRecords(joinFilter, searchWhere, Nothing, 0, count, count)
        Dim rec As JobApplicationSystem.Business.DepartmentsRecord = Nothing
        Dim strVal As String = ""
        
        For Each rec In records
          
          ' We got enough records.
          If (recordList.Count >= count) Then
          	Exit For
          End If
          
          '-----------------------------------------------------------------------------------
          ' All the statements in this code section are generated once for every [HasColumn] 
          '-----------------------------------------------------------------------------------

          strVal = rec.Format(JobApplicationSystem.Business.DepartmentsTable.Name)

          ' Check if the value is not null
          If strVal IsNot Nothing Then
          	Dim strQueryValue As String = prefixText

            ' If the column is FFT then create FullTextExpression to extract relevant terms.
            ' This will make sure that the value being searched is not one of the excluded ones.
          	If JobApplicationSystem.Business.DepartmentsTable.Name.IsFullTextSearchable Then
          	  Dim fullTextExpression As BaseClasses.Data.FullTextExpression = New BaseClasses.Data.FullTextExpression
          	  strQueryValue = fullTextExpression.GetFirstNonExcludedTerm(strQueryValue)
          	End If

            ' Don't do further processing if the value could not be found or is empty string.
          	If Not String.IsNullOrEmpty(strQueryValue) AndAlso strVal.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(strQueryValue.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))  Then
          	    ' Get the substring close to the matched string
          	    ' Also fill the resultList with suggestion values appropriately
          	    Dim ReturnString As Boolean = FormatSuggestions(strQueryValue, strVal, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", recordList, JobApplicationSystem.Business.DepartmentsTable.Name.IsFullTextSearchable)
          	    ' FormatSuggestions, just above, was asked for a snippet of at most 50 characters
          	    ' with the match in the middle. True means a new suggestion was added, and the
          	    ' Image column is then skipped for this record.
          	    If ReturnString Then
          	         continue for 
          	    End If
          	End If
          End If

          ' Process the second show column 
          strVal = rec.Format(JobApplicationSystem.Business.DepartmentsTable.Image)

          ' Check if the value is not null
          If strVal IsNot Nothing Then
          	' Same steps for the Image column, reached only when Name produced no new suggestion
          	' for this record.
          	Dim strQueryValue As String = prefixText

          	If JobApplicationSystem.Business.DepartmentsTable.Image.IsFullTextSearchable Then
          		Dim fullTextExpression As BaseClasses.Data.FullTextExpression = New BaseClasses.Data.FullTextExpression
          		strQueryValue = fullTextExpression.GetFirstNonExcludedTerm(strQueryValue)
          	End If

          	If Not String.IsNullOrEmpty(strQueryValue) AndAlso strVal.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(strQueryValue.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))  Then
          	    Dim ReturnString As Boolean = FormatSuggestions(strQueryValue, strVal, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", recordList, JobApplicationSystem.Business.DepartmentsTable.Image.IsFullTextSearchable)
          	    If ReturnString Then
          	         continue for 
          	    End If
          	End If
          End If

        Next
        ' Suggestions are ordered with ArrayList.Sort, which compares the strings with the default
        ' comparer.
        recordList.Sort()
        
        ' Return the values.
        GetAutoCompletionList_SearchText1 = DirectCast(recordList.ToArray(GetType(System.String)), System.String())
    End Function
        
    ''' <summary>
    ''' Shorter form that never strips HTML.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function  
     
    ''' <summary>
    ''' Cuts a one-line snippet of resultItem around the match for prefixText and adds it to
    ''' resultList when it is new. The match position starts as a case-insensitive IndexOf; in
    ''' words-starting mode it may move to a word boundary. A snippet is built only when the match
    ''' is at position 0, a boundary match was found, or the mode is anywhere-in-string. Returns
    ''' True only when a non-empty snippet that still contains the prefix was added and was not
    ''' already in the list.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
    
      ' With stripHTML both strings are converted to plain text first, so markup does not count
      ' toward positions or length.
      If stripHTML Then
          prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
          resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If
      
      Dim BoundaryIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      
      ' Extract substrings that are formatted properly
      Dim formattedString As String = ""
      Dim FoundMatch As Boolean = False
      Dim ReturnValue As Boolean = False
        
      Dim wordseparatorsregex As Regex
      ' In words-starting mode, a match not at the start is accepted only after a separator: the
      ' separator pattern is followed by the escaped prefix, and a hit moves the boundary to the
      ' separator. If that character is not a space, the boundary moves further back to the start
      ' of the non-space run in front of it, so the whole word is shown.
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And BoundaryIndex<> 0 Then
        wordseparatorsregex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase) 
        If wordseparatorsregex.IsMatch(resultItem) Then
             BoundaryIndex = wordseparatorsregex.Match(resultItem).Index
            FoundMatch = True
        End If
        If BoundaryIndex >= 0 AndAlso resultItem.Chars(BoundaryIndex).ToString <> " " Then
             Dim wordregex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase) 
            If wordregex.IsMatch(resultItem) Then
            BoundaryIndex = wordregex.Match(resultItem).Index
        FoundMatch = True
          End If
        End If
      
      End If
      If BoundaryIndex = 0 Or FoundMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          ' Try to return the whole word if the match does not start at the begining 
          Dim wordregex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase) 
          ' In anywhere-in-string mode the boundary moves back to the start of the non-space run
          ' that ends with the prefix, so the snippet begins at a word start.
          if StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
              If wordregex.IsMatch(resultItem) Then
            BoundaryIndex = wordregex.Match(resultItem).Index
            FoundMatch = True
          End If
        End If   
          
          ' If what remains from the boundary fits in columnLength the rest of the string is
          ' taken; otherwise a forward slice of columnLength characters is cut at whole words.
          If Microsoft.VisualBasic.Len(resultItem) - BoundaryIndex <= columnLength Then
            If BoundaryIndex = 0 Then
              formattedString = resultItem
            Else
          formattedString = resultItem.Substring(BoundaryIndex)
            End If
          Else
            formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, BoundaryIndex, BoundaryIndex + columnLength, StringUtils.Direction.Forward)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' Integer conversion of columnLength / 2, so 50 gives 25. Strings no longer than
          ' columnLength are shown whole. Otherwise a match running to the last character, or
          ' starting within half a column of the end, shows the tail; one starting within the
          ' first half column shows the head; any other is centred. Take a 120-character item, a
          ' 3-character match at 70 and columnLength 50: 73 is below 119, 50 is not below 25, and
          ' 70 exceeds 25, so the window runs from 45 to 95.
          Dim halfColumnLength As Integer = CType(columnLength / 2, Integer) 
          If Microsoft.VisualBasic.Len(resultItem) <= columnLength Then
            formattedString = resultItem
          ElseIf BoundaryIndex + Microsoft.VisualBasic.Len(prefixText) >= Microsoft.VisualBasic.Len(resultItem) - 1 OrElse Microsoft.VisualBasic.Len(resultItem) - BoundaryIndex < halfColumnLength Then
            ' Show end of string
            formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, Microsoft.VisualBasic.Len(resultItem) - 1 - columnLength, Microsoft.VisualBasic.Len(resultItem) - 1, StringUtils.Direction.Backward)
          ElseIf BoundaryIndex <= halfColumnLength Then
            ' Show beginning of string
            formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, 0 , columnLength, StringUtils.Direction.Forward)
          Else
            ' Show string with match in middle
            formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, BoundaryIndex - halfColumnLength , BoundaryIndex - halfColumnLength + columnLength, StringUtils.Direction.both)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          ' Try to return the whole word if the match does not start at the begining 
          ' This is overridden if the next option is set.
          Dim nextspaceregex As Regex = New Regex("\s", RegexOptions.IgnoreCase) 
          ' The snippet ends at the first whitespace after the matched text, or at the end of the
          ' item.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(BoundaryIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
          ' The end of the first match at or after the boundary sets where the search for
          ' whitespace begins, never before boundary + 1; with no match it begins at boundary + 1.
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), BoundaryIndex + 1) Else endOfMatch = BoundaryIndex + 1
          If nextspaceregex.IsMatch(resultItem, endOfMatch) Then
            BoundaryIndex = nextspaceregex.Match(resultItem, endOfMatch).Index
          Else
            BoundaryIndex = resultItem.Length
          End If
          
          If BoundaryIndex > Microsoft.VisualBasic.Len(resultItem) Then
            BoundaryIndex = Microsoft.VisualBasic.Len(resultItem)
          End If
          
          ' The snippet ends at that whitespace. When the end lies beyond columnLength, up to
          ' columnLength characters before it are kept, cut at whole words.
          If BoundaryIndex <= columnLength Then
            formattedString = resultItem.Substring(0, BoundaryIndex)
          Else
            formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, BoundaryIndex - columnLength, BoundaryIndex, StringUtils.Direction.Backward)
          End If
        End If
        
        Dim formattedIndex As Integer 
        formattedIndex = formattedString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
        ' A snippet that lost the prefix through whole-word trimming yields no suggestion.
        If formattedIndex < 0 Then
          Return False
        End If
  
        ' The snippet is then cut to the single line holding the match. Text from the first CRLF
        ' or LF after the match is dropped here, and text up to the last line break before the
        ' match is dropped below.
        Dim newlineRegular As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase) 
        Dim firstLineBreakLocation As Integer = -1
        If newlineRegular.IsMatch(formattedString, formattedIndex) Then
          firstLineBreakLocation = newlineRegular.Match(formattedString, formattedIndex).Index
        End If
        If firstLineBreakLocation > -1 Then
          formattedString = formattedString.Substring(0, firstLineBreakLocation)
        End If
  
        ' RightToLeft makes the search run leftwards from the match position, so it finds the
        ' closest break before the match; the break itself, 2 characters for CRLF or 1 for LF, is
        ' skipped too.
        Dim newlineReverseRegular As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft) 
        Dim lastLineBreakLocation As Integer = -1
        
        If newlineReverseRegular.IsMatch(formattedString, formattedIndex) Then
          lastLineBreakLocation = newlineReverseRegular.Match(formattedString, formattedIndex).Index
        End If
        
        If lastLineBreakLocation > -1 Then
          formattedString = formattedString.Substring(lastLineBreakLocation + newlineReverseRegular.Match(formattedString, formattedIndex).Length)
        End If
        
        ' Duplicates are rejected, so two records with the same snippet give one suggestion, and
        ' the second call returns False.
        If Not String.IsNullOrEmpty(formattedString) AndAlso Not resultList.Contains(formattedString) Then
          ' Add the substring to the result
          resultList.Add(formattedString)
          ReturnValue = True
        End If
      End If
      
      Return ReturnValue
    End Function
    
        Protected Overridable Sub GetPageSize()
        
        If Me.Pagination1.PageSize.Text.Trim() <> "" Then
          Try

          Catch ex As Exception
          ' Ignore error.	
          End Try  
        End If  
        End Sub
        
        ''' <summary>
        ''' Rebuilds the rows still being added and puts them, plus AddNewRecord blank rows, at the
        ''' front of DataSource, with UIData kept in the same order. Unless ResetData is set, each
        ''' visible new row is re-created from its Name text and preserved UI data. With two such
        ''' rows and AddNewRecord 1, the front becomes blank, new1, new2, followed by the loaded
        ''' records. AddNewRecord is then reset to 0, so the blanks are added once.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()
      
  ' Loop though all the record controls and if the record control
  ' does not have a unique record associated with it then add it.
  Dim UIDataList As New List(Of Hashtable)
        If Not Me.ResetData Then

        ' Find the DepartmentsTableControlRepeater Control.
      Dim RepeaterControl As System.Web.UI.WebControls.Repeater = CType (Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If RepeaterControl Is Nothing Then
          Return
      End If
      For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In RepeaterControl.Items
        Dim recControl As DepartmentsTableControlRow = CType(repeaterItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
        If recControl.Visible AndAlso recControl.IsNewRecord() Then

          Dim rec As DepartmentsRecord = New DepartmentsRecord()

          If recControl.Name.Text <> "" Then
            rec.Parse(recControl.Name.Text, JobApplicationSystem.Business.DepartmentsTable.Name)
          End If
          UIDataList.Add(recControl.PreservedUIData())
          newRecordList.Add(rec)
        End If
      Next
        End If
  
  ' For all the new records requested, add an empty record
  For index As Integer = 1 To Me.AddNewRecord
        ' Each blank goes to index 0, and its empty UI data is inserted at index 0 of UIDataList
        ' in step.
        newRecordList.Insert(0, New DepartmentsRecord())
        UIDataList.Insert(0, New Hashtable())
  Next
  Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
          ' DataSource must already be set, as LoadData ensures, because the new list is built
          ' from it.
          Dim finalList As ArrayList = New ArrayList(Me.DataSource)
          finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
        End If
        
        If UIDataList.Count > 0 Then
          Me.UIData.InsertRange(0, UIDataList)
        End If
      
        End Sub
        
  ''' <summary>
  ''' New rows are ignored, since they have no saved record to delete. Ids are wrapped in brackets
  ''' so the substring test in InDeletedRecordIds matches whole ids: '[12]' is not found inside
  ''' '[112]'.
  ''' </summary>
  Public Sub AddToDeletedRecordIds(ByVal rec As DepartmentsTableControlRow)
    If rec.IsNewRecord()  Then
      Return
    End If

    If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
      Me.DeletedRecordIds &= ","
    End If

    Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
  End Sub


  ''' <summary>
  ''' A Nothing or blank list means nothing is pending deletion.
  ''' </summary>
  Protected Overridable Function InDeletedRecordIds(ByVal rec As DepartmentsTableControlRow) As Boolean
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


        Public Overridable Sub SetNameLabel1()
        ' NameLabel1 Don't Change this line.
      
        End Sub

        Public Overridable Sub SetShowSelectedFilterLabel()
        ' ShowSelectedFilterLabel Don't Change this line.
      
        End Sub

        Public Overridable Sub SetSortByLabel1()
        ' SortByLabel1 Don't Change this line.
      
        End Sub

        ''' <summary>
        ''' Rebuilds the sort options, keeping the value GetSelectedValue picks from the control and
        ''' its session copy.
        ''' </summary>
        Public Overridable Sub SetOrderSort1()
        Call PopulateOrderSort1(Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
      
        End Sub
        
  ''' <summary>
  ''' Rebuilds the name selector around the current selection and sets its click to open the
  ''' Departments quick-selector popup. The session string is split as is, so a stored ',Sales'
  ''' contributes an empty piece ahead of 'Sales'.
  ''' </summary>
  Public Overridable Sub SetNameFilter()
    Dim selectedList As ArrayList = New ArrayList()
    Dim selectedValues As String = Nothing
    If Me.InSession(Me.NameFilter) Then
      selectedValues = CType(Me.GetFromSession(Me.NameFilter), String)
    End If

    If selectedValues IsNot Nothing Then
      Dim values() As String = selectedValues.Split(",") 
      Dim value As String 
      For Each value In values
            selectedList.Add(value)
      Next
    End If
    
    ' Setup the event handler that redirects to the popup selector page.
    Call PopulateNameFilter(Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, selectedList), 500)
      ' The popup URL goes through this control's and then the page's ModifyRedirectUrl before the
      ' query string is appended.
      Dim SingleRedirect as String = ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", true)
      SingleRedirect = Page.ModifyRedirectUrl(SingleRedirect, "",true)
      ' Target is the selector's client id; the index field, the empty value --ANY--, its
      ' localized 'All' text and the popup style are each passed encrypted.
      SingleRedirect = SingleRedirect & "?Target=" & NameFilter.ClientID & "&IndexField=" & Page.Encrypt("Name", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
     ' The click opens the popup and returns false, so the browser's default click action does not
     ' run. AutoPostBack is written as lower-case true or false for the script.
     NameFilter.Attributes("onClick") = "initializePopupPage(this, '" & SingleRedirect & "', " & Convert.ToString(NameFilter.AutoPostBack).ToLower() & ", event); return false;"
      
      End Sub

        ''' <summary>
        ''' Client-side placeholder: focus clears the hint text and switches to the normal style,
        ''' and leaving an empty box puts the hint back. The server code therefore discards the hint
        ''' text wherever it reads a search value.
        ''' </summary>
        Public Overridable Sub SetSearchText1()
      SearchText1.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
      SearchText1.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
      
      End Sub
                                

        Public Overridable Sub SetShowSelectedFilter()
      Call PopulateShowSelectedFilter(Utils.MiscUtils.GetSelectedValue(Me.ShowSelectedFilter, Me.GetFromSession(Me.ShowSelectedFilter)))
      
      End Sub


        ''' <summary>
        ''' Options are 'Column Direction' values such as 'Name Asc', which
        ''' OrderSort1_SelectedIndexChanged splits on the last space.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
      Me.OrderSort1.Items.Clear()
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Ascending}"), "Name Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Descending}"), "Name Desc"))
      Try
        ' Any failure while selecting is ignored; the check below clears a selection that has no
        ' matching item.
        BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
      Catch
        ' ignore selection error
      End Try   
      
      If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
        Me.OrderSort1.SelectedValue = Nothing
      End If
          
      End Sub 

        ''' <summary>
        ''' Lists only the names currently selected: CreateWhereClause_NameFilter matches those
        ''' names, and when nothing is selected it stops the query, leaving the single 'All' item
        ''' with value --ANY--. Values are read sorted by Name, at most maxItems of them, and every
        ''' listed item ends selected.
        ''' </summary>
        Protected Overridable Sub PopulateNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
      
      ' Setup the WHERE clause and perform other checks for cascading list.

        Dim wc As WhereClause = CreateWhereClause_NameFilter()

        Me.NameFilter.Items.Clear()

      ' Setup the ORDER BY clause.
      ' Note: The foreign refrence depth is set to 0 for performance reasons

    Dim ob As BaseClasses.Data.OrderBy = New BaseClasses.Data.OrderBy(False, False)
    ob.Add(JobApplicationSystem.Business.DepartmentsTable.Name, BaseClasses.Data.OrderByItem.OrderDir.Asc)

      Dim values() As String = New String() {}
      If wc.RunQuery Then
        ' Read values from the database returning only the display field.
        values = JobApplicationSystem.Business.DepartmentsTable.GetValues(JobApplicationSystem.Business.DepartmentsTable.Name, wc, ob, maxItems)
      End If
      

        ' Populate the list items.
      Dim dbValuesList As ArrayList = New ArrayList()
      For Each value As String In values
        Dim li As ListItem 
        Dim liValue As String 

        If JobApplicationSystem.Business.DepartmentsTable.Name.IsColumnValueTypeBoolean() Then
          liValue = value     ' Retains Boolean value in original form
        Else  
          ' Non-Boolean values are shown in the column's display format. Nothing becomes an empty
          ' string, then the text is trimmed and cut to 50 characters plus '...'.
          liValue = JobApplicationSystem.Business.DepartmentsTable.Name.Format(value) 
        End If
        
        If IsNothing(liValue) Then
          liValue = ""
        End If
        liValue = liValue.Trim
        
        If liValue.Length > 50 Then
          liValue = liValue.Substring(0, 50) & "..."
        End If  
        
        ' Mark duplicate display texts with their IDs
        li = NameFilter.Items.FindByText(liValue)
        If Not IsNothing(li) Then
          dbValuesList.Add(liValue)
          If li.Value IsNot Nothing AndAlso li.Value <> "" Then
            li.Text = liValue & " (ID " & li.Value.Substring(0, Math.Min(li.Value.Length, 38)) & ")"
          End If  
        End If
      
        ' Setup the list item
        li = New ListItem(liValue, value)

        Me.NameFilter.Items.Add(li)

        If dbValuesList.Contains(liValue) AndAlso value IsNot Nothing AndAlso value <> "" Then
          li.Text = liValue & " (ID " & value.Substring(0, Math.Min(value.Length, 38)) & ")"
        End If
      
    Next

    Try
      
    Catch ex As Exception
      ' Ignore error.	
    End Try

    ' Set the recommended display sizes for dropdown lists.
    NameFilter.SetFieldMaxLength(50)

  
        ' An empty list still offers the localized 'All' entry with value --ANY--.
        If Me.NameFilter.Items.Count = 0 Then
          Me.NameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If

      ' The list holds only selected names, so every item is marked selected.
      For Each li As ListItem In Me.NameFilter.Items
        li.Selected = True
      Next
      
      End Sub

        ''' <summary>
        ''' Two fixed options: --ANY-- shows all departments, and --Included-- shows only those
        ''' linked to the parent position through CreateCompoundJoinFilter and CreateWhereClause.
        ''' </summary>
        Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String)
      Me.ShowSelectedFilter.Items.Clear()
            Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowAll}"), "--ANY--"))
            Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowIncluded}"), "--Included--"))
      Call BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ShowSelectedFilter, selectedValue)  
      
      
      End Sub


        ''' <summary>
        ''' Builds the query for PopulateNameFilter from the session value, split on commas with the
        ''' leading empty piece included, and passed through GetSelectedValueList together with the
        ''' control. An empty or Nothing list sets RunQuery False so no query runs; otherwise each
        ''' value becomes an ORed Name equality.
        ''' </summary>
        Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
      
    Dim isNameFilter_Any As Boolean = False
      Dim isSearchText1_Any As Boolean = False
    
    ' Get the selection values from the user selection.
    Dim selectedList As ArrayList = New ArrayList()
    
    Dim selectedValues As String = Nothing
    If Me.InSession(Me.NameFilter) Then
      selectedValues = CType(Me.GetFromSession(Me.NameFilter), String)
    End If

    If selectedValues IsNot Nothing Then
      Dim values() As String = selectedValues.Split(",") 
      Dim value As String 
      For Each value In values
            selectedList.Add(value)
      Next
    End If

    selectedList = Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, selectedList)
          ' Create a WhereClause object.
    Dim where As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause() 
      If selectedList Is Nothing OrElse selectedList.Count = 0 Then
      
      where.RunQuery = False

    Else
      Dim selectedValue As String
      For Each selectedValue In selectedList

        ' Form the where clause.
                where.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, selectedValue)
                					
      Next
    End If
          
    Return where
      
      End Function

        ''' <summary>
        ''' Reloads and rebinds, within one transaction, only when no error has been flagged and the
        ''' page is a refresh, the data changed, or a reset was requested. Exceptions here are shown
        ''' as an alert and not rethrown, and EndTransaction always runs.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      
      
      Try
        DbUtils.StartTransaction
        Me.RegisterPostback()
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
        ''' Saves filters, sort, paging and pending deletions to session. NameFilter selections are
        ''' joined with a leading comma, so Sales and HR become ',Sales,HR', the form the splitting
        ''' code in Control_Init expects.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
    
    MyBase.SaveControlsToSession()
  
        ' Save filter controls to values to session.
      
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        
        Dim SelectedVals As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
        Dim newVal As String = ""
        
        If SelectedVals IsNot Nothing Then
          For Each val As String In SelectedVals
            newVal = newVal & "," & val
          Next
        End If
        
        Me.SaveToSession(Me.NameFilter, newVal)
        Me.SaveToSession(Me.SearchText1, Me.SearchText1.Text)
        Me.SaveToSession(Me.ShowSelectedFilter, Me.ShowSelectedFilter.SelectedValue)
        If Not Me.CurrentSortOrder Is Nothing Then
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)    
    
  End Sub
  
        ''' <summary>
        ''' Writes the session copies read by the AJAX CreateWhereClause overload. The page's
        ''' AppRelativeVirtualPath goes into a plain session key, overwritten on every load; that
        ''' overload uses it to build the NameFilter_Ajax key.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
    
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        
            
        Dim SelectedVals1 As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
        Dim newVal1 As String = ""
        
        If SelectedVals1 IsNot Nothing Then
          For Each val As String In SelectedVals1
            newVal1 = newVal1 & "," & val
          Next
        End If
        
        Me.SaveToSession("NameFilter_Ajax", newVal1)
            
    
        Me.SaveToSession("SearchText1_Ajax", Me.SearchText1.Text)        
            
        HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
  End Sub

        ''' <summary>
        ''' Called from DataBind. The _Ajax copies written by SaveControlsToSession_Ajax are not
        ''' among the keys removed, so they stay readable by the AJAX where clause.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
    
    MyBase.ClearControlsFromSession()
  
        ' Clear filter controls values from the session.
      
        Me.RemoveFromSession(Me.OrderSort1)
        Me.RemoveFromSession(Me.NameFilter)
        Me.RemoveFromSession(Me.SearchText1)
        Me.RemoveFromSession(Me.ShowSelectedFilter)
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

    Me.RemoveFromSession(Me, "DeletedRecordIds")    
    
  End Sub
  
        ''' <summary>
        ''' Runs on postback after Control_Init, so view state overrides the sort restored from
        ''' session. The page index is restored except under infinite pagination; under its mobile
        ''' variant it is forced to 0 unless the query string contains 'InfiIframe'. Page size is
        ''' restored when present, and pending deletions are always taken from view state.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    
    MyBase.LoadViewState(savedState)
    
    Dim orderByStr As String = CType(ViewState("DepartmentsTableControl_OrderBy"), String)
    
    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
      Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
    End If
  
    
        Dim pager As Control = Me.FindControl("Pagination1")
        Dim SummarytextVal As String =""
        
        If pager IsNot Nothing Then            
            Dim txt As Control = pager.FindControl("_Summary")
            If txt IsNot Nothing Then
                ' The pager mode is read from the text of the pager's '_Summary' textbox.
                If CType(txt, TextBox).Text.Equals("Infinite Pagination") Then      
                    SummarytextVal="Infinite Pagination"
                End If
                If CType(txt, TextBox).Text.Equals("Infinite Pagination Mobile") Then      
                    SummarytextVal="Infinite Pagination Mobile"
                End If
            End If
        End If
                
        If Not SummarytextVal.Equals("Infinite Pagination") Then
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso SummarytextVal.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index")=0
            End If
            Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CType(pageIndexStr, Integer)
            End If
        End If
        Dim mobilePageIndexStr As String = CType(ViewState("Page_Size"), String)
    If mobilePageIndexStr IsNot Nothing Then
      Me.PageSize = CType(mobilePageIndexStr, Integer)
    End If
  
    Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
    
  End Sub
  
        ''' <summary>
        ''' Sort, page index, page size and pending deletions are written before the base call so
        ''' that they are part of the state it returns; LoadViewState reads the same keys.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
  
    If Me.CurrentSortOrder IsNot Nothing Then
      ViewState("DepartmentsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If
    
    ViewState("Page_Index") = PageIndex
    ViewState("Page_Size") = PageSize

    ViewState("DeletedRecordIds") = Me.DeletedRecordIds

    Return MyBase.SaveViewState()
    
  End Function
  
        ''' <summary>
        ''' Points NewButton1 at the add-department page in a popup. The URL is expanded by this
        ''' control and the page, then gets the encrypted popup style and the client id of the
        ''' postback tracker as its target. The click runs initializePopupPage2 and returns false,
        ''' so no server postback follows. Any failure, such as a missing tracker control, leaves
        ''' the button unchanged.
        ''' </summary>
        Public Overridable Sub SetNewButton1()
      '  NewButton1
      ' This is the basic logic that redirects on the click event to the new record page
      ' saving the controls state in the session to be retrieved when returning to this page
      ' If you do not want this behavior then override this method. 
      Try
        Dim NewRedirectURL as String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"    
                
        NewRedirectURL =  ModifyRedirectUrl(NewRedirectURL,"",True)
                NewRedirectURL = Page.ModifyRedirectUrl(NewRedirectURL,"",True)
                NewRedirectURL &= "&RedirectStyle=" & Page.Encrypt("Popup", True) &
                                  "&Target=" & Page.Encrypt(FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
        Dim NewJScript As String = ""
        NewJScript = "initializePopupPage2(document.getElementById('" & FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & NewRedirectURL & "', true, event);"

        Me.NewButton1.Attributes("onClick") = NewJScript & "return false;"      
      Catch
        ' Die silently. This method is optional.
      End Try
                                  
          End Sub
  
        Public Overridable Sub SetRefreshButton1()
    ' RefreshButton1 button
      
        End Sub
    
        Public Overridable Sub SetResetButton1()
    ' ResetButton1 button
      
        End Sub
    
        ''' <summary>
        ''' The click runs SubmitHRefOnce with the localized save message.
        ''' </summary>
        Public Overridable Sub SetSaveButton()
      ' SaveButton
      SaveButton.Attributes.Add ("onclick", "SubmitHRefOnce(this, """ + Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") + """);")
                          
          End Sub 
    
        Public Overridable Sub SetSearchButton1()
    ' SearchButton1 button
      
        End Sub
    
        Public Overridable Sub SetActions1Button()
    ' Actions1Button button
		
    End Sub
    
        Public Overridable Sub SetFilterButton1()
    ' FilterButton1 button
      
        End Sub
    
        ''' <summary>
        ''' The arrow shows a checkmark instead of the expand arrow whenever NameFilter or
        ''' ShowSelectedFilter has a value, marking that filters are active.
        ''' </summary>
        Public Overridable Sub SetFilters1Button()
    ' Filters1Button button
      Dim button as IThemeButtonWithArrow = CType(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
      button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            
      If IsValueSelected(Me.NameFilter) Then
        button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
      If IsValueSelected(Me.ShowSelectedFilter) Then
        button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
        End Sub


    
        ''' <summary>
        ''' Each pager handler changes PageIndex or DisplayLastPage and sets DataChanged, leaving
        ''' the reload to Control_PreRender; an exception is flagged on the page and shown as an
        ''' alert.
        ''' </summary>
        Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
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
        ''' The last page index itself is worked out in LoadData from the record count.
        ''' </summary>
        Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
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
        ''' No upper bound is checked here; past the end, LoadData finds an empty page and reloads
        ''' the last one.
        ''' </summary>
        Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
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
        ''' The typed page number is 1-based: size 25 and text '3' give PageIndex 2. Text that is
        ''' not a number throws and ends up in the alert.
        ''' </summary>
        Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
      Try
        Me.DataChanged = True

        Me.PageSize = Me.Pagination1.GetCurrentPageSize()
        Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
      End Try
    
        End Sub
    
        ''' <summary>
        ''' Nothing changes on page 0.
        ''' </summary>
        Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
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
        ''' Opens the add-department page as a popup after the postback. RedirectStyle from the
        ''' request, if any, is URL-encoded onto the URL, which is then expanded inside a
        ''' transaction. If expansion fails, the transaction is rolled back and no popup script is
        ''' registered. Otherwise controls are saved to session and a startup script opens the
        ''' popup, targeting the postback tracker.
        ''' </summary>
        Public Overridable Sub NewButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    
      
        Dim NavigateUrl As String 
        NavigateUrl = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"    
        
                If Me.Page.Request("RedirectStyle")<>""  Then
                   NavigateUrl &= "&RedirectStyle=" & Page.Server.UrlEncode(Me.Page.Request("RedirectStyle"))
                End If
        Dim CausesValidation As Boolean = True
        Dim ErrorMessage As String = ""
        Try
          DbUtils.StartTransaction
        
          NavigateUrl =  ModifyRedirectUrl(NavigateUrl,"",True)
                                    NavigateUrl = Page.ModifyRedirectUrl(NavigateUrl,"",True)


        Catch ex As Exception
          Page.RollBackTransaction(sender)
          CausesValidation = False
          Me.Page.ErrorOnPage = True
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
        If CausesValidation Then
          Page.ShouldSaveControlsToSession = true
                      NavigateUrl &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & 
                                            "&Target=" & Page.Encrypt(FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
          Dim jsScript As String = ""
          jsScript = "initializePopupPage2(document.getElementById('" & FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & NavigateUrl & "', true, event);"
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton1_Click", jsScript, True)
            
        End If
      
        End Sub
    
        ''' <summary>
        ''' Discards this position's pending checkbox changes and asks the outer
        ''' PositionsTableControl to reset, clearing its deletion list in both session and property,
        ''' so the whole grid is reloaded from the database. A page without PositionsTableControl
        ''' ends in the alert path.
        ''' </summary>
        Public Overridable Sub RefreshButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try
      ' Enclose all database retrieval/update code within a Transaction boundary
      Utils.DbUtils.StartTransaction()
      'This code should clear the add and remove values in the hidden variable tracking the rows. 
      DeleteValuesFromHiddenVariable()
      ' Setting Reset to True will ensure that the page is refreshed with database values.
      Dim PositionsControl As PositionsTableControl = CType(Me.Page.FindControlRecursively("PositionsTableControl"), PositionsTableControl)
      PositionsControl.ResetData = True
      'Code for Grid Behavior
      'This code empties the deleted records tracking.
      PositionsControl.RemoveFromSession(PositionsControl, "DeletedRecordIds")
      PositionsControl.DeletedRecordIds = Nothing
      
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
        End Sub
    
        ''' <summary>
        ''' Clears the name, sort and show-selected selections and the search text, drops this
        ''' position's pending changes, and resets the sort, then uses the one in session if
        ''' present. It then flags a reload.
        ''' </summary>
        Public Overridable Sub ResetButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try
        Utils.DbUtils.StartTransaction()
    
  Me.NameFilter.ClearSelection()
  Me.OrderSort1.ClearSelection()
  Me.SearchText1.Text = ""
  Me.ShowSelectedFilter.ClearSelection()
  ' This code should clear the add and remove values in the hidden variables.
  DeleteValuesFromHiddenVariable()
  ' Reset the sort
  Me.CurrentSortOrder.Reset()
  
  If (Me.InSession(Me, "Order_By")) Then
    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
  Else  
    Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
  End If

  Me.DataChanged = True
    
      
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
    
        End Sub
    
        ''' <summary>
        ''' The inner try commits, or rolls back and alerts on any failure, including one rethrown
        ''' by SaveData; the outer Finally always ends the transaction. SaveData is skipped when the
        ''' page reports a refresh. Rows are marked not new and deletions cleared only after a
        ''' successful commit.
        ''' </summary>
        Public Overridable Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try
        Dim row As DepartmentsTableControlRow
      Try
        Utils.DbUtils.StartTransaction()
    
        If (Not Me.Page.IsPageRefresh) Then
          ' This calls all the records. from all the pages.
          Me.SaveData()
        
        End If
  
        Page.CommitTransaction(sender)
        ' After the save the rows are no longer new.
        For Each row In Me.GetRecordControls()
          row.IsNewRecord = False
        Next
        Me.DeletedRecordIds = Nothing
    
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      End Try
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
        End Sub
    
        ''' <summary>
        ''' Flags a reload with the new search text and drops this position's pending checkbox
        ''' changes first.
        ''' </summary>
        Public Overridable Sub SearchButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try
        Utils.DbUtils.StartTransaction()
  
          ' Setting this property to true will reload the data on the page even though 
          ' the underlying data stored in the database has not changed. The data on the
          ' form gets reloaded from the database on a PostBack automatically. 
          ' There is no need to set this property to True in a PostBack.
        Me.DataChanged = True
        'This code should clear the add and remove values in the hidden variables.
        DeleteValuesFromHiddenVariable()
    
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
    
        End Sub
    
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
		Try   
    
      Catch ex As Exception
      
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
      End Try
    
        End Sub
    
        ''' <summary>
        ''' Same steps as SearchButton1_Click: flag a reload and drop this position's pending
        ''' changes.
        ''' </summary>
        Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As System.EventArgs)
      Try
        Utils.DbUtils.StartTransaction()
  
          ' Setting this property to true will reload the data on the page even though 
          ' the underlying data stored in the database has not changed. The data on the
          ' form gets reloaded from the database on a PostBack automatically. 
          ' There is no need to set this property to True in a PostBack.
        Me.DataChanged = True
        'This code should clear the add and remove values in the hidden variables.
        DeleteValuesFromHiddenVariable()
    
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
    
        End Sub
    
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
		Try   
    
      Catch ex As Exception
      
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
      End Try
    
        End Sub
    
        ''' <summary>
        ''' The selected value is upper-cased and split on spaces; the last word is the direction
        ''' and the rest names the column, which is mapped to its internal name when it equals a
        ''' column's Name. 'Name Asc' gives 'NAME ASC', the column part 'NAME' and the direction
        ''' 'ASC'. When the column exists, the sort is reset and that single column added, so one
        ''' column sorts at a time. A GeoOrderBy is first replaced by a plain OrderBy.
        ''' </summary>
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      
  Dim strVal As String = Me.OrderSort1.SelectedValue.ToUpper()
  Dim valArray() As String = Split(strVal, " ")
	
  If strVal <> "" Then
    strVal = strVal.Replace(valArray(valArray.Length - 1), "").TrimEnd()
	' Checks if the value in strVal is an internal name 
    For Each tempCol As BaseClasses.Data.BaseColumn In JobApplicationSystem.Business.DepartmentsTable.GetColumns()
    	If (tempCol.Name.ToUpper() = strVal) Then
    		strVal = tempCol.InternalName.ToString()
    	End If
    Next
  End If
  
  Dim item As OrderByItem = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(strVal))

  If item Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
    If JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(strVal) IsNot Nothing Then
      Me.CurrentSortOrder.Reset()
    End If
    If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
      Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False) 
    End If
    If (strVal <> "--PLEASE_SELECT--" AndAlso JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(strVal) IsNot Nothing) Then
    If (valArray(valArray.Length - 1).Contains("ASC")) Then
      Me.CurrentSortOrder.Add(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(strVal), OrderByItem.OrderDir.Asc)
    ElseIf (valArray(valArray.Length - 1).Contains("DESC")) Then
      Me.CurrentSortOrder.Add(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(strVal), OrderByItem.OrderDir.Desc)
    End If
  End If
  End If

  ' Setting this property to true will reload the data on the page even though 
  ' the underlying data stored in the database has not changed. The data on the
  ' form gets reloaded from the database on a PostBack automatically. 
  ' There is no need to set this property to True in a PostBack.
  Me.DataChanged = True
  
      
        End Sub
    
        ''' <summary>
        ''' A changed name selection only flags a reload; CreateWhereClause reads the selection at
        ''' that point.
        ''' </summary>
        Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      
  ' Setting this property to true will reload the data on the page even though 
  ' the underlying data stored in the database has not changed. The data on the
  ' form gets reloaded from the database on a PostBack automatically. 
  ' There is no need to set this property to True in a PostBack.
  Me.DataChanged = True

      
        End Sub
    
        ''' <summary>
        ''' Switching between all and included departments drops this position's pending changes in
        ''' a transaction committed on its own, then flags a reload.
        ''' </summary>
        Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
      Try
        Utils.DbUtils.StartTransaction()
  
            DeleteValuesFromHiddenVariable()
            
        Utils.DbUtils.CommitTransaction()
    
      Catch ex As Exception
        Utils.DbUtils.RollBackTransaction()
        Me.Page.ErrorOnPage = True
      
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      
        Utils.DbUtils.EndTransaction()
      End Try
          
          ' Setting this property to true will reload the data on the page even though 
          ' the underlying data stored in the database has not changed. The data on the
          ' form gets reloaded from the database on a PostBack automatically. 
          ' There is no need to set this property to True in a PostBack.
        Me.DataChanged = True
    
        End Sub
    

#End Region  'Section 2. Control Events

#Region "Section 3. Properties"
    
    ''' <summary>
    ''' The getter counts records once with the current join and where clause and caches the result.
    ''' The setter also derives TotalPages when PageSize is positive, so 23 records at 10 per page
    ''' give 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
      Get
  If _TotalRecords < 0 Then
    _TotalRecords = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
  End If

  Return _TotalRecords
      End Get
      Set (value As Integer)
        If PageSize > 0 Then
          TotalPages = CType(Math.Ceiling(CType(value, Double) / Me.PageSize), Integer)
        End If  
        
        _TotalRecords = value
      End Set
    End Property

    ''' <summary>
    ''' Computed on first read from TotalRecords, which may itself run the count query.
    ''' </summary>
    Public Property TotalPages() As Integer
      Get
        If _TotalPages < 0 Then
          Me.TotalPages = CType(Math.Ceiling(CType(TotalRecords, Double) / Me.PageSize), Integer)
        End If  
        Return _TotalPages
      End Get
      Set (value As Integer)
        _TotalPages = value
      End Set
    End Property

    Public Property DisplayLastPage() As Boolean
        Get
          Return _DisplayLastPage
        End Get
        Set(value As Boolean)
          _DisplayLastPage = value
        End Set
    End Property
        
    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(value As BaseClasses.Data.OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property


    ''' <summary>
    ''' Typed view of the base class's _DataSource; the getter casts it back to an array of
    ''' DepartmentsRecord.
    ''' </summary>
    Public Property DataSource() As JobApplicationSystem.Business.DepartmentsRecord()
        Get
            Return CType(Me._DataSource,JobApplicationSystem.Business.DepartmentsRecord())
        End Get
        Set
            Me._DataSource = Value
        End Set
    End Property
    
  ''' <summary>
  ''' Each control property below searches this control's tree by ID on every read. A missing
  ''' control gives Nothing, and a control of another type makes DirectCast throw.
  ''' </summary>
  Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
      End Get
      
   End Property

  Public ReadOnly Property FilterButton1() As IThemeButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "FilterButton1"), IThemeButton)
      End Get
      
   End Property

  Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
      End Get
      
   End Property

  Public ReadOnly Property NameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "NameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
      End Get
      
   End Property

  Public ReadOnly Property NameLabel1() As System.Web.UI.WebControls.Literal
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "NameLabel1"), System.Web.UI.WebControls.Literal)
      End Get
      
   End Property

  Public ReadOnly Property NewButton1() As System.Web.UI.WebControls.ImageButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "NewButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
      
   End Property

  Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
      End Get
      
   End Property

  Public ReadOnly Property Pagination1() As IPaginationModern
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
      End Get
      
   End Property

  Public ReadOnly Property RefreshButton1() As System.Web.UI.WebControls.ImageButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "RefreshButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
      
   End Property

  Public ReadOnly Property ResetButton1() As System.Web.UI.WebControls.ImageButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "ResetButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
      
   End Property

  Public ReadOnly Property SaveButton() As System.Web.UI.WebControls.ImageButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"), System.Web.UI.WebControls.ImageButton)
      End Get
      
   End Property

  Public ReadOnly Property SearchButton1() As System.Web.UI.WebControls.ImageButton
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "SearchButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
      
   End Property

  Public ReadOnly Property SearchText1() As System.Web.UI.WebControls.TextBox
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "SearchText1"), System.Web.UI.WebControls.TextBox)
      End Get
      
   End Property

  Public ReadOnly Property ShowSelectedFilter() As System.Web.UI.WebControls.DropDownList
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilter"), System.Web.UI.WebControls.DropDownList)
      End Get
      
   End Property

  Public ReadOnly Property ShowSelectedFilterLabel() As System.Web.UI.WebControls.Literal
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilterLabel"), System.Web.UI.WebControls.Literal)
      End Get
      
   End Property

  Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
      
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
      End Get
      
   End Property

#End Region  'Section 3. Properties
    
  ''' <summary>
  ''' URL expressions are expanded by the page, with this control passed in as the context.
  ''' </summary>
  Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
	    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
      
  Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
	    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
	End Function
      
   ''' <summary>
   ''' Runs only when AreAnyUrlParametersForMe reports parameters for this control. A URL containing
   ''' '{' then needs a checked row, or a localized no-record error is thrown; the first checked
   ''' row's record is used.
   ''' </summary>
   Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String  
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        
        If (needToProcess) Then
			      Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
            If (recCtl Is Nothing AndAlso url.IndexOf("{") >= 0) Then
               ' Localization.
               Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
			      Dim rec As JobApplicationSystem.Business.DepartmentsRecord = Nothing
            if recCtl IsNot Nothing Then
			        rec = recCtl.GetRecord()
            End If
			      return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
		return url
	End Function
  
   ''' <summary>
   ''' Same steps, with includeSession added: when True the call goes to the four-argument overload,
   ''' which does not take the flag; when False the flag is passed on.
   ''' </summary>
   Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        
        If (needToProcess) Then
			      Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
            If (recCtl Is Nothing AndAlso url.IndexOf("{") >= 0) Then
               ' Localization.
               Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
			      Dim rec As JobApplicationSystem.Business.DepartmentsRecord = Nothing
            if recCtl IsNot Nothing Then
			        rec = recCtl.GetRecord()
            End If
            If includeSession Then
			        return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else 
               return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
            End If
        End If
		return url
	End Function
  
      ''' <summary>
      ''' Position of the first checked row among GetRecordControls, or -1 when none is checked.
      ''' </summary>
      Public Overridable Function GetSelectedRecordIndex() As Integer
      Dim counter As Integer = 0
      Dim rc As DepartmentsTableControlRow
      For Each rc In Me.GetRecordControls()
        If rc.SelectRow1.Checked Then
          Return counter
        End If
          counter += 1
      Next
      return -1
    End Function


    ''' <summary>
    ''' The first checked row, or Nothing when none is checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As DepartmentsTableControlRow
    
    Dim selectedList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
    If selectedList.Length = 0 Then
      Return Nothing
    End If

    return selectedList(0)

  End Function


  ''' <summary>
  ''' Rows whose SelectRow1 exists and is checked, in GetRecordControls order.
  ''' </summary>
  Public Overridable Function GetSelectedRecordControls() As DepartmentsTableControlRow()
  
    Dim selectedList As ArrayList = New ArrayList(25)
    Dim recControl As DepartmentsTableControlRow
    For Each recControl  In Me.GetRecordControls()
      If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
        selectedList.Add(recControl)
      End If
    Next
    return DirectCast(selectedList.ToArray(GetType(DepartmentsTableControlRow)), DepartmentsTableControlRow())
  End Function

  ''' <summary>
  ''' Throws a localized error when no row is checked. With deferred deletion, each saved row is
  ''' recorded in DeletedRecordIds, and every selected row is hidden and unchecked, so the delete
  ''' happens in SaveData. Otherwise each row is deleted now and a reload from the database is
  ''' flagged.
  ''' </summary>
  Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    Dim recList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
    If recList.Length = 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
    End If
    
    Dim recCtl As DepartmentsTableControlRow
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

    
  ''' <summary>
  ''' Every DepartmentsTableControlRow under this control, in the order the recursive search returns
  ''' them.
  ''' </summary>
  Public Overridable Function GetRecordControls() As DepartmentsTableControlRow()
    Dim recList As New Generic.List(Of DepartmentsTableControlRow)()
    Dim recCtl As DepartmentsTableControlRow

    For Each recCtl In FindControlsRecursively(Me, "DepartmentsTableControlRow")
      recList.Add(recCtl)
    Next

    Return recList.ToArray()
  End Function


    
  ''' <summary>
  ''' The hosting page as BaseApplicationPage; the cast throws if the page is of another type.
  ''' </summary>
  Public ReadOnly Property Page() As BaseApplicationPage
      Get
          Return CType(MyBase.Page,BaseApplicationPage)
      End Get
  End Property
End Class
  
End Namespace
