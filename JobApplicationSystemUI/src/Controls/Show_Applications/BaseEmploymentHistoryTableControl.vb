#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Show_Applications

''' <summary>
''' The employment history of the application shown on the page: the rows whose ApplicantID is the
''' ID of ApplicationsRecordControl, a page at a time, and the New button that opens the Add page
''' for that application. ApplicationsRecordControl loads it through the page's SetControl, resets
''' it on a page refresh and saves it after its own record.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl

#Region "Section 1: Load, bind and save."

    ''' <summary>
    ''' Runs before view state is restored. On a first request, this session state is all there is;
    ''' on a postback, LoadViewState runs next and overrides order, page index and page size with
    ''' the values saved in ViewState. Page size defaults to 10 and page index to 0 when nothing was
    ''' saved.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        ' A sort saved to session wins; otherwise the table's default order is used.
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    ''' <summary>
    ''' Handlers added in code do not survive a postback, so they are attached on every Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Each Pagination1 access repeats a recursive search for the control by ID. The click
        ' handlers only change page state and raise DataChanged, and the rows are reloaded later
        ' in PreRender.
        AddHandler Me.Pagination1.FirstPage.Click, AddressOf Me.Pagination1_FirstPage_Click
        AddHandler Me.Pagination1.LastPage.Click, AddressOf Me.Pagination1_LastPage_Click
        AddHandler Me.Pagination1.NextPage.Click, AddressOf Me.Pagination1_NextPage_Click
        AddHandler Me.Pagination1.PageSizeButton.Click, AddressOf Me.Pagination1_PageSizeButton_Click
        AddHandler Me.Pagination1.PreviousPage.Click, AddressOf Me.Pagination1_PreviousPage_Click

        AddHandler Me.NewButton1.Click, AddressOf NewButton1_Click
    End Sub

    ''' <summary>
    ''' Fills DataSource with one page of rows. It uses the clause from CreateWhereClause, the order
    ''' from CreateOrderBy, and the current PageIndex and PageSize, resolving a last-page request
    ''' into a real index first.
    ''' </summary>
    Public Overridable Sub LoadData()
        Try
            Dim wc As WhereClause = Me.CreateWhereClause()
            ' Without a stored parent application there is nothing to list.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                Me.DataSource = New EmploymentHistoryRecord() {}
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return
            End If

            ' The last page index is ceiling(records / size) - 1. For example, 23 rows at size 10
            ' gives ceiling(2.3) - 1 = 2. With 0 rows it gives -1, which the next line clamps to
            ' 0.
            If Me.DisplayLastPage Then
                ' A count already cached in _TotalRecords is reused; only the -1 "unknown" value
                ' triggers a count query.
                Dim recordCount As Integer = If(Me._TotalRecords < 0, EmploymentHistoryTable.GetRecordCount(Nothing, wc), Me._TotalRecords)
                Me.PageIndex = CType(Math.Ceiling(CType(recordCount, Double) / CType(Me.PageSize, Double)), Integer) - 1
            End If
            If Me.PageIndex < 0 Then Me.PageIndex = 0
            If Me.PageSize < 1 Then Me.PageSize = 1

            Me.DataSource = EmploymentHistoryTable.GetRecords(Nothing, wc, Me.CreateOrderBy(), Me.PageIndex, Me.PageSize)

            ' A page past the end (rows deleted since) shows the last page instead.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                ' This recursion runs at most once, because on the second call DisplayLastPage is
                ' True and the condition fails. For example, with 3 pages and PageIndex 5, the
                ' empty result leads to a reload at index 2.
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If
        Catch ex As Exception
            ' The rethrown exception carries both messages and the original inner exception.
            ' PreRender catches it and shows the text in an alert.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then msg &= " InnerException: " & ex.InnerException.Message
            Throw New Exception(msg, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the pager, the repeater and each row, then refreshes the New button script. Session
    ''' copies of the sort and page state are cleared here because from now on ViewState holds them.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        Me.ClearControlsFromSession()

        ' DataSource is still Nothing when LoadData has not run in this request, so nothing below
        ' is bound.
        If Me.DataSource Is Nothing Then
            Return
        End If
        Me.BindPaginationControls()

        Dim repeater As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), Repeater)
        If repeater Is Nothing Then
            Return
        End If
        repeater.DataSource = Me.DataSource
        repeater.DataBind()

        Dim index As Integer = 0
        For Each repItem As RepeaterItem In repeater.Items
            Dim row As EmploymentHistoryTableControlRow = CType(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
            ' Rows are paired with records by position, so this relies on repeater.Items being in
            ' the same order as DataSource and on each item containing a row control.
            row.DataSource = Me.DataSource(index)
            row.DataBind()
            index += 1
        Next

        Me.SetNewButton1()
    End Sub

    ''' <summary>
    ''' Back to the first page in the saved or default order; the page size is kept.
    ''' </summary>
    Public Overridable Sub ResetControl()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        ' Nothing is reloaded here. PreRender reloads only on a page refresh or when DataChanged
        ' or ResetData is set.
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' Shows the 1-based current page, or "0" when the page has no rows, and enables the navigation
    ''' buttons from PageIndex and _TotalPages.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination1.CurrentPage.Text = "0"
        End If
        Me.Pagination1.PageSize.Text = Me.PageSize.ToString()

        Me.Pagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
        Me.Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        ' Below 0 the number of pages is unknown, so Last and Next stay enabled.
        Dim onLastPage As Boolean = Me._TotalPages >= 0 AndAlso (Me._TotalPages = 0 OrElse Me.PageIndex = Me.TotalPages - 1)
        Me.Pagination1.LastPage.Enabled = Not onLastPage
        Me.Pagination1.NextPage.Enabled = Not onLastPage
    End Sub

    ''' <summary>
    ''' Saves each visible row (the rows link themselves to the parent application) and reloads.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Hidden rows are skipped and are not saved.
        For Each recCtl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            If recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next
        ' These flags make PreRender reload and rebind the table after the save.
        Me.DataChanged = True
        Me.ResetData = True
        ' Every row, visible or not, is marked as no longer new.
        For Each recCtl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next
    End Sub

    ''' <summary>
    ''' The order comes only from CurrentSortOrder, which Init, ResetControl and LoadViewState set.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        Return Me.CurrentSortOrder
    End Function

    Public Overridable Function CreateWhereClause() As WhereClause
        ' The inner filter on the table instance is cleared before this request's clause is built.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        ' The parent is found by ID anywhere on the page, not only among this control's ancestors.
        Dim parent As ApplicationsRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "ApplicationsRecordControl"), ApplicationsRecordControl)

        ' Rows are listed only for a stored application with an ID.
        If Not IsNothing(parent) AndAlso Not IsNothing(parent.GetRecord()) AndAlso _
           parent.GetRecord.IsCreated AndAlso Not IsNothing(parent.GetRecord.ID0) Then
            wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, parent.GetRecord().ID0.ToString())
        Else
            ' LoadData checks RunQuery and shows an empty list without querying.
            wc.RunQuery = False
        End If
        Return wc
    End Function

    ''' <summary>
    ''' Reloads and rebinds only when no error was flagged and something asks for fresh data, all
    ''' inside one transaction. Failures become a browser alert instead of an exception, and the
    ''' transaction is ended in every case.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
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
    ''' Stores page index and page size so that Init can restore them if the control is rebuilt from
    ''' session. These entries are removed again at the next DataBind.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    End Sub

    ''' <summary>
    ''' Called from DataBind, so session state lasts only from a save until the next bind.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' An empty or missing order falls back to the default OrderBy(True, False), the same
        ' default that Init and ResetControl use.
        Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        ' SaveViewState stores integers here, and CStr turns them back into text before CInt. A
        ' missing entry keeps the value Init restored.
        Dim pageIndexValue As String = CStr(ViewState("Page_Index"))
        If pageIndexValue IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexValue)
        End If
        Dim pageSizeValue As String = CStr(ViewState("Page_Size"))
        If pageSizeValue IsNot Nothing Then
            Me.PageSize = CInt(pageSizeValue)
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
            ' These values are written before MyBase.SaveViewState so that they are part of the
            ' state it returns.
            ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Section 2: Buttons."

    ''' <summary>
    ''' The New button opens the Add page of this application's employment history in a popup, which
    ''' posts back through the postback tracker when it is done.
    ''' </summary>
    Public Overridable Sub SetNewButton1()
        Try
            ' The trailing "return false;" stops the browser from posting back, so the popup opens
            ' on the client. If building the script fails, the exception is swallowed and the
            ' button keeps its previous onClick.
            Me.NewButton1.Attributes("onClick") = Me.NewButton1Script() & "return false;"
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The server-side path for a click that does post back. It builds the same popup script inside
    ''' a transaction and registers it to run when the response loads. On failure it rolls back,
    ''' flags ErrorOnPage (which suppresses PreRender's reload) and alerts.
    ''' </summary>
    Public Overridable Sub NewButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim script As String
        Try
            DbUtils.StartTransaction
            script = Me.NewButton1Script()
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Return
        Finally
            DbUtils.EndTransaction
        End Try
        ' Asks the page to keep control state in session while the popup is open.
        Me.Page.ShouldSaveControlsToSession = True
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton1_Click", script, True)
    End Sub

    Protected Overridable Function NewButton1Script() As String
        ' The {ApplicationsRecordControl:FV:ID} placeholder is replaced with the parent record's
        ' ID when the URL is evaluated below.
        Dim qs As String = "../EmploymentHistory/Add-EmploymentHistory.aspx?ApplicantID={ApplicationsRecordControl:FV:ID}&TabVisible=False&SaveAndNewVisible=False"
        ' Both passes go through the page's EvaluateExpressions: first with this control as the
        ' context, then through the page's own override.
        qs = ModifyRedirectUrl(qs, "", True)
        qs = Page.ModifyRedirectUrl(qs, "", True)
        ' The popup targets the postback tracker by client ID, and both the redirect style and the
        ' target are encrypted into the query string.
        Dim tracker As String = MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControl_PostbackTracker").ClientID
        qs &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(tracker, True)
        Return "initializePopupPage2(document.getElementById('" & tracker & "'), '" & qs & "', true, event);"
    End Function

    Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Me.PageIndex = 0
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The actual index is computed in LoadData from the record count.
        Me.DisplayLastPage = True
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' No upper bound is checked here. When the index passes the end, LoadData's empty-page
        ' fallback shows the last page.
        Me.PageIndex = Me.PageIndex + 1
        Me.DataChanged = True
    End Sub

    Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try
            Me.DataChanged = True
            Me.PageSize = Me.Pagination1.GetCurrentPageSize()
            ' Converts the typed 1-based page number to a 0-based index. Non-numeric text throws
            ' into the catch, where ErrorOnPage stops the reload even though DataChanged was
            ' already set.
            Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' On the first page, nothing changes and no reload is requested.
        If Me.PageIndex > 0 Then
            Me.PageIndex = Me.PageIndex - 1
            Me.DataChanged = True
        End If
    End Sub

#End Region

#Region "Section 3: Properties."

    Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
        Dim recList As New List(Of EmploymentHistoryTableControlRow)
        ' Rows are collected by ID from anywhere under this control, in the order the recursive
        ' search returns them.
        For Each recCtrl As System.Web.UI.Control In MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
            recList.Add(CType(recCtrl, EmploymentHistoryTableControlRow))
        Next
        Return recList.ToArray()
    End Function

    ''' <summary>
    ''' The table has no selected row: its URLs name only page-level controls, which the page
    ''' evaluates.
    ''' </summary>
    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' Counts lazily and caches the result in _TotalRecords. The setter also derives TotalPages: 23
    ''' records at page size 10 gives ceiling(2.3) = 3, because VB's / divides as Double.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = EmploymentHistoryTable.GetRecordCount(Nothing, CreateWhereClause())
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
    ''' -1 means "not counted yet". LoadData sets it to 0 when no query runs.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    Public Property TotalPages() As Integer
        Get
            If Me._TotalPages < 0 Then
                ' Assigning through the property stores the result in _TotalPages, so the count
                ' runs once per request. For example, 0 records gives 0 pages.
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
    ''' Set by the Last button and by LoadData's empty-page fallback, and turned into a PageIndex in
    ''' LoadData.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean

    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy

    ''' <summary>
    ''' Gives a typed view of the base class's _DataSource as an array of employment history
    ''' records.
    ''' </summary>
    Public Shadows Property DataSource() As EmploymentHistoryRecord()
        Get
            Return CType(Me._DataSource, EmploymentHistoryRecord())
        End Get
        Set(ByVal value As EmploymentHistoryRecord())
            Me._DataSource = value
        End Set
    End Property

    Public ReadOnly Property NewButton1() As System.Web.UI.WebControls.ImageButton
        Get
            ' Looked up by ID on every access. It returns Nothing if no control with that ID
            ' exists.
            Return CType(MiscUtils.FindControlRecursively(Me, "NewButton1"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property Pagination1() As IPaginationModern
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
        End Get
    End Property

    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            ' The cast throws if the control is placed on a page that is not a
            ' BaseApplicationPage.
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

End Namespace
