#Region "Imports statements"

Imports System.Collections.Generic
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Departments_QuickSelector

''' <summary>
''' The departments listed by the quick selector page: one page of them, searched on the columns
''' the opener names in the URL (Formula or DFKA, else IndexField), with the selection buttons.
''' </summary>
Public Class BaseSelectorTableControl
        Inherits BaseApplicationTableControl

#Region "Control Event Handlers"

    ''' <summary>
    ''' Restores the search text from session only on a first request, so text kept from an earlier
    ''' visit comes back while postbacks keep what the user typed. On every request it rebuilds the
    ''' sort order and reads page size and index from session, falling back to 10 and 0. On a
    ''' postback, LoadViewState runs after Init and replaces both paging values with the ones kept
    ''' in view state.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Set default search text; the hint text is never searched as a term.
        If Not Me.Page.IsPostBack AndAlso Me.InSession(Me.Search) Then
            Dim searchText As String = Me.GetFromSession(Me.Search)
            If Not StringUtils.InvariantEquals(searchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                Me.Search.Text = searchText
            End If
        End If

        ' Sort by the Formula or DFKA columns of the URL, else by its IndexField column.
        Me.CurrentSortOrder = New OrderBy(True, False)
        Dim colList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
        If colList.Count = 0 Then
            colList = Me.GetColumnListFromURLParameters(True, False)
        End If
        For Each col As BaseColumn In colList
            ' Very_Large_String and Password columns are skipped, so a URL that names only such
            ' columns leaves the sort order with no items.
            If col.ColumnType.ToString() <> "Very_Large_String" AndAlso col.ColumnType.ToString() <> "Password" Then
                Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
            End If
        Next

        ' Setup default pagination settings
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' SaveControlsToSession stores these values as strings, and CInt turns them back into
        ' numbers; the defaults apply only when nothing was saved.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    ''' <summary>
    ''' The handlers are attached again on each request. Button click events are raised after Load,
    ''' so the clicks of this postback reach them.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Setup the pagination events.
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        AddHandler AddButton.Button.Click, AddressOf AddButton_Click

        ' The hint text goes inside double quotes in this startup script, together with the client
        ' id of the search box.
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Me.Search.ClientID & """);", True)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fills DataSource with the current page of departments and counts them all.
    ''' </summary>
    Public Overridable Sub LoadData()
        Dim join As CompoundFilter = New CompoundFilter()
        Dim wc As WhereClause = CreateWhereClause()
        ' The TotalRecords setter also works out TotalPages from the current PageSize, which is
        ' why the count is taken before the page index is clamped.
        Me.TotalRecords = DepartmentsTable.GetRecordCount(join, wc)

        If Me.PageSize < 1 Then Me.PageSize = 1
        ' Clamps the page index to the pages that exist. For example, 23 records at size 10 give 3
        ' pages, so a Last click, or an index of 5, ends on index 2. With no records TotalPages is
        ' 0, the index becomes -1, and the next line lifts it to 0.
        If Me.DisplayLastPage OrElse Me.PageIndex >= Me.TotalPages Then
            Me.PageIndex = Me.TotalPages - 1
            Me.DisplayLastPage = False
        End If
        If Me.PageIndex < 0 Then Me.PageIndex = 0

        Me.DataSource = DepartmentsTable.GetRecords(join, wc, Me.CurrentSortOrder, Me.PageIndex, Me.PageSize)
        ' Clears the cached display texts so that GetQuickSelectorDisplayText rebuilds them for
        ' the page just loaded.
        Me._QuickSelectorDisplayText = Nothing
    End Sub

    ''' <summary>
    ''' The columns named by the URL parameters IndexField, and Formula or else DFKA.
    ''' </summary>
    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList
        ' Column names that do not resolve are dropped, and a column already in the list is not
        ' added twice. Formula wins over DFKA. The presence of a parameter is checked on the raw
        ' request, but the column is looked up by its decrypted value. When nothing matches, the
        ' list is empty.
        Dim colList As New ColumnList
        Dim columns As ColumnList = DepartmentsTable.Instance.TableDefinition.ColumnList
        Dim col As BaseColumn
        If includeIndexFieldParameter AndAlso Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
            col = columns.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
            If col IsNot Nothing Then colList.Add(col)
        End If
        If includeFormulaAndDFKAParameter Then
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                For Each col In MiscUtils.GetFormulaFieldList(Me.Page.GetDecryptedURLParameter("Formula"), DepartmentsTable.Instance.TableDefinition)
                    If col IsNot Nothing AndAlso Not colList.Contains(col) Then colList.Add(col)
                Next
            ElseIf Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                col = columns.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))
                If col IsNot Nothing AndAlso Not colList.Contains(col) Then colList.Add(col)
            End If
        End If
        Return colList
    End Function

    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Values kept in session are cleared once the table binds, so they are restored only on
        ' the first request after they were saved.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no data loaded, the pagination, rows, search handlers and button visibility are
            ' all left unbound.
            Return
        End If

        Me.BindPaginationControls()

        Dim repeater As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), WebControls.Repeater)
        If repeater Is Nothing Then
            Return
        End If
        repeater.DataSource = Me.DataSource
        repeater.DataBind()

        Dim recCount As Integer = 0
        ' Repeater items are paired with records by position. This holds because the repeater was
        ' bound to this same array just above.
        For Each repeaterItem As WebControls.RepeaterItem In repeater.Items
            Dim recControl As BaseSelectorTableControlRow = DirectCast(repeaterItem.FindControl("SelectorTableControlRow"), BaseSelectorTableControlRow)
            recControl.DataSource = Me.DataSource(recCount)
            recControl.DataBind()
            recCount = recCount + 1
        Next

        Me.SetSearch()

        ' Commit shows only in FieldFilterMultiSelection mode and Add only in FieldValueSingleSelection mode.
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
            Me.CommitButton.Visible = False
        End If
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
            Me.AddButton.Visible = False
        End If

        Me.RegisterJSClearSelection()
        Me.RegisterJSCommitSelection()
    End Sub

    ''' <summary>
    ''' On the first of 3 pages, First and Previous are disabled while Next and Last stay enabled.
    ''' With no records the box shows 0 and all four are disabled, because 0 &lt; -1 is false.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        If Me.DataSource.Length > 0 Then
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        Me.Pagination.LastPage.Enabled = Me.PageIndex < Me.TotalPages - 1
        Me.Pagination.NextPage.Enabled = Me.PageIndex < Me.TotalPages - 1
    End Sub

    ''' <summary>
    ''' The search text, on the search columns of the URL, and the dependOnField filter.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Clears any inner filter left on the shared DepartmentsTable.Instance before the clause
        ' for this request is built.
        DepartmentsTable.Instance.InnerFilter = Nothing
        Dim wc As New WhereClause()

        ' Text that begins with the hint counts as no search, so the box is emptied and the second
        ' check below skips the search clause.
        If MiscUtils.IsValueSelected(Me.Search) Then
            If Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                Me.Search.Text = ""
            End If
        End If
        ' The search text is ORed across the same columns used for sorting: Formula or DFKA first,
        ' else IndexField. That group is then ANDed with the dependOnField filter. With no columns
        ' found, the group is empty.
        If MiscUtils.IsValueSelected(Me.Search) Then
            Dim innerClause As New WhereClause()
            Dim selectColumnList As ColumnList = GetColumnListFromURLParameters(False, True)
            If selectColumnList.Count = 0 Then
                selectColumnList = GetColumnListFromURLParameters(True, False)
            End If
            For Each selectedColumn As BaseColumn In selectColumnList
                innerClause.iOR(selectedColumn, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search)), True, False)
            Next
            wc.iAND(innerClause)
        End If

        ' Only a missing dependOnVal skips this filter. An empty value still adds an equality test
        ' on the decrypted value.
        If Not String.IsNullOrEmpty(Me.Page.Request("dependOnField")) AndAlso Me.Page.Request("dependOnVal") IsNot Nothing Then
            Dim dependColumn As BaseColumn = DepartmentsTable.Instance.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("dependOnField"))
            If dependColumn IsNot Nothing Then
                wc.iAND(New WhereClause(dependColumn, BaseFilter.ComparisonOperator.EqualsTo, Me.Page.GetDecryptedURLParameter("dependOnVal")))
            End If
        End If

        Return wc
    End Function

    ''' <summary>
    ''' The hint is placed inside single quotes in the handlers, so the resource text must not
    ''' contain a single quote.
    ''' </summary>
    Public Overridable Sub SetSearch()
        ' On focus the hint is cleared and the box switches to the Search_Input class; on blur an
        ' empty box gets the hint back with the Search_InputHint class.
        Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
        Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
    End Sub

    ''' <summary>
    ''' The display text of a row: the Formula parameter, else the DFKA column, else the IndexField
    ''' value. Rows sharing a display text get their IndexField value appended, e.g. "Sales (3)".
    ''' The texts are made once for each page of records loaded.
    ''' </summary>
    Public Function GetQuickSelectorDisplayText(ByVal row As BaseSelectorTableControlRow) As String
        ' On a postback that leaves the table as it was, the rows reload their records but the
        ' table has none loaded: a row keeps the text it shows.
        If Me.DataSource Is Nothing Then Return row.QuickSelectorItem.Text
        ' The texts are built once per loaded page; LoadData resets the cache to Nothing.
        If Me._QuickSelectorDisplayText Is Nothing Then
            Me._QuickSelectorDisplayText = New List(Of String)
            Dim indexColumn As BaseColumn = Nothing
            ' In Visual Basic a missing parameter compares equal to "", so an absent IndexField
            ' and an empty one both leave indexColumn as Nothing.
            If Me.Page.Request("IndexField") <> "" Then
                indexColumn = DepartmentsTable.Instance.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
            End If
            For Each rec As DepartmentsRecord In Me.DataSource
                Dim displayText As String = ""
                If Me.Page.Request("Formula") <> "" Then
                    displayText = BaseFormulaUtilsGEN.EvaluateFormula(Me.Page.GetDecryptedURLParameter("Formula"), rec)
                ElseIf Me.Page.Request("DFKA") <> "" Then
                    displayText = rec.GetValue(rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))).ToString()
                End If
                ' A record whose Formula or DFKA text comes out empty falls back to its IndexField
                ' value.
                If displayText = "" AndAlso indexColumn IsNot Nothing Then
                    displayText = rec.GetValue(indexColumn).ToString()
                End If
                Me._QuickSelectorDisplayText.Add(displayText)
            Next
            ' Duplicates are compared on a snapshot of the texts, so a suffix added to one row
            ' does not stop its twins from matching. For texts Sales, Sales, HR with index values
            ' 3, 7 and 5, the result is "Sales (3)", "Sales (7)" and "HR".
            If indexColumn IsNot Nothing Then
                Dim texts As String() = Me._QuickSelectorDisplayText.ToArray()
                For i As Integer = 0 To texts.Length - 1
                    Dim indexValue As String = Me.DataSource(i).GetValue(indexColumn).ToString()
                    ' A row whose index value is empty keeps its plain text even when the text is
                    ' duplicated.
                    If indexValue <> "" AndAlso Array.IndexOf(texts, texts(i)) <> Array.LastIndexOf(texts, texts(i)) Then
                        Me._QuickSelectorDisplayText(i) = texts(i) & " (" & indexValue & ")"
                    End If
                Next
            End If
        End If
        ' A row reloads its record before it is shown, so its record is found by its key.
        Dim rowIndex As Integer = 0
        ' A row matches its record either by reference or by unique id, and the last match wins.
        ' If no record matches, rowIndex stays 0 and the row gets the first record's text.
        For i As Integer = 0 To Me.DataSource.Length - 1
            If Me.DataSource(i) Is row.DataSource OrElse Me.DataSource(i).GetID().ToXmlString() = row.RecordUniqueId Then rowIndex = i
        Next
        Return Me._QuickSelectorDisplayText(rowIndex)
    End Function
    ''' <summary>
    ''' Holds one text per entry of DataSource, in the same order; Nothing means the texts have not
    ''' been built yet.
    ''' </summary>
    Dim _QuickSelectorDisplayText As List(Of String)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting the count of records also sets TotalPages, e.g. 23 records at size 10 give 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' When PageSize is 0 or less, TotalPages keeps its previous value.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    ''' <summary>
    ''' The value is -1 until LoadData has counted the records.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    Public Property TotalPages() As Integer
    Public Property DisplayLastPage() As Boolean
    Public Property CurrentSortOrder() As OrderBy

    ''' <summary>
    ''' Gives the base control's untyped data source a DepartmentsRecord array type.
    ''' </summary>
    Public Shadows Property DataSource() As DepartmentsRecord()
        Get
            Return CType(Me._DataSource, DepartmentsRecord())
        End Get
        Set(ByVal value() As DepartmentsRecord)
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these control properties searches the control tree on every access and returns
    ''' Nothing when no control has that id.
    ''' </summary>
    Public ReadOnly Property AddButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property CommitButton() As IThemeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property Pagination() As IPaginationModern
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property

    Public ReadOnly Property Search() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Search"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

#Region "State Management"

    ''' <summary>
    ''' Reloads when a button changed the page, search or size; errors become an alert.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        ' Loading and binding share one transaction. EndTransaction sits in Finally, so it runs
        ' even when LoadData or DataBind throws.
        Try
            DbUtils.StartTransaction()
            ' When ErrorOnPage is set, for example by a page number that could not be parsed, no
            ' reload happens and the table keeps its previous rendering.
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

    ''' <summary>
    ''' AddButton_Click asks for this save before redirecting, so Control_Init can restore the
    ''' search, page and size when the user comes back.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        Me.SaveToSession(Me.Search, Me.Search.Text)
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        Me.RemoveFromSession(Me.Search)
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
    End Sub

    ''' <summary>
    ''' On a postback these view state values override the session values that Control_Init read.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        If ViewState("Page_Index") IsNot Nothing Then Me.PageIndex = CInt(ViewState("Page_Index"))
        If ViewState("Page_Size") IsNot Nothing Then Me.PageSize = CInt(ViewState("Page_Size"))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Button Event Handlers"

    ''' <summary>
    ''' Each paging handler only changes the position and sets DataChanged; Control_PreRender then
    ''' reloads and binds.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Me.PageIndex = 0
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Me.DisplayLastPage = True
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The index may pass the last page here, and LoadData clamps it back to the last one.
        Me.PageIndex = Me.PageIndex + 1
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Already on the first page, the click does nothing and no reload follows.
        If Me.PageIndex > 0 Then
            Me.PageIndex = Me.PageIndex - 1
            Me.DataChanged = True
        End If
    End Sub

    ''' <summary>
    ''' The page box is 1-based: "3" becomes index 2. Text that is not a number is shown as an alert.
    ''' </summary>
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' The page size is set before the page text is parsed, so a bad page number still changes
        ' the size. ErrorOnPage then stops the reload. Entering 0 gives index -1, which LoadData
        ' raises to 0.
        Try
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The search text is read only when CreateWhereClause runs during the reload in PreRender.
    ''' </summary>
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Me.DataChanged = True
    End Sub

    ''' <summary>
    ''' The Add page of a department, handed the selector's Target, IndexField, Formula and DFKA as
    ''' received, so that the department added goes back to the opener.
    ''' </summary>
    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Dim url As String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"
        If Not Me.Page.Request("RedirectStyle") = "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        ' Parameters are copied from the raw request without decrypting, so the Add page receives
        ' them exactly as the selector did.
        For Each param As String In New String() {"Target", "IndexField", "Formula", "DFKA"}
            If Not Me.Page.Request(param) = "" Then
                url = url & "&" & param & "=" & Me.Page.Request(param)
            End If
        Next
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(url)
    End Sub

#End Region

End Class

End Namespace
