' Runs an editable, paged grid of department rows inside a page that also hosts a position record,
' with a sort list, a multi-select name filter, a free-text search box, a show-included filter and
' a per-row checkbox that links or unlinks a department to the current position through
' JobOpenings records. Init restores filter, sort and paging state from session, and Load
' re-attaches the button and list handlers. The handlers only change state such as DataChanged,
' ResetData, PageIndex or the sort order. PreRender then calls LoadData, which builds the join,
' where clause and order and fetches one page, and DataBind, which fills the repeater rows,
' decides each checkbox from pending JSON add/remove lists or the database, and refills the filter
' controls. SaveData writes the pending links and the row edits, while deferred deletions travel
' between requests as the DeletedRecordIds string in ViewState and session.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System.Web.Script.Serialization
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_Positions

#Region "Section 1: Do not modify this section."
''' <summary>
''' Nearly every member is Overridable, so a subclass can replace a single step, such as the where
''' clause, one button handler or the checkbox save logic, without copying the rest of the control.
''' </summary>
Public Class BaseDepartmentsTableControl
        Inherits BaseApplicationTableControl

#Region "Event Handlers"

        ''' <summary>
        ''' Runs during Init, before ASP.NET loads ViewState on a postback, so the sort order, page
        ''' size and page index set at the end of this method can be overwritten by LoadViewState
        ''' later in the same request. The filter controls are seeded only on the first GET.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    if (not me.Page.IsPostBack)
        'Try to get the order by from Session variables.
        Dim sortValue As String = ""
        ' The sort list is filled only from session; unlike the name filter, there is no URL
        ' fallback for it.
        If Me.InSession(Me.OrderSort1) Then
            sortValue = Me.GetFromSession(Me.OrderSort1)
        End If


        ' Don't use default values if explicitly empty value in URL
        If _
            StringUtils.InvariantEquals(sortValue, "Search for", True) = True Or
            StringUtils.InvariantEquals(sortValue, AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) = True Then
            ' The search hint text, in its literal or localized form, is treated as no value, so a
            ' hint left in a control is never turned into a real sort selection.
            sortValue = ""
        End If

        If sortValue <> "" Then
            ' A one-off item is added so that the control already carries this selection when
            ' DataBind later repopulates the list through SetOrderSort1.
            OrderSort1.Items.Add(New ListItem(sortValue, sortValue))
            OrderSort1.SelectedValue = sortValue
        End If
    End If
    if (not me.Page.IsPostBack)

        'Try to get the Names from Session variables.
        Dim nameFilterText As String = ""
    If Me.InSession(Me.NameFilter) Then
          nameFilterText = Me.GetFromSession(Me.NameFilter)
        Else
          ' With no session value, the page URL parameter named Name supplies the initial name
          ' filter, so a link can open the grid already filtered.
          nameFilterText = Me.EvaluateFormula("URL(""Name"")")
        End If


        'Don't use default values if explicitly empty value in URL
    If  _
        StringUtils.InvariantEquals(nameFilterText, "Search for", True) = True or _
        StringUtils.InvariantEquals(nameFilterText, AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) = True then
            nameFilterText = ""
        End If

        If nameFilterText <> "" then
            ' Session values are saved with a leading comma by SaveControlsToSession, so
            ' ",Sales,HR" splits into "", "Sales" and "HR".
            Dim nameFilterValues() As String = nameFilterText.Split(",")
            Dim iRow As Integer = 0
            for each nameItem As String in nameFilterValues
                ' Only an empty first element is skipped; in the example above that drops the
                ' leading "", so Sales and HR are added at indices 0 and 1 and each is marked
                ' selected.
                if iRow <> 0 OrElse Not nameItem.ToString.Equals("") Then

                    Me.NameFilter.Items.Add(nameItem)
                    Me.NameFilter.Items(iRow).Selected = True
                    iRow = iRow + 1
                End If
            Next
            ' Every item that was just added is selected again, so the whole list taken from
            ' session or URL counts as the active filter.
            For Each li As ListItem In Me.NameFilter.Items
                li.Selected = True
            Next
        End If
    End If
    if (not me.Page.IsPostBack)

        'Try to get the Search Text from Session variables.
        Dim searchTextValue As String = ""
        If Me.InSession(Me.SearchText) Then
            searchTextValue = Me.GetFromSession(Me.SearchText)
        End If


        'Don't use default values if explicitly empty value in URL
    If  _
        StringUtils.InvariantEquals(searchTextValue, "Search for", True) = True or _
        StringUtils.InvariantEquals(searchTextValue, AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) = True then
            searchTextValue = ""
        End If

        ' Only a non-empty, non-hint value is written back, which leaves the box empty for
        ' SetSearchText's client script to show the hint.
        If searchTextValue <> "" then
            Me.SearchText.Text = searchTextValue
        End If

    End If
    if (not me.Page.IsPostBack)

        'Try to get the filters from Session variables.
        Dim showSelectedValue As String = ""
    If Me.InSession(Me.ShowSelectedFilter) Then
          showSelectedValue = Me.GetFromSession(Me.ShowSelectedFilter)
        Else
          ' With nothing in session, the show-selected filter defaults to the "--Included--" item,
          ' so on first load the grid lists only departments already linked to the parent
          ' position.
          showSelectedValue = Me.EvaluateFormula("""--Included--""")
        End If

        If showSelectedValue <> "" then
            ' Added as a temporary item for the same reason as the sort list;
            ' PopulateShowSelectedFilter later replaces it with the two real choices.
            Me.ShowSelectedFilter.Items.Add(New ListItem(showSelectedValue, showSelectedValue))
            Me.ShowSelectedFilter.SelectedValue = showSelectedValue
        End If
    End If
      
        ' The sort order is kept in session as XML; without it a new OrderBy(True, False) is used,
        ' which leaves the order empty until a sort is chosen.
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
      
        ' Page size and index come back from session as strings, defaulting to 10 rows and the
        ' first page.
        Me.PageSize = CType(Me.GetFromSession(Me, "Page_Size", "10"), Integer)
        Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)
          
    End Sub

        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so every Load must attach
        ''' them again before ASP.NET raises the postback events.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Runs first so that the auto-complete web method, which reads its filter from session, sees
    ' the name filter and search text of this request.
    SaveControlsToSession_Ajax()
                AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
                AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
                AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
                AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
                AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
                        
    Dim confirmMsg As String = ""
    confirmMsg = ""
    AddHandler Me.NewButton.Click, AddressOf NewButton_Click
    AddHandler Me.RefreshButton.Click, AddressOf RefreshButton_Click
    AddHandler Me.ResetButton.Click, AddressOf ResetButton_Click
    AddHandler Me.SaveButton1.Click, AddressOf SaveButton1_Click
    AddHandler Me.SearchButton.Click, AddressOf SearchButton_Click
    AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
    AddHandler Me.FilterButton1.Button.Click, AddressOf FilterButton1_Click
    AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
    AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
    AddHandler Me.NameFilter.SelectedIndexChanged, AddressOf NameFilter_SelectedIndexChanged
    AddHandler Me.ShowSelectedFilter.SelectedIndexChanged, AddressOf ShowSelectedFilter_SelectedIndexChanged
    ' Registers a startup script that passes the localized hint text and the search box's client
    ' id to setSearchBoxText, so the client side knows which text is a hint.
    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" & AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Me.SearchText.ClientID & """);", True)

        End Sub

#End Region

#Region "Helper Properties"

       ''' <summary>
       ''' Reading the count for the first time runs a count query with the same join filter and
       ''' where clause that LoadData uses, and the result is cached in _TotalRecords for the rest
       ''' of the request.
       ''' </summary>
       Public Property TotalRecords() As Integer
            Get
                If (_TotalRecords < 0)
                    _TotalRecords = DepartmentsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                Return _TotalRecords
            End Get
            Set (value As Integer)
                If (Me.PageSize > 0)
                    ' Setting the count also sets the page count; for example, 23 records with a
                    ' page size of 10 give Ceiling(2.3) = 3 pages. With a page size of 0 or less
                    ' only the record count is stored.
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means not yet counted; LoadData sets this to 0 directly when its where clause says no
        ''' query should run.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        Public Property TotalPages() As Integer
            Get
                If (_TotalPages < 0)
                    ' Assigns through the property setter; the TotalRecords read may itself run
                    ' the count query, so the first read of TotalPages can cost a database round
                    ' trip.
                    TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
                End If
                Return _TotalPages
            End Get
            Set (value As Integer)
                _TotalPages = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means unknown; BindPaginationControls reads this field directly so that it never
        ''' triggers a count query itself.
        ''' </summary>
        Protected _TotalPages As Integer = -1

        ''' <summary>
        ''' Set by the last-page button and by LoadData when a page comes back empty; LoadData then
        ''' computes the index of the last page from the record count.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set (value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean


        ' This property provides direct access to the sort oder 
        <Browsable(False), _
        System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Property CurrentSortOrder() As OrderBy

            Get
                Return Me._CurrentSortOrder
            End Get

            Set(value As OrderBy)
                Me._CurrentSortOrder = value
            End Set

        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

        Public Property DataSource() As DepartmentsRecord()
            Get
                ' The records are stored in the base class's untyped _DataSource field and cast
                ' back to a DepartmentsRecord array on each read.
                Return CType(Me._DataSource, DepartmentsRecord())
            End Get
            Set (value As DepartmentsRecord())
                Me._DataSource = value
            End Set
        End Property


        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                ' Each control accessor below searches the control tree by id on every call and
                ' casts the result; nothing is cached, so loops that read a property many times
                ' repeat the search.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "Actions1Button"),IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property FilterButton1() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "FilterButton1"),IThemeButton)
            End Get
        End Property

        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "Filters1Button"),IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property NameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "NameFilter"),BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property

        Public ReadOnly Property NameLabel1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "NameLabel1"),System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "NewButton"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "OrderSort1"),System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "Pagination"),IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property RefreshButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "RefreshButton"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "ResetButton"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property SaveButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "SaveButton1"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "SearchButton"),System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "SearchText"),System.Web.UI.WebControls.TextBox)
            End Get
        End Property

        Public ReadOnly Property ShowSelectedFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "ShowSelectedFilter"),System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property ShowSelectedFilterLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "ShowSelectedFilterLabel"),System.Web.UI.WebControls.Literal)
            End Get
        End Property


        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me , "SortByLabel1"),System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Narrows the base Page to BaseApplicationPage so its transaction, encryption and
                ' resource helpers can be called directly.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

