' Runs a paged, searchable picker list of Positions records. Control_Init restores the search
' text, sort order and page position from session, and Control_Load attaches the pagination and
' button click handlers. Control_PreRender calls LoadData and then DataBind whenever the page is
' refreshed or a handler has set DataChanged or ResetData. LoadData filters on the search box and
' on the dependOnField/dependOnVal request values, and it narrows the selected columns to those
' named by the IndexField, Formula and DFKA URL parameters. Page index, page size, sort order and
' queued deletions travel between postbacks in view state, and GetQuickSelectorDisplayText builds
' and caches the text each row shows.
#Region "Imports statements"

Option Strict Off
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Data
Imports BaseClasses.Web.UI.WebControls.StateConverters


#End Region

Namespace Controls.Positions_QuickSelector

''' <summary>
''' Rows are SelectorTableControlRow controls inside the SelectorTableControlRepeater. DataSource
''' and UIData are kept in the same order as those rows, so DataBind pairs row i with DataSource(i)
''' and UIData(i); anything that inserts into one list must insert into the other at the same
''' position.
''' </summary>
Public Class BaseSelectorTableControl
	Inherits JobApplicationSystem.UI.BaseApplicationTableControl

#Region "Section 1: These declarations enable easy reference to the controls and state."

        ''' <summary>
        ''' These accessors search the child control tree by ID on every call and cache nothing.
        ''' Callers such as Control_Load and DataBind use the result without a Nothing check, so
        ''' each control must exist in the template.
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
        ''' <summary>
        ''' Both ModifyRedirectUrl overloads pass the URL to the page's EvaluateExpressions with
        ''' this control as the context argument; the second overload passes includeSession on
        ''' unchanged.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, _
                ByVal includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        ''' <summary>
        ''' The URL is expanded only when AreAnyUrlParametersForMe reports parameters for this
        ''' control; otherwise it is returned unchanged. If the URL holds a '{' placeholder and no
        ''' row is selected, the localized Err:NoRecSelected message is thrown. A URL without braces
        ''' goes ahead with a Nothing record. In this class GetSelectedRecordControl returns
        ''' Nothing, so such a URL throws unless that method is overridden.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) _
                    As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl1 As SelectorTableControlRow = Me.GetSelectedRecordControl
                If recCtl1 Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As PositionsRecord = Nothing
                If (Not recCtl1 Is Nothing) Then
                    rec = recCtl1.GetRecord
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function
        ''' <summary>
        ''' Runs the same selection checks as the three-argument overload. When includeSession is
        ''' True it calls the four-argument record overload; otherwise it calls the five-argument
        ''' overload with False.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, _
                ByVal includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl1 As SelectorTableControlRow = Me.GetSelectedRecordControl
                If recCtl1 Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As PositionsRecord = Nothing
                If (Not recCtl1 Is Nothing) Then
                    rec = recCtl1.GetRecord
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
        ''' Overridable hook. The base returns Nothing, which the EvaluateExpressions overloads
        ''' treat as no selection.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow
            Return Nothing
        End Function
        ''' <summary>
        ''' The base returns an empty typed array, so DeleteSelectedRecords throws Err:NoRecSelected
        ''' unless this is overridden.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()
            Return CType(New ArrayList().ToArray( _
                        GetType(SelectorTableControlRow)), SelectorTableControlRow())
        End Function
        ''' <summary>
        ''' With deferDeletion set, each row is hidden and its id is queued so that SaveData deletes
        ''' it later. Otherwise each row is deleted at once, and DataChanged and ResetData make
        ''' PreRender reload. New rows are only hidden, never queued.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As SelectorTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim recCtl As SelectorTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    ' A hidden row is also skipped by SaveData, which saves only visible rows.
                    recCtl.Visible = False

                Else

                    recCtl.Delete()
                    'Tell the page to refresh the data in the templates.
                    DataChanged = True
                    ResetData = True
                End If
            Next recCtl
        End Sub
        ''' <summary>
        ''' Every control found under the ID SelectorTableControlRow is cast to the row type as it
        ''' is added to the list.
        ''' </summary>
        Public Overridable Function GetRecordControls() As SelectorTableControlRow()
            Dim recCtrls() As System.Web.UI.Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")
            Dim recList As New List(Of SelectorTableControlRow)()
            Dim recCtl As SelectorTableControlRow
            For Each recCtl In recCtrls
                recList.Add(recCtl)
            Next recCtl

            Return recList.ToArray()
        End Function

        ''' <summary>
        ''' Shadows Page with the application page type so that GetResourceValue,
        ''' GetDecryptedURLParameter and ErrorOnPage can be reached without casts. CType throws
        ''' InvalidCastException when the host page is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

    ''' <summary>
    ''' Wraps this instance's EvaluateFormula in the data source's delegate type so it can be passed
    ''' wherever that delegate is expected. Because the target is overridable, calls dispatch to any
    ''' override.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
    ''' <summary>
    ''' Holds bracketed row ids joined by commas, such as "[7],[12]". AddToDeletedRecordIds builds
    ''' it, and it survives postbacks through view state.
    ''' </summary>
    Private _DeletedRecordIds As String
    ''' <summary>
    ''' -1 means not yet known, so the TotalRecords and TotalPages getters compute their values on
    ''' first read. LoadData sets 0 for a skipped query, which disables the next and last buttons.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1
    ''' <summary>
    ''' Set by the last-page button, or by LoadData when the requested page comes back empty.
    ''' LoadData then moves PageIndex to the final page.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
    Private _CurrentSortOrder As OrderBy = Nothing
    ''' <summary>
    ''' Caches display text keyed by DataSource index. It is filled on the first
    ''' GetQuickSelectorDisplayText call, and no code in this class clears it.
    ''' </summary>
    Private _QuickSelectorDisplayText As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Init runs before view state is loaded, so on postbacks LoadViewState overwrites the sort
    ''' order and page values read here from session.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Restore the search text from the session.
        If Not Me.Page.IsPostBack Then
            Dim initialVal As String = ""
            If Me.InSession(Me.Search) Then
                initialVal = Me.GetFromSession(Me.Search)
            End If
            ' The literal hint "Search for" and the localized Txt:SearchForEllipsis hint are
            ' compared case-insensitively and dropped, so placeholder text is never restored as a
            ' search term.
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                Me.Search.Text = initialVal
            End If
        End If

        ' Initialize the table's current sort order.
        If Me.InSession(Me, "Order_By") Then
            ' A sort order saved in session as XML takes priority; otherwise an empty OrderBy is
            ' created and filled with defaults.
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
            ' The default sort columns come from Formula or DFKA first and fall back to
            ' IndexField. Very_Large_String and Password columns are skipped, and every added
            ' column sorts ascending.
            If Me.CurrentSortOrder.Items.Length = 0 Then
                Dim cols As ColumnList = GetColumnListFromURLParameters(False, True)
                If cols.Count = 0 Then
                    cols = GetColumnListFromURLParameters(True, False)
                End If
                For Each col As BaseColumn In cols
                    If col.ColumnType.ToString() <> "Very_Large_String" AndAlso col.ColumnType.ToString() <> "Password" Then
                        Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
                    End If
                Next
            End If
        End If

        ' Setup default pagination settings.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' Both values come from session as strings and default to page size 10 and page index 0.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    ''' <summary>
    ''' Event handlers added with AddHandler are not kept between requests, so they are attached
    ''' again on every Load, before postback events are raised. The search text is first copied to
    ''' the session key Search_Ajax and the page's AppRelativeVirtualPath to session.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SaveControlsToSession_Ajax()

        ' Setup the pagination events.
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        Dim url As String = ""
        url = ""

        ' Setup the button events.
        AddHandler Me.SearchButton.Click, AddressOf SearchButton_Click
        AddHandler Me.AddButton.Button.Click, AddressOf AddButton_Click
        AddHandler Me.ClearButton.Button.Click, AddressOf ClearButton_Click
        AddHandler Me.CommitButton.Button.Click, AddressOf CommitButton_Click

        ' Calls the client function setSearchBoxText with the localized hint text and the search
        ' box's client ID. The key SearchSearchBoxText limits this to one registration per control
        ' type.
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Me.Search.ClientID & """);", True)
    End Sub

    ''' <summary>
    ''' Fills DataSource for the current page, then puts blank rows at the top through
    ''' AddNewRecords. Any exception is rethrown with a combined message.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
            Dim wc As WhereClause = CreateWhereClause()

            ' If there is no Where clause, return an empty list.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' A where clause with RunQuery set to False gives an empty page and zero totals
                ' without querying the database, which disables the next and last buttons.
                Dim emptyList As ArrayList = New ArrayList(0)
                Me.DataSource = DirectCast(emptyList.ToArray(GetType(PositionsRecord)), PositionsRecord())
                Me.AddNewRecords()
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return
            End If

            Dim orderByClause As OrderBy = CreateOrderBy()

            Me.GetPageSize()
            If Me.DisplayLastPage Then
                ' Uses the cached count, or runs a count query when _TotalRecords is still -1. For
                ' example, 23 records at page size 10 gives Ceiling(2.3) = 3 pages and PageIndex
                ' 2. Zero records gives -1, which the bounds check below raises to 0.
                Dim recordCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
                Me.PageIndex = pageCount - 1
            End If

            ' Make sure PageIndex and PageSize are within bounds.
            If Me.PageIndex < 0 Then
                Me.PageIndex = 0
            End If
            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If

            ' While rows are being added, the existing rows are not queried again. Each stored row
            ' reloads its record and takes in the user's edits through GetUIData, and its record
            ' and preserved UI state are added in the same order so that AddNewRecords and
            ' DataBind keep them paired.
            If Me.AddNewRecord > 0 Then
                ' Preserve the data already entered on the existing rows.
                Dim postdata As New ArrayList()
                For Each rc As SelectorTableControlRow In Me.GetRecordControls()
                    If Not rc.IsNewRecord Then
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        postdata.Add(rc.DataSource)
                        UIData.Add(rc.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(postdata.ToArray(GetType(PositionsRecord)), PositionsRecord())
            Else
                Me.DataSource = GetRecords(joinFilter, wc, orderByClause, Me.PageIndex, Me.PageSize)
            End If

            ' An empty page, for example an index past the end after records were deleted,
            ' triggers one more LoadData call with DisplayLastPage set, which jumps to the final
            ' page. On that call the flag is already True, so the recursion stops there.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                Me.DisplayLastPage = True
                LoadData()
            Else
                Me.AddNewRecords()
            End If

        Catch ex As Exception
            ' For example, "Query failed" with an inner "Timeout" becomes "Query failed
            ' InnerException: Timeout". The new exception wraps ex.InnerException, not ex.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' If the URL names no columns, or the named columns include the primary key, the standard
    ''' full-row query runs. Otherwise a new PositionsTable is limited to those columns. Foreign-key
    ''' expansion is turned off on the OrderBy passed in; from LoadData that object is
    ''' CurrentSortOrder itself, so the setting stays on it.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
        Dim selCols As New ColumnList()
        selCols = GetColumnListFromURLParameters(True, True)

        If selCols.Count = 0 OrElse selCols.HasPrimaryKey() Then
            Return BasePositionsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End If

        Dim databaseTable As New PositionsTable()
        databaseTable.SelectedColumns.Clear()
        databaseTable.SelectedColumns.AddRange(selCols)
        orderBy.ExpandForeignKeyColums = False
        Dim recList As ArrayList = databaseTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(PositionsRecord)), PositionsRecord())
    End Function

    ''' <summary>
    ''' Uses the same column test as GetRecords; on the narrowed path the count runs with no
    ''' ordering.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Dim selCols As New ColumnList()
        selCols = GetColumnListFromURLParameters(True, True)

        If selCols.Count = 0 OrElse selCols.HasPrimaryKey() Then
            Return BasePositionsTable.GetRecordCount(join, where)
        End If

        Dim databaseTable As New PositionsTable()
        databaseTable.SelectedColumns.Clear()
        databaseTable.SelectedColumns.AddRange(selCols)
        Return CInt(databaseTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
    End Function

    ''' <summary>
    ''' Reads the decrypted IndexField when includeIndexFieldParameter is set. When
    ''' includeFormulaAndDFKAParameter is set, it adds every column the Formula references, or the
    ''' DFKA column if Formula is empty. Unknown names are skipped and no column is added twice. For
    ''' example, IndexField naming A and a Formula referencing B and A gives [A, B] for (True,
    ''' True).
    ''' </summary>
    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList
        Dim dfka As String
        Dim indexField As String = ""
        Dim formula As String = ""
        dfka = ""
        Dim selectedColumns As New ColumnList()

        ' Presence is tested on the raw request value, but the decrypted value is the one used.
        If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
            indexField = Me.Page.GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
            formula = Me.Page.GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
            dfka = Me.Page.GetDecryptedURLParameter("DFKA")
        End If

        If includeIndexFieldParameter AndAlso indexField <> "" Then
            Dim indexColumn As BaseColumn = BasePositionsTable.GetColumnByName(indexField)
            If indexColumn IsNot Nothing AndAlso Not selectedColumns.Contains(indexColumn) Then
                selectedColumns.Add(indexColumn)
            End If
        End If

        If includeFormulaAndDFKAParameter Then
            If formula <> "" Then
                For Each formulaColumn As BaseColumn In MiscUtils.GetFormulaFieldList(formula, PositionsTable.Instance.TableDefinition)
                    If formulaColumn IsNot Nothing AndAlso Not selectedColumns.Contains(formulaColumn) Then
                        selectedColumns.Add(formulaColumn)
                    End If
                Next
            ElseIf dfka <> "" Then
                Dim dfkaColumn As BaseColumn = BasePositionsTable.GetColumnByName(dfka)
                If dfkaColumn IsNot Nothing AndAlso Not selectedColumns.Contains(dfkaColumn) Then
                    selectedColumns.Add(dfkaColumn)
                End If
            End If
        End If

        Return selectedColumns
    End Function

    ''' <summary>
    ''' The session copies written by SaveControlsToSession are removed here. Control_Init has
    ''' already read them earlier in the request.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        Me.ClearControlsFromSession()

        ' With no data, the pagination, buttons and row visibility are left as they were.
        If Me.DataSource Is Nothing Then
            Return
        End If

        Me.BindPaginationControls()

        ' Bind the repeater with the list of records.
        Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
            Return
        End If
        rep.DataSource = Me.DataSource
        rep.DataBind()

        ' Rows are matched to DataSource and UIData by position. A row whose id is queued in
        ' DeletedRecordIds stays hidden, so pending deletions remain invisible across postbacks.
        Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
            Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
            recControl.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next

        SetSearch()
        SetSearchButton()
        SetAddButton()
        SetClearButton()
        SetCommitButton()

        SetFormulaControls()

        ' The Mode parameter picks the action button. Only FieldFilterMultiSelection keeps Commit,
        ' only FieldValueSingleSelection keeps Add, and any other mode hides both.
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
            Me.CommitButton.Visible = False
        End If
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
            Me.AddButton.Visible = False
        End If

        RegisterJSClearSelection()
        RegisterJSCommitSelection()
    End Sub

    ''' <summary>
    ''' Empty overridable hook that DataBind calls after binding the rows.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
    End Sub

    ''' <summary>
    ''' Empty overridable hook that Control_PreRender calls before reloading.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    ''' <summary>
    ''' The evaluator's variables are cleared and refilled on every call, so a reused evaluator
    ''' passed in as e keeps nothing from earlier calls. A Nothing result becomes "". A format is
    ''' applied only when the formula does not already contain "Format(". For example, format "C" is
    ''' applied to a plain expression, but a formula that calls Format( itself is returned as
    ''' evaluated.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        e.Variables.Clear()

        ' Add the variables for the formula evaluation.
        If variables IsNot Nothing Then
            Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        Dim resultObj As Object = e.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If

        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(resultObj, format)
        Else
            Return resultObj.ToString()
        End If
    End Function

    ''' <summary>
    ''' The shorter overloads all call the six-argument version, passing Nothing for missing
    ''' arguments and True for includeDS when it is not given.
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
    ''' Clears the current sort, then takes the session-saved sort if there is one, or else an empty
    ''' OrderBy, and returns to the first page.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        Me.PageIndex = 0
    End Sub

    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' The page label is one-based, or "0" when the page holds no records. _TotalPages decides next
    ''' and last: -1 leaves them enabled without running a count query, 0 disables them, and
    ''' otherwise they are disabled on the final page, for example PageIndex 2 of 3 pages.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        ' Bind the pagination labels.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        ' Bind the pagination buttons.
        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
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
    ''' Queued rows are deleted, visible rows are saved, and hidden rows that are not queued are
    ''' skipped. Afterwards every row is marked as existing and the queue is emptied, so a later
    ''' save does not repeat the deletions.
    ''' </summary>
    Public Overridable Sub SaveData()
        Dim recCtl As SelectorTableControlRow
        For Each recCtl In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next

        Me.DataChanged = True
        Me.ResetData = True

        ' Mark the saved rows as existing records.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next

        Me.DeletedRecordIds = Nothing
    End Sub

    ''' <summary>
    ''' Overridable. The base adds no join conditions.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        Dim jFilter As CompoundFilter = New CompoundFilter()
        Return jFilter
    End Function

    ''' <summary>
    ''' Returns the CurrentSortOrder object itself, so any change to the returned OrderBy changes
    ''' the table's sort.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Clears the shared PositionsTable instance's InnerFilter first, then normalizes the search
    ''' box text in place. Text equal to the hint, or starting with it, is blanked, and a leading
    ''' "..." is removed. A trailing "..." is removed together with the last partial word, so
    ''' "senior devel..." becomes "senior". Each column gets a Contains test, joined with OR, and a
    ''' dependOnField equality filter is ANDed on.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        PositionsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim hasFiltersSelectorTableControl As Boolean = False

        If MiscUtils.IsValueSelected(Me.Search) Then
            If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                Me.Search.Text = ""
            ElseIf Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                Me.Search.Text = ""
            Else
                ' Strip "..." from the beginning and the end of the search text.
                If Me.Search.Text.StartsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
                End If
                If Me.Search.Text.EndsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)
                    ' Strip the last word too, as it is likely a partial word.
                    Dim endindex As Integer = Me.Search.Text.Length - 1
                    ' Walks back from the last character to the nearest whitespace. If none is
                    ' found above index 0, the text is kept whole, so "devel..." becomes "devel".
                    While endindex > 0 AndAlso Not Char.IsWhiteSpace(Me.Search.Text(endindex))
                        endindex -= 1
                    End While
                    If endindex > 0 Then
                        Me.Search.Text = Me.Search.Text.Substring(0, endindex)
                    End If
                End If
            End If

            Dim formatedSearchText As String = MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search))

            ' Checked again because the normalization above may have emptied the box.
            If MiscUtils.IsValueSelected(Me.Search) Then
                Dim searchFilter As WhereClause = New WhereClause()
                Dim cols As ColumnList = GetColumnListFromURLParameters(False, True)
                If cols.Count = 0 Then
                    cols = GetColumnListFromURLParameters(True, False)
                End If
                ' Each column gets one Contains condition, joined with OR, so a row matches when
                ' any chosen column holds the term.
                For Each col As BaseColumn In cols
                    searchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search)), True, False)
                Next
                wc.iAND(searchFilter)
            End If
        End If

        ' Needs a non-empty dependOnField and any dependOnVal, even an empty one. Both values are
        ' decrypted, and an unknown column name adds no filter.
        If Not String.IsNullOrEmpty(Me.Page.Request("dependOnField")) AndAlso Me.Page.Request("dependOnVal") IsNot Nothing Then
            Dim dependOnColumn As BaseColumn = BasePositionsTable.GetColumnByName(Me.Page.GetDecryptedURLParameter("dependOnField"))
            If dependOnColumn IsNot Nothing Then
                Dim dependOnFilter As WhereClause = New WhereClause(dependOnColumn, BaseFilter.ComparisonOperator.EqualsTo, Me.Page.GetDecryptedURLParameter("dependOnVal"))
                wc.iAND(dependOnFilter)
            End If
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Type-ahead version that leaves the search box untouched and filters only when
    ''' fromSearchControl is "Search". It strips "..." the same way as above, then trims. In
    ''' WordsStartingWithSearchString mode each column gets two tests joined with OR: Starts_With
    ''' the term, or Contains the separator text followed by the term. Any other mode uses a plain
    ''' Contains test.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        PositionsTable.Instance.InnerFilter = Nothing
        Dim appRelativeVirtualPath As String
        Dim hasFiltersSelectorTableControl As Boolean
        Dim wc As WhereClause = New WhereClause()
        hasFiltersSelectorTableControl = False
        appRelativeVirtualPath = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search" Then
            Dim formatedSearchText As String = searchText
            ' Strip "..." from the beginning and the end of the search text.
            If searchText.StartsWith("...") Then
                formatedSearchText = searchText.Substring(3, searchText.Length - 3)
            End If
            If formatedSearchText.EndsWith("...") Then
                formatedSearchText = formatedSearchText.Substring(0, formatedSearchText.Length - 3)
                ' Strip the last word too, as it is likely a partial word.
                Dim endindex As Integer = formatedSearchText.Length - 1
                While endindex > 0 AndAlso Not Char.IsWhiteSpace(formatedSearchText(endindex))
                    endindex -= 1
                End While
                If endindex > 0 Then
                    formatedSearchText = formatedSearchText.Substring(0, endindex)
                End If
            End If
            formatedSearchText = formatedSearchText.Trim()

            If MiscUtils.IsValueSelected(formatedSearchText) Then
                Dim searchFilter As WhereClause = New WhereClause()
                ' InvariantLCase makes the mode name case-insensitive, so the mixed-case value
                ' from GetAutoCompletionList_Search matches.
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    Dim cols As ColumnList = GetColumnListFromURLParameters(False, True)
                    If cols.Count = 0 Then
                        cols = GetColumnListFromURLParameters(True, False)
                    End If
                    For Each col As BaseColumn In cols
                        searchFilter.iOR(col, BaseFilter.ComparisonOperator.Starts_With, formatedSearchText, True, False)
                        searchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchText, True, False)
                    Next
                Else
                    Dim cols As ColumnList = GetColumnListFromURLParameters(False, True)
                    If cols.Count = 0 Then
                        cols = GetColumnListFromURLParameters(True, False)
                    End If
                    For Each col As BaseColumn In cols
                        searchFilter.iOR(col, BaseFilter.ComparisonOperator.Contains, formatedSearchText, True, False)
                    Next
                End If
                wc.iAND(searchFilter)
            End If
        End If

        Return wc
    End Function

    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim resultList As ArrayList = New ArrayList()
        Dim wordList As ArrayList = New ArrayList()

        Dim filterJoin As CompoundFilter = CreateCompoundJoinFilter()
        ' A count of 0 is treated as 10. The count is used both as the page size and as the cap on
        ' results.
        If count = 0 Then
            count = 10
        End If
        ' Uses word-start matching, with the text "[^a-zA-Z0-9]" as the separator placed before
        ' the prefix.
        Dim wc As WhereClause = CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
        Dim recordList() As PositionsRecord = BasePositionsTable.GetRecords(filterJoin, wc, Nothing, 0, count, count)
        Dim rec As PositionsRecord = Nothing
        Dim resultItem As String = ""
        For Each rec In recordList
            ' Stop when the list has reached the requested size.
            If resultList.Count >= count Then
                Exit For
            End If
        Next

        resultList.Sort()
        Dim result() As String = New String(resultList.Count - 1) {}
        Array.Copy(resultList.ToArray(), result, resultList.Count)
        Return result
    End Function

    ''' <summary>
    ''' Calls the main overload with stripHTML set to False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Returns True only when an entry was added. It first finds the prefix case-insensitively
    ''' under the current culture: index is -1 when the prefix is absent and 0 when the item starts
    ''' with it. A match is then checked against the search mode, a window of about columnLength
    ''' characters is cut around it, and only the line holding the prefix is kept. The result is
    ''' added unless it is empty or already listed.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Formats the result item and adds it to the list of suggestions.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' Find the word that begins with the prefix text.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
            ' The separator text is inserted as raw regex while the prefix is escaped. With
            ' separator "[^a-zA-Z0-9]" and prefix "dev", "Web-developer" first matches "-dev" at
            ' 3. The "\S*" pattern then moves index back to 0, the start of that run of non-space
            ' characters.
            Dim regex1 As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex1.IsMatch(resultItem) Then
                index = regex1.Match(resultItem).Index
                isFound = True
            End If
            If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                Dim regex2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regex2.IsMatch(resultItem) Then
                    index = regex2.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' An item is accepted when it starts with the prefix, when a word-start match was found,
        ' or when the mode is AnywhereInString. In any other case nothing is added and False is
        ' returned.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' The window starts at the match and runs forward. In AnywhereInString mode the start
            ' moves back to the beginning of the word that contains the match. Text longer than
            ' the window is cut at whole words.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim wordStartRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordStartRegex.IsMatch(resultItem) Then
                    index = wordStartRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' For example, a 30-character item with the match at 22 and columnLength 10 leaves
                ' 8 characters, so the tail from 22 is used as it is.
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        itemToAdd = resultItem
                    Else
                        itemToAdd = resultItem.Substring(index)
                    End If
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' subStringBeginIndex is half the window, and CInt rounds halves to even, so 20
                ' gives 10, 15 gives 8 and 25 gives 12. Items no longer than the window are shown
                ' whole. Matches near the end show the last columnLength characters, and matches
                ' within the first half-window show the start. Any other match is centred, with
                ' about half the window on each side.
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                    ' The match is near the end of the string.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf index <= subStringBeginIndex Then
                    ' The match is near the beginning of the string.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    ' Show text before and after the match.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' The window ends at the first whitespace after the matched text, or at the end of
                ' the item, and shows up to columnLength characters before that point.
                Dim wordEndRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' endOfMatch is the position just past the prefix found at or after index, and is
                ' at least index+1. For example, "Senior web developer" with prefix "web" at 7
                ' gives 10. The next whitespace is at 10, so with columnLength 20 the window is
                ' "Senior web".
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If wordEndRegex.IsMatch(resultItem, endOfMatch) Then
                    index = wordEndRegex.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' Keep only the line that holds the prefix text.
            Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' If cutting the window removed the prefix, the item is rejected.
            If prefixTextIndex < 0 Then
                Return False
            End If

            ' The text is cut at the first line break after the prefix, then everything up to the
            ' last break before the prefix is removed. With prefix "web", "Title", line break,
            ' "Senior web", line break, "Remote" becomes "Senior web".
            Dim newLineAfterRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLineIndexAfterPrefix As Integer = -1
            If newLineAfterRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                newLineIndexAfterPrefix = newLineAfterRegex.Match(itemToAdd, prefixTextIndex).Index
            End If
            If newLineIndexAfterPrefix > -1 Then
                itemToAdd = itemToAdd.Substring(0, newLineIndexAfterPrefix)
            End If

            Dim newLineBeforeRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newLineIndexBeforePrefix As Integer = -1
            If newLineBeforeRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                newLineIndexBeforePrefix = newLineBeforeRegex.Match(itemToAdd, prefixTextIndex).Index
            End If
            If newLineIndexBeforePrefix > -1 Then
                itemToAdd = itemToAdd.Substring(newLineIndexBeforePrefix + newLineBeforeRegex.Match(itemToAdd, prefixTextIndex).Length)
            End If

            ' Duplicates are compared as exact strings, so the same text from two records appears
            ' only once.
            If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                resultList.Add(itemToAdd)
                isAdded = True
            End If
        End If

        Return isAdded
    End Function

    Protected Overridable Sub GetPageSize()
        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unless ResetData is set, each visible new row on screen is kept as a new empty
    ''' PositionsRecord together with its preserved UI state. AddNewRecord further blanks are then
    ''' inserted ahead of them, and the counter is reset to 0. Records and UI hashtables go in at
    ''' index 0 in step, so DataSource(i) and UIData(i) stay paired. For example, two kept rows and
    ''' AddNewRecord 1 put three blanks ahead of the fetched records. If no repeater is found,
    ''' nothing is added and the counter is left unchanged.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()

        ' Keep the new rows that are still shown.
        If Not Me.ResetData Then
            Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If

            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
                If recControl.Visible AndAlso recControl.IsNewRecord Then
                    Dim rec As PositionsRecord = New PositionsRecord()
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add the requested number of new records.
        Dim count As Integer = 0
        For count = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New PositionsRecord())
            newUIDataList.Insert(0, New Hashtable())
        Next
        Me.AddNewRecord = 0

        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)
            Me.DataSource = DirectCast(finalList.ToArray(GetType(PositionsRecord)), PositionsRecord())
        End If

        If newUIDataList.Count > 0 Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If
    End Sub

    ''' <summary>
    ''' New rows are ignored. Ids are bracketed and joined with commas, so adding 7 and then 12
    ''' gives "[7],[12]". Existing ids are not checked, so the same id can be added twice.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
        If rec.IsNewRecord Then
            Return
        End If

        If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
            Return False
        End If

        ' The brackets make the substring test match whole ids, so id 1 does not match inside
        ' "[12]".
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
    ''' On focus, a box showing the hint is cleared and given the class Search_Input. On blur, an
    ''' empty box gets the hint back with the class Search_InputHint. Because the hint can be posted
    ''' back as a value, the server code discards text that equals it or starts with it.
    ''' </summary>
    Public Overridable Sub SetSearch()
        Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
        Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
    End Sub

    ''' <summary>
    ''' The reload happens here, after the click handlers have set DataChanged, ResetData or new
    ''' page values, so a single load reflects every change made in the request. Loading and binding
    ''' share one transaction, which is always ended in Finally, and errors become a client alert.
    ''' If a handler has set ErrorOnPage, the reload is skipped.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction()

            Me.RegisterPostback()

            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Reload the data and refresh the control.
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        Me.SaveToSession(Me.Search, Me.Search.Text)

        ' The sort order is written to session only when it is a GeoOrderBy; search text, page
        ' values and pending deletions are always written.
        If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    ''' <summary>
    ''' Runs on every Load and writes to the plain key Search_Ajax, separate from the per-control
    ''' keys.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession("Search_Ajax", Me.Search.Text)

        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes the same five per-control keys that SaveControlsToSession writes.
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
    ''' On postback this restores the sort order, page size and queued deletions, replacing the
    ''' session values read in Control_Init; an empty saved sort becomes an empty OrderBy. The
    ''' Pagination control's _Summary text box selects the paging style.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CStr(ViewState("SelectorTableControl_OrderBy"))
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim() <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        Dim pageSizeStr As String
        Dim paginationCtrl As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim paginationType As String = ""
        If paginationCtrl IsNot Nothing Then
            Dim summaryCtrl As System.Web.UI.Control = paginationCtrl.FindControl("_Summary")
            If summaryCtrl IsNot Nothing Then
                If DirectCast(summaryCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                    paginationType = "Infinite Pagination"
                End If
                If DirectCast(summaryCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    paginationType = "Infinite Pagination Mobile"
                End If
            End If
        End If

        ' With "Infinite Pagination" the saved page index is not restored. With "Infinite
        ' Pagination Mobile" it is reset to 0 unless the query string contains InfiIframe.
        If Not paginationType.Equals("Infinite Pagination") Then
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            Dim pageIndexStr As String = CStr(ViewState("Page_Index"))
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexStr)
            End If
        End If

        pageSizeStr = CStr(ViewState("Page_Size"))
        If pageSizeStr IsNot Nothing Then
            Me.PageSize = CInt(pageSizeStr)
        End If

        Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
    End Sub

    ''' <summary>
    ''' The values go into ViewState before the base SaveViewState call, so they are included in the
    ''' state it returns. LoadViewState reads the same keys.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize

        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Empty overridable hooks that DataBind calls for per-button setup.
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
    ''' Each pagination handler only changes page state and sets DataChanged; the reload happens
    ''' later in Control_PreRender. On error a handler sets ErrorOnPage, which skips that reload,
    ''' and shows an alert.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.PageIndex = 0
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The index is not computed here; LoadData turns DisplayLastPage into the final PageIndex.
    ''' </summary>
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.DisplayLastPage = True
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' There is no upper bound here; an index past the end is handled by LoadData's empty-page
    ''' retry.
    ''' </summary>
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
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
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            ' The typed page number is one-based, so "3" gives PageIndex 2. Text that is not a
            ' number makes Integer.Parse throw, and the error is shown as an alert.
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Stops at 0, and sets DataChanged only when the page actually changes.
    ''' </summary>
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            If Me.PageIndex > 0 Then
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
    ''' Setting DataChanged is enough, because the reload in PreRender calls CreateWhereClause,
    ''' which reads the search box.
    ''' </summary>
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a link to the Positions add page with tabs and Save-and-New hidden, and carries
    ''' RedirectStyle along. Both this control and the page then expand the URL. If anything fails,
    ''' the transaction is rolled back, the redirect is cancelled and an alert is shown.
    ''' </summary>
    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean
        Dim target As String
        Dim url As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
        If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        shouldRedirect = True
        target = ""

        Try
            DbUtils.StartTransaction()

            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)

            ' Pass the selector parameters on to the add page.
            Dim qParams As String() = "Target,IndexField,Formula,DFKA".Split(","c)
            Dim qString As String = ""
            If qParams.Length > 0 Then
                For Each qParam As String In qParams
                    If Me.Page.Request(qParam) <> "" Then
                        qString = qString & "&" & qParam & "=" & Me.Page.Request(qParam)
                    End If
                Next
                ' Target, IndexField, Formula and DFKA are copied as raw request values. The
                ' leading "&" is trimmed so that exactly one separator joins them: "&" when the
                ' URL already has a query string, "?" otherwise.
                qString = qString.TrimStart("&"c)
                If url.Contains("?") Then
                    url = url & "&" & qString
                Else
                    url = url & "?" & qString
                End If
            End If
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        ' ShouldSaveControlsToSession is set on the page just before Response.Redirect.
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' On first read, the getter counts records with a new join filter and where clause; building
    ''' that clause also normalizes the search box text. Setting a value also sets TotalPages when
    ''' PageSize is positive, so 23 records at size 10 gives 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = BasePositionsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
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
    ''' A negative cached value makes the getter compute the page count from TotalRecords, which may
    ''' itself run a count query.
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

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property

    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the base _DataSource. DirectCast throws if the base holds anything other than
    ''' a PositionsRecord array.
    ''' </summary>
    Public Property DataSource() As PositionsRecord()
        Get
            Return DirectCast(MyBase._DataSource, PositionsRecord())
        End Get
        Set(ByVal value As PositionsRecord())
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' On first call, this builds the text for every record, then finds the row by reference in
    ''' DataSource. If the row is not found, the text at index 0 is returned. The cache is not
    ''' rebuilt if DataSource changes later.
    ''' </summary>
    Public Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String
        Dim index As Integer = 0
        If _QuickSelectorDisplayText Is Nothing Then
            _QuickSelectorDisplayText = New Dictionary(Of Integer, String)
            Dim tempVal As String = ""
            Dim displayText As New List(Of String)
            Dim duplicateHash As New Dictionary(Of Integer, String)

            For i As Integer = 0 To Me.DataSource.Length - 1
                Dim record As BaseRecord = Me.DataSource(i)
                tempVal = ""

                ' The Formula result is used first, then the DFKA column value.
                If Me.Page.Request("Formula") <> "" Then
                    tempVal = BaseFormulaUtilsGEN.EvaluateFormula(Me.Page.GetDecryptedURLParameter("Formula"), record)
                ElseIf Me.Page.Request("DFKA") <> "" Then
                    Dim column As BaseColumn = record.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))
                    tempVal = record.GetValue(column).ToString
                End If

                ' When the text is still empty, the IndexField value is used.
                If tempVal = "" AndAlso Me.Page.Request("IndexField") <> "" Then
                    Dim column2 As BaseColumn = record.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                    tempVal = record.GetValue(column2).ToString
                End If
                _QuickSelectorDisplayText.Add(i, tempVal)

                If Me.Page.Request("IndexField") <> "" Then
                    ' displayText holds the texts already seen, and only a repeated text starts
                    ' the suffixing pass. Every record sharing that text gets its index value
                    ' appended, so two "Clerk" rows with ids 4 and 9 become "Clerk (4)" and "Clerk
                    ' (9)".
                    If displayText.Contains(tempVal) Then
                        For Each item As KeyValuePair(Of Integer, String) In _QuickSelectorDisplayText
                            If item.Value = tempVal Then
                                Dim column As BaseColumn = record.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                                Dim indexValue As String = DataSource(item.Key).GetValue(column).ToString
                                If indexValue <> "" Then
                                    If duplicateHash.ContainsKey(item.Key) Then
                                        duplicateHash(item.Key) = item.Value & " (" & indexValue & ")"
                                    Else
                                        duplicateHash.Add(item.Key, item.Value & " (" & indexValue & ")")
                                    End If
                                End If
                            End If
                        Next
                    Else
                        displayText.Add(tempVal)
                    End If
                End If

            Next

            ' The suffixes are applied after the loop so that comparisons inside the loop see the
            ' plain texts.
            For Each item As KeyValuePair(Of Integer, String) In duplicateHash
                _QuickSelectorDisplayText(item.Key) = item.Value
            Next

        End If

        ' Rows are matched by object identity against row.DataSource, so the row must have been
        ' bound from this same array.
        For i As Integer = 0 To Me.DataSource.Length - 1
            If DataSource(i) Is row.DataSource Then
                index = i
            End If
        Next

        Return _QuickSelectorDisplayText(index)

    End Function

End Class

End Namespace
