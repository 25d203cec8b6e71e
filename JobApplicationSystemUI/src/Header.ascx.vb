#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports System.Collections.Generic
Imports BaseClasses.Data
Imports JobApplicationSystem.Data


Imports System.Web.UI.WebControls
Imports System.Web.UI


#End Region

  
''' <summary>
''' Drives the page header user control, which shows the user's sign-in status and a
''' sign-in/sign-out link, a language drop-down and a skip-navigation link, and evaluates formulas
''' for its data sources. On every Load it sets up the status label and sign-in link. It then calls
''' LoadData only on a first request or on the ChildWindowPostBack and isd_geo_location postbacks,
''' and LoadData binds data inside a database transaction. Init wires the click and language-change
''' handlers and clears saved controls from session, and PreRender rebuilds and localizes the
''' language list. Most event and override members forward to a matching _Base method, so the outer
''' member can be changed while its _Base counterpart keeps the default body.
''' </summary>
Public Class Header
        Inherits BaseApplicationUserControl
          Implements JobApplicationSystem.UI.IHeader

    ''' <summary>
    ''' Wraps the private five-argument EvaluateFormula overload in the data-source delegate type,
    ''' so code holding only the delegate can evaluate formulas against this control.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Page Event Handlers"

#Region "Page_Load event handler"

    ''' <summary>
    ''' Page level event handler for the Load event.
    ''' </summary>
    ''' <param name="sender">Represents the page being loaded.</param>
    ''' <param name="e">The arguments to the Load event.</param>
    ''' <remarks>
    ''' <para>When the page is requested, Load is raised after the page framework
    ''' restores the state of the page and, if the request is a postback of a web
    ''' control on the page, after the corresponding change and action events have
    ''' been raised.</para>
    ''' </remarks>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        ' Set default values on the first entry to the page.
        ThemeSelector.Visible = False
        ' These four steps run before the postback check below, so the selectors, status label and
        ' sign-in link are set up on every request, postbacks included.
        LanguageSelector.Visible = True

        ' UserStatusInit and SignInButtonInit both read UserStatusLbl, and SignInButtonInit sets
        ' its visibility after the text is filled, so either order gives the same result.
        UserStatusInit()
        SignInButtonInit()

        '8267
        SkipNavigationLinks.Visible = False

        ' The prefix is applied only on the first request because HyperLink keeps NavigateUrl in
        ' view state, and repeating it on postback would prefix the URL a second time.
        If Not Me.IsPostBack Then
            If Not String.IsNullOrEmpty(Page.ClientQueryString) Then
                ' For example, path "~/Jobs/List.aspx", query "id=5" and an anchor of "#top" give
                ' "~/Jobs/List.aspx?id=5#top", which keeps the current query while jumping within
                ' the page.
                SkipNavigationLinks.NavigateUrl = Page.AppRelativeVirtualPath & "?" & Page.ClientQueryString & SkipNavigationLinks.NavigateUrl
            Else
                SkipNavigationLinks.NavigateUrl = Page.AppRelativeVirtualPath & SkipNavigationLinks.NavigateUrl
            End If
        End If

        ' 7848
        If Me.IsPostBack Then
            ' Ordinary postbacks stop here and keep their view-state data; only these two event
            ' targets reload data during a postback.
            If Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
                            OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") _
                            Then
                Return
            End If
        End If

        ' LoadData_Base repeats the same first-request-or-special-target test to decide whether to
        ' open a transaction, so the two checks must stay in step.
        Me.LoadData()

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Shadows the inherited Page with a typed version, and the CType throws InvalidCastException
    ''' if the hosting page is not a BaseApplicationPage. Members such as CurrentSecurity,
    ''' ModifyRedirectUrl and GetSelectedLanguage are reached through it.
    ''' </summary>
    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Routes the interface's Visible member to the control's own Visible, so hiding the header
    ''' through IHeader hides the whole user control.
    ''' </summary>
    Public Overrides Property Visible() As Boolean Implements JobApplicationSystem.UI.IHeader.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Sub LoadData() Implements JobApplicationSystem.UI.IHeader.LoadData

        
        Me.LoadData_Base
        
	End Sub

    ''' <summary>
    ''' All other EvaluateFormula overloads end here. This overload forwards its arguments
    ''' unchanged, so behavior can be changed by overriding EvaluateFormula_Base.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, _
                 ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal format As String, _
                 ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                 ByVal includeDS As Boolean) As String
        
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    
    End Function

