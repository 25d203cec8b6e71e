' Shows application records as a paged grid that is VerticalColumns wide. The grid can be filtered
' by last name, sorted with a dropdown and searched by text, and it can export to CSV or Excel,
' PDF and Word and open popups for adding and importing. Filter, sort and paging state is read
' back from session in Init, carried across postbacks in view state, and written to session again,
' including a comma-joined copy that the autocomplete web method reads. Button and dropdown
' handlers mostly set DataChanged or paging flags; Control_PreRender then calls LoadData, which
' builds the where clause and sort and fetches one page, and DataBind, which spreads the records
' over nested repeaters. New rows live at the front of DataSource and UIData, and pending
' deletions in the bracketed DeletedRecordIds string, until SaveData applies them.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
		
Namespace Controls.Show_Applications_Gallery

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base gallery control: its paging values, sort order and pending deletions live on this instance,
''' its filter and button controls are found by ID in the control tree, and each overridable member
''' is a point where a page-specific subclass can change behavior.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Bound to whichever EvaluateFormula overload matches the DataSource.EvaluateFormulaDelegate
    ''' signature, so code that holds only the delegate still evaluates formulas in this control's
    ''' context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#Region "Default Constructors"
    ''' <summary>
    ''' _TotalRecords and _TotalPages start at -1, meaning not yet counted; the TotalRecords and
    ''' TotalPages getters compute them on demand, and BindPaginationControls treats a negative
    ''' value as unknown and leaves Last and Next enabled.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._TotalRecords = -1
        Me._TotalPages = -1
    End Sub

#End Region

