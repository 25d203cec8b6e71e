#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region


Namespace Controls.Show_JobOpenings

''' <summary>
''' Adds to BaseApplicationTableControl a DataSource typed as an ApplicationsRecord array, plus
''' paging, sorting, deferred deletion and export for the applications grid.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

#Region "Section 2: You may safely modify the code in this section.  It will not be regenerated."

    ''' <summary>
    ''' Exposes EvaluateFormula as the data layer's EvaluateFormulaDelegate; AddressOf binds to
    ''' whichever EvaluateFormula overload matches that delegate's signature.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

    ''' <summary>
    ''' Runs before view state is loaded. Values restored here from session act as defaults, and
    ''' LoadViewState later replaces them on a postback.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Setup the filter and search events.

        If (Not Me.Page.IsPostBack) Then
            Dim orderName As String = ""


            ' The dropdown's last selection is restored only on the first request, because on
            ' postbacks the dropdown keeps its own posted state.
            If (Me.InSession(Me.OrderSort1)) Then
                orderName = Me.GetFromSession(Me.OrderSort1)
            End If

            ' The search prompt text, whether literal or localized, is not a real sort choice, so
            ' it is cleared rather than added as a list item.
            If (BaseClasses.Utils.StringUtils.InvariantEquals(orderName, "Search for", True) _
                Or BaseClasses.Utils.StringUtils.InvariantEquals(orderName, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                orderName = String.Empty
            End If

            ' A temporary item is added so that SelectedValue can be set before PopulateOrderSort1
            ' rebuilds the full list during DataBind.
            If orderName <> "" Then
                Me.OrderSort1.Items.Add(New ListItem(orderName, orderName))
                Me.OrderSort1.SelectedValue = orderName
            End If


        End If


        ' Control Initializations.
        ' Initialize the table's current sort order.
        If Me.InSession(Me, "Order_By") Then
            ' The sort order is stored in session as XML by SaveControlsToSession and read back
            ' here.
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            ' Used when no saved order exists, for example on first entry to the page.
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)


        End If

        ' Setup default pagination settings.

        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' The session values are strings, so CInt throws if one is not numeric. The defaults give
        ' 10 rows per page, starting at page 0.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    ''' <summary>
    ''' Handlers added with AddHandler do not persist between requests, so they are attached on
    ''' every Load. Load runs before postback events are raised, so the click that caused the
    ''' postback still reaches its handler.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load

        ' Setup the pagination events.
        SaveControlsToSession_Ajax()

        ' Each pagination handler only changes PageIndex, DisplayLastPage or PageSize and sets
        ' DataChanged; the actual reload happens in Control_PreRender.
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        ' Setup the button events.

        Dim confirmMsg As String = ""
        confirmMsg = ""


        AddHandler ExcelButton.Click, AddressOf ExcelButton_Click

        AddHandler ImportButton.Click, AddressOf ImportButton_Click

        AddHandler NewButton.Click, AddressOf NewButton_Click

        AddHandler PDFButton.Click, AddressOf PDFButton_Click

        AddHandler WordButton.Click, AddressOf WordButton_Click

        ' Setup button handlers for each of the ThemeButton web user controls

        AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click

        ' Actions1Button and Filters1Button are theme user controls, so the handler goes on their
        ' inner Button and not on the wrapper.
        AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click

        ' Setup the filter and search events.

        AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Fills DataSource with one page of records, moves PageIndex to the last page when asked or
    ''' when the requested page is empty, and then adds unsaved new rows in front. Every failure is
    ''' rethrown as a plain Exception, and Control_PreRender reports it as an alert.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try

            Dim join As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()


            Dim wc As BaseClasses.Data.WhereClause = CreateWhereClause()
            If wc IsNot Nothing Then
                ' When CreateWhereClause finds no parent job opening it sets RunQuery to False.
                ' The grid is then emptied without a database call, and both totals are set to 0
                ' so the next, last and page buttons are disabled.
                If Not wc.RunQuery Then
                    Dim recList As New ArrayList(0)

                    Me.DataSource = DirectCast(recList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If
            End If

            ' Get the sort order.
            Dim sortOrder As BaseClasses.Data.OrderBy = CreateOrderBy()

            ' Called before the page math below so that a subclass can read a page size entered in
            ' the pagination control.
            Me.GetPageSize()

            ' Get the total number of records to be displayed.

            If Me.DisplayLastPage Then
                ' Uses the cached record count when one exists; otherwise it counts with a freshly
                ' built filter.
                Dim totalCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                ' For example, 23 records with a page size of 10 gives Ceiling(2.3) = 3 pages, so
                ' PageIndex becomes 2. With 0 records, pages is 0, PageIndex becomes -1, and the
                ' check below raises it back to 0.
                Dim pages As Integer = CInt(Math.Ceiling(CDbl(totalCount) / CDbl(Me.PageSize)))
                Me.PageIndex = pages - 1

            End If

            ' Make sure PageIndex is not negative.
            If Me.PageIndex < 0 Then Me.PageIndex = 0
            ' Stops a page size of 0 or less from reaching GetRecords and the page-count division.
            If Me.PageSize < 1 Then Me.PageSize = 1

            ' AddNewRecord is the number of blank rows requested. In that case the grid rebuilds
            ' from the row controls instead of the database, so edits the user has not saved are
            ' kept.
            If AddNewRecord > 0 Then
                ' Some records have been added to the UI. Move them to 
                ' the data source before reloading the data from the database.

                Dim addedRecordList As New ArrayList()

                ' Only rows that already existed are collected here. New rows are rebuilt from
                ' their text boxes by AddNewRecords, which also prepends the requested blank
                ' records.
                For Each rc As ApplicationsTableControlRow In Me.GetRecordControls()
                    If Not rc.IsNewRecord Then
                        ' GetUIData copies the on-screen values onto the record, and
                        ' PreservedUIData is stored in UIData at the same index, so that DataBind
                        ' can hand both back to the same row.
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        addedRecordList.Add(rc.DataSource)
                        Me.UIData.Add(rc.PreservedUIData())
                    End If
                Next

                Me.DataSource = DirectCast(addedRecordList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), Business.ApplicationsRecord())

            Else
                ' Get the records from the database.
                Me.DataSource = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
            End If

            ' An empty page, for instance after deleting the last rows or clicking next past the
            ' end, switches to the last page and loads again. The recursion happens at most once,
            ' because the second call has DisplayLastPage set.
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso (Not DisplayLastPage) Then
                DisplayLastPage = True
                LoadData()
                Exit Sub
            End If

            ' Add any controls to the user interface that have not been displayed.
            Me.AddNewRecords()

        Catch ex As Exception
            ' The inner exception's message is appended so that the alert shows the database error
            ' and not only the outer wrapper text.
            Dim exceptionMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                exceptionMessage &= " InnerException: " & ex.InnerException.Message
            End If

            ' The new exception carries ex.InnerException as its inner exception, not ex itself,
            ' so ex's own stack trace is not kept.
            Throw New Exception(exceptionMessage, ex.InnerException)

        End Try
    End Sub



    ''' <summary>
    ''' selectedColumnsList is created empty, so the static ApplicationsTable.GetRecords path is
    ''' taken as written; the GetRecordList path below is reached only when columns are added to the
    ''' list.
    ''' </summary>
    Public Overridable Overloads Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.ApplicationsRecord()

        Dim selectedColumnsList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

        ' If we are getting all the table's columns, then use the GetRecords
        ' optimized stored procedure.  Otherwise, call GetRecordList.
        If selectedColumnsList.Count = 0 Then _
            Return JobApplicationSystem.Business.ApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)

        Dim tbl As New JobApplicationSystem.Business.ApplicationsTable

        tbl.SelectedColumns.Clear()
        tbl.SelectedColumns.AddRange(selectedColumnsList)

        ' Turning off foreign-key expansion keeps the ORDER BY on the listed columns only.
        orderBy.ExpandForeignKeyColums = False
        Dim recList As ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

        Return DirectCast(recList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
    End Function

    ''' <summary>
    ''' Counts the records matching the join and where clause, following the same column-list choice
    ''' as GetRecords so that the count and the pages agree.
    ''' </summary>
    Public Overridable Overloads Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer

        Dim selectedColumnsList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

        ' If we are getting all the table's columns, then use the GetRecordCount
        ' optimized stored procedure.  Otherwise, call GetRecordList.
        If selectedColumnsList.Count = 0 Then _
            Return JobApplicationSystem.Business.ApplicationsTable.GetRecordCount(join, where)

        Dim tbl As New JobApplicationSystem.Business.ApplicationsTable

        tbl.SelectedColumns.Clear()
        tbl.SelectedColumns.AddRange(selectedColumnsList)


        Return CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
    End Function

    ''' <summary>
    ''' Binds the repeater rows to DataSource and then sets up the sort list and the buttons. It
    ''' returns early when DataSource is Nothing, for example when LoadData was skipped.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' ** 
        ' ** Place any logic to modify the table before it is shown here.
        ' ** 

        MyBase.DataBind()

        ' The session copy of the filter, sort and page state has now been used, so it is removed;
        ' otherwise an old state would be restored the next time the page is opened.
        Me.ClearControlsFromSession()
        If Me.DataSource Is Nothing Then Exit Sub
        ' Bind the data to the table row controls and any other child list controls.

        Me.BindPaginationControls()

        ' Iterate through the row control and HTML element annotation controls for each of the page's rows,
        ' binding each them to their respective data.

        Dim i As Integer = 0

        ' Without the repeater in the markup there are no rows to bind, so the button setup below
        ' is skipped as well.
        Dim ctl As Control = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater")
        If ctl Is Nothing Then Return
        Dim rep As Repeater = CType(ctl, Repeater)

        rep.DataSource = Me.DataSource
        rep.DataBind()

        i = 0
        For Each repItem As RepeaterItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
            ' Repeater items and DataSource share the same order, so the record at index i goes to
            ' row i, and UIData(i) holds that row's preserved input when a previous rebuild kept
            ' it.
            recControl.DataSource = Me.DataSource(i)
            If Me.UIData.Count > i Then recControl.PreviousUIData = Me.UIData(i)
            recControl.DataBind()
            ' Rows whose id is in DeletedRecordIds stay hidden until SaveData deletes them, which
            ' makes deletion look immediate while it is still deferred.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            i += 1
        Next


        ' Load data for each record and table UI control.
        ' Ordering is important because child controls get 
        ' their parent ids from their parent UI controls.


        Me.SetOrderSort1()

        ' The order of the calls below matters only where one control reads values that an earlier
        ' one set.
        Me.SetSortByLabel1()

        Me.SetExcelButton()

        Me.SetImportButton()

        Me.SetNewButton()

        Me.SetPDFButton()

        Me.SetWordButton()

        ' Setup buttons
        Me.SetActions1Button()

        Me.SetFilters1Button()

        Me.SetFormulaControls()

        Me.SetFilters1Button()

    End Sub

    ''' <summary>
    ''' Empty here. DataBind calls it after the buttons are set so that a subclass can fill controls
    ''' that show formula results.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()

    End Sub




    ''' <summary>
    ''' Registers the three export buttons with the page as postback triggers. Their handlers write
    ''' a file straight into Page.Response.
    ''' </summary>
    Public Overridable Sub RegisterPostback()


        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"))
        Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"))
    End Sub




    ''' <summary>
    ''' Loads the caller's variables into the evaluator, points it at the record and this control,
    ''' and evaluates the formula. Nothing becomes an empty string. A format is applied only when
    ''' the formula has no Format( call of its own, so a value is never formatted twice.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' The evaluator may be one passed in by the caller, so earlier variables are cleared first
        ' to stop them leaking into this evaluation.
        e.Variables.Clear()

        If (variables IsNot Nothing) Then
            For Each var As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                e.Variables.Add(var.Key, var.Value)
            Next
        End If


        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        Dim value As Object = e.Evaluate(formula)

        If value Is Nothing Then Return ""
        If (Not String.IsNullOrEmpty(format)) Then
            ' For example, the formula "Price" with format "c" is formatted by
            ' BaseFormulaUtilsGEN.Format, while "Format(Price, 'c')" is returned as evaluated.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If

        Return value.ToString()
    End Function

    ''' <summary>
    ''' This and the shorter overloads below forward to the full version, defaulting includeDS to
    ''' True and format, variables and evaluator to Nothing where they are not given.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula _
            (formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula _
            (formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula _
            (formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula _
            (formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula _
            (formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function



    ''' <summary>
    ''' Clears the sort dropdown and returns the table to page 0. The sort order is rebuilt from
    ''' session when a saved copy exists, otherwise a new default OrderBy is used.
    ''' </summary>
    Public Overridable Sub ResetControl()

        Me.OrderSort1.ClearSelection()

        Me.CurrentSortOrder.Reset()
        If (Me.InSession(Me, "Order_By")) Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        Me.PageIndex = 0

    End Sub

    ''' <summary>
    ''' Moves back to the first page without touching the sort or the filters, for use after the
    ''' result set changes.
    ''' </summary>
    Public Overridable Sub ResetPageControl()


        Me.PageIndex = 0


    End Sub


    ''' <summary>
    ''' Sets the page-number text and the enabled state of each navigation button. A _TotalPages
    ''' value of -1 means the total has not been counted yet, so next and last stay enabled; 0 means
    ''' there is nothing to page through.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for ApplicationsTableControl pagination.

        If BaseClasses.Utils.DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
            ' The page number shown is one-based, so PageIndex 0 appears as 1. An empty page shows
            ' 0, and Pagination_PageSizeButton_Click turns that into PageIndex -1, which LoadData
            ' raises to 0.
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

        If _TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf _TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' For example, with 3 pages the next and last buttons are disabled only on PageIndex
            ' 2.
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

    ''' <summary>
    ''' Writes the rows to the database: rows marked in DeletedRecordIds are deleted, visible rows
    ''' are saved, and hidden rows that are not marked for deletion are skipped.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Save the data from the page into the database.

        For Each recCtl As ApplicationsTableControlRow In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If

        Next


        ' Reset the data source to pick up any new or modified records.
        Me.DataChanged = True
        ' Together with DataChanged this makes Control_PreRender reload from the database, and
        ' ResetData stops AddNewRecords from rebuilding rows out of the old text boxes.
        Me.ResetData = True


        For Each recCtl As ApplicationsTableControlRow In Me.GetRecordControls()
            ' Every row now exists in the database, so none should be treated as new on the next
            ' rebuild.
            recCtl.IsNewRecord = False
        Next

        ' The pending deletions have been carried out, so the list is cleared before it is saved
        ' to view state again.
        Me.DeletedRecordIds = Nothing


    End Sub

    ''' <summary>
    ''' Returns an empty compound filter, so no joins are added; LoadData, the count and the exports
    ''' all take their join from here.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
        Dim join As New BaseClasses.Data.CompoundFilter()

        Return join
    End Function

    ''' <summary>
    ''' The sort order chosen through OrderSort1 or restored from state is used as is.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Filters applications to the JobOpeningID of the record shown by the JobOpeningsRecordControl
    ''' found anywhere on the page. If that control, its record, the record's creation or its ID0 is
    ''' missing, RunQuery is set to False so callers show no rows instead of every application.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause


        ' Clears any inner filter left on the shared table instance by an earlier query, so that
        ' it does not combine with this where clause.
        Business.ApplicationsTable.Instance.InnerFilter = Nothing
        Dim wc As New BaseClasses.Data.WhereClause()


        Dim setFilter As Boolean = False
        Dim isFrom_Show_JobOpenings As Boolean = False
        Dim keyValue As BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue()
        ' The search runs from the page root, because the parent record control is a sibling of
        ' this table and not a child.
        Dim FromRecordControl As JobOpeningsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "JobOpeningsRecordControl"), JobOpeningsRecordControl)
        If Not IsNothing(FromRecordControl) AndAlso Not IsNothing(FromRecordControl.GetRecord()) AndAlso FromRecordControl.GetRecord().IsCreated AndAlso Not IsNothing(CType(FromRecordControl.GetRecord(), JobApplicationSystem.Business.JobOpeningsRecord).ID0) Then
            '  Add filter 
            wc.iAND(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, CType(FromRecordControl.GetRecord(), JobApplicationSystem.Business.JobOpeningsRecord).ID0.ToString())
            keyValue.AddElement(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID.InternalName, CType(FromRecordControl.GetRecord(), JobApplicationSystem.Business.JobOpeningsRecord).ID0.ToString())

        Else
            ' if value is nothing, do not run the query 
            wc.RunQuery = False
            ' Returned before the session key below is written, so the session keeps whatever key
            ' an earlier request stored.
            Return wc
        End If
        ' The parent key is saved as XML so the overload below can rebuild the same filter on a
        ' request that does not have the parent control, for example one served for type-ahead
        ' suggestions.
        HttpContext.Current.Session("ApplicationsTableControlWhereClause") = keyValue.ToXmlString()
        Return wc
    End Function

    ''' <summary>
    ''' Rebuilds the JobOpeningID filter from the key that the parameterless CreateWhereClause
    ''' stored in session. If no key is stored, or it has no JobOpeningID column, the where clause
    ''' is returned with no condition and RunQuery left as it was. The search arguments are not read
    ''' here.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause


        Business.ApplicationsTable.Instance.InnerFilter = Nothing
        Dim wc As New BaseClasses.Data.WhereClause()



        ' Create a where clause for the filter ApplicationsTableControl_ShowJobOpenings.

        Dim setFilter As Boolean = False
        Dim isFrom_Show_JobOpenings As Boolean = False
        Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        Dim whereClauseApplicationsTableControl As String = DirectCast(HttpContext.Current.Session("ApplicationsTableControlWhereClause"), String)
        If Not whereClauseApplicationsTableControl Is Nothing AndAlso BaseClasses.Data.KeyValue.IsXmlKey(whereClauseApplicationsTableControl) Then
            Dim keyValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(whereClauseApplicationsTableControl)
            If Not IsNothing(keyValue) AndAlso keyValue.ContainsColumn(Business.ApplicationsTable.JobOpeningID) Then
                '  Add filter 
                wc.iAND(Business.ApplicationsTable.JobOpeningID, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, keyValue.GetColumnValue(Business.ApplicationsTable.JobOpeningID).ToString())
            End If
        End If



        Return wc
    End Function

    ''' <summary>
    ''' Shorthand for the overload below with stripHTML set to False.
    ''' </summary>
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
        Return FormatSuggestions _
            (prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Decides whether resultItem matches prefixText under the autoTypeAheadSearch mode, cuts a
    ''' piece of it no longer than about columnLength around the match as chosen by
    ''' AutoTypeAheadDisplayFoundText, trims it to the line that holds the match, and adds it to
    ''' resultList if it is not already there. It returns True only when something was added.
    ''' </summary>
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean

        If stripHTML Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' Both strings are upper-cased with the current culture, so the first match is found
        ' without regard to case; charLocation is -1 when there is no match. For example, "North
        ' Main" with prefix "ma" gives 6.
        Dim charLocation As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim resultString As String = ""
        Dim isStartingWithMatch As Boolean = False
        Dim itemAdded As Boolean = False


        ' In word-start mode a match in the middle of a word does not count. The separator pattern
        ' followed by the prefix finds a match that starts a new word, and charLocation moves to
        ' that match.
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And charLocation <> 0 Then
            ' AutoTypeAheadWordSeparators is joined into a regular expression as given and read
            ' as pattern syntax. prefixText is escaped, so it is matched as literal text.
            Dim REstartingWithSearchText As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            ' Continuing the example, with separator " " the pattern " ma" matches "North Main" at
            ' index 5, the space before the word.
            If REstartingWithSearchText.IsMatch(resultItem) Then
                charLocation = REstartingWithSearchText.Match(resultItem).Index
                isStartingWithMatch = True
            End If

            ' When the found position is not a space, the separator matched inside a word, so
            ' "\S*" pulls the start back to the beginning of the whole word that holds the
            ' separator.
            If charLocation >= 0 AndAlso resultItem.Chars(charLocation).ToString() <> " " Then
                REstartingWithSearchText = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If REstartingWithSearchText.IsMatch(resultItem) Then
                    charLocation = REstartingWithSearchText.Match(resultItem).Index
                    isStartingWithMatch = True
                End If

            End If

        End If

        ' Goes on only for a match at the very start, a confirmed word-start match, or in anywhere
        ' mode. A word-start search with no match at a word boundary ends here and returns False.
        If charLocation = 0 Or isStartingWithMatch Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

            ' The display is cut starting from the match: up to columnLength characters from the
            ' start of the matched word, ending on whole words.
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                Dim REcharsBeforeMatch As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' In anywhere mode the start is moved back to the beginning of the word that holds
                ' the match, so that a word is not cut in half.
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso REcharsBeforeMatch.IsMatch(resultItem) Then
                    charLocation = REcharsBeforeMatch.Match(resultItem).Index
                    isStartingWithMatch = True
                End If
                ' For example, a 30-character item matched at 5 with columnLength 40 leaves 25
                ' characters, which fit, so Substring(5) is used as it is.
                If (Len(resultItem) - charLocation) <= columnLength Then
                    If charLocation = 0 Then
                        resultString = resultItem
                    Else
                        resultString = resultItem.Substring(charLocation)
                    End If
                Else
                    resultString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, charLocation, charLocation + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                ' CInt rounds half to even, so a columnLength of 20 gives 10 and a columnLength of
                ' 15 gives 8.
                Dim halfColumn As Integer = CInt((columnLength / 2))
                ' A short item is shown whole. Otherwise the window sits at the end when the match
                ' is near the end, at the start when the match is within the first half-column,
                ' and centred on the match in all other cases.
                If Len(resultItem) <= columnLength Then
                    resultString = resultItem
                ElseIf charLocation + Len(prefixText) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - charLocation) < halfColumn Then
                    resultString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf charLocation <= halfColumn Then
                    resultString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                Else
                    ' For example, with columnLength 20 and a match at 50, the window runs from 40
                    ' to 60, widened or narrowed to whole words on both sides.
                    resultString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, charLocation - halfColumn, charLocation - halfColumn + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' Moves the cut point to the first whitespace after the matched text, or to the end
                ' of the item, and shows up to columnLength characters ending there.
                Dim REendOfMatch As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' Looks for the prefix again from the known match so that endOfMatch points just
                ' past it. If the search fails, the cut point falls back to one character past
                ' charLocation.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(charLocation, 0), System.StringComparison.CurrentCultureIgnoreCase)
                ' For "North Main Road" with prefix "ma" at 6, endOfMatch is 8; the first
                ' whitespace from 8 is at 10, so the piece shown is "North Main".
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), charLocation + 1) Else endOfMatch = charLocation + 1
                If (REendOfMatch.IsMatch(resultItem, endOfMatch)) Then
                    charLocation = REendOfMatch.Match(resultItem, endOfMatch).Index
                Else
                    charLocation = resultItem.Length
                End If
                If charLocation > Len(resultItem) Then
                    charLocation = Len(resultItem)
                End If
                ' If the text up to the cut point fits, it is taken from the start; otherwise the
                ' columnLength characters before the cut point are taken, ending on whole words.
                If charLocation <= columnLength Then
                    resultString = resultItem.Substring(0, charLocation)
                Else
                    resultString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, charLocation - columnLength, charLocation, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If

            ' The cut can drop the matched text, for example when whole-word trimming moves the
            ' window. Such a piece is rejected so that a suggestion never leaves out what was
            ' typed.
            Dim resultLength As Integer = resultString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If resultLength < 0 Then
                Return False
            End If

            ' The piece is cut at the first line break after the match, so a multi-line value
            ' offers only the line that holds it.
            Dim REendOfLine As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim endCharLocation As Integer = -1
            If (REendOfLine.IsMatch(resultString, resultLength)) Then
                endCharLocation = REendOfLine.Match(resultString, resultLength).Index
            End If

            If endCharLocation > -1 Then
                resultString = resultString.Substring(0, endCharLocation)
            End If

            ' Searching right to left from the match finds the nearest line break before it; the
            ' text after that break becomes the suggestion.
            Dim REstartOfLine As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim startCharLocation As Integer = -1
            If (REstartOfLine.IsMatch(resultString, resultLength)) Then
                startCharLocation = REstartOfLine.Match(resultString, resultLength).Index
            End If

            If startCharLocation > -1 Then
                ' The match is run again to get the break's length, so that a CR LF pair is
                ' skipped as a whole.
                resultString = resultString.Substring(startCharLocation + REstartOfLine.Match(resultString, resultLength).Length)
            End If


            ' Empty strings and duplicates are not added, so two records that give the same text
            ' produce one suggestion.
            If Not String.IsNullOrEmpty(resultString) AndAlso Not resultList.Contains(resultString) Then
                resultList.Add(resultString)
                itemAdded = True
            End If
        End If

        Return itemAdded
    End Function


    Protected Overridable Sub GetPageSize()

        ' Get the page size from the Pagination control.

        If (Me.Pagination.PageSize.Text.Trim() <> "") Then
            Try
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds unsaved new rows from their text boxes and adds AddNewRecord blank records, then
    ''' puts all of them in front of DataSource with matching entries in front of UIData. This keeps
    ''' the index pairing that DataBind relies on.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        Dim newControlsMap As List(Of System.Collections.Hashtable) = New List(Of System.Collections.Hashtable)()

        ' After a save or delete, ResetData means the rows on screen are out of date, so only the
        ' requested blank rows are added.
        If Not ResetData Then
            Dim editableRows As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If editableRows Is Nothing Then Exit Sub
            For Each rcItem As System.Web.UI.WebControls.RepeaterItem In editableRows.Items
                Dim recControl As ApplicationsTableControlRow = DirectCast(rcItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                ' Hidden new rows, such as those removed with deferred deletion, are dropped
                ' instead of being rebuilt.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then

                    Dim rec As Business.ApplicationsRecord = New Business.ApplicationsRecord()


                    ' Each field is parsed only when its text box has text, so empty inputs leave
                    ' the new record's default value instead of failing to parse.
                    If recControl.Address.Text <> "" Then
                        rec.Parse(recControl.Address.Text, JobApplicationSystem.Business.ApplicationsTable.Address)
                    End If
                    If recControl.AvaliableToStart.Text <> "" Then
                        rec.Parse(recControl.AvaliableToStart.Text, JobApplicationSystem.Business.ApplicationsTable.AvaliableToStart)
                    End If
                    If recControl.City.Text <> "" Then
                        rec.Parse(recControl.City.Text, JobApplicationSystem.Business.ApplicationsTable.City)
                    End If
                    If recControl.EmailAddress.Text <> "" Then
                        rec.Parse(recControl.EmailAddress.Text, JobApplicationSystem.Business.ApplicationsTable.EmailAddress)
                    End If
                    If recControl.FirstName.Text <> "" Then
                        rec.Parse(recControl.FirstName.Text, JobApplicationSystem.Business.ApplicationsTable.FirstName)
                    End If
                    If recControl.HomePhone.Text <> "" Then
                        rec.Parse(recControl.HomePhone.Text, JobApplicationSystem.Business.ApplicationsTable.HomePhone)
                    End If
                    If recControl.LastName.Text <> "" Then
                        rec.Parse(recControl.LastName.Text, JobApplicationSystem.Business.ApplicationsTable.LastName)
                    End If
                    If recControl.SSN.Text <> "" Then
                        rec.Parse(recControl.SSN.Text, JobApplicationSystem.Business.ApplicationsTable.SSN)
                    End If
                    If recControl.State.Text <> "" Then
                        rec.Parse(recControl.State.Text, JobApplicationSystem.Business.ApplicationsTable.State)
                    End If
                    If recControl.WorkPhone.Text <> "" Then
                        rec.Parse(recControl.WorkPhone.Text, JobApplicationSystem.Business.ApplicationsTable.WorkPhone)
                    End If
                    If recControl.ZIP.Text <> "" Then
                        rec.Parse(recControl.ZIP.Text, JobApplicationSystem.Business.ApplicationsTable.ZIP)
                    End If
                    ' The row's preserved UI data is stored at the same position as its record, so
                    ' DataBind can restore inputs that the record does not hold.
                    newControlsMap.Add(recControl.PreservedUIData())

                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        For i As Integer = 1 To AddNewRecord
            ' Each blank record is inserted at index 0, so blank rows appear above the rebuilt new
            ' rows, which appear above the database records.
            newRecordList.Insert(0, New Business.ApplicationsRecord())
            newControlsMap.Insert(0, New System.Collections.Hashtable())
        Next
        AddNewRecord = 0


        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' Copies the current DataSource into a list so the new records can be put in front of
            ' it without changing the original array.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
        End If

        ' Add the control map to the UI data.
        If newControlsMap.Count > 0 Then
            Me.UIData.InsertRange(0, newControlsMap)
        End If

    End Sub

    ''' <summary>
    ''' Records a row for deferred deletion as a bracketed id in a comma-separated string such as
    ''' "[12],[7]". New rows are skipped because they are not in the database.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Checks whether a row is marked for deletion. Because ids are matched with their brackets,
    ''' "[1]" does not match inside "[12]".
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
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
    Private _DeletedRecordIds As String



    ''' <summary>
    ''' -1 means the records have not been counted yet; the TotalRecords getter counts them on first
    ''' use and caches the result.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    ''' <summary>
    ''' -1 means unknown, which keeps next and last enabled in BindPaginationControls; 0 disables
    ''' them.
    ''' </summary>
    Protected _TotalPages As Integer = -1

    Protected _DisplayLastPage As Boolean

    Public Overridable Sub SetSortByLabel1()

    End Sub

    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

    ''' <summary>
    ''' Rebuilds the sort list, keeping the posted selection or, failing that, the value saved in
    ''' session.
    ''' </summary>
    Public Overridable Sub SetOrderSort1()
        Me.PopulateOrderSort1(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    ''' <summary>
    ''' Each item's value is a column name and a direction separated by a space, which is the form
    ''' OrderSort1_SelectedIndexChanged splits apart. Display text is passed through
    ''' ExpandResourceValue to localize the Txt: tokens.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)

        ' This is the only way to add a "Please Select" item to the list
        ' It cannot be handled in the .aspx file
        Me.OrderSort1.Items.Clear()
        ' The "please select" item carries a marker value, so choosing it clears the sort instead
        ' of naming a column.
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Address {Txt:Ascending}"), "Address Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Address {Txt:Descending}"), "Address Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Ascending}"), "AvaliableToStart Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Descending}"), "AvaliableToStart Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("City {Txt:Ascending}"), "City Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("City {Txt:Descending}"), "City Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Ascending}"), "FirstName Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Descending}"), "FirstName Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Home Phone {Txt:Ascending}"), "HomePhone Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Home Phone {Txt:Descending}"), "HomePhone Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Ascending}"), "SSN Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Descending}"), "SSN Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("State {Txt:Ascending}"), "State Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("State {Txt:Descending}"), "State Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Work Phone {Txt:Ascending}"), "WorkPhone Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Work Phone {Txt:Descending}"), "WorkPhone Desc"))


        Try
            ' A value missing from the list must not break binding, so any failure to select it is
            ' ignored.
            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
        Catch
        End Try

        ' If the selected value is not among the items, the selection is cleared so that a stale
        ' value is not posted back.
        If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
            Me.OrderSort1.SelectedValue = Nothing
        End If

    End Sub

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

    ''' <summary>
    ''' The only place where data is loaded and bound on a normal request, so all handlers that ran
    ''' earlier in the page life cycle have already set DataChanged, ResetData or the page state.
    ''' The database transaction is opened here and always closed in Finally.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' Determine if the table should load its data.  The table will load its data
        ' if the page is refreshed or if the data has changed or has to be reset.

        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            Me.RegisterPostback()

            ' A handler that failed sets ErrorOnPage, and the reload is then skipped so that the
            ' user's inputs stay on screen next to the alert.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse _
                    Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()

            End If

        Catch ex As Exception
            ' The exception is shown as a browser alert instead of an error page.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the dropdown, sort, page and pending-deletion state to session so that Control_Init
    ''' can restore it when the user comes back to this page.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        ' Save filter controls to values to session.


        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)

        If CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ''' <summary>
    ''' Runs on every Load, so the sort selection and the page path are in session for requests,
    ''' such as type-ahead lookups, that do not go through the full page save.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()

        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath

    End Sub

    ''' <summary>
    ''' Removes each value that SaveControlsToSession stored, so that later visits start fresh;
    ''' DataBind calls this once the state has been used.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.


        Me.RemoveFromSession(Me.OrderSort1)

        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

        Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' Replaces the defaults from Control_Init with the values saved by SaveViewState. Page index
    ''' is handled differently for infinite pagination, which is read from the pagination control's
    ''' _Summary text box.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)

        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If
        Dim pageSizeText As String
        ' Only the direct child named Pagination is searched here, not the whole tree as the
        ' Pagination property does.
        Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim paginationBehavior As String = ""
        If paginationControl IsNot Nothing Then
            Dim hiddenField As System.Web.UI.Control = paginationControl.FindControl("_Summary")
            If hiddenField IsNot Nothing Then
                If CType(hiddenField, TextBox).Text.Equals("Infinite Pagination") Then
                    paginationBehavior = "Infinite Pagination"
                End If
                If CType(hiddenField, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    paginationBehavior = "Infinite Pagination Mobile"
                End If
            End If
        End If
        ' With plain infinite pagination the saved page index is not restored, so the index from
        ' Control_Init stays in effect.
        If Not paginationBehavior.Equals("Infinite Pagination") Then
            ' The mobile variant starts again from page 0 unless the request comes from a page
            ' whose query string contains InfiIframe.
            If (Not Page.ClientQueryString.Contains("InfiIframe")) AndAlso paginationBehavior.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If
        End If

        pageSizeText = CType(ViewState("Page_Size"), String)
        If pageSizeText IsNot Nothing Then
            Me.PageSize = CInt(pageSizeText)
        End If
        ' Restores pending deletions so that rows hidden on an earlier postback stay hidden until
        ' SaveData runs.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    End Sub

    ''' <summary>
    ''' Saves the sort order as XML together with page index, page size and pending deletions before
    ''' the base state is saved, so all of them are included in it.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ' Save the current sort order.
        If (Me.CurrentSortOrder IsNot Nothing) Then
            ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize

        ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

    ' Generate the event handling functions for pagination events.

    ' event handler for ImageButton
    Public Overridable Sub SetExcelButton()

    End Sub

    ' event handler for ImportButton
    Public Overridable Sub SetImportButton()
        ' The import page is told which table to import into through its query string.
        Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Applications"
        ' Opens the encrypted import URL in a 700 by 500 window centred on the screen, for example
        ' top = (availHeight - 500) / 2, and returns false so the button does not post back.
        Me.ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub SetNewButton()
        Try

            ' The placeholder is expanded with the ID of the job opening shown on the page, so a
            ' new application is created for that opening.
            Dim addURL As String = "../Applications/Add-Applications.aspx?JobOpeningID={JobOpeningsRecordControl:FV:ID}&TabVisible=False&SaveAndNewVisible=False"


            ' This control's own expressions are expanded first, and then the page resolves the
            ' ones that name other controls.
            addURL = ModifyRedirectUrl(addURL, "", True)
            addURL = Page.ModifyRedirectUrl(addURL, "", True)

            ' RedirectStyle and Target are encrypted; Target names the postback tracker, which the
            ' popup uses to refresh this table after a save.
            addURL = addURL & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)

            Dim onClickScript As String = ""
            onClickScript = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(addURL) & "', true, event);"

            ' Returning false stops the postback, so clicking normally opens the popup on the
            ' client and NewButton_Click is not reached.
            Me.NewButton.Attributes("onClick") = onClickScript & "return false;"

        Catch
            ' Cannot show add record page.
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub SetPDFButton()

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub SetWordButton()

    End Sub

    ' event handler for button with Layout
    Public Overridable Sub SetActions1Button()

    End Sub

    ' event handler for button with Layout
    Public Overridable Sub SetFilters1Button()
        ' Only sets the arrow image for the Filters1Button theme control.
        Dim ctl As IThemeButtonWithArrow = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        ctl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
    End Sub

    ''' <summary>
    ''' Resets to page 0; DataChanged makes Control_PreRender reload.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Setup the pagination events.
            Me.PageIndex = 0
            Me.DataChanged = True

        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only sets the flag; LoadData counts the records and works out the last page index itself.
    ''' </summary>
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Setup the pagination events.
            Me.DisplayLastPage = True
            Me.DataChanged = True


        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' There is no upper bound here. A step past the end loads an empty page, and LoadData then
    ''' moves to the last page.
    ''' </summary>
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Setup the pagination events.
            Me.PageIndex += 1
            Me.DataChanged = True

        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Applies the page size entered in the pager and keeps the one-based page number shown,
    ''' converting it to a zero-based index.
    ''' </summary>
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
            ' Process on the event.

            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            ' Setting the pagesize reduces the Totalpages; 
            ' If You are not on the last page ensure that the currentpage does not increase the Totalpages
            Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1

        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Page 0 is already the first page, so no reload is requested there.
    ''' </summary>
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Setup the pagination events.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True

            End If


        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Exports every record that matches the current filter and sort order. Up to 10000 records are
    ''' written as a formatted spreadsheet; above that the data is streamed as CSV in batches, which
    ''' needs less memory.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Export the table data to a excel sheet.
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = Nothing

            sortOrder = CreateOrderBy()

            Dim bDone As Boolean = False
            Dim rec As Object = ""
            Dim recordsRetrieved As Integer = 0
            Dim join As CompoundFilter = CreateCompoundJoinFilter()

            ' Setting TotalRecords also updates TotalPages through the property setter.
            TotalRecords = JobApplicationSystem.Business.ApplicationsTable.GetRecordCount(join, wc)

            If TotalRecords > 10000 Then
                ' The trailing Nothing entry is skipped by the column loop below.
                Dim columns() As BaseClasses.Data.BaseColumn = New BaseClasses.Data.BaseColumn() {JobApplicationSystem.Business.ApplicationsTable.FirstName, JobApplicationSystem.Business.ApplicationsTable.LastName, JobApplicationSystem.Business.ApplicationsTable.Address, JobApplicationSystem.Business.ApplicationsTable.City, JobApplicationSystem.Business.ApplicationsTable.State, JobApplicationSystem.Business.ApplicationsTable.ZIP, JobApplicationSystem.Business.ApplicationsTable.EmailAddress, JobApplicationSystem.Business.ApplicationsTable.HomePhone, JobApplicationSystem.Business.ApplicationsTable.WorkPhone, JobApplicationSystem.Business.ApplicationsTable.SSN, JobApplicationSystem.Business.ApplicationsTable.AvaliableToStart, Nothing}

                Dim expCSV As ExportDataToCSV = New ExportDataToCSV(JobApplicationSystem.Business.ApplicationsTable.Instance, wc, sortOrder, columns)

                expCSV.StartExport(Page.Response, True)
                Dim de As DataForExport = New DataForExport(JobApplicationSystem.Business.ApplicationsTable.Instance, wc, sortOrder, columns, join)

                ' Reads one batch at a time; a batch smaller than pageSize or a Nothing result
                ' means the last rows have been read.
                While (Not bDone)

                    Dim rows As ArrayList = de.GetRows(expCSV.pageSize)

                    If rows Is Nothing Then

                        Exit While
                    End If

                    recordsRetrieved = rows.Count

                    Dim row As BaseRecord
                    For Each row In rows

                        Dim col As BaseColumn
                        For Each col In de.ColumnList

                            If col Is Nothing Then Continue For


                            ' Columns excluded by the export settings are left out of every row,
                            ' so all rows keep the same column layout.
                            If Not de.IncludeInExport(col) Then Continue For

                            rec = row.GetValue(col).ToString()

                            expCSV.WriteColumnData(rec, de.IsString(col))
                        Next

                        expCSV.WriteNewRow()
                    Next
                    If recordsRetrieved < expCSV.pageSize Then bDone = True
                End While
                expCSV.FinishExport(Page.Response)

                Return
            End If

            ' The spreadsheet is built in memory and sent to the browser only by SaveExcelBook at
            ' the end.
            Dim expExcel As ExportDataToExcel = New ExportDataToExcel(JobApplicationSystem.Business.ApplicationsTable.Instance, wc, sortOrder)
            If Page.Response Is Nothing Then
                Return
            End If

            expExcel.CreateExcelBook()
            Dim colWidth As Integer = 0
            Dim ordinal As Integer = 0
            Dim de1 As DataForExport = New DataForExport(Business.ApplicationsTable.Instance, wc, sortOrder, Nothing, join)
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.FirstName, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.LastName, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.Address, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.City, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.State, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.ZIP, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.EmailAddress, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.HomePhone, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.WorkPhone, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.SSN, "Default"))
            de1.ColumnList.Add(New ExcelColumn(Business.ApplicationsTable.AvaliableToStart, "Short Date"))

            ' build the header
            For Each column As ExcelColumn In de1.ColumnList
                colWidth = expExcel.GetExcelCellWidth(column)
                ' ordinal counts only included columns, so header positions match the cell
                ' positions written for each row.
                If de1.IncludeInExport(column) Then
                    expExcel.AddColumnToExcelBook(ordinal, column.ToString(), expExcel.GetExcelDataType(column), colWidth, expExcel.GetDisplayFormat(column))
                    ordinal = ordinal + 1
                End If
            Next

            ' start exporting the data

            While (Not bDone)

                Dim rows1 As ArrayList = de1.GetRows(expExcel.pageSize)
                If rows1 Is Nothing Then

                    Exit While
                End If

                recordsRetrieved = rows1.Count
                ' output each row 
                Dim record1 As BaseRecord

                For Each record1 In rows1
                    expExcel.AddRowToExcelBook()

                    ' Reset for each record so that cells are written from the first column again.
                    ordinal = 0
                    Dim isExpandableFK As Boolean = Nothing

                    For Each column As ExcelColumn In de1.ColumnList
                        If Not de1.IncludeInExport(column) Then Continue For
                        isExpandableFK = column.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(column.DisplayColumn)

                        ' A foreign key marked to be shown as another field is looked up through
                        ' GetDFKA; if no display value is found, the record's own formatted value
                        ' is used.
                        If isExpandableFK AndAlso column.DisplayColumn.IsApplyDisplayAs Then
                            rec = JobApplicationSystem.Business.ApplicationsTable.GetDFKA(record1.GetValue(column.DisplayColumn).ToString(), column.DisplayColumn, Nothing)

                            If rec Is Nothing Then
                                rec = record1.Format(column.DisplayColumn)
                            End If
                        Else
                            rec = expExcel.GetValueForExcelExport(column, record1)
                        End If

                        expExcel.AddCellToExcelRow(ordinal, expExcel.GetExcelDataType(column), rec, column.DisplayFormat)
                        ordinal = ordinal + 1
                    Next ' for each column

                Next ' for each record

                If recordsRetrieved < expExcel.pageSize Then bDone = True
            End While ' !done

            expExcel.SaveExcelBook(Page.Response)
        Catch ex As Exception
            ' The transaction is rolled back and ErrorOnPage is set, so Control_PreRender does not
            ' reload over the failed request.
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
    End Sub

    Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Generated customer event handler. 
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()

        Catch ex As Exception

            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()

        End Try
    End Sub

    ''' <summary>
    ''' Server-side path for the add button: expands the add-page URL and registers a startup script
    ''' that opens it in the same popup that SetNewButton uses.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Open the Add record page in a popup.Modal is false and Target is dynamic.

        Dim addPageUrl As String = "../Applications/Add-Applications.aspx?JobOpeningID={JobOpeningsRecordControl:FV:ID}&TabVisible=False&SaveAndNewVisible=False"

        ' The page's RedirectStyle, if present, is added first; the popup style is appended again
        ' below.
        If Me.Page.Request("RedirectStyle") <> "" Then
            addPageUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        Dim mode As Boolean = True

        Dim target As String = ""
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            ' Expanding can throw, for example when a placeholder cannot be resolved. In that case
            ' mode becomes False and no popup is opened.
            addPageUrl = ModifyRedirectUrl(addPageUrl, "", True)
            addPageUrl = Page.ModifyRedirectUrl(addPageUrl, "", True)

        Catch ex As Exception
            Page.RollBackTransaction(sender)
            mode = False
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()


        End Try
        If mode Then
            ' Makes the page save control state to session, so the table can be restored when the
            ' popup returns.
            Page.ShouldSaveControlsToSession = True

            addPageUrl = addPageUrl & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID, True)

            Dim onClickScript As String = ""
            onClickScript = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(addPageUrl) & "', true, event);"

            ' The popup is opened by script run after the response loads, because a server handler
            ' cannot open a browser window directly.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", onClickScript, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds a PDF of all matching applications from the report template next to the page, with
    ''' one column per field, and sends it as an attachment named after the title.
    ''' </summary>
    Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            Dim report As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
            report.SpecificReportFileName = Page.Server.MapPath("Show-JobOpenings.PDFButton.report")
            report.Title = "Applications"

            report.AddColumn(Business.ApplicationsTable.FirstName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${FirstName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.LastName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${LastName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Address}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.City.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${City}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.State.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${State}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.ZIP.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ZIP}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.HomePhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${HomePhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.WorkPhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${WorkPhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.SSN.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SSN}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
            report.AddColumn(Business.ApplicationsTable.AvaliableToStart.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AvaliableToStart}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)

            ' Records are read 5000 at a time. For example, 12000 matches are read as pages 0, 1
            ' and 2 holding 5000, 5000 and 2000 rows, and the loop stops when returnCount reaches
            ' 12000.
            Dim nPage As Integer = 5000
            Dim returnCount As Integer = 0
            report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = CreateOrderBy()
            Dim join As CompoundFilter = CreateCompoundJoinFilter()
            Dim pageNumber As Integer = 0
            ' The total is counted first so the loop knows when to stop without requesting an
            ' extra empty page.
            Dim totalRowCount As Integer = Business.ApplicationsTable.GetRecordCount(join, wc)

            Dim columns As ColumnList = Business.ApplicationsTable.GetColumnList()

            Dim data() As Business.ApplicationsRecord = Nothing
            Do
                data = Business.ApplicationsTable.GetRecords(join, wc, sortOrder, pageNumber, nPage)

                ' When RunQuery is False (no parent job opening), no rows are added and the loop
                ' ends after the first pass, so the report is empty.
                If data IsNot Nothing AndAlso data.Length > 0 AndAlso wc.RunQuery Then
                    For Each row As Business.ApplicationsRecord In data
                        report.AddData("${FirstName}", row.Format(Business.ApplicationsTable.FirstName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${LastName}", row.Format(Business.ApplicationsTable.LastName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Address}", row.Format(Business.ApplicationsTable.Address), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${City}", row.Format(Business.ApplicationsTable.City), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${State}", row.Format(Business.ApplicationsTable.State), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${ZIP}", row.Format(Business.ApplicationsTable.ZIP), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${EmailAddress}", row.Format(Business.ApplicationsTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${HomePhone}", row.Format(Business.ApplicationsTable.HomePhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${WorkPhone}", row.Format(Business.ApplicationsTable.WorkPhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${SSN}", row.Format(Business.ApplicationsTable.SSN), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AvaliableToStart}", row.Format(Business.ApplicationsTable.AvaliableToStart), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.WriteRow()
                    Next
                    pageNumber += 1
                    returnCount += data.Length
                End If
            Loop While data IsNot Nothing AndAlso returnCount < totalRowCount AndAlso wc.RunQuery

            ' Close must run before ReportInByteArray is read, so that the finished document is
            ' what gets sent.
            report.Close()
            ' Then we send it, as PDF, to the browser
            BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title + ".pdf", report.ReportInByteArray, 0, True)

        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same report as PDFButton_Click from the Word template and sends it as a .doc
    ''' attachment.
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            Dim report As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
            report.SpecificReportFileName = Page.Server.MapPath("Show-JobOpenings.WordButton.word")
            report.Title = "Applications"

            report.AddColumn(Business.ApplicationsTable.FirstName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${FirstName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.LastName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${LastName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.Address.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Address}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.City.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${City}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.State.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${State}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.ZIP.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ZIP}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.EmailAddress.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${EmailAddress}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(Business.ApplicationsTable.HomePhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${HomePhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.WorkPhone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${WorkPhone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(Business.ApplicationsTable.SSN.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SSN}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
            report.AddColumn(Business.ApplicationsTable.AvaliableToStart.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AvaliableToStart}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)

            Dim wc As WhereClause = CreateWhereClause()
            Dim sortOrder As OrderBy = CreateOrderBy()
            Dim join As CompoundFilter = CreateCompoundJoinFilter()
            Dim nPage As Integer = 5000
            Dim pageNumber As Integer = 0
            Dim returnCount As Integer = 0

            Dim totalRowCount As Integer = Business.ApplicationsTable.GetRecordCount(join, wc)

            report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)

            Dim columns As ColumnList = Business.ApplicationsTable.GetColumnList()

            Dim data() As Business.ApplicationsRecord = Nothing
            Do
                data = Business.ApplicationsTable.GetRecords(join, wc, sortOrder, pageNumber, nPage)

                If data IsNot Nothing AndAlso data.Length > 0 AndAlso wc.RunQuery Then

                    For Each row As Business.ApplicationsRecord In data
                        report.AddData("${FirstName}", row.Format(Business.ApplicationsTable.FirstName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${LastName}", row.Format(Business.ApplicationsTable.LastName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Address}", row.Format(Business.ApplicationsTable.Address), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${City}", row.Format(Business.ApplicationsTable.City), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${State}", row.Format(Business.ApplicationsTable.State), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${ZIP}", row.Format(Business.ApplicationsTable.ZIP), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${EmailAddress}", row.Format(Business.ApplicationsTable.EmailAddress), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${HomePhone}", row.Format(Business.ApplicationsTable.HomePhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${WorkPhone}", row.Format(Business.ApplicationsTable.WorkPhone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${SSN}", row.Format(Business.ApplicationsTable.SSN), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AvaliableToStart}", row.Format(Business.ApplicationsTable.AvaliableToStart), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.WriteRow()
                    Next
                    pageNumber += 1
                    returnCount += data.Length
                End If
            Loop While data IsNot Nothing AndAlso returnCount < totalRowCount AndAlso wc.RunQuery
            ' save completes the document before its bytes are read for the response.
            report.save()
            ' Then we send it, as Doc, to the browser
            BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title + ".doc", report.ReportInByteArray, 0, True)

        Catch ex As Exception
            Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
    End Sub



    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
            Page.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Turns the chosen item, for example "City Desc", into a sort on one column: it is upper-cased
    ''' to "CITY DESC", the last word "DESC" is removed, leaving "CITY", and that name is matched to
    ''' a column, whose internal name is then looked up.
    ''' </summary>
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

        Dim orderByClause As BaseClasses.Data.OrderByItem
        Dim strData As String
        strData = OrderSort1.SelectedValue.ToUpper()
        ' The last part after splitting on spaces is the direction. For "--PLEASE_SELECT--" it is
        ' the whole value, so removing it leaves an empty name.
        Dim A() As String = Split(strData, " ")

        If (strData <> "") Then
            ' Replace removes every occurrence of the direction word, not only the last one.
            strData = strData.Replace(A(A.Length - 1), "").TrimEnd()


            ' Display names are compared in upper case, so the column found here gives the
            ' internal name that GetColumnByName expects.
            For Each s As BaseClasses.Data.BaseColumn In Business.ApplicationsTable.GetColumns()
                If s.Name.ToUpper().Equals(strData) Then
                    strData = s.InternalName.ToString()
                End If
            Next


        End If
        orderByClause = Me.CurrentSortOrder.Find(Business.ApplicationsTable.GetColumnByName(strData))
        ' The block runs when the column is not yet sorted on or when the order has an item list,
        ' and the single-column sort is rebuilt inside it.
        If orderByClause Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then

            If (Not Business.ApplicationsTable.GetColumnByName(strData) Is Nothing) Then
                Me.CurrentSortOrder.Reset()
            End If

            ' A geographic ordering is replaced with a plain one before a column is added.
            If TypeOf (Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy Then
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If

            If strData <> "--PLEASE_SELECT--" Then
                If (Not Business.ApplicationsTable.GetColumnByName(strData) Is Nothing) Then
                    ' The direction is taken from the last word: ASC sorts up, and DESC sorts
                    ' down.
                    If (A(A.Length - 1).Contains("ASC")) Then
                        Me.CurrentSortOrder.Add(Business.ApplicationsTable.GetColumnByName(strData), BaseClasses.Data.OrderByItem.OrderDir.Asc)

                    ElseIf (A(A.Length - 1).Contains("DESC")) Then
                        Me.CurrentSortOrder.Add(Business.ApplicationsTable.GetColumnByName(strData), BaseClasses.Data.OrderByItem.OrderDir.Desc)

                    End If

                End If
            End If
        End If
        ' Any change of choice reloads the grid in Control_PreRender, even when the sort is only
        ' cleared.
        Me.DataChanged = True

    End Sub


    ''' <summary>
    ''' Counts lazily with the current filter and caches the result. Setting a value also updates
    ''' TotalPages; for example, 23 records with a page size of 10 gives 3 pages.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If (Me._TotalRecords < 0) Then
                Me._TotalRecords = Business.ApplicationsTable.GetRecordCount(CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' With a page size of 0 the page count is left unchanged, to avoid dividing by zero.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If

            Me._TotalRecords = value
        End Set
    End Property

    ''' <summary>
    ''' When not yet known, the page count is computed from TotalRecords, which may query the
    ''' database the first time it is read.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            If (Me._TotalPages < 0) Then
                Me.TotalPages = CInt(Math.Ceiling(TotalRecords / Me.PageSize))
            End If

            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
        Get
            Return _CurrentSortOrder
        End Get
        Set(value As BaseClasses.Data.OrderBy)
            _CurrentSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the base class's _DataSource; LoadData, AddNewRecords and DataBind all read
    ''' and replace it as a whole array.
    ''' </summary>
    Public Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord()

        Get
            Return DirectCast(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord())
        End Get

        Set(ByVal value() As JobApplicationSystem.Business.ApplicationsRecord)
            Me._DataSource = value
        End Set

    End Property

    ''' <summary>
    ''' These read-only properties find their control by ID anywhere under this table on every
    ''' access and return Nothing when the markup does not contain it.
    ''' </summary>
    Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ExcelButton As Global.System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        End Get
    End Property

    Public ReadOnly Property ImportButton As Global.System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property NewButton As Global.System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrderSort1 As Global.System.Web.UI.WebControls.DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    ''' <summary>
    ''' Pagination is expected to implement IPaginationModern; the buttons and text boxes used for
    ''' paging come from it.
    ''' </summary>
    Public ReadOnly Property Pagination() As IPaginationModern
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property

    Public ReadOnly Property PDFButton As Global.System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property SortByLabel1() As Global.System.Web.UI.WebControls.Label
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Global.System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property WordButton As Global.System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ''' <summary>
    ''' URL placeholders are expanded by the page with this control as context, so expressions that
    ''' name this table can be resolved.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' Expands URL placeholders meant for this table using the selected row's record. As written,
    ''' GetSelectedRecordControl returns Nothing, so a URL with a brace that is addressed to this
    ''' control throws the localized "no record selected" error.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    ''' <summary>
    ''' Same as the overload above, but with includeSession False it passes False on, so session
    ''' values are not expanded.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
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
    ''' Returns Nothing in this class, so no row counts as selected unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty array in this class, so DeleteSelectedRecords throws unless a subclass
    ''' supplies the selection.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow()


        Return DirectCast(New ArrayList().ToArray(GetType(JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow)), JobApplicationSystem.UI.Controls.Show_JobOpenings.ApplicationsTableControlRow())
    End Function

    ''' <summary>
    ''' With deferDeletion, saved rows are marked in DeletedRecordIds and every selected row is
    ''' hidden until SaveData; without it, each row is deleted at once and a reload is requested.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList As ApplicationsTableControlRow() = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If

        For Each recCtl As ApplicationsTableControlRow In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then

                    Me.AddToDeletedRecordIds(recCtl)

                End If
                recCtl.Visible = False

            Else

                ' Deletes straight away; the flags below make Control_PreRender reload the grid
                ' once after all deletions.
                recCtl.Delete()

                ' Setting the DataChanged to True to prevent the page from being 
                ' refreshed twice on Delete
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects every control with the row ID under this table, repeater rows included, and casts
    ''' each one to the row type, which fails if another control uses that ID.
    ''' </summary>
    Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
        Dim recList() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
        Dim recCtlList As List(Of ApplicationsTableControlRow) = New List(Of ApplicationsTableControlRow)

        For Each recCtl As ApplicationsTableControlRow In recList
            recCtlList.Add(recCtl)
        Next

        Return recCtlList.ToArray()

    End Function

    ''' <summary>
    ''' Hides the base Page property with one typed as BaseApplicationPage, so members such as
    ''' ErrorOnPage and Encrypt can be used without a cast.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property


#End Region


End Class

End Namespace