#Region " Generated Page Event Handlers "

#Region " Event Handlers and Overrides "

    ''' <summary>
    ''' Runs on Init, before Load and before postback events are raised, so the handlers added in
    ''' the _Base method are in place when ASP.NET dispatches click and change events.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
	
        Page_InitializeEventHandlers_Base(sender, e)
	
	End Sub

    Protected Overrides Sub SaveControlsToSession()
        
        SaveControlsToSession_Base()
        
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
    
        ClearControlsFromSession_Base()
        
    End Sub
    
    ''' <summary>
    ''' View-state loading and saving pass straight through to the base control, so any custom state
    ''' added here must be saved and loaded symmetrically.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    
        LoadViewState_Base(savedState)
    
    End Sub

    Protected Overrides Function SaveViewState() As Object
    
        Return SaveViewState_Base()
    
    End Function

    ''' <summary>
    ''' The language list is rebuilt at PreRender, after any SelectedIndexChanged handling, so its
    ''' text and order reflect the current culture on every render.
    ''' </summary>
    Public Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Page_PreRender_Base(sender, e)

    End Sub

    ''' <summary>
    ''' Called inside the sign-out transaction in SignInOutProceed before the redirect URL is
    ''' computed, so work added here commits or rolls back together with that step.
    ''' </summary>
    Public Sub LogOut() 

        ' Add your own code here in LogOut to customize or add additional code.

    End Sub'LogOut

    Public Sub LanguageSelector_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        LanguageSelector_SelectedIndexChanged_Base(sender)

    End Sub

    Public Overrides Sub SetControl(ByVal control As String)

        SetControl_Base(control)

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Static page method that client script can call. It returns a seven-slot popup description
    ''' built by GetRecordFieldValue_Base.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		
        Return  GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar       )
		
	End Function


    <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		
        Return  GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar       )
		
	End Function

#Region "Helper Functions"

    ''' <summary>
    ''' Calls the base PreRender first, then the registration hook, so anything
    ''' Base_RegisterPostback adds sees the base handling already done.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()

    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Public Sub HeaderSettings_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) Implements IHeader.HeaderSettings_Click

        HeaderSettings_Click_Base(sender, args)

    End Sub

    Public Sub SignIn_Click(ByVal sender As Object, ByVal args As System.EventArgs) Implements IHeader.SignIn_Click

        SignIn_Click_Base(sender, args)

    End Sub


    Public Sub SetHeaderSettings() Implements IHeader.SetHeaderSettings

        SetHeaderSettings_Base()

    End Sub

    Public Sub SetSignIn() Implements IHeader.SetSignIn

        SetSignIn_Base()

    End Sub

#End Region

