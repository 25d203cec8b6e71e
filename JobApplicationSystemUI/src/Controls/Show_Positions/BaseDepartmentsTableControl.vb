' Drives a filterable, sortable, paged list of department records shown beside one position
' record. Ticking a row's check box links that department to the position through a job-openings
' row. Control_Init restores filter, sort and paging state from session on first load. Event
' handlers only change that state and set DataChanged or ResetData, and Control_PreRender then
' calls LoadData and then DataBind inside a transaction. Pending ticks live in two hidden fields
' as serialized lists of "departmentKey;positionKey" items: DataBind reads them to restore check
' boxes, SaveData turns them into job-openings inserts and deletes, and
' DeleteValuesFromHiddenVariable drops those of the current position.
Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports System
Imports System.Collections
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

#Region "Related Database Tables"
' This page is the Default View for the following primary tables.
'		Positions
'		This page is also the Add/Edit page for the following tables.
'		Departments (1:1 relationship)
'
#End Region


Namespace Controls.Show_Positions

Public Class BaseDepartmentsTableControl 
	Inherits BaseApplicationTableControl
		
		''' <summary>
		''' Bound with AddressOf to whichever overridable EvaluateFormula overload matches the
		''' library delegate's signature, so an override in a derived class is the one invoked
		''' through this delegate.
		''' </summary>
		Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

	#Region "Control Inializations"

		#Region "Initialize_Labels"

		#End Region

		#Region "Initialize Panels"

		#End Region

		#Region "Initialize_Controls"

		#End Region

	#End Region	
		
	#Region "Control Methods"

		#Region "Control Events"

		''' <summary>
		''' Each first-load block prefers a session value over a URL or default value, and treats
		''' the search-box placeholder text as no value. Sort and paging state are restored on every
		''' request here; on postbacks, LoadViewState runs later in the page lifecycle and overrides
		''' them.
		''' </summary>
		Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
			' Setup the filter and search events.
			
			If Not Me.Page.IsPostBack Then 
				Dim initialVal As String = ""
				' On first load the sort dropdown gets one item holding the saved value, so the
				' selection exists until PopulateOrderSort1 rebuilds the full list during
				' DataBind.
				If Me.InSession(Me.OrderSort1) Then
					initialVal = Me.GetFromSession(Me.OrderSort1)
				End If

				' Either spelling of the placeholder, the literal one or the localized resource,
				' is compared case-insensitively and counts as an empty filter.
				If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
					initialVal = ""
				End If

				If initialVal <> "" Then
					Me.OrderSort1.Items.Add(New ListItem(initialVal, initialVal))
					Me.OrderSort1.SelectedValue = initialVal
				End If
			End If


			If Not Me.Page.IsPostBack Then
				Dim initialVal As String = ""
				If Me.InSession(Me.NameFilter) Then
					initialVal = Me.GetFromSession(Me.NameFilter)
				Else
					' With nothing in session, the name list can be preset from a "Name"
					' query-string parameter, evaluated through the formula engine.
					initialVal = EvaluateFormula("URL(""Name"")")
				End If

				If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
					initialVal = ""
				End If

				If initialVal <> "" Then
					' The session value is a comma-joined list with a leading comma, as written by
					' SaveControlsToSession. Example: names A and B are stored as ",A,B" and split
					' into "", "A", "B". The empty first piece is skipped while index is still 0,
					' so only A and B are added.
					Dim nameFilterItemListFromSession() As String = initialVal.Split(","c)
					Dim index As Integer = 0
					For Each item As String In nameFilterItemListFromSession
						If index = 0 AndAlso item.ToString().Equals("") Then
							Continue For
						End If
						Me.NameFilter.Items.Add(item)
						' index counts only the items actually added, so it always points at the
						' item just appended.
						Me.NameFilter.Items(index).Selected = True
						index += 1
					Next
					' Marks every restored item selected, because all of them make up the active
					' name filter.
					For Each filterItem As ListItem In Me.NameFilter.Items
						filterItem.Selected = True
					Next
				End If
			End If

			If Not Me.Page.IsPostBack Then
				Dim initialVal As String = ""
				If Me.InSession(Me.SearchText) Then
					initialVal = Me.GetFromSession(Me.SearchText)
				End If

				If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
					initialVal = ""
				End If

				If initialVal <> "" Then
					Me.SearchText.Text = initialVal
				End If
			End If

			If Not Me.Page.IsPostBack Then
				Dim initialVal As String = ""
				If Me.InSession(Me.ShowSelectedFilter) Then
					initialVal = Me.GetFromSession(Me.ShowSelectedFilter)
				Else
					' The default is the literal "--Included--". On a first visit with nothing in
					' session, the list therefore shows only departments already linked to the
					' position, through the join and where clause built later.
					initialVal = EvaluateFormula("""--Included--""")
				End If

				If initialVal <> "" Then
					Me.ShowSelectedFilter.Items.Add(New ListItem(initialVal, initialVal))
					Me.ShowSelectedFilter.SelectedValue = initialVal
				End If
			End If

			' A saved sort is kept as an XML string. Without one, a fresh OrderBy is used.
			If InSession(Me,"Order_By")  Then
				Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
			Else
				Me.CurrentSortOrder = New OrderBy(true,false)
			End If

			' Setup default pagination settings.
			Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
			' The defaults apply only when session holds no value: 10 rows per page, starting at
			' the first page. CInt throws if a stored value is not numeric.
			Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
		End Sub
		
		''' <summary>
		''' Event handlers added in code are not kept between requests, so they are attached again
		''' on every Load, before postback Click and SelectedIndexChanged events fire. The current
		''' filter values are first written to session for the type-ahead overload of
		''' CreateWhereClause.
		''' </summary>
		Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			' Setup the pagination events.

			Me.SaveControlsToSession_Ajax()			

			AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
			AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
			AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
			AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
			AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

			' Control Initializations.
			' Initialize the control properties here to appropriate default values.

			' Check if the User has permissions to access to the Table represented by
			' this table control.

			Dim allow as String = ""

			' Setup the button events.

			AddHandler NewButton.Click , AddressOf NewButton_Click

			AddHandler RefreshButton.Click , AddressOf RefreshButton_Click

			AddHandler ResetButton.Click , AddressOf ResetButton_Click

			AddHandler SaveButton.Click , AddressOf SaveButton_Click

			AddHandler SearchButton.Click , AddressOf SearchButton_Click

			AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click

			AddHandler FilterButton1.Button.Click, AddressOf FilterButton1_Click

			AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click

			' Setup events for filter and sort.

			AddHandler OrderSort1.SelectedIndexChanged , AddressOf OrderSort1_SelectedIndexChanged

			AddHandler NameFilter.SelectedIndexChanged, AddressOf NameFilter_SelectedIndexChanged

			AddHandler ShowSelectedFilter.SelectedIndexChanged , AddressOf ShowSelectedFilter_SelectedIndexChanged

			' Startup script shows the localized placeholder in the search box, addressed by
			' client ID. The fixed key stops the script from being emitted twice in one response.
			ScriptManager.RegisterStartupScript(Me,Me.GetType(),"SearchTextSearchBoxText", "setSearchBoxText(""" +  BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + """, """ + SearchText.ClientID + """);", True)
		End Sub
		
		#End Region

		''' <summary>
		''' Fills DataSource with the current page of departments. It builds the join and where
		''' clause, returns an empty list if the where clause says not to run, picks the page index,
		''' fetches that page, and lets AddNewRecords prepend rows for new records. Any failure is
		''' rethrown as a new exception whose message has the inner message appended.
		''' </summary>
		Public Overridable Sub LoadData()
		
		Try 
			' Read data from database. Returns an array of records that can be assigned
			' to the DataSource table control property.
			
			' The WHERE clause will be empty when displaying all records in table.
			Dim join As CompoundFilter = CreateCompoundJoinFilter()
			Dim wc As WhereClause = CreateWhereClause()
			' A where clause with RunQuery False yields an empty array and zero totals, so the
			' pager shows no pages.
			If wc IsNot Nothing AndAlso Not wc.RunQuery Then ' this is the case where we are not going to display anything.
				Dim emptyList As ArrayList = New ArrayList(0)
				DataSource = CType(emptyList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
				AddNewRecords()
				_TotalRecords = 0
				_TotalPages = 0
				Exit Sub
			End If

			' Call OrderBy's GetOrderBy method passing this table control instance to it.
			' GetOrderBy method builds OrderBy instance and returns it. It uses controls data to
			' setup sort expressions and directions.
			Dim orderBy As OrderBy = CreateOrderBy()

			' Get the pagesize from the pagesize control.
			Me.GetPageSize()

			' Get the total number of records to be shown.
			If Me.DisplayLastPage Then
				' Last-page jump. The record count is queried only while _TotalRecords is still
				' the -1 sentinel, and the index is ceiling(total / size) - 1. Example: 23 records
				' at size 10 give ceiling(2.3) = 3, so PageIndex becomes 2. With 0 records the
				' index is -1, which the clamp below raises to 0.
				Dim totalRecords As Integer = If(_TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords) 
				Dim lastPage As Integer = CInt(Math.Ceiling(CDbl(totalRecords) / CDbl(PageSize )))
				Me.PageIndex = lastPage - 1
			End If
	
			' Get the pageindex from the page index hidden variable.
			If Me.PageIndex < 0 Then
				' Clamps a negative index or a non-positive size, such as one restored from
				' session, view state or the pager.
				Me.PageIndex = 0
			End If
			If Me.PageSize < 1 Then
				Me.PageSize = 1
			End If

			' Retrieve the records and set the table DataSource.
			' Only PageSize records are fetched starting at PageIndex (zero based).
			If AddNewRecord > 0 Then
				' When rows are being added, the database is not queried again. Saved rows are
				' rebuilt from their own controls and their edited values are collected into
				' UIData, so unsaved edits survive and AddNewRecords can put blank rows in front.
				Dim newRecordList As ArrayList = New ArrayList
	
				Dim recCtl As DepartmentsTableControlRow
				For Each recCtl In Me.GetRecordControls()
					If Not recCtl.IsNewRecord Then
						recCtl.DataSource = recCtl.GetRecord()
						recCtl.GetUIData()
						newRecordList.Add(recCtl.DataSource)
						UIData.Add(recCtl.PreservedUIData())
					End If
				Next
				DataSource = CType(newRecordList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
			Else
				DataSource = Me.GetRecords(join, wc, orderBy, Me.PageIndex, Me.PageSize)
			End If
			' If the requested page came back without stored records, for example after Next past
			' the end or after deletions, the load runs once more with DisplayLastPage set. The
			' second call cannot recurse again because the flag is then True.
			If DbUtils.GetCreatedRecords(DataSource).Length = 0 AndAlso Not DisplayLastPage Then
				DisplayLastPage = True
				LoadData
				Exit Sub
			End If
			AddNewRecords()

		Catch ex As Exception
			' The new exception wraps ex.InnerException rather than ex, so its message carries
			' both the outer and the inner text.
			Dim msg As string = ex.Message
			If Not ex.InnerException Is Nothing Then
				msg = msg & " InnerException: " & ex.InnerException.Message
			End If
			Throw new Exception(msg, ex.InnerException)

		End Try
		End Sub

		''' <summary>
		''' Fetches one page of departments. selectList starts empty and nothing here adds to it, so
		''' the static table call is taken. The column-limited branch runs only if an override fills
		''' the list.
		''' </summary>
		Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.DepartmentsRecord()
			' The where clause will be modified to further filter the records to be retrieved.
			
			' Build a list of columns that are required to be retrieved for this request
			' to cut down on the overall data size retrieved.
			Dim selectList As New BaseClasses.Data.ColumnList
			

			If selectList.Count = 0 Then
				Return JobApplicationSystem.Business.DepartmentsTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
			End If

			Dim table As New JobApplicationSystem.Business.DepartmentsTable
			table.SelectedColumns.Clear()
			table.SelectedColumns.AddRange(selectList)		

			' Set ExpandForeignKeys property to false to request that minimum foreign table columns populated in current record.
			' This value of record is in turn used to setup values in child record.

			orderBy.ExpandForeignKeyColums = False
			Dim recList As ArrayList = table.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
				Return CType(recList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
		End Function

		''' <summary>
		''' Counts matching departments with the same join and where clause that GetRecords uses. It
		''' takes the static path for the same reason.
		''' </summary>
		Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause) As Integer
			' Build a list of columns that are required to be retrieved for this request
			' to cut down on the overall data size retrieved.
			Dim selectList As New BaseClasses.Data.ColumnList
			

			If selectList.Count = 0 Then
				Return JobApplicationSystem.Business.DepartmentsTable.GetRecordCount(join, [where])
			End If

			Dim table As New JobApplicationSystem.Business.DepartmentsTable
			table.SelectedColumns.Clear()
			table.SelectedColumns.AddRange(selectList)		

			Return CType(table.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing), Integer)
		End Function
		
		''' <summary>
		''' Binds the rows, then restores each row's check box. An entry in the hidden "selected"
		''' list ticks the box and an entry in the "unselected" list clears it. A row in neither
		''' list is ticked only if a job-openings row already links that department to the parent
		''' position. Session filter values are removed right after the base bind.
		''' </summary>
		Public Overrides Sub DataBind()
			' The DataBind method binds the user interface controls to the values from the
			' record(s).  In most cases, this method should not be overridden.  To customize
			' the interface, modify the RecordControl.  (This template also supports alternate
			' UI architectures.  In those cases, this method may need to be overridden.)

			' Call the base class's method first.
		   MyBase.DataBind()
			Me.ClearControlsFromSession()

			If DataSource Is Nothing Then
				Return
			End If

			' Setup the pagination controls.
			BindPaginationControls()

			' Bind the repeater with the list of records to expand the UI.
			Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
			' Without the repeater nothing more is bound, so the filter and button setup below is
			' skipped as well.
			If rep Is Nothing Then  Return 
			rep.DataSource = DataSource
			rep.DataBind()

					
			Dim index As Integer = 0
			Dim recCtl As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow
			Dim parentControlPrimaryKey As String = Me.GetParentControlPrimaryKey()
			Dim selectedRecords As New ListItemCollection()
			Dim unSelectedRecords As New ListItemCollection()		
			Me.GetValuesFromHiddenVariable(selectedRecords, unSelectedRecords)
			For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
				' Loop through all rows in the table, set its DataSource and call DataBind().
				recCtl = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
				' DataSource and the repeater items share one order. index therefore pairs each
				' row with its record, and with its preserved UI data when UIData holds that many
				' entries.
				recCtl.DataSource = DataSource(index)
				If Me.UIData.Count > index Then
					recCtl.PreviousUIData = Me.UIData(index)
				End If
				recCtl.DataBind()
				Dim cblValue As String = CType(recCtl.GetRecord(),JobApplicationSystem.Business.BaseDepartmentsRecord).ID0.ToString()

				Dim isExist As Boolean = false
				If Not (IsNothing(selectedRecords)) Then
					For Each selectedItem as ListItem In selectedRecords
						Dim splittedArr As String() = selectedItem.ToString().Split(";"c)
						' Each hidden-list item reads "departmentKeyXml;positionKeyXml", and it
						' applies only when both IDs match this row and the current parent. The
						' unselected list is checked after the selected one, so an item found in
						' both lists leaves the box cleared.
						If cblValue = KeyValue.XmlToKey(splittedArr(0)).ColumnValueByName("ID") AndAlso parentControlPrimaryKey = KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
							recCtl.SelectRow1.Checked = True
							isExist = True
						End If
					Next
				End If

				If Not (IsNothing(unSelectedRecords)) Then
					For Each selectedItem as ListItem In unSelectedRecords
						Dim splittedArr As String() = selectedItem.ToString().Split(";"c)
						If cblValue = KeyValue.XmlToKey(splittedArr(0)).ColumnValueByName("ID") AndAlso parentControlPrimaryKey = KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
							recCtl.SelectRow1.Checked = False
							isExist = True
						End If
					Next
				End If

				' With no pending choice, the tick mirrors the database. It counts job openings
				' with JobPosition equal to the parent key and DepartmentID equal to this
				' department, and ticks the box when the count is above zero.
				If Not isExist Then
					Dim wc As WhereClause = New WhereClause
					Dim join As CompoundFilter = New CompoundFilter
					wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, parentControlPrimaryKey)
					wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, cblValue)
					If JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(join,wc) > 0 Then
						recCtl.SelectRow1.Checked = True
					Else
						recCtl.SelectRow1.Checked = False
					End If
				End If

				' Rows queued for deferred deletion stay bound but are hidden.
				recCtl.Visible = (Not InDeletedRecordIds(recCtl))
				index	+= 1
			Next
		
			' Only the first row's Name and Photo1 control IDs are collected, because of Exit For,
			' and they are passed to InitializeDuplicateItems in the base class.
			Dim arg As New ArrayList
			For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
				Dim recControl As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
				' Call the Set methods for each controls in the poplated Repeater Item(table row)
				' if set methods require to add any dependent values.

				arg.Add(recControl.Name.ID)
				arg.Add(recControl.Photo1.ID)
				Exit For
			Next
			MyBase.InitializeDuplicateItems(arg)

			' Filter lists, the sort list and button scripts are rebuilt after the rows, so they
			' reflect the current session values and selection.
			Me.SetNameFilter()
			Me.SetNameLabel1()
			Me.SetOrderSort1()
			Me.SetSearchText()
			Me.SetShowSelectedFilterLabel()
			Me.SetSortByLabel1()
			Me.SetNewButton()
			Me.SetRefreshButton()
			Me.SetResetButton()
			Me.SetSaveButton()
			Me.SetSearchButton()
			Me.SetActions1Button()
			Me.SetFilterButton1()
			Me.SetFilters1Button()
			Me.SetShowSelectedFilter()

			'ADDED CLIENT SCRIPTS FOR EACH FORMULA CONTROL.
			SetFormulaControls()
			
			Me.SetFilters1Button()

		End Sub
		
		''' <summary>
		''' Hook for formula and summary controls. It does nothing here.
		''' </summary>
		Public Overridable Sub SetFormulaControls()
			' Put formula and summary formula setting code here.

		End Sub



		''' <summary>
		''' Finds SaveButton by ID anywhere under this control and hands it to the page's
		''' RegisterPostBackTrigger.
		''' </summary>
		Public Overridable Sub RegisterPostback()
			 Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
		End Sub  

		#Region "EvaluateFormulaMethods"

		' EvaluateFormulas in the inherited classes so that any changes in method signature does not impact
		' inherited classes.

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
			
			' All the shorter EvaluateFormula overloads end here. This one reuses the given
			' evaluator or creates one, clears its variables, loads the supplied ones, and
			' evaluates with the given record and this control as caller. A Nothing result becomes
			' "". A format is applied only when one is given and the formula holds no "Format("
			' call of its own; otherwise the result is returned as plain text.
			If e Is Nothing Then
				e = new FormulaEvaluator()
			End If

			' Clear all previous variables set in the FormulaEvaluator instance.
			e.Variables.Clear()

			' Setup local variables.  These values are specified from the HashTable 'variables'
			' passed in to this method.  Each key is the variable name.
			If Not variables Is Nothing Then
				For Each pair As KeyValuePair(Of String, Object) In variables
					e.Variables.Add(pair.Key, pair.Value)
				Next
			End If
			
			e.DataSource = dataSourceForEvaluate
			e.CallingControl = Me

			Dim o As Object = e.Evaluate(formula)
			If o Is Nothing Then 
				Return "" 
			Else 
				If Not String.IsNullOrEmpty(format)  AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
					Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
				Else 
					Return o.ToString()
				End If
			End If
		End Function 

	
		''' <summary>
		''' The overloads below fill every missing argument with Nothing, and includeDS with True
		''' unless it is passed, then call the full overload.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, nothing)
		End Function 

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, nothing)
		End Function 

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord, ByVal format As String) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, nothing, true, Nothing)
		End Function 

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), e As FormulaEvaluator) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, nothing, variables, true, e)
		End Function 

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseClasses.Data.BaseRecord) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, Nothing)
		End Function
		
		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS as Boolean) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
		End Function
		
		''' <summary>
		''' Used by Control_Init with a formula alone, such as a URL lookup or a quoted literal.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, true, Nothing)
		End Function

		#End Region

		' Reset the filters, search, sort and pagination controls.
		Public Overridable Sub ResetControl()
			' Clears every filter and the search text. The sort is then reloaded from session when
			' saved, or replaced by a fresh default, and the list returns to the first page.
			' Unlike ResetButton_Click, this leaves the hidden pending-tick lists and DataChanged
			' untouched.
			Me.NameFilter.ClearSelection()
			Me.OrderSort1.ClearSelection()
			Me.ShowSelectedFilter.ClearSelection()
			Me.SearchText.Text = ""
			Me.CurrentSortOrder.Reset()
			If InSession(Me,"Order_By")  Then
				Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
			Else
				Me.CurrentSortOrder = New OrderBy(true,false)
			End If
			PageIndex = 0
		End Sub
		
		''' <summary>
		''' Only the page index is reset; filters and sort stay as they are.
		''' </summary>
		Public Overridable Sub ResetPageControl()
			' Reset the pagination controls.
			PageIndex = 0
		End Sub
	
		#Region "Event Handlers"

	
		''' <summary>
		''' Sets the pager text and button states. _TotalPages is read directly, so no count query
		''' runs here. A value of -1 (not yet computed) enables Next and Last, 0 disables them, and
		''' any other value disables them on the last page. Example: 3 pages at PageIndex 2 disable
		''' Next and Last, while First and Previous stay enabled.
		''' </summary>
		Protected Overridable Sub BindPaginationControls()
			' Setup the pagination controls.

 
			If DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
				' Shows a 1-based page number, or 0 when the page holds no stored records.
				Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
			Else	
				Pagination.CurrentPage.Text = "0"
			End If
			Pagination.PageSize.Text = PageSize.ToString()

			' Next and Last buttons are enabled or disabled based on
			' Total Pages value. 
			Pagination.FirstPage.Enabled = Not (PageIndex = 0)
			If _TotalPages < 0 Then
			   Pagination.LastPage.Enabled = True
			ElseIf _TotalPages = 0 Then
			   Pagination.LastPage.Enabled = False
			Else
			   Pagination.LastPage.Enabled = Not (PageIndex = TotalPages - 1)
			End If

			If _TotalPages < 0 Then
				Pagination.NextPage.Enabled = True
			ElseIf _TotalPages = 0 Then
			   Pagination.NextPage.Enabled = False
			Else
			   Pagination.NextPage.Enabled = Not (PageIndex = TotalPages - 1)
			End If
			 
			Pagination.PreviousPage.Enabled = Not (PageIndex = 0)

		End Sub


		''' <summary>
		''' Returns the parent position's ID as text, found by searching the whole page for
		''' "PositionsRecordControl". It returns "" when that control is missing, holds no record,
		''' or holds a record not yet stored (IsCreated False). Callers treat "" as having no
		''' parent, so the join and the "included" condition are skipped.
		''' </summary>
		Public Overridable Function GetParentControlPrimaryKey() As String
			Dim positionsRecordControlCtrl As PositionsRecordControl
			positionsRecordControlCtrl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "PositionsRecordControl"), PositionsRecordControl)
			Dim parentPrimaryKey As String = ""
			If Not IsNothing(positionsRecordControlCtrl) AndAlso Not IsNothing(positionsRecordControlCtrl.GetRecord()) AndAlso CType(positionsRecordControlCtrl.GetRecord(),BaseClasses.Data.BaseRecord).IsCreated Then
				parentPrimaryKey = CType(positionsRecordControlCtrl.GetRecord(),JobApplicationSystem.Business.BasePositionsRecord).ID0.ToString()
			End If
			Return parentPrimaryKey
		End Function

		''' <summary>
		''' Removes the pending-tick entries of the current parent position from both hidden fields
		''' and keeps those of other positions. Each list is written back as JSON, or as "" when
		''' nothing remains. Example: entries for positions 5 and 7, with parent 5, leave only the
		''' position-7 entries. DataChanged is set so the list reloads.
		''' </summary>
		Public Overridable Sub DeleteValuesFromHiddenVariable()
			Dim item As System.Web.UI.WebControls.ListItem		
			Dim addRecordsHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden
			Dim removeRecordsHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden		

			Dim parentPrimaryKey As String = GetParentControlPrimaryKey()

			Dim addRecords As New ListItemCollection()
			Dim removeRecords As New ListItemCollection()
			Dim addRecordsForDelete As New ListItemCollection()
			Dim filteredRemoveRecords As New ListItemCollection()
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
			' The converter lets JavaScriptSerializer read and write ListItemCollection, the form
			' in which the hidden fields hold their lists.
			serializer.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
			addRecordsHiddenField = CType(Page.FindControlRecursively("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
			
			If Not IsNothing(addRecordsHiddenField)
				addRecords = serializer.Deserialize(Of ListItemCollection)(addRecordsHiddenField.Value)
			End If

			removeRecordsHiddenField = CType(Page.FindControlRecursively("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
			
			If Not IsNothing(removeRecordsHiddenField)
				removeRecords = serializer.Deserialize(Of ListItemCollection)(removeRecordsHiddenField.Value)
				
			End If			

		
			If Not IsNothing(addRecords) Then
				For Each item In addRecords
					Dim splittedArr As String() = item.ToString().Split(";"c)
					' The second half of each "departmentKey;positionKey" item is compared with
					' the parent key to decide whether the entry is kept.
					If parentPrimaryKey <> KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
						addRecordsForDelete.Add(item)					
					End If
				Next
			End If


			If Not IsNothing(removeRecords) Then
				For Each item In removeRecords
					Dim splittedArr As String() = item.ToString().Split(";"c)
					If parentPrimaryKey <> KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
						filteredRemoveRecords.Add(item)
					End If
				Next
			End If

			If filteredRemoveRecords.Count > 0 Then
				removeRecordsHiddenField.Value = serializer.Serialize(filteredRemoveRecords)
			Else 
				removeRecordsHiddenField.Value = ""
			End If

			If addRecordsForDelete.Count > 0 Then
				addRecordsHiddenField.Value = serializer.Serialize(addRecordsForDelete)
			Else
				addRecordsHiddenField.Value = ""
			End If

			DataChanged = True
			
		End Sub

		''' <summary>
		''' Reads both hidden fields, found with this control's FindControl, and deserializes them
		''' into the ByRef arguments, replacing whatever the caller passed in.
		''' </summary>
		Public Overridable Sub GetValuesFromHiddenVariable(ByRef addVar As ListItemCollection, ByRef removeVar As ListItemCollection)
			
			' Get selected selectedRecords and not selected removedRecords			
			Dim addRecordsHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden
			Dim removeRecordsHiddenField As System.Web.UI.HtmlControls.HtmlInputHidden		
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
			serializer.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
			addRecordsHiddenField = CType(Me.FindControl("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
			addVar = serializer.Deserialize(Of ListItemCollection)(addRecordsHiddenField.Value)

			removeRecordsHiddenField = CType(Me.FindControl("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
			removeVar = serializer.Deserialize(Of ListItemCollection)(removeRecordsHiddenField.Value)

		End Sub

		''' <summary>
		''' Applies the pending ticks for the current position, then saves or deletes the rows. The
		''' tick step runs only when the session value "SelectRow1DataChanged" is non-empty, and it
		''' writes to job openings only when that value equals "True". Entries whose position key
		''' differs from the parent are left untouched.
		''' </summary>
		Public Overridable Sub SaveData()
			Dim selectedRecords As New ListItemCollection()
			Dim unSelectedRecords As New ListItemCollection()	
			GetValuesFromHiddenVariable(selectedRecords, unSelectedRecords)		
			Dim recCtl As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow
			' CStr of a missing session entry gives Nothing, which IsNullOrEmpty treats the same
			' as "".
			Dim recordChanged As String = CStr(HttpContext.Current.Session("SelectRow1DataChanged"))

			If Not String.IsNullOrEmpty(recordChanged) Then
				If recordChanged.Equals("True") Then
					Dim parentPrimaryKey As String = ""
					Dim cblValue As String = ""
					parentPrimaryKey = GetParentControlPrimaryKey()
					Try	
						If Not (IsNothing(selectedRecords)) Then
							For Each selectedItem as ListItem In selectedRecords
				
								Dim splittedArr As String() = selectedItem.ToString().Split(";"c)
								' Part 0 of the item holds the department key XML; its ID is the
								' department to link.
								cblValue = KeyValue.XmlToKey(splittedArr(0).ToString()).ColumnValueByName("ID")
								If parentPrimaryKey = KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
									Dim wc As WhereClause = New WhereClause
									Dim join As CompoundFilter = New CompoundFilter
									wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, parentPrimaryKey)
									wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, cblValue)
									' A job-openings row is inserted only when none links this
									' pair yet, so ticking the same department again creates no
									' duplicate. The new record gets only DepartmentID and
									' JobPosition, parsed from their text values.
									If JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(join, wc) = 0 Then
										Dim recordX As New JobApplicationSystem.Business.JobOpeningsRecord()
										recordX.Parse(cblValue, recordX.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID"))
										recordX.Parse(parentPrimaryKey, recordX.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition"))
										recordX.Save()
									End If
								End If
							Next
						End If

						If Not (IsNothing(unSelectedRecords)) Then
							For Each selectedItem as ListItem In unSelectedRecords
				
								Dim splittedArr As String() = selectedItem.ToString().Split(";"c)
								cblValue = KeyValue.XmlToKey(splittedArr(0).ToString()).ColumnValueByName("ID")
								If parentPrimaryKey = KeyValue.XmlToKey(splittedArr(1)).ColumnValueByName("ID") Then
									Dim key As BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue()
									key.AddElement(JobApplicationSystem.Business.JobOpeningsTable.Instance.JobPositionColumn.InternalName, parentPrimaryKey)
									key.AddElement(JobApplicationSystem.Business.JobOpeningsTable.Instance.DepartmentIDColumn.InternalName, cblValue)
									Dim wc As WhereClause = New WhereClause
									Dim join As CompoundFilter = New CompoundFilter
									wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, parentPrimaryKey)
									wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, cblValue)
									' The delete key needs the job-openings primary key, so the
									' first matching ID0 is fetched. Nothing is deleted when no
									' matching row exists.
									Dim pkValue() As String = JobApplicationSystem.Business.JobOpeningsTable.GetValues(JobApplicationSystem.Business.JobOpeningsTable.Instance.ID0Column, wc, Nothing, 1)

									If pkValue.Length > 0 AndAlso JobApplicationSystem.Business.JobOpeningsTable.GetRecordCount(join, wc) > 0 Then
										key.AddElement(JobApplicationSystem.Business.JobOpeningsTable.Instance.ID0Column.InternalName, pkValue(0))
										JobApplicationSystem.Business.JobOpeningsTable.DeleteRecord(key)
									End If
								End If
							Next
						End If
						
					Catch ex As Exception
						' Errors in applying the ticks are shown in an alert and rethrown, so the save is rolled back.
						' ErrorOnPage then stops PreRender from reloading, so the posted state
						' stays on screen.
						Page.ErrorOnPage = True

						' Report the error message to the end user
						BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
						Throw
					Finally
					End Try
				End If
				' The flag is reset to "False" and this position's pending items are dropped
				' once the ticks above have been applied.
				HttpContext.Current.Session.Remove("SelectRow1DataChanged")
				HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
				' This is reached whenever the session value was non-empty, including "False".
				' This position's pending entries are therefore dropped even when no ticks were
				' applied above.
				DeleteValuesFromHiddenVariable()
				
			End If

		
			' Rows queued for deletion are deleted now, and the other visible rows save their own
			' data. Hidden rows that are not in the deleted list are skipped.
			For Each recordControl As DepartmentsTableControlRow In Me.GetRecordControls()
			
				If Me.InDeletedRecordIds(recordControl) 
					recordControl.Delete()
				ElseIf recordControl.Visible Then				
					recordControl.SaveData()
				End If
			Next
			
			' DataChanged should be set to true everytime new data is saved so as the updated data can be displayed right.

			DataChanged = True
			' Forces a fresh query in PreRender and ends the added-row state: every row stops
			' being new and the deferred-deletion list is cleared.
			ResetData = True
			For Each recCtl In Me.GetRecordControls()
				recCtl.IsNewRecord = False
			Next
			DeletedRecordIds = Nothing				
		End Sub


		''' <summary>
		''' Adds a join from departments to job openings only while the "included" filter holds a
		''' value and the parent key is known. CreateWhereClause adds its JobPosition condition
		''' under the same test, and that condition needs this join to reach the job-openings
		''' column.
		''' </summary>
		Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
			Dim compoundJoinFilter as CompoundFilter = New CompoundFilter()		

			If Not IsNothing(Page) Then
				Dim parentControlPrimaryKey As String = GetParentControlPrimaryKey()
				If MiscUtils.IsValueSelected(Me.ShowSelectedFilter) AndAlso Not String.IsNullOrEmpty(parentControlPrimaryKey) Then
					compoundJoinFilter.AddJoin(JobApplicationSystem.Business.DepartmentsTable.ID0, Nothing, JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, Nothing)
				End If
				
			End If
			
			Return compoundJoinFilter
		End Function 

		''' <summary>
		''' The sort is the state held in CurrentSortOrder. OrderSort1 changes it, and session or
		''' view state restores it.
		''' </summary>
		Public Overridable Function CreateOrderBy() As OrderBy		
			Return CurrentSortOrder
		End Function

		''' <summary>
		''' Builds the where clause from the name filter, the search box and the "included" filter,
		''' ANDed together. The shared table instance's InnerFilter is cleared first, so a filter
		''' set earlier on that instance does not carry into this query.
		''' </summary>
		Public Overridable Function CreateWhereClause() As WhereClause
			JobApplicationSystem.Business.DepartmentsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = New WhereClause()
			Dim selectedValue as String
			' CreateWhereClause Code for the Search & Filter Panel.

			Dim whereClauseFilter1 As WhereClause			

			' By default, the NearBy filter is disabled and the UI is to be provided by
			' the application developer.
			' This can be changed to automatically create the UI for this filter.
			'
			Dim alreadyUsed As Boolean = False
			Dim alreadyAdded As Boolean = False
			Dim selectedItem As System.Web.UI.WebControls.ListItem
			If Utils.MiscUtils.IsValueSelected(NameFilter) Then
				alreadyUsed = True

				' Selected names are counted first, because "--ANY--" and "--PLEASE_SELECT--" are
				' unselected only when some other item is selected too. Example: selecting
				' "--ANY--", "Sales" and "IT" gives Name = Sales OR Name = IT.
				Dim selectedIndex As Integer=0
				For Each selectedItem In NameFilter.Items
					If selectedItem.Selected Then
						selectedIndex += 1
					End If
				Next

				' If the normal selected items contains a value for a lookup going to the same table, 
				' then create a "empty" whereclause to retrieve everything.
				whereClauseFilter1 = new WhereClause()


				For Each selectedItem In NameFilter.Items
					If selectedItem.Selected Then
						If selectedItem.Value = "--ANY--" OrElse _
								selectedItem.Value = "--PLEASE_SELECT--" Then
		
							If selectedIndex > 1 Then
								selectedItem.Selected = False
							End If
						End If
					End If
					If selectedItem.Selected Then
	 					whereClauseFilter1.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, selectedItem.Value, False, False)
					End If

				Next

				' The OR group is ANDed in as one unit, so the names combine with the other
				' filters as (Name = a OR Name = b) AND the rest.
				wc.iAND(whereClauseFilter1)
			End If


			' Filter1 Panel 

			If MiscUtils.IsValueSelected(Me.SearchText) Then
				' The placeholder text, or text that starts with it, means no search.
				If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
					Me.SearchText.Text = ""
				Else If Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
					Me.SearchText.Text = ""
				Else
					' Type-ahead suggestions can carry "..." at either end, and it is removed
					' before searching. A trailing ellipsis also drops the partial word in front
					' of it. Example: "Sales Dep..." becomes "Sales Dep", the scan back stops at
					' the space at index 5, and the search text becomes "Sales".
					If Me.SearchText.Text.StartsWith("...") Then
						Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)	
					End If	
					If Me.SearchText.Text.EndsWith("...") Then
						Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
						Dim indexOfLastSpace As Integer = Me.SearchText.Text.Length - 1
						Do Until indexOfLastSpace <= 0 OrElse Char.IsWhiteSpace(Me.SearchText.Text.Chars(indexOfLastSpace))
							indexOfLastSpace -= 1
						Loop
						If indexOfLastSpace > 0 Then
							Me.SearchText.Text = Me.SearchText.Text.Substring(0, indexOfLastSpace)
						End If
					End If
				End If
				selectedValue = Utils.MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText))
				If Utils.MiscUtils.IsValueSelected(SearchText)
					Dim whereClauseSearch As WhereClause = New WhereClause()
					Dim selectColumns as New ColumnList 
					selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
					selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
					For Each selectedColumn As BaseClasses.Data.BaseColumn In selectColumns
							' The search matches departments whose Name or Image contains the
							' text, with the two columns ORed together.
							whereClauseSearch.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText)), True, False)
					Next
					wc.iAND(whereClauseSearch)
				End If
				
			End If


			' The "included" filter keeps only departments that have a job opening for the parent
			' position. With no parent key, as for a position not yet stored, it adds nothing and
			' all departments show.
			If Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter) Then
				Dim selectedValueIncludedFilterID As String
				selectedValueIncludedFilterID = GetParentControlPrimaryKey()
				
				If Not String.IsNullOrEmpty(selectedValueIncludedFilterID) 
					wc.iAND(JobApplicationSystem.Business.JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, selectedValueIncludedFilterID, False, False)
				End If
				
			End If

			Return wc
		End Function 
		
		''' <summary>
		''' Variant used for type-ahead suggestions. It takes the typed text as an argument instead
		''' of reading the search box. It reads the name list from session under a key joined from
		''' the session ID, the page path that SaveControlsToSession_Ajax stored, and
		''' "NameFilter_Ajax". It adds no "included" condition.
		''' </summary>
		Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause 
			JobApplicationSystem.Business.DepartmentsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = New WhereClause()	
			Dim browserTitle As String
			browserTitle = CStr(HttpContext.Current.Session.Item("AppRelativeVirtualPath"))


			' CreateWhereClause Code for the Search & Filter Panel.

			' By default, the NearBy filter is disabled and the UI is to be provided by
			' the application developer.
			' This can be changed to automatically create the UI for this filter.
			'
			Dim alreadyUsed As Boolean = False
			Dim alreadyAdded As Boolean = False	
			Dim nameFilter_Ajax As String
			nameFilter_Ajax = CType(HttpContext.Current.Session.Item(HttpContext.Current.Session.SessionID + browserTitle + "NameFilter_Ajax"), String)
			If Utils.MiscUtils.IsValueSelected(nameFilter_Ajax) Then
				alreadyUsed = True
				Dim whereClauseFilter1 As WhereClause
				If Not IsNothing(nameFilter_Ajax) Then
					' The name list has the same leading-comma format as the main filter: an empty
					' first piece is skipped, and each remaining name is ORed as an exact match.
					Dim nameFilter_ValueArr() As String  = nameFilter_Ajax.Split(CChar(","))
					Dim selectedIndex As Integer=0
					' de-normalized values of non-lookup values will come as it is  
					whereClauseFilter1  = New WhereClause()
					For Each nameFilter_ValueItem As String In nameFilter_ValueArr
						'Adding empty item in collection if nameFilter_ValueArr conatin empty values in first element
						If selectedIndex = 0 AndAlso nameFilter_ValueItem.toString().Equals("") Then
							Continue For
						End If	
						whereClauseFilter1.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, nameFilter_ValueItem, False, False)
						selectedIndex += 1

					Next
					wc.iAND(whereClauseFilter1)
				End If
				
			End If

			' Filter1 Panel 
			' Search Text
			Dim searchTextValue As String
			' Applies only when the call names "SearchText" as its source. And, unlike AndAlso,
			' evaluates both sides.
			If Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
				searchTextValue = searchText
				If searchText.StartsWith("...") Then
					searchTextValue	= searchText.Substring(3, searchText.Length - 3)	
				End If	
				If searchTextValue.EndsWith("...") Then
					searchTextValue	= searchTextValue.Substring(0, searchTextValue.Length - 3)
					Dim indexOfLastSpace As Integer = searchTextValue.Length - 1
					Do Until indexOfLastSpace <= 0 OrElse Char.IsWhiteSpace(searchTextValue.Chars(indexOfLastSpace))
						indexOfLastSpace -= 1
					Loop
					If indexOfLastSpace > 0 Then
						searchTextValue = searchTextValue.Substring(0, indexOfLastSpace)
					End If
				End If
				' Unlike the main overload, this text is trimmed before use.
				searchTextValue = searchTextValue.Trim()
				If Utils.MiscUtils.IsValueSelected(searchTextValue)
					Dim whereClauseSearch As WhereClause = New WhereClause()
					' Word-start mode ORs two tests for each column: starts-with on the text, and
					' contains on the separator string followed by the text. Other modes use a
					' plain contains test.
					If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")
						Dim selectColumns as New ColumnList 
						selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
						selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
						For Each selectedColumn As BaseClasses.Data.BaseColumn In selectColumns
						   whereClauseSearch.iOR(selectedColumn, BaseFilter.ComparisonOperator.Starts_With, searchTextValue, True, False)
							whereClauseSearch.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextValue, True, False)
						Next
					Else
						Dim selectColumns as New ColumnList 
						selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Name, True)
						selectColumns.Add(JobApplicationSystem.Business.DepartmentsTable.Image, True)
						For Each selectedColumn As BaseClasses.Data.BaseColumn In selectColumns
							whereClauseSearch.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, searchTextValue, True, False)
						Next
					End If
					wc.iAND(whereClauseSearch)
				End If
			End If

			Return wc
		End Function

		''' <summary>
		''' Builds up to count distinct suggestions, or 10 when count is 0, from departments
		''' matching the typed prefix. For each record Name is tried first, and Image only if Name
		''' added no new suggestion. The list is sorted and returned as an array, which is empty
		''' when nothing matched.
		''' </summary>
		Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
			
			Dim valuesList As New ArrayList()
			Dim items2() As JobApplicationSystem.Business.DepartmentsRecord
			
			Dim compoundFilter1 As CompoundFilter = CreateCompoundJoinFilter()
			Dim selectList As New ArrayList()
			
			If count = 0 Then
				count = 10
			End If
			Dim whereClause1 As WhereClause
			
			whereClause1 = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
			items2 = JobApplicationSystem.Business.DepartmentsTable.GetRecords (compoundFilter1, whereClause1 , Nothing, 0,count, count )
			Dim resultItem As JobApplicationSystem.Business.DepartmentsRecord = Nothing
			Dim stringToAdd As string = ""

			For Each resultItem In items2


				' Stops once enough suggestions are gathered, even if more records were fetched.
				If valuesList.Count >= count Then
					Exit For
				End If
				stringToAdd = resultItem.Format(JobApplicationSystem.Business.DepartmentsTable.Name)
				If Not IsNothing(stringToAdd) 
					Dim filteredSearchPrefix As string = prefixText
					' For full-text columns, only the first non-excluded term of the prefix is
					' matched, as FullTextExpression returns it.
					If JobApplicationSystem.Business.DepartmentsTable.Name.IsFullTextSearchable Then
						Dim fullTextExpression As New FullTextExpression
						filteredSearchPrefix = fullTextExpression.GetFirstNonExcludedTerm(filteredSearchPrefix)
					End If
					' A case-insensitive containment check in the current culture comes before the
					' snippet work. A record whose Name lacks the prefix falls through to Image.
					If Not String.IsNullOrEmpty(filteredSearchPrefix) AndAlso stringToAdd.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(filteredSearchPrefix.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
						' 50 is the snippet length. A True result means a new suggestion was
						' added, so Image is skipped for this record.
						If FormatSuggestions(filteredSearchPrefix, stringToAdd, 50, "InMiddleOfMatchedString","WordsStartingWithSearchString", "[^a-zA-Z0-9]", valuesList, JobApplicationSystem.Business.DepartmentsTable.Name.IsFullTextSearchable) Then
							Continue For
						End If
					End If
				End If
				stringToAdd = resultItem.Format(JobApplicationSystem.Business.DepartmentsTable.Image)
				If Not IsNothing(stringToAdd) 
					Dim filteredSearchPrefix As string = prefixText
					If JobApplicationSystem.Business.DepartmentsTable.Image.IsFullTextSearchable Then
						Dim fullTextExpression As New FullTextExpression
						filteredSearchPrefix = fullTextExpression.GetFirstNonExcludedTerm(filteredSearchPrefix)
					End If
					If Not String.IsNullOrEmpty(filteredSearchPrefix) AndAlso stringToAdd.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(filteredSearchPrefix.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
						If FormatSuggestions(filteredSearchPrefix, stringToAdd, 50, "InMiddleOfMatchedString","WordsStartingWithSearchString", "[^a-zA-Z0-9]", valuesList, JobApplicationSystem.Business.DepartmentsTable.Image.IsFullTextSearchable) Then
							Continue For
						End If
					End If
				End If
			Next
			
			valuesList.Sort()
			' With no suggestions the upper bound is -1, which gives an empty array rather than
			' Nothing.
			Dim typeAheadList(valuesList.Count - 1) As String
			Array.Copy(valuesList.ToArray, typeAheadList, valuesList.Count)
			Return typeAheadList	
		End Function

		''' <summary>
		''' Convenience overload that never strips HTML.
		''' </summary>
		Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
			Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
		End Function

		''' <summary>
		''' Turns one matching value into a display snippet around the match and adds it to
		''' resultList when it is not already there. It returns True only when an item was added.
		''' The match must sit at the start of the value, after a word separator, or anywhere when
		''' the mode is "anywhereinstring"; otherwise nothing is added.
		''' </summary>
		Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, stripHTML As Boolean) As Boolean
			If stripHTML Then
				prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
				resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
			End If
			Dim wordMatchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
			Dim resultListItem As String = ""
			Dim isMatchForWordsAfterSpace as Boolean = False
			Dim itemAdded As Boolean = False
			' In word-start mode, a match that is not at index 0 is searched again as separator
			' plus prefix. prefixText is escaped before it goes into the regex pattern.
			If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not wordMatchIndex = 0 Then
				' Example: prefix "ops" in "Dev-Ops Team" with separator class [^a-zA-Z0-9].
				' IndexOf finds 4, not 0, so the pattern "[^a-zA-Z0-9]ops" matches "-Ops" at index
				' 3. That character is not a space, so the \S* pattern below moves back to index
				' 0, the start of "Dev-Ops".
				Dim regexWordsSearch As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
				If regexWordsSearch.IsMatch(resultItem) Then
					wordMatchIndex = regexWordsSearch.Match(resultItem).Index
					isMatchForWordsAfterSpace = True
				End If
				' The >= 0 test avoids indexing with the -1 that is left when neither IndexOf nor
				' the pattern found the text.
				If wordMatchIndex >= 0 AndAlso Not resultItem(wordMatchIndex).ToString() = " " Then
					Dim regexWordsSearchNextToFirst As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
					If regexWordsSearchNextToFirst.IsMatch(resultItem) Then
						wordMatchIndex = regexWordsSearchNextToFirst.Match(resultItem).Index
						isMatchForWordsAfterSpace = True
					End If
				End If
			End If	
			If wordMatchIndex = 0 Or isMatchForWordsAfterSpace Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
				If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
					' Search for just after the space
					Dim regexWordsSearch As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
					' In anywhere mode, the start moves back to the beginning of the word that
					' holds the match.
					If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexWordsSearch.IsMatch(resultItem) Then
						wordMatchIndex = regexWordsSearch.Match(resultItem).Index
						isMatchForWordsAfterSpace = True
					End If
				
					' If the result item can fit in the auto type ahead list length(columnLength) then the complete string is
					' added in the result item list
					If Len(resultItem) - wordMatchIndex <= columnLength Then
						If wordMatchIndex = 0 Then
							resultListItem = resultItem
						Else 
							resultListItem = resultItem.Substring(wordMatchIndex)
						End If
					Else
						' In this case we are only returning the substring that is returned by the GetSubstringWithWholeWords method
						resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, wordMatchIndex, wordMatchIndex + columnLength, StringUtils.Direction.Forward)
					End If
				ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
					' Middle mode centres a window of columnLength characters on the match, with
					' half that length before it (25 for 50). Example: for a 120-character value,
					' a match at 60 gives the window 35 to 85, a match at 10 gives the first 50
					' characters, and a match within the last 25 characters gives the last 50.
					Dim matchedStringLeftPartLength As Integer = CInt(columnLength / 2)
					If Len(resultItem) <= columnLength Then
						resultListItem = resultItem
					Else
						If wordMatchIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - wordMatchIndex < matchedStringLeftPartLength Then 
							resultListItem = StringUtils.GetSubstringWithWholeWords( resultItem,  Len(resultItem) - 1 - columnLength ,  Len(resultItem) - 1 ,  StringUtils.Direction.Backward )
						Else If wordMatchIndex <= matchedStringLeftPartLength Then
							resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
						Else	
							resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, wordMatchIndex - matchedStringLeftPartLength, wordMatchIndex - matchedStringLeftPartLength + columnLength, StringUtils.Direction.Both)
						End If
					End If
				ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
					Dim regexWordsSearch As New Regex("\s", RegexOptions.IgnoreCase)
					' In end mode the snippet runs up to the first whitespace after the matched
					' text, or to the end of the item.
					Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(wordMatchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
					' Example: prefix "fin" at 0 in "Finance and Ops". endOfMatch is 3, the first
					' whitespace at or after it is at 7, and the snippet is "Finance".
					If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), wordMatchIndex + 1) Else endOfMatch = wordMatchIndex + 1
					If regexWordsSearch.IsMatch(resultItem, endOfMatch) Then ' Search for space after the first word.
						wordMatchIndex = regexWordsSearch.Match(resultItem, endOfMatch).Index
					Else
						wordMatchIndex = resultItem.Length
					End If
				
					If wordMatchIndex > Len(resultItem) Then
						wordMatchIndex = Len(resultItem)
					End If
				
					' When the match ends beyond columnLength, the snippet is the columnLength
					' characters ending there, trimmed to whole words.
					If wordMatchIndex <= columnLength Then
						' If the result item can fit in the auto type ahead list length(columnLength) then the complete string is
						' added in the result item list
						resultListItem = resultItem.Substring(0, wordMatchIndex)
					Else
						' In this case we are only returning the substring that is returned by the GetSubstringWithWholeWords method.
						resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, wordMatchIndex - columnLength, wordMatchIndex, StringUtils.Direction.Backward)
					End If
				End If
				' The snippet may have cut the match away; such an item is not added.
				Dim indexOfSearchTextInCompleteString as Integer = resultListItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
				If indexOfSearchTextInCompleteString < 0 Then
					Return False
				End If

				' Now we can strip out unwanted new line and carriage returns.
				' Splitting on new lines.
				Dim secondMatchIndex As Integer = -1
				Dim ThirdMatchIndex As Integer = -1
				Dim regexNewLineSearch As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
				' Keeps only the line that holds the match. Text from the first line break after
				' the match is dropped here, and below, text up to the last line break before it.
				If regexNewLineSearch.IsMatch(resultListItem, indexOfSearchTextInCompleteString) Then ' Search for space after the first word.
					secondMatchIndex = regexNewLineSearch.Match(resultListItem, indexOfSearchTextInCompleteString).Index
				End If
				If secondMatchIndex > -1 Then
					resultListItem = resultListItem.Substring(0, secondMatchIndex)
				End If
				
				' Splitting on carriage returns.
				Dim regexNewLineFromEndSearch As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft )
				' RightToLeft makes the search start at the match and run backwards, so it finds
				' the nearest preceding line break, and the snippet starts just after it. Example:
				' "Head" and "Sales Team" on two lines, with the match at 5, keep "Sales Team".
				If regexNewLineFromEndSearch.IsMatch(resultListItem, indexOfSearchTextInCompleteString) Then ' Search for space after the first word.
					ThirdMatchIndex = regexNewLineFromEndSearch.Match(resultListItem, indexOfSearchTextInCompleteString).Index
				End If
				If ThirdMatchIndex > -1 Then
					resultListItem = resultListItem.Substring(ThirdMatchIndex + regexNewLineFromEndSearch.Match(resultListItem, indexOfSearchTextInCompleteString).Length)
				End If
				' Duplicates are detected by exact text, so two records with the same snippet
				' yield one suggestion.
				If Not String.IsNullOrEmpty(resultListItem) AndAlso Not resultList.Contains(resultListItem) Then
					resultList.Add(resultListItem)
					itemAdded = True
				End If
			End If
			Return itemAdded
		End Function

		Protected Overridable Sub GetPageSize()
			If Not Me.Pagination.PageSize.Text.Trim() = "" Then
				Try
				Catch ex As Exception
				End Try
			End If
		End Sub

		''' <summary>
		''' Puts rows for new records at the front of DataSource. Unless ResetData is set, these are
		''' first the visible unsaved rows already on screen, rebuilt from their Name text, and then
		''' AddNewRecord blank records ahead of them. Their preserved UI data goes to the front of
		''' UIData in the same order, so DataBind pairs them by index. Example: one pending row with
		''' AddNewRecord = 2 gives blank, blank, pending, then the fetched records.
		''' </summary>
		Protected Overridable Sub AddNewRecords()
			Dim newRecordList As ArrayList = New ArrayList()

			Dim newUIDataList As New List(Of Hashtable)

			' Loop though all the record controls and if the record control
			' does not have a unique record id set, then create a record
			' and add to the list.
			If Not ResetData Then 
				Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
				If rep Is Nothing Then Return 

				Dim repItem As System.Web.UI.WebControls.RepeaterItem
				For Each repItem In rep.Items
		
					' Loop through all rows in the table, set its DataSource and call DataBind().
					Dim recControl As DepartmentsTableControlRow = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
					If recControl.Visible AndAlso recControl.IsNewRecord() Then 
				
						Dim rec As JobApplicationSystem.Business.DepartmentsRecord = New JobApplicationSystem.Business.DepartmentsRecord()
					
						If recControl.Name.Text <> "" Then
							rec.Parse(recControl.Name.Text, JobApplicationSystem.Business.DepartmentsTable.Name)
						End If
						newUIDataList.Add(recControl.PreservedUIData())

						newRecordList.Add(rec)
					End If
				Next
			End If
			
			
			' Add any new record to the list.
			Dim index As Integer = 0
			For index = 1 To AddNewRecord
			    newRecordList.Insert(0, New JobApplicationSystem.Business.DepartmentsRecord())
				newUIDataList.Insert(0, New Hashtable())
			Next index
			' Cleared so that the same blank rows are not added again on the next load.
			AddNewRecord = 0

			' Finally, add any new records to the DataSource.
			If newRecordList.Count > 0 Then
				Dim finalList As ArrayList = New ArrayList(DataSource)
				finalList.InsertRange(0, newRecordList)

				DataSource = CType(finalList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
			End If
			
			If newUIDataList.Count > 0 Then
				Me.UIData.InsertRange(0, newUIDataList)
			End If
		End Sub

		''' <summary>
		''' The deferred-deletion list is a string of bracketed unique IDs joined by commas, such as
		''' "[12],[40]". New rows have no stored record and are never added to it.
		''' </summary>
		Public Sub AddToDeletedRecordIds(ByVal rec As DepartmentsTableControlRow)
			If rec.IsNewRecord() Then
				Return
			End If

			If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
				Me.DeletedRecordIds &= ","
			End If

			Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
		End Sub

		Protected Overridable Function InDeletedRecordIds(ByVal rec As DepartmentsTableControlRow) As Boolean
			If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
				Return False
			End If

			' The brackets make the match exact: ID 1 searches for "[1]" and does not match
			' "[12]".
			return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
		End Function

		Public Property DeletedRecordIds() As String
			Get
				Return Me._DeletedRecordIds
			End Get
			Set(ByVal value As String )
				Me._DeletedRecordIds = value
			End Set
		End Property
		Private _DeletedRecordIds As String

		' Set web edit test  on controls on the panel
		' Set the Text  property of the controls.

		Public Overridable Sub SetNameLabel1()
			' Cell's visible property is updated.

		End Sub


		Public Overridable Sub SetShowSelectedFilterLabel()
			' Cell's visible property is updated.

		End Sub


		Public Overridable Sub SetSortByLabel1()
			' Cell's visible property is updated.

		End Sub


		' Set the Items and SelectedValue properties on the drop down controls
		' to set initial selection and post back data.

		Public Overridable Sub SetOrderSort1()
			' Rebuilds the sort list and keeps the posted choice, falling back to the session
			' value; 500 is passed as maxItems.
			PopulateOrderSort1(MiscUtils.GetSelectedValue(OrderSort1,CType(GetFromSession(OrderSort1), String)), 500)
		End Sub

		''' <summary>
		''' Fills NameFilter with the names already chosen, taken from session and passed with the
		''' control's own selection to GetSelectedValueList. It then wires the control's click to
		''' open the department quick-selector popup.
		''' </summary>
		Public Overridable Sub SetNameFilter()

			Dim nameFilterList As New ArrayList
			Dim nameFilter_ValueList As String
			nameFilter_ValueList = Nothing
			If InSession(NameFilter) Then
				nameFilter_ValueList = CType(GetFromSession(NameFilter), String)
			End If
			If nameFilter_ValueList IsNot Nothing Then
				Dim nameFilter_ValueArr() As String  = nameFilter_ValueList.Split(CChar(",")) 	
				For Each nameFilter_Value As String In nameFilter_ValueArr
					nameFilterList.Add(nameFilter_Value)
				Next

			End If


			PopulateNameFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(NameFilter, nameFilterList), 500)
			Dim redirectUrl As String = ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
			redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
			' Each query-string value is encrypted by the page. The popup is told which control to
			' fill, which field to index, and to offer "--ANY--" with the localized "All" text as
			' its empty choice.
			redirectUrl = redirectUrl + "?Target=" & Me.NameFilter.ClientID & "&" + "IndexField" & "=" & Page.Encrypt("Name", True) & "&" & "EmptyValue" & "=" & Page.Encrypt("--ANY--", True) & "&" & "EmptyDisplayText" & "=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&" & "RedirectStyle" & "=" & Page.Encrypt("Popup", True)

			' return false stops the browser's default click action once the popup has opened.
			NameFilter.Attributes("onClick") = "initializePopupPage(this, '" + redirectUrl + "', " + System.Convert.ToString(NameFilter.AutoPostBack).ToLower() + ", event); return false;"


		End Sub

		Public Overridable Sub SetSearchText()
			' Client-side placeholder: focus clears the hint and switches style, and blur puts it
			' back when the box is empty. CreateWhereClause ignores that hint text.
			SearchText.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "') {this.value='';this.className='Search_Input';}")
			SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "';this.className='Search_InputHint';}")
		End Sub


		Public Overridable Sub SetShowSelectedFilter()
			' There are two fixed choices: "--ANY--" shows all departments, and "--Included--"
			' shows only those linked to the position.
			PopulateShowSelectedFilter(MiscUtils.GetSelectedValue(ShowSelectedFilter, CType(GetFromSession(ShowSelectedFilter), String)))
		End Sub


		''' <summary>
		''' The value list is fixed to Image or Name, ascending or descending. Each value has the
		''' form "column direction", which OrderSort1_SelectedIndexChanged splits apart.
		''' </summary>
		Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer) 
			OrderSort1.Items.Clear()

			' Setup the WebControl based upon the values set higher in the page
			OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
			OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
			OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
			OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Ascending}"), "Name Asc"))
			OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Descending}"), "Name Desc"))

		
			' Set the selected value
			Try
				MiscUtils.SetSelectedValue(OrderSort1, selectedValue)
			Catch
			End Try
			' A selected value that is not among the items is cleared, so the dropdown never holds
			' a value it does not list.
			If Not OrderSort1.SelectedValue Is Nothing AndAlso OrderSort1.Items.FindByValue(OrderSort1.SelectedValue) Is Nothing Then
				OrderSort1.SelectedValue = Nothing
			End If
		End Sub
		

		''' <summary>
		''' Lists only the names returned under CreateWhereClause_NameFilter, sorted by name and
		''' capped at maxItems, then marks every item selected. With no names it shows a single
		''' "All" item with value "--ANY--".
		''' </summary>
		Protected Overridable Sub PopulateNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer) 

			Dim wc As WhereClause = CreateWhereClause_NameFilter()
			NameFilter.Items.Clear()
			Dim orderBy As OrderBy = New OrderBy(false, false)
			orderBy.Add(JobApplicationSystem.Business.DepartmentsTable.Name, OrderByItem.OrderDir.Asc)

			Dim values() As String 

			values = new String(-1){}
			If wc.RunQuery Then ' Only execute this query if it will return data
				values = JobApplicationSystem.Business.DepartmentsTable.GetValues(JobApplicationSystem.Business.DepartmentsTable.Name, wc, orderBy, maxItems)
			End If

			Dim addedValues As New ArrayList()
			
			For Each value As String In values
				Dim format As String

				If JobApplicationSystem.Business.DepartmentsTable.Name.IsColumnValueTypeBoolean Then
					format = value
				Else
					format = JobApplicationSystem.Business.DepartmentsTable.Name.Format(value)
				End If

				If IsNothing(format) Then format = ""
				format = format.Trim()

				' Display text is capped at 50 characters plus "...", while the item value keeps
				' the full name.
				If format.Length > 50 Then	
					format = format.Substring(0, 50) + "..."	
				End If
				
				' If, because of an increase in max items, this item would have been displayed by the
				' shorter list but not by the longer list, then don't add it to the longer list.
				Dim duplicateItem As ListItem = NameFilter.Items.FindByText(format)
				' When two values share display text, both get " (ID value)" appended, with the
				' value cut to 38 characters. Example: for two long names identical in their first
				' 50 characters, the first is relabelled when the second arrives, and the second
				' is labelled as it is added.
				If Not IsNothing(duplicateItem) Then
					addedValues.Add(format)
					If Not String.IsNullOrEmpty(duplicateItem.Value) Then
						duplicateItem.Text = format + " (ID " + duplicateItem.Value.Substring(0, Math.Min(duplicateItem.Value.Length, 38)) + ")"
					End If
				End If
				Dim item As New ListItem(format, value)
				NameFilter.Items.Add(item)
				If addedValues.Contains(format) AndAlso Not String.IsNullOrEmpty(value) Then
					item.Text = format + " (ID " + value.Substring(0, Math.Min(value.Length, 38)) + ")"
				End If
			Next
		

			Try
			Catch
			End Try

			NameFilter.SetFieldMaxLength(50)
	
			If NameFilter.Items.Count = 0 Then
				NameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
			End If
			
			For Each item As ListItem In NameFilter.Items
				item.Selected = True				
			Next

		End Sub

	

		Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String) 
			ShowSelectedFilter.Items.Clear()

			' Setup the WebControl based upon the values set higher in the page
			ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowAll}"), "--ANY--"))
			ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowIncluded}"), "--Included--"))
			MiscUtils.SetSelectedValue(ShowSelectedFilter, selectedValue)
		End Sub
		
	  
		''' <summary>
		''' Where clause for the names shown in NameFilter: one exact-match OR per chosen name. With
		''' none chosen it sets RunQuery False, so PopulateNameFilter skips the query.
		''' </summary>
		Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
	
			
			' If the normal selected items contains a value for a lookup going to the same table, 
			' then create a "empty" whereclause to retrieve everything.

			' Handled in AutoType Ahead filters
			Dim alreadyUsed As Boolean = False
			Dim alreadyAdded As Boolean = False
	
			Dim nameFilterList As New ArrayList
			Dim nameFilter_ValueList As String 
			nameFilter_ValueList = Nothing
			If InSession(NameFilter) Then
				nameFilter_ValueList = CType(GetFromSession(NameFilter), String)
			End If
			If Not IsNothing(nameFilter_ValueList) Then 
				Dim nameFilter_ValueArr() As String  = nameFilter_ValueList.Split(CChar(","))				 	
				For Each nameFilter_Value As String In nameFilter_ValueArr
					nameFilterList.Add(nameFilter_Value)
				Next 				
			End If
			nameFilterList = MiscUtils.GetSelectedValueList(NameFilter, nameFilterList)
			Dim wc As WhereClause = New WhereClause()
		
			If nameFilterList Is Nothing OrElse nameFilterList.Count = 0 Then
					wc.RunQuery = False
			Else
				For Each value As String In nameFilterList
	   				wc.iOR(JobApplicationSystem.Business.DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, value)
				Next
			End If

			Return wc
		End Function


		#End Region

		#Region "Ajax AutoCompletionList method"		

		#End Region


		#Region "Control Rendering"

		''' <summary>
		''' Loads and binds only when something asked for it: a page refresh, DataChanged or
		''' ResetData. It never does so after an error on this request, so posted values stay on
		''' screen. Errors are shown as an alert and not rethrown, and the transaction is always
		''' ended.
		''' </summary>
		Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
			' During PreRendering phase, call LoadData, then DataBind.			

			Try
				DbUtils.StartTransaction

				RegisterPostback() ' KEEP THIS CALL AT BEGINNING OF PRERENDER
				If  Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
					' Load the data from the database into table-control property.
					Me.LoadData()

					' Bind the data to the to user interface.
					' When this method is called, all the user interface controls are loaded
					' For every complex control (e.g., a data grid) on the panel, set its DataSource
					' property and call its DataBind() method to display the records.
					Me.DataBind()
				End If
			Catch ex As Exception

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
				DbUtils.EndTransaction
			End Try
		End Sub

		''' <summary>
		''' Saves filters, sort, page and deferred deletions under this control's session keys,
		''' which Control_Init reads back on first load. The name selection is stored as a
		''' comma-joined string with a leading comma, such as ",Sales,IT".
		''' </summary>
		Protected Overrides Sub SaveControlsToSession()

			MyBase.SaveControlsToSession()

			' Save filter controls to values to session.

			Me.SaveToSession(OrderSort1, OrderSort1.SelectedValue)		
			Dim nameFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(NameFilter, Nothing)
			Dim selectedList as string = ""	
			If not nameFilterSelectedValues is nothing then
				For Each value As String In nameFilterSelectedValues
					selectedList = selectedList + "," + value
				Next
			End If
			Me.SaveToSession(NameFilter, selectedList)
			
			Me.SaveToSession(SearchText, SearchText.Text)
			Me.SaveToSession(ShowSelectedFilter, ShowSelectedFilter.SelectedValue)
			
			' Save table control properties to the session.
			If not Me.CurrentSortOrder Is Nothing Then
				Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
			End If
			Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
			Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
			
			Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)			
		End Sub
		''' <summary>
		''' Writes the values that the type-ahead where clause reads: sort, name list, search text,
		''' and the page's app-relative path under "AppRelativeVirtualPath".
		''' </summary>
		Protected Sub SaveControlsToSession_Ajax()

			' Save filter controls to values to session.
		
			Me.SaveToSession(OrderSort1, OrderSort1.SelectedValue)		
			Dim nameFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(NameFilter, Nothing)
			Dim selectedList as string = ""	
			If Not nameFilterSelectedValues Is Nothing Then
				For Each value As String In nameFilterSelectedValues
					selectedList = selectedList + "," + value
				Next
			End If
			Me.SaveToSession("NameFilter_Ajax", selectedList)

			Me.SaveToSession("SearchText_Ajax", SearchText.Text)
			HttpContext.Current.Session.Item("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
			
		End Sub
		''' <summary>
		''' Removes every key that SaveControlsToSession writes; DataBind calls this after the base
		''' bind.
		''' </summary>
		Protected Overrides Sub ClearControlsFromSession()
			MyBase.ClearControlsFromSession()

			' Clear filter controls values from the session.
			
			Me.RemoveFromSession(OrderSort1)
			Me.RemoveFromSession(NameFilter)
			Me.RemoveFromSession(SearchText)
			Me.RemoveFromSession(ShowSelectedFilter)

			' Remove table control properties from the session.
			Me.RemoveFromSession(Me, "Order_By")		
			Me.RemoveFromSession(Me, "Page_Index")
			Me.RemoveFromSession(Me, "Page_Size")
			Me.RemoveFromSession(Me, "DeletedRecordIds")			
		End Sub

		''' <summary>
		''' Restores sort, page index, page size and deferred deletions from view state on postback.
		''' This runs after Control_Init has loaded them from session, so the view state values win.
		''' </summary>
		Protected Overrides Sub LoadViewState(ByVal savedState As Object)
			MyBase.LoadViewState(savedState)

			Dim orderByStr As String = CType(ViewState("DepartmentsTableControl_OrderBy"), String)

			If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
				Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
			Else
				Me.CurrentSortOrder = New OrderBy(true,false)
			End If

			
				' Load ViewState for Record Based pagination control
				Dim pageIndex As String
				' Determine the infinite pagination value of pagination mode			
					Dim paginationMode As System.Web.UI.Control
					' The page index is restored only outside infinite pagination, which is
					' detected from the text of the pager's "_Summary" textbox. In mobile infinite
					' mode, a request whose query string lacks "InfiIframe" starts at page 0.
					paginationMode = Me.FindControl("Pagination")
					Dim pageType As String = ""
					If (Not paginationMode Is Nothing) Then
						Dim summary As System.Web.UI.Control = paginationMode.FindControl("_Summary")
						If (Not summary Is Nothing) Then
							If CType(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
								pageType = "Infinite Pagination"
							End If
							If CType(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
								pageType = "Infinite Pagination Mobile"
							End If
						End If
					End If				
					If Not pageType.Equals("Infinite Pagination") Then
						' Mobile App On very first load
						If Not page.ClientQueryString.Contains("InfiIframe") AndAlso pageType.Equals("Infinite Pagination Mobile")
							ViewState("Page_Index") = 0
						End If
					pageIndex = CType(ViewState("Page_Index"), String)
					If pageIndex IsNot Nothing Then
						Me.PageIndex = CInt(pageIndex)
					End If
				End If
			

			Dim pageSize_Renamed As String = CType(ViewState("Page_Size"), String)
			If pageSize_Renamed IsNot Nothing Then
				Me.PageSize = CInt(pageSize_Renamed)
			End If
			Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)			
		End Sub

		''' <summary>
		''' Writes the values that LoadViewState reads back; the sort is saved only when one exists.
		''' </summary>
		Protected Overrides Function SaveViewState() As Object

			If Not Me.CurrentSortOrder Is Nothing Then
					ViewState("DepartmentsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
			End If
			
			' Record Based Mode
			ViewState("Page_Index") = PageIndex
			
				
			ViewState("Page_Size") = PageSize
			ViewState("DeletedRecordIds") = Me.DeletedRecordIds			

			Return MyBase.SaveViewState()
		End Function

		' Generate the event handling functions for button events.

		' event handler for button with Layout
		Public Overridable Sub SetNewButton()
			' Client-side New: opens the add-department page in a popup aimed at the postback
			' tracker control, whose client ID is encrypted into the URL. Any exception, for
			' instance when the tracker is not found, leaves the button without a script.
			Try
				
				Dim targ As String
				targ = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"
				
				targ = ModifyRedirectUrl(targ, "", True)
				targ = Page.ModifyRedirectUrl(targ, "", True)				
				targ = targ + "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
				Dim clickJS As String = ""
				clickJS = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & targ & "', true, event);"
				NewButton.Attributes("onClick") = clickJS + "return false;"
			Catch
			End Try

		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetRefreshButton()
			
		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetResetButton()
			
		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetSaveButton()		
			' SubmitHRefOnce runs in the browser and receives the localized save-record text.
			SaveButton.Attributes.Add("onclick","SubmitHRefOnce(this, """ + Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") + """);")
		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetSearchButton()
			
		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetActions1Button()
			
		End Sub


		' event handler for button with Layout
		Public Overridable Sub SetFilterButton1()
			
		End Sub


	
		' event handler for button with Layout
		Public Overridable Sub SetFilters1Button()
			Dim filters1Button_Reference As IThemeButtonWithArrow
			' Shows a checkmark instead of the arrow when the name filter or the "included" filter
			' holds a value.
			filters1Button_Reference = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
			filters1Button_Reference.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

			
			' set the icon
			If MiscUtils.IsValueSelected(NameFilter) Then
				filters1Button_Reference.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
			End If

			
			' set the icon
			If MiscUtils.IsValueSelected(ShowSelectedFilter) Then
				filters1Button_Reference.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
			End If
		End Sub


		''' <summary>
		''' Pager handlers only change PageIndex or DisplayLastPage and set DataChanged; the page
		''' itself is fetched in PreRender.
		''' </summary>
		Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
			' Setup sort and set DataChanged to True.
			Try 
				Me.PageIndex = 0
				Me.DataChanged = True
						
			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
		
		Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
			' Setup sort and set DataChanged to True.
			Try 
				' The actual index is worked out later in LoadData from the record count.
				Me.DisplayLastPage = True
				Me.DataChanged = True
						
			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
		
		Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
			' Setup sort and set DataChanged to True.
			Try
				' No upper bound is checked here. If the page comes back empty, LoadData falls
				' back to the last page.
				Me.PageIndex += 1
				Me.DataChanged = True
						
			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
		
		Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
			Try
				Me.DataChanged = True
				' The typed page number is 1-based, so "3" becomes index 2. A non-numeric entry
				' throws, shows an alert and sets ErrorOnPage, which blocks the reload.
				Me.PageSize = Me.Pagination.GetCurrentPageSize()
				Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub

		Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
			
			Try 
				If Me.PageIndex > 0 Then
					Me.PageIndex = Me.PageIndex - 1   
					Me.DataChanged = True
				End If
						
			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
	

		''' <summary>
		''' Server-side New: builds the add URL and passes on any RedirectStyle from the request,
		''' then evaluates URL expressions inside a transaction. If that succeeds, it sets
		''' ShouldSaveControlsToSession and queues script that opens the popup.
		''' </summary>
		Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
			' Navigate to the URL for the page for this control.
			
			Dim targ As String
			targ = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"
			If Not Me.Page.Request("RedirectStyle") = "" Then
				targ = targ + "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
			End If
			Dim doNext As Boolean = True
			Dim errorMessage As String = ""
			Try	
				DbUtils.StartTransaction

				targ = ModifyRedirectUrl(targ, "", True)
				targ = Page.ModifyRedirectUrl(targ, "", True)
				
			Catch ex As Exception
				Page.RollBackTransaction(sender)
				doNext = False
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try
			If doNext Then
				Me.Page.ShouldSaveControlsToSession = True
				targ = targ + "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
				Dim clickJS As String = ""
				' JavaScriptStringEncode keeps quotes in the URL from breaking the quoted script
				' argument.
				clickJS = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(targ) & "', true, event);"
				ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", clickJS, True)
			End If
		End Sub
		
		''' <summary>
		''' Drops this position's pending ticks and clears deferred deletions in both session and
		''' memory. It then asks this table and the parent record control to reload, discarding
		''' unsaved edits.
		''' </summary>
		Public Overridable Sub RefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
			
			Try
				DbUtils.StartTransaction
				DeleteValuesFromHiddenVariable()
				Dim table As DepartmentsTableControl = CType(Page.FindControlRecursively("DepartmentsTableControl"), DepartmentsTableControl)
				table.ResetData = True
				table.RemoveFromSession(table, "DeletedRecordIds")
				table.DeletedRecordIds = Nothing

				Dim parentTable As PositionsRecordControl = CType(Page.FindControlRecursively("PositionsRecordControl"), PositionsRecordControl)
				parentTable.ResetData = True
					
			Catch ex As Exception
				Page.RollBackTransaction(sender)
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try
		End Sub
		
		''' <summary>
		''' Clears filters, search text and this position's pending ticks. The sort is reset to the
		''' session value or a fresh default, and the list reloads. The page index is not reset
		''' here.
		''' </summary>
		Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		   
			Try
				DbUtils.StartTransaction

			NameFilter.ClearSelection
			OrderSort1.ClearSelection
			SearchText.Text = ""
			ShowSelectedFilter.ClearSelection
				DeleteValuesFromHiddenVariable()	
				Me.CurrentSortOrder.Reset()
				If InSession(Me,"Order_By")  Then
					Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))
				Else
					Me.CurrentSortOrder = New OrderBy(true,false)
				End If

				Me.DataChanged = True

			Catch ex As Exception
				Page.RollBackTransaction(sender)
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try
		End Sub
		
		''' <summary>
		''' SaveData is skipped when Page.IsPageRefresh is True, but the transaction is still
		''' committed and row state cleared. On error the transaction rolls back and PreRender skips
		''' the reload.
		''' </summary>
		Public Overridable Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
					Try
						DbUtils.StartTransaction
			
						If Not Page.IsPageRefresh Then
							
						Me.SaveData()
						End If
						Page.CommitTransaction(sender)

						For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
							recCtl.IsNewRecord = False
						Next
						Me.DeletedRecordIds = Nothing
						
					Catch ex As Exception
						Page.RollBackTransaction(sender)
						Page.ErrorOnPage = True

						' Report the error message to the end user
						BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

					Finally
						DbUtils.EndTransaction

		End Try

		End Sub
		

		''' <summary>
		''' A new search changes the rows, so this position's pending ticks are dropped along with
		''' the reload.
		''' </summary>
		Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		
			Try
				DbUtils.StartTransaction
				Me.DataChanged = True
				Me.DeleteValuesFromHiddenVariable()

			Catch ex As Exception
				Page.RollBackTransaction(sender)
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try

		End Sub
		
		''' <summary>
		''' Does nothing on the server; the Try only turns any exception into an alert.
		''' </summary>
		Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
		
			Try
			   

			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
		
		''' <summary>
		''' Works like the search button: it requests a reload and drops this position's pending
		''' ticks.
		''' </summary>
		Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As EventArgs)
		
			Try
				DbUtils.StartTransaction
				Me.DataChanged = True
				Me.DeleteValuesFromHiddenVariable()

			Catch ex As Exception
				Page.RollBackTransaction(sender)
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try

		End Sub
		
		Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
		  
			Try
			 

			Catch ex As Exception
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				
			End Try
		End Sub
		
		''' <summary>
		''' The selected value has the form "column direction", such as "Name Desc". It is
		''' uppercased to "NAME DESC", the last word "DESC" is removed to leave "NAME", and that is
		''' matched case-insensitively to a column and replaced by the column's internal name. The
		''' sort is reset before the column is added, so one column sorts at a time.
		''' </summary>
		Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
			
			Dim order1 As OrderByItem

			Dim orderStateSort1 As String = Me.OrderSort1.SelectedValue.ToUpper
			Dim getValue() As String = Split(orderStateSort1, " ")

			If orderStateSort1 <> "" Then
				orderStateSort1 = orderStateSort1.Replace(getValue(getValue.Length - 1), "").TrimEnd()
				For Each bc As BaseClasses.Data.BaseColumn In JobApplicationSystem.Business.DepartmentsTable.GetColumns
					If bc.Name.ToUpper = orderStateSort1 Then
						orderStateSort1 = bc.InternalName.ToString
					End If
				Next
			End If

			order1 = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(orderStateSort1))
			If order1 Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then

				If JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(orderStateSort1) IsNot Nothing Then
					Me.CurrentSortOrder.Reset()
				End If

				' A geographic sort is replaced by a plain OrderBy before a column is added.
				If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
					Me.CurrentSortOrder = New OrderBy(True, False)
				End If

				If orderStateSort1 <> "--PLEASE_SELECT--" AndAlso JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(orderStateSort1) IsNot Nothing Then
					If getValue(getValue.Length - 1).Contains("ASC") Then
						Me.CurrentSortOrder.Add(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(orderStateSort1), OrderByItem.OrderDir.Asc)
					ElseIf getValue(getValue.Length - 1).Contains("DESC") Then
						Me.CurrentSortOrder.Add(JobApplicationSystem.Business.DepartmentsTable.GetColumnByName(orderStateSort1), OrderByItem.OrderDir.Desc)
					End If
				End If
			End If

			Me.DataChanged = True
		End Sub




		''' <summary>
		''' A selection change only requests a reload; the where clause reads the selection itself.
		''' </summary>
		Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
			Me.DataChanged = True
		End Sub 
				
	
				
		''' <summary>
		''' Changing the "included" filter drops this position's pending ticks in a transaction it
		''' commits itself, then requests a reload.
		''' </summary>
		Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
			
			Try	
				DbUtils.StartTransaction
				DeleteValuesFromHiddenVariable()
				DbUtils.CommitTransaction
			Catch ex As Exception
				DbUtils.RollBackTransaction
				Page.ErrorOnPage = True

				' Report the error message to the end user
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

			Finally
				DbUtils.EndTransaction

			End Try
			Me.DataChanged = True
		End Sub				
			

		#End Region

	#End Region	

	#Region "Properties"
	
		
		''' <summary>
		''' Counted lazily: -1 means unknown, and the first read runs a count query with the current
		''' join and where clause. Setting the value also sets TotalPages when PageSize is positive;
		''' for example, 23 records at size 10 give 3 pages.
		''' </summary>
		Public Property TotalRecords() As Integer
			Get				
				If (_TotalRecords < 0) Then
					_TotalRecords = JobApplicationSystem.Business.DepartmentsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
				End If		
				Return _TotalRecords
			End Get
			Set(ByVal Value As Integer)
				If (Me.PageSize > 0) Then
					Me.TotalPages = CInt(Math.Ceiling(CDbl(Value) / CDbl(Me.PageSize)))
				End If
				_TotalRecords = Value
			End Set
		End Property
		

		Protected _TotalRecords As Integer = -1
		
		''' <summary>
		''' Also lazy: a negative value is computed from TotalRecords and PageSize, so 0 records
		''' give 0 pages.
		''' </summary>
		Public Property TotalPages() As Integer
			Get			
				If (_TotalPages < 0) Then					
					Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
				End If			
				Return _TotalPages
			End Get
			Set(ByVal Value As Integer)
				_TotalPages = value
			End Set
		End Property
		''' <summary>
		''' -1 marks the page count as unknown, and BindPaginationControls enables Next and Last in
		''' that state.
		''' </summary>
		Protected _TotalPages As Integer = -1

		Public Property DisplayLastPage() As Boolean
			Get
				Return _DisplayLastPage
			End Get
			Set(ByVal Value As Boolean)
				_DisplayLastPage = value
			End Set
		End Property
		''' <summary>
		''' When True, LoadData ignores PageIndex and shows the last page.
		''' </summary>
		Protected _DisplayLastPage as Boolean
		Public Property CurrentSortOrder() As OrderBy
			Get
				Return _CurrentSortOrder
			End Get
			Set(ByVal Value As OrderBy)
				_CurrentSortOrder = value
			End Set
		End Property
		Private _CurrentSortOrder As OrderBy = Nothing

		
		''' <summary>
		''' Kept in the base class's _DataSource field and cast to department records on read.
		''' </summary>
		Public Property DataSource() As JobApplicationSystem.Business.DepartmentsRecord()
			Get
				Return CType(Me._DataSource, JobApplicationSystem.Business.DepartmentsRecord())
			End Get
			Set(ByVal Value() As JobApplicationSystem.Business.DepartmentsRecord)
				Me._DataSource = Value
			End Set
		End Property
		
		#Region "Helper Properties"
		
		''' <summary>
		''' Each helper property below searches this control's tree by ID on every read, without
		''' caching the control.
		''' </summary>
		Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
			End Get
		End Property
		
		Public ReadOnly Property FilterButton1() As IThemeButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton1"), IThemeButton)
			End Get
		End Property
		
		Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
			End Get
		End Property
		
		Public ReadOnly Property NameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
			End Get
		End Property
		
		Public ReadOnly Property NameLabel1() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameLabel1"), System.Web.UI.WebControls.Literal)
			End Get
		End Property
		
		Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
		
		Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
			End Get
		End Property
		
		Public ReadOnly Property Pagination() As IPaginationModern
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
			End Get
		End Property
		
		Public ReadOnly Property RefreshButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RefreshButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
		
		Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
		
		Public ReadOnly Property SaveButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
		
		Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
		
		Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
			End Get
		End Property
		
		Public ReadOnly Property ShowSelectedFilter() As System.Web.UI.WebControls.DropDownList
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilter"), System.Web.UI.WebControls.DropDownList)
			End Get
		End Property
		
		Public ReadOnly Property ShowSelectedFilterLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilterLabel"), System.Web.UI.WebControls.Literal)
			End Get
		End Property
		
		Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
			End Get
		End Property		

		#End Region ' Helper Properties

    #End Region  ' Properties	

	#Region "Methods"

		''' <summary>
		''' URL expressions are evaluated by the page, with this control as the context.
		''' </summary>
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
		End Function
	
		''' <summary>
		''' Applies only when the URL has parameters meant for this control. The first ticked row's
		''' record fills them, and a URL containing "{" with no ticked row raises the localized
		''' no-selection error.
		''' </summary>
		Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
			Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As DepartmentsTableControlRow
				recCtl = Me.GetSelectedRecordControl()
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
				End If
				Dim rec As JobApplicationSystem.Business.DepartmentsRecord = Nothing
				If recCtl IsNot Nothing Then
					rec = recCtl.GetRecord()
				End If			
				Return EvaluateExpressions(url, arg, rec, bEncrypt)
			End If
			Return url
		End Function
		
		''' <summary>
		''' Same as the overload above, except that includeSession False is passed on as False to
		''' the record-level evaluation.
		''' </summary>
		Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
			Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As DepartmentsTableControlRow
				recCtl = Me.GetSelectedRecordControl()
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
				End If
				Dim rec As JobApplicationSystem.Business.DepartmentsRecord = Nothing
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
		''' Returns the position of the first ticked row among all row controls, or -1.
		''' </summary>
		Public Overridable Function GetSelectedRecordIndex() As Integer
			Dim counter As Integer = 0
			Dim recControl As DepartmentsTableControlRow
			For Each recControl In Me.GetRecordControls()
				If recControl.SelectRow1.Checked Then
					Return counter
				End If
				counter += 1
			Next
			Return -1
		End Function

		''' <summary>
		''' Returns the first ticked row, or Nothing when no row is ticked.
		''' </summary>
		Public Overridable Function GetSelectedRecordControl() As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow
			Dim selectedList() As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow = Me.GetSelectedRecordControls()
			If selectedList.Length = 0 Then
				Return Nothing
			End If
			Return selectedList(0)
					
		End Function

		''' <summary>
		''' Rows without a SelectRow1 check box are skipped.
		''' </summary>
		Public Overridable Function GetSelectedRecordControls() As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow()

			Dim selectedList As ArrayList = New ArrayList(25)
			Dim recControl As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow
			For Each recControl In Me.GetRecordControls()
				If recControl.SelectRow1 IsNot Nothing AndAlso _
						 recControl.SelectRow1.Checked Then
					selectedList.Add(recControl)
				End If
			Next
			Return CType(selectedList.ToArray(GetType(JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow)), JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow())
		End Function

		''' <summary>
		''' Throws the localized no-selection error when nothing is ticked. Deferred mode hides and
		''' unticks each row and queues stored rows for deletion in SaveData. Immediate mode deletes
		''' at once and forces a fresh reload.
		''' </summary>
		Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
			Dim recList() As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow = Me.GetSelectedRecordControls()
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
					
					' Setting the DataChanged to True to prevent viewstate from getting
					' used when sorting on a field that was deleted.
					Me.DataChanged = true
					Me.ResetData = true
				End If
			Next
		End Sub
	
		
		Public Overridable Function GetRecordControls() As JobApplicationSystem.UI.Controls.Show_Positions.DepartmentsTableControlRow()
			Dim recList As System.Collections.Generic.List(Of DepartmentsTableControlRow) = New System.Collections.Generic.List(Of DepartmentsTableControlRow)()
			Dim list As System.Web.UI.Control() = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "DepartmentsTableControlRow")
			Dim ctl As System.Web.UI.Control
			For Each ctl In list
				recList.Add(CType(ctl, DepartmentsTableControlRow))
			Next

			Return recList.ToArray()
		End Function

		''' <summary>
		''' Shadows Page with the application page type, so its members such as transactions,
		''' encryption and ErrorOnPage are reachable without casts.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return CType(MyBase.Page, BaseApplicationPage)
			End Get
		End Property
	#End Region


End Class
	
End Namespace