#Region "Initialize Control"

    ''' <summary>
    ''' Init runs before view state and posted values are applied, so the values set here on the
    ''' first request can still be replaced later in the lifecycle. On postbacks only the sort order
    ''' and the grid size are read from session here, and LoadViewState then overwrites them with
    ''' the view state copies.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'To customize, override this method in Show-Applications-Gallery.ascx.vb

        Dim selectedValue As String = ""
        'Setup the filter and sort controls.
        'Populate the controls.
        'Get the controls ready for use 

        If (Not Me.Page.IsPostBack) Then
            ' Set the initial value of Filters.
            selectedValue = ""
            ' OrderSort has no items yet at this point, so the saved value is added as a temporary
            ' item just so that it can be selected; SetOrderSort in DataBind later rebuilds the
            ' list through PopulateOrderSort.
            If InSession(Me.OrderSort) Then
            selectedValue = Me.GetFromSession(Me.OrderSort)
            End If
            ' The prompt text of the search box, either the literal "Search for" or the
            ' Txt:SearchForEllipsis resource, counts as no value, so it is never restored as a
            ' real filter.
            If (StringUtils.InvariantEquals(selectedValue, "Search for", True) Or StringUtils.InvariantEquals(selectedValue, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                selectedValue = ""
            End If
            If (selectedValue <> "") Then

                Dim item As New ListItem(selectedValue, selectedValue)
                Me.OrderSort.Items.Add(item)
                Me.OrderSort.SelectedValue = selectedValue
            End If

        End If

        If (Not Me.Page.IsPostBack) Then
            ' Set the initial value of Filters.
            selectedValue = ""
            ' With nothing saved in session, the initial filter falls back to evaluating the
            ' formula URL("LastName").
            If InSession(Me.LastNameFilter) Then
            selectedValue = Me.GetFromSession(Me.LastNameFilter)
            Else
                selectedValue=EvaluateFormula("URL(""LastName"")")
            End If
            If (StringUtils.InvariantEquals(selectedValue, "Search for", True) Or StringUtils.InvariantEquals(selectedValue, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                selectedValue = ""
            End If
            If (selectedValue <> "") Then
                ' Saved values have the form ",Smith,Jones" (see SaveControlsToSession), so Split
                ' gives "", "Smith" and "Jones"; empty entries are skipped until the first real
                ' value has been added, which drops the leading empty one.
                Dim selectedValues() As String = selectedValue.Split(","c)
                Dim counter As Integer = 0
                For Each s As String In selectedValues
                    If counter = 0 AndAlso (s.ToString().Equals("")) Then Continue For
                    Me.LastNameFilter.Items.Add(s)
                    Me.LastNameFilter.Items(counter).Selected = True
                    counter = counter + 1
                Next s
                ' The second loop marks every item as selected, so the list holds exactly the
                ' restored values, all of them selected.
                For Each li As ListItem In Me.LastNameFilter.Items
                    li.Selected = True
                Next
            End If
        End If

        If (Not Me.Page.IsPostBack) Then
            ' Set the initial value of Search box.
            selectedValue = ""
            ' The saved search text goes back into the box only on the first request; on postbacks
            ' the posted text is kept.
            If InSession(Me.SearchText) Then
            selectedValue = Me.GetFromSession(Me.SearchText)
            End If
            If (StringUtils.InvariantEquals(selectedValue, "Search for", True) Or StringUtils.InvariantEquals(selectedValue, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                selectedValue = ""
            End If
            If (selectedValue <> "") Then
                Me.SearchText.Text = selectedValue
            End If
        End If

        ' load session data for OrderBy object
        If InSession(Me, "Order_By") Then
        ' Order_By holds the XML written by CurrentSortOrder.ToXmlString in SaveControlsToSession;
        ' without it a new OrderBy(True, False) is used.
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
        End If

        ' Session values are stored as strings and converted with CInt; the defaults of 3 columns
        ' and a PageSize of 10 give 30 records per page, because every query asks for PageSize *
        ' VerticalColumns.
        Me.VerticalColumns = CInt(Me.GetFromSession(Me, "Vertical_Columns", "3"))
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))

    End Sub

    ''' <summary>
    ''' The Ajax copy of the filters goes to session first, so the autocomplete web method sees the
    ''' current selection. Handlers are attached on every Load because handlers added with
    ''' AddHandler are not kept between requests, and they must exist before postback events are
    ''' raised after Load. The startup script passes the prompt text and the search box's client id
    ''' to the client-side setSearchBoxText.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Implementation of Control Level Events.

        SaveControlsToSession_Ajax()

        ' For Master Layout.
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click


        Dim defaultBtn As String = ""

        defaultBtn = ""

        AddHandler ExcelButton.Click, AddressOf ExcelButton_Click
        AddHandler ImportButton.Click, AddressOf ImportButton_Click
        AddHandler NewButton.Click, AddressOf NewButton_Click
        AddHandler PDFButton.Click, AddressOf PDFButton_Click
        AddHandler ResetButton.Click, AddressOf ResetButton_Click
        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        AddHandler WordButton.Click, AddressOf WordButton_Click
        ' The themed buttons expose an inner Button, and the click is wired to that inner control.
        AddHandler ActionsButton.Button.Click , AddressOf ActionsButton_Click

         AddHandler FilterButton.Button.Click , AddressOf FilterButton_Click

        AddHandler FiltersButton.Button.Click , AddressOf FiltersButton_Click

        AddHandler OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

        AddHandler LastNameFilter.SelectedIndexChanged, AddressOf LastNameFilter_SelectedIndexChanged


        ' To work around mutiple init calls to register Startup Script.

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + """, """ + Me.SearchText.ClientID + """);", True)
    End Sub

    ''' <summary>
    ''' Fills DataSource for the current page. It builds the join and where clauses and returns an
    ''' empty page with zero totals when the where clause is marked not to run; otherwise it fetches
    ''' PageSize * VerticalColumns records at PageIndex and then puts new-record rows in front
    ''' through AddNewRecords. Control_PreRender calls it just before DataBind.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load data from database or session into controls, applying all filters, sort orders, and search clauses.
        Try
            Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()

            Dim where As BaseClasses.Data.WhereClause = Me.CreateWhereClause()
            If (where IsNot Nothing AndAlso Not where.RunQuery) Then
                Dim emptyList As New ArrayList(0)
                ' An empty typed array rather than Nothing, so DataBind still lays out the empty
                ' grid and updates the pagination controls.
                Me.DataSource = DirectCast(emptyList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                AddNewRecords()
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return

            End If

            Dim orderBy As BaseClasses.Data.OrderBy = Me.CreateOrderBy()
            GetPageSize()

            ' The last page is computed from the known total or from a fresh count. For example,
            ' 45 records with PageSize 10 and VerticalColumns 3 give Ceiling(45 / 30) = 2 pages,
            ' so PageIndex becomes 1; with 0 records the result is -1, which the next check clamps
            ' to 0.
            If Me.DisplayLastPage Then
                Dim totalItemCount As Integer = If((_TotalRecords < 0), Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                Dim totalPageCount As Integer = CInt(Math.Ceiling(totalItemCount / (Me.PageSize * VerticalColumns)))
                Me.PageIndex = totalPageCount - 1
            End If

            ' Guards against a negative index, such as the -1 from an empty last-page calculation,
            ' and against a PageSize below 1 read from session or view state.
            If (Me.PageIndex < 0) Then Me.PageIndex = 0
            If (Me.PageSize < 1) Then Me.PageSize = 1

            ' While blank rows are requested, the page is rebuilt from the row controls already on
            ' screen instead of the database, so values typed into existing rows survive. Each row
            ' that is not new reloads its record, takes the typed values in with GetUIData, and
            ' queues its preserved UI data in UIData in the same order.
            If (Me.AddNewRecord > 0) Then
                Dim DataSource As New ArrayList
                ' Add empty rows to the end for new data
                For Each rc As ApplicationsTableControlRow In GetRecordControls()

                    If Not rc.IsNewRecord Then
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        DataSource.Add(rc.DataSource)
                        Me.UIData.Add(rc.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(DataSource.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())

            Else
                Me.DataSource = Me.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize * VerticalColumns)
            End If

            ' If the requested page is empty, for example after NextPage moved past the end, the
            ' load runs once more with DisplayLastPage set and so lands on the last page; the
            ' DisplayLastPage check stops a second recursion when even the last page is empty.
            If (BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage) Then
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If

            Me.AddNewRecords()
        Catch ex As Exception
            ' The rethrown message joins the outer message and the inner one after "
            ' InnerException: ", so the single alert shown by Control_PreRender carries both.
            Dim msg As String = ex.Message
            If (ex.InnerException IsNot Nothing) Then
                msg += " InnerException: " + ex.InnerException.Message

            End If
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one page of ApplicationsRecord for LoadData. With an empty column list the whole
    ''' record is read through BaseApplicationsTable.GetRecords; a non-empty list selects only those
    ''' columns and keeps the sort from expanding foreign key columns.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()

        Dim columnList As New BaseClasses.Data.ColumnList
        If (((columnList.Count = 0))) Then
            Return BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize * Me.VerticalColumns)
        End If
        Dim t As New ApplicationsTable
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(columnList)

        orderBy.ExpandForeignKeyColums = False

        Dim recList As ArrayList = t.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
        Return DirectCast(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
    End Function

    ''' <summary>
    ''' Counts matching records under the same column-list rule as GetRecords; LoadData uses the
    ''' count to find the last page.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal [where] As BaseClasses.Data.WhereClause) As Integer
        Dim columnList As New BaseClasses.Data.ColumnList
        If (((columnList.Count = 0))) Then
            Return BaseApplicationsTable.GetRecordCount(join, where)

        End If

        Dim t As New ApplicationsTable
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(columnList)
        Return CInt(t.GetRecordListCount(join, where.GetFilter, Nothing, Nothing))
    End Function

    ''' <summary>
    ''' Extracts one grid row from the 2-D record array: with columns 3 and index 1 it returns
    ''' recs(1,0), recs(1,1) and recs(1,2). Cells that were never filled stay Nothing and bind as
    ''' empty cells in DataBind.
    ''' </summary>
    Public Overridable Function CopyArray(ByVal index As Integer, ByVal recs(,) As ApplicationsRecord, ByVal columns As Integer) As ApplicationsRecord()
        Dim res(columns - 1) As ApplicationsRecord

        For i As Integer = 0 To columns - 1
            res(i) = recs(index, i)
        Next

        Return res
    End Function

    ''' <summary>
    ''' Number of grid rows needed for the fetched records, worked out by MiscUtils.CalculateRows;
    ''' DataBind sizes both the 2-D array and the row repeater with it.
    ''' </summary>
    Public Overridable Function CalculateRows(ByVal dataSourceLength As Integer, ByVal columns As Integer, ByVal pageSize As Integer) As Integer

        Return BaseClasses.Utils.MiscUtils.CalculateRows(dataSourceLength, columns, pageSize)

    End Function

    ''' <summary>
    ''' Lays the current page out as a grid. The records are spread row by row into an array of rows
    ''' by VerticalColumns; the row repeater inside the outer item at PageIndex gets one placeholder
    ''' per row, and each row's cell repeater gets one per column. Each cell's
    ''' ApplicationsTableControlRow is then given its record and bound. The base DataBind runs only
    ''' for the first page, and the filter values saved in session are cleared once binding starts.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' Good place to populate the page level controls.

        If Me.PageIndex = 0 Then
            MyBase.DataBind()
        End If

        ' Call to Clear all the controls from the Session.
        Me.ClearControlsFromSession()

        ' There is nothing to lay out until LoadData has set DataSource, and in that case the
        ' pagination controls are not updated either.
        If Me.DataSource Is Nothing Then Exit Sub

        ' Bind the Pagination Controls.
        Me.BindPaginationControls()

        Dim pgGridPageSize As Integer = Me.PageSize
        Dim pgGridNumRows As Integer = Me.CalculateRows(Me.DataSource.Length, Me.VerticalColumns, pgGridPageSize)
        Dim curList(pgGridNumRows - 1, Me.VerticalColumns - 1) As ApplicationsRecord
        Dim j As Integer = 0
        ' Records fill the array row by row: the record at position j lands at (j \
        ' VerticalColumns, j Mod VerticalColumns), so with 3 columns the fifth record (j = 4) goes
        ' to (1, 1). Cells after the last record stay Nothing.
        For i As Integer = 0 To pgGridNumRows - 1
            For k As Integer = 0 To Me.VerticalColumns - 1

                If (Me.DataSource.Length > j) Then
                    curList(i, k) = DirectCast(Me.DataSource(j), ApplicationsRecord)
                    j = j + 1
                End If

            Next
        Next
        ' rowList and the per-row array below hold only Nothing; they only give the repeaters the
        ' right item counts, and the real records are assigned to the row controls afterwards.
        Dim rowList(pgGridNumRows - 1) As ApplicationsRecord

        Dim rowRpt As System.Web.UI.WebControls.Repeater

        rowRpt = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        ' Without the outer repeater nothing is bound, and the Set calls at the end of this method
        ' do not run either.
        If (rowRpt Is Nothing) Then Return
        ' The outer repeater is bound when PageIndex is 0, with 101 placeholder items (indexes 0
        ' to 100), and again with items up to PageIndex for a page past its last item. Each page's
        ' grid is then rendered inside the item at PageIndex.
        If (Me.PageIndex = 0 OrElse Me.PageIndex >= rowRpt.Items.Count) Then
            Dim rowCounter As New System.Collections.Generic.List(Of Object)
            ' PageIndex 0 binds 101 items (indexes 0 to 100), and a PageIndex of 150 past the
            ' existing items binds 151, so rowRpt.Items(PageIndex) below always exists.
            For i As Integer = 0 To Math.Max(100, Me.PageIndex)
                rowCounter.Add(New Object)
            Next
            rowRpt.DataSource = rowCounter
            rowRpt.DataBind()
        End If

        ' The page's records go only into the item at PageIndex, and items for other page indexes
        ' are not rebound here.
        Dim repeater As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(rowRpt.Items(Me.PageIndex), "ApplicationsTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
        repeater.DataSource = rowList
        repeater.DataBind()

        Dim index As Integer = 0

        Dim pgGridRowsLeft As Integer = Me.DataSource.Length

        For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In repeater.Items

            If pgGridRowsLeft > Me.VerticalColumns Then
                pgGridRowsLeft = pgGridRowsLeft - Me.VerticalColumns
            End If
            Dim pgGridTempRecList(Me.VerticalColumns - 1) As ApplicationsRecord

            Dim innerRepeater As System.Web.UI.WebControls.Repeater
            innerRepeater = DirectCast(repeaterItem.FindControl("ApplicationsTableControlCellRepeater"), System.Web.UI.WebControls.Repeater)
            ' A row item without a cell repeater ends the whole method, so the Set calls after the
            ' loop are skipped too.
            If (innerRepeater Is Nothing) Then Return
            innerRepeater.DataSource = pgGridTempRecList
            innerRepeater.DataBind()

            ' index counts repeater rows, so each row takes the matching row of curList.
            Dim recordList() As ApplicationsRecord = CopyArray(index, curList, Me.VerticalColumns)
            Dim arrCount As Integer = 0

            For Each rItm As System.Web.UI.WebControls.RepeaterItem In innerRepeater.Items
                Dim recCtl As ApplicationsTableControlRow = DirectCast(rItm.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)

                recCtl.DataSource = recordList(arrCount)
                If (Me.UIData.Count > arrCount) Then recCtl.PreviousUIData = Me.UIData(arrCount)
                ' Rows whose ids are in DeletedRecordIds are still bound but hidden, and SaveData
                ' deletes them later.
                If Not IsNothing(recCtl.DataSource) Then
                    DirectCast(recCtl, BaseApplicationsTableControlRow).DataBind()
                    Dim deleted As Boolean = Me.InDeletedRecordIds(recCtl)
                    recCtl.Visible = Not deleted

                Else
                    ' An empty cell past the last record is still bound so that its controls are
                    ' initialized, and IsNewRecord is cleared so that AddNewRecords does not turn
                    ' it into a new record on the next load.
                    DirectCast(recCtl, BaseApplicationsTableControlRow).DataBind()
                    recCtl.IsNewRecord = False
                End If

                arrCount += 1
            Next

            index += 1

        Next
 
        ' With the grid bound, the filter, sort and search controls are refilled from the current
        ' selection or the session values, and the buttons get their client scripts and images.
        Me.SetLastNameFilter()
 
        Me.SetLastNameLabel()
 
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
 
        Me.SetFormulaControls()
		Me.SetFiltersButton()

    End Sub

    ''' <summary>
    ''' Empty hook that runs near the end of DataBind, after the grid and the other controls are
    ''' set; a subclass can override it to fill formula-driven controls.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
    End Sub

    ''' <summary>
    ''' The export buttons write a file into the response, which a partial (UpdatePanel) postback
    ''' cannot deliver, so on each PreRender they are registered as triggers for a full postback.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"))
   End Sub

    ''' <summary>
    ''' Evaluates a formula in this control's context. The evaluator, a new one when none is passed,
    ''' gets its variables replaced by the given ones, the record as its data source and this
    ''' control as the caller. A Nothing result becomes an empty string. The format is applied only
    ''' when the formula does not already call Format(, so format "c" applies to "Total" but not to
    ''' "Format(Total, 'c')", which avoids formatting twice.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
        If e Is Nothing Then e = New FormulaEvaluator(Nothing)
        ' Clearing first matters when a caller reuses one evaluator, since variables from an
        ' earlier call would otherwise remain.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each k As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(k.Key, k.Value)
            Next
        End If
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        Dim evaluateObj As Object = e.Evaluate(formula)
        If evaluateObj Is Nothing Then Return ""
        If Not String.IsNullOrEmpty(format) Then
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(evaluateObj, format)
            End If
        End If
        Return evaluateObj.ToString()
    End Function

    ''' <summary>
    ''' The overloads below call the main EvaluateFormula with defaults for whatever they omit: no
    ''' format, no variables, includeDS True and a new evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Returns the filters, the search box and the sort to their defaults and goes back to the
    ''' first page; the sort is taken again from the session "Order_By" value when there is one, not
    ''' simply emptied. It sets no reload flag itself.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.LastNameFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = ""
        Me.CurrentSortOrder.Reset()
        If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
        End If
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' Only moves to the first page; the caller decides whether a reload follows.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub

#End Region

#Region "Handling Pagination Logic"

    ' For Infinite Pagination Mobile and Infinite Pagination.
    Protected Overridable Sub BindPaginationControls()

        ' The page number is shown one-based, and "0" when DbUtils.GetCreatedRecords finds no
        ' records in DataSource. Last and Next follow _TotalPages: a negative value means not
        ' counted yet, so both stay enabled; 0 disables both; otherwise they are disabled on the
        ' last index, for example PageIndex 2 of 3 pages.
        If (BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

        If (Me._TotalPages < 0) Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf (Me._TotalPages = 0) Then
            Me.Pagination.LastPage.Enabled = False
        Else
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If

        If (Me._TotalPages < 0) Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf (Me._TotalPages = 0) Then
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If

        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

#End Region

#Region "Handling Actions on Single Table"

#Region "Save"

    ''' <summary>
    ''' Applies the grid's pending changes: rows in DeletedRecordIds are deleted, other visible rows
    ''' save themselves, and hidden rows are skipped. DataChanged and ResetData then make
    ''' Control_PreRender reload from the database, and ResetData also stops AddNewRecords from
    ''' carrying rows over. The new-row flags and the pending deletion list are cleared because the
    ''' changes have now been applied.
    ''' </summary>
    Public Overridable Sub SaveData()
        'Only save (insert new or update existing) records from the MutiRecord UI.
        Dim recCtl As ApplicationsTableControlRow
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
            recCtl.IsNewRecord = False
        Next

        Me.DeletedRecordIds = Nothing
    End Sub

#End Region



#End Region

#Region "Creating the Filters for the Query"

    ''' <summary>
    ''' An empty compound filter, so no join conditions are added; listing, counting, autocomplete
    ''' and the exports all start from this method, so overriding it changes all of them together.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter

        Dim compoundJoinFilter As New BaseClasses.Data.CompoundFilter

        Return compoundJoinFilter
    End Function

    ''' <summary>
    ''' The sort is whatever CurrentSortOrder holds, as set from session, view state or the sort
    ''' dropdown; the same object is returned, so changes to the result change CurrentSortOrder.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy

        Return Me.CurrentSortOrder

    End Function

    ''' <summary>
    ''' Builds the listing filter from the controls: the selected last names become an OR of
    ''' equality conditions, the search text becomes a Contains condition on LastName, and the two
    ''' groups are ANDed. SearchText.Text is tidied in place, so the box shows the cleaned text
    ''' afterwards. InnerFilter on ApplicationsTable.Instance is cleared first, so no filter set on
    ''' that instance earlier affects these queries.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        ApplicationsTable.Instance.InnerFilter = Nothing
        Dim hasFiltersApplied As Boolean = False
        Dim totalWhereClause As New BaseClasses.Data.WhereClause
        hasFiltersApplied = False
 
        ' retrieving from the session the variable would hold the value in the db type
        ' for display this value would need to be formatted according to the criteria field display format
 
        If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.LastNameFilter) Then
            hasFiltersApplied = True
            Dim filterCount As Integer = 0
            ' filterCount counts the selected items, so that a selected placeholder can be dropped
            ' when real names are selected as well.
            For Each value As ListItem In Me.LastNameFilter.Items
                If value.Selected Then
                    filterCount += 1
                End If
            Next
            
            Dim filterParam1 As New BaseClasses.Data.WhereClause
            For Each value As ListItem In Me.LastNameFilter.Items

                If value.Selected Then
                    ' With "--ANY--" and "Smith" both selected, filterCount is 2, so "--ANY--" is
                    ' deselected and the clause is just LastName = Smith.
                    If ((value.Value = "--ANY--") OrElse (value.Value = "--PLEASE_SELECT--")) Then
        
                        If (filterCount > 1) Then value.Selected = False
        
                    End If
                End If


                If value.Selected Then
                    ' Each value still selected adds an OR branch, so Smith and Jones give
                    ' LastName = Smith OR LastName = Jones.
                    filterParam1.iOR(BaseApplicationsTable.LastName, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, value.Value, False, False)

                End If
            Next
            totalWhereClause.iAND(filterParam1)
        End If

        ' Code for the SearchText Filter
        If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.SearchText) Then

            ' the table is being searched

            If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                ' Erase the search text
                Me.SearchText.Text = ""                     
            ElseIf Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then


                ' Erase the search text
                Me.SearchText.Text = ""
            Else
                ' Remove the ... at the beginning and end of the searchtext
                If Me.SearchText.Text.StartsWith("...") Then
                    ' Text shown with ellipses, such as "...big data engin...", loses its leading
                    ' "..." here. Below it loses the trailing "..." and the partial last word: the
                    ' scan back from the end stops at the space at index 8, which leaves "big
                    ' data". When no space is found after index 0, only the "..." is removed.
                    Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                End If
                If Me.SearchText.Text.EndsWith("...") Then
                    Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                    Dim i As Integer = Me.SearchText.Text.Length - 1
                    Do While i > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(i))
                        i -= 1
                    Loop
                    If i > 0 Then Me.SearchText.Text = Me.SearchText.Text.Substring(0, i)
                End If

            End If

            Dim srchText As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))
            ' The check is repeated because the cleaning above may have emptied the box.
            If (BaseClasses.Utils.MiscUtils.IsValueSelected(Me.SearchText)) Then
                Dim searchWhereClause As New BaseClasses.Data.WhereClause
                Dim columnList As New BaseClasses.Data.ColumnList
                columnList.Add(BaseApplicationsTable.LastName, True)

                For Each col As BaseClasses.Data.BaseColumn In columnList

                    ' Each listed column adds a Contains condition on the search value, ORed with
                    ' the others.
                    searchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)

                Next col



                totalWhereClause.iAND(searchWhereClause)

            End If
        End If
        Return totalWhereClause
    End Function
 
    ''' <summary>
    ''' Builds the filter for the autocomplete web method. The last-name filter is read from session
    ''' under the key made of the session id, the page path stored in AppRelativeVirtualPath and
    ''' "LastNameFilter_Ajax", as written by SaveControlsToSession_Ajax. The search part applies
    ''' only when the request comes from the SearchText box.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
        ApplicationsTable.Instance.InnerFilter = Nothing
        Dim totalWhereClause As New BaseClasses.Data.WhereClause
 
        Dim nullFilter As Boolean = False

        Dim appPath As String = CStr(HttpContext.Current.Session.Item("AppRelativeVirtualPath"))
        Dim LastNameFilterSessionKey As String = CStr(HttpContext.Current.Session.Item(HttpContext.Current.Session.SessionID + appPath + "LastNameFilter_Ajax"))

        If BaseClasses.Utils.MiscUtils.IsValueSelected(LastNameFilterSessionKey) Then
            nullFilter = True
            If (Not IsNothing(LastNameFilterSessionKey)) Then
                Dim filterList() As String = LastNameFilterSessionKey.Split(","c)
                Dim filterCount As Integer = 0
                Dim filterParam1 As New BaseClasses.Data.WhereClause
                For Each filterValue As String In filterList
                    ' As in Control_Init, empty entries before the first real value are skipped,
                    ' which drops the leading comma of the stored ",Smith,Jones" form.
                    If filterCount = 0 AndAlso (filterValue.ToString().Equals("")) Then Continue For
                    filterParam1.iOR(BaseApplicationsTable.LastName, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, filterValue, False, False)

                    filterCount = filterCount + 1
                Next filterValue

                totalWhereClause.iAND(filterParam1)

            End If
        End If


        Dim searchTextValue As String

        ' Don't perform search when it is the actualSearchText.
        If BaseClasses.Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
            searchTextValue = searchText

            ' The text gets the same ellipsis cleaning as in the other CreateWhereClause and is
            ' then trimmed.
            If searchText.StartsWith("...") Then
                searchTextValue = searchText.Substring(3, searchText.Length - 3)
            End If
            If (searchTextValue.EndsWith("...")) Then
                searchTextValue = searchTextValue.Substring(0, searchTextValue.Length - 3)

                Dim i As Integer = searchTextValue.Length - 1
                Do While i > 0 AndAlso Not Char.IsWhiteSpace(searchTextValue.Chars(i))
                    i -= 1
                Loop
                If i > 0 Then searchTextValue = searchTextValue.Substring(0, i)
            End If
            searchTextValue = searchTextValue.Trim
            If BaseClasses.Utils.MiscUtils.IsValueSelected(searchTextValue) Then
                Dim searchWhereClause As New BaseClasses.Data.WhereClause
                ' In word-start mode a value matches when LastName starts with the text or
                ' contains it right after the separator string; for "smi" with separators
                ' "[^a-zA-Z0-9]", the second condition uses the value "[^a-zA-Z0-9]smi". Any other
                ' mode uses a plain Contains.
                If (StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
                    Dim columnList As New BaseClasses.Data.ColumnList
                    columnList.Add(BaseApplicationsTable.LastName, True)

                    For Each col As BaseClasses.Data.BaseColumn In columnList
                        searchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Starts_With, searchTextValue, True, False)
                        searchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + searchTextValue, True, False)
                    Next col
                Else
                    Dim columnList As New BaseClasses.Data.ColumnList
                    columnList.Add(BaseApplicationsTable.LastName, True)

                    For Each col As BaseClasses.Data.BaseColumn In columnList
                        searchWhereClause.iOR(col, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, searchTextValue, True, False)

                    Next col
                End If
                totalWhereClause.iAND(searchWhereClause)

            End If
        End If
        Return totalWhereClause
    End Function


    ' Autocomplete for SearchText in case of Master Layouts
    <System.Web.Services.WebMethod()> _
    Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        ' Web method that returns the search box suggestions. It queries with the autocomplete
        ' where clause in word-start mode, formats each record's LastName, and keeps the values
        ' that contain the typed text. FormatSuggestions trims each one to a window of about 50
        ' characters, and the results come back sorted. A count of 0 from the client means 10.
        Dim resultItemList As ArrayList = New ArrayList()
        Dim searchResults As ArrayList = New ArrayList()
        Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
        If (count = 0) Then
            count = 10
        End If

        Dim where As BaseClasses.Data.WhereClause = Me.CreateWhereClause(prefixText,"SearchText","WordsStartingWithSearchString","[^a-zA-Z0-9]")


        ' The query passes page 0 and count and no sort; the loop below also stops once count
        ' suggestions have been collected.
        Dim resultsQuery As ApplicationsRecord() = BaseApplicationsTable.GetRecords(join, where, Nothing, 0, count,  count)


        
            Dim item As ApplicationsRecord = Nothing
            Dim resultItem As String = ""

            For Each item in resultsQuery
            If (resultItemList.Count >= count)  Then
                Exit For
            End If
                
                ' Use the Field Display format rather than just converting to a string

                resultItem =  item.Format(BaseApplicationsTable.LastName)
              

                If (Not resultItem Is Nothing) Then
'Pass the search keyword to the ProcessResultItem
'This ensures that the search keyword is converted to 
'an FTE that, in turn, in turn is used to strip off 
'the FTE control characters.
'The search keyword for the matched record is bolded in the 
'Formatted Suggestion list. Use the search keyword as on screen!
                    Dim keyword As String = prefixText
                    ' For a full-text searchable column, the keyword becomes the first term that
                    ' FullTextExpression.GetFirstNonExcludedTerm returns; otherwise the prefix is
                    ' used as typed.
                    If (BaseApplicationsTable.LastName.IsFullTextSearchable) Then
                        Dim fts As New FullTextExpression()
                        keyword = fts.GetFirstNonExcludedTerm(keyword)
                    End If
                    ' Only values that contain the keyword, both upper-cased in the current
                    ' culture, are formatted; FormatSuggestions adds accepted ones to
                    ' resultItemList itself, and that list is what the count check above reads.
                    If ( Not string.IsNullOrEmpty(keyword) AndAlso resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(keyword.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)))  Then
                        Dim validItem2 As Boolean = Me.FormatSuggestions(keyword, resultItem, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultItemList, BaseApplicationsTable.LastName.IsFullTextSearchable)
                    End If
                End If
            Next
            resultItemList.Sort()
            ' An empty list gives New String(-1) {}, an empty array rather than Nothing.
            Dim results As String() = New String(resultItemList.Count-1) {}
            System.Array.Copy(resultItemList.ToArray(), results, resultItemList.Count)


        Return results

    End Function

    ''' <summary>
    ''' Same as the full overload with stripHTML False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Cuts a matching value down to a suggestion of about columnLength characters, placed
    ''' according to AutoTypeAheadDisplayFoundText, and adds it to resultList if it is not there
    ''' yet. Returns True only when something was added; a value without an acceptable match, a
    ''' window that lost the match, or a duplicate returns False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        'prefix text is System.Web.HttpUtility.HtmlDecoded twice. 
        'This causes a problem when the search prefix contains one of the 4 special Html Chars eg '&amp'. 
        'The code replaces ampersand with '&amp'. This text is then Html Decoded twice, once on the client 
        'side, and once on the server side. This Html Decoding converts '&amp' to ampersand. 
        'Thus the code does not find the search prefix in the search result. 
        'If stripHTML is True, instead of converting prefix and resultItem to plain text, just the Html decoding is performed.

        If (stripHTML) Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' Start of the match, found with both strings upper-cased in the current culture; -1 when
        ' the prefix is absent.
        Dim indexOfPrefix As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim finalResult As String = ""
        Dim matchFound As Boolean = False
        Dim validItem as Boolean = false
        ' In word-start mode a match that is not at position 0 must follow a separator. With
        ' "Anne-Marie Smith" and prefix "marie", the first index is 5 and the separator regex
        ' matches "-Marie" at 4. That character is not a space, so the next regex moves the start
        ' back to the beginning of the non-space run, "Anne-Marie" at 0. A mid-word hit such as
        ' "son" in "Johnson" matches neither regex, so matchFound stays False and the value is
        ' rejected below.
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfPrefix <> 0) Then
            Dim match As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)

            if (match.IsMatch(resultItem)) then
                        indexOfPrefix = match.Match(resultItem).Index
                        matchFound = True
                        
            End If
            If indexOfPrefix >= 0 AndAlso resultItem.Chars(indexOfPrefix).ToString() <> " " Then
                Dim whitespace As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)

                if (whitespace.IsMatch(resultItem)) then
                        indexOfPrefix = whitespace.Match(resultItem).Index
                        matchFound = True
                        
                End If
            End If

        End If

        ' Goes on only for a match at the start, a separator match found above, or
        ' anywhere-in-string mode.
        If (indexOfPrefix = 0 Or matchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then 
                ' In anywhere mode the "\S*" regex moves the start back to the beginning of the
                ' word that holds the match. If the rest of the value from there fits in
                ' columnLength it is used as is; otherwise GetSubstringWithWholeWords cuts forward
                ' from that point.
                Dim match As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex("\S*" +Text.RegularExpressions.Regex.Escape(prefixText) , Text.RegularExpressions.RegexOptions.IgnoreCase)

                if (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso match.IsMatch(resultItem)) then
                        indexOfPrefix = match.Match(resultItem).Index
                        matchFound = True

                End If
                If (Len(resultItem) - indexOfPrefix <= columnLength) Then
                    If (indexOfPrefix = 0) Then
                        finalResult = resultItem
                    Else
                        finalResult = resultItem.Substring(indexOfPrefix)
                    End If
                Else

                    finalResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix, indexOfPrefix + columnLength, BaseClasses.Utils.StringUtils.Direction.forward)

                End If
            Else

                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' The window is centered on the match with a buffer of half of columnLength,
                    ' which is 25 for 50. For a 120-character value, a match at 60 gives the
                    ' window 35 to 85, cut in both directions; a match at 10, within 25 of the
                    ' start, gives 0 to 50; a match at 100, with fewer than 25 characters left,
                    ' gives the last part, 69 to 119, cut backward. A value of 50 characters or
                    ' fewer is used whole.
                    Dim searchFieldBufferLength As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then

                        finalResult = resultItem

                    ElseIf ((indexOfPrefix + Len(prefixText)) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - indexOfPrefix) < searchFieldBufferLength) Then

                        finalResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.backward)
                    Else


                        If (indexOfPrefix <= searchFieldBufferLength) Then

                            finalResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.forward)
                        Else


                            finalResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - searchFieldBufferLength, indexOfPrefix - searchFieldBufferLength + columnLength, BaseClasses.Utils.StringUtils.Direction.both)
                        End If
                    End If
                Else

                    If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                        Dim match As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
                        ' The end point moves to the first whitespace after the matched text, which
                        ' is the end of the matched word, or to the end of the text. The window
                        ' then ends there.
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfPrefix, 0), StringComparison.CurrentCultureIgnoreCase)
                        ' For "Mary Smithson Jones" with prefix "smith" and the separator match at
                        ' 4, the prefix is found at 5, so the search for the end starts at 10. The
                        ' first whitespace after it is at 13, which gives "Mary Smithson". Without
                        ' a later whitespace, the full length of the value is the end point.
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfPrefix + 1) Else endOfMatch = indexOfPrefix + 1
                        if (match.IsMatch(resultItem, endOfMatch)) then
                            indexOfPrefix = match.Match(resultItem, endOfMatch).Index
                        
                        Else
                            indexOfPrefix = resultItem.Length
                            
                        End If

                        If (indexOfPrefix > Len(resultItem)) Then

                            indexOfPrefix = Len(resultItem)
                        End If
                        ' A window that ends there and fits in columnLength starts at 0; otherwise
                        ' columnLength characters are taken backward from the end point.
                        If (indexOfPrefix <= columnLength) Then

                            finalResult = resultItem.Substring(0, indexOfPrefix)
                        Else

                            finalResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - columnLength, indexOfPrefix, BaseClasses.Utils.StringUtils.Direction.backward)
                        End If
                    End If
                End If
            End If
            ' The cut may have lost the match, and then the value is not suggested.
            Dim index As Integer = finalResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

            If (index < 0) Then
                Return validItem
            End If

            ' finally we crip at the new line if any
            Dim temp As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim pos As Integer = -1
            ' Only the line that holds the match is kept. The first newline after the match ends
            ' the suggestion, and the right-to-left search below finds the last newline before the
            ' match position and drops everything up to and including it.
            If temp.IsMatch(finalResult, index) Then
                pos = temp.Match(finalResult, index).Index
            End If
            If (pos > -1) Then

                finalResult = finalResult.Substring(0, pos)
            End If

            ' this code has been added since the multi line textbox accept the Enter key and due to this, in the designer ,when some text with the enter key is searched, the result shows some junk character
            Dim temp1 As Text.RegularExpressions.Regex = new Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim pos1 As Integer = -1
            If temp1.IsMatch(finalResult, index) Then
                pos1 = temp1.Match(finalResult, index).Index
            End If
            If (pos1 > -1) Then
            
                finalResult = finalResult.Substring(pos1 + temp1.Match(finalResult, index).Length)
            End If
            
            ' Duplicates, compared exactly, are not added again, so two records with the same last
            ' name give a single suggestion.
            If (Not String.IsNullOrEmpty(finalResult)) Then
                If (Not resultList.Contains(finalResult)) Then

                    resultList.Add(finalResult)
                    validItem = True
                End If
            End If


        End If
        Return validItem
    End Function