#Region "Base Event Handlers"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The language handler is attached here in code, so the drop-down's change event reaches
        ' LanguageSelector_SelectedIndexChanged only through this line.
        AddHandler LanguageSelector.SelectedIndexChanged, AddressOf LanguageSelector_SelectedIndexChanged
        AddHandler HeaderSettings.Click, AddressOf HeaderSettings_Click
        AddHandler Me.SignIn.Click, AddressOf SignIn_Click

        ' Clearing runs on every Init, including postbacks, so control values saved to session by
        ' an earlier request are discarded before this request uses them.
        ClearControlsFromSession()

        ' Overwrites the session's isd_geo_location entry on every Init with a location document
        ' whose error element is LOCATION_ERROR_DISABLED, replacing any value stored earlier.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' The record ID arrives URL-encoded from the client and is decoded before lookup. A
        ' Nothing ID is passed on unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        ' When security is enabled, a caller whose user status is empty gets
        ' UnauthorizedAccessException before any field data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded so the popup shows stored markup as literal text instead
        ' of rendering it.
        content = NetUtils.EncodeStringForHtmlDisplay(content)

        ' The layout is 0 title, 1 close-button text, 2 content, 3 persist, 4 width, 5 height, 6
        ' scroll bar. Width comes before height even though the parameters list height first, and
        ' client code reads by these positions.
        Dim result(6) As Object
        result(0) = title
        result(1) = closeBtnText
        result(2) = content
        result(3) = persist
        result(4) = popupWindowWidth
        result(5) = popupWindowHeight
        result(6) = popupWindowScrollBar
        Return result

    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Dim content As String
        Dim result As Object()
        ' Builds an image tag whose src points to the shared ExportFieldValue page with Table,
        ' Field and Record query values. Each value is attribute-encoded so quotes in a title or
        ' ID cannot break out of the attribute.
        content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' Slots 0 to 6 use the same order as GetRecordFieldValue_Base (width at 4, height at 5),
        ' so one client handler can read both results.
        result = New Object(7) {}
        result(0) = title
        result(1) = closeBtnText
        result(2) = content
        result(3) = persist
        result(4) = popupWindowWidth
        result(5) = popupWindowHeight
        result(6) = popupWindowScrollBar
        Return result

    End Function

    Public Sub SetControl_Base(ByVal control As String)

    End Sub

    Protected Sub SaveControlsToSession_Base()

        MyBase.SaveControlsToSession()

    End Sub

    Protected Sub ClearControlsFromSession_Base()

        MyBase.ClearControlsFromSession()

    End Sub

    Protected Sub LoadViewState_Base(ByVal savedState As Object)

        MyBase.LoadViewState(savedState)

    End Sub

    Protected Function SaveViewState_Base() As Object

        Return MyBase.SaveViewState()

    End Function

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The language list is the only thing rebuilt at PreRender. Theme and user status are
        ' handled during Load.
        InitializeLanguageSelector_Base()

    End Sub

#End Region


#Region "User and Sign In Button Controls"

    ' Default initialization.
    Protected Overridable Sub UserStatusInit()

        Dim userStatus As String = Page.CurrentSecurity.GetUserStatus()
        If (userStatus Is Nothing) Then
            UserStatusLbl.Text = GetResourceValue("Txt:UserNotSignedIn", "JobApplicationSystem")

        ElseIf (userStatus = "") Then

            UserStatusLbl.Text = GetResourceValue("Txt:UserNotSignedIn", "JobApplicationSystem")
        Else
            UserStatusLbl.Text = GetResourceValue("Txt:Hello", "JobApplicationSystem")
            UserStatusLbl.Text &= Page.CurrentSecurity.GetUserStatus()
        End If

    End Sub

#End Region

