#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Text
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Xml.Serialization
Imports System.Net.Mail
Imports System.ComponentModel
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Collections
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Web.UI
Imports BaseClasses.Graphing
Imports System.web.services
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business

#End Region

''' <summary>
''' Sign-in page for small devices, built around a per-request SignInState. On first load and on
''' some postbacks, LoadData_Base builds that state through CookieInit. CookieInit reads the
''' encrypted user-name and password cookies and the remember flags, fills the form, and can sign in
''' at once when the auto-login cookie allows it. The OK button and auto-login both reach
''' Login_Base, which hands the credentials to the page's security object. On success it raises
''' LoginSucceeded, which writes the remember cookies. On failure ProcessLoginFailed raises
''' LoginFailed, abandons the session and redirects back with a message. The checkbox handlers, the
''' PreRender pass and the Unload handler keep the form, the state and the cookies in step, while
''' SuccessURL and SuccessURLParam survive postbacks in view state.
''' </summary>
Public Class SignInMobile
    Inherits BaseApplicationPage

    ''' <summary>
    ''' Cookie-derived sign-in state for the current request only. LoadData_Base replaces it, and
    ''' every other handler creates an empty one when it is Nothing, so it does not carry values
    ''' from one postback to the next.
    ''' </summary>
    Private currentSignInState As SignInState

    Public WithEvents AutomaticallySignIn As System.Web.UI.WebControls.CheckBox
    Public WithEvents AutomaticallySignInLabel As System.Web.UI.WebControls.Label
    Public WithEvents DialogTitle As System.Web.UI.WebControls.Literal
    Public WithEvents EmailLinkButton As System.Web.UI.WebControls.LinkButton
    Public WithEvents LoginMessage As System.Web.UI.WebControls.Label
    Public WithEvents MenuButton As ThemeButtonMobile
    Public WithEvents OKButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
    Public WithEvents Password As System.Web.UI.WebControls.TextBox
    Public WithEvents PasswordLabel As System.Web.UI.WebControls.Label
    Public WithEvents PasswordMessage As System.Web.UI.WebControls.Label
    Public WithEvents RememberPassword As System.Web.UI.WebControls.CheckBox
    Public WithEvents RememberPasswordLabel As System.Web.UI.WebControls.Label
    Public WithEvents RememberUserName As System.Web.UI.WebControls.CheckBox
    Public WithEvents RememberUserNameLabel As System.Web.UI.WebControls.Label
    Public WithEvents UserName As System.Web.UI.WebControls.TextBox
    Public WithEvents UserNameLabel As System.Web.UI.WebControls.Label
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    ''' <summary>
    ''' Bound in the constructor to the five-argument EvaluateFormula, so callers holding the
    ''' delegate evaluate formulas with this page as the calling control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

    Private Const INVALID_USER_INFO As Integer = -2147467259

    ''' <summary>
    ''' Backing fields for SuccessURL and SuccessURLParam, saved to and restored from view state by
    ''' the _Base view-state methods.
    ''' </summary>
    Protected _successURL As String
    Protected _successURLParm As String

    ''' <summary>
    ''' Binds the formula delegate before any page event runs, so it is usable from Init onward.
    ''' </summary>
    Public Sub New()
        EvaluateFormulaDelegate = AddressOf EvaluateFormula
    End Sub

    Public Sub SetPageFocus()
        Me.SetFocusOnLoad()
    End Sub
    ''' <summary>
    ''' Called from Page_Load only on the first load or when the postback target is
    ''' ChildWindowPostBack or isd_geo_location.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on Init. Control handlers must be attached this early so the checkbox and button events
    ''' raised on postback find a listener.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        SaveControlsToSession_Base()
    End Sub
    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base()
    End Sub

    ''' <summary>
    ''' Routes through LoadViewState_Base, which restores the success URL fields after the base
    ''' state is loaded.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        LoadViewState_Base(savedState)
    End Sub

    ''' <summary>
    ''' Routes through SaveViewState_Base, which puts the success URL fields into view state before
    ''' the base saves it.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        Return SaveViewState_Base()
    End Function

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub
    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    ''' <summary>
    ''' Any exception from PreInit_Base, which selects the language, is discarded, so the page
    ''' carries on with whatever language is already set.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only whether redirectUrl is empty matters. Empty or Nothing signs in with a redirect on
    ''' success, and any other value signs in without one.
    ''' </summary>
    Public Sub Login(ByVal redirectUrl As String)
        Login_Base(redirectUrl)
    End Sub
    ''' <summary>
    ''' When bRedirectOnSuccess is True, a successful sign-in ends with RedirectOnSuccess.
    ''' </summary>
    Public Sub Login(ByVal bRedirectOnSuccess As Boolean)
        Login_Base(bRedirectOnSuccess)
    End Sub

    Protected Sub SetCookie()
        SetCookie_Base()
    End Sub

    Protected Sub ResetAutoLogin()
        ResetAutoLogin_Base()
    End Sub
    Protected Sub StoreCookieOnClose()
        StoreCookieOnClose_Base()
    End Sub
    Protected Sub CheckBoxAutoLogin_CheckedChanged()
        CheckBoxAutoLogin_CheckedChanged_Base()
    End Sub
    Protected Sub CheckBoxPass_CheckedChanged()
        CheckBoxPass_CheckedChanged_Base()
    End Sub
    Protected Sub CheckBoxUN_CheckedChanged()
        CheckBoxUN_CheckedChanged_Base()
    End Sub
    Protected Sub SignIn_PreRender()
        SignIn_PreRender_Base()
    End Sub

    ''' <summary>
    ''' Raises LoginFailed, then redirects to a sign-in page, so control does not return normally to
    ''' the caller.
    ''' </summary>
    Protected Sub ProcessLoginFailed(ByVal message As String, ByVal loginUserName As String)
        ProcessLoginFailed_Base(message, loginUserName)
    End Sub
    Protected Sub RedirectOnSuccess()
        RedirectOnSuccess_Base()
    End Sub

    ''' <summary>
    ''' Shared page method callable from client script. It has no page instance, so it works only
    ''' from its arguments and static settings.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Shared page method returning popup data whose value is an image tag rather than field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Runs the base PreRender first and then Base_RegisterPostback, whose body is empty.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()

    End Sub

    Public Sub OKButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        OKButton_Click_Base(sender, args)
    End Sub
    Public Sub EmailLinkButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        EmailLinkButton_Click_Base(sender, args)
    End Sub
    Public Sub MenuButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        MenuButton_Click_Base(sender, args)
    End Sub

    Public Sub SetOKButton()
        SetOKButton_Base()
    End Sub
    Public Sub SetEmailLinkButton()
        SetEmailLinkButton_Base()
    End Sub
    Public Sub SetMenuButton()
        SetMenuButton_Base()
    End Sub

    ''' <summary>
    ''' Init-time setup: wires the control handlers, clears saved control values and injects a
    ''' frame-detection script into the page header.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)

        ' Copies the page's encoding type onto the form only when one is set, leaving the form
        ' default otherwise.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        ' 
        ' Register the event handlers.
        ' 
        AddHandler RememberUserName.CheckedChanged, AddressOf RememberUserName_CheckedChanged
        AddHandler RememberPassword.CheckedChanged, AddressOf RememberPassword_CheckedChanged
        AddHandler AutomaticallySignIn.CheckedChanged, AddressOf AutomaticallySignIn_CheckedChanged
        AddHandler OKButton.Click, AddressOf OKButton_Click
        AddHandler EmailLinkButton.Click, AddressOf EmailLinkButton_Click
        AddHandler MenuButton.Button.Click, AddressOf MenuButton_Click

        ' Saved control values are cleared from the session on every Init, before any data is
        ' loaded.
        Me.ClearControlsFromSession()
        ' Seeds the session geo-location value with an XML document carrying an error code, so
        ' readers of that key see location as disabled.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim itemScript As New HtmlControls.HtmlGenericControl("script")
        itemScript.Attributes.Add("type", "text/javascript")
        ' Client script: if the page is framed and the frame id contains Infiniteframe, bolea
        ' stays "False" and window.alert becomes a no-op. Unframed pages and other frames keep
        ' normal alerts.
        itemScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        ' The fixed ID lets Page_Load find this script and remove it again.
        itemScript.ID = "InfiScript"
        Page.Header.Controls.Add(itemScript)

    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Server-side search for a control with the id Infiniteframe. When there is none, the
        ' script added during Init is taken back out of the header.
        Dim infiFrame As Control = Me.FindControlRecursively("Infiniteframe")
        If infiFrame Is Nothing Then
            Dim infiScript As Control = Me.FindControlRecursively("InfiScript")
            Page.Header.Controls.Remove(infiScript)
        End If
        ' The summary header is set only on first load, and view state keeps it on later
        ' postbacks.
        If (Not Me.IsPostBack) Then
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Same condition LoadData_Base uses for its transaction. Other postbacks, such as checkbox
        ' or button clicks, skip loading and rely on view state.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            Me.LoadData()
        End If

        Me.Page.Title = Me.ExpandResourceValue("{Title:SignIn}")
        If (Not Me.IsPostBack) Then
            ' The startup call to openPopupPage with the literal QPageSize is registered only on
            ' the first load.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "PopupScript", "openPopupPage('" & "QPageSize" & "');", True)
        End If
    End Sub

    ''' <summary>
    ''' Returns popup data for one field. The record id is URL-decoded first. When security is
    ''' enabled, a user status of empty string throws UnauthorizedAccessException before any data is
    ''' read.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim recId As String = recordID

        If Not IsNothing(recId) Then
            recId = System.Web.HttpUtility.UrlDecode(recId)
        End If

        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim value As String = Utils.MiscUtils.GetFieldData(tableName, recId, columnName)
        ' The field value is HTML-encoded so the popup shows it as text rather than markup.
        value = Utils.NetUtils.EncodeStringForHtmlDisplay(value)
        ' Element order is title, close text, value, persist, width, height, scrollbar. Width
        ' comes before height here, although the parameters list height first.
        Return New Object() {title, closeBtnText, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Builds an img tag whose alt text is the attribute-encoded title.
        Dim value As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src ="""
        ' The whole URL is attribute-encoded, so its ampersands become &amp;. For table T, column
        ' C and record 5, src reads
        ' ../Shared/ExportFieldValue.aspx?Table=T&amp;Field=C&amp;Record=5.
        value += System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName _
                    & ("&Field=" & (columnName + ("&Record=" & recordID)))) & """/>"
        ' Same layout as GetRecordFieldValue_Base plus a trailing Nothing, making eight elements
        ' instead of seven.
        Return New Object() {title, closeBtnText, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Sub SetControl_Base(ByVal control As String)
    End Sub

    Public Sub SaveData_Base()
    End Sub

    Protected Sub SaveControlsToSession_Base()
        MyBase.SaveControlsToSession()

    End Sub
    Protected Sub ClearControlsFromSession_Base()
        MyBase.ClearControlsFromSession()

    End Sub

    Protected Sub LoadViewState_Base(ByVal savedState As Object)
        ' The base state must load first so that ViewState holds the saved keys. A missing key
        ' casts to Nothing.
        MyBase.LoadViewState(savedState)
        Me.SuccessURL = CType(Me.ViewState("SuccessURL"), String)
        Me.SuccessURLParam = CType(Me.ViewState("SuccessURLParam"), String)
    End Sub
    Protected Function SaveViewState_Base() As Object
        ' Written before MyBase.SaveViewState so the values are part of the state it returns.
        Me.ViewState("SuccessURL") = Me.SuccessURL
        Me.ViewState("SuccessURLParam") = Me.SuccessURLParam

        Return MyBase.SaveViewState()
    End Function

    Public Sub PreInit_Base()
        ' Runs in PreInit so the language is chosen before controls and resources are built.
        GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)
        ' The RedirectStyle URL parameter is read in decrypted form. Only the exact value Popup
        ' adds the popup-header startup script.
        If DirectCast(Me.Page(), BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Sub LoadData_Base()

        Try
            ' A fresh state each load discards anything a previous request built.
            Me.currentSignInState = New SignInState()
            ' CookieInit may call Login(True), which can redirect or end the request before
            ' DataBind runs.
            Me.CookieInit()

            ' Starts a transaction only under the Page_Load condition. The Finally block tests the
            ' same condition, so every start is paired with an end even when an exception occurs.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                DbUtils.StartTransaction()
            End If
            ' DataBind runs OnDataBinding, which sets UserName from the query string. That
            ' overwrites the remembered name CookieInit just placed, and SignIn_PreRender_Base
            ' puts it back from the state.
            Me.DataBind()
            ' The three Set*Button hooks run after binding and are empty here.
            Me.SetOKButton()
            Me.SetEmailLinkButton()
            Me.SetMenuButton()
        Catch ex As Exception
            ' Load errors are shown to the user as a client alert instead of propagating.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                DbUtils.EndTransaction()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Copies the supplied variables into a new FormulaEvaluator, evaluates with this page as the
    ''' calling control and the given record as data source, then formats the result.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Dim evaluator As New FormulaEvaluator()
        Dim result As Object
        If (Not variables Is Nothing) Then
            Dim enumer As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While enumer.MoveNext
                evaluator.Variables.Add(enumer.Current.Key, enumer.Current.Value)
            Loop
        End If

        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate
        result = evaluator.Evaluate(formula)

        ' A formula that evaluates to Nothing renders as an empty string and is never formatted.
        If (result Is Nothing) Then
            Return ""
        End If

        ' A format is applied only when the formula does not format itself. With format C, =Price
        ' goes through BaseFormulaUtils.Format, while a formula containing Format( returns
        ' result.ToString(). An empty formula with a format is still formatted.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtils.Format(result, format)
            End If
        End If

        Return result.ToString()
    End Function

    ''' <summary>
    ''' Convenience overloads. Each forwards to the five-argument form with Nothing for omitted
    ''' values and includeDS True unless given.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Empty hooks called from LoadData_Base after binding, left for button-specific setup.
    ''' </summary>
    Public Sub SetOKButton_Base()
    End Sub

    Public Sub SetEmailLinkButton_Base()
    End Sub

    Public Sub SetMenuButton_Base()
    End Sub

    Public Sub OKButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

        Try
            ' An empty URL maps to Login_Base(True), so a successful sign-in redirects away from
            ' this page.
            Login("")


        Catch exOKButtonClick As Exception

            ' Cancel the commit
            Me.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", exOKButtonClick.Message)

        Finally

        End Try
    End Sub

    Public Sub EmailLinkButton_Click_Base(ByVal sender As Object, ByVal args As System.EventArgs)

        ' Builds the forgot-user URL from settings and appends the typed user name with ? or &.
        ' For Forgot.aspx and "a b" it becomes Forgot.aspx?Username=a+b.
        Dim dest As String = BaseClasses.Configuration.ApplicationSettings.Current.MobileForgotUserPageUrl
        If Not String.IsNullOrEmpty(UserName.Text) Then
            If dest.Contains("?") Then
                dest += "&Username=" + Page.Server.UrlEncode(UserName.Text)
            Else
                dest += "?Username=" + Page.Server.UrlEncode(UserName.Text)
            End If
        End If

        Dim success As Boolean = True
        Dim msg As String = ""

        Try
            Utils.DbUtils.StartTransaction()
            ' The URL passes through ModifyRedirectUrl inside a transaction. A failure rolls back,
            ' flags the page in error and alerts.
            dest = Me.ModifyRedirectUrl(dest, "", True)
        Catch exOKButtonClick As Exception
            Me.RollBackTransaction(sender)
            success = False

            ' Cancel the commit
            Me.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", exOKButtonClick.Message)

        Finally
            Utils.DbUtils.EndTransaction()
        End Try

        ' Control values are saved to the session before leaving so they can be restored later.
        If success Then
            Me.ShouldSaveControlsToSession = True
            Me.Response.Redirect(dest)
        ElseIf Not msg Is Nothing AndAlso Not success Then
            Me.ShouldSaveControlsToSession = True
            Me.CloseWindow(True)
        End If
    End Sub

    Public Sub MenuButton_Click_Base(ByVal sender As Object, ByVal args As System.EventArgs)

        ' Target is the mobile start page. A non-empty RedirectStyle request value is passed along
        ' unencoded.
        Dim dest As String = "../Menu Panels/StartMobile.aspx"
        If Page.Request("RedirectStyle") <> "" Then
            dest += "?RedirectStyle=" + Page.Request("RedirectStyle")
        End If

        Dim success As Boolean = True
        Dim msg As String = ""
        Try
            Utils.DbUtils.StartTransaction()
            dest = Me.ModifyRedirectUrl(dest, "", True)

        Catch exOKButtonClick As Exception
            Me.RollBackTransaction(sender)
            success = False

            ' Cancel the commit
            Me.ErrorOnPage = True

            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", exOKButtonClick.Message)

        Finally
            Utils.DbUtils.EndTransaction()
        End Try

        ' Redirects only on success. After a failure the page re-renders with the alert.
        If success Then
            Me.ShouldSaveControlsToSession = True
            Me.Response.Redirect(dest)
        End If
    End Sub

    ''' <summary>
    ''' A successful sign-in writes or clears the remember cookies from the current state and the
    ''' form.
    ''' </summary>
    Private Sub LoginSucceededHandler(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LoginSucceeded
        Me.SetCookie()
    End Sub
    ''' <summary>
    ''' A failed sign-in turns auto-login off and clears cookies that are not marked to be
    ''' remembered.
    ''' </summary>
    Private Sub LoginFailedHandler(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LoginFailed

        Me.ResetAutoLogin()
    End Sub
    ''' <summary>
    ''' Runs on every Unload, so the remember choices are written back to cookies at the end of each
    ''' request.
    ''' </summary>
    Private Sub OnCloseWindow(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Unload
        Me.StoreCookieOnClose()
    End Sub
    ''' <summary>
    ''' Second PreRender handler. It re-syncs the form with currentSignInState after all postback
    ''' events have run.
    ''' </summary>
    Private Sub SignIn_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Me.SignIn_PreRender()
    End Sub
    Private Sub RememberUserName_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.CheckBoxUN_CheckedChanged()
    End Sub
    Private Sub RememberPassword_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.CheckBoxPass_CheckedChanged()
    End Sub
    Private Sub AutomaticallySignIn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.CheckBoxAutoLogin_CheckedChanged()
    End Sub

    ''' <summary>
    ''' Loads the remembered sign-in data from cookies into currentSignInState and the form, applies
    ''' the visibility settings for each checkbox, and may start an automatic sign-in.
    ''' </summary>
    Private Sub CookieInit()

        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If

        Me.UserName.TabIndex = 1
        Me.Password.TabIndex = 2
        ' The remember checkboxes post back immediately so their handlers can update the state and
        ' cookies. AutomaticallySignIn gets no AutoPostBack here.
        Me.RememberUserName.TabIndex = 3
        Me.RememberUserName.AutoPostBack = True
        Me.RememberPassword.TabIndex = 4
        Me.RememberPassword.AutoPostBack = True
        Me.AutomaticallySignIn.TabIndex = 5
        Dim oCrypto As New BaseClasses.Utils.Crypto()
        Dim EncryptKey As String = BaseClasses.Configuration.ApplicationSettings.Current.CookieEncryptionKey

        'Fetch the User Name cookie value, Decrypt it and save it in Session

        currentSignInState.IsCancelled = False

        ' The raw cookie value is kept in OriginalUserName before decryption. A missing or blank
        ' cookie leaves the name as an empty string.
        currentSignInState.UserName = NetUtils.GetCookie(NetUtils.CookieUserName)

        currentSignInState.OriginalUserName = currentSignInState.UserName

        If (Not (currentSignInState.UserName Is Nothing)) AndAlso currentSignInState.UserName.Trim <> "" Then
            currentSignInState.UserName = oCrypto.Decrypt(currentSignInState.UserName, EncryptKey, System.Text.Encoding.Unicode, False)
        Else
            currentSignInState.UserName = ""
        End If
        'Fetch the Password cookie value, Decrypt it and save it in Session

        currentSignInState.Password = NetUtils.GetCookie(NetUtils.CookiePassword)

        ' The password cookie follows the same rule: the raw value is kept, and a missing or blank
        ' cookie gives an empty string.
        currentSignInState.OriginalPassword = currentSignInState.Password

        If (Not (currentSignInState.Password Is Nothing)) AndAlso currentSignInState.Password.Trim <> "" Then
            currentSignInState.Password = oCrypto.Decrypt(currentSignInState.Password, EncryptKey, System.Text.Encoding.Unicode, False)
        Else
            currentSignInState.Password = ""
        End If

        Dim remUname As String = NetUtils.GetCookie(NetUtils.CookieRememberName)

        currentSignInState.OriginalRememberUser = remUname

        ' The setting is compared case-insensitively with false. In that case the checkbox and its
        ' label are hidden and remembering is forced off, whatever the cookie says.
        If StringUtils.InvariantLCase(BaseClasses.Configuration.ApplicationSettings.Current.ShowRememberUserCheckBox) = "false" Then
            Me.RememberUserName.Visible = False
            Me.RememberUserName.Enabled = False
            Me.RememberUserNameLabel.Visible = False
            Me.RememberUserNameLabel.Enabled = False
            currentSignInState.IsUNToRemember = False
        Else

            ' Only a cookie value equal to true, in any case, turns remembering on. Missing or
            ' other values leave it off.
            If (Not (remUname Is Nothing) AndAlso remUname.ToLower = "true") Then
                currentSignInState.IsUNToRemember = True
            Else
                currentSignInState.IsUNToRemember = False
            End If
        End If

        Dim remPwd As String = NetUtils.GetCookie(NetUtils.CookieRememberPassword)

        currentSignInState.OriginalRememberPassword = remPwd
        ' Same rule as the user-name checkbox, applied to remembering the password.
        If StringUtils.InvariantLCase(BaseClasses.Configuration.ApplicationSettings.Current.ShowRememberPasswordCheckBox) = "false" Then
            Me.RememberPassword.Enabled = False
            Me.RememberPassword.Visible = False
            Me.RememberPasswordLabel.Visible = False
            Me.RememberPasswordLabel.Enabled = False
            currentSignInState.IsPassToRemember = False
        Else
            If (Not (remPwd Is Nothing) AndAlso remPwd.ToLower = "true") Then
                currentSignInState.IsPassToRemember = True
            Else
                currentSignInState.IsPassToRemember = False
            End If
        End If
        ' The name box is filled only when remembering is on and the decrypted name is not empty.
        If currentSignInState.IsUNToRemember Then
            If Not currentSignInState.UserName = "" Then
                Me.RememberUserName.Checked = currentSignInState.IsUNToRemember
                Me.UserName.Text = currentSignInState.UserName
            End If
        End If
        ' With a stored password, a new non-blank entry that is not the ten-asterisk mask replaces
        ' it. Otherwise the box is refilled with the stored password. The rendered value attribute
        ' then shows only the mask.
        If Not currentSignInState.Password = "" Then
            Me.RememberPassword.Checked = currentSignInState.IsPassToRemember

            If Not Me.Password.Text = "**********" And Not Me.Password.Text.Trim = "" Then
                Me.currentSignInState.Password = Me.Password.Text
            Else
                Me.Password.Text = Me.currentSignInState.Password
            End If

            Me.currentSignInState.LoginPassword = Me.currentSignInState.Password
            Me.Password.Attributes.Add("value", "**********")
        Else
            ' Without a stored password, LoginPassword is cleared either way. Only an empty box
            ' also gets an empty value attribute.
            If Me.Password.Text = "" Then
                Me.Password.Attributes.Add("value", "")
                Me.currentSignInState.LoginPassword = ""
            Else
                Me.currentSignInState.LoginPassword = ""
            End If
        End If

        'Storing the value of the Auto_Login Cookie in a local variable
        Dim cookie_AutoLogin As String = NetUtils.GetCookie(NetUtils.CookieAutoLogin())
        ' The setting is compared case-insensitively with false. In that case the checkbox is
        ' hidden and IsAutoLogin is forced off, which blocks the automatic sign-in below.
        If StringUtils.InvariantLCase(BaseClasses.Configuration.ApplicationSettings.Current.ShowAutoSignInCheckBox) = "false" Then
            Me.AutomaticallySignIn.Visible = False
            Me.AutomaticallySignIn.Enabled = False
            Me.AutomaticallySignInLabel.Visible = False
            Me.AutomaticallySignInLabel.Enabled = False
            Me.currentSignInState.IsAutoLogin = False
        End If

        ' A missing or empty auto-login cookie is defaulted by authentication type.
        ' ActiveDirectory and WindowsSecurity give True, while ProprietorySecurity and None give
        ' False. Other types leave it unchanged.
        If cookie_AutoLogin Is Nothing Or cookie_AutoLogin = "" Then
            Dim aType As String = BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
            If (aType = "ActiveDirectory") Then
                ' Default AutologIn to True for active directory.
                NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "True")
                cookie_AutoLogin = "True"
            ElseIf (aType = "WindowsSecurity") Then
                ' Default AutologIn to True for windows security.
                NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "True")
                cookie_AutoLogin = "True"
            ElseIf (aType = "ProprietorySecurity") Then
                ' Default AutologIn to False for proprietory security.
                NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "False")
                cookie_AutoLogin = "False"
            ElseIf (aType = "None") Then
                ' Default AutologIn to False for "none" security.
                NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "False")
                cookie_AutoLogin = "False"
            End If
        End If
        ' If this is false, We're just going to fill some values into the text fields.
        If (cookie_AutoLogin.ToLower() = "true") And (currentSignInState.IsAutoLogin = True) Then
            Me.AutomaticallySignIn.Checked = True
            ' Unless both the name and the password are remembered, the fields are blanked before
            ' signing in. Login(True) redirects on success.
            If Not currentSignInState.IsUNToRemember Or Not currentSignInState.IsPassToRemember Then
                Me.UserName.Text = ""
                Me.Password.Attributes.Add("value", "")
                Me.currentSignInState.LoginPassword = ""
            End If
            Me.Login(True)
        Else
            Me.AutomaticallySignIn.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Writes the remember cookies after a successful sign-in. Values are encrypted with the
    ''' configured cookie key. A cookie not marked to be remembered is set to an empty string.
    ''' </summary>
    Private Sub SetCookie_Base()
        'Create the cookie.
        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If
        Dim oCrypto As New BaseClasses.Utils.Crypto()
        Dim EncryptKey As String = BaseClasses.Configuration.ApplicationSettings.Current.CookieEncryptionKey

        'Check whether the UserName needs to be remembered in a Cookie, Encrypt it and set it in the configured cookie.
        If currentSignInState.IsUNToRemember = True Then
            ' The name comes from the text box, not the state, so it is exactly what was just used
            ' to sign in.
            Dim uname As String = oCrypto.Encrypt(Me.UserName.Text, EncryptKey, System.Text.Encoding.Unicode, False)
            NetUtils.SetCookie(NetUtils.CookieUserName(), uname)
        Else
            NetUtils.SetCookie(NetUtils.CookieUserName(), "")
        End If

        'Check whether the Password needs to be remembered in a Cookie, Encrypt it and set it in the configured cookie.
        If currentSignInState.IsPassToRemember = True Then
            ' A newly typed password replaces the stored one. The mask or a blank box keeps the
            ' stored value.
            If Not Me.Password.Text = "**********" And Not Me.Password.Text.Trim = "" Then
                Me.currentSignInState.Password = Me.Password.Text
            End If
            Dim pwd As String = oCrypto.Encrypt(Me.currentSignInState.Password, EncryptKey, System.Text.Encoding.Unicode, False)
            NetUtils.SetCookie(NetUtils.CookiePassword(), pwd)
        Else
            NetUtils.SetCookie(NetUtils.CookiePassword(), "")
        End If
        ' The flags are written as True or False through Boolean.ToString, which CookieInit
        ' compares case-insensitively.
        NetUtils.SetCookie(NetUtils.CookieRememberName(), currentSignInState.IsUNToRemember.ToString())

        NetUtils.SetCookie(NetUtils.CookieRememberPassword(), currentSignInState.IsPassToRemember.ToString())
        Me.currentSignInState.IsAutoLogin = True
    End Sub

    ''' <summary>
    ''' After a failed sign-in, auto-login is disabled in the state. Cookies for a name or password
    ''' not marked to be remembered are cleared, and their flags are rewritten as False.
    ''' </summary>
    Private Sub ResetAutoLogin_Base()
        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If

        Me.currentSignInState.IsAutoLogin = False

        If Not currentSignInState.IsUNToRemember Then
            NetUtils.SetCookie(NetUtils.CookieUserName(), "")
            NetUtils.SetCookie(NetUtils.CookieRememberName(), currentSignInState.IsUNToRemember.ToString())
        End If
        If Not currentSignInState.IsPassToRemember Then
            NetUtils.SetCookie(NetUtils.CookiePassword(), "")
            NetUtils.SetCookie(NetUtils.CookieRememberPassword(), currentSignInState.IsPassToRemember.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Runs on Unload unless the state is marked cancelled, which CookieInit resets to False. It
    ''' clears the name and password cookies whose remember flag is off.
    ''' </summary>
    Public Sub StoreCookieOnClose_Base()
        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If

        If Not Me.currentSignInState.IsCancelled Then
            If Not Me.currentSignInState.IsUNToRemember Then
                NetUtils.SetCookie(NetUtils.CookieRememberName(), System.Boolean.FalseString)
                NetUtils.SetCookie(NetUtils.CookieUserName(), "")
            End If
            If Not Me.currentSignInState.IsPassToRemember Then
                NetUtils.SetCookie(NetUtils.CookieRememberPassword(), System.Boolean.FalseString)
                NetUtils.SetCookie(NetUtils.CookiePassword(), "")
            End If

        End If
    End Sub

    Private Sub CheckBoxAutoLogin_CheckedChanged_Base()
        Dim EncryptKey As String = BaseClasses.Configuration.ApplicationSettings.Current.CookieEncryptionKey
        ' Stores the checkbox state directly as the auto-login cookie, True or False, which
        ' CookieInit reads on the next load.
        Dim cbAutoLogin As Boolean = Me.AutomaticallySignIn.Checked
        NetUtils.SetCookie(NetUtils.CookieAutoLogin(), cbAutoLogin.ToString())

    End Sub

    ''' <summary>
    ''' Checking the box captures any entry other than the mask, even a blank one. Unchecking
    ''' captures only a non-blank, non-mask entry so the stored password is not lost.
    ''' </summary>
    Private Sub CheckBoxPass_CheckedChanged_Base()
        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If
        If Me.RememberPassword.Checked Then
            Me.currentSignInState.IsPassToRemember = True
            If Not Me.Password.Text = "**********" Then
                Me.currentSignInState.Password = Me.Password.Text
            End If
        Else
            Me.currentSignInState.IsPassToRemember = False
            If Not Me.Password.Text = "**********" And Not Me.Password.Text.Trim = "" Then
                Me.currentSignInState.Password = Me.Password.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unchecking clears the stored name so the PreRender pass does not refill the box. Both
    ''' branches also capture a changed password, using the same rules as the password checkbox.
    ''' </summary>
    Private Sub CheckBoxUN_CheckedChanged_Base()
        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If
        If Me.RememberUserName.Checked Then
            Me.currentSignInState.IsUNToRemember = True
            If Not Me.Password.Text = "**********" Then
                Me.currentSignInState.Password = Me.Password.Text
            End If
        Else
            Me.currentSignInState.IsUNToRemember = False
            Me.currentSignInState.UserName = ""
            If Not Me.Password.Text = "**********" And Not Me.Password.Text.Trim = "" Then
                Me.currentSignInState.Password = Me.Password.Text
            End If
        End If

    End Sub

    Private Sub SignIn_PreRender_Base()

        ' The email link is shown only when the identity table exists, defines an email column and
        ' the authentication type is ProprietorySecurity.
        Dim iut As BaseClasses.IUserIdentityTable = BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable

        Me.EmailLinkButton.Visible = If(IsNothing(iut) OrElse IsNothing(iut.UserEmailColumn) OrElse _
            BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType <> "ProprietorySecurity", False, True)

        If Me.currentSignInState Is Nothing Then
            Me.currentSignInState = New SignInState()
        End If

        ' Repeats the CookieInit refill after event handlers and DataBind, so their changes and
        ' the query-string reset of the name box are reflected in what renders.
        If Me.currentSignInState.IsUNToRemember Then
            If Not Me.currentSignInState.UserName = "" Then
                Me.RememberUserName.Checked = Me.currentSignInState.IsUNToRemember
                Me.UserName.Text = Me.currentSignInState.UserName
            End If
        End If

        ' Same password masking rules as CookieInit, applied to the state as it stands after this
        ' request's events.
        If Not Me.currentSignInState.Password = "" Then
            Me.RememberPassword.Checked = Me.currentSignInState.IsPassToRemember

            If Not Me.Password.Text = "**********" And Not Me.Password.Text.Trim = "" Then
                Me.currentSignInState.Password = Me.Password.Text
            Else
                Me.Password.Text = Me.currentSignInState.Password
            End If

            Me.currentSignInState.LoginPassword = Me.currentSignInState.Password
            Me.Password.Attributes.Add("value", "**********")
        Else
            If Me.Password.Text = "" Then
                Me.Password.Attributes.Add("value", "")
                Me.currentSignInState.LoginPassword = ""
            Else
                Me.currentSignInState.LoginPassword = ""
            End If
        End If

    End Sub

    Public Overridable Sub Login_Base(ByVal redirectUrl As String)
        ' The URL's value is never used. It only chooses whether a successful sign-in redirects.
        If Not redirectUrl Is Nothing AndAlso redirectUrl <> "" Then
            Me.Login_Base(False)

        Else
            Me.Login_Base(True)

        End If
    End Sub

    ''' <summary>
    ''' Signs in with the form's name and password through the page's security object, then raises
    ''' the success event or runs the failure path.
    ''' </summary>
    Public Overridable Sub Login_Base(ByVal bRedirectOnSuccess As Boolean)
        Dim bRet As Boolean
        Dim message As String = ""
        Dim strUserName As String = ""
        strUserName = Me.UserName.Text
        Dim strPassword As String = ""
        strPassword = Me.Password.Text

        'Check if hidden Password is set
        If Me.Password.Text = "**********" Or Me.Password.Text = "" Then
            Dim newSignInState As New SignInState()
            strPassword = newSignInState.LoginPassword
        End If

        Dim invalidMessage As String = ""
        Dim cLoginInfo As String = Me.Page.Request.ServerVariables("REMOTE_ADDR") + " (HTML)"
        bRet = False
        Try

            ' SetLoginInfo returns whether the credentials were accepted and fills invalidMessage
            ' with the reason when they were not.
            bRet = DirectCast(Page, BaseApplicationPage).CurrentSecurity.SetLoginInfo(strUserName, strPassword, invalidMessage)


        Catch ex As System.Threading.ThreadAbortException
            ' Rethrown so a redirect or response end raised inside the security call is not
            ' treated as a failed sign-in.
            Throw ex

        Catch ex As System.Exception

            ' Other exceptions use the internal-error text and go through the failure path, which
            ' redirects and ends the response.
            Me.ProcessLoginFailed(ERR_INTERNAL_ERROR + " " + ex.Message, "")
        End Try


        If bRet Then

            ' The login succeeded
            RaiseEvent LoginSucceeded(Me, New EventArgs())



            If bRedirectOnSuccess Then
                Me.RedirectOnSuccess()
            End If

        Else
            ' Login failed.
            If (Not invalidMessage Is Nothing) AndAlso (invalidMessage <> "") Then
                Me.ProcessLoginFailed(invalidMessage, strUserName)
            Else

                Me.ProcessLoginFailed(ERR_INVALID_LOGIN_INFO, strUserName)
            End If
        End If

    End Sub

    Protected Sub RedirectOnSuccess_Base()
        ' Trim of Nothing gives an empty string, so an unset SuccessURL falls through to
        ' RedirectBack.
        If Len(Trim(Me.SuccessURL)) > 0 Then
            Page.Response.Redirect(Me.SuccessURL)
        Else
            DirectCast(Page, BaseClasses.Web.UI.BasePage).RedirectBack(True)
        End If
    End Sub

    Protected Sub ProcessLoginFailed_Base(ByVal message As String, ByVal loginUserName As String)

        ' Raised first so ResetAutoLogin updates cookies while the session is still alive.
        RaiseEvent LoginFailed(Me, New EventArgs())


        Dim CurrentDeviceSize As String = DirectCast(Page, BaseApplicationPage).CheckDeviceSize()
        Dim redirectUrl As String

        ' A device size of Small, in any case, returns to the mobile sign-in page and any other
        ' size to the standard one. The message is URL-encoded, so Bad password becomes
        ' message=Bad+password.
        If StringUtils.InvariantUCase(CurrentDeviceSize).Equals(StringUtils.InvariantUCase("Small")) Then
            redirectUrl = BaseClasses.Configuration.ApplicationSettings.Current.MobileSignInPageUrl & "?message=" & Page.Server.UrlEncode(message)
        Else
            redirectUrl = BaseClasses.Configuration.ApplicationSettings.Current.SignInPageUrl & "?message=" & Page.Server.UrlEncode(message)
        End If

        If Me.SuccessURLParam IsNot Nothing AndAlso Me.SuccessURLParam.Trim.Length > 0 Then
            ' The return URL is forwarded under its own parameter name. With SuccessURLParam
            ' ReturnUrl and SuccessURL /a.aspx this appends &ReturnUrl=%2fa.aspx.
            redirectUrl &= "&" & Page.Server.UrlEncode(Me.SuccessURLParam) & "=" & Page.Server.UrlEncode(Me.SuccessURL)
        End If
        If Trim(loginUserName) <> "" Then
            redirectUrl = redirectUrl & "&UserName=" & Page.Server.UrlEncode(Trim(loginUserName))
        End If
        ' MasterPage, Target and RedirectStyle are copied from the current request as they are,
        ' only when non-blank.
        redirectUrl = redirectUrl & "&mode=yes"
        If Trim(Page.Request("MasterPage")) <> "" Then
            redirectUrl = redirectUrl & "&MasterPage=" & Page.Request("MasterPage")
        End If
        If Trim(Page.Request("Target")) <> "" Then
            redirectUrl = redirectUrl & "&Target=" & Page.Request("Target")
        End If
        If Trim(Page.Request("RedirectStyle")) <> "" Then
            redirectUrl = redirectUrl & "&RedirectStyle=" & Page.Request("RedirectStyle")
        End If
        ' Marks the transaction for rollback and drops this request from navigation history before
        ' leaving.
        DirectCast(Page, BaseApplicationPage).SystemUtils.shouldRollBackTransaction = True
        DirectCast(Page, BaseClasses.Web.UI.BasePage).RemoveCurrentRequestFromSessionNavigationHistory()
        ' Auto-login is forced off so the redirected sign-in page does not try the same
        ' credentials again straight away.
        NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "False")
        Dim thisSession As System.Web.SessionState.HttpSessionState = HttpContext.Current.Session
        ' The session is abandoned before the redirect, so nothing stored in it survives the
        ' failed attempt.
        thisSession.Abandon()
        Page.Response.Redirect(redirectUrl)
        Page.Response.End()
    End Sub

    ''' <summary>
    ''' LoginSucceeded is handled by LoginSucceededHandler and LoginFailed by LoginFailedHandler.
    ''' Both are raised from the _Base sign-in methods.
    ''' </summary>
    Public Event LoginSucceeded As LoginSucceededEventHandler
    Public Event LoginFailed As LoginFailedEventHandler

    Public Delegate Sub LoginSucceededEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub LoginFailedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Property SuccessURL() As String
        Get
            Return Me._successURL
        End Get
        Set(ByVal value As String)
            _successURL = Value
        End Set
    End Property

    Public Property SuccessURLParam() As String
        Get
            Return Me._successURLParm
        End Get
        Set(ByVal value As String)
            Me._successURLParm = value
        End Set
    End Property

    ''' <summary>
    ''' Runs during DataBind. It sets the name box and the success URL from the query string, then
    ''' picks the message to show.
    ''' </summary>
    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        MyBase.OnDataBinding(e)

        ' Fetch the parameters
        Dim strMessage As String = Me.Page.Request.QueryString("Message")
        If Not IsNothing(strMessage) Then
            ' <br> is turned into a line break before HTML-encoding, so it is not shown as literal
            ' &lt;br&gt;. For example, Bad<br>try becomes two lines.
            strMessage = strMessage.Replace("<br>", ControlChars.CrLf)
            strMessage = Me.Page.Server.HtmlEncode(strMessage)
        End If


        ' Always overwritten from the query string. A missing UserName parameter empties the box.
        Me.UserName.Text = Me.Page.Request.QueryString("UserName")
        If Me.SuccessURLParam IsNot Nothing AndAlso Me.SuccessURLParam.Trim.Length > 0 Then
            ' SuccessURL is read from the query-string parameter named by SuccessURLParam,
            ' trimmed, and only when that name is set.
            Me.SuccessURL = Me.Page.Request.QueryString(Me.SuccessURLParam.Trim)
            If Me.SuccessURL IsNot Nothing Then
                Me.SuccessURL = Me.SuccessURL.Trim
            End If
        End If

        ' Message precedence: an explicit query message first, then the session-invalid text when
        ' a success URL is present, else the default sign-in text.
        If Not IsNothing(strMessage) Then
            Me.LoginMessage.Text = strMessage
        ElseIf Not IsNothing(Me.SuccessURL) AndAlso Me.SuccessURL <> "" Then
            Me.LoginMessage.Text = LOGIN_MSG_SESSION_INVALID
        Else
            Me.LoginMessage.Text = LOGIN_MSG
        End If

    End Sub

    ''' <summary>
    ''' Resource texts are looked up on each access through the page's resource lookup.
    ''' </summary>
    Public ReadOnly Property ERR_INVALID_LOGIN_INFO() As String
        Get
            Return DirectCast(Page, BaseApplicationPage).GetResourceValue("Err:InvalidLoginInfo", "JobApplicationSystem")
        End Get
    End Property

    Public ReadOnly Property ERR_INTERNAL_ERROR() As String
        Get
            Return DirectCast(Page, BaseApplicationPage).GetResourceValue("Err:InternalErrorLogin", "JobApplicationSystem")
        End Get
    End Property

    Public ReadOnly Property LOGIN_MSG() As String
        Get
            Return DirectCast(Page, BaseApplicationPage).GetResourceValue("Txt:LoginMsg", "JobApplicationSystem")
        End Get
    End Property

    Public ReadOnly Property LOGIN_MSG_SESSION_INVALID() As String
        Get
            Return DirectCast(Page, BaseApplicationPage).GetResourceValue("Txt:LoginMsgSessionInvalid", "JobApplicationSystem")
        End Get
    End Property

End Class
