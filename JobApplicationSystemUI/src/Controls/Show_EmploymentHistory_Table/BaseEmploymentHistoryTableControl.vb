#Region "Imports statements"

Option Strict On
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_EmploymentHistory_Table

''' <summary>
''' Lists EmploymentHistory records a page at a time, each page bound into its own slot of the
''' outer repeater (infinite pagination), searched by employer name. The New button opens the Add
''' page in a popup that posts back through the postback tracker; the rows edit and delete.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Minus one means the record count has not been taken yet; the TotalRecords getter fills
        ''' it on first read, and LoadData reuses it in last-page mode when it is already known
        ''' instead of counting again.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' Minus one means the page count is unknown; BindPaginationControls then leaves Last and
        ''' Next enabled, and the TotalPages getter computes it from TotalRecords on first read.
        ''' </summary>
        Protected _TotalPages As Integer = -1

        ''' <summary>
        ''' The search text is restored from the session on the first load only; on a postback
        ''' the box carries the posted value.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
          If (Not Me.Page.IsPostBack) AndAlso InSession(Me.SearchText) Then
              Me.SearchText.Text = GetFromSession(Me.SearchText)
          End If

          ' On a postback LoadViewState runs after Init and replaces the sort order set here, so
          ' this session or default value matters mostly on the first load.
          If (InSession(Me, "Order_By")) Then
              Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
          Else
              Me.CurrentSortOrder = New OrderBy(True, False)
          End If
          ' The page size is restored from the session with a default of "10"; on a postback
          ' LoadViewState can overwrite it with the view state value.
          Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
        End Sub

        ''' <summary>
        ''' Handlers added in code are not kept between requests, so they are attached on every
        ''' load.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
          ' Postback click events are raised after Load, so handlers attached here are in place
          ' when the clicked button fires; each handler only changes settings, and
          ' Control_PreRender does the reload.
          AddHandler Me.Pagination.FirstPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_FirstPage_Click)
          AddHandler Me.Pagination.LastPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_LastPage_Click)
          AddHandler Me.Pagination.NextPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_NextPage_Click)
          AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
          AddHandler Me.Pagination.PreviousPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_PreviousPage_Click)

          AddHandler Me.NewButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf NewButton_Click)
          AddHandler Me.SearchButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf SearchButton_Click)
        End Sub

        ''' <summary>
        ''' Loads the current page of records into DataSource using the search text, sort order and
        ''' page settings.
        ''' </summary>
        Public Overridable Sub LoadData()
          Try
              ' The same filter feeds both the count and the page query, so the last-page index
              ' always matches the filtered set.
              Dim wcWhere As WhereClause = CreateWhereClause()
              If Me.DisplayLastPage Then
                  ' Example: 23 matching records with page size 10 gives Ceiling(2.3) = 3 pages,
                  ' so PageIndex becomes 2; with 0 records the result is -1, which the next line
                  ' clamps to 0.
                  Dim recCount As Integer = If((Me._TotalRecords < 0), EmploymentHistoryTable.GetRecordCount(Nothing, wcWhere), Me._TotalRecords)
                  Me.PageIndex = CInt((Math.Ceiling(CDbl(recCount) / Me.PageSize))) - 1
              End If
              If Me.PageIndex < 0 Then Me.PageIndex = 0
              If Me.PageSize < 1 Then Me.PageSize = 1

              ' Only the rows of the requested page are fetched, starting at PageIndex times
              ' PageSize.
              Me.DataSource = EmploymentHistoryTable.GetRecords(Nothing, wcWhere, CreateOrderBy(), Me.PageIndex, Me.PageSize)

              ' An empty page outside last-page mode means PageIndex points past the end (rows
              ' deleted, search narrowed): load once more in last-page mode.
              If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Me.DisplayLastPage = False Then
                  ' The retry sets DisplayLastPage before calling again, and the empty-page check
                  ' needs it to be False, so there is at most one retry.
                  Me.DisplayLastPage = True
                  Me.LoadData()
                  Return
              End If
          Catch ex As Exception
              ' The rethrown exception carries both messages but wraps ex.InnerException rather
              ' than ex; Control_PreRender catches it and shows the message as an alert.
              Dim msg As String = ex.Message
              If (ex.InnerException IsNot Nothing) Then
                  msg = msg + " InnerException: " + ex.InnerException.Message
              End If
              Throw New Exception(msg, ex.InnerException)
          End Try
        End Sub

        ''' <summary>
        ''' The base binding runs only for the first page, so a later page binds only its own slot
        ''' and the earlier slots keep their rows.
        ''' </summary>
        Public Overrides Sub DataBind()
          If Me.PageIndex = 0 Then
            MyBase.DataBind()
          End If
          ' The session values written by SaveControlsToSession were already read back in
          ' Control_Init, so they are removed once the list binds.
          Me.ClearControlsFromSession()

          ' With no data source nothing is bound and the pager keeps its previous text.
          If Me.DataSource Is Nothing Then Return
          Me.Page.PregetDfkaRecords(EmploymentHistoryTable.ApplicantID, DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord()))
          ' The pager is updated before the repeater lookup, so it still shows the current page
          ' when the repeater is missing.
          Me.BindPaginationControls()

          Dim mainRepeater As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
          If mainRepeater Is Nothing Then
            Return
          End If

          ' The outer repeater holds one placeholder item a page (at least 0 to 100), bound on the
          ' first page, or for a page past its last item, so that later pages land in their own
          ' slot below the earlier ones.
          If (Me.PageIndex = 0 OrElse Me.PageIndex >= mainRepeater.Items.Count) Then
               Dim records As New List(Of Object)()
               ' The loop bound is inclusive. Example: PageIndex 3 gives 101 items (0 to 100);
               ' PageIndex 150 gives 151 items, so Items(150) exists for the lookup below.
               For x As Integer = 0 To Math.Max(100, Me.PageIndex)
                    records.Add(New Object())
               Next
               mainRepeater.DataSource = records
               mainRepeater.DataBind()
          End If

          ' The inner repeater of the slot at PageIndex receives this page's records, leaving the
          ' other slots as they were bound earlier.
          Dim infiRepeater As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(mainRepeater.Items(Me.PageIndex), "EmploymentHistoryTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
          infiRepeater.DataSource = Me.DataSource
          infiRepeater.DataBind()
          Dim index As Integer = 0
          ' Row controls are matched to records by position, so the repeater items must come out
          ' in the same order as the DataSource array.
          For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In infiRepeater.Items
              Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repeaterItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
              recControl.DataSource = Me.DataSource(index)
              recControl.DataBind()
              index += 1
          Next

          ' The client script is set on the New button after binding, so the rendered button opens
          ' the popup without a server round trip.
          Me.SetNewButton()
        End Sub

        Protected Overridable Sub BindPaginationControls()
          ' An empty page shows "0" as the current page instead of PageIndex + 1.
          If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
              Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
          Else
              Me.Pagination.CurrentPage.Text = "0"
          End If
          Me.Pagination.PageSize.Text = Me.PageSize.ToString()

          Me.Pagination.FirstPage.Enabled = (Me.PageIndex <> 0)
          Me.Pagination.PreviousPage.Enabled = (Me.PageIndex <> 0)
          ' A negative _TotalPages means the total is not known yet, so Last and Next stay enabled.
          Dim onLastPage As Boolean = _TotalPages >= 0 AndAlso (_TotalPages = 0 OrElse Me.PageIndex = Me.TotalPages - 1)
          Me.Pagination.LastPage.Enabled = Not onLastPage
          Me.Pagination.NextPage.Enabled = Not onLastPage
        End Sub

        ''' <summary>
        ''' The sort order is passed through unchanged; it comes from view state, the session, or
        ''' the default set in Control_Init and LoadViewState.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
          Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' The search text matches anywhere in the employer's name.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
          ' The shared table instance's inner filter is cleared on every call, so the count and
          ' the page query use only the clause built here.
          EmploymentHistoryTable.Instance.InnerFilter = Nothing
          Dim wc As WhereClause = New WhereClause()

          ' With no search text the clause stays empty and every record matches.
          If MiscUtils.IsValueSelected(Me.SearchText) Then
              Dim search As WhereClause = New WhereClause()
              ' If the box has no posted value, the session copy of the search text is used
              ' instead.
              search.iOR(EmploymentHistoryTable.EmployerName, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)
              wc.iAND(search)
          End If
          Return wc
        End Function

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
          Try
              ' Loading and binding run inside a transaction, and the Finally block ends it
              ' whether the load succeeds or throws.
              DbUtils.StartTransaction
              ' Example: a Next click sets PageIndex + 1 and DataChanged during event handling,
              ' and the page is then loaded here, after all events; an earlier error on the page
              ' blocks the reload.
              If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                  Me.LoadData()
                  Me.DataBind()
              End If
          Catch ex As Exception
              ' A load failure becomes a browser alert instead of failing the whole request.
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
        End Sub

        ''' <summary>
        ''' The search text and page settings go to the session while another page is open, so
        ''' the list comes back as it was left.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
          ' These keys are among those that ClearControlsFromSession removes after the next bind.
          MyBase.SaveControlsToSession()
          Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
          MyBase.ClearControlsFromSession()
          Me.RemoveFromSession(Me.SearchText)
          Me.RemoveFromSession(Me, "Order_By")
          Me.RemoveFromSession(Me, "Page_Index")
          Me.RemoveFromSession(Me, "Page_Size")
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
          MyBase.LoadViewState(savedState)

          ' A stored sort order replaces the one Control_Init set; a missing or blank value falls
          ' back to the default OrderBy(True, False).
          Dim orderByXml As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)
          If orderByXml IsNot Nothing AndAlso orderByXml.Trim <> "" Then
              Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByXml)
          Else
              Me.CurrentSortOrder = New OrderBy(True, False)
          End If

          ' Under infinite pagination the page index is not restored from view state; the mobile
          ' variant restarts at page 0 unless the request comes from the inner frame.
          Dim sourceTextBox As String = ""
          ' The text of the pager's _Summary box selects the mode; without that box the text stays
          ' empty and the page index is restored normally.
          Dim paginationControl As Control = FindControl("Pagination")
          If (paginationControl IsNot Nothing) AndAlso paginationControl.FindControl("_Summary") IsNot Nothing Then
              sourceTextBox = DirectCast(paginationControl.FindControl("_Summary"), System.Web.UI.WebControls.TextBox).Text
          End If
          ' Example: "Infinite Pagination" skips restoring the index; "Infinite Pagination Mobile"
          ' without "InfiIframe" in the query string resets it to 0; any other text restores the
          ' saved index.
          If Not sourceTextBox.Equals("Infinite Pagination") Then
              If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso sourceTextBox.Equals("Infinite Pagination Mobile") Then
                  ViewState("Page_Index") = 0
              End If
              ' SaveViewState stores an Integer, which CType turns into the string that CInt then
              ' parses.
              Dim pageIndexValue As String = CType(ViewState("Page_Index"), String)
              If pageIndexValue IsNot Nothing Then
                  Me.PageIndex = CInt(pageIndexValue)
              End If
          End If

          ' The page size is restored in every pagination mode.
          Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)
          If pageSizeValue IsNot Nothing Then
              Me.PageSize = CInt(pageSizeValue)
          End If
        End Sub

        ''' <summary>
        ''' The values are written before the base call, so they are part of the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
          If Me.CurrentSortOrder IsNot Nothing Then
              ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
          End If
          ViewState("Page_Index") = Me.PageIndex
          ViewState("Page_Size") = Me.PageSize
          Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetNewButton()
          Try
              ' Returning false stops the image button from submitting, so the popup opens on the
              ' client; if the script cannot be built, the exception is swallowed and the button
              ' keeps its normal postback.
              Me.NewButton.Attributes("onClick") = Me.NewButtonScript() + "return false;"
          Catch ex As Exception
          End Try
        End Sub

        ''' <summary>
        ''' This server path builds the same script as SetNewButton and registers it as startup
        ''' script; on failure it rolls back, flags the page error (which also blocks the PreRender
        ''' reload), and shows an alert.
        ''' </summary>
        Public Overridable Sub NewButton_Click(sender As Object, args As ImageClickEventArgs)
          Dim jsCode As String
          Try
              DbUtils.StartTransaction
              jsCode = Me.NewButtonScript()
          Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              Me.Page.ErrorOnPage = True
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              Return
          Finally
              DbUtils.EndTransaction
          End Try
          ' The search is kept in the session while the add page is open.
          Page.ShouldSaveControlsToSession = True
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", jsCode, True)
        End Sub

        ''' <summary>
        ''' Opens the Add page in a popup that posts back through the postback tracker.
        ''' </summary>
        Protected Overridable Function NewButtonScript() As String
          Dim url As String = "../EmploymentHistory/Add-EmploymentHistory.aspx?TabVisible=False&SaveAndNewVisible=False"
          ' The URL first has its expressions evaluated by this control's ModifyRedirectUrl, then
          ' by the page's.
          url = ModifyRedirectUrl(url, "", True)
          url = Page.ModifyRedirectUrl(url, "", True)
          ' The tracker must exist in this control's tree, since ClientID is read from the lookup
          ' result directly; its client ID is used both as the encrypted Target and in the script.
          Dim tracker As String = MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControl_PostbackTracker").ClientID
          url = url & "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(tracker, True)
          Return "initializePopupPage2(document.getElementById('" & tracker & "'), '" & url & "', true, event);"
        End Function

        ''' <summary>
        ''' Only a flag is set here; Control_PreRender rebuilds the filter from the current
        ''' SearchText.
        ''' </summary>
        Public Overridable Sub SearchButton_Click(sender As Object, args As ImageClickEventArgs)
          Me.DataChanged = True
        End Sub

        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Me.PageIndex = 0
          Me.DataChanged = True
        End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' No index is set here; LoadData computes the last index from the record count.
          Me.DisplayLastPage = True
          Me.DataChanged = True
        End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' There is no upper bound check; if the new index is past the end, LoadData gets an
          ' empty page and switches to last-page mode.
          Me.PageIndex = Me.PageIndex + 1
          Me.DataChanged = True
        End Sub

        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
          Try
              Me.DataChanged = True
              ' Example: a page number text of "3" gives PageIndex 2; text that is not a number
              ' throws, and the error flag then blocks the reload even though DataChanged was set.
              Me.PageSize = Me.Pagination.GetCurrentPageSize()
              Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
          Catch ex As Exception
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          End Try
        End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          ' On the first page the click does nothing and no reload is flagged.
          If Me.PageIndex > 0 Then
              Me.PageIndex = Me.PageIndex - 1
              Me.DataChanged = True
          End If
        End Sub

        Public Property TotalRecords As Integer
          Get
              ' The count is taken once with the current search filter and cached until the setter
              ' is called.
              If Me._TotalRecords < 0 Then
                  Me._TotalRecords = EmploymentHistoryTable.GetRecordCount(Nothing, CreateWhereClause())
              End If
              Return Me._TotalRecords
          End Get
          Set(ByVal value As Integer)
              If Me.PageSize > 0 Then
                  ' Integer division by / gives a Double in Visual Basic, so 23 / 10 = 2.3 rounds
                  ' up to 3 pages; with a PageSize of 0 or less only the count is stored.
                  Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
              End If
              Me._TotalRecords = value
          End Set
        End Property

        Public Property TotalPages As Integer
          Get
              If Me._TotalPages < 0 Then
                  ' Reading TotalRecords here may run the count query, and assigning through the
                  ' property stores the result in _TotalPages.
                  Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
              End If
              Return Me._TotalPages
          End Get
          Set(ByVal value As Integer)
              Me._TotalPages = value
          End Set
        End Property

        Public Property DisplayLastPage As Boolean

        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy

        ''' <summary>
        ''' This property gives a typed view of the base _DataSource field that LoadData, DataBind
        ''' and the pager share.
        ''' </summary>
        Public Shadows Property DataSource() As EmploymentHistoryRecord()
          Get
              Return DirectCast(MyBase._DataSource, EmploymentHistoryRecord())
          End Get
          Set(ByVal value As EmploymentHistoryRecord())
              Me._DataSource = value
          End Set
        End Property

        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
          Get
              ' Each read searches the control tree again and returns Nothing if no NewButton is
              ' found.
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property

        Public ReadOnly Property Pagination() As IInfinitePagination
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IInfinitePagination)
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

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
          ' Expressions in the URL are evaluated against this control, with encryption controlled
          ' by bEncrypt.
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
          Get
              ' The hosting page must derive from BaseApplicationPage, or the DirectCast throws.
              Return DirectCast(MyBase.Page, BaseApplicationPage)
          End Get
        End Property

End Class

End Namespace