#Region "Language Selector"

    Protected Sub InitializeLanguageSelector_Base()

        ' The stored selection is read before the list is reordered, and it is matched by value,
        ' so sorting does not lose it.
        Dim selectedLanguage As String = Page.GetSelectedLanguage()

        Dim sortedItems As New List(Of ListItem)
        Dim comparer As New ListItemComparer(True, ListItemComparer.SortBy.Value)
        For Each item As ListItem In LanguageSelector.Items
            ' Each item is localized through a resource key built from its text with spaces turned
            ' into underscores, so "English (US)" looks up "Txt:English_(US)". An empty resource
            ' keeps the original text.
            Dim langText As String = GetResourceValue("Txt:" & item.Text.Replace(" ", "_"), "JobApplicationSystem")
            If Not String.IsNullOrEmpty(langText) Then
                item.Text = langText
            End If
            sortedItems.Add(item)
        Next
        ' The items are copied out, cleared, sorted by value with ListItemComparer and re-added,
        ' because the ListItemCollection cannot be sorted in place.
        LanguageSelector.Items.Clear()
        sortedItems.Sort(comparer)
        LanguageSelector.Items.AddRange(sortedItems.ToArray())

        ' With no stored language, the local is set to en-US but no index is assigned, so the
        ' drop-down keeps whatever selection it already had.
        If String.IsNullOrEmpty(selectedLanguage) Then
            selectedLanguage = "en-US"
        Else
            Dim languageSelected As Boolean = False
            Dim i As Integer = 0
            For i = 0 To LanguageSelector.Items.Count - 1
                If LanguageSelector.Items(i).Value = selectedLanguage Then
                    languageSelected = True
                    LanguageSelector.SelectedIndex = i
                    Exit For
                End If
            Next
            ' A stored language that is missing from the list clears the language cookie and falls
            ' back to the en-US item. If en-US is absent too, no item is selected.
            If Not languageSelected Then
                ' Default to en-US
                NetUtils.SetCookie(NetUtils.CookieSelectedLanguage, "")
                selectedLanguage = "en-US"
                i = 0
                For i = 0 To LanguageSelector.Items.Count - 1
                    If LanguageSelector.Items(i).Value = selectedLanguage Then
                        languageSelected = True
                        LanguageSelector.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Protected Sub LanguageSelector_SelectedIndexChanged_Base(ByVal sender As Object)
        ' The sender must be the DropDownList that raised the event. An empty selected value
        ' leaves the culture, cookie and session unchanged.
        Dim selectedLanguage As String = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedItem.Value

        If Not String.IsNullOrEmpty(selectedLanguage) Then

            ' Set the cookie - this will push this value to us during the next request.
            NetUtils.SetCookie(NetUtils.CookieSelectedLanguage, selectedLanguage)
            ' The choice is stored three ways (cookie for later requests, thread UI culture for
            ' the rest of this request, and session AppCultureUI, which the sign-out URL reads).
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(selectedLanguage)
            Me.Session("AppCultureUI") = selectedLanguage
            Dim sUrl As String = Me.Page.Request.Url.AbsoluteUri
            ' Redirecting to the same absolute URL makes the page render again from a fresh
            ' request under the new culture. By default Response.Redirect also ends the current
            ' response.
            Me.Page.Response.Redirect(sUrl)

        End If

    End Sub


#End Region

