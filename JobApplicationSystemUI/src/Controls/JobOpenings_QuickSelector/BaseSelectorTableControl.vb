' Lists JobOpenings records in a quick-selector table, filtered by a search box and URL
' parameters, sorted and paged, with rows bound through a repeater. Control_Init restores search
' text, sort order and paging from session; Control_Load wires the pagination and button handlers.
' The click handlers only change PageIndex, DisplayLastPage or DataChanged, and the reload happens
' later in Control_PreRender, which runs LoadData and then DataBind inside a transaction. LoadData
' builds the join, where and order-by objects and fetches a page through GetRecords. Sort order,
' page index, page size and deferred-deletion ids travel between requests in view state and
' session. The URL parameters IndexField, Formula and DFKA decide which columns are searched,
' sorted and shown.
#Region "Imports statements"

Option Strict On
Imports System.Data.Common
Imports System.Text
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

#End Region

Namespace Controls.JobOpenings_QuickSelector

''' <summary>
''' Table control behind the JobOpenings quick selector. Row controls are SelectorTableControlRow
''' instances found by ID, and the record array lives in the shadowed DataSource property.
''' </summary>
Public Class BaseSelectorTableControl
        Inherits BaseApplicationTableControl

    ''' <summary>
    ''' The delegate is bound to whichever EvaluateFormula overload matches its signature. Because
    ''' the overloads are Overridable, a subclass override is the one that gets invoked through it.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"


#Region "Handlers for Ajax support"


#End Region

#Region "Control Event Handlers"

    ''' <summary>
    ''' Runs on Init, which in ASP.NET comes before LoadViewState. On a postback, the sort order,
    ''' page index and page size that LoadViewState restores therefore replace the values set here.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.Init

        Dim searchText As String

        ' Set default search text
        If Not Me.Page.IsPostBack Then
            ' Search text is restored only on the first request. On a postback the textbox keeps
            ' its posted value.
            searchText = ""
            If (Me.InSession(Me.Search)) Then
                searchText = Me.GetFromSession(Me.Search)
            End If
            ' The hint text is treated as no search. For example, a session value of "Search for",
            ' or the localized ellipsis hint in any case, is reset to empty so it never becomes a
            ' search term.
            If (Utils.StringUtils.InvariantEquals(searchText, "Search for", True) Or Utils.StringUtils.InvariantEquals(searchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                searchText = ""
            End If

            ' The textbox is written only when there is real text, so an empty session value
            ' leaves the markup default untouched.
            If Not (searchText = "") Then
                Me.Search.Text = searchText
            End If
        End If

        ' Populate the CurrentSortOrder field with the default sort order
        ' This code is called only when there is no current sort order.
        If Me.InSession(Me, "Order_By") Then
            ' A sort order saved to session as XML by SaveControlsToSession takes priority over
            ' building a default one.
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            ' When the new sort order has no items, it is seeded from the columns named in the
            ' URL.
            Me.CurrentSortOrder = New OrderBy(True, False)
            ' If no default sort order is specified, use the column list compiled from url
            ' parameters, or if these columns are not available use the 
            ' primary key columns
            If (Me.CurrentSortOrder.Items.Length = 0) Then
                ' Formula or DFKA columns are tried first. Only when neither yields a column does
                ' the IndexField column become the sort key.
                Dim colList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                If (colList.Count = 0) Then
                    colList = Me.GetColumnListFromURLParameters(True, False)
                End If
                For Each col As BaseColumn In colList
                    ' Add in the order by col is not a longtext and password col
                    If col.ColumnType.ToString() <> "Very_Large_String" AndAlso col.ColumnType.ToString() <> "Password" Then
                        Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
                    End If
                Next
            End If
        End If

        ' Setup default pagination settings

        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' The session defaults give 10 rows per page starting at page index 0 when nothing was
        ' saved.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MyBase.Load

        ' Stores the current search text and the page's app-relative path in session on every
        ' load, before any handlers are attached.
        Me.SaveControlsToSession_Ajax()
        ' Setup the pagination events.
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click


        Dim startText As String = ""

        startText = ""


        ' Setup the event handlers.

        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        ' The theme buttons wrap an inner Button, and the click handler is attached to that inner
        ' control.
        AddHandler AddButton.Button.Click, AddressOf AddButton_Click
        AddHandler ClearButton.Button.Click, AddressOf ClearButton_Click
        AddHandler CommitButton.Button.Click, AddressOf CommitButton_Click


        ' Emits a startup script that calls setSearchBoxText with the localized hint and the
        ' textbox client ID. That hint is the same text Control_Init and CreateWhereClause strip
        ' out of the search value.
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Me.Search.ClientID & """);", True)

    End Sub


#End Region

#End Region

#Region "Methods"


    ''' <summary>
    ''' Fills DataSource for the current page. It takes the where clause, sort order and page
    ''' settings, handles the show-last-page and empty-page cases, and finally prepends any blank
    ''' rows for new records.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
            ' CreateCompoundJoinFilter returns an empty filter here; subclasses may override it to
            ' add joins.
            Dim join As CompoundFilter = CreateCompoundJoinFilter()
            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            If (wc IsNot Nothing) Then
                ' A where clause that says not to run its query still produces an empty array.
                ' AddNewRecords is still called so blank new rows appear.
                If Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    ' Add records to the list if necessary.
                    Me.DataSource = DirectCast(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                    Me.AddNewRecords()

                    ' Setting both totals to 0, rather than leaving the -1 "unknown" value, makes
                    ' BindPaginationControls disable the Next and Last buttons.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return

                End If

            End If

            ' Use the column list and the order by clause specified in the query string
            ' parameters to specify a sort order.
            Dim orderBy As OrderBy = CreateOrderBy()
            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Get the total number of records (primary table) to be fetched.

            If (Me.DisplayLastPage) Then
                ' Uses the cached total when one is known and otherwise counts records. For
                ' example, 23 records with PageSize 10 gives Ceiling(2.3) = 3 pages and PageIndex
                ' 2. Zero records gives PageIndex -1, which the next lines clamp to 0.
                Dim recordCount As Integer = If((Me._TotalRecords < 0), Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                Dim totalPages As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
                Me.PageIndex = totalPages - 1
            End If

            ' Adjust the pageindex so that it is inside the range
            If (Me.PageIndex < 0) Then Me.PageIndex = 0
            ' The index and size are clamped so the fetch below never asks for a negative page or
            ' a zero-row page.
            If (Me.PageSize < 1) Then Me.PageSize = 1
            Dim recList As ArrayList
            ' While blank rows are being added, the page is rebuilt from the existing row controls
            ' instead of the database. Values the user already typed into those rows therefore
            ' survive.
            If (Me.AddNewRecord > 0) Then
                recList = New ArrayList()
                Dim recCtl As SelectorTableControlRow
                For Each recCtl In Me.GetRecordControls()
                    ' Rows that are already new are skipped here, because AddNewRecords re-adds
                    ' them at the front with their preserved UI data.
                    If Not recCtl.IsNewRecord Then
                        recCtl.DataSource = recCtl.GetRecord()
                        recCtl.GetUIData()
                        recList.Add(recCtl.DataSource)
                        ' UIData is kept parallel to DataSource, one entry per row in the same
                        ' order, so DataBind can give each row its previous input.
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(recList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
            Else
                ' Fetch records in the range [pageIndex*pageSize,(pageIndex+1)*pagesize)
                Me.DataSource = Me.GetRecords(join, wc, orderBy, Me.PageIndex, Me.PageSize)
            End If
            ' Check if deletion has happened and as a result the last page
            ' is deleted. If so, then reload the data again.
            If (DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage) Then
                ' An empty page, for example after deletions removed the last page, triggers one
                ' retry on the last page. The retry cannot recurse again, because DisplayLastPage
                ' is now True. For example, PageIndex 3 with only 3 pages left reloads at index 2.
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If
            ' Runs on the normal path too, so new rows are always placed ahead of fetched records.
            Me.AddNewRecords()

        Catch ex As Exception
            ' The rethrown exception carries the original message with any inner message appended.
            ' Its inner exception is the original's inner exception. Control_PreRender catches it
            ' and shows the message as an alert.
            Dim exceptionMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                exceptionMessage = exceptionMessage & " InnerException: " & ex.InnerException.Message
            End If

            Throw New Exception(exceptionMessage, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' When the URL names no columns, or its columns include the primary key, full records come
    ''' from BaseJobOpeningsTable. Otherwise a JobOpeningsTable instance limited to the URL columns
    ''' returns partial records.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()
        ' if no column in url parameters, load all the columns
        Dim curColumnList As ColumnList = New ColumnList
        ' Passing (True, True) includes the IndexField column plus the Formula or DFKA columns.
        curColumnList = Me.GetColumnListFromURLParameters(True, True)
        If curColumnList.Count = 0 OrElse curColumnList.HasPrimaryKey() Then
            Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        Else
            Dim jobOpeningsTable As JobApplicationSystem.Business.JobOpeningsTable = New JobApplicationSystem.Business.JobOpeningsTable
            jobOpeningsTable.SelectedColumns.Clear()
            jobOpeningsTable.SelectedColumns.AddRange(curColumnList)
            ' This orderBy comes from CreateOrderBy, which returns CurrentSortOrder itself.
            ' Turning off ExpandForeignKeyColums therefore also changes the control's sort order
            ' object for later use.
            orderBy.ExpandForeignKeyColums = False
            ' The where clause is unwrapped with GetFilter, so a WhereClause object must be
            ' supplied on this path.
            Dim recordList As ArrayList = jobOpeningsTable.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
            Return CType(recordList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End If
    End Function

    ''' <summary>
    ''' Branches on the same column list as GetRecords, so the count describes the same record set
    ''' that is fetched.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Dim curColumnList As ColumnList = New ColumnList
        curColumnList = Me.GetColumnListFromURLParameters(True, True)
        If curColumnList.Count = 0 OrElse curColumnList.HasPrimaryKey() Then
            Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecordCount(join, where)
        Else
            Dim jobOpeningsTable As JobApplicationSystem.Business.JobOpeningsTable = New JobApplicationSystem.Business.JobOpeningsTable
            jobOpeningsTable.SelectedColumns.Clear()
            jobOpeningsTable.SelectedColumns.AddRange(curColumnList)
            ' GetRecordListCount is given no order-by, since ordering does not change a count.
            Return CInt(jobOpeningsTable.GetRecordListCount(join, where.GetFilter, Nothing, Nothing))

        End If
    End Function

    ''' <summary>
    ''' Adds columns name from url parameter'IndexField', 'Formula' or 'DFKA' 
    ''' to a column list, and returns the list.
    ''' </summary>
    ''' <param name="includeIndexFieldParameter"></param>
    ''' <param name="includeFormulaAndDFKAParameter"></param>
    ''' <returns></returns>
    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList
        ' Each parameter is detected by its raw presence in the request but read through
        ' GetDecryptedURLParameter. A parameter that is absent or empty contributes nothing.
        Dim indexFieldName As String = "", formulaText As String = "", DFKA As String = ""
        Dim indexFieldColumn As BaseColumn = Nothing
        Dim formulaColumns As BaseColumn()
        Dim DFKAColumn As BaseColumn = Nothing
        Dim colList As New ColumnList
        ' if column name in IndexField parameter exist and applied, add it to the selectcolumn list
        If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then indexFieldName = Me.Page.GetDecryptedURLParameter("IndexField")
        ' if column name in Formula parameter exist and applied, add it to the selectcolumn list
        If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then formulaText = Me.Page.GetDecryptedURLParameter("Formula")
        ' if column name in DFKA parameter exist and applied, add it to the selectcolumn list
        If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then DFKA = Me.Page.GetDecryptedURLParameter("DFKA")

        ' Column names that are not found return Nothing and are skipped. The Contains checks keep
        ' the list free of duplicates across the three sources.
        If includeIndexFieldParameter Then
            If indexFieldName <> "" Then
                indexFieldColumn = JobApplicationSystem.Business.BaseJobOpeningsTable.GetColumnByName(indexFieldName)
                If indexFieldColumn IsNot Nothing AndAlso Not colList.Contains(indexFieldColumn) Then colList.Add(indexFieldColumn)
            End If
        End If

        ' Formula takes precedence: when both Formula and DFKA are present, only the formula's
        ' columns are used and DFKA is ignored.
        If includeFormulaAndDFKAParameter Then
            If formulaText <> "" Then
                ' Lists the JobOpenings columns referenced inside the formula text, resolved
                ' against the table definition.
                formulaColumns = BaseClasses.Utils.MiscUtils.GetFormulaFieldList(formulaText, JobApplicationSystem.Business.JobOpeningsTable.Instance.TableDefinition)
                For Each col As BaseColumn In formulaColumns
                    If Not col Is Nothing AndAlso Not colList.Contains(col) Then colList.Add(col)
                Next
            ElseIf DFKA <> "" Then
                DFKAColumn = JobApplicationSystem.Business.BaseJobOpeningsTable.GetColumnByName(DFKA)
                If Not DFKAColumn Is Nothing AndAlso Not colList.Contains(DFKAColumn) Then colList.Add(DFKAColumn)

            End If
        End If

        ' The list may be empty. Callers treat empty as "all columns" or fall back to the
        ' IndexField column.
        Return colList
    End Function

    ''' <summary>
    ''' Binds the repeater rows, then applies search-box attributes, button setup, mode-based button
    ''' visibility and the client selection scripts.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from
        ' the database record.  It stores hte original values in ViewState so that
        ' the page can later detect if the values have been changed by the user, 
        ' and thus if the record should be updated in the database.  The DataBind
        ' method also populates any drop-down lists with values and makes other
        ' database calls as necessary to get data from the database.
        ' It calls the DataBind method of all its Record controls
        MyBase.DataBind()

        ' The session copies written by SaveControlsToSession are removed once binding starts, so
        ' values restored in Control_Init apply to only one render.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no data source, neither pagination nor buttons are updated.
            Return
        End If

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel

        Dim recCount As Integer = 0
        ' If the repeater cannot be found, the method returns before the Set methods and the Mode
        ' checks run.
        Dim repeater As WebControls.Repeater =
            DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), WebControls.Repeater)
        If repeater Is Nothing Then
            ' Control not found.. do nothing
            Return
        End If

        ' Binding the repeater creates one item per record in array order. The loop below relies
        ' on that order when it indexes DataSource and UIData by recCount.
        repeater.DataSource = Me.DataSource
        repeater.DataBind()

        recCount = 0
        Dim repeaterItem As WebControls.RepeaterItem
        For Each repeaterItem In repeater.Items
            '
            ' Loop thru all the record controls in the repeater and
            ' call the DataBind method for each one.
            '
            Dim recControl As SelectorTableControlRow =
                DirectCast(repeaterItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
            recControl.DataSource = Me.DataSource(recCount)
            ' UIData can be shorter than DataSource; rows beyond its length keep no previous
            ' input.
            If Me.UIData.Count > recCount Then
                recControl.PreviousUIData = Me.UIData(recCount)
            End If
            recControl.DataBind()
            ' Rows marked for deferred deletion are still bound but hidden. SaveData later finds
            ' them through InDeletedRecordIds and deletes them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            recCount = recCount + 1
        Next

        Me.SetSearch()

        Me.SetSearchButton()

        Me.SetAddButton()

        Me.SetClearButton()

        Me.SetCommitButton()

        Me.SetFormulaControls()

        ' Mode decides the buttons. CommitButton stays only in FieldFilterMultiSelection mode and
        ' AddButton only in FieldValueSingleSelection mode, and a missing Mode hides both.
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
            Me.CommitButton.Visible = False
        End If

        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
            Me.AddButton.Visible = False
        End If

        ' The clear and commit selection scripts are registered on every bind, after the button
        ' visibility is settled.
        Me.RegisterJSClearSelection()

        Me.RegisterJSCommitSelection()


    End Sub

    ''' <summary>
    ''' Empty hook called at the end of DataBind for subclasses that bind formula-driven controls.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()

    End Sub


    ''' <summary>
    ''' Called from Control_PreRender before any reload. It is empty here, leaving button
    ''' registration to overrides.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        ' All button controls should call this method in thier
        ' PreRender event, to register themselves for processing.

#Region "Handle Target Processing"

#End Region


    End Sub

    ''' <summary>
    ''' Main overload that all other EvaluateFormula overloads call. It prepares an evaluator with
    ''' the given variables, record and this control as caller, evaluates, and optionally formats
    ''' the result.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' A caller-supplied evaluator may still hold variables from an earlier call, so they are
        ' cleared before the new ones are copied in.
        e.Variables.Clear()

        If variables IsNot Nothing Then

            Dim en As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While en.MoveNext()
                e.Variables.Add(en.Current.Key, en.Current.Value)
            End While
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        Dim result As Object = e.Evaluate(formula)

        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If result Is Nothing Then
            Return ""
        End If

        ' Format is applied only when a format string is given and the formula does not itself
        ' contain "Format(". For example, a format of "c" with a formula lacking "Format(" is
        ' formatted here, while a formula calling Format( returns its own text. An empty formula
        ' with a format is formatted.
        If ((Not String.IsNullOrEmpty(format)) AndAlso
            (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
        End If

        Return result.ToString()
    End Function

    ''' <summary>
    ''' Convenience overloads that fill in defaults: includeDS True unless given, and Nothing for
    ''' the format, variables and evaluator.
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

    ''' <summary>
    ''' Drops the current sort order and rebuilds it from session or fresh, then returns to the
    ''' first page. The next LoadData applies the reset.
    ''' </summary>
    Public Overridable Sub ResetControl()
        'Setup default sort action
        Me.CurrentSortOrder.Reset()
        If (Me.InSession(Me, "Order_By")) Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)

        End If

        'Setup the pagination events.
        Me.PageIndex = 0
    End Sub


    ''' <summary>
    ''' Returns to the first page without touching the sort order.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
        'Setup the pagination events.
        Me.PageIndex = 0
    End Sub


    ''' <summary>
    ''' Shows a 1-based page number, or "0" when the page holds no created records. It enables the
    ''' navigation buttons from PageIndex and the cached page total.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            ' Bind the buttons for PagecontrolBase1.


            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()

        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If


        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        ' Enable/Disable the image button and the link button for PagecontrolBase1.


        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)


        ' A negative _TotalPages means the total is unknown, so Last and Next stay enabled. A
        ' value of 0 means the query returned nothing. Otherwise they turn off on the final index:
        ' with 3 pages and PageIndex 2, both are disabled.
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' _TotalPages is at least 1 on this branch, so reading the TotalPages property just
            ' returns the cached value and runs no count.
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If


        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)


    End Sub

    ''' <summary>
    ''' Each row is either deleted (if marked in DeletedRecordIds), saved (if visible), or skipped
    ''' (hidden but not marked). The control is then flagged to reload in Control_PreRender.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Save the data from the table control's controls into the appropriate database records, times and other
        ' hidden fields.  For the repeating records, it loops thru each repeating record
        ' and calls the SaveData method on them.

        For Each recCtl As SelectorTableControlRow In Me.GetRecordControls()

            If InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                ' Save records in the table control one by one.
                recCtl.SaveData()
            End If
        Next
        ' ResetData also makes AddNewRecords skip carrying over unsaved blank rows on the reload
        ' that follows.
        Me.DataChanged = True
        Me.ResetData = True


        ' After a save, no row counts as new any more, so AddToDeletedRecordIds and AddNewRecords
        ' treat them as stored records.
        For Each recCtl As SelectorTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next

        ' Pending deletions have been carried out, so the list is cleared. SaveViewState then
        ' persists the cleared value.
        Me.DeletedRecordIds = Nothing

    End Sub


    ''' <summary>
    ''' Override point for extra join conditions; the base version returns an empty CompoundFilter.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        Dim join As New CompoundFilter

        Return join
    End Function


    ''' <summary>
    ''' Returns the CurrentSortOrder instance itself rather than a copy, so changes made by callers
    ''' persist on the control.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy

        Return Me.CurrentSortOrder
    End Function


    ''' <summary>
    ''' Builds the where clause for loading the grid: an OR of Contains matches across the selector
    ''' columns, ANDed with an optional equality on the dependOnField column. It first resets
    ''' InnerFilter on the shared JobOpeningsTable instance.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' This CreateWhereClause is used for loading the data.
        JobApplicationSystem.Business.JobOpeningsTable.Instance.InnerFilter = Nothing
        Dim wc As New WhereClause()
        ' Compose the WHERE clause consiting of:
        ' 1. Static clause defined at design time.
        ' 2. User selected search criteria.
        ' 3. User selected filter criteria.


        Dim isNeedFetchRecords As Boolean = False

        ' Normalizes the textbox in place. Hint text is cleared, and a leading "..." is removed. A
        ' trailing "..." is removed and the text is then cut back to its last space. For example,
        ' "senior devel..." becomes "senior devel", then "senior". "devel..." becomes "devel",
        ' because there is no space to cut at.
        If (Utils.MiscUtils.IsValueSelected(Me.Search)) Then
            If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                Me.Search.Text = ""
            ElseIf Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                Me.Search.Text = ""
            Else
                If Me.Search.Text.StartsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
                End If
                If Me.Search.Text.EndsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)
                    Dim i As Integer = Me.Search.Text.Length - 1
                    While i > 0 AndAlso (Not Char.IsWhiteSpace(Me.Search.Text.Chars(i)))
                        i = i - 1
                    End While
                    If i > 0 Then
                        Me.Search.Text = Me.Search.Text.Substring(0, i)
                    End If
                End If
            End If
            Dim searchFragment As String = Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search))
            
            ' IsValueSelected is checked again because the normalization above may have emptied
            ' the textbox.
            If (Utils.MiscUtils.IsValueSelected(Me.Search)) Then
                          
                ' Create a new WhereClause to append all the text box field to avoid record duplication
                Dim innerClause As New WhereClause()
                ' Append all the textbox search field str into seach clause
                Dim selectColumnList As ColumnList = GetColumnListFromURLParameters(False, True)
                If selectColumnList.Count = 0 Then
                    selectColumnList = GetColumnListFromURLParameters(True, False)
                End If
                For Each selectedColumn As BaseColumn In selectColumnList
                    ' Each column adds a Contains test on the search value, which GetSelectedValue
                    ' takes from the textbox with the session copy as fallback.
                    innerClause.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search)), True, False)
                Next
                wc.iAND(innerClause)
            End If
        End If


        ' The field name must be non-empty, but dependOnVal only has to be present. An empty
        ' dependOnVal therefore still adds an equality test against the decrypted value.
        If Not String.IsNullOrEmpty(Me.Page.Request("dependOnField")) AndAlso Me.Page.Request("dependOnVal") IsNot Nothing Then
            Dim dependColumn = BaseJobOpeningsTable.GetColumnByName((Me.Page.GetDecryptedURLParameter("dependOnField")))
            If dependColumn IsNot Nothing Then
                Dim clause As New WhereClause(dependColumn, BaseFilter.ComparisonOperator.EqualsTo, (Me.Page.GetDecryptedURLParameter("dependOnVal")))
                wc.iAND(clause)
            End If
        End If

        ' When neither block adds anything, the clause is empty and all records are loaded.
        Return wc

    End Function

    ''' <summary>
    ''' Builds the where clause for auto-completion from the given text, without touching the Search
    ''' textbox. It applies only when fromSearchControl is "Search" and the text, after trimming
    ''' ellipses and spaces, is still non-empty.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' This CreateWhereClause is used for loading the AcustoComplete list.
        JobApplicationSystem.Business.JobOpeningsTable.Instance.InnerFilter = Nothing

        Dim wc As New WhereClause()
        ' Compose the WHERE clause consiting of:
        ' 1. Static clause defined at design time.
        ' 2. User selected search criteria.
        ' 3. User selected filter criteria.


        Dim isNeedFetchRecords As Boolean = False
        ' Read from the session key that SaveControlsToSession_Ajax sets on every Load.
        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

        If (Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search") Then

            Dim formattedSearchText As String = searchText
            ' Same ellipsis handling as the textbox path, followed by a Trim. For example,
            ' "...java dev..." becomes "java dev..." and then "java", and "  net  " becomes "net".
            If searchText.StartsWith("...") Then
                formattedSearchText = searchText.Substring(3, searchText.Length - 3)
            End If
            If formattedSearchText.EndsWith("...") Then
                formattedSearchText = formattedSearchText.Substring(0, formattedSearchText.Length - 3)
                Dim i As Integer = formattedSearchText.Length - 1
                While i > 0 AndAlso (Not Char.IsWhiteSpace(formattedSearchText.Chars(i)))
                    i = i - 1
                End While
                If i > 0 Then
                    formattedSearchText = formattedSearchText.Substring(0, i)
                End If
            End If
            formattedSearchText = formattedSearchText.Trim()

            If (Utils.MiscUtils.IsValueSelected(formattedSearchText)) Then


                ' Create a new WhereClause to append all the text box field to avoid record duplication
                Dim innerClause As New WhereClause()

                ' In word-start mode, each column matches when it begins with the text or contains
                ' the separator string followed by the text. Any other mode falls back to a plain
                ' Contains per column.
                If Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    ' Append all the textbox search field str into seach clause
                    Dim selectColumnList As ColumnList = GetColumnListFromURLParameters(False, True)
                    If selectColumnList.Count = 0 Then
                        selectColumnList = GetColumnListFromURLParameters(True, False)
                    End If

                    For Each selectedColumn As BaseColumn In selectColumnList
                        innerClause.iOR(selectedColumn, BaseFilter.ComparisonOperator.Starts_With, formattedSearchText, True, False) ' for Begins with search
                        innerClause.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + formattedSearchText, True, False)
                    Next

                Else
                    ' Append all the textbox search field str into seach clause
                    Dim selectColumnList As ColumnList = GetColumnListFromURLParameters(False, True)
                    If selectColumnList.Count = 0 Then
                        selectColumnList = GetColumnListFromURLParameters(True, False)
                    End If

                    For Each selectedColumn As BaseColumn In selectColumnList
                        innerClause.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, formattedSearchText, True, False) 'for Contains search
                    Next
                End If

                wc.iAND(innerClause)

            End If
        End If
        Return wc
    End Function
    ''' <summary>
    ''' Fetches up to count records that match in word-start mode and returns a sorted string array.
    ''' A count of 0 is treated as 10.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim list As New ArrayList()
        Dim columnList As New ArrayList()
        Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()

        If count = 0 Then
            count = 10 ' set default
        End If

        ' "[^a-zA-Z0-9]" is passed as the word separator, a character class matching any character
        ' that is not an ASCII letter or digit.
        Dim wc As WhereClause = Me.CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
        Dim recordList As JobOpeningsRecord() = JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecords(join, wc, Nothing, 0, count, count)

        Dim currentRecord As JobOpeningsRecord = Nothing
        Dim columnStr As String = ""
        For Each currentRecord In recordList
            ' The loop stops once the list has reached count entries.
            If (list.Count >= count) Then Exit For
        Next

        list.Sort()

        ' Dim result(-1) yields a zero-length array, so an empty list returns an empty array
        ' rather than failing.
        Dim result(list.Count - 1) As String
        Array.Copy(list.ToArray(), result, list.Count)

        Return result
    End Function

    ''' <summary>
    ''' Same as the full overload, with HTML left in the text.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Turns one column value into a display snippet around the match and adds it to resultList if
    ''' it is new. It returns True only when a snippet is added. The snippet's position depends on
    ''' the search mode and on AutoTypeAheadDisplayFoundText.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            ' Strip HTML and replace special chars
            prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Case-insensitive position of the prefix using the current culture's upper-casing, or -1
        ' when the prefix is absent.
        Dim prefixIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        ' Bring out the extra text that qualifies this record, only if this is not the
        ' column that was used to match the record in the previous query, i.e. if the
        ' column that matched the searched text is not the column that we are currently
        ' processing in this loop.
        Dim matchFound As Boolean = False
        Dim resultText As String = ""
        Dim isMatchWord As Boolean = False

        ' In word-start mode with no match at index 0, the separator pattern plus the escaped
        ' prefix is used as a regex. For example, in "Senior Dev" with "dev", " Dev" matches at 6,
        ' so prefixIndex becomes 6 and isMatchWord becomes True.
        If (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not prefixIndex = 0) Then
            Dim findWordRegex = New Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If (findWordRegex.IsMatch(resultItem)) Then
                prefixIndex = findWordRegex.Match(resultItem).Index
                isMatchWord = True
            End If
            ' When the matched character is a separator other than a space, the regex is widened
            ' back over the preceding non-space run. For example, in "Full-Dev", "-Dev" matches at
            ' 4, then "\S*" pulls the start back to 0. In "Webdev", nothing matches, isMatchWord
            ' stays False and no snippet is made unless the mode is anywhere.
            If (prefixIndex >= 0 AndAlso Not resultItem.Chars(prefixIndex).ToString = " ") Then
                Dim findWordRegex2 = New Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (findWordRegex2.IsMatch(resultItem)) Then
                    prefixIndex = findWordRegex2.Match(resultItem).Index
                    isMatchWord = True
                End If
            End If
        End If

        ' Continues only for a match at the start, a word match, or anywhere-in-string mode.
        If (prefixIndex = 0 Or isMatchWord) = True Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' Display string as whole word
            ' If AutoTypeAheadDisplayFoundText is "At beginning of matched string", the displayed text should follow the found string 
            If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode the start moves back to the beginning of the space-delimited
                ' token holding the match. For example, in "Senior Webdev" with "dev", the match
                ' index becomes 7, the start of "Webdev".
                Dim findWholeWordRegex As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\S*" & Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso findWholeWordRegex.IsMatch(resultItem) Then
                    prefixIndex = findWholeWordRegex.Match(resultItem).Index
                    isMatchWord = True

                End If
                ' If the text from the match to the end fits, it is taken whole. For example, a
                ' length of 40 with prefixIndex 30 and columnLength 20 leaves 10 characters, so
                ' Substring(30) is used. Otherwise a forward whole-word cut of about columnLength
                ' characters is taken.
                If (Len(resultItem) - prefixIndex) <= columnLength Then
                    ' If the result text's length is than column length, send all result text
                    If (prefixIndex = 0) Then
                        resultText = resultItem
                    Else
                        resultText = resultItem.Substring(prefixIndex)
                    End If
                Else
                    resultText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex, prefixIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If

            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' If AutoTypeAheadDisplayFoundText is in middle of matched string, the displayed text should be in both side of the found string

                Dim halfColumnLength As Integer = CInt(columnLength / 2)
                ' Short values are shown whole. A match near the end takes the last columnLength
                ' characters, and a match in the first half-column takes the first columnLength
                ' characters. Any other match is centred in a window of columnLength.
                If Len(resultItem) <= columnLength Then
                    resultText = resultItem
                ElseIf (prefixIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - prefixIndex) < halfColumnLength) Then
                    'at end of string
                    resultText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf prefixIndex <= halfColumnLength Then
                    ' at beginning of string

                    resultText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                Else


                    resultText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex - halfColumnLength, prefixIndex - halfColumnLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' If AutoTypeAheadDisplayFoundText is "At end of matched string", the displayed text should lead to the found string
                    ' Display string as whole word
                    Dim findWholeWordsRegex As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' Finds where the matched prefix ends, then the next whitespace after it. For
                    ' example, in "Senior Developer role" with "dev", prefixIndex 7 gives a match
                    ' end of Max(10, 8) = 10. The next space is at 16, so the snippet can end
                    ' after "Developer".
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(prefixIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), prefixIndex + 1) Else endOfMatch = prefixIndex + 1
                    If findWholeWordsRegex.IsMatch(resultItem, endOfMatch) Then
                        prefixIndex = findWholeWordsRegex.Match(resultItem, endOfMatch).Index
                    Else
                        prefixIndex = resultItem.Length
                    End If

                ' The cut point is clamped to the text length before taking the leading portion.
                If prefixIndex > Len(resultItem) Then
                    prefixIndex = Len(resultItem)
                End If
                ' A cut point within columnLength keeps everything from the start. Otherwise a
                ' backward whole-word cut ends at the cut point.
                If (prefixIndex <= columnLength) Then
                    resultText = resultItem.Substring(0, prefixIndex)
                Else
                    resultText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixIndex - columnLength, prefixIndex, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If

            End If
            ' Whole-word trimming can drop the prefix; such a snippet is rejected and nothing is
            ' added.
            Dim newPrefixIndex As Integer = resultText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If newPrefixIndex < 0 Then Return False
            ' Cuts the snippet at the first line break after the match, so only the matching line
            ' remains.
            Dim searchNewline = New Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim newLineIndex As Integer = -1
            If (searchNewline.IsMatch(resultText, newPrefixIndex)) Then newLineIndex = searchNewline.Match(resultText, newPrefixIndex).Index
            If newLineIndex > -1 Then resultText = resultText.Substring(0, newLineIndex)

            ' The right-to-left search from the match finds the line break before it, and the text
            ' up to and including that break is dropped.
            searchNewline = New Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            newLineIndex = -1
            If (searchNewline.IsMatch(resultText, newPrefixIndex)) Then newLineIndex = searchNewline.Match(resultText, newPrefixIndex).Index
            If newLineIndex > - 1 Then resultText = resultText.Substring(newLineIndex + searchNewline.Match(resultText, newPrefixIndex).Length)

            ' Add text to the search result array
            If Not String.IsNullOrEmpty(resultText) AndAlso Not resultList.Contains(resultText) Then
                resultList.Add(resultText)
                matchFound = True
            End If
        End If
        Return matchFound

    End Function

    Protected Overridable Sub GetPageSize()
        If Me.Pagination.PageSize.Text.Trim <> "" Then
            Try
            Catch ex As Exception
                ' Ignore.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prepends blank records for new rows. Visible new rows already on the page are carried over
    ''' unless ResetData is set, then AddNewRecord more are added and the counter is reset to 0.
    ''' UIData receives matching entries at the front so the two lists stay aligned.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()

        'Process any new records added using the AddNewRecord() during PageLoad.
        Dim newRecordList As New ArrayList()
        Dim uiDataList As New Generic.List(Of Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.

        If Not Me.ResetData Then
            Dim repeater As WebControls.Repeater =
                DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), WebControls.Repeater)
            If repeater Is Nothing Then
                ' Control not found.. do nothing
                Return
            End If
            Dim repeaterItem As WebControls.RepeaterItem
            For Each repeaterItem In repeater.Items
                Dim recControl As SelectorTableControlRow =
                    DirectCast(repeaterItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)

                ' Only visible rows count. A new row hidden by DeleteSelectedRecords is dropped
                ' here.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then
                    Dim rec As New Business.JobOpeningsRecord()
                    uiDataList.Add(recControl.PreservedUIData())
                    ' Do not set values from the recControl. In repeater case, the values will be set through the set methods
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new records created using the AddNewRecord method.
        Dim recNo As Integer
        ' Each blank is inserted at index 0, so these rows come before the carried-over ones. For
        ' example, 10 fetched records, one visible new row and AddNewRecord = 2 give 13 records,
        ' with 3 blank rows first.
        For recNo = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New Business.JobOpeningsRecord())
            uiDataList.Insert(0, New Hashtable())
        Next
        ' Reset so the same rows are not added again on the next load.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            Dim finalList As New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End If

        ' Add to UI Data 
        If uiDataList.Count > 0 Then
            ' Gets the same entries, in the same order, as those placed at the front of
            ' DataSource, keeping row and UI data indexes paired.
            Me.UIData.InsertRange(0, uiDataList)
        End If
    End Sub

    ''' <summary>
    ''' Appends a row's RecordUniqueId in brackets to a comma-separated list, for example
    ''' "[12],[37]". New rows are ignored since they have no stored record to delete.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If DeletedRecordIds IsNot Nothing AndAlso DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"

    End Sub

    ''' <summary>
    ''' The brackets make the search match whole ids only: "[1]" is not found inside "[12]".
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean
        If DeletedRecordIds Is Nothing OrElse DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function


    ''' <summary>
    ''' The hint is swapped in and out on the client. Focusing a box that shows the hint clears it
    ''' and sets the input CSS class, and leaving it empty restores the hint and the hint class.
    ''' </summary>
    Public Overridable Sub SetSearch()
        Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
        Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")

    End Sub

#Region "Helper Properties"

    ''' <summary>
    ''' Bracketed id list built by AddToDeletedRecordIds. It is persisted in view state and session,
    ''' and cleared by SaveData.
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

#Region "   Common App related properties for all pages."


#End Region

#End Region

#End Region

#Region "State Management"


    ''' <summary>
    ''' Reloads only when the page has no error and a refresh, data change or reset was requested.
    ''' Click handlers therefore just set flags and rely on this step. A failure is shown as an
    ''' alert, and EndTransaction runs in every case.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MyBase.PreRender
        ' The PreRender event occurs just before the output is rendered.
        ' By handling this event, pages and controls can perform any updates 
        ' before the output is rendered.
        Try
            DbUtils.StartTransaction
  
            Me.RegisterPostback()
            If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                ' Re-load the data in the data source component. 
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
    ''' Writes what Control_Init reads back on a later request: search text, page index and size,
    ''' and deleted ids. The sort order is saved only when it is a GeoOrderBy.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.

        Me.SaveToSession(Me.Search, Me.Search.Text)
        If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ''' <summary>
    ''' Uses the plain "Search_Ajax" key and the raw HttpContext session for the page path.
    ''' CreateWhereClause reads that path under "AppRelativeVirtualPath".
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession("Search_Ajax", Me.Search.Text)
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

    End Sub

    ''' <summary>
    ''' Removes every key that SaveControlsToSession writes for this control. DataBind calls it so
    ''' the saved values are used once.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        Me.RemoveFromSession(Me.Search)
        Me.RemoveFromSession(Me, "Order_By")

        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

        Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' Restores sort order, page index, page size and deleted ids from view state after
    ''' Control_Init has set its defaults.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)

        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        Dim pageIndexStr As String
        Dim infinite_Pagination As New Control
        infinite_Pagination = FindControl("Pagination")
        Dim summaryControl As Control
        Dim paginationControlName As String = ""

        If Not (infinite_Pagination Is Nothing) Then
            ' The pagination control's hidden "_Summary" textbox names its style. Only the two
            ' infinite styles change how the page index is restored.
            summaryControl = infinite_Pagination.FindControl("_Summary")
            If Not (summaryControl Is Nothing) Then
                If CType(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                    paginationControlName = "Infinite Pagination"
                End If
                If CType(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    paginationControlName = "Infinite Pagination Mobile"
                End If
            End If

        End If

        ' With "Infinite Pagination" the saved index is ignored and Init's value stands. The
        ' mobile variant restarts at index 0 unless the query string contains "InfiIframe".
        If paginationControlName.Equals("Infinite Pagination") = False Then

            ' If it is mobile tablecontol initial page index is 0
            If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationControlName.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            ' The index is saved as an Integer; CType turns it back into a string, and CInt then
            ' reads it.
            pageIndexStr = CType(ViewState("Page_Index"), String)
            If Not pageIndexStr Is Nothing Then
                PageIndex = CInt(pageIndexStr)
            End If
        End If

        Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
        If (Not pageSizeStr Is Nothing) Then
            Me.PageSize = CInt(pageSizeStr)
        End If


        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    ''' <summary>
    ''' View state entries are written before the base call, since the base method serializes the
    ''' ViewState bag and later writes would not be saved.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        If Me.CurrentSortOrder IsNot Nothing Then
            Me.ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize


        ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Generated Event Functions."

    ''' <summary>
    ''' Empty per-button hooks called from DataBind for subclasses to configure each button.
    ''' </summary>
    Public Overridable Sub SetSearchButton()


    End Sub


    Public Overridable Sub SetAddButton()


    End Sub


    Public Overridable Sub SetClearButton()

    End Sub
    Public Overridable Sub SetCommitButton()

    End Sub

    ''' <summary>
    ''' Pagination handlers only change the page state and set DataChanged; the reload itself
    ''' happens in Control_PreRender. On failure, ErrorOnPage is set, which also stops that reload.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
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

    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' LoadData works out the last index from the record count, so the total is not
            ' computed here.
            Me.DisplayLastPage = True
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' There is no upper bound check. If the index passes the last page, LoadData gets an
            ' empty page and falls back to the last page.
            Me.PageIndex = Me.PageIndex + 1
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try


            Me.DataChanged = True
            ' The typed page number is 1-based, so it is reduced by one. For example, "0" gives
            ' -1, which LoadData clamps to 0. Non-numeric text makes Integer.Parse throw, and the
            ' error is shown as an alert.
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try

            ' On the first page nothing changes and DataChanged stays False, so no reload happens.
            If (Me.PageIndex > 0) Then
                Me.PageIndex = Me.PageIndex - 1
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' The new text is read by CreateWhereClause during the reload in Control_PreRender.
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' Builds the URL of the JobOpenings add page, evaluates expressions through this control
        ' and then the page, and forwards the selector's Target, IndexField, Formula and DFKA
        ' parameters.
        Dim url As String = "../JobOpenings/Add-JobOpenings.aspx?TabVisible=False&SaveAndNewVisible=False"

        If Not Me.Page.Request("RedirectStyle") = "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        Dim shouldRedirect As Boolean = True
        Dim errorMessage As String = ""
        Try
            DbUtils.StartTransaction
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
            ' add selector type and indexfield type parameter to the redirect page
            Dim paramList() As String = "Target,IndexField,Formula,DFKA".Split(CChar(","))
            Dim param As String
            Dim url_params As String = ""
            If paramList.Length > 0 Then
                For Each param In paramList
                    If Not Me.Page.Request(param) = "" Then
                        url_params = url_params & "&" & param & "=" & Me.Page.Request(param)
                    End If
                Next
                url_params = url_params.TrimStart(CChar("&"))
                If url.Contains("?") Then
                    url = url & "&" & url_params
                Else
                    url = url & "?" & url_params
                End If
            End If
        Catch ex As Exception
            ' Any failure rolls back, cancels the redirect and reports the error.
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        ' The redirect happens after Finally. The transaction has already ended, and the abort
        ' that Response.Redirect raises to end the response is not caught by the Catch above.
        If (shouldRedirect) Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' -1 means not yet counted. The getter then counts through BaseJobOpeningsTable.GetRecordCount
    ''' with the current join and where clause, whatever columns the URL names. The setter also
    ''' fills TotalPages: 23 records at PageSize 10 gives 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If (Me._TotalRecords < 0) Then
                Me._TotalRecords = JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' With a page size of 0, the page total is left unchanged instead of being divided.
            If (Me.PageSize > 0) Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If

            Me._TotalRecords = value
        End Set
    End Property
    Protected _TotalRecords As Integer = -1

    Public Property TotalPages() As Integer
        Get
            ' Computed on first read from TotalRecords, which may itself run a count.
            If (Me._TotalPages < 0) Then
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Protected _TotalPages As Integer = -1

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    Protected _DisplayLastPage As Boolean

    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property
    Dim _CurrentSortOrder As OrderBy = Nothing


    ''' <summary>
    ''' Shadows the base property with a JobOpeningsRecord array over the same backing field.
    ''' </summary>
    Public Shadows Property DataSource() As JobOpeningsRecord()
        Get
            Return CType(Me._DataSource, JobOpeningsRecord())
        End Get
        Set(ByVal value() As JobOpeningsRecord)
            Me._DataSource = value
        End Set
    End Property

#Region "Helper Properties"

    ''' <summary>
    ''' Each helper property searches the control tree recursively on every access; nothing is
    ''' cached.
    ''' </summary>
    Public ReadOnly Property AddButton() As IThemeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property ClearButton() As IThemeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property CommitButton() As IThemeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property Pagination() As IPaginationModern
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property

    Public ReadOnly Property Search() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Search"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

#End Region

#Region "Handle Target Processing"
    ''' <summary>
    ''' Passes this control to the page's expression evaluation, so the placeholders that belong to
    ''' it are resolved from its selected row.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    ''' <summary>
    ''' Placeholders are processed only when the URL holds parameters meant for this control. A "{"
    ''' in the URL needs a selected row. In this class GetSelectedRecordControl returns Nothing, so
    ''' such a URL raises the no-record error unless a subclass overrides it.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim record As SelectorTableControlRow = Me.GetSelectedRecordControl()
            If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            Dim rec As JobOpeningsRecord = Nothing
            If record IsNot Nothing Then
                rec = record.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function


    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim record As SelectorTableControlRow = Me.GetSelectedRecordControl()
            If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            Dim rec As JobOpeningsRecord = Nothing
            If record IsNot Nothing Then
                rec = record.GetRecord()
            End If
            ' When includeSession is False, the overload that leaves out session values is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End If
        Return url
    End Function


    Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty array here, so DeleteSelectedRecords raises the no-record error unless this
    ''' is overridden.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()
        Dim selectedList As ArrayList = New ArrayList
        Return CType(selectedList.ToArray(GetType(SelectorTableControlRow)), SelectorTableControlRow())
    End Function

    ''' <summary>
    ''' Deferred deletion records the ids and hides the rows, and the deletes happen in SaveData.
    ''' Immediate deletion deletes each row and flags the control for a full reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As SelectorTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            Throw New Exception(Me.Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If

        Dim recCtl As SelectorTableControlRow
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

    ''' <summary>
    ''' Collects every control whose ID is SelectorTableControlRow, in tree order, cast to the row
    ''' type.
    ''' </summary>
    Public Overridable Function GetRecordControls() As SelectorTableControlRow()
        Dim recCtrls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")
        Dim recList As New List(Of SelectorTableControlRow)()
        Dim recCtrl As Control
        For Each recCtrl In recCtrls
            recList.Add(DirectCast(recCtrl, SelectorTableControlRow))
        Next

        Return recList.ToArray()
    End Function

    ''' <summary>
    ''' Typed view of the hosting page, used for URL decryption, resources and error flags.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Builds display text for every row on the first call and reuses it for later rows of the same
    ''' instance. The text comes from Formula, else DFKA, with IndexField as the fallback when the
    ''' result is empty.
    ''' </summary>
    Public Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String
        If Me._QuickSelectorDisplayText Is Nothing Then
            Me._QuickSelectorDisplayText = New Dictionary(Of Integer, String)

            Dim displayText As String = ""
            Dim duplicateIndexDisplayText As New List(Of String)
            Dim duplicateIndexDisplayTextDic As New Dictionary(Of Integer, String)
            Dim rec As BaseClasses.Data.BaseRecord
            Dim column As BaseClasses.Data.BaseColumn
            For i As Integer = 0 To Me.DataSource.Length - 1
                rec = Me.DataSource(i)
                displayText = ""

                ' if formula paremeter exist and applied, get the formula
                If Me.Page.Request("Formula") <> "" Then
                    displayText = JobApplicationSystem.Data.BaseFormulaUtilsGEN.EvaluateFormula(Me.Page.GetDecryptedURLParameter("Formula"), rec)

                ElseIf Me.Page.Request("DFKA") <> "" Then
                    column = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))
                    displayText = rec.GetValue(column).ToString
                End If

                ' if no formula paremeter exist or no applied, check "indexfield" parameter
                If displayText = "" AndAlso Me.Page.Request("IndexField") <> "" Then
                    Dim indexfieldColumn As BaseClasses.Data.BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                    displayText = rec.GetValue(indexfieldColumn).ToString
                End If

                ' add display text 
                Me._QuickSelectorDisplayText.Add(i, displayText)

                ' duplicate record index
                If Me.Page.Request("IndexField") <> "" Then
                    ' When IndexField is given and a text repeats, every entry with that text,
                    ' including the current one, gets its IndexField value appended. For example,
                    ' rows 0 and 2 both "Engineer" with values 101 and 205 become "Engineer (101)"
                    ' and "Engineer (205)", while unique texts stay plain.
                    If duplicateIndexDisplayText.Contains(displayText) Then
                        For Each kvp As KeyValuePair(Of Integer, String) In Me._QuickSelectorDisplayText
                            If kvp.Value = displayText Then
                                Dim indexfieldColumn As BaseClasses.Data.BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                                Dim indexFieldValue As String = CType(Me.DataSource(kvp.Key), BaseClasses.Data.PrimaryKeyRecord).GetValue(indexfieldColumn).ToString
                                If indexFieldValue <> "" Then
                                    If duplicateIndexDisplayTextDic.ContainsKey(kvp.Key) Then
                                        duplicateIndexDisplayTextDic(kvp.Key) = kvp.Value & " (" & indexFieldValue & ")"
                                    Else
                                        duplicateIndexDisplayTextDic.Add(kvp.Key, kvp.Value & " (" & indexFieldValue & ")")
                                    End If
                                End If
                            End If
                        Next
                    Else
                        duplicateIndexDisplayText.Add(displayText)
                    End If
                End If
            Next

            ' merge two dic
            Dim dupEnum As Dictionary(Of Integer, String).Enumerator = duplicateIndexDisplayTextDic.GetEnumerator
            ' Suffixes are merged only after the loop, so duplicate detection keeps comparing the
            ' plain texts.
            While dupEnum.MoveNext
                Me._QuickSelectorDisplayText(dupEnum.Current.Key) = dupEnum.Current.Value
            End While
        End If
        ' find row index
        Dim rowIndex As Integer = 0
        ' The row is matched by reference to its record. A row whose record is not in DataSource
        ' falls back to index 0.
        For i As Integer = 0 To Me.DataSource.Length - 1
            If Me.DataSource(i) Is row.DataSource Then rowIndex = i
        Next

        Return Me._QuickSelectorDisplayText(rowIndex)
    End Function
    Dim _QuickSelectorDisplayText As Dictionary(Of Integer, String)

#End Region

#End Region

End Class

End Namespace
