#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports JobApplicationSystem.Business
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


#End Region

  
Namespace Controls.Show_Role_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' Table control listing RoleRecord rows with a role-name quick selector, search box, sort
''' dropdown, paging and Excel/CSV, PDF and Word export. Filter state is kept in session and sort
''' and paging in view state.
''' </summary>
Public Class BaseRoleTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Restores the sort selection, the role-name filter and the search text from session only on
        ''' the first request. On postbacks the controls already hold the posted values, and restoring
        ''' would overwrite the user's input.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.OrderSort) Then initialVal = Me.GetFromSession(Me.OrderSort)
                If initialVal <> "" Then
                    ' The saved value is added as a temporary item so SelectedValue can be set to it.
                    ' PopulateOrderSort later builds the full list and selects the value again.
                    Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
                    Me.OrderSort.SelectedValue = initialVal
                End If
            End If

            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.RoleNameFilter) Then
                    initialVal = Me.GetFromSession(Me.RoleNameFilter)
                Else
                    ' Without a saved selection, the "RoleName" URL parameter seeds the filter.
                    initialVal = EvaluateFormula("URL(""RoleName"")")
                End If
                If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then initialVal = ""
                If initialVal <> "" Then
                    ' The session value starts with a comma, as written by SaveControlsToSession, so
                    ' empty elements are skipped until a value has been added.
                    Dim added As Boolean = False
                    For Each item As String In initialVal.Split(","c)
                        If added OrElse item <> "" Then
                            Me.RoleNameFilter.Items.Add(item)
                            added = True
                        End If
                    Next
                    For Each listItem As ListItem In Me.RoleNameFilter.Items
                        listItem.Selected = True
                    Next
                End If
            End If

            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.SearchText) Then initialVal = Me.GetFromSession(Me.SearchText)
                If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then initialVal = ""
                If initialVal <> "" Then
                    Me.SearchText.Text = initialVal
                End If
            End If

            ' Page size defaults to 10 and page index to 0 when nothing is in session.
            Me.CurrentSortOrder = New OrderBy(True, False)
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            ' Setup the button events.
            AddHandler ExcelButton.Click, AddressOf ExcelButton_Click
            AddHandler NewButton.Click, AddressOf NewButton_Click
            AddHandler PDFButton.Click, AddressOf PDFButton_Click
            AddHandler ResetButton.Click, AddressOf ResetButton_Click
            AddHandler SearchButton.Click, AddressOf SearchButton_Click
            AddHandler WordButton.Click, AddressOf WordButton_Click
            AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click
            AddHandler OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
            AddHandler RoleNameFilter.SelectedIndexChanged, AddressOf RoleNameFilter_SelectedIndexChanged

            ' The search box shows its watermark text while empty.
            Dim clientFun = "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & SearchText.ClientID & """);"
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", clientFun, True)
        End Sub

        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()

                If Me.DisplayLastPage Then
                    ' For example, 23 records with a page size of 10 give Ceiling(2.3) = 3 pages and a
                    ' page index of 2. With 0 records the index becomes -1, which the clamp below
                    ' raises to 0.
                    Dim iTotalRecords As Integer = GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                    Dim iTotalPages As Integer = CInt(Math.Ceiling(CDbl(iTotalRecords) / CDbl(Me.PageSize)))
                    Me.PageIndex = iTotalPages - 1
                End If

                ' Clamped after the last-page computation, which can give -1 for an empty result.
                If Me.PageIndex < 0 Then Me.PageIndex = 0
                If Me.PageSize < 1 Then Me.PageSize = 1

                ' Get the records from the database
                DataSource = GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)

                ' If the requested page comes back empty, the method loads again with
                ' DisplayLastPage set. This covers a page index beyond the end after Next, a
                ' narrower filter or deletions. The DisplayLastPage check allows only one retry,
                ' so an empty table does not recurse again.
                If (DbUtils.GetCreatedRecords(DataSource).Length = 0) AndAlso Not DisplayLastPage Then
                    DisplayLastPage = True
                    LoadData()
                    Exit Sub
                End If

            Catch ex As Exception
                ' Report the error
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                ' The message combines the outer and inner messages. The new exception's inner
                ' exception is ex.InnerException, which is Nothing when ex had none.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
            Return BaseRoleTable.GetRecords(join, where, orderBy, pageIndex, pageSize)
        End Function

        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            Return BaseRoleTable.GetRecordCount(join, where)
        End Function

        ''' <summary>
        ''' The session copies of the filter state are removed on every bind. They carry state only
        ''' until this control next binds.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from
            ' the database record. To do this it calls the DataBind for each of
            ' the rows in the table.

            MyBase.DataBind()
            ClearControlsFromSession()
            ' Exit if no records are being displayed.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "RoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            rep.DataSource = DataSource()
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As RoleTableControlRow = DirectCast(repItem.FindControl("RoleTableControlRow"), RoleTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                recControl.DataBind()
                index += 1
            Next

            ' Call the Set methods for each controls on the panel
            Me.SetRoleNameFilter()
            Me.SetOrderSort()
            Me.SetSearchText()
            Me.SetImportButton()
            Me.SetNewButton()
            Me.SetFiltersButton()
        End Sub

        ''' <summary>
        ''' Export buttons write a file to the response, which a partial (async) postback cannot
        ''' deliver. They are therefore registered for full postbacks.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(Me.ExcelButton)
            Me.Page.RegisterPostBackTrigger(Me.PDFButton)
            Me.Page.RegisterPostBackTrigger(Me.WordButton)
        End Sub

        ''' <summary>
        ''' Evaluates a formula with this control as the calling control. A Nothing result becomes "".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Dim e As New FormulaEvaluator()
            e.CallingControl = Me
            Dim o As Object = e.Evaluate(formula)
            If o Is Nothing Then
                Return ""
            End If
            Return o.ToString()
        End Function

        ' Add pagination capability
        ' Helper to manage pagination settings.
        Protected Overridable Sub BindPaginationControls()
            If (DbUtils.GetCreatedRecords(DataSource).Length > 0) Then
                Me.Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' Setup the pagination buttons. The page count is not taken, so Next and Last stay
            ' enabled; a page past the end loads as the last page (LoadData).
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            Me.Pagination.LastPage.Enabled = True
            Me.Pagination.NextPage.Enabled = True
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            ' Create a compound join filter join filters.
            Dim newFilter As CompoundFilter = New CompoundFilter()

            Return newFilter
        End Function

        Public Overridable Function CreateOrderBy() As OrderBy

            ' Order the query. The user can change the CurrentSortOrder property through the
            ' OrderSort dropdown.
            Return Me.CurrentSortOrder

        End Function

        ''' <summary>
        ''' Builds the filter from the posted controls. InnerFilter is cleared on the shared RoleTable
        ''' instance before the clause is composed.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' This CreateWhereClause is used for loading the data.
            RoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' Compose the WHERE clause consiting of:
            ' 1. User selected search criteria.
            ' 2. User selected filter criteria.

            If MiscUtils.IsValueSelected(RoleNameFilter) Then

                ' Get the selected values and set the appropriate filter.
                Dim iRoleNameSelectedCount As Integer = 0
                For Each item As ListItem In RoleNameFilter.Items
                    If item.Selected Then iRoleNameSelectedCount += 1
                Next
                Dim subCriteria = New WhereClause()
                For Each item As ListItem In RoleNameFilter.Items
                    If item.Selected Then
                        ' The placeholder items are deselected when real names are also selected, so
                        ' only the names produce conditions. A placeholder that is the only selection
                        ' stays selected.
                        If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
                            If iRoleNameSelectedCount > 1 Then
                                item.Selected = False
                            End If
                        End If
                    End If
                    If item.Selected Then
                        ' Selected names are OR'd together and the group is AND'ed with the search
                        ' condition. For example, selecting X and Y gives (RoleName = X OR RoleName = Y).
                        subCriteria.iOR(BaseRoleTable.RoleName, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
                    End If
                Next
                wc.iAND(subCriteria)
            End If

            ' Search text

            If MiscUtils.IsValueSelected(SearchText) Then

                ' If the text is set to the watermark value then we clear it out since we don't
                ' want the watermark text ("Search for" or whatever you've set it to) to be
                ' the search string.
                If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                    SearchText.Text = ""
                ElseIf SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                    SearchText.Text = ""
                Else
                    ' Leading and trailing "..." are not part of the search string; a trailing
                    ' "..." also drops the last, partial word.
                    If SearchText.Text.StartsWith("...") Then
                        SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
                    End If
                    If SearchText.Text.EndsWith("...") Then
                        SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
                        Dim intBlank As Integer = SearchText.Text.Length - 1
                        Do While (intBlank > 0) AndAlso Not (Char.IsWhiteSpace(SearchText.Text(intBlank)))
                            intBlank -= 1
                        Loop
                        If intBlank > 0 Then
                            SearchText.Text = SearchText.Text.Substring(0, intBlank)
                        End If
                    End If
                End If

                ' Checked again because removing the watermark or the dots can leave the text empty.
                If MiscUtils.IsValueSelected(SearchText) Then
                    Dim subCriteria As New WhereClause()

                    Dim cols As ColumnList = New ColumnList()

                    cols.Add(BaseRoleTable.RoleName, True)

                    For Each col As BaseColumn In cols
                        subCriteria.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText)), True, False)
                    Next
                    wc.iAND(subCriteria)
                End If
            End If

            Return wc
        End Function

        Public Overridable Sub SetOrderSort()
            PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 500)
        End Sub

        ''' <summary>
        ''' The popup opens Role-QuickSelector with encrypted parameters: the target control's
        ''' client id, the index field, the empty value "--ANY--" and its display text. The onClick
        ''' handler returns false so a click opens the popup instead of posting back. AutoPostBack
        ''' is passed as a lowercase JavaScript boolean.
        ''' </summary>
        Public Overridable Sub SetRoleNameFilter()

            Dim selectedList As New ArrayList()
            Dim roleNameFilterDataValue As String = Nothing
            If Me.InSession(Me.RoleNameFilter) Then
                roleNameFilterDataValue = Me.GetFromSession(Me.RoleNameFilter)
            End If
            If roleNameFilterDataValue IsNot Nothing Then
                selectedList.AddRange(roleNameFilterDataValue.Split(","c))
            End If

            PopulateRoleNameFilter(MiscUtils.GetSelectedValueList(Me.RoleNameFilter, selectedList), 500)

            Dim finalUrl As String = "../Role/Role-QuickSelector.aspx"
            finalUrl &= "?Target=" & RoleNameFilter.ClientID & "&IndexField=" & Page.Encrypt("RoleName", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)

            RoleNameFilter.Attributes("onClick") = "initializePopupPage(this, '" & finalUrl & "', " & System.Convert.ToString(RoleNameFilter.AutoPostBack).ToLower() & ", event); return false;"

        End Sub

        Public Overridable Sub SetSearchText()
            ' Focus clears the watermark and blur restores it when the box is empty. The CSS class
            ' switches between hint style and input style.
            SearchText.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "') {this.value='';this.className='Search_Input';}")
            SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "';this.className='Search_InputHint';}")
        End Sub

        ''' <summary>
        ''' The "--PLEASE_SELECT--" item lets the sort be cleared. SetSelectedValue is wrapped in Try
        ''' because the saved value may not be in the list. Afterwards, a selected value that matches no
        ''' item is cleared.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

            ' Setup the dropdown list values
            Me.OrderSort.Items.Clear()

            ' Add an empty first item to allow for clearing the selection
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

            ' Add in the static list items
            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Role Name {Txt:Ascending}"), "RoleName Asc"))

            Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Role Name {Txt:Descending}"), "RoleName Desc"))

            Try
                MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
            Catch
            End Try
            If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
                Me.OrderSort.SelectedValue = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Fills the quick selector only with values that match the current selection, as restricted by
        ''' CreateWhereClause_RoleNameFilter. When nothing is selected the query is not run and only the
        ''' "--ANY--" item is added. At most maxItems values are requested. Every item ends up selected.
        ''' </summary>
        Protected Overridable Sub PopulateRoleNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)

            Dim wc As WhereClause = CreateWhereClause_RoleNameFilter()

            Me.RoleNameFilter.Items.Clear()
            Dim sortOrder As OrderBy = New OrderBy(False, False)

            sortOrder.Add(BaseRoleTable.RoleName, OrderByItem.OrderDir.Asc)

            Dim values() As String = New String(-1) {}
            If wc.RunQuery Then
                values = BaseRoleTable.GetValues(BaseRoleTable.RoleName, wc, sortOrder, maxItems)
            End If

            Dim itemCreated As ArrayList = New ArrayList
            Dim itm As ListItem
            Dim fvalue As String
            ' Now add items for all values in the database
            Dim newItem As ListItem
            For Each dataValue As String In values
                fvalue = BaseRoleTable.RoleName.Format(dataValue)
                If IsNothing(fvalue) Then
                    fvalue = ""
                End If

                fvalue = fvalue.Trim()
                ' Display text is limited to 50 characters plus "...", matching SetFieldMaxLength(50)
                ' below.
                If fvalue.Length > 50 Then
                    fvalue = fvalue.Substring(0, 50) & "..."
                End If

                ' Two values can format to the same text after trimming or truncation. When that
                ' happens, both the earlier item and the new one get " (ID value)" appended, using up
                ' to the first 38 characters of the value. The earlier item is relabelled only once a
                ' duplicate is actually seen.
                itm = RoleNameFilter.Items.FindByText(fvalue)
                If Not IsNothing(itm) Then
                    itemCreated.Add(fvalue)
                    If Not String.IsNullOrEmpty(itm.Value) Then
                        itm.Text = fvalue & " (ID " & itm.Value.Substring(0, Math.Min(itm.Value.Length, 38)) & ")"
                    End If
                End If
                newItem = New ListItem(fvalue, dataValue)
                Me.RoleNameFilter.Items.Add(newItem)
                If itemCreated.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(dataValue) Then
                    newItem.Text = fvalue & " (ID " & dataValue.Substring(0, Math.Min(dataValue.Length, 38)) & ")"
                End If
            Next

            ' Keeps the selector's field length in line with the 50-character display truncation.
            Me.RoleNameFilter.SetFieldMaxLength(50)

            If Me.RoleNameFilter.Items.Count = 0 Then
                Me.RoleNameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            End If

            For Each item As ListItem In Me.RoleNameFilter.Items
                item.Selected = True
            Next

        End Sub

        ' Create the filter WhereClause for the RoleNameFilter DropDownList
        ' based on the search and filter criteria already selected.
        Public Overridable Function CreateWhereClause_RoleNameFilter() As WhereClause

            Dim selectedList As New ArrayList
            ' Restore selected values from session
            Dim selectedRoleNameFilterValue As String = Nothing
            If Me.InSession(Me.RoleNameFilter) Then
                selectedRoleNameFilterValue = Me.GetFromSession(Me.RoleNameFilter)
            End If
            If selectedRoleNameFilterValue IsNot Nothing Then
                selectedList.AddRange(selectedRoleNameFilterValue.Split(","c))
            End If

            selectedList = MiscUtils.GetSelectedValueList(Me.RoleNameFilter, selectedList)

            Dim wc As New WhereClause

            If selectedList Is Nothing OrElse selectedList.Count = 0 Then
                wc.RunQuery = False
            Else
                ' Get the selected values and set the appropriate filter.
                For Each selectedValue As String In selectedList
                    wc.iOR(BaseRoleTable.RoleName, BaseFilter.ComparisonOperator.EqualsTo, selectedValue)
                Next
            End If
            Return wc
        End Function

        ' This is called whenever a control is clicked to cause postback.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Not Me.ResetData) Then
                    ' Re-load the data and bind the controls
                    LoadData()
                    DataBind()
                End If

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Saves the filter, search text, sort selection and paging state to session. Role-name
        ''' selections are stored as a comma followed by each value, so the stored string always starts
        ''' with a comma. For example, the selections X and Y are saved as ",X,Y". Every reader of this
        ''' value splits on commas and skips the empty first element.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

            Dim roleNameFilterSelections As ArrayList = MiscUtils.GetSelectedValueList(Me.RoleNameFilter, Nothing)
            Dim roleNameFilterSelectionStr As String = ""
            If roleNameFilterSelections IsNot Nothing Then
                For Each item As String In roleNameFilterSelections
                    roleNameFilterSelectionStr &= "," & item
                Next
            End If
            SaveToSession(Me.RoleNameFilter, roleNameFilterSelectionStr)

            SaveToSession(Me.SearchText, Me.SearchText.Text)

            ' Save table control properties to the session.
            SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            RemoveFromSession(Me.OrderSort)
            RemoveFromSession(Me.RoleNameFilter)
            RemoveFromSession(Me.SearchText)

            ' Clear table properties from the session.
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")
        End Sub

        ' This is where the values are loaded from the ViewState, which is basically an
        ' HTML Form Hidden Field that is base64 encoded and contains the serialization of
        ' the current viewstate of every item being sent to the web browser.
        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim orderByStr As String = CType(ViewState("RoleTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim() <> "" Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Page_Index is saved as an Integer and read back through CStr and CInt.
            Dim pageIndexStr As String = CStr(ViewState("Page_Index"))
            If pageIndexStr IsNot Nothing Then
                Me.PageIndex = CInt(pageIndexStr)
            End If

            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If
        End Sub

        ''' <summary>
        ''' Values are written to ViewState before MyBase.SaveViewState so they are included in the
        ''' saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("RoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' The onClick handler opens the import page in a centred 700x500 window and returns false,
        ''' so the PostBackUrl is never posted to.
        ''' </summary>
        Public Overridable Sub SetImportButton()
            ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Role"
            ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
        End Sub

        ''' <summary>
        ''' The add page opens in a popup with the postback tracker's client id as Target.
        ''' </summary>
        Public Overridable Sub SetNewButton()
            Dim tracker As String = MiscUtils.FindControlRecursively(Me, "RoleTableControl_PostbackTracker").ClientID
            Dim onclick As String = "../Role/Add-Role.aspx?TabVisible=False&SaveAndNewVisible=False"
            onclick &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(tracker, True)
            NewButton.Attributes("onClick") = "initializePopupPage2(document.getElementById('" & tracker & "'), '" & onclick & "', true, event);return false;"
        End Sub

        ''' <summary>
        ''' Shows a checkmark on the Filters button while a role name is selected, else the expand
        ''' arrow.
        ''' </summary>
        Public Overridable Sub SetFiltersButton()
            Me.FiltersButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            If MiscUtils.IsValueSelected(RoleNameFilter) Then
                Me.FiltersButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
        End Sub

        ''' <summary>
        ''' Handlers only change state and set DataChanged. The reload happens in Control_PreRender.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Me.PageIndex = 0
            Me.DataChanged = True
        End Sub

        ''' <summary>
        ''' Only flags the request; LoadData computes the last page index from the record count.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Me.DisplayLastPage = True
            Me.DataChanged = True
        End Sub

        ''' <summary>
        ''' No upper bound is checked here. When the page past the end comes back empty, LoadData
        ''' falls back to the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Me.PageIndex = Me.PageIndex + 1
            Me.DataChanged = True
        End Sub

        ''' <summary>
        ''' The page index comes from the typed current page minus one. Non-numeric text raises an
        ''' exception, which is reported as an alert. "0" gives -1, which LoadData clamps to 0.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                Me.PageIndex = (Integer.Parse(Me.Pagination.CurrentPage.Text)) - 1

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            End Try
        End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            If Me.PageIndex > 0 Then
                Me.PageIndex = Me.PageIndex - 1
                Me.DataChanged = True
            End If
        End Sub

        ''' <summary>
        ''' Above 10,000 matching records the export is streamed as CSV page by page instead of
        ''' building an Excel workbook. Both paths use the same filter and sort as the on-screen
        ''' table. Each path stops when a page is Nothing or holds fewer rows than the writer's
        ''' pageSize.
        ''' </summary>
        Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction

                Dim selectedWhereClause As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()

                Dim done As Boolean = False
                Dim data As Object = ""
                Dim pageLength As Integer = 0
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                If BaseRoleTable.GetRecordCount(joinFilter, selectedWhereClause) > 10000 Then
                    ' The trailing Nothing entry is skipped when writing cells.
                    Dim columns As BaseColumn() = {BaseRoleTable.RoleName, Nothing}
                    Dim twriter As ExportDataToCSV = New ExportDataToCSV(RoleTable.Instance, selectedWhereClause, sortOrder, columns)
                    twriter.StartExport(Me.Page.Response, True)

                    Dim rdata As DataForExport = New DataForExport(RoleTable.Instance, selectedWhereClause, sortOrder, columns, joinFilter)

                    While Not done
                        Dim records As ArrayList = rdata.GetRows(twriter.pageSize)
                        If records Is Nothing Then
                            Exit While
                        End If

                        pageLength = records.Count
                        For Each rec As BaseRecord In records
                            For Each col As BaseColumn In rdata.ColumnList
                                If col IsNot Nothing AndAlso rdata.IncludeInExport(col) Then
                                    data = rec.GetValue(col).ToString()
                                    twriter.WriteColumnData(data, rdata.IsString(col))
                                End If
                            Next
                            twriter.WriteNewRow()
                        Next
                        If pageLength < twriter.pageSize Then
                            done = True
                        End If
                    End While
                    twriter.FinishExport(Me.Page.Response)
                Else
                    Dim writer As ExportDataToExcel = New ExportDataToExcel(RoleTable.Instance, selectedWhereClause, sortOrder)

                    writer.CreateExcelBook()

                    Dim colWidth As Integer = 0
                    Dim colIndex As Integer = 0

                    Dim exportData As DataForExport = New DataForExport(RoleTable.Instance, selectedWhereClause, sortOrder, Nothing, joinFilter)
                    exportData.ColumnList.Add(New ExcelColumn(BaseRoleTable.RoleName, "Default"))
                    ' colIndex counts only included columns, so header and data cells use the same contiguous
                    ' column positions.
                    For Each icol As ExcelColumn In exportData.ColumnList
                        colWidth = writer.GetExcelCellWidth(icol)
                        If exportData.IncludeInExport(icol) Then
                            writer.AddColumnToExcelBook(colIndex, icol.ToString(), writer.GetExcelDataType(icol), colWidth, writer.GetDisplayFormat(icol))
                            colIndex += 1
                        End If
                    Next
                    While Not done
                        Dim records As ArrayList = exportData.GetRows(writer.pageSize)
                        If records Is Nothing Then
                            Exit While
                        End If
                        pageLength = records.Count
                        For Each rec As BaseRecord In records
                            writer.AddRowToExcelBook()
                            colIndex = 0
                            For Each col2 As ExcelColumn In exportData.ColumnList
                                If Not exportData.IncludeInExport(col2) Then
                                    Continue For
                                End If

                                data = writer.GetValueForExcelExport(col2, rec)
                                writer.AddCellToExcelRow(colIndex, writer.GetExcelDataType(col2), data, col2.DisplayFormat)
                                colIndex += 1
                            Next
                        Next

                        If pageLength < writer.pageSize Then
                            done = True
                        End If
                    End While

                    writer.SaveExcelBook(Me.Page.Response)
                End If

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Carries the current RedirectStyle into the add-page URL, URL-escaped, and opens it as a
        ''' popup through a startup script.
        ''' </summary>
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim onclick As String = "../Role/Add-Role.aspx?TabVisible=False&SaveAndNewVisible=False"
            If Page.Request("RedirectStyle") <> "" Then
                onclick &= "&RedirectStyle=" & Uri.EscapeDataString(Page.Request("RedirectStyle"))
            End If

            Me.Page.ShouldSaveControlsToSession = True

            Dim tracker As String = MiscUtils.FindControlRecursively(Me, "RoleTableControl_PostbackTracker").ClientID
            onclick &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(tracker, True)
            Dim javascript As String = "initializePopupPage2(document.getElementById('" & tracker & "'), '" & onclick & "', true, event);"

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", javascript, True)
        End Sub

        ''' <summary>
        ''' Records are fetched in blocks of 5000, with i as the block index. For example, 12,000
        ''' records give blocks of 5000, 5000 and 2000. The loop ends when totalRows reaches the
        ''' count taken before fetching, or when a fetch returns Nothing.
        ''' </summary>
        Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction

                Dim pdfdata As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
                pdfdata.SpecificReportFileName = Page.Server.MapPath("Show-Role-Table.PDFButton.report")
                pdfdata.Title = "Role"

                pdfdata.AddColumn(BaseRoleTable.RoleName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)

                Dim blockSize As Integer = 5000
                Dim totalRows As Integer = 0
                pdfdata.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                pdfdata.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)

                Dim wc As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                Dim i As Integer = 0
                Dim totalRecordCount As Integer = BaseRoleTable.GetRecordCount(joinFilter, wc)

                ' submit query and retreive data
                Dim _recordList As RoleRecord() = Nothing

                Do
                    ' get data
                    _recordList = BaseRoleTable.GetRecords(joinFilter, wc, sortOrder, i, blockSize)

                    If _recordList IsNot Nothing AndAlso _recordList.Length > 0 Then
                        For Each rec As RoleRecord In _recordList
                            pdfdata.AddData("${RoleName}", rec.Format(BaseRoleTable.RoleName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            pdfdata.WriteRow()
                        Next
                        i = i + 1
                        totalRows = totalRows + _recordList.Length
                    End If

                Loop While (_recordList IsNot Nothing) AndAlso (totalRows < totalRecordCount)

                pdfdata.Close()
                NetUtils.WriteResponseBinaryAttachment(Page.Response, pdfdata.Title & ".pdf", pdfdata.ReportInByteArray, 0, True)

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Clears the filter, sort selection and search text, and sets the default sort order.
        ''' </summary>
        Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Me.RoleNameFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            Me.CurrentSortOrder = New OrderBy(True, False)
            Me.DataChanged = True
        End Sub

        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Me.DataChanged = True
        End Sub

        ''' <summary>
        ''' Same block-wise fetch as the PDF export, writing a Word document instead.
        ''' </summary>
        Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction

                Dim worddata As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
                worddata.SpecificReportFileName = Page.Server.MapPath("Show-Role-Table.WordButton.word")
                worddata.Title = "Role"

                worddata.AddColumn(BaseRoleTable.RoleName.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleName}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)

                Dim wc As WhereClause = CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                Dim blockSize As Integer = 5000
                Dim incr As Integer = 0
                Dim totalRows As Integer = 0
                Dim totalRecordCount As Integer = BaseRoleTable.GetRecordCount(joinFilter, wc)
                worddata.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                worddata.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)

                ' submit query and retreive data
                Dim _recordList As RoleRecord() = Nothing

                Do
                    ' get data
                    _recordList = BaseRoleTable.GetRecords(joinFilter, wc, sortOrder, incr, blockSize)
                    If _recordList IsNot Nothing AndAlso _recordList.Length > 0 Then
                        For Each rec As RoleRecord In _recordList
                            worddata.AddData("${RoleName}", rec.Format(BaseRoleTable.RoleName), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            worddata.WriteRow()
                        Next
                        incr = incr + 1
                        totalRows = totalRows + _recordList.Length
                    End If

                Loop While (_recordList IsNot Nothing) AndAlso (totalRows < totalRecordCount)

                worddata.save()
                NetUtils.WriteResponseBinaryAttachment(Page.Response, worddata.Title & ".doc", worddata.ReportInByteArray, 0, True)

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub

        ''' <summary>
        ''' Option values have the form "Column Direction". The value is uppercased and the last
        ''' word is taken as the direction. For example, "RoleName Desc" becomes "ROLENAME DESC",
        ''' so arr is {"ROLENAME", "DESC"} and the column part is "ROLENAME". That part is matched
        ''' case-insensitively against column names and replaced by the column's InternalName.
        ''' PopulateOrderSort must keep this value shape. The placeholder "--PLEASE_SELECT--" leaves
        ''' no column part, so the sort order stays as it is.
        ''' </summary>
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

            ' Sort on the column selected in the list
            Dim orderSortItem As String = Me.OrderSort.SelectedValue.ToUpper()
            Dim arr() As String = Split(orderSortItem, " ")
            If orderSortItem <> "" Then
                orderSortItem = orderSortItem.Replace(arr(arr.Length - 1), "").TrimEnd()
                For Each col As BaseColumn In BaseRoleTable.GetColumns()
                    If col.Name.ToUpper = orderSortItem Then
                        orderSortItem = col.InternalName.ToString()
                    End If
                Next
            End If
            Dim sortColumn As BaseColumn = BaseRoleTable.GetColumnByName(orderSortItem)
            If sortColumn IsNot Nothing Then
                Me.CurrentSortOrder.Reset()
                If arr(arr.Length - 1).Contains("ASC") Then
                    Me.CurrentSortOrder.Add(sortColumn, OrderByItem.OrderDir.Asc)
                ElseIf arr(arr.Length - 1).Contains("DESC") Then
                    Me.CurrentSortOrder.Add(sortColumn, OrderByItem.OrderDir.Desc)
                End If
            End If
            Me.DataChanged = True

        End Sub

        Protected Overridable Sub RoleNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub

        Protected _DisplayLastPage As Boolean = False
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(Value as OrderBy)
                Me._CurrentSortOrder = Value
            End Set
        End Property

        ' Return data-source as type of underlying data-source.
        Public Property DataSource() As RoleRecord()
            Get
                Return DirectCast(Me._DataSource, RoleRecord())
            End Get
            Set(Value As RoleRecord())
                Me._DataSource = value
            End Set
        End Property

        ' ------------- Section 3 ------------------
        ' Strongly typed properties for the controls
        ' of this table.
        ' ------------------------------------------

        ' Each access searches the control tree again; nothing is cached.
        Public ReadOnly Property ExcelButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property FilterButton() As IThemeButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
            End Get
        End Property

        Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property ImportButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property RoleNameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RoleNameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property

        Public ReadOnly Property NewButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrderSort() As DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property PDFButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property ResetButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchText() As TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), TextBox)
            End Get
        End Property

        Public ReadOnly Property WordButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), ImageButton)
            End Get
        End Property

        ' Return the page.
        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

End Class

#End Region

  
End Namespace
