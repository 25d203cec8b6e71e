' Drives a paged, searchable grid of position records shown inside a department row, where each
' row's checkbox says whether that position is open in the parent department. Control_Init
' restores the filter, search, sort and paging state from session on first load, and Control_Load
' wires up the button and filter handlers. Control_PreRender then calls LoadData and DataBind
' inside a transaction whenever DataChanged, ResetData or a page refresh asks for it. LoadData
' builds the join and where clauses from the filters and fetches one page of records. DataBind
' sets each checkbox from two hidden fields of pending adds and removes, or else from a
' JobOpenings lookup. SaveData turns the pending entries for the parent department into inserted
' or deleted JobOpenings records, while session and view state carry the control's state between
' requests.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Resources

#End Region

Namespace Controls.Group_By_Departments_Table


#Region "BasePositionsTableControl Class"

  ''' <summary>
  ''' The BasePositionsTableControl class is meant to be a base for a 
  ''' custom class and encapsulates most of the functional aspects
  ''' of a ascx user control.
  ''' </summary>
  Public Class BasePositionsTableControl
    Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Delegate bound to the EvaluateFormula overload whose signature matches the data source's
    ''' delegate type, so data-layer code can evaluate formulas in this control's context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Standard Infrastructure Code"

    ''' <summary>
    ''' Filter and search values are restored only on the first request, because on postbacks the
    ''' controls already hold their posted values. The sort order and paging settings are restored
    ''' on every request, from session when present and otherwise from defaults.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      ' Setup the filter and search controls from the session.

      If Not Me.Page.IsPostBack Then
        Dim initialOrderSort As String = ""
        If Me.InSession(Me.OrderSort1) Then
          initialOrderSort = Me.GetFromSession(Me.OrderSort1)
        End If
        ' The search-box hint text, either the literal "Search for" or the localized ellipsis
        ' hint, counts as no value, so a hint saved to session is not restored as a real sort
        ' choice.
        If StringUtils.InvariantEquals(initialOrderSort, "Search for", True) Or StringUtils.InvariantEquals(initialOrderSort, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
          initialOrderSort = ""
        End If
        If initialOrderSort <> "" Then
          ' The item is added before it is selected, so the selection has a matching entry in a
          ' list that has not been populated yet.
          Me.OrderSort1.Items.Add(New ListItem(initialOrderSort, initialOrderSort))
          Me.OrderSort1.SelectedValue = initialOrderSort
        End If
      End If

      If Not Me.Page.IsPostBack Then
        Dim initialSearchText As String = ""
        If Me.InSession(Me.SearchText1) Then
          initialSearchText = Me.GetFromSession(Me.SearchText1)
        End If
        If StringUtils.InvariantEquals(initialSearchText, "Search for", True) Or StringUtils.InvariantEquals(initialSearchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
          initialSearchText = ""
        End If
        If initialSearchText <> "" Then
          Me.SearchText1.Text = initialSearchText
        End If
      End If

      If Not Me.Page.IsPostBack Then
        Dim initialTitle As String = ""
        If Me.InSession(Me.TitleFilter) Then
          initialTitle = Me.GetFromSession(Me.TitleFilter)
        Else
          ' With nothing in session, the initial Title filter comes from the "Title" query-string
          ' parameter, evaluated as a URL formula.
          initialTitle = EvaluateFormula("URL(""Title"")")
        End If
        If StringUtils.InvariantEquals(initialTitle, "Search for", True) Or StringUtils.InvariantEquals(initialTitle, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
          initialTitle = ""
        End If
        If initialTitle <> "" Then
          ' Saved title lists start with a comma, so ",Clerk,Manager" splits into "", "Clerk" and
          ' "Manager". Index only advances when an item is added, so every leading empty piece is
          ' skipped, not only the first.
          Dim TitleFilteritemListFromSession As String() = initialTitle.Split(","c)
          Dim index As Integer = 0
          For Each item As String In TitleFilteritemListFromSession
            If index = 0 AndAlso item.ToString().Equals("") Then
              Continue For
            End If
            Me.TitleFilter.Items.Add(item)
            Me.TitleFilter.Items(index).Selected = True
            index += 1
          Next
          ' Whatever the loop above set, every restored title ends up selected, because the
          ' selector lists only the chosen titles.
          For Each listItem As System.Web.UI.WebControls.ListItem In Me.TitleFilter.Items
            listItem.Selected = True
          Next
        End If
      End If

      If Not Me.Page.IsPostBack Then
        Dim initialShowSelected As String = ""
        If Me.InSession(Me.ShowSelectedFilter) Then
          initialShowSelected = Me.GetFromSession(Me.ShowSelectedFilter)
        Else
          ' By default the table opens on "--Included--", the option that CreateCompoundJoinFilter
          ' and CreateWhereClause use to show only positions linked to the parent department.
          initialShowSelected = EvaluateFormula("""--Included--""")
        End If
        If initialShowSelected <> "" Then
          Me.ShowSelectedFilter.Items.Add(New ListItem(initialShowSelected, initialShowSelected))
          Me.ShowSelectedFilter.SelectedValue = initialShowSelected
        End If
      End If

      ' Control Initializations.
      ' Initialize the table's current sort order.
      If Me.InSession(Me, "Order_By") Then
        ' The sort order is kept in session as XML. When absent, a fresh OrderBy is built with the
        ' same constructor arguments that ResetControl and LoadViewState use.
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If

      ' Setup default pagination settings.
      Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
      ' The defaults are 10 rows per page, starting on page index 0. CInt raises an error if the
      ' session value is not numeric.
      Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Runs before the handlers are attached so the "_Ajax" session copies match the posted
      ' controls; the type-ahead overload of CreateWhereClause reads those copies.
      SaveControlsToSession_Ajax()

      ' Setup the pagination events.
      AddHandler Me.Pagination1.FirstPage.Click, AddressOf Pagination1_FirstPage_Click
      ' AddHandler does not survive between requests, so every pagination, button and filter
      ' handler is attached again on each Load.
      AddHandler Me.Pagination1.LastPage.Click, AddressOf Pagination1_LastPage_Click
      AddHandler Me.Pagination1.NextPage.Click, AddressOf Pagination1_NextPage_Click
      AddHandler Me.Pagination1.PageSizeButton.Click, AddressOf Pagination1_PageSizeButton_Click
      AddHandler Me.Pagination1.PreviousPage.Click, AddressOf Pagination1_PreviousPage_Click

      ' Setup the button events.
      AddHandler Me.NewButton1.Click, AddressOf NewButton1_Click
      AddHandler Me.RefreshButton1.Click, AddressOf RefreshButton1_Click
      AddHandler Me.ResetButton1.Click, AddressOf ResetButton1_Click
      AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click
      AddHandler Me.SearchButton1.Click, AddressOf SearchButton1_Click
      AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
      AddHandler Me.FilterButton1.Button.Click, AddressOf FilterButton1_Click
      AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click

      ' Setup the filter and search events.
      AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
      AddHandler Me.TitleFilter.SelectedIndexChanged, AddressOf TitleFilter_SelectedIndexChanged
      AddHandler Me.ShowSelectedFilter.SelectedIndexChanged, AddressOf ShowSelectedFilter_SelectedIndexChanged

      ' Passes the localized hint text and the text box's client ID to the client function
      ' setSearchBoxText, which pairs with the onfocus and onblur handlers from SetSearchText1.
      ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchText1SearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & SearchText1.ClientID & """);", True)
    End Sub

    Public Overridable Sub LoadData()
      ' Read data from database. Returns an array of records that can be assigned
      ' to the DataSource table control property.
      Try
        ' Order of work: build join and where clauses, check whether the filter can match
        ' anything, work out the page, fetch or rebuild the rows, then prepend any requested new
        ' rows. Errors are rethrown with a combined message for Control_PreRender to show.
        Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

        ' The WHERE clause will be empty when displaying all records in table.
        Dim wc As WhereClause = CreateWhereClause()
        ' RunQuery False means a filter is active but selects nothing, so the table shows only
        ' requested new rows and both totals are set to zero without querying.
        If wc IsNot Nothing AndAlso Not wc.RunQuery Then
          ' Initialize an empty array of records
          Dim alist As New ArrayList(0)
          Me.DataSource = CType(alist.ToArray(GetType(Business.PositionsRecord)), Business.PositionsRecord())
          ' Add records to the list if needed.
          Me.AddNewRecords()
          Me._TotalRecords = 0
          Me._TotalPages = 0
          Return
        End If

        ' Call OrderBy to determine the order - either use the order defined
        ' on the Query Wizard, or specified by user (by clicking on column heading)
        Dim orderBy As OrderBy = CreateOrderBy()

        ' Get the pagesize from the pagesize control.
        Me.GetPageSize()

        If Me.DisplayLastPage Then
          ' A cached _TotalRecords (zero or more) is reused; only -1 triggers a count query. For
          ' example, 23 records at PageSize 10 give Ceiling(2.3) = 3 pages, so PageIndex becomes
          ' 2.
          Dim recordCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
          Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
          Me.PageIndex = pageCount - 1
        End If

        ' Make sure PageIndex (current page) and PageSize are within bounds.
        If Me.PageIndex < 0 Then
          ' Also covers the empty case: 0 records give 0 pages, so the last-page step sets
          ' PageIndex to -1, which is clamped back to 0 here.
          Me.PageIndex = 0
        End If
        If Me.PageSize < 1 Then
          Me.PageSize = 1
        End If

        ' Retrieve the records and set the table DataSource.
        ' Only PageSize records are fetched starting at PageIndex (zero based).
        If Me.AddNewRecord > 0 Then
          ' Make sure to preserve the previously entered data on new rows.
          Dim postdata As New ArrayList
          ' When the user asked for blank rows, the database is not queried again. Each existing
          ' row is rebuilt from its control, keeping unsaved edits and preserved UI data. Rows
          ' that are already new are rebuilt later in AddNewRecords, which prepends them with the
          ' fresh blanks.
          For Each rc As PositionsTableControlRow In Me.GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              postdata.Add(rc.DataSource)
              UIData.Add(rc.PreservedUIData())
            End If
          Next
          Me.DataSource = CType(postdata.ToArray(GetType(Business.PositionsRecord)), Business.PositionsRecord())
        Else
          ' Get the records from the database
          Me.DataSource = GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
        End If

        ' if the datasource contains no records contained in database, then load the last page.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
          ' A page with no stored records, such as a page index past the end after deletions or
          ' after Next was clicked on the last page, is retried once as the last page. On that
          ' pass DisplayLastPage is already True, so the recursion stops after one level even when
          ' the table is empty.
          Me.DisplayLastPage = True
          LoadData()
        Else
          ' Add any new rows desired by the user.
          Me.AddNewRecords()
        End If

      Catch ex As Exception
        ' Report the error message to the end user
        Dim msg As String = ex.Message
        ' The inner message is appended, for example "Query failed InnerException: timeout", and
        ' the original inner exception is kept as the new exception's inner exception.
        If ex.InnerException IsNot Nothing Then
          msg &= " InnerException: " & ex.InnerException.Message
        End If
        Throw New Exception(msg, ex.InnerException)
      End Try
    End Sub

    ' To customize, override this GetRecords method in PositionsTableControl.
    Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.PositionsRecord()
      ' Because the column list starts empty, the first branch is the one taken. The second branch
      ' applies only when columns are added to selectList to narrow the SELECT.
      Dim selectList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

      Dim recArr As Business.PositionsRecord()
      If selectList.Count = 0 Then
        recArr = Business.BasePositionsTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
        Return recArr
      End If

      ' Narrowed query: the table object selects only the listed columns, and foreign-key
      ' expansion is turned off in the ordering before the page is fetched.
      Dim tbl As PositionsTable = New PositionsTable()
      tbl.SelectedColumns.Clear()
      tbl.SelectedColumns.AddRange(selectList)

      orderBy.ExpandForeignKeyColums = False
      Dim recList As ArrayList = tbl.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
      recArr = CType(recList.ToArray(GetType(JobApplicationSystem.Business.PositionsRecord)), Business.PositionsRecord())
      Return recArr
    End Function

    ''' <summary>
    ''' Follows the same empty-column-list pattern as GetRecords, so the count uses the same join
    ''' and where clause as the page query.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause) As Integer
      Dim selectList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

      Dim recCount As Integer
      If selectList.Count = 0 Then
        recCount = Business.BasePositionsTable.GetRecordCount(join, [where])
        Return recCount
      End If

      Dim tbl As PositionsTable = New PositionsTable()
      tbl.SelectedColumns.Clear()
      tbl.SelectedColumns.AddRange(selectList)

      recCount = CInt(tbl.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing))
      Return recCount
    End Function

    Public Overrides Sub DataBind()
      ' The DataBind method binds UI controls to data columns.
      ' This method is called by LoadData at appropriate times during the page life cycle.
      MyBase.DataBind()

      ' Once the base bind has run, the session copies of the filter, sort, paging and deleted-id
      ' values are removed; SaveControlsToSession writes them again when the page stores its
      ' state.
      ClearControlsFromSession()
      If Me.DataSource Is Nothing Then
        Return
      End If

      Me.BindPaginationControls()

      ' Rows live in a repeater found by ID; if it is missing, only the pagination controls are
      ' bound.
      Dim _Repeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), Repeater)

      If _Repeater Is Nothing Then
        Return
      End If
      _Repeater.DataSource = Me.DataSource
      _Repeater.DataBind()

      ' Setup the filtering expression on the child table control
      ' based on the select row for this parent record
      Dim parentControlId As String = Me.GetParentControlPrimaryKey()

      Dim MasterArray = New ListItemCollection
      Dim SelectionArray = New ListItemCollection
      ' Loads the pending checkbox changes that are not saved yet: additions into MasterArray and
      ' removals into SelectionArray. Either may come back Nothing, which the loops below check
      ' for.
      GetValuesFromHiddenVariable(MasterArray, SelectionArray)

      Dim index As Integer = 0
      For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In _Repeater.Items
        ' Loop through all rows in the table, set its DataSource and call DataBind().
        Dim PositionsTableControlRow As PositionsTableControlRow = CType(repeaterItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
        ' Row i binds to DataSource(i) and, when present, UIData(i). AddNewRecords prepends
        ' records and UI data in the same order, which keeps the two lists aligned.
        PositionsTableControlRow.DataSource = Me.DataSource(index)

        If Me.UIData.Count > index Then
          PositionsTableControlRow.PreviousUIData = Me.UIData(index)
        End If

        PositionsTableControlRow.DataBind()

        Dim CurrentId = PositionsTableControlRow.GetRecord().ID0
        Dim StringSelection = CurrentId.ToString()
        Dim AlreadyMatched As Boolean = False
        If Not IsNothing(MasterArray) Then
          For Each vitem As ListItem In MasterArray
            ' Each hidden entry has the form "positionKeyXml;departmentKeyXml". An entry applies
            ' to this row only when its position ID equals this row's ID0 and its department ID
            ' equals the parent department's ID.
            Dim iTestCriteria() As String = vitem.ToString().Split(";"c)
            If StringSelection = KeyValue.XmlToKey(iTestCriteria(0)).ColumnValueByName("ID") AndAlso parentControlId = KeyValue.XmlToKey(iTestCriteria(1)).ColumnValueByName("ID") Then
              ' A pending add checks the box. Removals are applied after adds, so when one pair
              ' appears in both lists the removal wins and the box ends up unchecked.
              PositionsTableControlRow.SelectRow1.Checked = True
              AlreadyMatched = True
            End If
          Next
        End If
        If Not IsNothing(SelectionArray) Then
          For Each vitem As ListItem In SelectionArray
            Dim iTestCriteria() As String = vitem.ToString().Split(";"c)
            If StringSelection = KeyValue.XmlToKey(iTestCriteria(0)).ColumnValueByName("ID") AndAlso parentControlId = KeyValue.XmlToKey(iTestCriteria(1)).ColumnValueByName("ID") Then
              PositionsTableControlRow.SelectRow1.Checked = False
              AlreadyMatched = True
            End If
          Next
        End If
        ' With no pending change for this pair, the checkbox shows the stored state: checked only
        ' when a JobOpenings record links this department and this position.
        If AlreadyMatched = False Then
          Dim wc = New WhereClause()
          Dim cf = New CompoundFilter()
          ' The compound filter stays empty, so the count uses only these two equality conditions.
          ' With no saved parent, parentControlId is "" and the department condition compares
          ' against an empty value.
          wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, parentControlId)
          wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, StringSelection)

          If JobOpeningsTable.GetRecordCount(cf, wc) > 0 Then
            PositionsTableControlRow.SelectRow1.Checked = True
          Else
            PositionsTableControlRow.SelectRow1.Checked = False
          End If
        End If
        ' Rows queued for deferred deletion stay bound, so their data is still there for SaveData,
        ' but they are hidden.
        PositionsTableControlRow.Visible = Not Me.InDeletedRecordIds(PositionsTableControlRow)
        index = index + 1
      Next

      Dim DuplicateControlsList As ArrayList = New ArrayList()
      ' Only the first repeater item is read, via Exit For, because every item comes from the same
      ' template and shares control IDs. The Photo1 and Title1 IDs are passed to the base class's
      ' duplicate-item handling.
      For Each _repeaterItem As System.Web.UI.WebControls.RepeaterItem In _Repeater.Items
        Dim PositionsTableControlRow As PositionsTableControlRow = CType(_repeaterItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
        DuplicateControlsList.Add(PositionsTableControlRow.Photo1.ID)
        DuplicateControlsList.Add(PositionsTableControlRow.Title1.ID)
        Exit For
      Next
      MyBase.InitializeDuplicateItems(DuplicateControlsList)

      ' Each Set method below fills its filter list or attaches client script. They run after the
      ' rows are bound, so the filter lists are rebuilt on every bind.
      Me.SetOrderSort1()

      Me.SetSearchText1()

      Me.SetShowSelectedFilterLabel()

      Me.SetSortByLabel1()

      Me.SetTitleFilter()

      Me.SetTitleLabel1()

      Me.SetNewButton1()

      Me.SetRefreshButton1()

      Me.SetResetButton1()

      Me.SetSaveButton()

      Me.SetSearchButton1()

      Me.SetActions1Button()

      Me.SetFilterButton1()

      Me.SetFilters1Button()

      Me.SetShowSelectedFilter()


      SetFormulaControls()
      ' SetFilters1Button runs a second time, after SetFormulaControls, so the filter indicator
      ' image reflects the filter selections as they stand after that hook.
      SetFilters1Button()
    End Sub

    ''' <summary>
    ''' Empty hook for subclasses; DataBind calls it after all the standard Set methods.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()

    End Sub

    Public Overridable Sub RegisterPostback()
      ' The Save button is registered with the page as a postback trigger, unlike the other
      ' buttons, which keep their default handling.
      Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "SaveButton"))
    End Sub


    ''' <summary>
    ''' Core formula evaluator that all other overloads call. It reuses the evaluator passed in or
    ''' creates one, loads variables, the data source and this control as context, and returns ""
    ''' for a Nothing result. A format is applied only when the formula has no Format( call of its
    ''' own, so a formula such as "Format([X], ...)" is not formatted twice.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If
      ' Clearing first stops variables from an earlier evaluation on a reused evaluator from
      ' leaking into this one.
      e.Variables.Clear()
      If Not variables Is Nothing Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If
      e.DataSource = dataSourceForEvaluate
      e.CallingControl = Me
      Dim result As Object = e.Evaluate(formula)
      If result Is Nothing Then
        Return ""
      End If
      If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return BaseFormulaUtilsGEN.Format(result, format)
        End If
      End If
      Return result.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads below all forward to the six-argument version, passing Nothing for
    ''' what they omit and True for includeDS unless it is given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

    Public Overridable Sub ResetControl()
      Me.ShowSelectedFilter.ClearSelection()
      ' The current order object is reset before being replaced, either with the session copy or
      ' with a new default, the same way as in Control_Init.
      Me.CurrentSortOrder.Reset()
      If Me.InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If

      ' Returning to the first page keeps the reset from leaving the user on a page that the
      ' changed criteria may no longer fill.
      Me.PageIndex = 0

    End Sub


    ''' <summary>
    ''' Sends the next LoadData back to the first page without touching filters or sort order.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
      Me.PageIndex = 0
    End Sub

    Protected Overridable Sub BindPaginationControls()
      ' Setup the pagination controls.

      ' Bind the buttons for PositionsTableControl pagination.
      If DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
        ' The page number shown is 1-based (PageIndex 2 shows "3"). "0" is shown when the page
        ' holds no stored records, for example when only blank new rows are present.
        Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.Pagination1.CurrentPage.Text = "0"
      End If
      Me.Pagination1.PageSize.Text = Me.PageSize.ToString()

      Me.Pagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
      ' _TotalPages below 0 means the count is not known yet, so the button stays enabled. Because
      ' the If operator short-circuits, that case does not trigger the TotalPages getter's count
      ' query. Zero pages disables the button; otherwise it is disabled only on the final page,
      ' for example PageIndex 2 of 3.
      Me.Pagination1.LastPage.Enabled = If(Me._TotalPages < 0, True, If(Me._TotalPages = 0, False, Not (Me.PageIndex = Me.TotalPages - 1)))

      Me.Pagination1.NextPage.Enabled = If(Me._TotalPages < 0, True, If(Me._TotalPages = 0, False, Not (Me.PageIndex = Me.TotalPages - 1)))

      Me.Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

#Region "Code to get Parent Controls Primary Keys"
    Public Overridable Function GetParentControlPrimaryKey() As String

      ' Retrieve the record id from the parent record control
      Dim parentRow As DepartmentsTableControlRow = CType(MiscUtils.GetParentControlObject(Me, "DepartmentsTableControlRow"), DepartmentsTableControlRow)
      Dim parentPkValue As String = ""
      ' A key comes back only when the enclosing department row has a record that is already
      ' created (saved). Otherwise "" is returned, and the join, where clause and SaveData then
      ' treat the table as having no parent department.
      If Not IsNothing(parentRow) AndAlso Not IsNothing(parentRow.GetRecord()) AndAlso parentRow.GetRecord.IsCreated Then
        parentPkValue = parentRow.GetRecord.ID0.ToString()
      End If

      Return parentPkValue

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Removes this department's pending adds and removes from both hidden fields and keeps other
    ''' departments' entries, then sets DataChanged so PreRender rebinds. The hidden fields are
    ''' found by a page-wide search here, whereas GetValuesFromHiddenVariable searches this
    ''' control's naming container.
    ''' </summary>
    Public Overridable Sub DeleteValuesFromHiddenVariable()
      Dim ParentControlId As String = Me.GetParentControlPrimaryKey()
      Dim _AddValues As HtmlInputHidden
      Dim _MasterArray As New ListItemCollection
      Dim _RemoveValues As HtmlInputHidden
      Dim _SelectionArray As New ListItemCollection
      Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
      ' The ListItemCollection converter lets the serializer read and write the collections as
      ' JSON.
      serializer.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
      _AddValues = CType(Page.FindControlRecursively("_AddValuesPositionsTableControl"), HtmlInputHidden)
      If Not IsNothing(_AddValues) Then
        _MasterArray = serializer.Deserialize(Of ListItemCollection)(_AddValues.Value)
      End If
      _RemoveValues = CType(Page.FindControlRecursively("_RemoveValuesPositionsTableControl"), HtmlInputHidden)
      If Not IsNothing(_RemoveValues) Then
        _SelectionArray = serializer.Deserialize(Of ListItemCollection)(_RemoveValues.Value)
      End If
      Dim _AddValuesTemp As New ListItemCollection
      Dim _RemoveValuesTemp As New ListItemCollection
      If Not IsNothing(_MasterArray) Then
        For Each vitem As ListItem In _MasterArray
          Dim testCriteria() As String = vitem.ToString().Split(";"c)
          ' The department key is the second part of each entry. With parent ID 5, an entry for
          ' department 7 is kept and an entry for department 5 is dropped.
          If ParentControlId <> KeyValue.XmlToKey(testCriteria(1)).ColumnValueByName("ID") Then
            _AddValuesTemp.Add(vitem)
          End If
        Next
      End If
      If Not IsNothing(_SelectionArray) Then
        For Each vitem As ListItem In _SelectionArray
          Dim testCriteria() As String = vitem.ToString().Split(";"c)
          If ParentControlId <> KeyValue.XmlToKey(testCriteria(1)).ColumnValueByName("ID") Then
            _RemoveValuesTemp.Add(vitem)
          End If
        Next
      End If
      ' Each emptied list is stored as an empty string, which the deserializer reads back as no
      ' entries.
      If _RemoveValuesTemp.Count > 0 Then
        _RemoveValues.Value = serializer.Serialize(_RemoveValuesTemp)
      Else
        _RemoveValues.Value = ""
      End If
      If _AddValuesTemp.Count > 0 Then
        _AddValues.Value = serializer.Serialize(_AddValuesTemp)
      Else
        _AddValues.Value = ""
      End If
      ' Setting DataChanged makes Control_PreRender reload and rebind, so checkboxes fall back to
      ' their stored JobOpenings state.
      DataChanged = True
    End Sub

    ''' <summary>
    ''' Output parameters return both pending lists. Callers check each result for Nothing, which is
    ''' what an empty hidden field yields.
    ''' </summary>
    Public Overridable Sub GetValuesFromHiddenVariable(ByRef addVar As ListItemCollection, ByRef removeVar As ListItemCollection)
      Dim _AddValues As HtmlInputHidden
      Dim _RemoveValues As HtmlInputHidden
      Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
      serializer.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
      _AddValues = CType(FindControl("_AddValuesPositionsTableControl"), HtmlInputHidden)
      addVar = serializer.Deserialize(Of ListItemCollection)(_AddValues.Value)
      _RemoveValues = CType(FindControl("_RemoveValuesPositionsTableControl"), HtmlInputHidden)
      removeVar = serializer.Deserialize(Of ListItemCollection)(_RemoveValues.Value)
    End Sub

#Region "Save Data Methods"

    Public Overridable Sub SaveData()
      ' Save the data from UI controls to a database/storage.

      'Read values of the fields
      Dim addDeptPos As New ListItemCollection
      Dim remDeptPos As New ListItemCollection
      GetValuesFromHiddenVariable(addDeptPos, remDeptPos)

      Dim _DataChanged As String
      ' The JobOpenings links are updated only when the session flag "SelectRow1DataChanged" is
      ' present, and written only when it equals "True". The flag lives in session, so it is
      ' shared by all department rows on the page.
      _DataChanged = CType(System.Web.HttpContext.Current.Session("SelectRow1DataChanged"), String)
      If Not String.IsNullOrEmpty(_DataChanged) Then
        If (_DataChanged.Equals("True")) Then
          Dim deptId As String = ""
          Dim posId As String = ""
          deptId = Me.GetParentControlPrimaryKey()
          Try
            If Not IsNothing(addDeptPos) Then
              For Each item As ListItem In addDeptPos
                Dim iTestCriteria() As String = item.ToString().Split(";"c)
                ' The position ID is taken from the first part of the entry, before the department
                ' check, so posId always comes from the entry being processed.
                posId = KeyValue.XmlToKey(iTestCriteria(0).ToString()).ColumnValueByName("ID")

                ' Only entries for this control's parent department are written; entries for other
                ' departments are left for their own table controls.
                If deptId = KeyValue.XmlToKey(iTestCriteria(1)).ColumnValueByName("ID") Then
                  Dim wc = New WhereClause()
                  Dim cf = New CompoundFilter()
                  wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, deptId)
                  wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, posId)

                  ' A link is inserted only when none exists for the pair, so re-checking an
                  ' already open position does not create a second JobOpenings row.
                  If JobOpeningsTable.GetRecordCount(cf, wc) = 0 Then
                    Dim d = New JobOpeningsRecord()
                    ' Values are parsed into the columns found by name, so the new record carries
                    ' only the position and department IDs before it is saved.
                    d.Parse(posId, d.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition"))
                    d.Parse(deptId, d.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID"))
                    d.Save()
                  End If
                End If
              Next
            End If
            If Not IsNothing(remDeptPos) Then
              For Each item As ListItem In remDeptPos
                Dim iTestCriteria() As String = item.ToString().Split(";"c)
                posId = KeyValue.XmlToKey(iTestCriteria(0).ToString()).ColumnValueByName("ID")

                If deptId = KeyValue.XmlToKey(iTestCriteria(1)).ColumnValueByName("ID") Then
                  ' The delete key combines the department, the position and the JobOpenings ID
                  ' found below, since deletion needs the record's own ID.
                  Dim pk As BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue()
                  pk.AddElement(JobOpeningsTable.Instance.DepartmentIDColumn.InternalName, deptId)
                  pk.AddElement(JobOpeningsTable.Instance.JobPositionColumn.InternalName, posId)
                  ' Code to get an ID given the attributes of JobOpeningsRecord
                  Dim wc = New WhereClause()
                  Dim cf = New CompoundFilter()

                  wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, deptId)
                  wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, posId)
                  Dim id As String()
                  ' Fetches at most one ID for the pair. The count check below guards the id(0)
                  ' access, so when no link exists nothing is deleted.
                  id = JobOpeningsTable.GetValues(JobOpeningsTable.Instance.ID0Column, wc, Nothing, 1)
                  If JobOpeningsTable.GetRecordCount(cf, wc) > 0 Then
                    pk.AddElement(JobOpeningsTable.Instance.ID0Column.InternalName, id(0))
                    JobOpeningsTable.DeleteRecord(pk)
                  End If
                End If
              Next
            End If

          Catch ex As Exception
            ' Errors are reported to the user and then rethrown, so the caller rolls back instead
            ' of committing.
            Page.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Throw
          Finally
          End Try
        End If
        ' Whenever the flag is present and no write above failed, it is reset to "False" and this
        ' department's hidden entries are cleared, even if the flag was not "True".
        System.Web.HttpContext.Current.Session.Remove("SelectRow1DataChanged")
        System.Web.HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
        DeleteValuesFromHiddenVariable()
      End If

      ' Rows queued for deletion are deleted, and visible rows save their own edits; rows hidden
      ' for any other reason are skipped.
      For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
        If Me.InDeletedRecordIds(recCtl) Then
          ' Delete any pending deletes.
          recCtl.Delete()
        ElseIf recCtl.Visible Then
          recCtl.SaveData()
        End If
      Next

      ' Set DataChanged on this control to True. This is done so that the viewer control 
      ' whose viewer is this editor control re-loads the data in its LoadData method.
      DataChanged = True
      ' ResetData makes the next AddNewRecords skip rebuilding new rows from the controls, so the
      ' reload shows fresh database rows.
      ResetData = True

      For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
        ' After saving, no row counts as new and the deletion queue is emptied, so a later save
        ' does not repeat these inserts or deletes.
        recCtl.IsNewRecord = False
      Next
      DeletedRecordIds = Nothing

    End Sub

#End Region

#Region "Overriding bind method"
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
      Dim jf As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
      ' With no page, for example when called outside the page life cycle, an empty join is
      ' returned.
      If (Not IsNothing(Page)) Then

        Dim parentPkValue As String = Me.GetParentControlPrimaryKey()

        ' Modify this section, if you want to change the selection visibility behaviour.
        If MiscUtils.IsValueSelected(Me.ShowSelectedFilter) AndAlso Not String.IsNullOrEmpty(parentPkValue) Then
          ' Joins Positions.ID0 to JobOpenings.JobPosition only when the show-selected list has a
          ' value and the parent department is saved. CreateWhereClause adds the matching
          ' DepartmentID condition under the same conditions, so together they limit rows to
          ' positions open in this department.
          jf.AddJoin(BasePositionsTable.ID0, Nothing, BaseJobOpeningsTable.JobPosition, Nothing)
        End If
      End If

      Return jf
    End Function

    Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy

      Return Me.CurrentSortOrder

    End Function

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      ' The table's inner filter is cleared first so a filter left from earlier use of the shared
      ' instance does not narrow this query.
      PositionsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' CreateWhereClause() Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.

      Dim hasSearchClause As Boolean = False

      Dim hasFilterClause As Boolean = False

      ' Get the search text string
      If MiscUtils.IsValueSelected(Me.SearchText1) Then
        ' Hint text, or text that begins with the hint, is cleared from the box so it never
        ' becomes a search term.
        If Me.SearchText1.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
          Me.SearchText1.Text = ""
        ElseIf Me.SearchText1.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
          Me.SearchText1.Text = ""
        Else
          ' Removes the ellipses that type-ahead suggestions carry. A leading "..." is dropped. A
          ' trailing "..." is dropped and the text is cut back to the last whitespace to remove a
          ' partial word, so "...senior dev..." becomes "senior". Text with no inner space, such
          ' as "dev...", becomes "dev".
          If Me.SearchText1.Text.StartsWith("...") Then
            Me.SearchText1.Text = Me.SearchText1.Text.Substring(3, Me.SearchText1.Text.Length - 3)
          End If

          If Me.SearchText1.Text.EndsWith("...") Then
            Me.SearchText1.Text = Me.SearchText1.Text.Substring(0, Me.SearchText1.Text.Length - 3)
            Dim iLoc As Int32 = Me.SearchText1.Text.Length - 1
            While iLoc > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText1.Text.Chars(iLoc))
              iLoc -= 1
            End While
            If iLoc > 0 Then
              Me.SearchText1.Text = Me.SearchText1.Text.Substring(0, iLoc)
            End If
          End If
        End If

        Dim _SearchForTextboxText As String = MiscUtils.GetSelectedValue(Me.SearchText1, Me.GetFromSession(Me.SearchText1))

        ' Add the active search columns to the search columns collection.
        If MiscUtils.IsValueSelected(Me.SearchText1) Then
          ' The cleaned text must be contained in the Title or the Image column (ORed together),
          ' and that group is ANDed with the other criteria.
          Dim multiColSearchClause As WhereClause = New WhereClause()
          Dim searchColumnList As ColumnList = New ColumnList()
          searchColumnList.Add(BasePositionsTable.Title0, True)
          searchColumnList.Add(BasePositionsTable.Image, True)

          For Each column As BaseClasses.Data.BaseColumn In searchColumnList
            multiColSearchClause.iOR(column, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText1, Me.GetFromSession(Me.SearchText1)), True, False)
          Next
          wc.iAND(multiColSearchClause)
        End If
      End If

      ' Get Title filter value to make the WHERE clause.
      If MiscUtils.IsValueSelected(Me.TitleFilter) Then
        ' Selected items are counted first so that placeholder values can be dropped when real
        ' titles are also chosen.
        hasFilterClause = True

        Dim count As Integer = 0
        For Each listItem As System.Web.UI.WebControls.ListItem In Me.TitleFilter.Items
          If listItem.Selected Then
            count += 1
          End If
        Next

        ' Create the filter
        Dim TitleFilterWhereClause As WhereClause = New WhereClause()

        ' Display the selected items.
        For Each item As System.Web.UI.WebControls.ListItem In Me.TitleFilter.Items
          ' When more than one item is selected, "--ANY--" and "--PLEASE_SELECT--" are deselected
          ' so they are not matched as literal titles. For example, "--ANY--" plus "Clerk" leaves
          ' only Title = "Clerk".
          If (item.Selected) Then
            If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
              If count > 1 Then
                item.Selected = False
              End If
            End If
          End If
          If item.Selected Then
            TitleFilterWhereClause.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
          End If
        Next

        wc.iAND(TitleFilterWhereClause)

      End If

      ' Modify this section, if you want to change the selection visibility behaviour.
      If MiscUtils.IsValueSelected(Me.ShowSelectedFilter) Then
        ' Filters the joined JobOpenings rows to the parent department; this depends on the join
        ' from CreateCompoundJoinFilter, which is added under the same conditions.
        Dim parentPkValue As String = Me.GetParentControlPrimaryKey()
        If Not String.IsNullOrEmpty(parentPkValue) Then
          wc.iAND(BaseJobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, parentPkValue, False, False)
        End If
      End If
      Return wc
    End Function



    ''' <summary>
    ''' Where-clause builder for type-ahead requests. It takes the search text as an argument and
    ''' reads the Title filter from the "_Ajax" session copy instead of from controls. Search terms
    ''' are applied only when the request comes from "SearchText1".
    ''' </summary>
    Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String,
        AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause

      PositionsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      Dim sessionId As String
      ' CreateWhereClause() Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.

      Dim hasSearchClause As Boolean = False

      Dim hasFilterClause As Boolean = False


      ' The page path stored by SaveControlsToSession_Ajax forms part of the session key for the
      ' Ajax title filter.
      sessionId = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)


      ' Get the search text string for the specified search control.
      If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText1" Then
        ' Same ellipsis cleanup as in the other overload, applied to a local copy and followed by
        ' a trim, so the text box itself is left unchanged.
        Dim originalSearchTextCleaned As String = searchText
        If searchText.StartsWith("...") Then
          originalSearchTextCleaned = searchText.Substring(3, searchText.Length - 3)
        End If

        If originalSearchTextCleaned.EndsWith("...") Then
          originalSearchTextCleaned = originalSearchTextCleaned.Substring(0, originalSearchTextCleaned.Length - 3)
          Dim iLoc As Int32 = originalSearchTextCleaned.Length - 1
          While iLoc > 0 AndAlso Not Char.IsWhiteSpace(originalSearchTextCleaned.Chars(iLoc))
            iLoc -= 1
          End While
          If iLoc > 0 Then
            originalSearchTextCleaned = originalSearchTextCleaned.Substring(0, iLoc)
          End If
        End If
        originalSearchTextCleaned = originalSearchTextCleaned.Trim()


        If MiscUtils.IsValueSelected(originalSearchTextCleaned) Then

          Dim AutoSearchWhereClause As WhereClause = New WhereClause()

          ' In word-start mode each column matches when it starts with the text, or when it
          ' contains the separator pattern followed by the text; with the caller's "[^a-zA-Z0-9]"
          ' and "dev", that second value is "[^a-zA-Z0-9]dev". Any other mode uses a plain
          ' contains match.
          If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
            Dim searchColumnList As ColumnList = New ColumnList()
            searchColumnList.Add(BasePositionsTable.Title0, True)
            searchColumnList.Add(BasePositionsTable.Image, True)

            For Each column As BaseClasses.Data.BaseColumn In searchColumnList
              AutoSearchWhereClause.iOR(column, BaseFilter.ComparisonOperator.Starts_With, originalSearchTextCleaned, True, False)
              AutoSearchWhereClause.iOR(column, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & originalSearchTextCleaned, True, False)
            Next
          Else
            Dim searchColumnList As ColumnList = New ColumnList()
            searchColumnList.Add(BasePositionsTable.Title0, True)
            searchColumnList.Add(BasePositionsTable.Image, True)

            For Each column As BaseClasses.Data.BaseColumn In searchColumnList
              AutoSearchWhereClause.iOR(column, BaseFilter.ComparisonOperator.Contains, originalSearchTextCleaned, True, False)
            Next
          End If

          wc.iAND(AutoSearchWhereClause)
        End If
      End If

      ' Get Title filter value to make the WHERE clause.
      Dim TitleFilterSelectedValue As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & sessionId & "TitleFilter_Ajax"), String)
      ' The key is built from the session ID, the stored page path and "TitleFilter_Ajax". When
      ' nothing is stored, no title condition is added.
      If MiscUtils.IsValueSelected(TitleFilterSelectedValue) Then

        hasFilterClause = True

        ' Add the searchcriterias for selected nodes in treeview
        If Not IsNothing(TitleFilterSelectedValue) Then

          ' Uses the same comma-list format as Control_Init, skipping leading empty pieces and
          ' ORing one Title equality per remaining title.
          Dim _items As String() = TitleFilterSelectedValue.Split(","c)
          Dim count As Integer = 0
          Dim TitleFilterWhereClause As WhereClause = New WhereClause()

          For Each item As String In _items
            If count = 0 AndAlso item.ToString().Equals("") Then
              Continue For
            End If
            TitleFilterWhereClause.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
            count = count + 1
          Next
          wc.iAND(TitleFilterWhereClause)
        End If

      End If

      Return wc

    End Function

    ''' <summary>
    ''' Builds up to count suggestions, 10 when count is 0. It uses the current join plus a
    ''' word-start search on the prefix, tries each record's Title first and then its Image, and
    ''' keeps at most one suggestion per record. The results are sorted before being returned.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_SearchText1(ByVal prefixText As String, ByVal count As Integer) As String()

      Dim joinFilter As CompoundFilter
      Dim whereClause As WhereClause
      Dim deliminatedList As New ArrayList()      'maintains an ordered list of matched values
      Dim duplicateHash As New ArrayList()        'used to find duplicate result items
      Dim resultArray() As String                 'returned suggested search string list
      Dim suggestionFound As Boolean              'true if any suggestion added to list

      joinFilter = CreateCompoundJoinFilter()

      If count = 0 Then
        count = 10
      End If

      ' "[^a-zA-Z0-9]" is the word-separator pattern. It goes into the where clause here and into
      ' the regular expressions that FormatSuggestions builds.
      whereClause = CreateWhereClause(prefixText, "SearchText1", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

      Dim results As Business.PositionsRecord() = Business.BasePositionsTable.GetRecords(
            joinFilter, whereClause, Nothing, 0, count, count)

      Dim result As Business.PositionsRecord = Nothing
      Dim resultItem As String = ""

      For Each result In results
        ' exit loop when list is = suggestion count specified
        If deliminatedList.Count >= count Then
          ' Stops once count suggestions are collected, even if more records were returned.
          Exit For

        Else
          ' suggestion for 'Title' column

          resultItem = result.Format(BasePositionsTable.Title0)
          ' For full-text columns the prefix is reduced to its first term that the full-text
          ' expression does not exclude. A case-insensitive contains test in the current culture
          ' then decides whether the Title can supply a suggestion.
          If Not resultItem Is Nothing Then
            Dim prefixTextTemp As String = prefixText
            If BasePositionsTable.Title0.IsFullTextSearchable Then
              Dim fte As BaseClasses.Data.FullTextExpression = New BaseClasses.Data.FullTextExpression()
              prefixTextTemp = fte.GetFirstNonExcludedTerm(prefixTextTemp)
            End If
            If Not String.IsNullOrEmpty(prefixTextTemp) AndAlso
               resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).
               Contains(prefixTextTemp.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

              ' The suggestion window is 50 characters with the match placed near its middle.
              ' Continue For skips the Image column once the Title has produced a suggestion.
              suggestionFound = FormatSuggestions(prefixTextTemp, resultItem, 50,
                "InMiddleOfMatchedString", "WordsStartingWithSearchString",
                "[^a-zA-Z0-9]", deliminatedList, BasePositionsTable.Title0.IsFullTextSearchable)
              If suggestionFound Then
                Continue For
              End If
            End If
          End If

          ' suggestion for 'Image' column
          resultItem = result.Format(BasePositionsTable.Image)
          ' The Image column is tried only when the Title gave no new suggestion, with the same
          ' prefix reduction and contains test.
          If Not resultItem Is Nothing Then
            Dim prefixTextTemp As String = prefixText
            If BasePositionsTable.Image.IsFullTextSearchable Then
              Dim fte As BaseClasses.Data.FullTextExpression = New BaseClasses.Data.FullTextExpression()
              prefixTextTemp = fte.GetFirstNonExcludedTerm(prefixTextTemp)
            End If
            If Not String.IsNullOrEmpty(prefixTextTemp) AndAlso
               resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).
               Contains(prefixTextTemp.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then

              suggestionFound = FormatSuggestions(prefixTextTemp, resultItem, 50,
                "InMiddleOfMatchedString", "WordsStartingWithSearchString",
                "[^a-zA-Z0-9]", deliminatedList, BasePositionsTable.Image.IsFullTextSearchable)
              If suggestionFound Then
                Continue For
              End If
            End If
          End If

        End If

      Next

      ' Sorts the list of suggested strings
      deliminatedList.Sort()
      ' ReDim with an upper bound of Count - 1 gives a zero-length array when there are no
      ' suggestions, so callers get an empty array rather than Nothing.
      ReDim resultArray(deliminatedList.Count - 1)
      Array.Copy(deliminatedList.ToArray(), resultArray, deliminatedList.Count)

      Return resultArray

    End Function

    ''' <summary>
    ''' Overload that does not strip HTML.
    ''' </summary>
    Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer,
                    AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String,
                    AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
      Return FormatSuggestions(prefixText, resultItem, columnLength,
                    AutoTypeAheadDisplayFoundText, autoTypeAheadSearch,
                    AutoTypeAheadWordSeparators, resultList, False)

    End Function

    ''' <summary>
    ''' Finds where prefixText matches in resultItem, cuts a window of about columnLength characters
    ''' around it in the chosen display mode, reduces the window to the line holding the match and
    ''' adds it to resultList if it is not already there. Returns True only when a suggestion was
    ''' added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer,
                    AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String,
                    AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean

      Dim Index As Integer
      Dim foundIndex As Integer
      Dim firstIndex As Integer
      Dim lastIndex As Integer
      Dim subString As String

      If stripHTML Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If

      ' Case-insensitive position of the prefix, or -1 when absent.
      Index = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      subString = ""
      Dim matchStartedInteriorWord = False
      Dim matchFound As Boolean = False
      ' exclude searched string match is from starting or first match
      ' found from middle of some sentense or word
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Index <> 0 Then

        ' In word-start mode a match that is not at position 0 must follow a separator. For
        ' "Senior Developer" and "dev", IndexOf gives 7, and the regex matches " Dev" at 6, so
        ' Index becomes 6 and the match counts as a word start. For "Webdev" no separator precedes
        ' "dev", so nothing is added and False is returned.
        Dim regexWordBegin As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If regexWordBegin.IsMatch(resultItem) Then
          Index = regexWordBegin.Match(resultItem).Index
          matchStartedInteriorWord = True
        End If

        ' When the position found is not a space, the index moves back to the start of the
        ' non-space run before the separator, so the window starts at a whole token.
        If Index >= 0 AndAlso Not resultItem.Chars(Index).ToString() = " " Then
          Dim regex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If regex.IsMatch(resultItem) Then
            Index = regex.Match(resultItem).Index
            matchStartedInteriorWord = True
          End If
        End If
      End If

      If Index = 0 Or matchStartedInteriorWord Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          ' In anywhere mode the start moves back to the beginning of the word holding the match.
          ' The window then runs forward from Index, or covers the rest of the string when that
          ' fits in columnLength.
          Dim regexWordBegin As Regex = New Regex("\S*" & Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") = True Then
            If regexWordBegin.IsMatch(resultItem) Then
              Index = regexWordBegin.Match(resultItem).Index
              matchStartedInteriorWord = True
            End If
          End If
          ' Return entire string if string length is less than column length
          If (Len(resultItem) - Index) <= columnLength Then
            ' Index 0 returns the whole item; otherwise the tail from Index is returned because it
            ' already fits.
            If Index = 0 Then
              subString = resultItem
            Else
              subString = resultItem.Substring(Index)
            End If
          Else
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, Index, Index + columnLength, StringUtils.Direction.Forward)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' Determine the starting and ending points for a substring
          ' which has a length specified by columnLength and has
          ' suggestionText in the "center" of the substring.
          Dim centerPoint As Integer
          ' Half the window, 25 for the 50 used by callers. CInt rounds halves to even, so 51
          ' would give 26.
          centerPoint = CInt(columnLength / 2)
          ' Four cases: short items are kept whole; a match near the end takes a window running
          ' back from the end; a match within the first half-window takes one from the start;
          ' otherwise the window is centered. For a 120-character item with Index 60, the window
          ' spans 35 to 85.
          If Len(resultItem) <= columnLength Then
            subString = resultItem
          ElseIf Index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - Index < centerPoint Then
            ' if match happens to be at the end of the resultItem
            ' then extract substring backwards from the end of resultItem
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
          ElseIf Index <= centerPoint Then
            ' stop substring at the beginning of resultItem
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
          Else
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, Index - centerPoint, Index - centerPoint + columnLength, StringUtils.Direction.Both)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          ' Determine the starting and ending points for a substring
          ' which has a length specified by columnLength and ends at the
          ' end of the first word which includes suggestionText.
          Dim regex As Regex = New Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          ' The window ends at the first whitespace after the matched text, or at the end of the
          ' item.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(Index, 0), System.StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), Index + 1) Else endOfMatch = Index + 1
          If regex.IsMatch(resultItem, endOfMatch) Then
            Index = regex.Match(resultItem, endOfMatch).Index
          Else
            Index = resultItem.Length
          End If

          ' Keeps Index within the string before it is used as a substring length.
          If Index > Len(resultItem) Then
            Index = Len(resultItem)
          End If

          If Index <= columnLength Then
            subString = resultItem.Substring(0, Index)
          Else
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, Index - columnLength, Index, StringUtils.Direction.Backward)
          End If
        End If

        ' validate that the searched item string is part of the
        ' substring and there is no HTML
        foundIndex = subString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
        ' Whole-word trimming can push the match out of the window; such windows are rejected.
        If foundIndex < 0 Then
          Return False
        End If

        ' validate that substring is not multi-line string
        ' if yes then extract the first line of that string
        Dim regexLine As Regex = New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Cuts the window at the first line break found at or after the match, so the suggestion
        ' does not run onto the next line.
        firstIndex = -1
        If regexLine.IsMatch(subString, foundIndex) Then
          firstIndex = regexLine.Match(subString, foundIndex).Index
        End If
        If firstIndex > -1 Then
          subString = subString.Substring(0, firstIndex)
        End If

        ' search for last index of a newline
        Dim regexLineLast As Regex = New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", CType(System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft, System.Text.RegularExpressions.RegexOptions))
        ' The right-to-left regex searches backward from the match for the last line break before
        ' it; only the text after that break is kept, so the suggestion is the single line holding
        ' the match.
        lastIndex = -1
        If regexLineLast.IsMatch(subString, foundIndex) Then
          lastIndex = regexLineLast.Match(subString, foundIndex).Index
        End If
        If lastIndex > -1 Then
          subString = subString.Substring(lastIndex + regexLineLast.Match(subString, foundIndex).Length)
        End If

        ' if the string is not empty and is not already part of suggestions then
        ' add it to suggestion list
        If Not String.IsNullOrEmpty(subString) AndAlso Not resultList.Contains(subString) Then
          ' Equal suggestions from different records are added once, so a repeated suggestion
          ' returns False.
          resultList.Add(subString)
          matchFound = True
        End If
      End If

      Return matchFound

    End Function
#End Region

#Region "Page Events"
    Protected Overridable Sub GetPageSize()
      ' Set the PageSize from the page size control.
      If Not Me.Pagination1.PageSize.Text.Trim() = "" Then
        ' Page size changes come from Pagination1_PageSizeButton_Click and from session or view
        ' state; this method leaves PageSize unchanged.
        Try

        Catch eex As Exception
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Prepends blank rows to the data source. Unless ResetData is set, each visible new row is
    ''' first rebuilt as a record holding its Title1 text, together with its preserved UI data. Then
    ''' AddNewRecord fresh blanks are put in front, and the counter is reset to 0 so they are added
    ''' only once.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

      Dim newRecordList As ArrayList = New ArrayList()
      Dim newUIDataList As New System.Collections.Generic.List(Of Hashtable)

      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
        ' Without the repeater no existing new rows can be read, so the method returns before even
        ' the requested blanks are added.
        Dim _Repeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), Repeater)
        If _Repeater Is Nothing Then
          ' Control not found.
          Return
        End If

        For Each repItem As System.Web.UI.WebControls.RepeaterItem In _Repeater.Items

          Dim recControl As PositionsTableControlRow = CType(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
          If recControl.Visible AndAlso recControl.IsNewRecord() Then

            Dim rec As Business.PositionsRecord = New Business.PositionsRecord()

            If recControl.Title1.Text <> "" Then
              rec.Parse(recControl.Title1.Text, BasePositionsTable.Title0)
            End If

            newUIDataList.Add(recControl.PreservedUIData())

            newRecordList.Add(rec)

          End If
        Next
      End If

      ' Add any new record to the list.
      Dim index As Integer = 0

      Dim startingIndex As Integer = 1

      ' For example, AddNewRecord = 2 inserts two blank records at the front; 0 runs no
      ' iterations.
      For index = startingIndex To Me.AddNewRecord
        newRecordList.Insert(0, New Business.PositionsRecord())
        newUIDataList.Insert(0, New System.Collections.Hashtable())
      Next
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        ' Combined order: fresh blanks, then rebuilt new rows, then the existing DataSource
        ' records.
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)

        finalList.InsertRange(0, newRecordList)

        Me.DataSource = CType(finalList.ToArray(GetType(Business.PositionsRecord)), JobApplicationSystem.Business.PositionsRecord())
      End If

      ' Add the existing UI data to this hash table
      If newUIDataList.Count > 0 Then
        ' UI data is prepended in the same order as the records, so UIData(i) matches
        ' DataSource(i) in DataBind, as long as UIData held entries only for the existing rows.
        Me.UIData.InsertRange(0, newUIDataList)
      End If
    End Sub
#End Region

#Region "Helper Properties"

    Public Sub AddToDeletedRecordIds(ByVal rec As PositionsTableControlRow)
      ' Rows that were never saved have no stored record to delete, so they are not queued.
      If rec.IsNewRecord() Then
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
        Me.DeletedRecordIds &= ","
      End If

      ' IDs are stored bracketed and comma-separated, as in "[12],[15]".
      Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As PositionsTableControlRow) As Boolean
      If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
        Return False
      End If

      ' Brackets make the lookup exact: "[1]" is not found inside "[12]".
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
    ''' <summary>
    ''' The deletion queue is kept between requests in view state (SaveViewState and LoadViewState)
    ''' and in session; SaveData and SaveButton_Click clear it.
    ''' </summary>
    Private _DeletedRecordIds As String

#End Region

#Region "Override Clientside Behavilor"

    Public Overridable Sub SetShowSelectedFilterLabel()

    End Sub

    Public Overridable Sub SetSortByLabel1()

    End Sub

    Public Overridable Sub SetTitleLabel1()

    End Sub

    Public Overridable Sub SetOrderSort1()
      ' The current choice comes from the control, or from session when the control has none.
      PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    ''' <summary>
    ''' Client-side hint: focus clears the hint text and switches to the normal input style, and
    ''' blur on an empty box puts the hint back with the hint style.
    ''' </summary>
    Public Overridable Sub SetSearchText1()
      ' Set the Text property for the SearchText1 control.
      SearchText1.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "') " +
        "{this.value='';this.className='Search_Input';}")

      SearchText1.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "';" +
        "this.className='Search_InputHint';}")

    End Sub

    ''' <summary>
    ''' Rebuilds the title selector from the session list and makes a click open the quick-selector
    ''' popup. The popup receives the selector's client ID as target, plus the encrypted index field
    ''' "Title", the empty value "--ANY--", the localized "All" label and the popup redirect style.
    ''' </summary>
    Public Overridable Sub SetTitleFilter()
      Dim TitleSelectedList As ArrayList = New ArrayList()
      Dim selectedValue As String = Nothing
      If Me.InSession(Me.TitleFilter) Then
        selectedValue = Me.GetFromSession(Me.TitleFilter)
      End If

      Dim items As String()
      If selectedValue IsNot Nothing Then
        items = selectedValue.Split(","c)
        For Each s As String In items
          TitleSelectedList.Add(s)
        Next
      End If


      PopulateTitleFilter(MiscUtils.GetSelectedValueList(Me.TitleFilter, TitleSelectedList), 500)
      Dim pageUrl As String = ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
      pageUrl = Page.ModifyRedirectUrl(pageUrl, "", True)

      pageUrl += "?Target=" & Me.TitleFilter.ClientID

      pageUrl += "&IndexField=" & Page.Encrypt("Title", True)
      pageUrl += "&EmptyValue=" & Page.Encrypt("--ANY--", True)
      pageUrl += "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True)
      pageUrl += "&RedirectStyle=" & Page.Encrypt("Popup", True)
      ' AutoPostBack is written as lowercase "true" or "false" for JavaScript, and "return false"
      ' stops the selector's own click behaviour.
      Me.TitleFilter.Attributes("onClick") = "initializePopupPage(this, '" & pageUrl & "', " & Convert.ToString(Me.TitleFilter.AutoPostBack).ToLower() & ", event); return false;"

    End Sub

    Public Overridable Sub SetShowSelectedFilter()
      ' Rebuilds the show-selected options and keeps the current choice from the control, or from
      ' session when the control has none.
      PopulateShowSelectedFilter(MiscUtils.GetSelectedValue(Me.ShowSelectedFilter, Me.GetFromSession(Me.ShowSelectedFilter)))
    End Sub

    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
      Me.OrderSort1.Items.Clear()
      ' Option values use the form "Column Direction", which OrderSort1_SelectedIndexChanged
      ' parses; "--PLEASE_SELECT--" stands for no choice.
      Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

      Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))

      Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))

      Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Ascending}"), "Title Asc"))

      Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Title {Txt:Descending}"), "Title Desc"))

      Try
        ' An unknown value leaves the selection unchanged instead of raising an error.
        MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
      Catch
      End Try
      ' Make sure that the selectedValue is CASE SENSITIVE!
      If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
        Me.OrderSort1.SelectedValue = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Fills the title selector only with titles that match the selected list from
    ''' CreateWhereClause_TitleFilter, sorted ascending. Each value is formatted, trimmed and cut to
    ''' 50 characters plus "..." when longer. Display texts that collide get the raw value appended.
    ''' Every listed item is then selected.
    ''' </summary>
    Protected Overridable Sub PopulateTitleFilter(ByVal selectedValue As System.Collections.ArrayList, ByVal maxItems As Integer)

      ' Populate the Repeater control with data from the database
      Dim wc As WhereClause = CreateWhereClause_TitleFilter()
      TitleFilter.Items.Clear()

      ' Create the order by expression
      Dim sortOrder As OrderBy = New OrderBy(False, False)
      sortOrder.Add(BasePositionsTable.Title0, OrderByItem.OrderDir.Asc)

      ' Perform the query, retrieving only the columns that are needed.

      Dim items As String() = New String(-1) {}
      ' When no titles are selected, RunQuery is False and the list stays empty, so only the "All"
      ' item added below appears.
      If wc.RunQuery Then
        items = BasePositionsTable.GetValues(BasePositionsTable.Title0, wc, sortOrder, maxItems)
      End If

      ' Convert the data retrieved to a list of the correct data type.
      Dim values As ArrayList = New ArrayList()
      For Each Val As String In items
        ' Make sure that the value is formatted based on the column's formatting rules.
        Dim formattedValue As String
        If BasePositionsTable.Title0.IsColumnValueTypeBoolean() Then
          formattedValue = Val
        Else
          formattedValue = BasePositionsTable.Title0.Format(Val)
        End If

        If Information.IsNothing(formattedValue) Then
          formattedValue = ""
        End If

        formattedValue = formattedValue.Trim()

        If formattedValue.Length > 50 Then
          formattedValue = Convert.ToString(formattedValue.Substring(0, 50)) + "..."
        End If

        ' When two values format to the same text, for example "Clerk" and "Clerk  ", both items
        ' get a suffix of the form " (ID <value>)", with the value cut to 38 characters.
        Dim viewItem As System.Web.UI.WebControls.ListItem = TitleFilter.Items.FindByText(formattedValue)
        If Not Information.IsNothing(viewItem) Then
          values.Add(formattedValue)

          If Not String.IsNullOrEmpty(viewItem.Value) Then
            viewItem.Text = formattedValue & " (" + "ID" & " " & viewItem.Value.Substring(0, Math.Min(viewItem.Value.Length, 38)) & ")"
          End If
        End If

        Dim newItem As ListItem = New ListItem(formattedValue, Val)

        ' Check if the value should be selected.
        TitleFilter.Items.Add(newItem)

        If values.Contains(formattedValue) AndAlso (Not String.IsNullOrEmpty(Val)) Then
          newItem.Text = formattedValue & " (" + "ID" & " " & Val.Substring(0, Math.Min(Val.Length, 38)) & ")"
        End If

      Next

      Try

      Catch ex As Exception

      End Try


      ' Make column big enough to hold the largest item
      TitleFilter.SetFieldMaxLength(50)


      If TitleFilter.Items.Count = 0 Then
        ' An empty list still offers the localized "All" item with value "--ANY--".
        TitleFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
      End If

      ' Set the selected values.
      For Each i As System.Web.UI.WebControls.ListItem In TitleFilter.Items
        ' All items are selected because the selector shows only the chosen titles.
        i.Selected = True
      Next

    End Sub

    Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String)
      Me.ShowSelectedFilter.Items.Clear()
      ' Two fixed choices: "--ANY--" (show all) and "--Included--", the default from Control_Init.
      Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowAll}"), "--ANY--"))

      Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowIncluded}"), "--Included--"))

      MiscUtils.SetSelectedValue(Me.ShowSelectedFilter, selectedValue)
    End Sub

    ''' <summary>
    ''' Builds the where clause that limits the title selector's list to the selected titles, taken
    ''' from session and merged with the control's own selection. An empty list sets RunQuery False
    ''' so no query runs; otherwise each title adds an ORed equality.
    ''' </summary>
    Public Overridable Function CreateWhereClause_TitleFilter() As BaseClasses.Data.WhereClause

      ' CreateWhereClause_TitleFilter() generates the where clause for the control
      ' called TitleFilter.
      ' To customize, create a partial class for PositionsTableControl
      ' and override this method.
      Dim HasNullFilter As Boolean = False
      Dim HasAnyOrPleaseSelectFilter As Boolean = False
      Dim TitleSelectedList As ArrayList = New ArrayList()
      Dim selectedValue As String = Nothing

      If Me.InSession(Me.TitleFilter) Then
        selectedValue = Me.GetFromSession(Me.TitleFilter)

      End If

      Dim items As String()
      If selectedValue IsNot Nothing Then
        items = selectedValue.Split(","c)
        For Each s As String In items
          TitleSelectedList.Add(s)
        Next
      End If

      TitleSelectedList = MiscUtils.GetSelectedValueList(Me.TitleFilter, TitleSelectedList)
      Dim wc As WhereClause = New WhereClause()

      If TitleSelectedList Is Nothing OrElse TitleSelectedList.Count = 0 Then
        ' Set the RunQuery to false because the filter is on and nothing is selected
        ' results in nothing being returned.
        wc.RunQuery = False
      Else
        ' Loop through all the selected values and add to the where clause.
        For Each field As String In TitleSelectedList
          wc.iOR(BasePositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, field)
        Next
      End If

      ' Just return the where clause.
      Return wc

    End Function

    ''' <summary>
    ''' All reloading happens here, once all event handlers have set DataChanged or ResetData, and
    ''' inside one transaction. Errors become a client alert rather than an exception, and the
    ''' transaction is always ended.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

      ' Save filter controls to values to session.

      Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)

      Me.SaveToSession(Me.SearchText1, Me.SearchText1.Text)


      ' Selected titles are joined with a leading comma, so ["Clerk", "Manager"] is stored as
      ' ",Clerk,Manager", the form that Control_Init, SetTitleFilter and
      ' CreateWhereClause_TitleFilter split.
      Dim selectedvals As System.Collections.ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
      Dim vals As String = ""
      If Not selectedvals Is Nothing Then
        For Each item As String In selectedvals
          vals = vals & "," & item
        Next
      End If

      Me.SaveToSession(Me.TitleFilter, vals)

      Me.SaveToSession(Me.ShowSelectedFilter, Me.ShowSelectedFilter.SelectedValue)

      If (Not Me.CurrentSortOrder Is Nothing) Then
        Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
      End If
      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

      Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ''' <summary>
    ''' Runs on every Load and stores the search text and title list under fixed "_Ajax" names, for
    ''' use by the type-ahead overload of CreateWhereClause.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()

      ' Save filter controls to values to session.

      Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
      Me.SaveToSession("SearchText1_Ajax", Me.SearchText1.Text)
      Dim selectedvals As System.Collections.ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
      Dim vals As String = ""
      If Not selectedvals Is Nothing Then
        For Each item As String In selectedvals
          vals = vals & "," & item
        Next
      End If
      Me.SaveToSession("TitleFilter_Ajax", vals)

      ' Stores the page path so that CreateWhereClause can rebuild the key of the Ajax title
      ' filter.
      HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath

    End Sub

    Protected Overrides Sub ClearControlsFromSession()

      ' Removes the same keys that SaveControlsToSession writes; DataBind calls this after
      ' binding.
      MyBase.ClearControlsFromSession()

      ' Clear filter controls values from the session.

      Me.RemoveFromSession(Me.OrderSort1)
      Me.RemoveFromSession(Me.SearchText1)
      Me.RemoveFromSession(Me.TitleFilter)
      Me.RemoveFromSession(Me.ShowSelectedFilter)
      Me.RemoveFromSession(Me, "Order_By")
      Me.RemoveFromSession(Me, "Page_Index")
      Me.RemoveFromSession(Me, "Page_Size")

      Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
      ' Load view state for pagination control.
      Dim orderByStr As String = CType(ViewState("PositionsTableControl_OrderBy"), String)


      ' The sort order comes back from view state, or a new default when none was saved.
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
      End If

      Dim paginationCtl As Control = Me.FindControl("Pagination1")
      Dim summary As String = ""
      If Not paginationCtl Is Nothing Then
        Dim pag1 As Control = CType(paginationCtl, Control).FindControl("_Summary")
        If pag1 IsNot Nothing Then
          ' The pagination summary text selects the mode. With "Infinite Pagination" the page
          ' index is not restored, and with the mobile variant it is reset to 0 unless the query
          ' string contains "InfiIframe".
          If CType(pag1, TextBox).Text.Equals("Infinite Pagination") Then
            summary = "Infinite Pagination"
          End If
          If CType(pag1, TextBox).Text.Equals("Infinite Pagination Mobile") Then
            summary = "Infinite Pagination Mobile"
          End If
        End If
      End If


      If Not summary.Equals("Infinite Pagination") Then
        If Me.Page.ClientQueryString.Contains("InfiIframe") = False AndAlso summary.Equals("Infinite Pagination Mobile") Then
          ViewState("Page_Index") = 0
        End If
        Dim orderViewStateStr As String = CType(ViewState("Page_Index"), String)

        If orderViewStateStr IsNot Nothing Then
          Me.PageIndex = CInt(orderViewStateStr)
        End If
      End If

      Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)

      If pageSizeStr IsNot Nothing Then
        ' Page size and the deletion queue are restored from view state, so queued deletions
        ' survive postbacks until a save clears them.
        Me.PageSize = CInt(pageSizeStr)
      End If

      Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    Protected Overrides Function SaveViewState() As Object

      ' Save pagination state.
      If Me.CurrentSortOrder IsNot Nothing Then
        ViewState("PositionsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      End If
      ' Page index and size are stored as integers; LoadViewState converts them back through
      ' strings.
      ViewState("Page_Index") = Me.PageIndex
      ViewState("Page_Size") = Me.PageSize

      ViewState("DeletedRecordIds") = Me.DeletedRecordIds

      Return MyBase.SaveViewState()

    End Function

    ''' <summary>
    ''' Sets up the New button on the client: a click opens the add-position popup with this table's
    ''' postback tracker as target, so the popup can signal the table to refresh. The click handler
    ''' ends with "return false" so the button does not post back.
    ''' </summary>
    Public Overridable Sub SetNewButton1()
      Try

        Dim url As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
        url = ModifyRedirectUrl(url, "", True)
        url = Page.ModifyRedirectUrl(url, "", True)

        url += "&RedirectStyle=" & Page.Encrypt("Popup", True)
        url += "&Target=" & Page.Encrypt(CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker"), System.Web.UI.Control).ClientID, True)

        Dim OnClick As String = ""

        OnClick &= "initializePopupPage2(document.getElementById('" & CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker"), System.Web.UI.Control).ClientID & "'), '" & url & "', true, event);"
        NewButton1.Attributes("onClick") = OnClick & "return false;"
      Catch ex As Exception
        ' An exception may occur when a button is disabled and does not support
        ' attributes. This empty handler eats that exception.
      End Try
    End Sub

    Public Overridable Sub SetRefreshButton1()

    End Sub

    Public Overridable Sub SetResetButton1()

    End Sub

    Public Overridable Sub SetSaveButton()
      ' SubmitHRefOnce receives the localized save text; the name suggests it blocks repeat
      ' submits.
      Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ + Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") + """);")
    End Sub

    Public Overridable Sub SetSearchButton1()

    End Sub

    Public Overridable Sub SetActions1Button()

    End Sub

    Public Overridable Sub SetFilterButton1()

    End Sub

    Public Overridable Sub SetFilters1Button()
      Dim iExpandableButton As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
      ' The indicator shows the expand arrow by default and a checkmark when either the title
      ' filter or the show-selected filter has a value.
      iExpandableButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
      If MiscUtils.IsValueSelected(Me.TitleFilter) Then
        iExpandableButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
      If MiscUtils.IsValueSelected(Me.ShowSelectedFilter) Then
        iExpandableButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If

    End Sub

    ' event handler for Pagination
    Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' Only the state changes here; the reload happens in Control_PreRender because DataChanged
        ' is set.
        Me.PageIndex = 0
        Me.DataChanged = True
      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    ' event handler for Pagination
    Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' The page number is not computed here; LoadData counts the records and moves to the last
        ' page.
        Me.DisplayLastPage = True
        Me.DataChanged = True
      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    ' event handler for Pagination
    Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' No upper bound is checked here; if the next page comes back empty, LoadData falls back
        ' to the last page.
        Me.PageIndex += 1
        Me.DataChanged = True
      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    ' event handler for Pagination
    Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        Me.DataChanged = True
        Me.PageSize = Me.Pagination1.GetCurrentPageSize()
        ' The shown page number is 1-based, so "3" becomes index 2. A non-numeric value makes
        ' Int32.Parse fail, and the error is shown as an alert.
        Me.PageIndex = Int32.Parse(Me.Pagination1.CurrentPage.Text) - 1
      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    ' event handler for Pagination
    Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' The guard keeps the index from going below 0 and skips the reload when already on the
        ' first page.
        If Me.PageIndex > 0 Then
          Me.PageIndex = Me.PageIndex - 1
          Me.DataChanged = True
        End If
      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    ' event handler for ImageButton
    ' This Delegate Sub Handles the Click event of NewButton1 ImageButton
    Public Overridable Sub NewButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

      ' Action Parameters defined on the Action Button)
      'Redirect:Popup
      'Target:Target:Group_By_Departments_Table$PositionsTableControl_PostbackTracker
      Dim url As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"

      ' Passes on a RedirectStyle from the current request before the encrypted Popup style is
      ' appended below.
      If Me.Page.Request("RedirectStyle") <> "" Then
        url += "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      Dim success As Boolean = True
      Try
        DbUtils.StartTransaction()
        ' Modify the redirect url to insert the parameters before we pass it to the
        ' child page.

        url = ModifyRedirectUrl(url, "", True)
        ' URL expressions are evaluated inside a transaction, since they may read record values. A
        ' failure rolls back, shows an alert and leaves the handler without opening the popup.
        url = Page.ModifyRedirectUrl(url, "", True)

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        success = False
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
      If Not success Then
        Exit Sub
      End If
      ' Makes the page save control state to session before the popup opens, so the filters
      ' survive the round trip.
      Page.ShouldSaveControlsToSession = True

      'Redirect
      url += "&RedirectStyle=" & Page.Encrypt("Popup", True)
      ' The URL is JavaScript-encoded before it goes into the startup script, which opens the same
      ' popup that SetNewButton1 attaches on the client.
      url += "&Target=" & Page.Encrypt(CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker"), System.Web.UI.Control).ClientID, True)

      Dim OnClick As String = ""

      OnClick &= "initializePopupPage2(document.getElementById('" & CType(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker"), System.Web.UI.Control).ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
      ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton1_Click", OnClick, True)


    End Sub


    ' event handler for ImageButton
    ' This Delegate Sub Handles the Click event of RefreshButton1 ImageButton
    Public Overridable Sub RefreshButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Drops this department's pending checkbox changes and has the parent departments table
      ' reload with an empty deletion queue, so the whole department grid is rebuilt from the
      ' database.
      Try
        DbUtils.StartTransaction()

        Call DeleteValuesFromHiddenVariable()
        Dim _DepartmentsTableControl As DepartmentsTableControl = CType(Page.FindControlRecursively("DepartmentsTableControl"), DepartmentsTableControl)
        _DepartmentsTableControl.ResetData = True
        _DepartmentsTableControl.RemoveFromSession(_DepartmentsTableControl, "DeletedRecordIds")
        _DepartmentsTableControl.DeletedRecordIds = Nothing
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub


    ' event handler for ImageButton
    ' This Delegate Sub Handles the Click event of ResetButton1 ImageButton
    Public Overridable Sub ResetButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Clears every filter, the search text and this department's pending checkbox changes, then
      ' restores the sort order as ResetControl does; DataChanged makes PreRender reload.
      Try
        DbUtils.StartTransaction()

        Me.TitleFilter.ClearSelection()
        Me.OrderSort1.ClearSelection()
        Me.SearchText1.Text = ""
        Me.ShowSelectedFilter.ClearSelection()

        Call Me.DeleteValuesFromHiddenVariable()
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
          Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        Me.DataChanged = True

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub


    ' event handler for ImageButton
    ' This Delegate Sub Handles the Click event of SaveButton ImageButton
    Public Overridable Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' SaveData is skipped on a page refresh so a resubmitted request does not repeat the inserts
      ' and deletes, while the commit still runs. SaveData alerts and rethrows on failure, which
      ' lands in the catch below and rolls back.
      Try
        Try
          DbUtils.StartTransaction()
          If Not Me.Page.IsPageRefresh Then
            Me.SaveData()
          End If
          Me.Page.CommitTransaction(sender)

          Dim rec As PositionsTableControlRow
          For Each rec In Me.GetRecordControls()
            rec.IsNewRecord = False
          Next
          Me.DeletedRecordIds = Nothing

        Catch ex As Exception
          Page.RollBackTransaction(sender)
          Page.ErrorOnPage = True

          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        End Try
      Finally
        DbUtils.EndTransaction()
      End Try

    End Sub

    ' event handler for ImageButton
    ' This Delegate Sub Handles the Click event of SearchButton1 ImageButton
    Public Overridable Sub SearchButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' A new search drops this department's pending checkbox changes, since the rows they
      ' referred to may no longer be shown.
      Try
        DbUtils.StartTransaction()

        'Search
        Me.DataChanged = True
        Call Me.DeleteValuesFromHiddenVariable()

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try

      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As EventArgs)
      ' Applying filters behaves like a search: reload and drop this department's pending changes.
      Try
        DbUtils.StartTransaction()

        Me.DataChanged = True
        Call Me.DeleteValuesFromHiddenVariable()

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try

      Catch ex As Exception
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub


    ''' <summary>
    ''' For "Title Asc": the value becomes "TITLE ASC", the last token "ASC" is the direction, and
    ''' removing it leaves "TITLE". That is matched case-insensitively to a column name and turned
    ''' into its internal name.
    ''' </summary>
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      Dim sortItem As OrderByItem
      ' This code uses the selected OrderSort in the DropDownList, whose value has the format
      ' "ColumnName [Asc | Desc]", to sort the DataGrid control.

      Dim currentOrderBy As String = Me.OrderSort1.SelectedValue.ToUpper()

      Dim delims As String() = Split(currentOrderBy, " ")

      If currentOrderBy <> "" Then

        currentOrderBy = currentOrderBy.Replace(delims(delims.Length - 1), "").TrimEnd()

        For Each column As BaseClasses.Data.BaseColumn In Business.BasePositionsTable.GetColumns()
          If (column.Name).ToUpper = currentOrderBy Then
            currentOrderBy = column.InternalName.ToString()
          End If
        Next
      End If
      sortItem = CurrentSortOrder.Find(Business.BasePositionsTable.GetColumnByName(currentOrderBy))

      ' The chosen column replaces the whole sort order, and a geographic order is replaced with a
      ' plain one before the column is added.
      If (sortItem Is Nothing) Or Not (Me.CurrentSortOrder.Items Is Nothing) Then
        If Not Business.BasePositionsTable.GetColumnByName(currentOrderBy) Is Nothing Then
          Me.CurrentSortOrder.Reset()
        End If

        If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
          Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        ' If selected option is null

        If currentOrderBy <> "--PLEASE_SELECT--" Then
          ' The direction is added only when it contains "ASC" or "DESC"; a column name that is
          ' not found leaves the order as it was.
          If Not Business.BasePositionsTable.GetColumnByName(currentOrderBy) Is Nothing Then

            If delims(delims.Length - 1).Contains("ASC") Then

              Me.CurrentSortOrder.Add(Business.BasePositionsTable.GetColumnByName(currentOrderBy), OrderByItem.OrderDir.Asc)

            ElseIf delims(delims.Length - 1).Contains("DESC") Then
              Me.CurrentSortOrder.Add(Business.BasePositionsTable.GetColumnByName(currentOrderBy), OrderByItem.OrderDir.Desc)

            End If
          End If
        End If
      End If

      Me.DataChanged = True
    End Sub

    Protected Overridable Sub TitleFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

      ' Only flags a reload; the new title selection is read from the control in
      ' CreateWhereClause.
      Me.DataChanged = True
    End Sub

    Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' Switching between showing all and showing included positions drops this department's
      ' pending checkbox changes in a transaction of its own; the reload is flagged even if that
      ' step fails.
      Try
        DbUtils.StartTransaction()

        Me.DeleteValuesFromHiddenVariable()
        DbUtils.CommitTransaction()
      Catch ex As Exception
        DbUtils.RollBackTransaction()
        Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        DbUtils.EndTransaction()
      End Try
      Me.DataChanged = True
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' -1 in _TotalRecords means not counted yet; the getter counts once with the current join and
    ''' where clause. The setter also updates TotalPages, for example 23 records at PageSize 10 give
    ''' 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
      Get
        If (Me._TotalRecords < 0) Then
          Me._TotalRecords = Business.BasePositionsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
        End If

        Return Me._TotalRecords
      End Get
      Set(ByVal value As Integer)
        If Me.PageSize > 0 Then
          Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
        End If
        Me._TotalRecords = value
      End Set
    End Property
    Protected _TotalRecords As Integer = -1

    ''' <summary>
    ''' Computed from TotalRecords when _TotalPages is -1, which may trigger the count query.
    ''' </summary>
    Public Property TotalPages() As Integer
      Get
        If (Me._TotalPages < 0) Then
          Me.TotalPages = CType(Math.Ceiling(Me.TotalRecords / Me.PageSize), Integer)
        End If

        Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property
    Protected _TotalPages As Integer = -1

    ''' <summary>
    ''' Set by the Last button and by LoadData's empty-page retry, and read by LoadData to move
    ''' PageIndex to the final page.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Protected _DisplayLastPage As Boolean

    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal value As BaseClasses.Data.OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property
    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

    ''' <summary>
    ''' Typed view of the base class's record storage; LoadData and AddNewRecords replace the whole
    ''' array.
    ''' </summary>
    Public Property DataSource() As JobApplicationSystem.Business.PositionsRecord()
      Get
        Return CType(Me._DataSource, JobApplicationSystem.Business.PositionsRecord())
      End Get
      Set(ByVal value As JobApplicationSystem.Business.PositionsRecord())
        Me._DataSource = value
      End Set
    End Property

#End Region

#Region "Control Properties"

    ''' <summary>
    ''' Each control property below searches the control tree by ID on every access; a missing
    ''' control yields Nothing.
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

    Public ReadOnly Property NewButton1() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
      End Get
    End Property

    Public ReadOnly Property Pagination1() As IPaginationModern
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
      End Get
    End Property

    Public ReadOnly Property RefreshButton1() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RefreshButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property ResetButton1() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property SaveButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property SearchButton1() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton1"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property SearchText1() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText1"), System.Web.UI.WebControls.TextBox)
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

    Public ReadOnly Property TitleFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
      End Get
    End Property

    Public ReadOnly Property TitleLabel1() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel1"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
#End Region


#Region "Helper Functions"

    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      ' Evaluates the URL's expressions through the page, with this control as context.
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      ' Only URLs with parameters for this control are processed, against the record of the first
      ' checked row. If no row is checked and the URL has a "{" expression, a localized "no record
      ' selected" error is raised.
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As Business.PositionsRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As Business.PositionsRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        If includeSession Then
          Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
          ' includeSession False is passed on as an extra False argument; otherwise the
          ' four-argument overload is used.
          Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
      End If
      Return url
    End Function

    Public Overridable Function GetSelectedRecordIndex() As Integer
      ' Returns the position of the first checked row in GetRecordControls order, or -1. In this
      ' table SelectRow1 is also the checkbox that DataBind sets from the job-opening state.
      Dim counter As Integer = 0
      Dim recControl As PositionsTableControlRow

      For Each recControl In Me.GetRecordControls()
        If recControl.SelectRow1.Checked Then
          Return counter
        End If
        counter += 1
      Next

      Return -1

    End Function

    Public Overridable Function GetSelectedRecordControl() As PositionsTableControlRow

      ' Takes the first checked row, or Nothing when none is checked.
      Dim selectedList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If

      Return selectedList(0)

    End Function

    Public Overridable Function GetSelectedRecordControls() As PositionsTableControlRow()

      Dim selectedList As ArrayList = New ArrayList(25)
      Dim recControl As PositionsTableControlRow
      For Each recControl In Me.GetRecordControls()
        ' Rows without a SelectRow1 control are skipped rather than raising an error.
        If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
          selectedList.Add(recControl)
        End If
      Next
      Return CType(selectedList.ToArray(GetType(PositionsTableControlRow)), PositionsTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

      ' Raises a localized error when nothing is checked. Deferred deletion queues saved rows and
      ' hides every checked row until SaveData runs; immediate deletion deletes each row at once
      ' and sets DataChanged and ResetData so PreRender reloads.
      Dim recList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If

      Dim recCtl As PositionsTableControlRow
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
          ' the most recent data from the database.  This happens in PreRender event
          ' based on the current sort, search and filter criteria.
          Me.DataChanged = True
          Me.ResetData = True

        End If
      Next
    End Sub

    Public Overridable Function GetRecordControls() As PositionsTableControlRow()

      ' Collects every descendant with the row ID, in control-tree order, which matches the
      ' repeater order used by DataBind.
      Dim recControlList() As System.Web.UI.Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "PositionsTableControlRow")

      Dim recControl As PositionsTableControlRow
      Dim list As New System.Collections.Generic.List(Of PositionsTableControlRow)
      For Each recControl In recControlList
        list.Add(recControl)
      Next
      Return list.ToArray()
    End Function

    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
      Get
        ' Shadows Page with the application page type so members such as ErrorOnPage and the
        ' transaction helpers are available without casting at each use.
        Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
      End Get
    End Property

#End Region

  End Class

#End Region

End Namespace