#Region "Generator Properties"
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
             ' Hands the URL to the page's expression evaluator with this control as the context,
             ' so placeholders are resolved against this table's selected row.
             return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
             return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

         Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
             ' The selected row is looked up only when the URL or argument contains parameters
             ' meant for this control; otherwise the URL is returned unchanged.
             Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
             If (needToProcess) Then
                 Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
                ' A "{" in the URL means record fields are needed; if no row is checked the call
                ' fails with the localized "no record selected" message. Without a brace, a
                ' missing row is passed on as Nothing.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                   ' Localization.
                   Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                 End If
                Dim rec As DepartmentsRecord = Nothing
                If recCtl IsNot Nothing
                    rec = recCtl.GetRecord()
                End If
                 return EvaluateExpressions(url, arg, rec, bEncrypt)
                 End If
             return url
         End Function
    
         Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
             Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
             If (needToProcess) Then
                 Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                   ' Localization.
                   Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                 End If
                Dim rec As DepartmentsRecord = Nothing
                If recCtl IsNot Nothing
                    rec = recCtl.GetRecord()
                End If
                 ' With includeSession set, the four-argument overload is used; otherwise the
                 ' extra False argument is passed so session values are left out of the
                 ' evaluation.
                 If includeSession
                     return EvaluateExpressions(url, arg, rec, bEncrypt)
                 Else
                     return EvaluateExpressions(url, arg, rec, bEncrypt, false)
                 End If
                 End If
             return url
         End Function
    
        ''' <summary>
        ''' Returns the position of the first row whose checkbox is ticked, counting rows in
        ''' control-tree order, or -1 when none is ticked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As DepartmentsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked
                    return counter
				End If
                counter += 1
            Next
            return -1
        End Function

        Public Overridable Function GetSelectedRecordControl() As DepartmentsTableControlRow
            Dim selectedList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
            ' An empty selection gives Nothing rather than an error; callers such as
            ' EvaluateExpressions decide whether that is acceptable.
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            return selectedList(0)
        End Function

        Public Overridable Function GetSelectedRecordControls() As DepartmentsTableControlRow()
  
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As DepartmentsTableControlRow
            For Each recControl In Me.GetRecordControls()
                ' Rows without a SelectRow1 checkbox are skipped instead of failing.
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked
                    selectedList.Add(recControl)
                End If
            Next
            ' The 25 passed to ArrayList is only an initial capacity, not a limit.
            return CType(selectedList.ToArray(GetType(DepartmentsTableControlRow)), DepartmentsTableControlRow())
        End Function
        

    ''' <summary>
    ''' With deferDeletion the rows are only hidden and remembered, and the database delete happens
    ''' in SaveData; without it each row is deleted at once and the grid is reloaded.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
        ' Calling this with no checked row is an error shown through the localized message.
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        
        Dim recCtl As DepartmentsTableControlRow
        For Each recCtl In recList
            if deferDeletion
                ' A row that has never been saved has nothing to delete in the database, so it is
                ' only hidden and never added to DeletedRecordIds.
                If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                End If
                ' Hidden rows are skipped by SaveData, so a hidden new row is simply dropped on
                ' the next save.
                recCtl.Visible = False
                
                ' Unticking keeps the hidden row out of later GetSelectedRecordControls calls.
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

    Public Overridable Function GetRecordControls() As DepartmentsTableControlRow()
  
        ' Finds every child control with the row id, in control-tree order; the loop casts each
        ' one, so any control with that id must be a DepartmentsTableControlRow.
        Dim recCtlList() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "DepartmentsTableControlRow")
        Dim recList As List(Of DepartmentsTableControlRow) = New List(Of DepartmentsTableControlRow)()
        For Each recCtl As DepartmentsTableControlRow In recCtlList
            recList.Add(recCtl)
        Next
        return recList.ToArray()
    End Function

  'Helper function introduced for Master Detail Pages to get the primary key of the parent record to filter the controls displayed.
  Public Overridable Function GetParentControlPrimaryKey() As String
  ' The parent position is found anywhere on the page by the id PositionsRecordControl.
  Dim ParentControl As PositionsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page,"PositionsRecordControl"),PositionsRecordControl)
  Dim parentPkValue As String = ""
  If Not IsNothing(ParentControl) AndAlso Not IsNothing(ParentControl.GetRecord())
  ' An unsaved parent yields "", which turns off the show-included join and where clause and
  ' matches no pending checkbox entry whose parent ID is set.
  If ParentControl.GetRecord().IsCreated
    parentPkValue = ParentControl.GetRecord().ID0.ToString()
  End If
End If
  Return parentPkValue