#End Region

#Region "Get Page Size"

    Protected Overridable Sub GetPageSize()
        If (Me.Pagination.PageSize.Text.Trim <> "") Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Handling New Records"

    ' This deals with inserting of the emtpy rows in the grid to add 
    ' new records. we add records to the datasource. The ones from
    ' the UIData and the new empty rows at [the start, end or user specified location specified]

    Protected Overridable Sub AddNewRecords()

        ' Puts rows for new records at the front of DataSource and their UI state at the front of
        ' UIData, in the same order, so index n of each list belongs to the same row. Unless
        ' ResetData is set, visible rows still flagged as new are rebuilt as records, with
        ' LastName parsed from the typed text, so unsaved entries survive a reload. Then
        ' AddNewRecord blank records are inserted ahead of them; for example, 2 requested blanks,
        ' one unsaved row and 5 fetched records give 8 entries: blank, blank, unsaved, then the 5.
        Dim newRecordList As New ArrayList
        Dim newUIDataList As New List(Of System.Collections.Hashtable)
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then

            Dim rptGrid As System.Web.UI.WebControls.Repeater
  
            rptGrid = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), System.Web.UI.WebControls.Repeater)

            
            ' Without the grid repeater the method ends here, before the requested blank rows are
            ' added and before AddNewRecord is reset.
            If (rptGrid Is Nothing) Then Exit Sub
            

            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In Me.GetRecordControls()

                If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
     
                    Dim rec As New ApplicationsRecord()

                        
                        If recCtl.LastName.Text <> "" Then
                            rec.Parse(recCtl.LastName.Text, BaseApplicationsTable.LastName)
                        End If

                    newUIDataList.Add(recCtl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        Dim index As Integer = 0
        
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New ApplicationsRecord())
            newUIDataList.Insert(0, New System.Collections.Hashtable())
        Next
        ' Reset so that the next load does not add the same blank rows again.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' DataSource must already be set here; LoadData assigns it before each call.
            Dim finalList As New ArrayList(Me.DataSource)

            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
        End If


        ' Add the existing UI data to this hash table
        If (newUIDataList.Count > 0) Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub
 
    ''' <summary>
    ''' Marks a row for deferred deletion by appending "[id]" to a comma-separated list such as
    ''' "[7],[12]". Rows not saved yet have nothing stored to delete and are ignored.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)

        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds += ","
        End If

        Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
    End Sub
 
    Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean

        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets make the substring test exact per id: with "[12]" in the list, a row with
        ' id 1 looks for "[1]" and is not matched.
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0

    End Function

    ''' <summary>
    ''' Pending deletions in the bracketed list form; carried across postbacks in view state, also
    ''' written to session, and cleared by SaveData.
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
 