#Region "Process Sign In"

    ' Default initialization.
    Protected Overridable Sub SignInButtonInit()

        ' The label starts hidden and is shown only together with the sign-in link, so with
        ' AuthenticationType "None" (a case-sensitive match) neither appears.
        UserStatusLbl.Visible = False
        If (ApplicationSettings.Current.AuthenticationType = "None") Then

            Me.SignIn.Visible = False

        Else
            Me.SignIn.Visible = True
            UserStatusLbl.Visible = True
        End If

        Dim userStatus As String = Page.CurrentSecurity.GetUserStatus()

        ' Nothing and "" both count as signed out, so the link offers Sign In. Any other status
        ' offers Sign Out, and SignInOutProceed branches on the same test.
        If (userStatus Is Nothing OrElse userStatus = "") Then
            Me.SignIn.Text = GetResourceValue("Txt:SignIn", "JobApplicationSystem")
            Me.SignIn.ToolTip = GetResourceValue("Txt:SignIn", "JobApplicationSystem")
        Else
            Me.SignIn.Text = GetResourceValue("Txt:SignOut", "JobApplicationSystem")
            Me.SignIn.ToolTip = GetResourceValue("Txt:SignOut", "JobApplicationSystem")
        End If

    End Sub

    ''' <summary>
    ''' Picks the sign-in or sign-out target from the user's status and the device size, lets the
    ''' page adjust the URL inside a transaction, and redirects only if that step succeeded.
    ''' </summary>
    Protected Overridable Sub SignInOutProceed(ByVal sender As Object)

        Dim deviceSize As String = Page.CheckDeviceSize()
        Dim okToTransfer As Boolean = True
        Dim eventArgs As String
        Dim userStatus As String = Page.CurrentSecurity.GetUserStatus()

        If ((userStatus Is Nothing) OrElse (userStatus = "")) Then
            ' Device size is compared case-insensitively to "Small", so "small" or "SMALL" both
            ' pick the mobile page.
            If (StringUtils.InvariantUCase(deviceSize).Equals(StringUtils.InvariantUCase("Small"))) Then
                eventArgs = ApplicationSettings.Current.MobileSignInPageUrl
            Else
                eventArgs = ApplicationSettings.Current.SignInPageUrl
            End If
            ' Strips the application root and prefixes "..", so with AppRootPath "/JobApp/"
            ' (length 8) the URL "/JobApp/Security/SignIn.aspx" becomes "../Security/SignIn.aspx".
            ' The configured URL must start with the root, and a URL shorter than the root length
            ' minus one makes Substring throw.
            eventArgs = ".." + eventArgs.Substring(ApplicationSettings.Current.AppRootPath.Length - 1)

            Try

                ' ModifyRedirectUrl runs inside a transaction. On failure the page rolls back,
                ' flags the error, shows the message as a script alert and suppresses the
                ' redirect, while EndTransaction always runs in Finally.
                DbUtils.StartTransaction()
                eventArgs = Page.ModifyRedirectUrl(eventArgs, "", False)
                Page.CommitTransaction(sender)

            Catch ex As Exception

                Page.RollBackTransaction(sender)
                okToTransfer = False
                Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try
            If okToTransfer Then
                ' The redirect is outside the Try, so the response ending here is not caught by
                ' the rollback handler above.
                Me.Page.Response.Redirect(eventArgs)
            End If
        Else
            If (StringUtils.InvariantUCase(deviceSize).Equals(StringUtils.InvariantUCase("Small"))) Then
                eventArgs = ApplicationSettings.Current.MobileSignedOutPageUrl
            Else
                eventArgs = ApplicationSettings.Current.SignedOutPageUrl
            End If
            eventArgs = ".." + eventArgs.Substring(ApplicationSettings.Current.AppRootPath.Length - 1)

            ' DirectCast throws InvalidCastException if AppCultureUI holds a non-string. A missing
            ' value gives Nothing and skips the append.
            If Not String.IsNullOrEmpty(DirectCast(Me.Session("AppCultureUI"), String)) Then


                ' Each added parameter uses "?" if none exists yet and "&" otherwise, so
                ' "../SignOut.aspx" with fr-FR and RedirectStyle Popup becomes
                ' "../SignOut.aspx?cultureui=fr-FR&RedirectStyle=Popup".
                If (eventArgs.Contains("?")) Then
                    eventArgs = eventArgs + "&cultureui=" + DirectCast(Me.Session("AppCultureUI"), String)
                Else
                    eventArgs = eventArgs + "?cultureui=" + DirectCast(Me.Session("AppCultureUI"), String)
                End If
            End If

            If (Me.Request("RedirectStyle") <> "") Then

                If (eventArgs.Contains("?")) Then
                    eventArgs = eventArgs + "&RedirectStyle=" + Me.Request("RedirectStyle")
                Else
                    eventArgs = eventArgs + "?RedirectStyle=" + Me.Request("RedirectStyle")
                End If
            End If

            Try
                DbUtils.StartTransaction()
                ' LogOut runs before the redirect URL is modified, so both share one commit or
                ' rollback.
                Me.LogOut()
                eventArgs = Me.Page.ModifyRedirectUrl(eventArgs, "", False)
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                okToTransfer = False
                Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
            If okToTransfer Then
                ' Set only on a successful sign-out, just before redirecting, so the base page
                ' saves control values to session for the next request.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(eventArgs)
            End If

        End If
    End Sub

#End Region