End Function

    ' METHOD to delete the value from hidden variable
    Public Overridable Sub DeleteValuesFromHiddenVariable()
        ' Removes from both hidden JSON lists every pending link change that belongs to the
        ' current parent position, keeping entries for other positions, and then asks for a
        ' reload.
        Dim parentPkValue As String = Me.GetParentControlPrimaryKey()
        Dim selectedTheme As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim addValues As New System.Web.UI.WebControls.ListItemCollection
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        ' The ListItemCollection converter lets the serializer read and write the hidden fields'
        ' JSON as ListItemCollection objects.
        js.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
        selectedTheme = CType(Page.FindControlRecursively("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If (Not IsNothing(selectedTheme))
            ' When the hidden field is missing, the empty collection created above stays in place.
            addValues = js.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(selectedTheme.Value)
        End If
        Dim removeValues As New System.Web.UI.WebControls.ListItemCollection
        Dim hiddenField As System.Web.UI.HtmlControls.HtmlInputHidden
        hiddenField = CType(Page.FindControlRecursively("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If (Not IsNothing(hiddenField))
            removeValues = js.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(hiddenField.Value)
        End If
       Dim newaddValues As New System.Web.UI.WebControls.ListItemCollection
        Dim newremoveValues As New System.Web.UI.WebControls.ListItemCollection
        If Not IsNothing(addValues)
            For Each item As ListItem In addValues
                ' Each entry's text holds two key XML strings separated by ";": the department key
                ' first and the parent position key second, and each is read through its "ID"
                ' column.
                Dim currentValues() As String = item.ToString().Split(";")
                ' An entry survives only when its parent ID differs from the current parent's; for
                ' example, with parent "7", entries whose second key has ID 7 are removed.
                If Not parentPkValue = KeyValue.XmlToKey(currentValues(1)).ColumnValueByName("ID")
                    newaddValues.Add(item)
                End If
            Next
        End If
        If Not IsNothing(removeValues)
            For Each item As ListItem In removeValues
                Dim currentValues() As String = item.ToString().Split(";")
                If Not parentPkValue = KeyValue.XmlToKey(currentValues(1)).ColumnValueByName("ID")
                    newremoveValues.Add(item)
                End If
            Next
        End If
        If newremoveValues.Count > 0
            ' An empty list is written as "" instead of serialized JSON;
            ' GetValuesFromHiddenVariable hands that value straight to the serializer.
            hiddenField.Value = js.Serialize(newremoveValues)
        Else
            hiddenField.Value = ""
        End If
        If newaddValues.Count > 0
            selectedTheme.Value = js.Serialize(newaddValues)
        Else
            selectedTheme.Value = ""
        End If
        ' Marks the grid for reload so the checkboxes are recomputed from the database without the
        ' dropped pending changes.
        Me.DataChanged = True
    End Sub
    
    ' This method is used to retreive the selected list and returns 2 array list
    Public Overridable Sub GetValuesFromHiddenVariable(ByRef addVar As System.Web.UI.WebControls.ListItemCollection,ByRef removeVar As System.Web.UI.WebControls.ListItemCollection)

        Dim selectedTheme As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
        js.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})
        selectedTheme = CType(Me.FindControl("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
        addVar = js.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(selectedTheme.Value)
        Dim hiddenField As System.Web.UI.HtmlControls.HtmlInputHidden
        hiddenField = CType(Me.FindControl("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
        removeVar = js.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(hiddenField.Value)
    End Sub
  
 

    ''' <summary>
    ''' Saves in two stages: first the pending checkbox links for the current parent position, then
    ''' each row's own edits and deferred deletions. The link stage runs only when the session flag
    ''' SelectRow1DataChanged is "True".
    ''' </summary>
    Public Overridable Sub SaveData()
  
        'Save code for Select_Row_1Checkbox field.
        Dim Select_Row_1Values As New System.Web.UI.WebControls.ListItemCollection
        Dim Select_Row_1RemoveValues As New System.Web.UI.WebControls.ListItemCollection
        GetValuesFromHiddenVariable(Select_Row_1Values, Select_Row_1RemoveValues)
        ' The flag is read from the session as a string; only the exact text "True" runs the link
        ' stage.
        Dim currentView as String = CStr(HttpContext.Current.Session("SelectRow1DataChanged"))
        If Not String.IsNullOrEmpty(currentView)
            If currentView.Equals("True")
            Dim parent As String = ""
            Dim current As String=""
            Dim recValues as String()
            parent = Me.GetParentControlPrimaryKey()
            Try
                'Saving related checkbox item
                If Not IsNothing(Select_Row_1Values)
                    For Each Item As ListItem in Select_Row_1Values
                        recValues = Item.ToString().Split(";")
                        current= KeyValue.XmlToKey(recValues(0).ToString()).ColumnValueByName("ID")
                        ' Entries recorded under a different parent position are ignored, so
                        ' switching positions does not write their links here.
                        If (parent = KeyValue.XmlToKey(recValues(1)).ColumnValueByName("ID"))
                            Dim JobOpeningsTable__wc As WhereClause = New WhereClause()
                            Dim JobOpeningsTable__filter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
                            JobOpeningsTable__wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, parent)
                            JobOpeningsTable__wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, current)
                            ' The link row is inserted only when no JobOpenings row already joins
                            ' this position and department, so a repeated add never creates a
                            ' duplicate.
                            If JobOpeningsTable.GetRecordCount(JobOpeningsTable__filter, JobOpeningsTable__wc) = 0
                                Dim newRec As JobOpeningsRecord = New JobOpeningsRecord()
                                ' Both key values are parsed into the new record by looking the
                                ' columns up by name, so the strings are converted to the column
                                ' types before Save.
                                newRec.Parse(current, newRec.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID" ))
                                newRec.Parse(parent, newRec.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition" ))
                                newRec.Save()
                                End If
                            End If
                    Next 
                End If
                'End of Saving related checkbox items
                'Deleting related checkbox item
                If Not IsNothing(Select_Row_1RemoveValues) 
                    For Each Item As ListItem in Select_Row_1RemoveValues
                        recValues = Item.ToString().Split(";")
                        current = KeyValue.XmlToKey(recValues(0).ToString()).ColumnValueByName("ID")
                        If (parent = KeyValue.XmlToKey(recValues(1)).ColumnValueByName("ID"))
                      
                            Dim deleteKey As New KeyValue()
                            deleteKey.AddElement(JobOpeningsTable.Instance.JobPositionColumn.InternalName, parent)
                            deleteKey.AddElement(JobOpeningsTable.Instance.DepartmentIDColumn.InternalName, current)
                            Dim JobOpeningsTable__deleteWc As WhereClause = New WhereClause()
                            Dim JobOpeningsTable__deleteFilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
                            JobOpeningsTable__deleteWc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, parent)
                            JobOpeningsTable__deleteWc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, current)
                            ' Fetches at most one ID0 value of the matching JobOpenings row, which
                            ' is needed to build the full delete key.
                            Dim JobOpeningsTable__deleteRecordId As String() = JobOpeningsTable.GetValues(JobOpeningsTable.Instance.ID0Column, JobOpeningsTable__deleteWc, Nothing, 1)
                            ' The delete runs only when a matching row exists; the key then holds
                            ' the position, the department and that row's ID0.
                            If JobOpeningsTable.GetRecordCount(JobOpeningsTable__deleteFilter , JobOpeningsTable__deleteWc) > 0 AndAlso JobOpeningsTable__deleteRecordId.Length > 0
                                deleteKey.AddElement(JobOpeningsTable.Instance.ID0Column.InternalName,  JobOpeningsTable__deleteRecordId(0))
                                JobOpeningsTable.DeleteRecord(deleteKey)
                            End If
                        End If
                    Next
                End If
                'End of deleting related checkbox items
            Catch ex As Exception
                ' The error is shown as an alert and rethrown, so a caller such as
                ' SaveButton1_Click rolls the transaction back and the row stage below never runs.
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Throw
            Finally
            End Try
            End If
            ' These lines sit after the Try block. The flag is reset and this position's pending
            ' entries are cleared only when the link stage did not throw.
            HttpContext.Current.Session.Remove("SelectRow1DataChanged")
            HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
            DeleteValuesFromHiddenVariable()
        End If
        Dim recCtl As DepartmentsTableControlRow
        ' Rows listed in DeletedRecordIds are deleted now; other rows are saved only while
        ' visible, which is why hiding a row is enough to leave it out.
        For Each recCtl In Me.GetRecordControls()
            ' check if this record control is marked for deletion
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                ' check if this record is visible
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next
  
        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database.  This happens in PreRender event
        ' based on the current sort, search and filter criteria.
        Me.DataChanged = True
        ' ResetData with DataChanged makes PreRender reload from the database instead of keeping
        ' the posted rows.
        Me.ResetData = True
  
        ' Set IsNewRecord = False on all records.  We have saved all new
        ' records and they are no longer new.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next
        ' Clearing the list after the deletes keeps them from being repeated on a later save.
        Me.DeletedRecordIds = Nothing
  
    End Sub

    ' Create Where Clause for DataSource Filter based on Table relationship,and any UI Control based Parameters
    ' This function is called by CreateWhereClause() and applies all the "Where clauses" based on Table relationship
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
        ' The join is added under the same test as the where clause in CreateWhereClause (a
        ' show-selected value and a parent key), because that clause compares a JobOpenings column
        ' that exists only through this join.
        Dim compoundFilter As CompoundFilter = new CompoundFilter()
If Not  IsNothing(Page) Then
  Dim DepartmentsTableControlParentFilter As String  = Me.GetParentControlPrimaryKey()
  If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter) AndAlso Not String.IsNullOrEmpty(DepartmentsTableControlParentFilter )   
    ' Joins department ID0 to JobOpenings.DepartmentID, so a department with several matching link
    ' rows can appear once per match unless the position condition narrows it.
    compoundFilter.AddJoin(DepartmentsTable.ID0 ,Nothing,JobOpeningsTable.DepartmentID ,Nothing)
 End If
End If
        return compoundFilter
    End Function

    ' Create Order By Clause Filter based on the sort control(s) on the UI Page
    Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
        ' The order comes from CurrentSortOrder, which the sort list handler, Init, LoadViewState
        ' and the reset paths keep up to date.
        return Me.CurrentSortOrder
    End Function
    
    ' Create Where Clause for DataSource Filter based on the search and filter control(s) and any other Search Parameters on the UI Page
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Clears any inner filter left on the shared table instance so that only the clause built
        ' here applies.
        DepartmentsTable.Instance.InnerFilter = Nothing
  
        Dim wc As WhereClause = new WhereClause()
        ' Compose the WHERE clause consiting of:
        ' 1. User selected search criteria.
        ' 2. User selected filter criteria.

        Dim NameFilterFound As Boolean = false
        Dim NameFilterWasFound As Boolean = false

        ' Selected names are ORed together as exact matches, and that group is ANDed into the
        ' overall clause.
        If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.NameFilter) Then
            NameFilterFound = True
            Dim NameFilterCounter As Int32 = 0
            For Each item As ListItem In Me.NameFilter.Items
                If item.Selected then
                    NameFilterCounter = NameFilterCounter + 1
                End If
            Next

            Dim NameFilterWhereClause As WhereClause = New WhereClause()
            For Each item As ListItem In Me.NameFilter.Items
            If item.Selected 
                If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
                    ' When a real name is selected together with the "--ANY--" or
                    ' "--PLEASE_SELECT--" placeholder, the placeholder is deselected so it is not
                    ' ORed in as a literal name.
                    If NameFilterCounter > 1 Then
                        item.Selected = False
                    End If
                End If
            End If
            if item.Selected
              NameFilterWhereClause.iOR(DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, item.Value, false , false)
                End If
            Next
            wc.iAND(NameFilterWhereClause)
        End If

  
        ' Cleans the search box text before it becomes a filter: hint text is removed, and
        ' ellipses added around shortened suggestions are stripped.
        If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.SearchText) Then
          If Me.SearchText.Text = AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
              Me.SearchText.Text = ""
          ElseIf Me.SearchText.Text.StartsWith(AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
              Me.SearchText.Text = ""
          Else
            If Me.SearchText.Text.StartsWith("...") Then
              ' A leading "..." comes from a suggestion cut at its start and is removed.
              Me.SearchText.Text = Me.SearchText.Text.Substring(3,Me.SearchText.Text.Length-3)
            End If
            If Me.SearchText.Text.EndsWith("...") Then
              ' A trailing "..." is removed, and then the text is cut back to its last whitespace
              ' to drop the partial word; "sales rep..." becomes "sales rep" and then "sales". If
              ' there is no space, as in "abc...", strLen stops at 0 and "abc" is kept.
              Me.SearchText.Text = Me.SearchText.Text.Substring(0,Me.SearchText.Text.Length-3)
              Dim strLen as integer = Me.SearchText.Text.Length-1
              While (strLen > 0) AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text(strLen))
                strLen= strLen-1
              End While
              If strLen > 0 Then
                Me.SearchText.Text = Me.SearchText.Text.Substring(0,strLen)
              End If
            End If
          End If
          Dim allSearchText As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))
          ' Checked again because the cleaning above may have emptied the box.
          If BaseClasses.Utils.MiscUtils.IsValueSelected( Me.SearchText) Then
            Dim whereSearchText As New WhereClause()
            Dim searchCol As ColumnList   = New ColumnList()
            searchCol.Add(DepartmentsTable.Name , True)
            searchCol.Add(DepartmentsTable.Image , True)
            For Each Col As BaseColumn In searchCol
           ' Each of the Name and Image columns gets a Contains condition ORed together, so a
           ' match in either column keeps the row.
           whereSearchText.iOR(Col, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)
            Next Col
      
            wc.iAND(whereSearchText)
          End If
        End If

        If BaseClasses.Utils.MiscUtils.IsValueSelected( Me.ShowSelectedFilter) Then
            ' Limits the rows to departments linked to the parent position through the joined
            ' JobOpenings rows; with no saved parent, no condition is added.
            Dim selectedPK As String = Me.GetParentControlPrimaryKey()
            If Not String.IsNullOrEmpty(selectedPK) Then
                wc.iAND(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, selectedPK, False, False)
            End If
        End If
  
        return wc
    End Function

    ' Auto suggest method
    Public Overridable Function CreateWhereClause(ByVal searchText As String , ByVal fromSearchControl As String , ByVal AutoTypeAheadSearch As String , ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        DepartmentsTable.Instance.InnerFilter = Nothing
  
        Dim wc As WhereClause = new WhereClause()
        ' Compose the WHERE clause consiting of:
        ' 1. User selected search criteria.
        ' 2. User selected filter criteria.

        Dim NameFilterFound As Boolean = false
        Dim NameFilterWasFound As Boolean = false

      Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
      ' The name filter is read from a session key made from the session id, the page path that
      ' SaveControlsToSession_Ajax stored, and the suffix NameFilter_Ajax.
      Dim s As String = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID + appRelativeVirtualPath + "NameFilter_Ajax"))
	  If BaseClasses.Utils.MiscUtils.IsValueSelected(s)
		NameFilterFound = True
		If Not IsNothing(s) Then
			Dim Names() As String = s.Split(",")
			Dim iRow As Integer = 0
			Dim orClause As WhereClause = New WhereClause()
			for each nameValue As String in Names
				' As in Control_Init, only an empty first element is skipped; it comes from the
				' leading comma added when the list was saved.
				If iRow = 0 AndAlso nameValue.ToString.Equals("") Then
			 Continue For
			End If
					orClause.iOR(DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, nameValue, False , False)
					iRow = iRow + 1
			Next
			wc.iAND(orClause)
		End If
	  End If


      ' Search terms apply only when the call comes from the SearchText control, so other callers
      ' get just the name filter.
      If BaseClasses.Utils.MiscUtils.IsValueSelected( searchText) And fromSearchControl = "SearchText"

        Dim allSearchText As String = searchText
		If searchText.StartsWith("...") Then
          allSearchText = searchText.Substring(3,searchText.Length-3)
		End If
        If allSearchText.EndsWith("...") Then
          allSearchText = allSearchText.Substring(0,allSearchText.Length-3)
          Dim strLen as integer = allSearchText.Length-1
          While (strLen > 0) AndAlso Not Char.IsWhiteSpace(allSearchText(strLen))
            strLen= strLen-1
          End While
          If strLen > 0 Then
            allSearchText = allSearchText.Substring(0,strLen)
          End If
        End If
		' Trimmed after the ellipsis handling, so text that was only spaces and dots ends up empty
		' and adds no condition.
		allSearchText = allSearchText.Trim()
        If BaseClasses.Utils.MiscUtils.IsValueSelected( allSearchText)
            Dim whereSearchText As New WhereClause()
            ' In words-starting-with mode each column gets two ORed tests: the whole value starts
            ' with the text, or the text appears right after the separator string passed in.
            If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                Dim searchCol As ColumnList   = New ColumnList()
                searchCol.Add(DepartmentsTable.Name , True)
                searchCol.Add(DepartmentsTable.Image , True)
                For Each Col As BaseColumn In searchCol
                    whereSearchText.iOR(Col, BaseFilter.ComparisonOperator.Starts_With, allSearchText, True, False)
                    whereSearchText.iOR(Col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & allSearchText, True, False)
                Next Col
            Else
                Dim searchCol As ColumnList   = New ColumnList()
            searchCol.Add(DepartmentsTable.Name , True)
            searchCol.Add(DepartmentsTable.Image , True)
                For Each Col As BaseColumn In searchCol
                    whereSearchText.iOR(Col, BaseFilter.ComparisonOperator.Contains, allSearchText, True, False)
                Next Col
            End If
            wc.iAND(whereSearchText)
        End If
    End If
        return wc
    End Function

    ''' <summary>
    ''' Exposed as a script-callable web method; it runs without the page lifecycle, so it depends
    ''' on the session state written by SaveControlsToSession_Ajax.
    ''' </summary>
    <System.Web.Services.WebMethod(), System.Web.Script.Services.ScriptMethod()> _
    Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String , ByVal count As Integer) As String()
        Dim list As New System.Collections.ArrayList()
        Dim join As CompoundFilter  = Me.CreateCompoundJoinFilter()
        Dim objArray As DepartmentsRecord()
        Dim row As DepartmentsRecord
        Dim listItemText As String 
        Dim wc As WhereClause
        Dim searchTextList As New ArrayList()
        Dim repeat As Boolean
        ' A count of 0 means the default of 10 suggestions.
        If count = 0
            count = 10
        End If
        ' Uses words-starting-with matching with non-alphanumeric characters as word separators,
        ' the same settings that FormatSuggestions receives below.
        wc = CreateWhereClause(prefixText,"SearchText","WordsStartingWithSearchString","[^a-zA-Z0-9]")
        ' At most count records are read, and the join from CreateCompoundJoinFilter keeps the
        ' show-included condition for the same session.
        objArray = DepartmentsTable.GetRecords(join, wc, Nothing, 0, count,count)
        row = Nothing
        listItemText = ""
         For Each row In objArray
            ' Stops once enough distinct suggestions are collected; one record can add up to two,
            ' one from Name and one from Image.
            If list.Count >= count Then 
                exit for
            End If
            listItemText = row.Format(DepartmentsTable.Name)
            If listItemText IsNot Nothing Then
	            Dim findText As String = prefixText
	            If (DepartmentsTable.Name.IsFullTextSearchable) Then
	                Dim fullTextExpression As New FullTextExpression
	                ' For a full-text searchable column, the first non-excluded term of the prefix
	                ' is used for matching instead of the whole prefix.
	                findText = fullTextExpression.GetFirstNonExcludedTerm(findText)
	            End If
				' A case-insensitive substring check in the current culture decides whether this
				' column is worth formatting at all.
				If (Not String.IsNullOrEmpty(findText)) AndAlso (listItemText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(findText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))) Then
					repeat = FormatSuggestions(findText, listItemText, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]",list,DepartmentsTable.Name.IsFullTextSearchable)
					If repeat Then
						' Once the Name column has produced a suggestion, the Image column of the
						' same record is skipped.
						Continue For
					End If
				End If
			End If
            listItemText = row.Format(DepartmentsTable.Image)
            If listItemText IsNot Nothing Then
	            Dim findText As String = prefixText
	            If (DepartmentsTable.Image.IsFullTextSearchable) Then
	                Dim fullTextExpression As New FullTextExpression
	                findText = fullTextExpression.GetFirstNonExcludedTerm(findText)
	            End If
				If (Not String.IsNullOrEmpty(findText)) AndAlso (listItemText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(findText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))) Then
					repeat = FormatSuggestions(findText, listItemText, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]",list,DepartmentsTable.Image.IsFullTextSearchable)
					If repeat Then
						Continue For
					End IF
				End If
			End If
        Next row

        'Sort the AutoSuggestions
        list.Sort()
        ' When the list is empty this declares an array with upper bound -1, which is an empty
        ' array, so the method returns no suggestions rather than Nothing.
        Dim finalList(list.Count - 1) As String
        Array.Copy(list.ToArray(),finalList, list.Count)
        return finalList
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String , ByVal resultItem As String, ByVal columnLength As Integer,  ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' Same as the full overload with HTML left as it is.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Turns one matching column value into a suggestion at most about columnLength characters
    ''' long, built around the match, cut at line breaks, and added to resultList only if not
    ''' already there; it returns True only when something was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String , ByVal resultItem As String, ByVal columnLength As Integer,  ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        Dim suggestionContent As String = ""
        Dim startIndex As Integer
        Dim finalIndex As Integer
        Dim nextCharIsStartOfWord as Boolean = false
        Dim addFinalList as Boolean = false
        If stripHTML
            prefixText = stringutils.ConvertHTMLToPlainText(prefixText)
            resultItem = stringutils.ConvertHTMLToPlainText(resultItem)
        End If
        ' Case-insensitive position of the prefix in the current culture, or -1 when it does not
        ' occur.
        startIndex = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        ' In words-starting-with mode a match not at position 0 counts only if it follows a
        ' separator; for example, "sal" in "Human Sales" is first found at 6, then the separator
        ' pattern matches " Sal" at index 5.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (startIndex = 0) Then
            Dim regex As New System.Text.RegularExpressions.Regex((AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.text.RegularExpressions.RegexOptions.IgnoreCase)
            If regex.IsMatch(resultItem) Then
                startIndex = regex.Match(resultItem).Index
                nextCharIsStartOfWord = True
            End If
            ' When the separator match does not begin with a space, the start is moved back over
            ' the non-space characters before it so the whole word containing the match is kept.
            If startIndex >= 0 AndAlso Not resultItem(startIndex).ToString() = " " Then
                Dim revRegex As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If revRegex.IsMatch(resultItem) Then
                    startIndex = revRegex.Match(resultItem).Index
                    nextCharIsStartOfWord = True
                End If
            End If
        End If
        ' A suggestion is built only for a match at the very start, after a word separator, or
        ' anywhere when the mode is anywhere-in-string.
        If startIndex = 0 Or nextCharIsStartOfWord Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")
                Dim beginningMatchRegex As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginningMatchRegex.IsMatch(resultItem) Then
                    startIndex = beginningMatchRegex.Match(resultItem).Index
                    nextCharIsStartOfWord = True
                End If
                ' For display at the beginning, the text from the match onward is used when it
                ' fits in columnLength; otherwise it is cut forward on whole words.
                If (Len(resultItem) - startIndex) <= columnLength
                    If ( startIndex= 0 )
                            suggestionContent = resultItem
                    Else
                            suggestionContent = resultItem.Substring(startIndex)
                    End If
                Else
                    suggestionContent = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex, (startIndex + columnLength), StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")
                ' For display in the middle, a window of columnLength characters is centred on the
                ' match; with 50 this is 25 on each side, so a 120-character value matching at 60
                ' uses the range from 35 to 85, widened on whole words in both directions.
                Dim halfColumnLength As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength
                    suggestionContent = resultItem
                ElseIf (startIndex + Len(prefixText)) >= ( Len(resultItem) - 1) OrElse (Len(resultItem) - startIndex) < halfColumnLength
                    suggestionContent = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1 - columnLength), (Len(resultItem) - 1), StringUtils.Direction.Backward)
                ElseIf startIndex <= halfColumnLength
                    suggestionContent = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    suggestionContent = stringutils.GetSubstringWithWholeWords(resultItem, (startIndex - halfColumnLength), ((startIndex - halfColumnLength) + columnLength), StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")
                ' For display at the end, the suggestion runs from the start of the value to the
                ' first whitespace after the match, and keeps only the last columnLength
                ' characters if that is longer.
                Dim endMatchRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                ' endOfMatch is the index just after the prefix, or one past startIndex when the
                ' prefix is not found again from that point.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startIndex + 1) Else endOfMatch = startIndex + 1
                If endMatchRegex.IsMatch(resultItem, endOfMatch)
                    startIndex = endMatchRegex.Match(resultItem, endOfMatch).Index
                Else
                    startIndex = resultItem.Length
                End If
                If startIndex > Len(resultItem)
                    startIndex = Len(resultItem)
                End If
                If (startIndex) <= columnLength
                    suggestionContent = resultItem.Substring(0,startIndex)
                Else
                    suggestionContent = stringUtils.GetSubstringWithWholeWords(resultItem, (startIndex - columnLength), startIndex, StringUtils.Direction.Backward)
                End If
            End If
            ' The cut text may have lost the prefix when trimmed to whole words; in that case
            ' nothing is added.
            finalIndex = suggestionContent.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If finalIndex < 0
                return False
            End If
            Dim crRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim CRLFIndexForward as Integer = -1

            ' Text from the first line break after the match onward is dropped.
            If crRegex.IsMatch(suggestionContent, finalIndex)
                CRLFIndexForward = crRegex.Match(suggestionContent, finalIndex).Index
            End If
            If CRLFIndexForward > -1
                suggestionContent = suggestionContent.Substring(0, CRLFIndexForward)
            End If
            Dim crRegexBackwards As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim CRLFIndexBackward As Integer = -1

            ' The right-to-left search finds the last line break before the match, and everything
            ' up to and including it is dropped, leaving only the line that holds the match.
            If crRegexBackwards.IsMatch(suggestionContent, finalIndex)
                CRLFIndexBackward = crRegexBackwards.Match(suggestionContent, finalIndex).Index
            End If
            If CRLFIndexBackward > -1
                suggestionContent = suggestionContent.Substring(CRLFIndexBackward + crRegexBackwards.Match(suggestionContent, finalIndex).Length)
            End If

            ' Keeps the list free of empty and duplicate suggestions, so for example two
            ' departments named Sales give one Sales entry.
            If (Not String.IsNullOrEmpty(suggestionContent)) AndAlso (Not resultList.Contains(suggestionContent)) Then
                resultList.Add(suggestionContent)
                addFinalList = True
            End If
        End If
        return addFinalList
    End Function

    Protected Overridable Sub GetPageSize()
        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prepends rows for new, unsaved records to DataSource, and their preserved UI values to
    ''' UIData in the same order, because DataBind pairs DataSource(i) with UIData(i).
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
  

    Dim newRecordList As ArrayList = new ArrayList()
    Dim newUIDataList As New List(Of Hashtable)()

    ' Loop though all the record controls and if the record control
    ' does not have a unique record id set, then create a record
    ' and add to the list.
    If Not Me.ResetData
        Dim recCtl As DepartmentsTableControlRow
            
        Dim rptControl As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"),Repeater)
        If rptControl Is Nothing Then
            Return
        End If
  
        Dim repeaterItem As RepeaterItem
        For Each repeaterItem In rptControl.Items
    
            recCtl = CType(repeaterItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
    
            ' Test if the record control has no unique record id set.
      
            If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                Dim rec As New DepartmentsRecord()
      
                ' This record does not exist in the database.
                ' Set values in the record from the record control
                If (recCtl.Name.Text <> "") Then
                    ' Only a non-empty Name is copied into the rebuilt record; other fields come
                    ' back through PreservedUIData.
                    rec.Parse(recCtl.Name.Text, DepartmentsTable.Name)
                End If

                newUIDataList.Add(recCtl.PreservedUIData())
  
                newRecordList.Add(rec)
          
            End If
        Next repeaterItem
    End If

    Dim nr As Integer
    ' Each requested blank row is inserted at position 0, so blank rows always appear above the
    ' carried-over new rows and the fetched records.
    For nr = 1 To Me.AddNewRecord
        newRecordList.Insert(0, New DepartmentsRecord())
        newUIDataList.Insert(0, New Hashtable())
    Next nr
    ' The request is used up once it is applied, so the next reload does not add the blank rows
    ' again.
    Me.AddNewRecord = 0

    ' Finally, add any new records to the DataSource.
    If newRecordList.Count > 0 Then
        ' Builds the list from the current DataSource, so LoadData must assign DataSource before
        ' calling this.
        Dim finalList As ArrayList = new ArrayList(Me.DataSource)
        finalList.InsertRange(0, newRecordList)

        Me.DataSource = CType(finalList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
    End If
    ' Add the new UIData in front of the existing UIData.
    If newUIDataList.Count > 0
        UIData.InsertRange(0, newUIDataList)
    End If
    End Sub

    ''' <summary>
    ''' Rows that were never saved are ignored, because there is nothing in the database to delete.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As DepartmentsTableControlRow)
        If rec.IsNewRecord()
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> ""
            Me.DeletedRecordIds &= ","
        End If

        ' Ids are wrapped in brackets and separated by commas, so ids 5 and 12 give "[5],[12]".
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As DepartmentsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = ""
            return False
        End If
  
        ' The brackets make the substring test exact; "[1]" does not match inside "[12]".
        return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set (value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
    ''' <summary>
    ''' Saved to ViewState and session, so deferred deletions survive postbacks until SaveData or a
    ''' refresh clears them.
    ''' </summary>
    Private _DeletedRecordIds As String

    Public Overridable Sub SetNameLabel1()
  
    End Sub

    Public Overridable Sub SetShowSelectedFilterLabel()
  
    End Sub

    Public Overridable Sub SetSortByLabel1()
  
    End Sub

    ' Get the sorts' data for DropDownList OrderSort1
    Public Overridable Sub SetOrderSort1()
        ' The selection comes from the control or, failing that, from session, and is reapplied
        ' while the list is rebuilt.
        Me.PopulateOrderSort1(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    ' Get the filters' data for QuickSelector NameFilter
    Public Overridable Sub SetNameFilter()
        Dim nameFilterSession As String = Nothing
        Dim nameFilterSelectedList As ArrayList = new ArrayList()
        If Me.InSession(Me.NameFilter)
            nameFilterSession = Me.GetFromSession(Me.NameFilter)
        End If
        If nameFilterSession IsNot Nothing
            ' Turns the comma-joined session value back into a list of names for
            ' GetSelectedValueList.
            Dim nameFilterValues() As String = nameFilterSession.Split(",")
            Dim nameFilterItem As String
            For each nameFilterItem In nameFilterValues
                nameFilterSelectedList.Add(nameFilterItem)
            Next
        End If
        ' The list is refilled from a query limited to 500 values, and every item is then selected
        ' again.
        Me.PopulateNameFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, nameFilterSelectedList), 500)
               Dim NameFilterWindowUrl As String = ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "",true)
                NameFilterWindowUrl = Page.ModifyRedirectUrl(NameFilterWindowUrl, "",true)
                ' The quick-selector popup receives its target control, index field, empty value,
                ' empty text and redirect style as encrypted query parameters.
                NameFilterWindowUrl = NameFilterWindowUrl & "?Target=" & Me.NameFilter.ClientID & "&IndexField=" & Page.Encrypt("Name",True) & "&EmptyValue=" & Page.Encrypt("--ANY--",True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"),True) & "&RedirectStyle=" & Page.Encrypt("Popup",True)
                ' Clicking the selector opens the popup instead of the native list; the trailing
                ' return false stops the default click.
                Me.NameFilter.Attributes("onClick") = "initializePopupPage(this, '" & NameFilterWindowUrl & "', " & Convert.ToString(NameFilter.AutoPostBack).ToLower() & ", event); return false;"
            
    End Sub

    ' Get the filters' data for TextBox SearchText
    Public Overridable Sub SetSearchText()
        ' Client-side hint behaviour: focusing the box clears the hint text and switches the style
        ' class, and leaving it empty puts the hint and hint style back.
        Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" & AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
        Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" & AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
    End Sub

    ' Get the filters' data for DropDownList ShowSelectedFilter
    Public Overridable Sub SetShowSelectedFilter()
        ' Rebuilds the two-choice list and reapplies the selection from the control or from
        ' session.
        Me.PopulateShowSelectedFilter(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.ShowSelectedFilter, Me.GetFromSession(Me.ShowSelectedFilter)))
    End Sub

    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
  
        ' The option values follow the pattern "Column Asc/Desc", which
        ' OrderSort1_SelectedIndexChanged splits on the space to find the column and direction.
        Me.OrderSort1.Items.Clear()
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"),  "--PLEASE_SELECT--" ))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"),  "Image Asc" ))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"),  "Image Desc" ))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Ascending}"),  "Name Asc" ))
        Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Descending}"),  "Name Desc" ))

        Try
            ' A stored value that does not exist in the rebuilt list is ignored rather than
            ' raising an error.
            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
        Catch ex As Exception
        End Try
  
        ' Clears a selected value that is no longer among the items.
        If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
            Me.OrderSort1.SelectedValue = Nothing
        End If


    End Sub


    ''' <summary>
    ''' Fills the name selector only with the names currently selected, not with every department
    ''' name, because the where clause ORs exact matches for the selected list.
    ''' </summary>
    Protected Overridable Sub PopulateNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
  
        ' Setup the WHERE clause and perform the query to get the list of values for the drop down.
        Dim wc As WhereClause = Me.CreateWhereClause_NameFilter()
  
        Me.NameFilter.Items.Clear()

        Dim itemValues() As String

        ' Setup the OrderBy to be the same as the display of the drop down list.
        Dim nameOrderBy As OrderBy = new OrderBy(false, false)
    
        nameOrderBy.Add(DepartmentsTable.Name, OrderByItem.OrderDir.Asc)    

        itemValues = New String() {}
        ' When CreateWhereClause_NameFilter finds nothing selected it sets RunQuery to False, and
        ' no query is run, so the list ends up holding only the "All" item.
        If wc.RunQuery
            ' Only retrieve data if I have to
  
            itemValues = DepartmentsTable.GetValues(DepartmentsTable.Name, wc, nameOrderBy, maxItems)
        End If
  
        ' Create an array list to store duplicates
        Dim indexList As ArrayList = new ArrayList
        Dim itemText As String
            Dim itemValue As String
        For Each itemValue In itemValues
            ' Boolean columns keep the raw value as text; other columns are formatted for display.
            If DepartmentsTable.Name.IsColumnValueTypeBoolean()
                ' Format the item value using variations of True/False, Yes/No
                itemText = itemValue
            Else
                itemText = DepartmentsTable.Name.Format(itemValue)
            End If
    
            ' Check if itemText is Empty or Null 
            If IsNothing(itemText) Then
                itemText = ""
            End If
      
            itemText = itemText.Trim()
            ' Display text longer than 50 characters is cut to 50 and marked with "...".
            If itemText.Length > 50 Then
                itemText = itemText.Substring(0, 50) & "..."
            End If

            ' Check for duplicate Item Text and add PK if true.
            Dim tempItem As ListItem = Me.NameFilter.Items.FindByText(itemText)

            ' When two items show the same text, both get an " (ID value)" suffix with the value
            ' cut to 38 characters; since the value here is the name itself, two "Sales" items
            ' both become "Sales (ID Sales)".
            If Not IsNothing(tempItem) Then
                indexList.Add(itemText)
                If Not String.IsNullOrEmpty(tempItem.Value) Then
                    tempItem.Text = itemText & " (ID " & tempItem.Value.Substring(0, Math.Min(tempItem.Value.Length, 38)) & ")"
                End If
            End If

            Dim newItem As ListItem = new ListItem(itemText, itemValue)
            Me.NameFilter.Items.Add(newItem)
            If indexList.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue) Then
                newItem.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"
            End If
        Next
        Try
  
        Catch ex As Exception
        End Try
        Me.NameFilter.SetFieldMaxLength(50)
  
        ' An empty result still leaves one "All" item with the value "--ANY--", so the selector is
        ' never blank.
        If Me.NameFilter.Items.Count = 0 Then
            Me.NameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If
  
        ' Every item, including a sole "All" item, is marked selected.
        For Each item As ListItem In Me.NameFilter.Items
            item.Selected = True
        Next
    End Sub


    Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String)
  
        Me.ShowSelectedFilter.Items.Clear()
        ' "--ANY--" shows every department; "--Included--" limits the grid through the join and
        ' where clause above.
        Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowAll}"),  "--ANY--" ))
        Me.ShowSelectedFilter.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:ShowIncluded}"),  "--Included--" ))
        BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ShowSelectedFilter, selectedValue)
  
    End Sub

    '     Create WhereClause for comboField NameFilter
    Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
  
        Dim NameFilterFound As Boolean = false
        Dim NameFilterWasFound As Boolean = false
    
        ' Set where clause based on selected ComboField values to use in drop down list population query
        Dim nameFilterSession As String = Nothing
        Dim nameFilterSelectedList As ArrayList = new ArrayList()
        If Me.InSession(Me.NameFilter)
            nameFilterSession = Me.GetFromSession(Me.NameFilter)
        End If
        If nameFilterSession IsNot Nothing
            Dim nameFilterValues() As String = nameFilterSession.Split(",")
            Dim nameFilterItem As String
            For each nameFilterItem In nameFilterValues
                nameFilterSelectedList.Add(nameFilterItem)
            Next
        End If
        ' GetSelectedValueList chooses between the control's current selection and the session
        ' list.
        nameFilterSelectedList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(NameFilter, nameFilterSelectedList)
        Dim NameFilterWhereClause As New WhereClause()        
        If (nameFilterSelectedList Is Nothing) OrElse (nameFilterSelectedList.Count = 0)
            ' An empty selection turns the query off instead of producing a clause that matches
            ' everything.
            NameFilterWhereClause.RunQuery = false
        Else
            For Each NameFilterSelectedItem As String In nameFilterSelectedList
                NameFilterWhereClause.iOR(DepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, NameFilterSelectedItem )
            Next
        End If
        return NameFilterWhereClause
    End Function


    ''' <summary>
    ''' Reloads and rebinds only when needed, inside one database transaction that is always ended
    ''' in the Finally block. Errors become an alert instead of an exception, so the page still
    ''' renders.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
        Try
            DbUtils.StartTransaction
            
            ' The save button is registered as a full postback trigger on every request, which
            ' runs even when no reload happens.
            Me.RegisterPostback()
            ' A page already flagged with an error keeps its posted values, and tab or wizard
            ' switches that set none of these flags skip the query altogether.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData )
                ' Re-load the data on the page if a change occured which can effect the data. (i.e.
                '    paging, sorting, ajax callback etc.
                ' Do not re-load the data when the event is due to displaying alternative views (tabs/wizard
                '    steps) which do not effect the data on the page.

                ' This loads the data.
                Me.LoadData()
      
                ' This sets up the data on the page.
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    Public Overridable Sub RegisterPostback()
  
        Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SaveButton1"))
  
    End Sub