#Region "Setting Properties of Columns"

    Public Overridable Sub SetLastNameLabel()
    End Sub
 
    Public Overridable Sub SetSortByLabel()
    End Sub
 
    Public Overridable Sub SetOrderSort()
          ' The value comes from the control, or else from session; the sort list itself has three
          ' fixed entries, so maxItems 500 does not limit it.
          Me.PopulateOrderSort(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
    End Sub

    ''' <summary>
    ''' Refills the last-name selector with its selected values, from the control or else from
    ''' session, and makes a click open Applications-QuickSelector.aspx as a popup. The popup URL
    ''' carries the target client id as plain text and, encrypted, the LastName index field,
    ''' "--ANY--" as the empty value, the localized "All" text and the popup redirect style; onClick
    ''' returns false, so the click itself does not post back.
    ''' </summary>
    Public Overridable Sub SetLastNameFilter()

        ' If in session, get stored value from there otherwise use default.
        Dim filterValue As String = Nothing
        Dim initialValueList As New ArrayList


        If Me.InSession(Me.LastNameFilter) Then
            filterValue = Me.GetFromSession(Me.LastNameFilter)

        End If

        If (Not filterValue Is Nothing) Then
            ' The session form ",Smith,Jones" splits into "", "Smith" and "Jones"; here the empty
            ' entry is kept and passed on with the rest to GetSelectedValueList.
            Dim filters() As String = filterValue.Split(","c)
            Dim filter As String
            For Each filter In filters
                initialValueList.Add(filter)
            Next
        End If

        Me.PopulateLastNameFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.LastNameFilter, initialValueList), 500)


        ' The URL passes through this control's ModifyRedirectUrl and then the page's, so
        ' expressions for either one are resolved before the query string is appended.
        Dim preSelectUrl As String = ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "", True)
        preSelectUrl = Page.ModifyRedirectUrl(preSelectUrl, "", True)
        preSelectUrl = preSelectUrl + "?Target=" + Me.LastNameFilter.ClientID + "&IndexField=" + Page.Encrypt("LastName", True) + "&EmptyValue=" + Page.Encrypt("--ANY--", True) + "&EmptyDisplayText=" + Page.Encrypt(Page.GetResourceValue("Txt:All"), True) + "&RedirectStyle=" + Page.Encrypt("Popup", True)
        Me.LastNameFilter.Attributes("onClick") = "initializePopupPage(this, '" + preSelectUrl + "', " + Convert.ToString(Me.LastNameFilter.AutoPostBack).ToLower() + ", event); return false;"
    End Sub

    ''' <summary>
    ''' Client-side prompt: on focus, a box that shows the Txt:SearchForEllipsis text is cleared and
    ''' given the normal style; on blur, an empty box gets the prompt and the hint style back.
    ''' Server code treats the prompt text as empty (see Control_Init and CreateWhereClause).
    ''' </summary>
    Public Overridable Sub SetSearchText()
        Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
        Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
    End Sub
#End Region
 
#Region "Populating Lookup and Sort Controls"

    ''' <summary>
    ''' Rebuilds the sort list from a please-select entry and LastName ascending and descending,
    ''' whose values "LastName Asc" and "LastName Desc" are parsed by
    ''' OrderSort_SelectedIndexChanged. Any error while selecting is ignored, and a selection that
    ''' is not one of these values is cleared.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
        '   Setup the sort control
        Me.OrderSort.Items.Clear()
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))


        Try

            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
        Catch ex As Exception
        End Try
        'Clear the selection if the selected value is not in the lookup
        If (Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing) Then
            Me.OrderSort.SelectedValue = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the selector with the selected last names, since the where clause from
    ''' CreateWhereClause_LastNameFilter matches exactly those, read in ascending order with at most
    ''' maxItems values. With nothing selected the query is skipped, and a single "All" item with
    ''' value "--ANY--" is added. Every item ends up selected.
    ''' </summary>
    Protected Overridable Sub PopulateLastNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

         ' Setup the LastNameFilter control.
         Dim lastNameFilterWhereClause As WhereClause = Me.CreateWhereClause_LastNameFilter()
 
         Me.LastNameFilter.Items.Clear()
 
         Dim lastNameFilterOrderBy As OrderBy = New OrderBy(false, false)
         lastNameFilterOrderBy.Add(BaseApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
         Dim lastNameFilterValues() As String = New String(-1) {}
         
         if (lastNameFilterWhereClause.RunQuery) Then
         
         lastNameFilterValues = BaseApplicationsTable.GetValues(BaseApplicationsTable.LastName, lastNameFilterWhereClause, lastNameFilterOrderBy, maxItems)
         
         End If
         
         ' Since we can have one item with multiple records, we need to remove the dups here.
         Dim selectedValueArrayList As New ArrayList
         For Each dataValue As String in lastNameFilterValues
            Dim itemValue As String
            ' Boolean values are kept raw and others use the column's display format; the text is
            ' trimmed and cut to 50 characters plus "...", so the full value stays only in the
            ' item's Value.
            If(BaseApplicationsTable.LastName.IsColumnValueTypeBoolean()) Then
                itemValue = dataValue
            Else
                itemValue = BaseApplicationsTable.LastName.Format(dataValue)
            End If
            If (IsNothing(itemValue)) Then
            itemValue = ""
            End If

            itemValue = itemValue.Trim
            If (itemValue.Length > 50) Then itemValue = itemValue.Substring(0, 50) + "..."
             ' When two values show the same text, for example two long names that share their
             ' first 50 characters, both items get " (ID value)" appended, with at most 38
             ' characters of the value, so they can be told apart.
             Dim foundLi As ListItem = Me.LastNameFilter.Items.FindByText(itemValue)
            If Not IsNothing(foundLi) Then 
                selectedValueArrayList.Add(itemValue)
                If Not String.IsNullOrEmpty(foundLi.Value) Then
                    foundLi.Text = itemValue + " (ID " + foundLi.Value.Substring(0, Math.Min(foundLi.Value.Length, 38)) + ")"
                End If
            End If
             Dim myli As ListItem = New ListItem(itemValue, dataValue)
            
             Me.LastNameFilter.Items.Add(myli)
            If selectedValueArrayList.Contains(itemValue) Then
                If Not String.IsNullOrEmpty(dataValue) Then
                    myli.Text = itemValue + " (ID " + dataValue.Substring(0, Math.Min(dataValue.Length, 38)) + ")"
                End If
            End If
         Next
 
         Try
 
         Catch ex As Exception
         End Try
        ' Matches the 50-character cut of the display text above.
        Me.LastNameFilter.SetFieldMaxLength(50)

        If (Me.LastNameFilter.Items.Count = 0) Then
            Me.LastNameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

        End If

        ' Set selected values as true
        For Each li As ListItem In Me.LastNameFilter.Items
            li.Selected = True

        Next
    End Sub

    ''' <summary>
    ''' Matches records whose LastName equals any selected value, from the control selection or the
    ''' session list; when none is selected, RunQuery is False and PopulateLastNameFilter skips the
    ''' query.
    ''' </summary>
    Public Overridable Function CreateWhereClause_LastNameFilter() As WhereClause
        Dim runQuery As Boolean = False
        Dim filterValues As String = Nothing
        Dim initialValueList As New ArrayList

        ' retrieving from the session the variable would hold the value in the db type
        ' for display this value would need to be formatted according to the criteria field display format

        If InSession(Me.LastNameFilter) Then
            filterValues = GetFromSession(Me.LastNameFilter)

        End If

        If (Not filterValues Is Nothing) Then
            Dim filters() As String = filterValues.Split(","c)
            Dim filter As String
            For Each filter In filters
                initialValueList.Add(filter)

            Next
        End If
        Dim selectedvalue As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.LastNameFilter, initialValueList)

        Dim whereClause As New WhereClause
        If (selectedvalue Is Nothing OrElse selectedvalue.Count = 0 ) Then
            whereClause.RunQuery = False

        Else
            For Each val As Object In selectedvalue

                whereClause.iOR(BaseApplicationsTable.LastName, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, CStr(val))
            Next
        End If

        Return whereClause
    End Function

