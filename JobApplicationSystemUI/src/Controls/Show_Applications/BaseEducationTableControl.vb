' Drives a paged, sortable grid of education rows that belong to the application record shown by
' an ApplicationsRecordControl on the same page, together with its sort dropdown, pager and
' export, import and add buttons. Init restores the sort order, page size and page index from
' session, and Load attaches the pager, button and dropdown handlers. The click handlers only
' change state such as PageIndex, DisplayLastPage or CurrentSortOrder and set DataChanged.
' PreRender then calls LoadData, which builds the where clause from the parent application ID,
' fetches one page or rebuilds rows from the existing row controls, and prepends new records,
' after which DataBind pushes each record into its repeater row by position. Paging, sort order
' and pending deletions carry across postbacks in view state and across redirects in session, and
' deletions can be deferred as a bracketed ID list until SaveData runs.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Client
Imports System
Imports System.Collections
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Show_Applications

''' <summary>
''' Builds on BaseApplicationTableControl for PageIndex, PageSize, UIData, DataChanged, ResetData,
''' AddNewRecord and the session helpers; the methods below coordinate mainly through those flags
''' rather than by calling one another directly.
''' </summary>
Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

#Region "Section 2: You may modify this section."

    ''' <summary>
    ''' AddressOf binds the delegate to whichever EvaluateFormula overload matches the delegate's
    ''' signature, so data-source code can call back into this control's formula evaluation; because
    ''' the overloads are Overridable, an override in a derived class is what the delegate actually
    ''' runs.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    ''' <summary>
    ''' Empty hook called from DataBind right after the sort dropdown is refilled; override it to
    ''' change the sort label's text or visibility.
    ''' </summary>
    Public Overridable Sub SetSortByLabel1()

    End Sub

    ''' <summary>
    ''' Rebuilds the dropdown and reselects the value that MiscUtils.GetSelectedValue picks from the
    ''' control and its session copy, so after a rebind the dropdown still shows the user's current
    ''' sort choice.
    ''' </summary>
    Public Overridable Sub SetOrderSort1()
        Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    ''' <summary>
    ''' Refills the dropdown with a please-select entry followed by one ascending and one descending
    ''' entry per sortable column. Each value has the shape column name, a space, then Asc or Desc;
    ''' OrderSort1_SelectedIndexChanged splits on the last space to get the column and direction, so
    ''' any added entry must keep that shape.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
        ' Clearing first keeps repeated DataBind calls from stacking duplicate entries in the
        ' list.
        Me.OrderSort1.Items.Clear()
        ' The --PLEASE_SELECT-- value contains no direction word, so the change handler adds no
        ' sort item for it unless the parsed name happens to resolve to a column.
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"),"--PLEASE_SELECT--"))
        ' ExpandResourceValue replaces the {Txt:...} token with the localized word, so the visible
        ' text reads like Attended From Ascending while the value stays AttendedFrom Asc.
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Ascending}"),"AttendedFrom Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Descending}"),"AttendedFrom Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Ascending}"),"AttendedTo Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Descending}"),"AttendedTo Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Ascending}"),"CreditHoursCompleted Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Descending}"),"CreditHoursCompleted Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Ascending}"),"Graduate Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Descending}"),"Graduate Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Ascending}"),"Major Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Descending}"),"Major Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Ascending}"),"Minor Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Descending}"),"Minor Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Ascending}"),"SchoolLocation Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Descending}"),"SchoolLocation Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Ascending}"),"SchoolName Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Descending}"),"SchoolName Desc"))

        Try
            ' SetSelectedValue can throw when the value matches no item; the exception is
            ' swallowed so binding carries on with whatever selection the list already has.
            MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
        Catch ex As Exception
        End Try
        ' If the list still reports a selected value that no item holds, the selection is cleared
        ' so later reads of SelectedValue do not carry a stale sort choice into the change
        ' handler.
        If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
            Me.OrderSort1.SelectedValue = Nothing
        End If
    End Sub
	
    ''' <summary>
    ''' Runs at Init, before ASP.NET loads view state on a postback, so the sort order and paging
    ''' restored here from session can still be overwritten by LoadViewState on postbacks.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

        ' Only on the first request is a text remembered in session for the dropdown added as an
        ' extra item and selected, so the user's earlier value reappears when returning to the
        ' page.
        If Not Me.Page.IsPostBack Then
            Dim searchText As String = ""
            If Me.InSession((Me.OrderSort1)) Then
                searchText = Me.GetFromSession(Me.OrderSort1)
            End If
            ' The literal Search for and the localized search-for-ellipsis resource are
            ' placeholder texts; treating them as empty keeps them from ever becoming dropdown
            ' items.
            If StringUtils.InvariantEquals(searchText, "Search for", True) _
                Or StringUtils.InvariantEquals(searchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                searchText = ""
            End If
            If searchText <> "" Then
                Me.OrderSort1.Items.Add(New ListItem(searchText, searchText))
                Me.OrderSort1.SelectedValue = searchText
            End If
        End If

        ' Control Initializations.
        ' Initialize the table's current sort order.
        If Me.InSession(Me, "Order_By") Then
            ' The sort order survives redirects as XML in session under Order_By, and
            ' FromXmlString rebuilds the OrderBy object from it.
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            ' Without a saved order a new OrderBy is created, so CurrentSortOrder is set on every
            ' path through Init and CreateOrderBy has an object to return.
            Me.CurrentSortOrder = New OrderBy(True, False)

        End If

        ' Setup default pagination settings.
		
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' Defaults of 10 rows per page and the first page (index 0) apply when session holds
        ' nothing; CInt converts the stored text back to numbers.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

    End Sub

    ''' <summary>
    ''' Handlers are attached on every request, postback or not, because handlers added in code do
    ''' not persist between requests and must be in place before postback events are raised.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' Runs on every load and stores the dropdown value plus the page's app-relative path in
        ' session; the search overload of CreateWhereClause reads that path back.
        Me.SaveControlsToSession_Ajax()

        ' Setup the pagination events.
        	
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Me.Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Me.Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Me.Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Me.Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Me.Pagination_PreviousPage_Click

        ' Setup the button events.
        	
        Dim moreButtonText as string = ""
        moreButtonText = ""
        
        AddHandler Me.ExcelButton.Click, AddressOf ExcelButton_Click
        
        AddHandler Me.ImportButton.Click, AddressOf ImportButton_Click
        
        AddHandler Me.NewButton.Click, AddressOf NewButton_Click
        
        AddHandler Me.PDFButton.Click, AddressOf PDFButton_Click
        
        AddHandler Me.WordButton.Click, AddressOf WordButton_Click
        ' Actions1Button and Filters1Button are theme buttons that wrap an inner Button, so their
        ' Click handlers are attached to that inner control rather than to the wrapper.
        AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click
        AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click

        ' Setup the filter and sort events.
        AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Fills DataSource for the current page. The path is: build the join filter and where clause,
    ''' take the sort order, work out the page (jumping to the last one when DisplayLastPage is
    ''' set), then either read a page from the database or, when blank rows were requested, rebuild
    ''' the list from the existing row controls, and finally prepend new records. PreRender calls it
    ''' before DataBind whenever DataChanged, ResetData or a page refresh asks for fresh data.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try

            ' The WHERE clause will be empty when displaying all records in table.
            Dim filter As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()
            Dim wc As WhereClause = Me.CreateWhereClause
            ' RunQuery is False when no stored parent application record is available; then no
            ' query is issued, the grid shows only requested blank rows, and both totals become
            ' zero so the pager disables Next and Last.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                ' An empty typed array rather than Nothing keeps DataBind and AddNewRecords
                ' working, since both read or copy DataSource.
                Me.DataSource = DirectCast(alist.ToArray(GetType(EducationRecord)), EducationRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()
                ' No need to do anything more
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return
            End If

            ' Call OrderBy to determine the sort order of the returned records.
            Dim orderByObj As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Get the total number of records to be displayed.
            ' Set the pagesize and current index.
            If Me.DisplayLastPage Then
                Dim lastPage As Integer
                ' When DisplayLastPage is set the index is derived from the record count. Example:
                ' 23 records at PageSize 10 gives Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
                ' With 0 records lastPage is 0 and PageIndex becomes -1, which the clamp below
                ' raises to 0. A cached _TotalRecords of -1 means not yet counted, so a count
                ' query runs.
                Dim recordCount As Integer
                If Me._TotalRecords < 0 Then
                    recordCount = GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                Else
                    recordCount = Me._TotalRecords
                End If
                lastPage = CType(Math.Ceiling(CType(recordCount, Double) / CType(Me.PageSize, Double)), Integer)
                Me.PageIndex = lastPage - 1
            End If

            If Me.PageIndex < 0 Then
                ' Clamps keep the page index non-negative and the page size at least 1 before
                ' either value reaches GetRecords.
                Me.PageIndex = 0
            End If

            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If

            ' AddNewRecord above zero means the user asked for blank rows. Instead of querying,
            ' each existing stored row gives back its record and reads its UI input, and its
            ' preserved UI values go into UIData in the same order, so DataBind can restore
            ' unsaved edits by index once AddNewRecords puts the new rows on top.
            If Me.AddNewRecord > 0 Then
                Dim recArrayList As New ArrayList()
                For Each recControl As EducationTableControlRow In Me.GetRecordControls()
                    If Not recControl.IsNewRecord Then
                        recControl.DataSource = recControl.GetRecord()
                        recControl.GetUIData()
                        recArrayList.Add(recControl.DataSource)
                        Me.UIData.Add(recControl.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(recArrayList.ToArray(GetType(EducationRecord)), EducationRecord())
            Else
                ' Get the records from the database
                Me.DataSource = Me.GetRecords(filter, wc, orderByObj, Me.PageIndex, Me.PageSize)
            End If

            ' Some of our new records may have failed validation, we do not want to display them in the table
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                ' If the page holds no stored records, for example after deletions left PageIndex
                ' past the end, the load is retried once showing the last page; because
                ' DisplayLastPage is now True the condition fails on the second pass, which stops
                ' the recursion.
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If

            ' Add records to the list if needed.
            Me.AddNewRecords()

        Catch ex As Exception
            ' Report the error message to the end user
			Dim msg As String = ex.Message
            ' The inner exception's message is appended so the alert shown by PreRender's handler
            ' carries both texts; the new exception keeps the inner exception as its cause.
            If ex.InnerException IsNot Nothing Then msg &= " InnerException: " & ex.InnerException.Message
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub
		
    ''' <summary>
    ''' Returns one page of education rows for the join, where clause and sort order by handing them
    ''' to EducationTable.GetRecords together with the control's current PageIndex and PageSize,
    ''' which LoadData has already clamped.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()

        ' Get the Primary Keys of all of the records in the join.
        ' If you override the GetRecords() method (optional) it is usually preferable to call 
        ' the GetRecords method on the appropriate record object and pass your join filter
        ' as a parameter since higher level logic is not bypassed.
        ' For example, Orders.GetRecords(MyJoinFilter, Where, OrderBy, PagerInfo.StartIndex, PagerInfo.EndIndex)
        ' This version of GetRecords() should be left as-is so that other code that calls this page and
        ' GetRecords() without a join filter will not break.

        Dim selectColumns As New ColumnList
        'BEGIN SELECT REDUCTION CODE
        If selectColumns.Count = 0 Then
            Return EducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End If

        'Create instance of Query object.
        Dim t As New EducationTable
        Dim qResults As ArrayList
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(selectColumns)
        orderBy.ExpandForeignKeyColums = False
        qResults = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        'END SELECT REDUCTION CODE

       Return DirectCast(qResults.ToArray(GetType(EducationRecord)), EducationRecord())
    End Function

    ''' <summary>
    ''' Counts every row matching the join and where clause regardless of paging; LoadData uses it
    ''' to find the last page when no total is cached yet.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As WhereClause) As Integer

        ' Get the Primary Keys of all of the records in the join.
        ' If you override the GetRecords() method (optional) it is usually preferable to call 
        ' the GetRecords method on the appropriate record object and pass your join filter
        ' as a parameter since higher level logic is not bypassed.
        ' For example, Orders.GetRecords(MyJoinFilter, Where, OrderBy, PagerInfo.StartIndex, PagerInfo.EndIndex)
        ' This version of GetRecords() should be left as-is so that other code that calls this page and
        ' GetRecords() without a join filter will not break.

        Dim selectColumns As New ColumnList
        'BEGIN SELECT COUNT REDUCTION CODE
        If selectColumns.Count = 0 Then
            Return EducationTable.GetRecordCount(join, where)
        End If

        'Create instance of Query object.
        Dim t As New EducationTable
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(selectColumns)
        Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        'END SELECT COUNT REDUCTION CODE

    End Function

    ''' <summary>
    ''' Binds in a fixed order: base bind, clear this control's session copies (their values now
    ''' live in the control), stop if there is no data, set pager state, bind the repeater, then
    ''' bind each row to its record by position. Dropdown and button setup run last so their state
    ''' reflects the page just bound.
    ''' </summary>
    Public Overrides Sub DataBind()
		
        MyBase.DataBind()

        ' Session copies of the dropdown, sort, page and deferred deletions are removed as soon as
        ' binding starts, so they only restore state for the first Init that follows saving them.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no DataSource nothing further binds, including the pager, rows, dropdown and
            ' buttons.
            Return
        End If
        BindPaginationControls()

        ' If the EducationTableControlRepeater control exists, bind it to the data.
        Dim EducationTableControlRepeater__ControlRef As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
        If EducationTableControlRepeater__ControlRef Is Nothing Then
            ' Without a repeater named EducationTableControlRepeater under this control the method
            ' stops here, so the dropdown and button setup below also do not run.
            Return
        End If
        EducationTableControlRepeater__ControlRef.DataSource = Me.DataSource
        EducationTableControlRepeater__ControlRef.DataBind()

        Dim index As Integer = 0
        ' Repeater items are created from DataSource in the same order, so the running index pairs
        ' item N with record N; UIData can hold fewer entries than there are records, which is why
        ' its count is checked before reading it.
        For Each repItem As RepeaterItem In EducationTableControlRepeater__ControlRef.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim EducationTableControlRow__ControlRef As EducationTableControlRow = CType(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
            EducationTableControlRow__ControlRef.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then
                EducationTableControlRow__ControlRef.PreviousUIData = Me.UIData(index)
            End If
            EducationTableControlRow__ControlRef.DataBind()
            ' Rows whose RecordUniqueId is in the deferred-delete list are still bound but hidden
            ' until SaveData actually deletes them.
            EducationTableControlRow__ControlRef.Visible = Not Me.InDeletedRecordIds(EducationTableControlRow__ControlRef)
            index += 1
        Next
			
        Me.SetOrderSort1()
        Me.SetSortByLabel1()
        Me.SetExcelButton()
        Me.SetImportButton()
        Me.SetNewButton()
        Me.SetPDFButton()
        Me.SetWordButton()
        Me.SetActions1Button()
        Me.SetFilters1Button()
        ' Empty hook here; an override can compute formula-driven values once every row has been
        ' bound.
        Me.SetFormulaControls()

        Me.SetFilters1Button()

    End Sub

    Public Overridable Sub SetFormulaControls()

    End Sub

    ''' <summary>
    ''' The three export buttons write a file to the Response, so they are registered as
    ''' full-postback triggers; otherwise a partial update would not deliver the file to the
    ''' browser.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
		
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
    End Sub

    ''' <summary>
    ''' Core overload that every other EvaluateFormula overload delegates to. It reuses the given
    ''' evaluator or creates one, replaces its variables with the supplied ones, points it at the
    ''' record and at this control, and evaluates. A Nothing result becomes an empty string. A
    ''' format string is applied through BaseFormulaUtilsGEN.Format only when the formula has no
    ''' Format( call of its own, so a formula that formats itself is not formatted twice.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean, _
            ByVal e As FormulaEvaluator) As String

        If e Is Nothing Then
            ' Instantiate FormulaEvaluator object.
            e = New FormulaEvaluator(Nothing)
        End If
        ' Clearing first means variables left on a reused evaluator by an earlier call never leak
        ' into this evaluation.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each keyValuePair As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(keyValuePair.Key, keyValuePair.Value)
            Next
        End If

        e.DataSource = dataSourceForEvaluate
        ' CallingControl lets the evaluator resolve references relative to this table control.
        e.CallingControl = Me
        Dim result As Object = e.Evaluate(formula)
        If result Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
        Else
            Return result.ToString()
        End If
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean) As String
        ' Passes no evaluator, so the core overload creates a new one for this call.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object)) As String
        ' includeDS defaults to True and a fresh evaluator is created.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String) As String
        ' With no variables the evaluator's variable list ends up empty after the core overload
        ' clears it.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal e As FormulaEvaluator) As String
        ' No format string, so the result is returned through ToString, or as an empty string when
        ' it is Nothing.
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Record-only form: no format, no variables, includeDS True and a fresh evaluator.
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal includeDS As Boolean) As String
        ' Evaluates without a record; DataSource on the evaluator is set to Nothing.
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        ' Simplest form: no record, format or variables, so the formula's own value is returned as
        ' text.
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


    ''' <summary>
    ''' Clears the dropdown selection, rebuilds the sort order preferring a session-saved one, and
    ''' returns to the first page; records are not reloaded here, so a caller must also set
    ''' DataChanged for the grid to refresh.
    ''' </summary>
    Public Overridable Sub ResetControl()
		
        Me.OrderSort1.ClearSelection()
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)

        End If
        Me.PageIndex = 0

    End Sub

    Public Overridable Sub ResetPageControl()
        ' Returns to the first page without touching the sort; as with ResetControl, the reload
        ' itself depends on DataChanged.
        Me.PageIndex = 0
    End Sub


    ''' <summary>
    ''' Sets the pager text and button states from PageIndex, PageSize and _TotalPages. A negative
    ''' _TotalPages means the total has not been counted, and Next and Last then stay enabled rather
    ''' than forcing a count query here; zero pages disables both.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()

        ' Setup the pagination controls.

        ' Bind the buttons for EducationTableControl pagination.
		
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            ' Page numbers are shown 1-based, so PageIndex 2 displays as 3; a page with no stored
            ' records shows 0.
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
		
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' Reading TotalPages here does not trigger a count because the field is already known
            ' to be positive. Example: with 3 pages and PageIndex 2, Last and Next are disabled.
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        ' Previous, like First, is disabled only on the first page.
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    ''' <summary>
    ''' Writes every row: rows in the deferred-delete list are deleted, visible rows save their
    ''' edits, and hidden rows not in the list are skipped. Afterwards DataChanged and ResetData
    ''' make PreRender reload, every row stops counting as new, and the deferred list is emptied so
    ''' the same deletions are not replayed.
    ''' </summary>
    Public Overridable Sub SaveData()

        For Each recCtl As EducationTableControlRow In Me.GetRecordControls()

            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If

        Next
        Me.DataChanged = True
        ' ResetData also makes AddNewRecords skip collecting rows still marked new, so rows just
        ' saved are not re-added to the top as unsaved records on the reload.
        Me.ResetData = True

        For Each recControl As EducationTableControlRow In Me.GetRecordControls()
            recControl.IsNewRecord = False
        Next
        ' Setting Nothing here also clears what SaveViewState and SaveControlsToSession will store
        ' for the next request.
        Me.DeletedRecordIds = Nothing
    End Sub

    ''' <summary>
    ''' Returns an empty compound filter, meaning no joins to other tables; queries, counts and all
    ''' three exports call it, so an override changes them together.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
        Dim join As New BaseClasses.Data.CompoundFilter()
        Return join
    End Function

    ''' <summary>
    ''' Returns the live CurrentSortOrder object itself, so changes a caller makes to it also change
    ''' the grid's sort.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Limits rows to the application shown by ApplicationsRecordControl, searched for anywhere on
    ''' the page. The filter ApplicationID = ID0 applies only when that control exists, has a
    ''' record, the record is stored (IsCreated) and its ID0 is set; otherwise RunQuery is False and
    ''' callers show or export nothing. The chosen key is also saved to session as XML for the
    ''' search overload.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Clearing InnerFilter on the shared table instance first keeps a filter set by an earlier
        ' query from narrowing this one.
        EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim UseAutoSearch As Boolean = False
        Dim lc_AutoSearchOnIsSearched As Boolean = False
        Dim lc_AutoSearchOffIsSearched As Boolean = False
        Dim primaryKVPs As KeyValue = New KeyValue()
        	
        Dim xApplicationsRecordControl As ApplicationsRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "ApplicationsRecordControl"), ApplicationsRecordControl)
     	
        ' GetRecord is called up to four times here, once per check and once per use, so each call
        ' must keep returning the same record.
        If Not IsNothing(xApplicationsRecordControl) AndAlso Not IsNothing(xApplicationsRecordControl.GetRecord()) AndAlso _
           xApplicationsRecordControl.GetRecord.IsCreated AndAlso _
               Not IsNothing(xApplicationsRecordControl.GetRecord.ID0) Then
            'Required Field - Only Set if Value is not Null
            wc.iAND(EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, xApplicationsRecordControl.GetRecord().ID0.ToString())
            primaryKVPs.AddElement(EducationTable.ApplicationID.InternalName, xApplicationsRecordControl.GetRecord().ID0.ToString())
        Else
            wc.RunQuery = False
            ' Returning early skips the session write below, so the session key keeps the last
            ' parent ID that was saved.
            Return wc
        End If
        
        ' The session copy lets the search overload rebuild the same ApplicationID filter without
        ' finding the parent control on the page.
        HttpContext.Current.Session("EducationTableControlWhereClause") = primaryKVPs.ToXmlString()
        Return wc
    End Function        

    ''' <summary>
    ''' Rebuilds the parent filter from the key XML saved by the other overload; when the key is
    ''' missing, is not valid key XML or lacks ApplicationID, the returned clause has no conditions.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' By default a search filter will be created that will check for any record with the 
        ' passed in text in a set of predefined fields.
        ' This version of CreateWhereClause() will be called if the user has specified that a 
        ' record created in a search field. Different sets of fields can be specified for different search
        ' fields (ComboBox) or a common set of fields that apply for any search or filtered view.

        EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim UseAutoSearch As Boolean = False
        Dim lc_AutoSearchOnIsSearched As Boolean = False
        Dim lc_AutoSearchOffIsSearched As Boolean = False
        
        Dim activePageUrl As  String =  CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        
        Dim sessionKVP As String = DirectCast(HttpContext.Current.Session("EducationTableControlWhereClause"), String)
        If sessionKVP IsNot Nothing AndAlso KeyValue.IsXmlKey(sessionKVP) Then
	            
            Dim MasterPageParametersKVP As KeyValue = KeyValue.XmlToKey(sessionKVP)
            ' Only the ApplicationID column is taken from the saved key, as text, and compared
            ' with EqualsTo just as in the parameterless overload.
            If not IsNothing(MasterPageParametersKVP) AndAlso MasterPageParametersKVP.ContainsColumn(EducationTable.ApplicationID)
            
                wc.iAND(EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, MasterPageParametersKVP.GetColumnValue(EducationTable.ApplicationID).ToString())
            
            End If
        End If

        Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' Same as the full overload with HTML left in place in both the prefix and the item.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Builds one type-ahead suggestion from resultItem around a match of prefixText and adds it to
    ''' resultList when it is new and non-empty, returning whether it added one. autoTypeAheadSearch
    ''' decides where a match may occur (start of string, start of a word, or anywhere), and
    ''' AutoTypeAheadDisplayFoundText decides which window of about columnLength characters is
    ''' shown.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Case-insensitive position of the prefix using the current culture's upper-casing: -1
        ' when absent, 0 when the item starts with it.
        Dim foundIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim formattedString As String = ""
        Dim foundPrefix As Boolean = False
        Dim itemFound As Boolean = False
        ' In word-start mode a match not at position 0 must follow a separator;
        ' AutoTypeAheadWordSeparators is used as a regex fragment before the escaped prefix.
        ' Example: with separators [ ,] and prefix sci, the item Computer Science matches the
        ' space and Sci at index 8, setting foundPrefix.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundIndex <> 0 Then
            Dim searchResult As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)
            If searchResult.IsMatch((resultItem)) Then
                foundIndex = searchResult.Match(resultItem).Index
                foundPrefix = True
            End If

            ' If the match starts on a non-space separator, a second regex with \S* in front moves
            ' the index back to the start of that word. Example: separator - and prefix med in
            ' Pre-Med first match -Med at 3, then \S*-med matches from 0.
            If foundIndex >= 0 AndAlso Not (resultItem.Chars(foundIndex).ToString = " ") Then
                Dim searchResult1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)
                If searchResult1.IsMatch((resultItem)) Then
                    foundIndex = searchResult1.Match(resultItem).Index
                    foundPrefix = True
                End If
            End If
        End If

        ' A suggestion is built only for a match at the start, a word-start match, or in anywhere
        ' mode; otherwise the item is dropped and False is returned.
        If foundIndex = 0 Or foundPrefix Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' The snippet starts at the match; in anywhere mode the \S* regex first moves the
            ' start back to the beginning of the word holding the prefix. Example: columnLength 10
            ' and University of Iowa (18 characters) with the prefix at 0 leave 18 characters,
            ' more than 10, so GetSubstringWithWholeWords trims forward to whole words within
            ' positions 0 to 10.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim searchResult As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso searchResult.IsMatch((resultItem)) Then
                    foundIndex = searchResult.Match(resultItem).Index
                    foundPrefix = True
                End If
                If Len(resultItem) - foundIndex <= columnLength Then
                    If foundIndex = 0 Then
                        formattedString = resultItem
                    Else
                        formattedString = resultItem.Substring(foundIndex)
                    End If
                Else
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex, foundIndex + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CType rounds half to even, so columnLength 20 gives 10, 21 gives 10 and 23 gives
                ' 12.
                Dim midLength As Integer = CType(columnLength / 2, Integer)
                ' Short items are shown whole; a match near the end shows the last columnLength
                ' characters; a match within midLength of the start shows the first columnLength;
                ' otherwise the window is centred with its start midLength before the match.
                ' Example: item length 50, columnLength 20, prefix of 3 at 25: 28 is under 49, 25
                ' is not under 10, and 25 exceeds 10, so the window is positions 15 to 35.
                If Len(resultItem) <= columnLength Then
                    formattedString = resultItem
                ElseIf foundIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundIndex < midLength Then
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf foundIndex <= midLength Then
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - midLength, foundIndex - midLength + columnLength, StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' The snippet ends at the first whitespace after the matched prefix, or at the end
                ' of the item, and shows up to columnLength characters before that point. Example:
                ' Bachelor of Arts with prefix bach at 0 gives endOfMatch 4, the first whitespace
                ' from 4 is at 8, and with columnLength 20 the snippet is Bachelor.
                Dim searchResult As Regex = New Regex("\s", RegularExpressions.RegexOptions.IgnoreCase)
                ' Extends the snippet to the first whitespace after the matched text, or to the end
                ' of the item.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                ' When the prefix is not found again, the whitespace search starts one past
                ' foundIndex, which is index 0 when foundIndex is -1 in anywhere mode.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundIndex + 1) Else endOfMatch = foundIndex + 1
                If searchResult.IsMatch((resultItem), endOfMatch) Then
                    foundIndex = searchResult.Match((resultItem), endOfMatch).Index
                Else
                    foundIndex = resultItem.Length
                End If
                ' The whitespace index can never pass the item length, but clamping keeps the
                ' Substring call below within range.
                If foundIndex > Len(resultItem) Then
                    foundIndex = Len(resultItem)
                End If
                If foundIndex <= columnLength Then
                    formattedString = resultItem.Substring(0, foundIndex)
                Else
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - columnLength, foundIndex, StringUtils.Direction.Backward)
                End If
            End If

            ' The window must still contain the prefix; whole-word trimming can cut it off, and
            ' then no suggestion is added.
            Dim subStringPrefixIndex As Integer = formattedString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If subStringPrefixIndex < 0 Then
                Return False
            End If

            ' Multi-line items are cut down to the line holding the prefix: first everything from
            ' the first line break after the prefix onward is dropped.
            Dim multiLineInSubStrIndex As Integer = -1
            Dim searchIndex1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegularExpressions.RegexOptions.IgnoreCase)
            If searchIndex1.IsMatch(formattedString, subStringPrefixIndex) Then
                multiLineInSubStrIndex = searchIndex1.Match(formattedString, subStringPrefixIndex).Index
            End If
            If multiLineInSubStrIndex > -1 Then
                formattedString = formattedString.Substring(0, multiLineInSubStrIndex)
            End If

            Dim multiLineInSubStrEndIndex As Integer = -1
            ' The right-to-left search from the prefix position then finds the last line break
            ' before it, and everything up to and including that break is dropped. Example: Line
            ' A, a line feed, then Major: Biology with prefix bio at 14 keeps only Major: Biology.
            Dim searchIndex2 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegularExpressions.RegexOptions.IgnoreCase Or RegularExpressions.RegexOptions.RightToLeft)
            If searchIndex2.IsMatch(formattedString, subStringPrefixIndex) Then
                multiLineInSubStrEndIndex = searchIndex2.Match(formattedString, subStringPrefixIndex).Index
            End If
            If multiLineInSubStrEndIndex > -1 Then
                formattedString = formattedString.Substring((multiLineInSubStrEndIndex + searchIndex2.Match(formattedString, subStringPrefixIndex).Length))
            End If

            ' ArrayList.Contains compares strings ordinally, so two items trimmed to the same text
            ' produce only one suggestion.
            If Not String.IsNullOrEmpty(formattedString) AndAlso Not resultList.Contains(formattedString) Then
                resultList.Add(formattedString)
                itemFound = True
            End If
        End If
        Return itemFound
    End Function

    Protected Overridable Sub GetPageSize()

        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try

            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Puts new, unsaved records at the top of DataSource. Unless ResetData is set, each visible
    ''' row still marked new is turned back into a record by parsing its non-empty text boxes, so
    ''' typed values survive a reload; then AddNewRecord blank records are prepended, and UIData
    ''' receives matching entries at the same positions so DataBind can pair them by index.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As New List(Of Collections.Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim EducationTableControlRepeater__ControlRef As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
            If EducationTableControlRepeater__ControlRef Is Nothing Then
                Return
            End If

            Dim EducationTableControlRow__ControlRef As EducationTableControlRow
            	
            For Each repItem As RepeaterItem In EducationTableControlRepeater__ControlRef.Items
                ' Loop through all rows in the table and collect the new records.
                EducationTableControlRow__ControlRef = CType(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                ' Hidden new rows are not collected, which is how DeleteSelectedRecords removes an
                ' unsaved row: it only hides it.
                If EducationTableControlRow__ControlRef.Visible AndAlso EducationTableControlRow__ControlRef.IsNewRecord() Then
                    Dim rec As EducationRecord = New EducationRecord()

                    ' Empty text boxes are skipped so the new record keeps its default for that
                    ' field; Parse converts the text to the column's type.
                    If EducationTableControlRow__ControlRef.AttendedFrom.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.AttendedFrom.Text, EducationTable.AttendedFrom)
                    End If
                    If EducationTableControlRow__ControlRef.AttendedTo.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.AttendedTo.Text, EducationTable.AttendedTo)
                    End If
                    If EducationTableControlRow__ControlRef.CreditHoursCompleted.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.CreditHoursCompleted.Text, EducationTable.CreditHoursCompleted)
                    End If
                    If EducationTableControlRow__ControlRef.Graduate.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.Graduate.Text, EducationTable.Graduate)
                    End If
                    If EducationTableControlRow__ControlRef.Major.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.Major.Text, EducationTable.Major)
                    End If
                    If EducationTableControlRow__ControlRef.Minor.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.Minor.Text, EducationTable.Minor)
                    End If
                    If EducationTableControlRow__ControlRef.SchoolLocation.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.SchoolLocation.Text, EducationTable.SchoolLocation)
                    End If
                    If EducationTableControlRow__ControlRef.SchoolName.Text <> "" Then
                        rec.Parse(EducationTableControlRow__ControlRef.SchoolName.Text, EducationTable.SchoolName)
                    End If
                    ' The preserved UI data is queued in step with the record so both lists keep
                    ' the same order.
                    newUIDataList.Add(EducationTableControlRow__ControlRef.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        For index As Integer = 1 To Me.AddNewRecord
            				
            ' Each requested blank row is inserted at index 0. Example: AddNewRecord 2 with one
            ' collected row gives blank, blank, collected, then the existing records.
            newRecordList.Insert(0, New EducationRecord())
            newUIDataList.Insert(0, New Hashtable())

        Next
        ' Reset to 0 so the same blank rows are not added again on the next load.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        if newRecordList.Count > 0 Then
            ' Copies the current records into a list; LoadData has set DataSource before calling
            ' here, so the copy has a source on both of its paths.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
        End If

        If newUIDataList.Count > 0 Then
            ' UIData entries are inserted at the front in the same order as the records, keeping
            ' DataBind's index pairing correct.
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub

    ''' <summary>
    ''' Appends the row's ID in brackets to a comma-separated list, for example [5],[9]; new rows
    ''' are skipped because nothing stored exists to delete. The brackets let InDeletedRecordIds
    ''' test membership with a substring search without 1 matching [12].
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

         ' VB string concatenation treats Nothing as empty, so the first ID needs no special case.
         Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

     ''' <summary>
     ''' Looks for the bracketed ID anywhere in the list; an empty or Nothing list means no row is
     ''' pending deletion.
     ''' </summary>
     Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    ''' <summary>
    ''' Travels across postbacks in view state and across redirects in session; SaveData sets it to
    ''' Nothing once the deletions have run.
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

		
    ''' <summary>
    ''' Reloads and rebinds late in the page cycle, after every event handler has adjusted paging,
    ''' sort or DataChanged, so a single load reflects all changes made during the request. It is
    ''' skipped when ErrorOnPage is set so the user's input stays on screen, and any exception
    ''' becomes a script alert rather than an error page.
    ''' </summary>
    protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

        Try
            ' The transaction spans the reload and bind, and EndTransaction in Finally runs
            ' whether they succeed or throw.
            DbUtils.StartTransaction
            
            RegisterPostback()

            ' IsPageRefresh, DataChanged and ResetData are the three triggers for a reload;
            ' without any of them the grid keeps what view state restored.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data again.
                Me.LoadData
                Me.DataBind
            End If

        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ''' <summary>
    ''' Copies the dropdown value, sort XML, page index, page size and deferred deletions into
    ''' session so Init can restore them when the user comes back to this page; DataBind removes
    ''' them again.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
  
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        If Not Me.CurrentSortOrder Is Nothing Then
            ' The sort is stored as XML, the same format Init and ResetControl read with
            ' FromXmlString.
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ''' <summary>
    ''' Unlike SaveControlsToSession this runs on every Load and stores only the dropdown value and
    ''' the current page path.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()

        ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        ' Save the Active Page, to use it in autocomplete functions
        HttpContext.Current.Session("AppRelativeVirtualPath") =  Page.AppRelativeVirtualPath
        
    End Sub

    ''' <summary>
    ''' Removes exactly the keys SaveControlsToSession writes, after letting the base class clear
    ''' its own.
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
    ''' Restores sort, page index, page size and deferred deletions on postback. In Infinite
    ''' Pagination mode the view-state page index is ignored, and in Infinite Pagination Mobile mode
    ''' it is reset to 0 unless the query string contains InfiIframe; the mode is read from a
    ''' _Summary text box inside the Pagination control.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)

        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            ' The sort is restored from its XML form; a missing or blank entry falls back to a new
            ' OrderBy so CurrentSortOrder is never left unset.
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If


        Dim pageSizecontainer As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim pageSizeDisplayType As String = ""
    
        If Not pageSizecontainer Is Nothing Then
            ' Retrieve Pagination data from the shared hidden fields 
            Dim pageSizeDisplay As System.Web.UI.Control = pageSizecontainer.FindControl("_Summary")
            If Not pageSizeDisplay Is Nothing Then
                If CType(pageSizeDisplay, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                     pageSizeDisplayType = "Infinite Pagination"
                End If
                If CType(pageSizeDisplay, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                     pageSizeDisplayType = "Infinite Pagination Mobile"
                End If
            End If
        End If
        If Not pageSizeDisplayType.Equals("Infinite Pagination") Then
            If not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso pageSizeDisplayType.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            Dim pageIndexValue As String = CStr(ViewState("Page_Index"))
            If pageIndexValue IsNot Nothing Then
                ' Page_Index is saved as an Integer; CStr and CInt carry it through text, and a
                ' missing entry leaves the value set during Init.
                Me.PageIndex = CInt(pageIndexValue)
            End If
        End If
        
        Dim pageSizeValue As String = CStr(ViewState("Page_Size"))
        If pageSizeValue IsNot Nothing Then
            Me.PageSize = CInt(pageSizeValue)
        End If

        ' CType on a missing entry yields Nothing, which means no rows are pending deletion.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    ''' <summary>
    ''' Writes the entries before calling the base, because the base serializes the ViewState
    ''' collection; anything added after that call would not be saved.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
		
        If Me.CurrentSortOrder IsNot Nothing Then
            ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()

    End Function

    Public Overridable Sub SetExcelButton()

    End Sub

    Public Overridable Sub SetImportButton()
		
        ' Points the import page at the Education table; the relative path resolves from this
        ' page's folder.
        ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Education"
        
        ' The client click opens the encrypted import URL in a 700 by 500 popup centred on the
        ' screen and returns false, which cancels the button's own postback.
        ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    End Sub

    ''' <summary>
    ''' Builds the add-education URL; the {ApplicationsRecordControl:FV:ID} token is left for
    ''' EvaluateExpressions on this control and then on the page to fill in, after which popup style
    ''' and the postback tracker's client ID are appended in encrypted form. The script returns
    ''' false so the button does not post back, and any error leaves the button without the script.
    ''' </summary>
    Public Overridable Sub SetNewButton()
        Try
            Dim qs As String = "../Education/Add-Education.aspx?ApplicationID={ApplicationsRecordControl:FV:ID}&TabVisible=False&SaveAndNewVisible=False"
            qs = ModifyRedirectUrl(qs, "", True)
            qs = Page.ModifyRedirectUrl(qs, "", True)
            qs &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID, True)
            Dim script As String = ""
            script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID & "'), '" & qs & "', true, event);"
            Me.NewButton.Attributes("onClick") = script & "return false;"
        Catch ex As Exception
        End Try
    End Sub

    Public Overridable Sub SetPDFButton()

    End Sub

    Public Overridable Sub SetWordButton()

    End Sub

    Public Overridable Sub SetActions1Button()

    End Sub

    Public Overridable Sub SetFilters1Button()

        Dim filtersButton As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        ' Only sets the arrow image on the filters theme button; the path is relative to this
        ' page's folder.
        filtersButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

    End Sub

    ''' <summary>
    ''' Pager handlers only change paging state and set DataChanged; the reload happens in
    ''' PreRender. On error they set ErrorOnPage, which suppresses that reload, and show the message
    ''' as an alert.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            Me.PageIndex = 0

            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' The last page index is not computed here; LoadData works it out from the record count when
    ''' DisplayLastPage is set.
    ''' </summary>
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            Me.DisplayLastPage = True

            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' The index is raised without an upper bound here; Next is disabled on the last page, and a
    ''' page past the end returns no stored rows, which makes LoadData switch to the last page.
    ''' </summary>
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            Me.PageIndex = Me.PageIndex + 1

            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Reads the new page size and the typed page number. Example: a page box holding 3 becomes
    ''' PageIndex 2; Integer.Parse throws on non-numeric text, which ends up as an alert.
    ''' </summary>
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' Reloads only when not already on the first page, so a click there changes nothing.
            If Me.PageIndex > 0 Then
                Me.PageIndex = Me.PageIndex - 1
                Me.DataChanged = True
            End If

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Exports every matching row, not just the current page, using the grid's filter and sort.
    ''' Above 10000 rows it streams CSV in chunks of the exporter's pageSize; otherwise it builds a
    ''' formatted workbook. Both loops stop on a Nothing chunk or on one shorter than pageSize.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
            DbUtils.StartTransaction
    
            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim SortOrderObj As OrderBy = Nothing

            SortOrderObj = Me.CreateOrderBy()

            Dim bDone As Boolean = False
            Dim currentValue As Object = ""
            Dim total As Integer = 0
            Dim filter As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()
            ' Setting TotalRecords also recomputes TotalPages from the current PageSize.
            Me.TotalRecords = EducationTable.GetRecordCount(filter, wc)
            If Me.TotalRecords > 10000 Then
                ' The trailing Nothing in this array is skipped by the Is Nothing check in the
                ' write loop.
                Dim columns as BaseClasses.Data.BaseColumn() = { EducationTable.SchoolName, EducationTable.SchoolLocation, EducationTable.AttendedFrom, EducationTable.AttendedTo, EducationTable.CreditHoursCompleted, EducationTable.Graduate, EducationTable.Major, EducationTable.Minor, Nothing}
                Dim ex As ExportDataToCSV = New ExportDataToCSV(EducationTable.Instance, wc, SortOrderObj, columns)

                ' Starts the CSV response before any rows are fetched, so rows are written out
                ' chunk by chunk rather than built up in memory.
                ex.StartExport(Me.Page.Response, True)

                Dim data As DataForExport = New DataForExport(EducationTable.Instance, wc, SortOrderObj, columns, filter)
                While bDone = False
                    Dim records As ArrayList = data.GetRows(ex.pageSize)
                    If records Is Nothing Then
                        Exit While
                    End If
                    total = records.Count
                    For Each record As BaseClasses.Data.BaseRecord In records
                        'for every column from this table to export
                        For Each exportColumn As BaseClasses.Data.BaseColumn In data.ColumnList
                            If exportColumn Is Nothing Then
                                Continue For
                            End If

                            If Not data.IncludeInExport(exportColumn) Then
                                Continue For
                            End If
                            ' Each value is written as text, with IsString telling the writer
                            ' whether the column holds text.
                            currentValue = record.GetValue(exportColumn).ToString()
                            ex.WriteColumnData(currentValue, data.IsString(exportColumn))

                        Next
                        ex.WriteNewRow()

                    Next
                    ' A short chunk means the data has run out. Example: a pageSize of 1000 with
                    ' 10500 rows gives ten full chunks and one of 500, which ends the loop without
                    ' another query.
                    If total < ex.pageSize
                        ' no need for more queries
                        bDone = True
                    End If
                End While
                ex.FinishExport(Me.Page.Response)
            Else
                ' Export the records using Excel
                Dim excelNormal As ExportDataToExcel = New ExportDataToExcel(EducationTable.Instance, wc, SortOrderObj)
                ' Stop if the Response not initialized
                If Me.Page.Response Is Nothing Then
                    ' Without a Response there is nowhere to write the workbook, so the export
                    ' stops before building it.
                    Return
                End If
                excelNormal.CreateExcelBook

                Dim sizeExcell As Integer = 0
                Dim indexCell As Integer = 0
                Dim dataS As DataForExport = New DataForExport(EducationTable.Instance, wc, SortOrderObj, Nothing, filter)
                ' Each ExcelColumn pairs a column with a display-format name that drives the cell
                ' format and data type: dates use Short Date, credit hours Standard, and text
                ' Default.
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.SchoolName, "Default"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.SchoolLocation, "Default"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.AttendedFrom, "Short Date"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.AttendedTo, "Short Date"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.CreditHoursCompleted, "Standard"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.Graduate, "Default"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.Major, "Default"))
                dataS.ColumnList.Add(New ExcelColumn(EducationTable.Minor, "Default"))

                ' Header pass: columns that IncludeInExport rejects get no header, and indexCell
                ' counts only included columns, so the row pass below lines cells up under the
                ' same headers.
                For Each excelCol As ExcelColumn In dataS.ColumnList
                    sizeExcell = excelNormal.GetExcelCellWidth(excelCol)
                    If Not dataS.IncludeInExport(excelCol) Then
                        Continue For
                    End If

                    excelNormal.AddColumnToExcelBook(indexCell, excelCol.ToString(), excelNormal.GetExcelDataType(excelCol), sizeExcell, excelNormal.GetDisplayFormat(excelCol))

                    indexCell += 1
                Next

                While bDone = False

                    Dim rowList As ArrayList = dataS.GetRows(excelNormal.pageSize)
                    If rowList Is Nothing Then
                        Exit While
                    End If
                    total = rowList.Count

                    For Each record As BaseClasses.Data.BaseRecord In rowList
                        excelNormal.AddRowToExcelBook()

                        ' indexCell restarts at 0 for every row and skips excluded columns exactly
                        ' as the header pass did.
                        indexCell = 0
                        For Each excelCol As ExcelColumn In dataS.ColumnList

                            If Not dataS.IncludeInExport(excelCol) Then
                                Continue For
                            End If
                            ' Foreign-key columns set to display-as show the related record's
                            ' display text from GetDFKA, falling back to the record's formatted
                            ' value when that returns Nothing.
                            Dim isFK As Boolean = excelCol.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(excelCol.DisplayColumn)
                            If isFK AndAlso excelCol.DisplayColumn.IsApplyDisplayAs Then
                                currentValue = EducationTable.GetDFKA(record.GetValue(excelCol.DisplayColumn).ToString(), excelCol.DisplayColumn, Nothing)
                                If currentValue Is Nothing Then
                                    currentValue = record.Format(excelCol.DisplayColumn)
                                End If
                            Else
                                currentValue = excelNormal.GetValueForExcelExport(excelCol, record)
                            End If

                            excelNormal.AddCellToExcelRow(indexCell, excelNormal.GetExcelDataType(excelCol), currentValue, excelCol.DisplayFormat)
                            indexCell += 1

                        Next
                    Next
                    If total < excelNormal.pageSize
                        ' no need for more queries
                        bDone = True
                    End If

                End While
                ' The workbook is written to the Response only after every chunk has been added.
                excelNormal.SaveExcelBook(Me.Page.Response)
            End If
            
        Catch ex As Exception
        
            ' RollBackTransaction undoes the transaction started above before ErrorOnPage and the
            ' alert report the failure.
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' The import itself happens in the popup opened by SetImportButton's script, which
            ' returns false so this handler is normally not reached from that click.
            DbUtils.StartTransaction
  
            
        Catch ex As Exception
        
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Server-side route to the add page: forwards any incoming RedirectStyle, evaluates URL tokens
    ''' inside a transaction and stops with an alert if that fails, asks the page to save controls
    ''' to session so this grid's state can be restored later, then registers a startup script that
    ''' opens the popup.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Dim qs As String = "../Education/Add-Education.aspx?ApplicationID={ApplicationsRecordControl:FV:ID}&TabVisible=False&SaveAndNewVisible=False"
        If Page.Request("RedirectStyle") <> "" Then
            qs = qs & "&RedirectStyle=" & Page.Request("RedirectStyle")
        End If
        Dim bDoTransfer As Boolean = True
        Dim destinationFormId As String = ""
        Try
            DbUtils.StartTransaction
            qs = ModifyRedirectUrl(qs, "", True)
            ' The control evaluates tokens addressed to it first, and the page then resolves the
            ' rest, including the ApplicationsRecordControl token.
            qs = Page.ModifyRedirectUrl(qs, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            bDoTransfer = False
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        ' bDoTransfer is False only when evaluation threw, so no popup script is registered after
        ' an error.
        If Not bDoTransfer Then
            Return
        End If

        ' Specify the navigation mode and style.
        Me.Page.ShouldSaveControlsToSession = True
        
        qs &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID, True)
        Dim script As String = ""

        ' JavaScriptStringEncode escapes the URL so it cannot break out of the single-quoted
        ' script literal.
        script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(qs) & "', true, event);"
    
        ' Registered as a startup script so the popup opens when the response reaches the browser;
        ' the key NewButton_Click keeps it from being registered twice in one response.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", script, True)

    End Sub

    ''' <summary>
    ''' Builds a PDF of every matching row in pages of 5000 using a report template file that sits
    ''' beside the page, then sends it as Education.pdf.
    ''' </summary>
    Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
            DbUtils.StartTransaction
    
            Dim report As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport
            report.SpecificReportFileName = Page.Server.MapPath( "Show-Applications.PDFButton.report")
            report.Title = "Education"
            ' Each column's key, such as ${SchoolName}, must match the key passed to AddData for
            ' every row below; the last number is the column width.
            report.AddColumn(EducationTable.SchoolName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.SchoolLocation.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolLocation}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.AttendedFrom.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedFrom}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(EducationTable.AttendedTo.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedTo}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(EducationTable.CreditHoursCompleted.Name, ReportTools.Shared.ReportEnum.Align.RightAlign, "${CreditHoursCompleted}", ReportTools.Shared.ReportEnum.Align.RightAlign, 20)
            report.AddColumn(EducationTable.Graduate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Graduate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
            report.AddColumn(EducationTable.Major.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Major}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.Minor.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Minor}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
    
            ' Setup the sorting and put the HTML result into the reportLabel
            Dim reportPageSize As Integer = 5000
            Dim recCount As Integer = 0
            report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
            ' Get SortOrder Collection if user has selected to sort some specific column
            ' otherwise get the default sort collection
            Dim wc As WhereClause = CreateWhereClause()
            Dim SortOrderObj As OrderBy = CreateOrderBy()

            Dim join As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()

            Dim index As Integer = 0
            Dim totalRecordCount As Integer = EducationTable.GetRecordCount(join, wc)
            Dim cList As ColumnList = EducationTable.GetColumnList()
            Dim rList As EducationRecord() = Nothing
            Do
                ' index here is a page number passed to GetRecords, not a row offset.
                rList = EducationTable.GetRecords(join, wc, SortOrderObj, index, reportPageSize)
                ' The loop ends when a fetch returns Nothing, when RunQuery is False, or when
                ' recCount reaches the count taken before the loop. Example: 12000 rows are read
                ' as pages 0, 1 and 2 holding 5000, 5000 and 2000.
                If (rList IsNot Nothing) AndAlso (rList.Length > 0) AndAlso (wc.RunQuery) Then
                    For Each rec As EducationRecord In rList
                        report.AddData("${SchoolName}", rec.Format(EducationTable.SchoolName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${SchoolLocation}", rec.Format(EducationTable.SchoolLocation), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AttendedFrom}", rec.Format(EducationTable.AttendedFrom), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AttendedTo}", rec.Format(EducationTable.AttendedTo), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${CreditHoursCompleted}", rec.Format(EducationTable.CreditHoursCompleted), ReportTools.Shared.ReportEnum.Align.RightAlign, 300)
                        report.AddData("${Graduate}", rec.Format(EducationTable.Graduate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Major}", rec.Format(EducationTable.Major), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Minor}", rec.Format(EducationTable.Minor), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.WriteRow()
                    Next
                    index += 1
                    recCount += rList.Length
                End If
            Loop While (rList IsNot Nothing AndAlso recCount < totalRecordCount AndAlso wc.RunQuery)
            ' Close finishes the document so ReportInByteArray holds the complete PDF before it is
            ' written to the response.
            report.Close()

            ' Setup the Response headers and write out the report PDF.
            NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title & ".pdf", report.ReportInByteArray, 0, True)
    
        Catch ex As Exception
        
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the PDF export, but the report is saved as a Word document and sent as
    ''' Education.doc.
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
            DbUtils.StartTransaction
    
            Dim report As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport
            report.SpecificReportFileName = Page.Server.MapPath("Show-Applications.WordButton.word")
            report.Title = "Education"
            report.AddColumn(EducationTable.SchoolName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.SchoolLocation.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolLocation}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.AttendedFrom.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedFrom}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(EducationTable.AttendedTo.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedTo}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
            report.AddColumn(EducationTable.CreditHoursCompleted.Name, ReportTools.Shared.ReportEnum.Align.RightAlign, "${CreditHoursCompleted}", ReportTools.Shared.ReportEnum.Align.RightAlign, 20)
            report.AddColumn(EducationTable.Graduate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Graduate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
            report.AddColumn(EducationTable.Major.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Major}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            report.AddColumn(EducationTable.Minor.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Minor}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
            ' Get SortOrder Collection if user has selected to sort some specific column
            ' otherwise get the default sort collection
            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim SortOrderObj As OrderBy = Me.CreateOrderBy()

            Dim join As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()

            ' Setup the sorting and put the HTML result into the reportLabel
            Dim reportPageSize As Integer = 5000
            Dim index As Integer = 0
            Dim recCount As Integer = 0
            Dim totalRecordCount As Integer = EducationTable.GetRecordCount(join, wc)
            report.Page = Me.Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
            report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
            Dim cList As ColumnList = EducationTable.GetColumnList()
            Dim rList As EducationRecord() = Nothing
            Do
                rList = EducationTable.GetRecords(join, wc, SortOrderObj, index, reportPageSize)
                If (rList IsNot Nothing) AndAlso (rList.Length > 0) AndAlso (wc.RunQuery) Then
                    For Each rec As EducationRecord In rList
                        report.AddData("${SchoolName}", rec.Format(EducationTable.SchoolName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${SchoolLocation}", rec.Format(EducationTable.SchoolLocation), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AttendedFrom}", rec.Format(EducationTable.AttendedFrom), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${AttendedTo}", rec.Format(EducationTable.AttendedTo), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${CreditHoursCompleted}", rec.Format(EducationTable.CreditHoursCompleted), ReportTools.Shared.ReportEnum.Align.RightAlign, 300)
                        report.AddData("${Graduate}", rec.Format(EducationTable.Graduate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Major}", rec.Format(EducationTable.Major), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.AddData("${Minor}", rec.Format(EducationTable.Minor), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                        report.WriteRow()
                    Next
                    index += 1
                    recCount += rList.Length
                End If
            Loop While (rList IsNot Nothing) AndAlso (recCount < totalRecordCount) AndAlso (wc.RunQuery)

            ' save must run before ReportInByteArray is read so the attachment holds the finished
            ' document.
            report.save()
            
            ' Setup the Response headers and write out the report Word.
            NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title & ".doc", report.ReportInByteArray, 0, True)
    
        Catch ex As Exception
        
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try


        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Turns the dropdown value into a one-column sort. Example: SchoolName Desc is upper-cased to
    ''' SCHOOLNAME DESC, the last word is removed to leave SCHOOLNAME, which is matched
    ''' case-insensitively against column Names and replaced by that column's InternalName; the sort
    ''' is then reset and the column added descending.
    ''' </summary>
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(sender as Object, args as System.EventArgs)
        Dim sortColumnName as String 
        sortColumnName = OrderSort1.SelectedValue.ToUpper()
        ' Split on a single space; the last element is the direction word used below.
        Dim words as String() = Split(sortColumnName, " ", -1, CompareMethod.Binary)
        If sortColumnName <> "" Then
            sortColumnName = sortColumnName.Replace(words(words.Length -1), "").TrimEnd()
            For Each col As BaseClasses.Data.BaseColumn in EducationTable.GetColumns()
                If col.Name.ToUpper() = sortColumnName Then
                   sortColumnName = col.InternalName.ToString()
                End If    
            Next
        End If
        Dim currentColumnInSort As OrderByItem = CurrentSortOrder.Find(EducationTable.GetColumnByName(sortColumnName))
        If currentColumnInSort Is Nothing Or Not CurrentSortOrder.Items Is Nothing Then
            If EducationTable.GetColumnByName(sortColumnName) IsNot Nothing Then
                ' Existing sort items are cleared only when the parsed name resolves to a column,
                ' so a value that matches no column leaves the previous sort in place.
                Me.CurrentSortOrder.Reset()
            End If
            ' A GeoOrderBy is swapped for a plain OrderBy so an ordinary column sort can be added
            ' to it.
            If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If

            If sortColumnName <> "--PLEASE_SELECT--" AndAlso EducationTable.GetColumnByName(sortColumnName) IsNot Nothing Then
                If words(words.Length -1).Contains("ASC") Then
                    Me.CurrentSortOrder.Add(EducationTable.GetColumnByName(sortColumnName), OrderByItem.OrderDir.Asc)
                ElseIf words(words.Length -1).Contains("DESC") Then
                    Me.CurrentSortOrder.Add(EducationTable.GetColumnByName(sortColumnName), OrderByItem.OrderDir.Desc)
                End If
            End If
        End If
        ' DataChanged is set in every case, so PreRender reloads the grid with whatever sort is
        ' now in place.
        Me.DataChanged = True

    End Sub

    ''' <summary>
    ''' This grid has no row selection, so the result is Nothing; EvaluateExpressions therefore
    ''' throws the no-record-selected error whenever a URL addressed to this control contains a
    ''' token.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
		
        Return Nothing
		
    End Function

    ''' <summary>
    ''' Returns an empty array, so DeleteSelectedRecords throws its no-record-selected error unless
    ''' an override supplies selected rows.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()
		
        Dim coll As New ArrayList()
        Return DirectCast(coll.ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())
		
    End Function

    ''' <summary>
    ''' Deferred mode hides the rows and queues the stored ones for SaveData; immediate mode deletes
    ''' each row now and forces a reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList As EducationTableControlRow() = Me.GetSelectedRecordControls()
            
        If recList.Length = 0 Then
            ' The localized error message is thrown to the caller when no row is selected.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
            
        For Each recCtl As EducationTableControlRow In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                
                End If
                ' Hidden rows are skipped by SaveData's save branch and by AddNewRecords, so a
                ' hidden new row simply disappears.
                recCtl.Visible = False
            
            Else
            
                recCtl.Delete()
            
                ' Setting the DataChanged to True results in the page being refreshed with the
                ' most recent data from the database. This happens in PreRender event based
                ' on the current sort, search and filter criteria.
                Me.DataChanged = True
                ' ResetData also stops AddNewRecords from re-collecting rows still on screen as
                ' new.
                Me.ResetData = True
            
            End If
        Next
			
    End Sub

    Public Overridable Function GetRecordControls() As EducationTableControlRow()
        ' Finds every control named EducationTableControlRow anywhere beneath this control and
        ' casts each, so a control with that ID of another type would throw here.
        Dim recCtrls() As System.Web.UI.Control = MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
        Dim recList As New List(Of EducationTableControlRow)
        For Each recCtrl As System.Web.UI.Control In recCtrls
            recList.Add(CType(recCtrl, EducationTableControlRow))
        Next
        Return recList.ToArray()
    End Function

    ' Create Set, Get methods for each of the Properties
    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' URL tokens are resolved by the page with this control passed as context.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
        ' Same as above, with includeSession passed on to the page's evaluation.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
		
    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' Only URLs carrying tokens addressed to this control are processed; other URLs are
        ' returned unchanged.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
            ' A token in the URL with no selected row throws the localized no-record-selected
            ' error.
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As EducationRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
        
    End Function

    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As EducationRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' includeSession chooses the overload, and the False branch passes False explicitly.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End If
        Return url
        
    End Function
		
    ''' <summary>
    ''' Lazy count: -1 means unknown, so the first read runs a count query with the current join and
    ''' where clause and caches the result. Setting the value also sets TotalPages when PageSize is
    ''' above zero; for example 23 records at page size 10 gives 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = EducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    ''' <summary>
    ''' -1 is the not-yet-counted marker; LoadData sets the field to 0 when the query is skipped.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    ''' <summary>
    ''' Computed from TotalRecords on first read when still -1; 0 records gives 0 pages, which
    ''' disables Next and Last in BindPaginationControls.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            If Me._TotalPages < 0 Then
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Protected _TotalPages As Integer = -1

    ''' <summary>
    ''' Set by the Last button and by LoadData's retry after an empty page; LoadData then derives
    ''' the last page index from the record count.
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
    ''' Typed view over the base class's _DataSource field; being Shadows, it is used only when the
    ''' control is referenced as this type.
    ''' </summary>
    Public Shadows Property DataSource() As EducationRecord()
        Get
            Return CType(Me._DataSource, EducationRecord())
        End Get
        Set(ByVal value As EducationRecord())
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these accessors searches the control tree by ID on every call, so a missing ID in
    ''' the template yields Nothing and repeated calls repeat the search.
    ''' </summary>
    Public ReadOnly Property Actions1Button() as IThemeButtonWithArrow
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
        End Get
    End Property
    Public ReadOnly Property ExcelButton() as System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property Filters1Button() as IThemeButtonWithArrow
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        End Get
    End Property
    Public ReadOnly Property ImportButton() as System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property NewButton() as System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property OrderSort1() as System.Web.UI.WebControls.DropDownList
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property
    ''' <summary>
    ''' The pager is used through IPaginationModern, whose buttons, page box and size box the pager
    ''' handlers and BindPaginationControls read and set.
    ''' </summary>
    Public ReadOnly Property Pagination() as IPaginationModern
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property
    Public ReadOnly Property PDFButton() as System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property SortByLabel1() as System.Web.UI.WebControls.Label
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
        End Get
    End Property
    Public ReadOnly Property WordButton() as System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    ''' <summary>
    ''' Casts the base Page to BaseApplicationPage for its helpers such as encryption, expression
    ''' evaluation and the ErrorOnPage flag; CType throws InvalidCastException if the control sits
    ''' on a page of another type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

End Namespace
