' Drives a mobile job openings list that pages without end. On a first request it restores the
' sort choice, the department and position filters and the search text from session, and on every
' request it attaches the pagination, filter, search and navigation handlers. The handlers only
' change PageIndex, PageSize, the sort order or the DataChanged and ResetData flags.
' Control_PreRender then runs LoadData, which builds the where clause and fetches one page, and
' DataBind, which puts that page into the matching item of a nested repeater and fills the filter
' dropdowns. Paging state is kept in view state between postbacks and in session through
' SaveControlsToSession, and deletions can wait in a bracketed id list until SaveData runs; a
' separate path builds where clauses from session values and formats type-ahead suggestions for
' the search box.
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.Show_JobOpenings_Table_Mobile


''' <summary>
''' Base class for the table control of the page. Every step of loading, binding, filtering and
''' event handling is an Overridable member, so a derived class can replace one step while the order
''' set by Control_Init, Control_Load, Control_PreRender and DataBind stays the same.
''' </summary>
Public Class BaseJobOpeningsTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl


        ''' <summary>
        ''' Exposes EvaluateFormula as a DataSource.EvaluateFormulaDelegate. The delegate type's
        ''' signature decides which of the EvaluateFormula overloads AddressOf binds to, and the
        ''' delegate keeps a reference to this control instance.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

        ''' <summary>
        ''' Runs on every request, before view state is loaded, but restores the four search and
        ''' sort inputs only on the first request, when the page is not a postback; on a postback
        ''' the controls' own posted values are kept. The dropdowns hold no items yet because they
        ''' are filled later in DataBind. Each restored value is therefore added as a lone item just
        ''' so SelectedValue can be set, and the populators later rebuild the list and select that
        ''' value again if it is among the loaded items.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' Setup the filter and search events.


            If Not Me.Page.IsPostBack Then

                Dim OrderSortSelectedValue As String = ""
                If MyBase.InSession(Me.OrderSort) Then
                    OrderSortSelectedValue = MyBase.GetFromSession(Me.OrderSort)
                End If

                If OrderSortSelectedValue <> "" Then
                    ' Text and value are both the stored value, such as "OpenDate Desc", until
                    ' PopulateOrderSort replaces the item with its localized label.
                    Me.OrderSort.Items.Add(New ListItem(OrderSortSelectedValue, OrderSortSelectedValue))
                    Me.OrderSort.SelectedValue = OrderSortSelectedValue
                End If

            End If

            If Not Me.Page.IsPostBack Then

                Dim DepartmentIDFilterSelectedValue As String = ""
                If MyBase.InSession(Me.DepartmentIDFilter) Then
                    DepartmentIDFilterSelectedValue = MyBase.GetFromSession(Me.DepartmentIDFilter)
                Else
                    ' With nothing in session, the department falls back to the result of the
                    ' formula URL("DepartmentID"), evaluated by the one-argument EvaluateFormula;
                    ' an empty result leaves the dropdown untouched.
                    DepartmentIDFilterSelectedValue = EvaluateFormula("URL(""DepartmentID"")")
                End If

                If DepartmentIDFilterSelectedValue <> "" Then
                    Me.DepartmentIDFilter.Items.Add(New ListItem(DepartmentIDFilterSelectedValue, DepartmentIDFilterSelectedValue))
                    Me.DepartmentIDFilter.SelectedValue = DepartmentIDFilterSelectedValue
                End If

            End If


            If Not Me.Page.IsPostBack Then

                Dim JobPositionFilterSelectedValue As String = ""
                If MyBase.InSession(Me.JobPositionFilter) Then
                    JobPositionFilterSelectedValue = MyBase.GetFromSession(Me.JobPositionFilter)
                Else
                    ' Same fallback as for the department, using the JobPosition formula.
                    JobPositionFilterSelectedValue = EvaluateFormula("URL(""JobPosition"")")
                End If

                If JobPositionFilterSelectedValue <> "" Then
                    Me.JobPositionFilter.Items.Add(New ListItem(JobPositionFilterSelectedValue, JobPositionFilterSelectedValue))
                    Me.JobPositionFilter.SelectedValue = JobPositionFilterSelectedValue
                End If

            End If


            If Not Me.Page.IsPostBack Then

                Dim SearchTextSelectedValue As String = ""
                ' Unlike the two filters, the search box has no formula fallback; only a value
                ' saved in session is restored.
                If MyBase.InSession(Me.SearchText) Then
                    SearchTextSelectedValue = MyBase.GetFromSession(Me.SearchText)
                End If

                If SearchTextSelectedValue <> "" Then
                    Me.SearchText.Text = SearchTextSelectedValue
                End If

            End If

            ' The sort order is restored on every request, not only the first. On a postback
            ' LoadViewState runs after Init and replaces it with the view state copy, so the
            ' session value is overwritten there. When nothing is stored, a fresh OrderBy(True,
            ' False) is used.
            If MyBase.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(MyBase.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If

            ' Page size comes from session with "20" as the default, so a first visit shows 20
            ' rows per page. CInt raises an exception if the stored string is not a number, and
            ' LoadViewState may replace the value on a postback.
            Me.PageSize = CInt(MyBase.GetFromSession(Me, "Page_Size", "20"))

        End Sub

        ''' <summary>
        ''' Runs on every request, postbacks included. ASP.NET raises postback events after Load, so
        ''' handlers attached here still fire for the click or selection change that caused the
        ''' current postback. They must be attached on each request because handlers added with
        ''' AddHandler are not kept between requests.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Copies the current dropdown and search values into session under the _Ajax names
            ' first, so the session-based CreateWhereClause overload used for type-ahead sees the
            ' selections as they stand on this request.
            Me.SaveControlsToSession_Ajax()

            'Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Me.Pagination_FirstPage_Click

            AddHandler Me.Pagination.LastPage.Click, AddressOf Me.Pagination_LastPage_Click

            AddHandler Me.Pagination.NextPage.Click, AddressOf Me.Pagination_NextPage_Click

            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Me.Pagination_PageSizeButton_Click

            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Me.Pagination_PreviousPage_Click

            Dim tempBasePageName As String = ""
            tempBasePageName = ""

            ' NewButton is an ImageButton, so its Click passes ImageClickEventArgs, matching
            ' NewButton_Click; the three theme buttons below expose an inner Button whose Click
            ' uses plain EventArgs.
            AddHandler Me.NewButton.Click, AddressOf Me.NewButton_Click


            AddHandler Me.FilterButton.Button.Click, AddressOf Me.FilterButton_Click

            AddHandler Me.MenuButton.Button.Click, AddressOf Me.MenuButton_Click

            AddHandler Me.SearchButton.Button.Click, AddressOf Me.SearchButton_Click

            'Setup the sorting events.
            AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

            ' Each filter change only sets DataChanged; the new value is read when
            ' CreateWhereClause runs during PreRender.
            AddHandler Me.DepartmentIDFilter.SelectedIndexChanged, AddressOf DepartmentIDFilter_SelectedIndexChanged

            AddHandler Me.JobPositionFilter.SelectedIndexChanged, AddressOf JobPositionFilter_SelectedIndexChanged

        End Sub

#Region "Helper Functions"

        ''' <summary>
        ''' Loads the current page into DataSource. It builds the join filter and the where clause
        ''' and returns an empty page when the clause says not to query. It turns DisplayLastPage
        ''' into a real PageIndex and clamps PageIndex and PageSize. It then either rebuilds the
        ''' list from the rows on screen, when blank rows were requested, or queries the database. A
        ''' page that comes back empty triggers one recursive retry on the last page, and
        ''' AddNewRecords then puts any new rows at the front.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()

                ' A where clause whose RunQuery is False skips the query altogether. The page
                ' becomes an empty array and both totals are stored as 0, which makes
                ' BindPaginationControls disable NextPage and LastPage. The fields are written
                ' directly, so the TotalRecords setter does not run.
                If wc IsNot Nothing AndAlso wc.RunQuery = False Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    ' Add records to the list if needed.
                    Me.DataSource = CType(alist.ToArray(GetType(JobApplicationSystem.Business.JobOpeningsRecord)), JobApplicationSystem.Business.JobOpeningsRecord())
                    ' Blank rows requested through AddNewRecord, and unsaved new rows on screen,
                    ' are still added to the empty page.
                    Me.AddNewRecords()
                    _TotalRecords = 0
                    _TotalPages = 0
                    Return
                End If
                ' Call OrderBy() to get the default sort order
                Dim orderBy As OrderBy = CreateOrderBy()

                ' Now get the current page of data from the database.
                Me.GetPageSize()
                ' DisplayLastPage becomes a real page index here. Example: 45 matching rows at
                ' PageSize 20 give Ceiling(2.25) = 3 pages, so PageIndex = 2. With 0 rows,
                ' countPages is 0, PageIndex becomes -1 and the clamp below raises it to 0.
                If Me.DisplayLastPage Then
                    ' The overridable GetRecordCount runs only when _TotalRecords still holds -1,
                    ' the value that means unknown; a count from earlier is reused.
                    Dim count As Integer = If(_TotalRecords < 0, GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), _TotalRecords)
                    Dim countPages As Integer = CInt(Math.Ceiling(count / CDbl(Me.PageSize)))
                    Me.PageIndex = countPages - 1
                End If

                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
                ' PageIndex and PageSize are forced to at least 0 and 1 before any paged query is
                ' made.
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' When blank rows were requested, the database is not read. The rows already on
                ' screen are turned back into records, with their current input pulled in by
                ' GetUIData, so nothing typed is lost. New rows are skipped here because
                ' AddNewRecords collects them. UIData receives each row's preserved values in the
                ' same order as the records, which DataBind relies on when it matches them by
                ' index.
                If Me.AddNewRecord > 0 Then
                    ' Create a list of records from the list of controls.
                    Dim recList As New ArrayList()
                    Dim rc As JobOpeningsTableControlRow
                    For Each rc In GetRecordControls()
                        If Not rc.IsNewRecord Then
                            ' Only read records that are not new.
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            recList.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next rc
                    Me.DataSource = CType(recList.ToArray(GetType(JobApplicationSystem.Business.JobOpeningsRecord)), JobApplicationSystem.Business.JobOpeningsRecord())
                Else
                    'Normal Processing.
                    Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' An empty page, for example after a deletion or a NextPage click past the end,
                ' switches to the last page and loads again. The second call sees DisplayLastPage
                ' = True, so it cannot recurse again and is the one that runs AddNewRecords. If
                ' the table has no matching rows at all, that call ends with PageIndex 0 and an
                ' empty array.
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Me.DisplayLastPage = False Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                Else
                    Me.AddNewRecords()
                End If


            Catch ex As Exception
                ' The rethrown exception carries the caught message plus its inner exception's
                ' message, and it wraps the inner exception rather than the caught one.
                ' Control_PreRender catches it and shows the message as a script alert.
                Dim errorMessage As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    errorMessage &= " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(errorMessage, ex.InnerException)
            End Try

        End Sub

        ''' <summary>
        ''' Returns one page of job opening records. When the column list is empty, the table
        ''' class's own paged GetRecords is used. Otherwise a JobOpeningsTable limited to the listed
        ''' columns is queried, and its ArrayList result is converted into a typed array.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.JobOpeningsRecord()
            Dim selCollection As BaseClasses.Data.ColumnList = New ColumnList

            If selCollection.Count = 0 Then
                Return Business.BaseJobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            Dim tempTable As New Business.JobOpeningsTable
            tempTable.SelectedColumns.Clear()
            tempTable.SelectedColumns.AddRange(selCollection)

            ' OrderBy is a reference type, and CreateOrderBy hands out CurrentSortOrder itself, so
            ' turning off foreign key expansion here changes the control's stored sort order as
            ' well.
            orderBy.ExpandForeignKeyColums = False
            Dim alist As ArrayList = tempTable.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
            Return CType(alist.ToArray(GetType(JobApplicationSystem.Business.JobOpeningsRecord)), JobApplicationSystem.Business.JobOpeningsRecord())
        End Function

        ''' <summary>
        ''' Counts the rows matching the same join and where clause as GetRecords and takes the same
        ''' two routes as that method, so the count and the paged rows agree.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            Dim selCollection As BaseClasses.Data.ColumnList = New ColumnList

            If selCollection.Count = 0 Then
                Return Business.BaseJobOpeningsTable.GetRecordCount(join, where)
            End If

            Dim tempTable As New Business.JobOpeningsTable
            tempTable.SelectedColumns.Clear()
            tempTable.SelectedColumns.AddRange(selCollection)
            Return CType(tempTable.GetRecordListCount(join, where.GetFilter, Nothing, Nothing), Integer)
        End Function

        ''' <summary>
        ''' Binds the loaded page into the repeaters and refreshes every UI part of the table. The
        ''' base DataBind runs only for the first page, and the session copies of the control state
        ''' are dropped once used. Then foreign keys are prefetched and pagination is bound. The
        ''' page's records go into the inner repeater of the outer item at PageIndex, each row gets
        ''' its record and preserved input, and finally the dropdowns, labels and buttons are set.
        ''' Nothing after the session clear runs when DataSource is Nothing.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls (labels, text boxes, etc.)
            ' to the values retrieved from the database. 
            ' For this binding to work, the DataValueField property of the various controls must
            ' be set at design time.

            If (Me.PageIndex = 0) Then
                ' On later pages of the list the base binding is skipped, so only this page's
                ' inner repeater and the table's own controls are rebound.
                MyBase.DataBind()
            End If

            ' Remove the controls from the Session
            Me.ClearControlsFromSession()

            ' Check to see if the data source is not nothing for detail viewer controls.

            If (Not (Me.DataSource Is Nothing)) Then

                ' Pre fetch the foreign keys so as to optimize the downstream queries
                Me.PreFetchForeignKeyValues()
                ' Pagination is bound before the rows. At this point _TotalPages is often still
                ' -1, and in that case Next and Last stay enabled.
                Me.BindPaginationControls()

                Dim count As Integer
                ' Without the outer repeater the method returns here, which also skips the
                ' dropdown and button setup further down.
                Dim repeaterOuter As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), Repeater)
                If (repeaterOuter Is Nothing) Then
                    Return
                End If

                ' The outer repeater is rebuilt only when the first page, or a page past its last
                ' item, is shown. Later pages bind into the items created at that point.
                If Me.PageIndex = 0 OrElse Me.PageIndex >= repeaterOuter.Items.Count Then
                    Dim rows As New List(Of Object)
                    ' Binds at least 101 placeholder items, since 0 To 100 is inclusive: one per
                    ' page of the infinite list, up to PageIndex. Each item hosts its own inner
                    ' repeater.
                    For count = 0 To Math.Max(100, Me.PageIndex)
                        ' Example: PageIndex 150 is past the 101 existing items, so Max(100, 150)
                        ' = 150 and 151 items are created, the last at index 150. A PageIndex of 7
                        ' on an outer repeater with no items yet creates 101 items and uses item
                        ' 7.
                        rows.Add(New Object)
                    Next
                    repeaterOuter.DataSource = rows
                    repeaterOuter.DataBind()
                End If
                ' Get a reference to the repeater control
                Dim repeaterInner As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(CType(repeaterOuter.Items(Me.PageIndex), Control), "JobOpeningsTableControlRepeater1"), Repeater)
                repeaterInner.DataSource = Me.DataSource
                repeaterInner.DataBind()

                count = 0

                For Each repItem As RepeaterItem In repeaterInner.Items
                    ' Each repeater item holds one row control, and count walks DataSource and
                    ' UIData in step with the repeater items, so position k in the inner repeater
                    ' shows record k of the page.
                    Dim recControl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow = CType(repItem.FindControl("JobOpeningsTableControlRow"), Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow)
                    recControl.DataSource = Me.DataSource(count)
                    ' UIData can be shorter than the page; rows past its end get no previous
                    ' input.
                    If (Me.UIData.Count > count) Then
                        recControl.PreviousUIData = Me.UIData(count)
                    End If

                    recControl.DataBind()
                    ' Rows whose ids are in DeletedRecordIds stay hidden on every rebind until
                    ' SaveData deletes them and clears the list.
                    recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                    count += 1
                Next repItem

                ' Load data for each record and table UI control.
                ' Ordering is important because child controls get 
                ' their parent ids from their parent UI controls.
                Me.SetDepartmentIDFilter()
                Me.SetDepartmentIDLabel()
                Me.SetJobPositionFilter()
                Me.SetJobPositionLabel()
                Me.SetOrderSort()
                Me.SetSearchText()
                Me.SetSortByLabel()
                Me.SetNewButton()
                Me.SetFilterButton()
                Me.SetMenuButton()
                Me.SetSearchButton()
                ' SetFormulaControls is called last, after every filter, label and button has been
                ' set, so an override can read their final state.
                Me.SetFormulaControls()
            End If
        End Sub


        ''' <summary>
        ''' Overridable hook with no body here; DataBind calls it as its last step.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub

        ''' <summary>
        ''' Asks the page to load the related department and position records for the whole
        ''' DataSource array, with one call per foreign key column. Nothing happens when DataSource
        ''' is Nothing.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
                Return
            End If
            Me.Page.PregetDfkaRecords(Business.BaseJobOpeningsTable.DepartmentID, DataSource)
            Me.Page.PregetDfkaRecords(Business.BaseJobOpeningsTable.JobPosition, DataSource)

        End Sub


        ''' <summary>
        ''' Overridable hook with no body here; Control_PreRender calls it inside the transaction,
        ''' before data is loaded.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub


        ''' <summary>
        ''' Evaluates a formula for this control and returns its text. A supplied evaluator is
        ''' reused, but its variables are cleared first so values from an earlier evaluation do not
        ''' carry over. The given variables are then copied in, and the record and calling control
        ''' are set. A Nothing result becomes an empty string. The format is applied through
        ''' Data.BaseFormulaUtilsGEN.Format only when the formula has no "Format(" of its own;
        ''' otherwise the result's ToString is returned.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While enumerator.MoveNext
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                Loop
            End If
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)
            If (result Is Nothing) Then
                Return ""
            End If
            If String.IsNullOrEmpty(format) = False Then
                ' The "Format(" check is a case-sensitive substring search, so "format(" in lower
                ' case does not count and the format is applied on top of it. An empty formula
                ' also gets the format applied.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If
            Return result.ToString
        End Function

        ''' <summary>
        ''' Overload chain: each shorter EvaluateFormula fills in the missing arguments and calls
        ''' the six-argument version. The defaults are no format, no variables, includeDS True
        ''' unless given, and no evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Lets a caller reuse one evaluator across calls; its variables are still replaced on
        ''' every call.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Evaluates with no record as the data source.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This is the form Control_Init uses for the URL(...) fallbacks.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Returns the search panel to its defaults. Both filters and the sort dropdown lose their
        ''' selection, the search box is emptied, the sort order is rebuilt from the session copy or
        ''' a fresh OrderBy, and PageIndex goes back to 0. DataChanged is not set here, so
        ''' Control_PreRender reloads the table only when DataChanged, ResetData or a page refresh
        ''' calls for it.
        ''' </summary>
        Public Overridable Sub ResetControl()
            ' Resets controls to the default state. Useful for the search panel reset.
            Me.DepartmentIDFilter.ClearSelection()
            Me.JobPositionFilter.ClearSelection()

            Me.OrderSort.ClearSelection()

            Me.SearchText.Text = ""

            ' Reset clears the current sort object before it is replaced; since CreateOrderBy
            ' returns this same object, any caller still holding it sees the cleared state.
            Me.CurrentSortOrder.Reset()
            If MyBase.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(MyBase.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            Me.PageIndex = 0
        End Sub
        ''' <summary>
        ''' Only the page index is reset; filters and sort are kept.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            ' Resets controls to the default state. Useful for the search panel reset.
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Sets the page number text and enables the arrows. The 1-based page number is shown only
        ''' when the page holds records, and "0" otherwise. _TotalPages is read through the field so
        ''' that an unknown total (-1) does not start a count query; in that case Next and Last stay
        ''' enabled. With 0 pages both are disabled, and otherwise they are disabled on the last
        ''' page, for example PageIndex 2 of 3 pages.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.
            ' Bind the buttons for JobOpeningsTableControlPagination.
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString

            ' FirstPage button
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' LastPage button
            ' TotalPages not set and we don't know whether there are more records, enable LastPage button
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
                ' TotalPages = 0, there are no records, disable LastPage button
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            ' NextPage button
            ' TotalPages not set and we don't know whether there are more records, enable NextPage button
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
                ' TotalPages = 0, there are no records, disable NextPage button
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            ' PreviousPage button
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub

        ''' <summary>
        ''' Writes all row edits. Rows listed in DeletedRecordIds are deleted and other visible rows
        ''' are saved; hidden rows that are not listed, such as new rows removed before saving, are
        ''' left alone. DataChanged and ResetData then force a fresh load in Control_PreRender, and
        ''' ResetData also stops AddNewRecords from rebuilding new rows from the screen. Every row
        ''' is then marked as no longer new and the deleted list is cleared, which must come after
        ''' the delete loop that reads it.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the data table control row by row.
            Dim row As JobOpeningsTableControlRow
            For Each row In Me.GetRecordControls()
                If InDeletedRecordIds(row) Then
                    row.Delete()
                Else
                    If row.Visible Then
                        row.SaveData()
                    End If
                End If
            Next row
            Me.DataChanged = True
            Me.ResetData = True

            For Each row In Me.GetRecordControls()
                row.IsNewRecord = False
            Next row
            Me.DeletedRecordIds = Nothing
        End Sub


        ''' <summary>
        ''' Returns a new, empty compound filter on every call. LoadData may call it twice, once for
        ''' the count, so an override must build the same filter each time for the count and the
        ''' page to agree.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
            ' This function can be overridden to add additional filters  
            ' to the compound join filter.
            ' The CompoundJoinFilter is required to query data across more than one table.

            Dim jf As New BaseClasses.Data.CompoundFilter
            Return jf
        End Function


        ''' <summary>
        ''' The returned object is CurrentSortOrder itself, not a copy, and GetRecords may change
        ''' its foreign key expansion flag.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            ' Returns an order by object based on the user selected sort order and column.
            ' To sort on additional columns, search for "JobOpeningsTableControlRow.OrderBy" and "override".
            ' See the following document for more details: 
            ' http://msdn.microsoft.com/library/en-us/cpguide/html/cpconaccessingdatainaspnetpage.asp
            Return CurrentSortOrder
        End Function


        ''' <summary>
        ''' Builds the where clause from the live controls and joins all parts with AND. Each
        ''' selected filter adds an equality test on its foreign key column, and non-empty search
        ''' text adds an OR of Contains tests on the job position and department columns. Example:
        ''' department 3 and the text "dev" give DepartmentID = 3 AND (JobPosition contains "dev" OR
        ''' DepartmentID contains "dev").
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' The table's InnerFilter is set to Nothing before the clause is built; the
            ' session-based overload does the same.
            Business.JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            Dim isClauseBuilt As Boolean = False

            Dim filterValue As String

            ' compose the where clause for the DepartmentIDFilter control.
            If MiscUtils.IsValueSelected(Me.DepartmentIDFilter) Then

                isClauseBuilt = True

                ' clause for "Departments.ID = x" comparison.
                wc.iAND(Business.BaseJobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.DepartmentIDFilter, Me.GetFromSession(Me.DepartmentIDFilter)), False, False)

            End If

            ' compose the where clause for the JobPositionFilter control.
            If MiscUtils.IsValueSelected(Me.JobPositionFilter) Then

                isClauseBuilt = True

                ' clause for "Positions.ID = x" comparison.
                wc.iAND(Business.BaseJobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.JobPositionFilter, Me.GetFromSession(Me.JobPositionFilter)), False, False)

            End If

            ' compose the where clause for the SearchText control.
            If MiscUtils.IsValueSelected(Me.SearchText) Then
                ' Text equal to the localized placeholder resource is treated as empty and erased
                ' from the box itself.
                If (Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    Me.SearchText.Text = ""
                Else
                    ' Ellipses on the text are removed and the box's Text is rewritten, so the
                    ' user sees the trimmed value after the postback. Example: "...senior
                    ' develo..." loses both ellipses to become "senior develo", and the partial
                    ' last word is then cut at the last whitespace, giving "senior". If there is
                    ' no whitespace after index 0, as in "develo...", only the ellipsis goes,
                    ' giving "develo".
                    If (Me.SearchText.Text.StartsWith("...")) Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(3, (Me.SearchText.Text.Length - 3))
                    End If
                    If (Me.SearchText.Text.EndsWith("...")) Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(0, (Me.SearchText.Text.Length - 3))
                        Dim lastSpaceIndex As Integer = (Me.SearchText.Text.Length - 1)
                        Do While ((lastSpaceIndex > 0) _
                                    AndAlso (Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(lastSpaceIndex))))
                            lastSpaceIndex -= 1

                        Loop
                        If (lastSpaceIndex > 0) Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, lastSpaceIndex)
                        End If
                    End If
                End If

                filterValue = MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))

                ' Checked again because the placeholder case above may have just emptied the box.
                If MiscUtils.IsValueSelected(Me.SearchText) Then
                    Dim search As New WhereClause()
                    Dim searchColumnsList As New BaseClasses.Data.ColumnList
                    searchColumnsList.Add(Business.BaseJobOpeningsTable.JobPosition, True)
                    searchColumnsList.Add(Business.BaseJobOpeningsTable.DepartmentID, True)

                    For Each col As BaseClasses.Data.BaseColumn In searchColumnsList

                        ' Each column gets its own Contains test joined by OR, so a row matches
                        ' when either column contains the text.
                        search.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)

                    Next

                    ' The search group is ANDed with the filter tests, so search only narrows the
                    ' filtered rows.
                    wc.iAND(search)
                End If
            End If


            Return wc
        End Function


        ''' <summary>
        ''' Builds the same kind of clause as the overload without parameters, but without touching
        ''' any control. Filter values come from session entries keyed by the session id, the
        ''' app-relative path and an _Ajax name, and the search text comes from the arguments. The
        ''' search part is added only when fromSearchControl is "SearchText", and
        ''' AutoTypeAheadSearch chooses between a plain Contains search and a word-start search.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            Business.JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            Dim isClauseBuilt As Boolean = False

            ' SaveControlsToSession_Ajax stores this value on every load, and it forms part of the
            ' session key for each filter value below.
            Dim AppRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            Dim filterValue As String

            ' compose the where clause for the DepartmentIDFilter control.
            filterValue = CStr(System.Web.HttpContext.Current.Session((System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "DepartmentIDFilter_Ajax")))
            If MiscUtils.IsValueSelected(filterValue) Then

                isClauseBuilt = True

                ' clause for "Departments.ID = x" comparison.
                wc.iAND(Business.BaseJobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, filterValue, False, False)

            End If

            ' compose the where clause for the JobPositionFilter control.
            filterValue = CStr(System.Web.HttpContext.Current.Session((System.Web.HttpContext.Current.Session.SessionID + AppRelativeVirtualPath + "JobPositionFilter_Ajax")))
            If MiscUtils.IsValueSelected(filterValue) Then

                isClauseBuilt = True

                ' clause for "Positions.ID = x" comparison.
                wc.iAND(Business.BaseJobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, filterValue, False, False)

            End If
            ' compose the where clause for the SearchText control.
            ' Note that the search and button event sources are added
            ' in addition to the AutoCompleteType != None.
            ' This is required as when user selects from the drop down,
            ' it creates a postback event and all the textboxes with 
            ' AutoCompleteTypes set will be filled with the value (text)
            ' of the selected item in the dropdown which can corrupt
            ' the where clause.
            If (MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText") Then
                ' The text is copied before trimming, so the caller's string is not changed. The
                ' ellipsis handling matches the other overload, so "senior develo..." becomes
                ' "senior".
                Dim tempSearchText As String = searchText
                If searchText.StartsWith("...") Then
                    tempSearchText = searchText.Substring(3, (searchText.Length - 3))
                End If
                If tempSearchText.EndsWith("...") Then
                    tempSearchText = tempSearchText.Substring(0, (tempSearchText.Length - 3))
                    Dim lastSpaceIndex As Integer = (tempSearchText.Length - 1)
                    Do While ((lastSpaceIndex > 0) _
                                AndAlso (Not Char.IsWhiteSpace(tempSearchText.Chars(lastSpaceIndex))))
                        lastSpaceIndex -= 1
                    Loop
                    If (lastSpaceIndex > 0) Then
                        tempSearchText = tempSearchText.Substring(0, lastSpaceIndex)
                    End If
                End If

                ' Trim runs last, so text that held only spaces or an ellipsis ends up empty and
                ' adds no search condition.
                tempSearchText = tempSearchText.Trim
                If MiscUtils.IsValueSelected(tempSearchText) Then

                    ' Word-start mode: for each column, a value matches when it starts with the
                    ' text or contains the separator argument followed by the text. These tests
                    ' are ORed across both columns, and the group is ANDed into the clause.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        Dim search1 As New WhereClause
                        Dim SearchColumnsList As New BaseClasses.Data.ColumnList
                        SearchColumnsList.Add(Business.BaseJobOpeningsTable.JobPosition, True)
                        SearchColumnsList.Add(Business.BaseJobOpeningsTable.DepartmentID, True)

                        For Each col As BaseClasses.Data.BaseColumn In SearchColumnsList

                            search1.iOR(col, BaseFilter.ComparisonOperator.Starts_With, tempSearchText, True, False)
                            search1.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & tempSearchText, True, False)

                        Next

                        wc.iAND(search1)
                    Else
                        ' Any other mode uses a plain Contains test on each column.
                        Dim search1 As New WhereClause
                        Dim SearchColumnsList As New BaseClasses.Data.ColumnList
                        SearchColumnsList.Add(Business.BaseJobOpeningsTable.JobPosition, True)
                        SearchColumnsList.Add(Business.BaseJobOpeningsTable.DepartmentID, True)

                        For Each col As BaseClasses.Data.BaseColumn In SearchColumnsList

                            search1.iOR(col, BaseFilter.ComparisonOperator.Contains, tempSearchText, True, False)

                        Next

                        wc.iAND(search1)
                    End If
                End If
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Returns up to count type-ahead suggestions for the search box. It fetches at most count
        ''' matching job openings through the session-based where clause in word-start mode. For
        ''' each record it offers a snippet of the job position text, or of the department text if
        ''' the position gives nothing new, so each record adds at most one suggestion. The list is
        ''' sorted before it is returned.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()

            Dim AutoTypeAheadList As New ArrayList
            Dim joinFilter As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
            ' A count of 0 is treated as 10.
            If (count = 0) Then
                count = 10
            End If
            Dim tempList As New ArrayList
            ' The separator argument "[^a-zA-Z0-9]" is passed on to FormatSuggestions, where it
            ' serves as a regular expression class matching any character other than an ASCII
            ' letter or digit.
            Dim wc As BaseClasses.Data.WhereClause = Me.CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

            Dim jobOpeningsArray() As JobApplicationSystem.Business.JobOpeningsRecord = Business.BaseJobOpeningsTable.GetRecords(joinFilter, wc, Nothing, 0, count, count)

            Dim jobOpeningsRecord As Business.JobOpeningsRecord = Nothing

            Dim completionListText As String = ""
            Dim isSameDepartmentID_isSuggestionFound As Boolean = False
            Dim isSamePosition_isSuggestionFound As Boolean = False
            For Each jobOpeningsRecord In jobOpeningsArray
                ' Collection stops once count suggestions exist; records that give no suggestion
                ' can leave the list shorter than count.
                If tempList.Count >= count Then
                    Exit For
                End If
                completionListText = jobOpeningsRecord.Format(Business.BaseJobOpeningsTable.JobPosition)
                If completionListText IsNot Nothing Then

                    Dim searchTextTemp As String = prefixText
                    If Business.BaseJobOpeningsTable.JobPosition.IsFullTextSearchable Then
                        Dim fullTextExpression As New FullTextExpression
                        ' For a full-text searchable column, only the term returned by
                        ' GetFirstNonExcludedTerm is matched against the text.
                        searchTextTemp = fullTextExpression.GetFirstNonExcludedTerm(searchTextTemp)
                    End If


                    ' A case-insensitive containment test under the current culture comes first,
                    ' so FormatSuggestions only sees text that holds the prefix somewhere. The
                    ' value 20 is the snippet length, and the snippet is centred on the match.
                    If Not String.IsNullOrEmpty(searchTextTemp) AndAlso completionListText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(searchTextTemp.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        isSamePosition_isSuggestionFound = Me.FormatSuggestions(searchTextTemp, completionListText, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", tempList, Business.BaseJobOpeningsTable.JobPosition.IsFullTextSearchable)
                        If isSamePosition_isSuggestionFound Then
                            ' Continue For skips the department once the position has produced a
                            ' suggestion.
                            Continue For
                        End If
                    End If
                End If

                completionListText = jobOpeningsRecord.Format(Business.BaseJobOpeningsTable.DepartmentID)
                If completionListText IsNot Nothing Then

                    Dim searchTextTemp As String = prefixText
                    If Business.BaseJobOpeningsTable.DepartmentID.IsFullTextSearchable Then
                        Dim fullTextExpression As New FullTextExpression
                        searchTextTemp = fullTextExpression.GetFirstNonExcludedTerm(searchTextTemp)
                    End If


                    If Not String.IsNullOrEmpty(searchTextTemp) AndAlso completionListText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(searchTextTemp.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
                        ' Tried only when the position text gave no new suggestion for this
                        ' record.
                        isSameDepartmentID_isSuggestionFound = Me.FormatSuggestions(searchTextTemp, completionListText, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", tempList, Business.BaseJobOpeningsTable.DepartmentID.IsFullTextSearchable)
                        If isSameDepartmentID_isSuggestionFound Then
                            Continue For
                        End If
                    End If
                End If

            Next

            ' sort the list in the alphabetical order.
            tempList.Sort()

            ' For an empty list this declares completionList(-1), which in Visual Basic is a
            ' zero-length array, so no suggestions gives an empty array rather than Nothing.
            Dim completionList(tempList.Count - 1) As String
            Array.Copy(tempList.ToArray, completionList, tempList.Count)
            Return completionList
        End Function

        ' Overriding FormatSuggestions to allow HTML to be passed into prefixText and resultItem 
        ' Default the HTML to not be Stripped because of known formating problems that 
        ' stripping HTML was intended to fix.
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' Shorter overload that never strips HTML, so markup in the prefix or the item is
            ' matched and shown as it is.
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Cuts a snippet of resultItem around the prefix, adds it to resultList and returns True
        ''' only when something new was added. position starts as the case-insensitive index of the
        ''' prefix. In word-start mode it moves to the start of a word that begins with the prefix,
        ''' and a prefix found only inside a word is rejected. AutoTypeAheadDisplayFoundText then
        ''' sets where the snippet is taken: from the match, centred on it, or ending after it. The
        ''' snippet is cut back to the one line that holds the match, and empty or duplicate
        ''' snippets are not added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Example: resultItem "Senior Developer" with prefix "dev" gives position 7.
            Dim position As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim result As String = ""
            Dim suggStartsWithStringFn As Boolean = False

            Dim displaySuggestion As Boolean = False

            'startsWithString: If Search term equals any word in the suggestion display suggestion else do not
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And position <> 0) Then

                ' The pattern is the separator class followed by the escaped prefix, so it finds
                ' the prefix right after a non-alphanumeric character. For "Senior Developer" it
                ' matches " Dev" at 6. For "Webdev" it finds nothing, position stays 3, and the
                ' snippet is refused below.
                Dim testReg As System.Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If testReg.IsMatch(resultItem) Then
                    position = testReg.Match(resultItem).Index
                    displaySuggestion = True
                End If

                ' When the match begins on a separator other than a space, such as "-" in
                ' "Senior-Developer", the start moves back to the beginning of the run of
                ' non-space characters: "\S*" plus the separator and prefix matches from 0, so
                ' position becomes 0. A position of -1, meaning the prefix is absent, skips this
                ' step.
                If position >= 0 AndAlso resultItem.Chars(position).ToString <> " " Then
                    Dim tempReg As System.Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If tempReg.IsMatch(resultItem) Then
                        position = tempReg.Match(resultItem).Index
                        displaySuggestion = True
                    End If
                End If

            End If

            ' The snippet is built only when the prefix starts the item, when word-start mode
            ' accepted a word, or in any-position mode; otherwise the method returns False without
            ' touching the list.
            If (position = 0 Or displaySuggestion = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                Dim beginReg As System.Text.RegularExpressions.Regex
                Dim endReg As System.Text.RegularExpressions.Regex
                Dim beginIndex As Integer
                Dim endIndex As Integer
                Dim currentPosition As Integer

                ' Start-of-match display: in any-position mode the start moves back to the
                ' beginning of the word holding the match. The snippet then runs from there and is
                ' trimmed to whole words when more than columnLength characters remain.
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    Dim testReg As System.Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\S*" + Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso testReg.IsMatch(resultItem)) Then
                        position = testReg.Match(resultItem).Index
                        displaySuggestion = True
                    End If

                    If (Len(resultItem) - position) <= columnLength Then
                        If position = 0 Then
                            result = resultItem
                        Else
                            result = resultItem.Substring(position)
                        End If
                    Else
                        result = (StringUtils.GetSubstringWithWholeWords(resultItem, position, (position + columnLength), StringUtils.Direction.Forward))
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' Centred display: columnLength 20 gives widthSide 10, and CInt rounds halves
                    ' to even, so 21 gives 10 and 23 gives 12. Items of at most 20 characters are
                    ' shown whole, a match near the end takes the last characters, and a match
                    ' within the first 10 characters takes the start. Otherwise the window runs
                    ' from position - 10 to position + 10, cut to whole words on both sides; a
                    ' 40-character item with a 3-character match at 25 gives the window 15 to 35.
                    Dim widthSide As Integer = CInt((columnLength / 2))
                    If Len(resultItem) <= columnLength Then
                        result = resultItem
                    ElseIf position + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - position < widthSide Then
                        result = (StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1 - columnLength), Len(resultItem) - 1, StringUtils.Direction.Backward))
                    ElseIf position <= widthSide Then
                        result = (StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward))
                    Else
                        result = (StringUtils.GetSubstringWithWholeWords(resultItem, (position - widthSide), ((position - widthSide) + columnLength), StringUtils.Direction.Both))
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    ' End-of-match display: the snippet ends at the first whitespace after the
                    ' matched text, or at the end of the item, and keeps at most columnLength
                    ' characters before that point. Example: "Senior Developer Lead" with prefix
                    ' "dev" and position 6 finds the match at 7 and ends at the space at 16. Since
                    ' 16 is at most 20, the snippet is "Senior Developer".
                    Dim tempReg As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(position, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), position + 1) Else endOfMatch = position + 1
                    If tempReg.IsMatch(resultItem, endOfMatch) Then
                        position = tempReg.Match(resultItem, endOfMatch).Index
                    Else
                        position = resultItem.Length
                    End If
                    If position > Len(resultItem) Then
                        position = Len(resultItem)
                    End If
                    If position <= columnLength Then
                        result = resultItem.Substring(0, position)
                    Else
                        result = (StringUtils.GetSubstringWithWholeWords(resultItem, (position - columnLength), position, StringUtils.Direction.Backward))
                    End If
                End If
                'to avoid pushing things in the middle: 
                currentPosition = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' A snippet that no longer holds the prefix, for example after whole-word trimming
                ' cut it off, is refused.
                If (currentPosition < 0) Then
                    'not an exact match
                    Return False
                End If
                ' The text after the match is cut at the first line break (CRLF or LF) found from
                ' the match onward.
                beginReg = New Text.RegularExpressions.Regex("(" + vbCrLf + "|" + vbLf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                beginIndex = -1 ' substring from beginning to first line break
                If beginReg.IsMatch(result, currentPosition) Then
                    beginIndex = beginReg.Match(result, currentPosition).Index
                End If
                If (beginIndex > -1) Then
                    result = result.Substring(0, beginIndex)
                End If
                ' RightToLeft makes the search start at the match and run backwards, so it finds
                ' the last line break before the match, and everything up to and including that
                ' break is dropped. Together with the cut above, the snippet becomes the single
                ' line holding the match.
                endReg = New Text.RegularExpressions.Regex("(" + vbCrLf + "|" + vbLf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                endIndex = -1 ' substring from after the last line break to the end
                If endReg.IsMatch(result, currentPosition) Then
                    endIndex = endReg.Match(result, currentPosition).Index
                End If
                If (endIndex > -1) Then
                    result = result.Substring(endIndex + endReg.Match(result, currentPosition).Length)
                End If

                ' ArrayList.Contains compares strings with Equals, so the duplicate check is
                ' case-sensitive. A refused duplicate makes the method return False, which lets
                ' the caller try the next column.
                If (Not String.IsNullOrEmpty(result) AndAlso Not resultList.Contains(result)) Then
                    resultList.Add(result)
                    suggStartsWithStringFn = True
                End If

            End If

            Return suggStartsWithStringFn
        End Function

        Protected Overridable Sub GetPageSize()
            If Me.Pagination.PageSize.Text.Trim() <> "" Then

                Try

                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Puts new rows at the front of DataSource. Unless ResetData is set, every visible row
        ''' still marked as new becomes a new record built from its department, position and open
        ''' date text, together with its preserved input. Then AddNewRecord blank records are
        ''' inserted ahead of those, and AddNewRecord is reset to 0 so the blanks are added only
        ''' once. Example: a page of 5 records, one unsaved new row and AddNewRecord = 1 give a
        ''' blank, the unsaved row, then the 5 records, and UIData is prefixed by an empty Hashtable
        ''' and that row's preserved values.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then

                ' Without the outer repeater no rows are collected, but the requested blank rows
                ' are still added below.
                Dim newRecordTableControlRepeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), Repeater)
                If newRecordTableControlRepeater Is Nothing Then
                    Return
                End If

                For Each rc As JobOpeningsTableControlRow In Me.GetRecordControls()

                    If rc.Visible AndAlso rc.IsNewRecord Then
                        ' Create a new record and populate it from the Add Panel.
                        Dim newRecord As Business.JobOpeningsRecord = New Business.JobOpeningsRecord()

                        ' Blank fields are not parsed, so the record keeps its default for that
                        ' column.
                        If rc.DepartmentID.Text <> "" Then
                            newRecord.Parse(rc.DepartmentID.Text, Business.BaseJobOpeningsTable.DepartmentID)
                        End If
                        If rc.JobPosition.Text <> "" Then
                            newRecord.Parse(rc.JobPosition.Text, Business.BaseJobOpeningsTable.JobPosition)
                        End If
                        If rc.OpenDate.Text <> "" Then
                            newRecord.Parse(rc.OpenDate.Text, Business.BaseJobOpeningsTable.OpenDate)
                        End If

                        newUIDataList.Add(rc.PreservedUIData())
                        newRecordList.Add(newRecord)

                    End If

                Next

            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            Do While (index < Me.AddNewRecord)

                ' Each blank goes to index 0, so blank rows come before the unsaved rows collected
                ' above.
                newRecordList.Insert(0, New Business.JobOpeningsRecord())
                newUIDataList.Insert(0, New Hashtable())
                index = (index + 1)

            Loop
            ' Finally, add any new records to the DataSource.
            Me.AddNewRecord = 0

            If (newRecordList.Count > 0) Then

                ' The current array is copied into a list so the new records can be placed in
                ' front of it.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(JobApplicationSystem.Business.JobOpeningsRecord)), JobApplicationSystem.Business.JobOpeningsRecord())

            End If

            If (newUIDataList.Count > 0) Then
                ' UIData gets the matching entries at the front, which keeps it in step with
                ' DataSource for DataBind.
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        ''' <summary>
        ''' Adds a row's id to the deferred delete list, wrapped in brackets and separated by
        ''' commas: "" becomes "[5]", then "[5],[9]". Rows still marked as new are skipped.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Tests for the bracketed id, so "[1]" is not found inside "[11]". A Nothing or blank list
        ''' means no row is waiting for deletion.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Deferred delete list used by DeleteSelectedRecords, DataBind and SaveData; it is kept
        ''' across postbacks through view state and is also written to session.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String

#End Region

#Region "Setup Sorting and Filtering"

        ''' <summary>
        ''' These label hooks have no body here; DataBind calls each of them.
        ''' </summary>
        Public Overridable Sub SetDepartmentIDLabel()
        End Sub
        Public Overridable Sub SetJobPositionLabel()
        End Sub
        Public Overridable Sub SetSortByLabel()
        End Sub
        ''' <summary>
        ''' Refills the sort dropdown, keeping the value currently selected or the one saved in
        ''' session; 500 is the item cap passed on.
        ''' </summary>
        Public Overridable Sub SetOrderSort()
            Me.PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
        End Sub

        ''' <summary>
        ''' Refills the department dropdown from the lookup table with at most 500 departments, and
        ''' keeps the current or session selection if it is still in the list.
        ''' </summary>
        Public Overridable Sub SetDepartmentIDFilter()
            Me.PopulateDepartmentIDFilter(MiscUtils.GetSelectedValue(Me.DepartmentIDFilter, Me.GetFromSession(Me.DepartmentIDFilter)), 500)
        End Sub
        ''' <summary>
        ''' Same as the department filter, for positions.
        ''' </summary>
        Public Overridable Sub SetJobPositionFilter()
            Me.PopulateJobPositionFilter(MiscUtils.GetSelectedValue(Me.JobPositionFilter, Me.GetFromSession(Me.JobPositionFilter)), 500)
        End Sub
        Public Overridable Sub SetSearchText()
        End Sub

        ''' <summary>
        ''' Rebuilds the sort choices as a fixed list: a please-select item, then an ascending and a
        ''' descending entry for each of department, job position and open date. Each value is a
        ''' column name, a space and Asc or Desc, which is the form OrderSort_SelectedIndexChanged
        ''' splits. A failed selection is ignored, and a selected value that is not in the list is
        ''' cleared.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

            Me.OrderSort.Items.Clear()

            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Department {Txt:Ascending}"), "DepartmentID Asc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Department {Txt:Descending}"), "DepartmentID Desc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Position {Txt:Ascending}"), "JobPosition Asc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Position {Txt:Descending}"), "JobPosition Desc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Ascending}"), "OpenDate Asc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Descending}"), "OpenDate Desc"))

            Try
                BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
            Catch __ex As Exception
            End Try

            If (Not Me.OrderSort.SelectedValue Is Nothing) AndAlso (Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing) Then
                Me.OrderSort.SelectedValue = Nothing
            End If
        End Sub


        ''' <summary>
        ''' Rebuilds the department filter. An All item with the value "--ANY--" comes first, then
        ''' departments ordered by name. Departments are read in batches of maxItems until a batch
        ''' comes back short or maxItems items are listed. With maxItems 500, both 120 and 1,200
        ''' departments stop after the first batch: the first because the batch is short, the second
        ''' because 500 items are already listed. Records with no id, or with an id already listed,
        ''' are skipped.
        ''' </summary>
        Protected Overridable Sub PopulateDepartmentIDFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
            Me.DepartmentIDFilter.Items.Clear()

            ' Setup the WHERE clause and the ORDER BY clause.
            Dim wc As WhereClause = Me.CreateWhereClause_DepartmentIDFilter()


            Me.DepartmentIDFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

            Dim orderBy As OrderBy = New OrderBy(False, False)

            orderBy.Add(Business.BaseDepartmentsTable.Name, OrderByItem.OrderDir.Asc)

            Dim joinColumnValues As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
            Dim otherListItemValue As String
            otherListItemValue = Me.Page.GetResourceValue("Txt:Other", "JobApplicationSystem")

            Dim arrRecords() As Business.DepartmentsRecord = Nothing
            If (wc.RunQuery) Then
                Dim itemCount As Integer = 0
                Dim recordIterationsCount As Integer = 0

                Dim evaluator As New FormulaEvaluator(Nothing)
                Dim itemTextList As New ArrayList
                ' Each pass asks for page recordIterationsCount of the lookup table, with maxItems
                ' rows per page.
                Do
                    arrRecords = Business.BaseDepartmentsTable.GetRecords(wc, orderBy, recordIterationsCount, maxItems)

                    ' For each satisfying record found in the lookup table add it to the search department id filter.
                    For Each rec As Business.DepartmentsRecord In arrRecords
                        Dim itemValue As String = Nothing
                        Dim itemText As String = Nothing

                        If rec.ID0Specified Then
                            itemValue = rec.ID0.ToString

                            If itemCount < maxItems AndAlso Me.DepartmentIDFilter.Items.FindByValue(itemValue) Is Nothing Then

                                ' The label is the foreign key display text when the column is an
                                ' expandable single-column key with display-as set; otherwise it
                                ' is the department name, and the id when both are blank.
                                Dim displayDfkaOption As Boolean = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.BaseJobOpeningsTable.DepartmentID)

                                If displayDfkaOption AndAlso Business.BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                                    itemText = Business.BaseJobOpeningsTable.GetDFKA(rec, Business.BaseJobOpeningsTable.DepartmentID)

                                End If
                                If Not displayDfkaOption Or String.IsNullOrEmpty(itemText) Then
                                    itemText = rec.Format(Business.BaseDepartmentsTable.Name)

                                End If
                                If (itemText Is Nothing OrElse itemText.Trim() = "") Then
                                    itemText = itemValue
                                End If
                                'Trim the values so that they don't break the filter layout
                                If IsNothing(itemText) Then
                                    itemText = ""
                                End If
                                itemText = itemText.Trim()
                                ' Labels are trimmed and cut to 50 characters plus "...", so a
                                ' 60-character name shows as 53 characters.
                                If itemText.Length > 50 Then
                                    itemText = itemText.Substring(0, 50) & "..."
                                End If

                                ' Duplicate labels get the id added so the choices can be told
                                ' apart. Two departments named "Sales" with ids 4 and 9 become
                                ' "Sales (ID 4)" and "Sales (ID 9)". A third with id 12 no longer
                                ' finds the renamed text, but itemTextList still holds "Sales", so
                                ' it becomes "Sales (ID 12)". Ids are cut to 38 characters in
                                ' these suffixes.
                                Dim tempListItemText As ListItem = Me.DepartmentIDFilter.Items.FindByText(itemText)

                                If Not IsNothing(tempListItemText) Then
                                    itemTextList.Add(itemText)

                                    If Not String.IsNullOrEmpty(tempListItemText.Value) Then
                                        tempListItemText.Text = itemText & " (ID " & tempListItemText.Value.Substring(0, Math.Min(tempListItemText.Value.Length, 38)) & ")"
                                    End If
                                End If
                                Dim newListItem As ListItem = New ListItem(itemText, itemValue)
                                Me.DepartmentIDFilter.Items.Add(newListItem)
                                If (itemTextList.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue)) Then
                                    newListItem.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"
                                End If
                                itemCount += 1
                            End If
                        End If
                    Next

                    ' recordIterationsCount is the page index of the next batch.
                    recordIterationsCount += 1
                Loop While (arrRecords.Length = maxItems AndAlso itemCount < maxItems)
            End If

            Try
                BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.DepartmentIDFilter, selectedValue)
            Catch __ex As Exception
            End Try

            If (Not Me.DepartmentIDFilter.SelectedValue Is Nothing) AndAlso (Me.DepartmentIDFilter.Items.FindByValue(Me.DepartmentIDFilter.SelectedValue) Is Nothing) Then
                Me.DepartmentIDFilter.SelectedValue = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Same steps as PopulateDepartmentIDFilter, for positions ordered and labelled by Title0,
        ''' with the JobPosition foreign key deciding whether display text is used.
        ''' </summary>
        Protected Overridable Sub PopulateJobPositionFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
            Me.JobPositionFilter.Items.Clear()

            ' Setup the WHERE clause and the ORDER BY clause.
            Dim wc As WhereClause = Me.CreateWhereClause_JobPositionFilter()


            Me.JobPositionFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

            Dim orderBy As OrderBy = New OrderBy(False, False)

            orderBy.Add(Business.BasePositionsTable.Title0, OrderByItem.OrderDir.Asc)

            Dim joinColumnValues As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
            Dim otherListItemValue As String
            otherListItemValue = Me.Page.GetResourceValue("Txt:Other", "JobApplicationSystem")

            Dim arrRecords() As Business.PositionsRecord = Nothing
            If (wc.RunQuery) Then
                Dim itemCount As Integer = 0
                Dim recordIterationsCount As Integer = 0

                Dim evaluator As New FormulaEvaluator(Nothing)
                Dim itemTextList As New ArrayList
                Do
                    arrRecords = Business.BasePositionsTable.GetRecords(wc, orderBy, recordIterationsCount, maxItems)

                    ' For each satisfying record found in the lookup table add it to the search job position filter.
                    For Each rec As Business.PositionsRecord In arrRecords
                        Dim itemValue As String = Nothing
                        Dim itemText As String = Nothing

                        If rec.ID0Specified Then
                            itemValue = rec.ID0.ToString

                            If itemCount < maxItems AndAlso Me.JobPositionFilter.Items.FindByValue(itemValue) Is Nothing Then

                                Dim displayDfkaOption As Boolean = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.BaseJobOpeningsTable.JobPosition)

                                If displayDfkaOption AndAlso Business.BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                                    itemText = Business.BaseJobOpeningsTable.GetDFKA(rec, Business.BaseJobOpeningsTable.JobPosition)

                                End If
                                If Not displayDfkaOption Or String.IsNullOrEmpty(itemText) Then
                                    itemText = rec.Format(Business.BasePositionsTable.Title0)

                                End If
                                If (itemText Is Nothing OrElse itemText.Trim() = "") Then
                                    itemText = itemValue
                                End If
                                'Trim the values so that they don't break the filter layout
                                If IsNothing(itemText) Then
                                    itemText = ""
                                End If
                                itemText = itemText.Trim()
                                If itemText.Length > 50 Then
                                    itemText = itemText.Substring(0, 50) & "..."
                                End If

                                Dim tempListItemText As ListItem = Me.JobPositionFilter.Items.FindByText(itemText)

                                If Not IsNothing(tempListItemText) Then
                                    itemTextList.Add(itemText)

                                    If Not String.IsNullOrEmpty(tempListItemText.Value) Then
                                        tempListItemText.Text = itemText & " (ID " & tempListItemText.Value.Substring(0, Math.Min(tempListItemText.Value.Length, 38)) & ")"
                                    End If
                                End If
                                Dim newListItem As ListItem = New ListItem(itemText, itemValue)
                                Me.JobPositionFilter.Items.Add(newListItem)
                                If (itemTextList.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue)) Then
                                    newListItem.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"
                                End If
                                itemCount += 1
                            End If
                        End If
                    Next

                    recordIterationsCount += 1
                Loop While (arrRecords.Length = maxItems AndAlso itemCount < maxItems)
            End If

            Try
                BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.JobPositionFilter, selectedValue)
            Catch __ex As Exception
            End Try

            If (Not Me.JobPositionFilter.SelectedValue Is Nothing) AndAlso (Me.JobPositionFilter.Items.FindByValue(Me.JobPositionFilter.SelectedValue) Is Nothing) Then
                Me.JobPositionFilter.SelectedValue = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty clause, so every department is offered. An override can narrow the
        ''' list, and a clause whose RunQuery is False leaves only the All item.
        ''' </summary>
        Public Overridable Function CreateWhereClause_DepartmentIDFilter() As WhereClause
            Dim foreignKeySet As Boolean = False
            Dim wc As WhereClause = New WhereClause
            ' Add additional where clauses to restrict the items shown in DepartmentIDFilter dropdown list.
            Return wc
        End Function

        ''' <summary>
        ''' Same as the department version, for the position dropdown.
        ''' </summary>
        Public Overridable Function CreateWhereClause_JobPositionFilter() As WhereClause
            Dim foreignKeySet As Boolean = False
            Dim wc As WhereClause = New WhereClause
            ' Add additional where clauses to restrict the items shown in JobPositionFilter dropdown list.
            Return wc
        End Function