#End Region
 
#Region "Control Events Handlers"

    ''' <summary>
    ''' Reloads and rebinds only when something asked for it: a page refresh, DataChanged from a
    ''' handler, or ResetData after a save, and only if no handler has set ErrorOnPage. The work
    ''' runs inside a transaction that is always ended in Finally, and a failure is shown as a
    ''' script alert instead of an error page.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Data Bind each of the records in the RecordRepeater

        Try
            DbUtils.StartTransaction
            ' Register the postback controls of the Grid so that the UpdatePanel is not triggered.
            Me.RegisterPostback()

            If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then


                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Writes the filter, sort and paging state to session so that Control_Init can restore it on a
    ''' later first request. Selected last names are joined with a leading comma, so Smith and Jones
    ''' become ",Smith,Jones", which is why every reader skips an empty first entry.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

        Dim fltValList As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.LastNameFilter, Nothing)
        Dim fltVals As String = ""
        If (fltValList IsNot Nothing) Then
        For Each fltVal As String In fltValList
            fltVals = fltVals + "," + fltVal
        Next fltVal
        End If
        Me.SaveToSession(Me.LastNameFilter, fltVals)

        Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If


        ' save detail controls (pagination, vertical/horizontal column, ...)
        Me.SaveToSession(Me, "Vertical_Columns", Me.VerticalColumns.ToString())

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
 
    End Sub 

    ''' <summary>
    ''' Runs on every Load so that the autocomplete web method sees the current filter and search
    ''' text. It uses the same comma-joined format under the "_Ajax" names and also stores the
    ''' page's path in AppRelativeVirtualPath, which the autocomplete where clause uses to build its
    ''' session key.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        'Save filter controls to values to session.
        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

        Dim fltValList As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.LastNameFilter, Nothing)
        Dim fltVals As String = ""
        If (fltValList IsNot Nothing) Then
        For Each fltVal As String In fltValList
            fltVals = fltVals + "," + fltVal
        Next fltVal
        End If
        
        Me.SaveToSession("LastNameFilter_Ajax", fltVals)
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)

        HttpContext.Current.Session.Item("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub
 
    ''' <summary>
    ''' Removes the saved state once DataBind has used it, so a later first visit starts from the
    ''' defaults or the URL unless the values are saved again.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
        Me.RemoveFromSession(Me.OrderSort)

        Me.RemoveFromSession(Me.LastNameFilter)

        Me.RemoveFromSession(Me.SearchText)

        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        Me.RemoveFromSession(Me, "Vertical_Columns")
        Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' Restores the state saved by SaveViewState. Sort order, page size, column count and pending
    ''' deletions are always restored. The page index is not restored for "Infinite Pagination", and
    ''' for "Infinite Pagination Mobile" it is forced to 0 unless the query string contains
    ''' "InfiIframe". The pagination type is read from the "_Summary" text box inside the Pagination
    ''' control.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CStr(ViewState("ApplicationsTableControl_OrderBy"))

        If (orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else

            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        Dim paginationControlObj As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim PaginationType As String = ""
        If (Not paginationControlObj Is Nothing) Then

            Dim summaryTextBoxObj As System.Web.UI.Control = paginationControlObj.FindControl("_Summary")
            If (Not summaryTextBoxObj Is Nothing) Then

                If (DirectCast(summaryTextBoxObj, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")) Then
                    PaginationType = "Infinite Pagination"
                End If

                If (DirectCast(summaryTextBoxObj, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                    PaginationType = "Infinite Pagination Mobile"
                End If

            End If
        End If

        ' For infinite Pagination we don't need to load page_Index from the View State NOr should we Save the page Index
        If (Not PaginationType.Equals("Infinite Pagination")) Then
            ' keeps track of the infinite pagination for tablet and desktop browsers
            ' When accessed directly and not in an iframe.

            If (Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso PaginationType.Equals("Infinite Pagination Mobile")) Then

                ViewState("Page_Index") = 0

            End If
            Dim pageIndexValue As String = CStr(ViewState("Page_Index"))

            If (Not pageIndexValue Is Nothing) Then
                Me.PageIndex = CInt(pageIndexValue)
            End If
        End If
        Dim pageSizeValue As String = CStr(ViewState("Page_Size"))

        If (Not pageSizeValue Is Nothing) Then
            Me.PageSize = CInt(pageSizeValue)
        End If

        Dim ViewModeSelected As String = CStr(ViewState("Vertical_Columns"))
        If (Not ViewModeSelected Is Nothing) Then
            Me.VerticalColumns = CInt(ViewModeSelected)
        End If

        Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))

    End Sub

    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
            ' The values are written into ViewState before the base call, so they are part of the
            ' state that the call returns.
            Me.ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
        Me.ViewState("Vertical_Columns") = Me.VerticalColumns
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds


        Return MyBase.SaveViewState()

    End Function
#End Region

#Region "Event Handlers"
 
    Public Overridable Sub SetExcelButton()
    
    End Sub

    Public Overridable Sub SetImportButton()
        ' onClick opens the import page, with its URL passed through Page.EncryptUrlParameter, in
        ' a 700 by 500 window centered on the screen: top is (availHeight - 500) / 2, for example
        ' 200 for an available height of 900. It returns false, so no postback occurs.
        Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Applications"
        Me.ImportButton.Attributes("onClick") = "window.open('" + Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) + "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    End Sub

    Public Overridable Sub SetNewButton()
        ' Builds the Add-Applications popup URL, passes it through both ModifyRedirectUrl
        ' versions, and adds the encrypted popup redirect style and the encrypted client id of
        ' ApplicationsTableControl_PostbackTracker as Target. onClick opens the URL with
        ' initializePopupPage2 and returns false. Any exception, such as a missing tracker
        ' control, leaves the button without this script.
        Try
            Dim PopupWindowPage As String = "../Applications/Add-Applications.aspx?TabVisible=False&SaveAndNewVisible=False"
            PopupWindowPage = ModifyRedirectUrl(PopupWindowPage, "", True)
            PopupWindowPage = Page.ModifyRedirectUrl(PopupWindowPage, "", True)
            PopupWindowPage += "&RedirectStyle=" + Page.Encrypt("Popup", True) + "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)

            Dim WindowRef As String = ""
            WindowRef = "initializePopupPage2(document.getElementById('" + BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID + "'), '" + PopupWindowPage + "', true, event);"

            Me.NewButton.Attributes("onClick") = WindowRef + "return false;"
        Catch ex As Exception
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
        ' The Filters button shows a checkmark when any last name is selected and the expand arrow
        ' otherwise.
        Dim btn As IThemeButtonWithArrow = DirectCast(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        btn.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

        If (MiscUtils.IsValueSelected(Me.LastNameFilter)) Then

            btn.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"

        End If 
    End Sub
 
    ''' <summary>
    ''' The paging handlers only change PageIndex or DisplayLastPage and set DataChanged, and
    ''' Control_PreRender does the reload; an error sets ErrorOnPage, which also stops that reload.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
        
        Me.PageIndex = 0

        Me.DataChanged = True 
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try

            Me.DisplayLastPage = True
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            ' No upper bound is checked here; if the new page is empty, LoadData falls back to the
            ' last page.
            Me.PageIndex += 1


            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            Me.DataChanged = True
            ' CurrentPage is one-based text, so "3" gives PageIndex 2; non-numeric text throws and
            ' is reported by the alert below.
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            If (Me.PageIndex > 0) Then
                Me.PageIndex -= 1

                Me.DataChanged = True
            End If

        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub
 
    ''' <summary>
    ''' Exports every matching record with the grid's filter and sort, not only the current page.
    ''' Above 10,000 records a CSV with only LastName is streamed; otherwise an Excel book with a
    ''' LastName column is built. Both read DataForExport in batches of the exporter's pageSize, and
    ''' a batch shorter than that, or Nothing, ends the loop by setting hasMore to True.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction

            ' Query the database given the join filter and the where clause
            Dim whereClause As WhereClause = CreateWhereClause()
            Dim orderBy As OrderBy = Nothing
            orderBy = Me.CreateOrderBy
            

            Dim hasMore As Boolean = False
            Dim pageData As Object = ""

            Dim count As Integer = 0

            Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()

            TotalRecords = BaseApplicationsTable.GetRecordCount(join,whereClause)

            If TotalRecords > 10000 Then
                ' The trailing Nothing entry is skipped by the column loop below.
                Dim exportColumns() As BaseClasses.Data.BaseColumn = {BaseApplicationsTable.LastName, Nothing} ' Only Export the last name field

                Dim exportToCsv As New ExportDataToCSV(ApplicationsTable.Instance, whereClause, orderBy,exportColumns)

                exportToCsv.StartExport(Me.Page.Response, True)
                Dim exportData As New DataForExport(ApplicationsTable.Instance, whereClause, orderBy, exportColumns,join)

                ' Export the detail data
                Do While hasMore = False
                    Dim columnList As ArrayList = exportData.GetRows(exportToCsv.pageSize)

                    If columnList Is Nothing Then
                        Exit Do
                    End If

                    count = columnList.Count

                    For Each exportRecord As BaseClasses.Data.BaseRecord In columnList
                        For Each column As BaseClasses.Data.BaseColumn In exportData.ColumnList
                            If column Is Nothing Then
                                Continue For
                            End If
                            If Not exportData.IncludeInExport(column) Then Continue For
                            pageData = exportRecord.GetValue(column).ToString()

                            exportToCsv.WriteColumnData(pageData, exportData.IsString(column))
                        Next column

                        exportToCsv.WriteNewRow()
                    Next exportRecord
                    ' A full batch means more rows may follow: with a pageSize of 1000 and 2500
                    ' rows, the batches are 1000, 1000 and 500, and the 500 ends the loop.
                    If count < exportToCsv.pageSize Then hasMore = True
                Loop
                exportToCsv.FinishExport(Me.Page.Response)
            Else
                Dim exportToExcel As New ExportDataToExcel(ApplicationsTable.Instance, whereClause, orderBy)
                ' Call CreateExcelBook to initialize a new Excel Book. 
                If Me.Page.Response Is Nothing Then
                    Return
                End If 

                exportToExcel.CreateExcelBook()

                Dim excelCol As Integer
                Dim cellWidth As Integer

                ' For each column to be exported, add a column to the Excel Book and populate the Excel Header.
                ' Export data gets the data from the database and parses it into an ArrayList 
                ' PageSize above helps it determine how many records at a time to get. exportData.GetRows(exportToExcel.pageSize)
                cellWidth = 0
                excelCol = 0
                Dim exportData As New DataForExport(ApplicationsTable.Instance, whereClause, orderBy, Nothing, join)


                ' Set the column widths on the Xls sheet is the value is populated in the Column attribute of the control
                ' If the values are present, then set them values as pixels * 45. 1 pixel is apprx 45.649 in Xls.

                exportData.ColumnList.Add(New ExcelColumn(BaseApplicationsTable.LastName, "Default"))
                ' The header pass gives each included column a sheet column with its width, type
                ' and display format, numbered in the same order as the row loop below.
                For Each excelColumn As ExcelColumn In exportData.ColumnList
                    cellWidth = exportToExcel.GetExcelCellWidth(excelColumn)

                    If Not exportData.IncludeInExport(excelColumn) Then Continue For
                    exportToExcel.AddColumnToExcelBook(excelCol, excelColumn.ToString(), exportToExcel.GetExcelDataType(excelColumn), cellWidth, exportToExcel.GetDisplayFormat(excelColumn))
                    excelCol += 1
                Next excelColumn
                ' Export the detail data
                Do While hasMore = False
                    Dim columnList As ArrayList = exportData.GetRows(exportToExcel.pageSize)

                    If columnList Is Nothing Then
                        Exit Do
                    End If

                    count = columnList.Count

                    For Each exportRecord As BaseClasses.Data.BaseRecord In columnList
                        exportToExcel.AddRowToExcelBook()
                        excelCol = 0

                        '   For every record in the dataSource add it to the excel..
                        
                        For Each excelColumn As ExcelColumn In exportData.ColumnList
                            If Not exportData.IncludeInExport(excelColumn) Then Continue For
                            Dim isForeignColumn as boolean = excelColumn.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(excelColumn.DisplayColumn)
                            ' Foreign key columns marked as display-as show the related record's
                            ' display value from GetDFKA, or the formatted raw value when that
                            ' returns Nothing.
                            If (isForeignColumn AndAlso excelColumn.DisplayColumn.IsApplyDisplayAs) Then
                                pageData = BaseApplicationsTable.GetDFKA(exportRecord.GetValue(excelColumn.DisplayColumn).toString(),excelColumn.DisplayColumn, Nothing)
                                If pageData Is Nothing Then
                                    pageData = exportRecord.Format(excelColumn.DisplayColumn)
                                End If
                            Else
                                pageData = exportToExcel.GetValueForExcelExport(excelColumn, exportRecord)

                            End If
                            exportToExcel.AddCellToExcelRow(excelCol, exportToExcel.GetExcelDataType(excelColumn), pageData, excelColumn.DisplayFormat)
                            excelCol += 1
                        Next excelColumn
                    Next exportRecord
                    If count < exportToExcel.pageSize Then hasMore = True
                Loop
                exportToExcel.SaveExcelBook(Me.Page.Response)
            End If
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction
        
            
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
 
    ''' <summary>
    ''' Opens the add page from the server side. It builds the same popup URL as SetNewButton, plus
    ''' the incoming RedirectStyle when there is one, sets ShouldSaveControlsToSession so the
    ''' current filters are kept, and opens the popup through a startup script. If building the URL
    ''' fails, the error is alerted and no popup is opened.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Dim shouldRedirect As Boolean = true
        Dim url As String = "../Applications/Add-Applications.aspx?TabVisible=False&SaveAndNewVisible=False"

        If Me.Page.Request("RedirectStyle")  <> "" Then
            url += "&RedirectStyle="
            url += Me.Page.Request("RedirectStyle")
        End If

        Dim newLink as String = ""
        Try
            DbUtils.StartTransaction

            url = ModifyRedirectUrl(url, "", True)
        url = Page.ModifyRedirectUrl(url, "", True)
 
        Catch ex As Exception
             Me.Page.RollBackTransaction(sender)
            shouldRedirect = false
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
        Finally
             DbUtils.EndTransaction
            
        End Try
         If shouldRedirect Then


            Me.Page.ShouldSaveControlsToSession = True
            url += "&RedirectStyle=" + Page.Encrypt("Popup", True) + "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)
            
            ' Replacing the ScriptManager.RegisterStartupScript for the open Window
            Dim WindowRef as String = ""
            ' JavaScriptStringEncode stops quotes or backslashes in the URL from ending the
            ' script's string literal.
            WindowRef = "initializePopupPage2(document.getElementById('" + BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID + "'), '" + HttpUtility.JavaScriptStringEncode(url) + "', true, event);"

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", WindowRef, true)
        
         End If
    End Sub
 
    ''' <summary>
    ''' Builds a PDF that lists LastName for every matching record, using the report layout file
    ''' next to the page and fetching pages of 5000. currRecordCnt is the page number passed to
    ''' GetRecords, so 12,000 matches are read as pages 0, 1 and 2 with 5000, 5000 and 2000 records,
    ''' after which the retrieved total reaches the count and the loop ends. The loop also ends when
    ''' a page comes back Nothing or RunQuery is False. The file is sent as the attachment
    ''' "Applications.pdf".
    ''' </summary>
    Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction

            Dim rpt As New ReportTools.ReportCreator.PDFReport
            rpt.SpecificReportFileName = Me.Page.Server.MapPath("Show-Applications-Gallery.PDFButton.report")

            ' Name of the report.


            rpt.Title = "Applications"
            ' Specify the columns to display.

            rpt.AddColumn(BaseApplicationsTable.LastName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${LastName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)


            Dim pageSize As Integer = 5000
            Dim totalRecordsRetrieved As Integer = 0
            rpt.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            rpt.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)


            ' Query the database given the join filter and the where clause
            Dim whereClause As WhereClause = CreateWhereClause()

            Dim orderBy As OrderBy = CreateOrderBy()

            Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()


            Dim currRecordCnt As Integer = 0
            Dim totalRecNo As Integer = BaseApplicationsTable.GetRecordCount(join,whereClause)
            Dim columnList As ColumnList = BaseApplicationsTable.GetColumnList()
            Dim origRecList() As ApplicationsRecord = Nothing

            ' Build the report.
            Do
                ' Get it in bits so we don't break the sql server.
                origRecList = BaseApplicationsTable.GetRecords(join,whereClause, orderBy, currRecordCnt, pageSize)
                If origRecList IsNot Nothing AndAlso origRecList.Length > 0 AndAlso whereClause.RunQuery Then

                    For Each _LbRec As ApplicationsRecord In origRecList
                        rpt.AddData("${LastName}", _LbRec.Format(BaseApplicationsTable.LastName), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                        rpt.WriteRow()
                    Next

                    currRecordCnt = currRecordCnt + 1
                    totalRecordsRetrieved = totalRecordsRetrieved + origRecList.Length
                End If

            Loop While origRecList IsNot Nothing AndAlso totalRecordsRetrieved < totalRecNo AndAlso whereClause.RunQuery
            rpt.Close()
            ' save it.
            BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, rpt.Title + ".pdf", rpt.ReportInByteArray, 0, True)
 
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub


    ''' <summary>
    ''' The same reset as ResetControl except that PageIndex is left as it is; DataChanged makes
    ''' Control_PreRender reload with the cleared filters.
    ''' </summary>
    Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            Me.LastNameFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
            End If

            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            ' The search happens in the reload: CreateWhereClause reads SearchText when
            ' Control_PreRender calls LoadData.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub
 
    ''' <summary>
    ''' Same batched build as PDFButton_Click, into a Word report that is saved with rpt.save() and
    ''' sent as "Applications.doc".
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction

            Dim rpt As New ReportTools.ReportCreator.WordReport
            rpt.SpecificReportFileName = Me.Page.Server.MapPath("Show-Applications-Gallery.WordButton.word")

            rpt.Title = "Applications"
            rpt.AddColumn(BaseApplicationsTable.LastName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${LastName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            ' Query the database given the join filter and the where clause
            Dim whereClause As WhereClause = CreateWhereClause()

            Dim orderBy As OrderBy = CreateOrderBy()

            Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()


            Dim pageSize As Integer = 5000
            Dim currRecordCnt As Integer = 0
            Dim totalRecordsRetrieved As Integer = 0
            Dim totalRecNo As Integer = BaseApplicationsTable.GetRecordCount(join,whereClause)
            rpt.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            rpt.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

            Dim columnList As ColumnList = BaseApplicationsTable.GetColumnList()
            Dim origRecList() As ApplicationsRecord = Nothing
            ' Build the report.


            Do
                ' Get it in bits so we don't break the sql server.
                origRecList = BaseApplicationsTable.GetRecords(join,whereClause, orderBy, currRecordCnt, pageSize)

                If origRecList IsNot Nothing AndAlso origRecList.Length > 0 AndAlso whereClause.RunQuery Then

                    For Each _LbRec As ApplicationsRecord In origRecList
                        rpt.AddData("${LastName}", _LbRec.Format(BaseApplicationsTable.LastName), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                        rpt.WriteRow()
                    Next

                    currRecordCnt = currRecordCnt + 1
                    totalRecordsRetrieved = totalRecordsRetrieved + origRecList.Length
                End If

            Loop While origRecList IsNot Nothing AndAlso totalRecordsRetrieved < totalRecNo AndAlso whereClause.RunQuery

            ' save it.
            rpt.save()

            BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, rpt.Title + ".doc", rpt.ReportInByteArray, 0, True)
 
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    Public Overridable Sub ActionsButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    Public Overridable Sub FiltersButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
 
#End Region

#Region "Event Handler Delegates (AutoPostBack)"
 
    ''' <summary>
    ''' Turns the dropdown value into CurrentSortOrder. "LastName Asc" is upper-cased to "LASTNAME
    ''' ASC"; its last word "ASC" sets the direction and is removed, which leaves "LASTNAME". That
    ''' is replaced by the InternalName of the column whose upper-cased Name equals it. When the
    ''' column is found, the existing sort is reset and one new item is added, so only one sort
    ''' column is kept; a GeoOrderBy is first replaced by a plain OrderBy.
    ''' </summary>
    Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Dim OrderSortSelectedValue As String = Me.OrderSort.SelectedValue.ToUpper
         Dim selectValuesTemp as string()
         selectValuesTemp = Split(OrderSortSelectedValue, " ")

         if (OrderSortSelectedValue <> "") THEN
             OrderSortSelectedValue = OrderSortSelectedValue.Replace(selectValuesTemp(selectValuesTemp.Length - 1), "").TrimEnd()

                    Dim col As BaseClasses.Data.BaseColumn
                    For Each col In BaseApplicationsTable.GetColumns()
                        If col.Name.ToUpper() = OrderSortSelectedValue Then
                            OrderSortSelectedValue = col.InternalName.ToString()
                        End If
                    Next

         END IF

        Dim item As BaseClasses.Data.OrderByItem = Me.CurrentSortOrder.Find(BaseApplicationsTable.GetColumnByName(OrderSortSelectedValue))

        If item Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
            If (BaseApplicationsTable.GetColumnByName(OrderSortSelectedValue) IsNot Nothing) Then Me.CurrentSortOrder.Reset()

            If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If

            If OrderSortSelectedValue <> "--PLEASE_SELECT--" AndAlso BaseApplicationsTable.GetColumnByName(OrderSortSelectedValue) IsNot Nothing Then
                If (selectValuesTemp(selectValuesTemp.Length - 1).Contains("ASC")) THEN
                    Me.CurrentSortOrder.Add(BaseApplicationsTable.GetColumnByName(OrderSortSelectedValue), BaseClasses.Data.OrderByItem.OrderDir.Asc)
                Elseif(selectValuesTemp(selectValuesTemp.Length - 1).Contains("DESC")) THEN
                    Me.CurrentSortOrder.Add(BaseApplicationsTable.GetColumnByName(OrderSortSelectedValue), BaseClasses.Data.OrderByItem.OrderDir.Desc)
                End If
         End If

        End If

        Me.DataChanged = True

    End Sub

    Protected Overridable Sub LastNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)


        ' Only flags a reload; CreateWhereClause reads the new selection.
        Me.DataChanged = True

    End Sub
           
          