#End Region

#Region "Methods for Formula columns"

    ''' <summary>
    ''' Lets the data layer call back into this control's EvaluateFormula when it evaluates
    ''' formulas.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ''' <summary>
    ''' Evaluates a formula with this control as the calling control and the given record as data
    ''' source, replacing any variables already in the evaluator. A format is applied only when the
    ''' formula does not call Format( itself, and a Nothing result becomes "".
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
        If e is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' A reused evaluator has its variables cleared first, so values from an earlier evaluation
        ' cannot leak into this one.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If
        
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        Dim objResult As Object = e.Evaluate(formula)
        If Not objResult Is Nothing Then
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then
                    return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(objResult, format)
                End If
                
            End If
            return objResult.ToString()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The overloads below only fill in defaults: no format, no variables, includeDS True and a new
    ''' evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e) 
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing) 
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing) 
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing) 
    End Function

#End Region

#Region "Methods Reset Controls "

    ''' <summary>
    ''' Clears every filter and the search box, returns to the first page, and reloads the sort
    ''' order from session or starts an empty one; it does not set DataChanged itself.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.NameFilter.ClearSelection()
  
        Me.OrderSort1.ClearSelection()
  
        Me.ShowSelectedFilter.ClearSelection()
  
        Me.SearchText.Text = ""
  
        ' Reset is called before the sort order is replaced, so the existing order object is
        ' emptied even when a new one is built below.
        Me.CurrentSortOrder.Reset()    

        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
      
        Me.PageIndex = 0

    End Sub

    Public Overridable Sub ResetPageControl()
        ' Sends the grid back to the first page; the caller decides whether a reload happens.
        Me.PageIndex = 0
    End Sub

#End Region

#Region "Methods to Load, Bind, Collect Data"

    ''' <summary>
    ''' Sets the page number, page size and navigation buttons from PageIndex and the cached page
    ''' count, without running a count query.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
  
        ' Setup the pagination controls.

        ' Bind the buttons for PageIndex pagination.
    If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0
      Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
    Else
      Me.Pagination.CurrentPage.Text = "0"
    End If

        ' Bind the PageSize.
      Me.Pagination.PageSize.Text = Me.PageSize.ToString()
  
    ' Enable/disable the links depending on the page index.
    Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

    ' A negative page count means unknown, so Last and Next stay enabled; with 0 pages both are
    ' disabled.
    If (Me._TotalPages < 0)
      Me.Pagination.LastPage.Enabled = True
    ElseIf (Me._TotalPages = 0)
      Me.Pagination.LastPage.Enabled = False
    Else
      ' For known page counts, Last and Next are disabled on the final page; for example, with 3
      ' pages they are disabled when PageIndex is 2.
      Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    End If

    If (Me._TotalPages < 0)
      Me.Pagination.NextPage.Enabled = True
    ElseIf (Me._TotalPages = 0)
      Me.Pagination.NextPage.Enabled = False
    Else
      Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
    End If
    Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    
  ''' <summary>
  ''' Fetches one page into DataSource using the join filter, where clause and sort order. It
  ''' handles a query turned off by the where clause, a request for the last page, out-of-range
  ''' indexes, blank rows to add, and a page that comes back empty.
  ''' </summary>
  Public Overridable Sub LoadData()
  
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    Try
      Dim join As CompoundFilter  = Me.CreateCompoundJoinFilter()
     
      ' The WHERE clause will be empty when displaying all records in table.
      Dim wc As WhereClause = CreateWhereClause()
      ' A where clause with RunQuery off gives an empty grid with only new rows and known counts
      ' of 0, without touching the database.
      If wc IsNot Nothing AndAlso Not wc.RunQuery Then
        ' Initialize an empty array of records
        Dim alist As New ArrayList(0)
        Me.DataSource = CType(alist.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
  
        ' Add records to the list if needed.
        Me.AddNewRecords()
           
        ' Set the ControlState for the pagination controls.
        Me._TotalRecords = 0
        Me._TotalPages = 0
        return
      End If
  
      ' Call OrderBy to determine the order of the returned records.
      Dim sortOrder As OrderBy = CreateOrderBy()

      ' Get the pagesize from the pagesize control.
      Me.GetPageSize()
      
      ' Shortcircuit for the DisplayLast feature.  Get the count separately, then
      ' substitute a where clause that will pick up the last records.
      If Me.DisplayLastPage
          ' Uses the cached count when it has one; for example, 23 records with a page size of 10
          ' give 3 pages and PageIndex 2. For 0 records, PageIndex becomes -1 and the bound check
          ' below raises it to 0.
          Dim recordCount As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
          Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
          Me.PageIndex = pageCount - 1
      End If


      ' Bound check for pageIndex.
      If Me.PageIndex < 0 Then
          Me.PageIndex = 0
      End If
  
      ' Bound check for pageSize
      If Me.PageSize < 1 Then
          Me.PageSize = 1
      End If
  
      ' When blank rows are requested, the rows already on screen are rebuilt from their controls
      ' instead of queried again, so unsaved edits and their UI values stay in place.
      If Me.AddNewRecord > 0
    
          Dim currentList As New ArrayList()
    
          For Each rc As DepartmentsTableControlRow In Me.GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              currentList.Add(rc.DataSource)

              ' UIData is filled in the same order as currentList so each row gets its own
              ' preserved values back in DataBind.
              Me.UIData.Add(rc.PreservedUIData())
            End If
          Next

          Me.DataSource = CType(currentList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
      Else
        ' Get the records from the database.  The following method call to
        ' GetRecords is the only place that a query to retrieve data
        ' is performed on this page.  If you need to modify the query to
        ' add more tables to the join or where clauses based on 
        ' the search or filter criteria, use CreateCompoundJoinFilter() for the join logic or
        ' use CreateWhereClause for the where condition.
        Dim recList() As DepartmentsRecord = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
        Me.DataSource = recList
      End If
      
      ' Checks if any record is retrieved from the database, otherwise go to the last possible page
      If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length() = 0 AndAlso Not Me.DisplayLastPage
        
            ' Shortcuircuit to the last page and reload the data. We have no idea where the last
            '	page is, so we use DisplayLastPage to find it.

            Me.DisplayLastPage = True

            ' Load the data again.
            Me.LoadData()
            Return
      End If
  
      ' Add records if needed
      Me.AddNewRecords()
  
    Catch ex As Exception
      ' Report the exception message to the end user.
      Dim errMsg As String = ex.Message
      If Not ex.InnerException Is Nothing Then
          errMsg += " InnerException: " & ex.InnerException.Message
      End If
      ' The message of the inner exception is appended so the alert shows the underlying error as
      ' well.
      Throw New Exception(errMsg, ex.InnerException)
    End Try
       
 End Sub
    
  Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DepartmentsRecord()

    ' Build custom where clause and/or join here before 
    ' calling the procedure.  
    
      ' Get the columns for the select. 
      Dim selectList As New ColumnList()
    ' An empty column list leaves the select to DepartmentsTable.GetRecords with its default
    ' columns.
    If selectList.Count = 0
        return DepartmentsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
    End If    
    Dim tableAccess As New DepartmentsTable
        
        tableAccess.SelectedColumns.Clear()
        tableAccess.SelectedColumns.AddRange(selectList)
        orderBy.ExpandForeignKeyColums = false
        Dim objectList As ArrayList = tableAccess.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        return CType(objectList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())

  End Function

  ''' <summary>
  ''' Counts rows with the same join and where clause as GetRecords; LoadData's last-page step uses
  ''' it.
  ''' </summary>
  Public Overridable Function GetRecordCount(join as BaseFilter, where As WhereClause) As Integer

    ' Build custom where clause and/or join here before 
    ' calling the procedure.  
    
      ' Get the columns for the select. 
      Dim selectList As New ColumnList
    ' Call SELECT with this combined filter.
    If selectList.Count = 0
        return DepartmentsTable.GetRecordCount(join, where) 
    End If
    Dim tableAccess As New DepartmentsTable
    ' Select the tables to join and where clause.
      tableAccess.SelectedColumns.Clear()
      tableAccess.SelectedColumns.AddRange(selectList)
        Return CInt(tableAccess.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))

  End Function

  ''' <summary>
  ''' Binds the repeater rows, sets each row's checkbox from pending changes or the database, keeps
  ''' deferred deletions hidden, and then refills the filter, sort and button controls.
  ''' </summary>
  Public Overrides Sub DataBind()
  
      ' The DataBind method binds the user interface controls to the values from the
      ' record.  In order for these changes to get persisted to the database, you have
      ' to call the Save method on the CurrentRecord

    MyBase.DataBind()

    ' Session copies of the filters are removed once the control is bound, so they seed the
    ' controls only until the first bind.
    Me.ClearControlsFromSession()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
        Return
    End If

    ' Show or hide the navigation controls.
    ' We perform this before bind data in order to get TotalRecord and TotalPage   	
    Me.BindPaginationControls()

    ' Bind the repeater with the list of records to expand the UI.
    Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me ,"DepartmentsTableControlRepeater"),System.Web.UI.WebControls.Repeater)
  	
    If rep Is Nothing Then
        return
    End If
	rep.DataSource = Me.DataSource
    rep.DataBind()
  
    Dim parentPkValue As String = Me.GetParentControlPrimaryKey()
    ' Retreive the Values from hidden variables(Add and Remove)
    Dim selectedValues As New System.Web.UI.WebControls.ListItemCollection
    Dim removeValues As New System.Web.UI.WebControls.ListItemCollection
    GetValuesFromHiddenVariable(selectedValues, removeValues)
    Dim index As Integer = 0
    Dim recCtl As DepartmentsTableControlRow
    For Each repItem As RepeaterItem In rep.Items
        ' Loop through all rows in the table, set its DataSource and call DataBind().
        recCtl = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
        ' Rows are matched to records by position, which requires DataSource and the repeater
        ' items to stay in the same order.
        recCtl.DataSource = Me.DataSource(index)
        If Me.UIData.Count > index
            recCtl.PreviousUIData = Me.UIData(index)
        End If
        recCtl.DataBind()
    ' Code for setting the checkbox items
        Dim select_row_1 As Integer = recCtl.GetRecord().ID0
        Dim select_row_1s As String=select_row_1.ToString 
        Dim displayAll As Boolean=false
        If Not IsNothing(selectedValues)
            For Each Item As ListItem in selectedValues
            Dim itemValues As String = Item.ToString()
            Dim currentValues() As String = itemValues.Split(";"c)
            ' A pending add for this department under the current parent ticks the box; displayAll
            ' then skips the database check.
            If (select_row_1s = KeyValue.XmlToKey(currentValues(0)).ColumnValueByName("ID")) AndAlso (parentPkValue = KeyValue.XmlToKey(currentValues(1)).ColumnValueByName("ID"))
                    recCtl.SelectRow1.Checked=true
                    displayAll = True
                End If
            Next
        End If
        If Not IsNothing(removeValues) 
            For Each Item As ListItem in removeValues
            Dim itemValues As String = Item.ToString()
            Dim currentValues() As String = itemValues.Split(";"c)
            ' A pending remove is applied after the adds, so when both exist for the same pair the
            ' box ends up unticked.
            If (select_row_1s = KeyValue.XmlToKey(currentValues(0)).ColumnValueByName("ID")) AndAlso (parentPkValue = KeyValue.XmlToKey(currentValues(1)).ColumnValueByName("ID"))
                    recCtl.SelectRow1.Checked=False
                    displayAll = True
                End If
            Next
        End If
        ' Without a pending change, the box shows whether a JobOpenings row already links this
        ' department to the parent position.
        If Not displayAll
                     Dim JobOpeningsTable_wc As WhereClause = New WhereClause()
                     Dim JobOpeningsTable_filter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
                     JobOpeningsTable_wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo,parentPkValue )
                    JobOpeningsTable_wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo,select_row_1s )
                    If JobOpeningsTable.GetRecordCount(JobOpeningsTable_filter , JobOpeningsTable_wc) > 0
                        recCtl.SelectRow1.Checked=true
                    Else
                        recCtl.SelectRow1.Checked=false
                    End If
        End If
        ' Rows in DeletedRecordIds stay hidden after every rebind until the save runs.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
        index += 1
    Next

    ' Add the new row for insert.
    Dim newRc As DepartmentsTableControlRow
    Dim InsertControls As New ArrayList()

    ' Only the first row is used: its Name and Photo1 control ids are passed to
    ' InitializeDuplicateItems as the template for rows inserted later.
    For Each repItem As RepeaterItem In rep.Items
        newRc = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
        InsertControls.Add(newRc.Name.ID)
        InsertControls.Add(newRc.Photo1.ID)
        ' Calling the DuplicateInitialize method to duplicate all event handler and databinding.
        Exit For
    Next repItem

    MyBase.InitializeDuplicateItems(InsertControls)

    ' Set the filter, sort and search controls
      Me.SetNameFilter()   
     
      Me.SetNameLabel1()
     
      Me.SetOrderSort1()
         
      Me.SetSearchText()   
     
      Me.SetShowSelectedFilterLabel()
     
      Me.SetSortByLabel1()
     
  	' Set the ButtonSet data
      Me.SetNewButton()
        
      Me.SetRefreshButton()
        
      Me.SetResetButton()
        
      Me.SetSaveButton1()
        
      Me.SetSearchButton()
        
      Me.SetActions1Button()
        
  	' Set the drop down list on filter
    Me.SetFilterButton1()
  	
    Me.SetFilters1Button()
   
  	' Set the ShowSelectedFilter data
    Me.SetShowSelectedFilter()
       
      ' Call to set Quick Form data
      Me.SetFormulaControls()    
        
      ' Set the IThemeButtonWithImage data
      Me.SetFilters1Button()   
     
  End Sub

  ''' <summary>
  ''' Left empty here; a subclass can override it to set formula-driven controls at the end of
  ''' DataBind.
  ''' </summary>
  Public Overridable Sub SetFormulaControls()   
  End Sub     
#End Region

#Region "Event handler delegates for Pagination"

        Public Overridable Sub Pagination_FirstPage_Click( ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
        
            Try
              ' Each pagination handler changes only the page state and sets DataChanged; the
              ' reload happens later in PreRender.
              Me.PageIndex = 0
              Me.DataChanged = True
            
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub
            
        Public Overridable Sub Pagination_LastPage_Click( ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
              ' The last page index is worked out in LoadData from the record count, not here.
              Me.DisplayLastPage = True
              Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub
            
        Public Overridable Sub Pagination_NextPage_Click( ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
              ' No upper bound is checked here; a page past the end comes back empty and LoadData
              ' then moves to the last page.
              Me.PageIndex += 1
              Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub
            
        Public Overridable Sub Pagination_PageSizeButton_Click( ByVal sender As Object,  ByVal args As EventArgs)

            Try
              Me.DataChanged = True
              ' Both the new size and the typed page number are applied; a page number of 0 gives
              ' index -1, which LoadData raises to 0.
              Me.PageSize = Me.Pagination.GetCurrentPageSize()
              Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub
            
        Public Overridable Sub Pagination_PreviousPage_Click( ByVal sender As Object,  ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
              ' The index never goes below 0, and nothing is reloaded when already on the first
              ' page.
              If (Me.PageIndex > 0) Then 
                    Me.PageIndex -= 1
                    Me.DataChanged = True
              End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub
            
#End Region
    
#Region "Event Handlers"

    ''' <summary>
    ''' Opens the add-department page in a popup. Any RedirectStyle from the request is kept, the
    ''' URL expressions are evaluated in a transaction, and only on success is the popup script
    ''' registered, aimed at the postback tracker control.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
                Dim url As String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"
                If (Me.Page.Request("RedirectStyle") <> "") Then
                    url = url & "&RedirectStyle=" & HttpUtility.UrlEncode(Me.Page.Request("RedirectStyle"))
                End If

                Dim StatusCode As Boolean = True
                Dim StatusDesc As String = ""
                Try
                    DbUtils.StartTransaction

                    ' The URL is evaluated by this control and then by the page, with encryption
                    ' turned on.
                    url = ModifyRedirectURL(url, "",true)
                    url = Page.ModifyRedirectURL(url, "",true)

                Catch ex As Exception
                    Me.Page.RollBackTransaction(sender)
                    StatusCode = False

                    Me.Page.ErrorOnPage = True
    
                    ' Report the error message to the end user
                    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Finally
                    DbUtils.EndTransaction
                End Try
            
                If StatusCode Then
                    Me.Page.ShouldSaveControlsToSession = True
                    url = url & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
                    Dim script As String = ""
                    ' The URL is JavaScript-string-encoded because it is placed inside a
                    ' single-quoted script literal.
                    script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", script, true)
                End If
    End Sub
                
    ''' <summary>
    ''' Discards pending checkbox changes for the current parent, drops deferred deletions from
    ''' session and from memory, and makes both this table and the parent position control reload
    ''' from the database.
    ''' </summary>
    Public Overridable Sub RefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction
            Me.DeleteValuesFromHiddenVariable()
            Dim TableControlControl As DepartmentsTableControl = CType(Me.Page.FindControlRecursively("DepartmentsTableControl"), DepartmentsTableControl)
            TableControlControl.ResetData = True
            TableControlControl.RemoveFromSession(TableControlControl, "DeletedRecordIds")
            TableControlControl.DeletedRecordIds = Nothing
            Dim ParentTableControl As PositionsRecordControl = CType(Me.Page.FindControlRecursively("PositionsRecordControl"), PositionsRecordControl)
            ParentTableControl.ResetData = True
    
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try      
    End Sub
                
    ''' <summary>
    ''' Same clearing as ResetControl, and it also discards pending checkbox changes and sets
    ''' DataChanged so PreRender reloads; the page index is left as it was.
    ''' </summary>
    Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction
            
            ' Clear all the fields on the page.
            Me.NameFilter.ClearSelection()
            Me.OrderSort1.ClearSelection()
            Me.SearchText.Text = ""
            Me.ShowSelectedFilter.ClearSelection()
            Me.DeleteValuesFromHiddenVariable()
            Me.CurrentSortOrder.Reset()    

            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
                
    ''' <summary>
    ''' Skips SaveData when the request is a browser page refresh, so refreshing does not save the
    ''' same changes twice. After the commit, rows are no longer new and the deferred deletions are
    ''' done.
    ''' </summary>
    Public Overridable Sub SaveButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            Try
                DbUtils.StartTransaction
                
                If (Not Me.Page.IsPageRefresh) Then
                    Me.SaveData()
                End If
                Me.Page.CommitTransaction(sender)
                Dim recCtl As DepartmentsTableControlRow
                For Each recCtl in Me.GetRecordControls()
                    recCtl.IsNewRecord = False
                Next
                Me.DeletedRecordIds = Nothing
            Catch ex As Exception
                ' Any failure in SaveData or the commit rolls back every change in the
                ' transaction, including the link rows.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            End Try
          
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
                
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction 
            ' Searching reloads the grid and discards pending checkbox changes for the current
            ' parent, because rows that were ticked may no longer be shown.
            Me.DataChanged = True
       Me.DeleteValuesFromHiddenVariable()
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub
                
    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
                
    Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
            DbUtils.StartTransaction

            ' Applying the filters behaves like a search: reload, and drop pending checkbox
            ' changes for the current parent.
            Me.DataChanged = True
            Me.DeleteValuesFromHiddenVariable()

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub
                
    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
                
    ''' <summary>
    ''' Maps an option such as "Name Asc" to a column and a direction; for example, "NAME ASC"
    ''' splits into "NAME" and "ASC", the direction word is removed to leave "NAME", and the column
    ''' whose upper-case name matches gives its internal name.
    ''' </summary>
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' This is the first SortBy List.
        ' Create a where clause based on the selected value.
        Dim SearchSortExpression As String =  Me.OrderSort1.SelectedValue.ToUpper()
    
        ' the split result for ex. "Title Desc", will return ("Title","Desc")
        Dim SearchSortExpressionOrder() As String = Split(SearchSortExpression," ")
    
        ' evaluate if other sort criteria except"--PLEASE_SELECT--"
        If SearchSortExpression <> "" 
            ' Replace removes every occurrence of the last word, and TrimEnd drops the space that
            ' remains before it.
            SearchSortExpression = SearchSortExpression.Replace(SearchSortExpressionOrder((SearchSortExpressionOrder.Length - 1)),"").TrimEnd()
            ' Loop through all the table columns and compare with SearchSortExpression.
            Dim developerCol As BaseColumn
            For Each developerCol in DepartmentsTable.GetColumns()
                If developerCol.Name.ToUpper()  = SearchSortExpression 
                    SearchSortExpression = developerCol.InternalName.ToString()
                End If
            Next
        End If
        ' Try to find the OrderSort in the Order items collection.

        Dim currentSortCol As OrderByItem = Me.CurrentSortOrder.Find(DepartmentsTable.GetColumnByName(SearchSortExpression))
        ' Compare the column name with the order selection
        ' currentSortCol is nothing because the the column passed is not part of the collection
        ' if currentSortCol is not nothing and  Sort order is replaced with new value
        If currentSortCol Is Nothing Or (Not Me.CurrentSortOrder.Items() Is Nothing) Then

            If (Not DepartmentsTable.GetColumnByName(SearchSortExpression) Is Nothing)
                ' The order is reset only when the name resolves to a real column, so there is a
                ' single sort column at a time.
                Me.CurrentSortOrder.Reset()
            End If

            ' A geographic order object is replaced with a plain one before a column sort is
            ' added.
            If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf(Me.CurrentSortOrder) Is GeoOrderBy Then
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            ' Set the sort order unless no sort is selected
            If SearchSortExpression <> "--PLEASE_SELECT--" AndAlso (Not DepartmentsTable.GetColumnByName(SearchSortExpression) Is Nothing) Then
                ' The direction is read from the last word of the upper-cased option, so an option
                ' with neither ASC nor DESC adds no sort column.
                If SearchSortExpressionOrder(SearchSortExpressionOrder.Length-1).Contains("ASC") Then
                   ' The OrderByItem will be created with Ascending direction.
                   Me.CurrentSortOrder.Add(DepartmentsTable.GetColumnByName(SearchSortExpression), OrderByItem.OrderDir.Asc)
                ElseIf SearchSortExpressionOrder(SearchSortExpressionOrder.Length-1).Contains("DESC") Then
                    ' The OrderByItem will be created with Descending direction.
                    Me.CurrentSortOrder.Add(DepartmentsTable.GetColumnByName(SearchSortExpression), OrderByItem.OrderDir.Desc)
                End If
            End If
  
        End If

        Me.DataChanged = True
    End Sub
     
    Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Only marks the grid for reload; the new selection is read in CreateWhereClause during
        ' PreRender.
        Me.DataChanged = True
    End Sub
                
    Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    Try
        BaseClasses.Utils.DbUtils.StartTransaction

        ' Changing between all and included departments discards pending checkbox changes for the
        ' current parent, inside its own committed transaction.
        DeleteValuesFromHiddenVariable()

        DbUtils.CommitTransaction
    Catch ex As Exception
        DbUtils.RollBackTransaction
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try
        Me.DataChanged = True

    End Sub
                
    ''' <summary>
    ''' Stores the filters, sort order, paging and deferred deletions in session so Control_Init can
    ''' restore them when the page is opened again.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
  
        ' Save filter controls to values to session.
  
      Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
          
       Dim NameFilterSelectedList As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(NameFilter, Nothing)       
       Dim NameFilterSelectedListAsString As String = ""
       If Not IsNothing (NameFilterSelectedList)
               Dim NameFilterSelectedItem As String
               For Each NameFilterSelectedItem  In NameFilterSelectedList
                        ' Each name is appended after a comma, so the saved text always starts
                        ' with ",", which is why the readers skip an empty first element.
                        NameFilterSelectedListAsString = NameFilterSelectedListAsString & "," & NameFilterSelectedItem
               Next
       End If    
       Me.SaveToSession(Me.NameFilter, NameFilterSelectedListAsString )
      
  
      Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
          
  
      Me.SaveToSession(Me.ShowSelectedFilter, Me.ShowSelectedFilter.SelectedValue)
          

        ' Save table control properties to the session.
  
        If Not Me.CurrentSortOrder Is Nothing
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
  
    End Sub

    ''' <summary>
    ''' Writes the name filter and search text under the Ajax keys, and records the page's path in
    ''' session so the auto-complete web method can build the same session key.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        ' Save filter controls to values to session.
  
      Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
          
       Dim NameFilterSelectedList As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(NameFilter, Nothing)       
       Dim NameFilterSelectedListAsString As String = ""
       If Not IsNothing (NameFilterSelectedList)
               Dim NameFilterSelectedItem As String
               For Each NameFilterSelectedItem  In NameFilterSelectedList
                        NameFilterSelectedListAsString = NameFilterSelectedListAsString & "," & NameFilterSelectedItem
               Next
       End If    
       Me.SaveToSession("NameFilter_Ajax", NameFilterSelectedListAsString )
      
  
      Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
          System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub

    ''' <summary>
    ''' Removes everything SaveControlsToSession stored; DataBind calls this so restored values are
    ''' used only once.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
  
      Me.RemoveFromSession(Me.OrderSort1)
  
      Me.RemoveFromSession(Me.NameFilter)
  
      Me.RemoveFromSession(Me.SearchText)
  
      Me.RemoveFromSession(Me.ShowSelectedFilter)

        ' Clear table properties from the session.
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")

        Me.RemoveFromSession(Me, "DeletedRecordIds")  

    End Sub

    ''' <summary>
    ''' Restores the sort order, page size and deferred deletions from ViewState on postback, after
    ''' Control_Init has read session. The page index is restored only outside infinite pagination.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("DepartmentsTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
  
        Dim paginationSummary As Control = Me.FindControl("Pagination")
        Dim paginationMode As String = ""
        If paginationSummary IsNot Nothing Then
            Dim modeControl As Control = paginationSummary.FindControl("_Summary")
            If modeControl IsNot Nothing Then
                ' The pagination mode is read from the text of the _Summary textbox inside the
                ' pagination control.
                If CType(modeControl, TextBox).Text.Equals("Infinite Pagination") Then
                    paginationMode = "Infinite Pagination"
                End If
                If CType(modeControl, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    paginationMode = "Infinite Pagination Mobile"
                End If
            End If
        End If
        ' Load the page index from the view state for all pagination modes except infinite pagination
        ' Reset the page index for infinite pagination mobile mode when its not loaded in iframe
        If Not paginationMode.Equals("Infinite Pagination") Then
            ' Infinite mobile pagination starts again at page 0 unless the page is loaded with
            ' InfiIframe in its query string.
            If ((Not Page.ClientQueryString.Contains("InfiIframe")) AndAlso (paginationMode.Equals("Infinite Pagination Mobile"))) Then
                ViewState("Page_Index") = 0
            End If
            Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
            If pageIndexText IsNot Nothing Then
                Me.PageIndex = CType(pageIndexText, Integer)
            End If
        End If
        
        Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
  
        If pageSizeText IsNot Nothing Then
            Me.PageSize = CType(pageSizeText, Integer)
        End If

        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)  

    End Sub

    Protected Overrides Function SaveViewState() As Object
        
        ' Saves the current state for LoadViewState; the sort order is stored only when it exists.
        If Not Me.CurrentSortOrder Is Nothing Then
            ViewState("DepartmentsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize

        ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

  ''' <summary>
  ''' Sets up the same add-department popup as NewButton_Click on the client side, so the click
  ''' opens the popup without a postback; any failure while building the URL leaves the button as it
  ''' was.
  ''' </summary>
  Public Overridable Sub SetNewButton()
    Try
                Dim url As String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"
    
                url = ModifyRedirectURL(url, "",true)
                url = Page.ModifyRedirectURL(url, "",true)
                url = url & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)
                Dim script As String = ""
                script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
                Me.NewButton.Attributes("onClick") = script & "return false;"
          Catch
          End Try
  End Sub
    
  Public Overridable Sub SetRefreshButton()
    
  End Sub
    
  Public Overridable Sub SetResetButton()
    
  End Sub
    
  Public Overridable Sub SetSaveButton1()
    ' The client click handler receives the localized save text as its argument.
    Me.SaveButton1.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
  End Sub
    
  Public Overridable Sub SetSearchButton()
    
  End Sub
    
  Public Overridable Sub SetActions1Button()
    
  End Sub
    
  Public Overridable Sub SetFilterButton1()
    
  End Sub
  
  ''' <summary>
  ''' Shows the expand arrow by default and a checkmark when a name or show-selected value is
  ''' chosen, so the button shows when filters are active.
  ''' </summary>
  Public Overridable Sub SetFilters1Button()
  'Setting filter button image based on the selected filter
        Dim filtersButton  As IThemeButtonWithArrow
        filtersButton = CType(MiscUtils.FindControlRecursively(Me,"Filters1Button"), IThemeButtonWithArrow)
        filtersButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        
        If (BaseClasses.Utils.MiscUtils.IsValueSelected(Me.NameFilter)) Then
            filtersButton.ArrowImage.ImageUrl= "../Images/ButtonCheckmark.png"
        End If         
        If (BaseClasses.Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter)) Then
            filtersButton.ArrowImage.ImageUrl= "../Images/ButtonCheckmark.png"
        End If         
  End Sub
    

#End Region

End Class
#End Region

End Namespace