#End Region


#Region "Control Events"
        ''' <summary>
        ''' Does the actual reload after all events of the request. Event handlers only set
        ''' DataChanged, ResetData or paging values, and this step loads and binds inside one
        ''' database transaction. Nothing is reloaded when an earlier handler reported an error
        ''' through ErrorOnPage. Any exception becomes a script alert, and the transaction is always
        ''' ended in Finally.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' Start the database transaction.
                DbUtils.StartTransaction()
                ' Register postbacks
                Me.RegisterPostback()
                ' IsPageRefresh also triggers a reload, so a refresh shows current data even when
                ' nothing was changed.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load the data from the database into the data source controls
                    ' on this control.

                    Me.LoadData()

                    ' Refreshes the data bound controls with the new data
                    Me.DataBind()

                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

#End Region


#Region "State Management"

        ''' <summary>
        ''' Writes the state that Control_Init restores, the sort order (Order_By) with it.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            ' The base state is saved first, then the inputs, the sort order as XML, the paging
            ' values and the deferred delete list.
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

            MyBase.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

            MyBase.SaveToSession(Me.DepartmentIDFilter, Me.DepartmentIDFilter.SelectedValue)

            MyBase.SaveToSession(Me.JobPositionFilter, Me.JobPositionFilter.SelectedValue)

            MyBase.SaveToSession(Me.SearchText, Me.SearchText.Text)

            ' Save table control properties to the session.
            If Not Me.CurrentSortOrder Is Nothing Then
                ' This XML is what Control_Init and ResetControl read back with
                ' OrderBy.FromXmlString.
                MyBase.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString)
            End If

            MyBase.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

            MyBase.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            MyBase.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        'This method is added to save control value in Ajax fashion i.e without an postbacks on button click or row edit.
        Protected Sub SaveControlsToSession_Ajax()

            ' The _Ajax copies are stored under fixed names rather than per control.
            ' CreateWhereClause(searchText, ...) reads filter values from keys that end in these
            ' names and include the AppRelativeVirtualPath stored here.
            MyBase.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            MyBase.SaveToSession("DepartmentIDFilter_Ajax", Me.DepartmentIDFilter.SelectedValue)
            MyBase.SaveToSession("JobPositionFilter_Ajax", Me.JobPositionFilter.SelectedValue)
            MyBase.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes what SaveControlsToSession stored. DataBind calls it on every bind, so those
        ''' session values are used once and then dropped. The _Ajax entries are not touched here
        ''' and are rewritten on every load.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.

            MyBase.RemoveFromSession(Me.OrderSort)

            MyBase.RemoveFromSession(Me.DepartmentIDFilter)

            MyBase.RemoveFromSession(Me.JobPositionFilter)

            MyBase.RemoveFromSession(Me.SearchText)

            MyBase.RemoveFromSession(Me, "Order_By")

            MyBase.RemoveFromSession(Me, "Page_Index")

            MyBase.RemoveFromSession(Me, "Page_Size")

            MyBase.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Runs on postbacks after Init, so the values restored here replace the session values
        ''' that Control_Init applied. These are the sort order (or a fresh default), the page index
        ''' in some paging modes, the page size and the deferred delete list.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CStr(ViewState("JobOpeningsTableControl_OrderBy"))

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If


            Dim pageParamIndex As String
            ' Check the toolbar, if the current view is Infinite Pagination load Page_Index only when page is refreshed usig F5 and not the case with clicking on row.
            Dim pageSummary As System.Web.UI.Control = CType(Me.FindControl("Pagination"), System.Web.UI.Control)
            Dim pagingCase As String = ""

            If (pageSummary IsNot Nothing) Then

                ' The pagination control's "_Summary" text box names the paging mode.
                Dim tempVal As System.Web.UI.Control = pageSummary.FindControl("_Summary")
                If (tempVal IsNot Nothing) Then
                    If (CType(tempVal, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")) Then
                        pagingCase = "Infinite Pagination"
                    End If

                    If (CType(tempVal, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                        pagingCase = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' In "Infinite Pagination" mode PageIndex is not taken from view state. In "Infinite
            ' Pagination Mobile" mode the stored index is reset to 0 unless the query string
            ' contains "InfiIframe", so a normal postback starts again at the first page. Any
            ' other mode restores the stored index.
            If Not pagingCase.Equals("Infinite Pagination") Then

                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso pagingCase.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If

                pageParamIndex = CStr(ViewState("Page_Index"))
                If (pageParamIndex IsNot Nothing) Then
                    Me.PageIndex = CInt(pageParamIndex)
                End If

            End If

            Dim pageSizeState As String = CStr(ViewState("Page_Size"))

            If (pageSizeState IsNot Nothing) Then
                ' The page size from view state replaces the session value.
                Me.PageSize = CInt(pageSizeState)
            End If

            Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
        End Sub

        ''' <summary>
        ''' The entries must be written before MyBase.SaveViewState runs, because that call is what
        ''' serializes the ViewState bag.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If (Me.CurrentSortOrder IsNot Nothing) Then
                ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState
        End Function
#End Region


#Region "Event Handlers"
        ''' <summary>
        ''' These button hooks have no body here; DataBind calls each of them after the filters are
        ''' set.
        ''' </summary>
        Public Overridable Sub SetNewButton()
        End Sub
        Public Overridable Sub SetFilterButton()
        End Sub
        Public Overridable Sub SetMenuButton()
        End Sub
        Public Overridable Sub SetSearchButton()
        End Sub


        ''' <summary>
        ''' Goes to page 0 and flags a reload. Any exception sets ErrorOnPage, which also stops
        ''' Control_PreRender from reloading, and is shown as a script alert; the other pagination
        ''' handlers follow the same pattern.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' Go to the first page.
            Try
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' Only DisplayLastPage is set; LoadData turns it into the real index from the row count.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' Go to the last page.
            Try

                Me.DisplayLastPage = True
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' No upper bound is checked. A page past the end comes back empty, and LoadData then falls
        ''' back to the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' Go to the next page.
            Try
                Me.PageIndex = (Me.PageIndex + 1)
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' The new size comes from the pagination control, and the page comes from its CurrentPage
        ''' text, which is 1-based. "3" gives PageIndex 2, and "0" gives -1, which LoadData raises
        ''' to 0. Text that is not a number makes Int32.Parse throw, and that is reported as an
        ''' alert.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Change the page size.
            Try
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize
                Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' At page 0 nothing changes and DataChanged stays unset.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' Go to the previous page.
            Try
                If (Me.PageIndex > 0) Then
                    Me.PageIndex = (Me.PageIndex - 1)
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' Sends the user to the add page. A RedirectStyle value from the request is carried over
        ''' in the query string, and the URL is then passed through this control's and the page's
        ''' ModifyRedirectUrl inside a transaction. If that fails, the transaction is rolled back,
        ''' an alert is shown and no redirect happens. Otherwise control state is flagged for saving
        ''' to session before Response.Redirect ends the request.
        ''' </summary>
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' When clicked, this button redirects the user to a "add" page in edit mode. 
            Dim url As String = "../JobOpenings/Add-JobOpenings-Mobile.aspx"
            If (Not (Me.Page.Request("RedirectStyle") = "")) Then
                url = (url & ("?RedirectStyle=" _
                            + Me.Page.Request("RedirectStyle")))
            End If
            Dim shouldRedirect As Boolean = True
            Dim ex As String = ""

            Try
                BaseClasses.Utils.DbUtils.StartTransaction()

                'Next lines allow the url to be set programatically in a derived class
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch __ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", __ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub


        ''' <summary>
        ''' Flags a reload; the filter values themselves are read when CreateWhereClause runs during
        ''' PreRender.
        ''' </summary>
        Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' When clicked, this button re-loads the table using the new filter.
            Try
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' Same flow as NewButton_Click, going to the start page.
        ''' </summary>
        Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' When clicked, this button redirects the user to a "start" page.
            Dim url As String = "../Menu Panels/StartMobile.aspx"
            If (Not (Me.Page.Request("RedirectStyle") = "")) Then
                url = (url & ("?RedirectStyle=" _
                            + Me.Page.Request("RedirectStyle")))
            End If
            Dim shouldRedirect As Boolean = True
            Dim ex As String = ""

            Try
                BaseClasses.Utils.DbUtils.StartTransaction()

                'Next lines allow the url to be set programatically in a derived class
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch __ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", __ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        ''' <summary>
        ''' Same as FilterButton_Click: the search text is read from the box when the where clause
        ''' is built.
        ''' </summary>
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            ' When clicked, this button re-loads the table using the search text.
            Try
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' Turns the selected "Column Dir" value into the sort order. Example: "JobPosition Desc"
        ''' is upper-cased to "JOBPOSITION DESC" and split into "JOBPOSITION" and "DESC". The
        ''' direction token is removed and the rest trimmed, and the column whose name matches
        ''' case-insensitively supplies its InternalName for the lookup. When that column exists,
        ''' the sort order is cleared, a GeoOrderBy is replaced with a plain OrderBy, and the column
        ''' is added descending, so only one sort column is active at a time.
        ''' </summary>
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortExpr As String = Me.OrderSort.SelectedValue.ToUpper()
            Dim sortExprArr() As String = Split(sortExpr, " ")
            If (sortExpr <> "") Then
                sortExpr = sortExpr.Replace(sortExprArr((sortExprArr.Length - 1)), "").TrimEnd

                For Each col As BaseClasses.Data.BaseColumn In Business.BaseJobOpeningsTable.GetColumns()
                    If (col.Name.ToUpper = sortExpr) Then
                        sortExpr = col.InternalName.ToString
                    End If
                Next
            End If

            Dim orderBy As OrderByItem = Me.CurrentSortOrder.Find(Business.BaseJobOpeningsTable.GetColumnByName(sortExpr))

            If (orderBy Is Nothing) Or (Not Me.CurrentSortOrder.Items Is Nothing) Then
                If (Business.BaseJobOpeningsTable.GetColumnByName(sortExpr) IsNot Nothing) Then
                    Me.CurrentSortOrder.Reset()
                End If
                If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                    Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                End If
                If (Not (sortExpr = "--PLEASE_SELECT--")) AndAlso (Business.BaseJobOpeningsTable.GetColumnByName(sortExpr) IsNot Nothing) Then
                    If sortExprArr((sortExprArr.Length - 1)).Contains("ASC") Then
                        Me.CurrentSortOrder.Add(Business.BaseJobOpeningsTable.GetColumnByName(sortExpr), OrderByItem.OrderDir.Asc)
                    ElseIf sortExprArr((sortExprArr.Length - 1)).Contains("DESC") Then
                        Me.CurrentSortOrder.Add(Business.BaseJobOpeningsTable.GetColumnByName(sortExpr), OrderByItem.OrderDir.Desc)
                    End If
                End If
            End If

            Me.DataChanged = True
        End Sub
        ''' <summary>
        ''' Filter changes only flag a reload; CreateWhereClause reads the new selection.
        ''' </summary>
        Protected Overridable Sub DepartmentIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub
        Protected Overridable Sub JobPositionFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub


#End Region


#Region "Properties"

        ''' <summary>
        ''' Number of rows matching the current join filter and where clause, computed on first
        ''' read. A value of -1 means unknown and makes the getter call
        ''' BaseJobOpeningsTable.GetRecordCount directly rather than the overridable GetRecordCount.
        ''' Setting it also sets TotalPages when PageSize is positive; for example, 45 rows at 20
        ''' per page give 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = Business.BaseJobOpeningsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling((CType(value, Double) / CType(Me.PageSize, Double))))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        ''' <summary>
        ''' -1 marks an unknown count; LoadData writes 0 here when no query is run.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        ''' <summary>
        ''' Page count, computed from TotalRecords while it is still -1, which may run the count
        ''' query.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If (Me._TotalPages < 0) Then
                    Me.TotalPages = CInt(Math.Ceiling((CType(Me.TotalRecords, Double) / CType(Me.PageSize, Double))))
                End If
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means unknown, and BindPaginationControls treats that as meaning more pages may
        ''' exist.
        ''' </summary>
        Protected _TotalPages As Integer = -1

        ''' <summary>
        ''' Set by the LastPage button and by LoadData when a page comes back empty; LoadData then
        ''' computes the last page index from the row count.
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


        ''' <summary>
        ''' Current sort order, kept as XML in view state across postbacks and written to session by
        ''' SaveControlsToSession.
        ''' </summary>
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

        ''' <summary>
        ''' Typed view of the base class's _DataSource field; the cast is a plain CType, so a
        ''' different array type stored there would fail.
        ''' </summary>
        Public Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord()
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord())
            End Get
            Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord())
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Each of these control properties searches the control tree on every access, with no
        ''' caching, and casts what it finds to the expected type.
        ''' </summary>
        Public ReadOnly Property DepartmentIDFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property


        Public ReadOnly Property FilterButton() As JobApplicationSystem.UI.IThemeButtonMobile
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), JobApplicationSystem.UI.IThemeButtonMobile)
            End Get
        End Property


        Public ReadOnly Property JobPositionFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPositionFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property JobPositionLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPositionLabel"), System.Web.UI.WebControls.Literal)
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


        ''' <summary>
        ''' Pagination is reached through the infinite-pagination interface, which supplies the
        ''' buttons, the page size and the current page text used by the handlers and
        ''' BindPaginationControls.
        ''' </summary>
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

        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

#End Region

#Region "Post Functions"

        ''' <summary>
        ''' Both ModifyRedirectUrl overloads hand the URL to the page's EvaluateExpressions with
        ''' this control as the source, so the page resolves its expressions in the context of this
        ''' control.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        ''' <summary>
        ''' Resolves URL expressions only when AreAnyUrlParametersForMe says the URL refers to this
        ''' control. The first selected row supplies the record. A URL containing "{" with no row
        ''' selected raises the localized no-record error, while a URL without "{" is evaluated with
        ''' no record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow = Me.GetSelectedRecordControl
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As Business.JobOpeningsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        ''' <summary>
        ''' Same as the three-argument version, except that includeSession False selects the
        ''' overload that receives False as its last argument.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow = Me.GetSelectedRecordControl
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As Business.JobOpeningsRecord = Nothing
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
        ''' Position of the first checked row among all row controls, or -1 when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
        End Function
        ''' <summary>
        ''' First checked row, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow
            Dim selectedList() As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function
        ''' <summary>
        ''' Collects the rows whose selection checkbox exists and is checked, in control-tree order;
        ''' 25 is only the list's initial capacity.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow()
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return CType(selectedList.ToArray(GetType(JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow)), JobOpeningsTableControlRow())
        End Function
        ''' <summary>
        ''' Deletes the checked rows and throws the localized no-record error when none is checked.
        ''' With deferDeletion the rows are hidden and unchecked and their ids queued for SaveData.
        ''' New rows are hidden without being queued, and since AddNewRecords only gathers visible
        ''' new rows, they are not rebuilt. Without deferral each row is deleted at once and the
        ''' table is flagged to reload from the database.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim recCtl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow
            For Each recCtl In recList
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

        ''' <summary>
        ''' Finds every row control by id across the whole control tree, in control-tree order. For
        ''' Each with a typed loop variable converts each Control, so a control with that id but of
        ''' another type raises InvalidCastException.
        ''' </summary>
        Public Overridable Function GetRecordControls() As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow()
            Dim recControls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
            Dim recList As New List(Of Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow)
            Dim recCtl As Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControlRow
            For Each recCtl In recControls
                recList.Add(recCtl)
            Next
            Return recList.ToArray
        End Function

        ''' <summary>
        ''' Re-types the hosting page as BaseApplicationPage so the page members used throughout
        ''' this class are available; CType throws if the control sits on another page type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class


End Namespace