#End Region

#Region "Order By"


    ''' <summary>
    ''' -1 means not counted yet; LoadData sets it to 0 for an empty result.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Private _VerticalColumns As Integer
    ''' <summary>
    ''' -1 means not computed yet; BindPaginationControls keeps Last and Next enabled while it is
    ''' negative.
    ''' </summary>
    Protected _TotalPages As Integer = -1
    ''' <summary>
    ''' Set by the last-page button; makes LoadData compute and show the final page.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing


    ' Adding Public Variables and Properties (no need to be saved in View State).
    Public Property TotalRecords() As Integer
        Get
            ' Counted on first access with the current join and where clause.
            If (Me._TotalRecords < 0) Then
                Me._TotalRecords = BaseApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(value As Integer)

            ' Also sets TotalPages: 45 records with PageSize 10 and 3 columns give Ceiling(45 /
            ' 30) = 2; with a PageSize of 0 or less, TotalPages is left unchanged.
            If (Me.PageSize > 0) Then Me.TotalPages = CInt(Math.Ceiling(value / (Me.PageSize * VerticalColumns)))
            Me._TotalRecords = value
        End Set
    End Property

    Public Property VerticalColumns() As Integer
        Get
            Return Me._VerticalColumns
        End Get
        Set(val As Integer)
            Me._VerticalColumns = val
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            If (Me._TotalPages < 0) Then
                ' Computed from TotalRecords on first use, dividing by PageSize * VerticalColumns
                ' like the TotalRecords setter.
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / (Me.PageSize * VerticalColumns)))
            End If
            Return Me._TotalPages
        End Get
        Set(value As Integer)

            Me._TotalPages = value
        End Set
    End Property

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property

    ' Return the Current Sort Colums for the Grids.
    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(value As BaseClasses.Data.OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the base _DataSource field; the getter casts it back to ApplicationsRecord().
    ''' </summary>
    Public Property DataSource() As ApplicationsRecord()
        Get
            Return DirectCast(Me._DataSource, ApplicationsRecord())
        End Get
        Set(ByVal value() As ApplicationsRecord)
            Me._DataSource = value
        End Set
    End Property





#End Region  

#Region "Helper Properties"
 
    Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
        Get
            ' Each helper property searches the control tree by ID on every access and casts the
            ' result to the expected type, so repeated use repeats the search.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property


    Public ReadOnly Property FilterButton() As IThemeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property LastNameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property

    Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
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

    Public ReadOnly Property Pagination() As IInfinitePagination
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IInfinitePagination)
        End Get
    End Property

    Public ReadOnly Property PDFButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), System.Web.UI.WebControls.ImageButton)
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

    Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
 
#End Region 
  
#Region "Helper Functions"
 
    ''' <summary>
    ''' Both ModifyRedirectUrl overloads hand URL expression evaluation to the page, with this
    ''' control as the context.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
 
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' The URL is evaluated only if AreAnyUrlParametersForMe finds parameters for this control,
        ' and then the selected row's record supplies the values. GetSelectedRecordControl as
        ' defined here returns Nothing, so such a URL that contains "{" raises the NoRecSelected
        ' error.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim currentRecordControl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
            If (currentRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0) Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As ApplicationsRecord = Nothing
            If (currentRecordControl IsNot Nothing) Then
                rec = currentRecordControl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim currentRecordControl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
            If (currentRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0) Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As ApplicationsRecord = Nothing
            If (currentRecordControl IsNot Nothing) Then
                rec = currentRecordControl.GetRecord()
            End If
            ' When includeSession is False, the record-based overload is called with False as its
            ' last argument.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Hook that returns the selected row; it returns Nothing here, so URL expressions that need a
    ''' record require an override.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As ApplicationsTableControlRow 
    
        Return Nothing

    End Function

    Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow() 
    
        Return DirectCast(New ArrayList().ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())

    End Function

    ''' <summary>
    ''' Deletes the selected rows and throws NoRecSelected when there are none. Deferred deletion
    ''' records saved rows in DeletedRecordIds and hides every selected row, leaving the delete to
    ''' SaveData; immediate deletion deletes each row and flags a full reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()

        If (recList.Length = 0) Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If

        Dim recCtl As ApplicationsTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                
                End If
                recCtl.Visible = False

            Else
                
                recCtl.Delete()
                
                ' Setting the DataChanged to True to result in the page being refreshed with the
                ' latest data from the database. This is necessary for cases when the 
                ' deleted record may appear again in the list if its sort order
                ' was on a non-unique field, and the sibling records which
                ' remain were previously located on a subsequent page.
                Me.DataChanged = True
                Me.ResetData = True
            
            End If
        Next
    End Sub
 
    Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
        ' Collects every control with the ID ApplicationsTableControlRow anywhere under this
        ' control, across all rows and cells, in tree order; a control with that ID but of another
        ' type makes the conversion fail.
        Dim recCtlArray() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
        Dim recList As New List(Of ApplicationsTableControlRow)

        Dim recCtl As ApplicationsTableControlRow
        For Each recCtl In recCtlArray
            recList.Add(recCtl)
        Next

        Return recList.ToArray()

    End Function

    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Typed access to the hosting page; DirectCast throws if the page is not a
            ' BaseApplicationPage.
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

    
#End Region

End Namespace