#Region "DataBinding Code"

    Public Sub LoadData_Base()

        Try
            ' A transaction is opened only on a first request or on the two special postback
            ' targets. The Finally block tests the same condition, so EndTransaction pairs with
            ' each StartTransaction.
            If Not Me.IsPostBack _
                    OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
                    OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" _
                    Then
                DbUtils.StartTransaction()
            End If
            '8333
            Me.DataBind()

            Me.SetHeaderSettings()
            Me.SetSignIn()

        Catch ex As Exception

            ' Load errors become a script alert instead of propagating, so the header still
            ' renders and the host page is not aborted.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

        Finally
            If Not Me.IsPostBack _
                    OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
                    OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" _
                    Then
                DbUtils.EndTransaction()
            End If
        End Try

    End Sub


    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
                 ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal format As String, _
                 ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                 ByVal includeDS As Boolean) As String

        ' A new evaluator is built on each call, so variables and data source never carry over
        ' between evaluations.
        Dim formulaEvaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

        If (variables IsNot Nothing) Then
            Dim vars As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While vars.MoveNext()
                formulaEvaluator.Variables.Add(vars.Current.Key, vars.Current.Value)
            End While
        End If

        formulaEvaluator.CallingControl = Me
        formulaEvaluator.DataSource = dataSourceForEvaluate
        Dim evaluatedFormula As Object = formulaEvaluator.Evaluate(formula)

        ' A Nothing result becomes an empty string rather than "Nothing" or an exception.
        If (evaluatedFormula Is Nothing) Then
            Return ""
        End If

        If (Not String.IsNullOrEmpty(format)) Then
            ' The format is applied only when the formula does not call Format( itself
            ' (case-sensitive), so "=Price" with format "C" is formatted here while
            ' "=Format(Price, 'C')" is returned via ToString. A null or empty formula with a
            ' format also goes through Format.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(evaluatedFormula, format)
            End If
        End If

        Return evaluatedFormula.ToString()


    End Function


    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
           ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        ' Convenience overloads fill the missing arguments with Nothing and includeDS True and all
        ' go through the private five-argument form.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function


    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function 'EvaluateFormula


    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function 'EvaluateFormula


    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function 'EvaluateFormula
#End Region

#Region "Populate Menus"

    ''' <summary>
    ''' SetHeaderSettings_Base and SetSignIn_Base have empty bodies. LoadData_Base calls them after
    ''' DataBind, so code added there runs on each data load.
    ''' </summary>
    Public Sub SetHeaderSettings_Base()


    End Sub

    Public Sub SetSignIn_Base()


    End Sub

#End Region

#Region "HeaderSettingsSetting and Sign In setting Handlers"


    Public Sub HeaderSettings_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' Setting ImageButton runtime handler


        Try

        Catch ex As Exception

            ' Any exception from code placed in the Try is shown as the same button-click script
            ' alert and marks the page as errored.
            Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try


    End Sub

    Public Sub SignIn_Click_Base(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Setting LinkButton runtime handler


        Try

            ' Errors escaping SignInOutProceed are reported through the same alert key it uses
            ' internally.
            SignInOutProceed(sender)

        Catch ex As Exception

            Page.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally

        End Try


    End Sub


#End Region

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property HeaderSettings() As ImageButton


        Get
            ' Each access searches the control tree again by ID. If the found control is not an
            ' ImageButton, the CType throws InvalidCastException.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_HeaderSettings"), System.Web.UI.WebControls.ImageButton)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property LanguageSelector() As DropDownList


        Get
            ' Unlike most other lookups here, this ID has no leading underscore (ThemeSelector is
            ' the other), so the markup IDs must match exactly.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LanguageSelector"), System.Web.UI.WebControls.DropDownList)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property Logo() As System.Web.UI.WebControls.Image


        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Logo"), System.Web.UI.WebControls.Image)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property SignIn() As LinkButton


        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_SignIn"), System.Web.UI.WebControls.LinkButton)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property SkipNavigationLinks() As HyperLink


        Get
            ' Page_Load hides this link on every request and sets its URL only on the first
            ' request.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_SkipNavigationLinks"), System.Web.UI.WebControls.HyperLink)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property ThemeSelector() As DropDownList


        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ThemeSelector"), System.Web.UI.WebControls.DropDownList)
        End Get

    End Property

    <System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Bindable(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
     System.ComponentModel.NotifyParentProperty(True)> _
    Public ReadOnly Property UserStatusLbl() As Label


        Get
            ' Read by UserStatusInit for its text and by SignInButtonInit for its visibility.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_UserStatusLbl"), System.Web.UI.WebControls.Label)
        End Get

    End Property
End Class
