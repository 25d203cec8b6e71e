#Region "Imports statements"
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Drawing
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Threading
Imports System.Globalization
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


#End Region

''' <summary>
''' The code-behind class for HeaderMobile.
''' </summary>
''' 
Public Class HeaderMobile
        Inherits BaseApplicationUserControl
        Implements IHeaderMobile

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#Region "Section 1: Place your customizations here."

        Public Sub LoadData() Implements IHeaderMobile.LoadData
            LoadData_Base()
        End Sub

        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function

        Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            Page_InitializeEventHandlers_Base(sender, e)
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            SaveControlsToSession_Base()
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            ClearControlsFromSession_Base()
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            LoadViewState_Base(savedState)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return SaveViewState_Base()
        End Function

        Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Page_PreRender_Base(sender, e)
        End Sub

        Public Sub LogOut()
        End Sub

        Public Sub LanguageSelector_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            LanguageSelector_SelectedIndexChanged_Base(sender)
        End Sub

        Public Overrides Sub SetControl(ByVal control As String)
            SetControl_Base(control)
        End Sub

        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub

        Public Sub SignIn_Click(ByVal sender As Object, ByVal args As EventArgs)
            SignIn_Click_Base(sender, args)
        End Sub

        Public Sub SetSignIn() Implements IHeaderMobile.SetSignIn
            SetSignIn_Base()
        End Sub

#End Region

#Region "Auto-generated event handlers"

        ''' Type cast of the Page to the appropriate type for this application.
        ''' 
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
		
        Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
            AddHandler Me.LanguageSelector.SelectedIndexChanged, AddressOf Me.LanguageSelector_SelectedIndexChanged
            AddHandler Me.SignIn.Button.Click, AddressOf Me.SignIn_Click
            ClearControlsFromSession()
            System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        End Sub
        
        ''' Handler to register postback events for UI elements.
        ''' 
        Private Sub Base_RegisterPostback()

        End Sub
		
#End Region


#Region "Component Event Handlers"
        ''' Handles the user clicking on the sign in or sign out button.
        ''' 
        Public Sub SignIn_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.SignInOutProceed(sender)

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
            End Try
        End Sub
#End Region

#Region "Page Event Handlers"

        ''' The Page_Load event on this Page is used to obtain data from
        ''' the DB and fill in the form controls.
        ''' 
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            MiscUtils.FindControlRecursively(Me, "SettingsIconMobile").Visible = True
            MiscUtils.FindControlRecursively(Me, "SettingsCollapsibleRegionMobile").Visible = True
            Me.ThemeSelector.Visible = False
            Me.LanguageSelector.Visible = True
            Me.UserStatusInit()
            Me.SignInButtonInit()

            If Not Me.IsPostBack _
                OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" _
                OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                Me.LoadData()
            End If
        End Sub

#End Region

#Region "Helper Methods"
	
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            'in case some security modes don't provide the correct
            'record id do decode the url here
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If

            Dim fieldData As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

            fieldData = Global.BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldData)

            Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, _
                popupWindowHeight, popupWindowScrollBar}
        End Function


        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            Dim fieldData As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + _
               "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"

            Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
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
	

        ''' Last opportunity to make changes to UI elements before they are
        ''' rendered.
        ''' 
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.InitializeLanguageSelector_Base()
        End Sub


#End Region

        
        ''' Sets the initial state of the UserStatusLbl label.
        ''' The label can contain status information for the currently
        ''' logged in user.
        ''' 
        Protected Overridable Sub UserStatusInit()
            Me.UserStatusLbl.Text = Me.Page.CurrentSecurity.GetUserStatus()
        End Sub
		
        ''' Finds the available languages from the resources files and
        ''' populates the language DropDownList.
        ''' 
        Protected Sub InitializeLanguageSelector_Base()
            Dim selectedLanguage As String = Page.GetSelectedLanguage()

            'Obtain the sorted list of available languages and
            'populate the language-selector dropdown with 
            'display names of supported languages from the resource file.
            Dim items As New List(Of ListItem)
            Dim sorter As New ListItemComparer(True, ListItemComparer.SortBy.Text)
            For Each li As ListItem In LanguageSelector.Items
                Dim displayName As String = GetResourceValue("Txt:" + li.Text.Replace(" ", "_"), "JobApplicationSystem")
                If Not String.IsNullOrEmpty(displayName) Then
                    li.Text = displayName
                End If
                items.Add(li)
            Next

            LanguageSelector.Items.Clear()

            items.Sort(sorter)

            LanguageSelector.Items.AddRange(items.ToArray())

            If String.IsNullOrEmpty(selectedLanguage) Then
                selectedLanguage = "en-US"
            Else
                Dim languageSupported As Boolean = False

                For n As Integer = 0 To Me.LanguageSelector.Items.Count - 1
                    If Me.LanguageSelector.Items(n).Value = selectedLanguage Then
                        languageSupported = True
                        Me.LanguageSelector.SelectedIndex = n
                        Exit For
                    End If
                Next

                If Not languageSupported Then
                    BaseClasses.Utils.NetUtils.SetCookie(BaseClasses.Utils.NetUtils.CookieSelectedLanguage(), "")
                    selectedLanguage = "en-US"
                    For n As Integer = 0 To Me.LanguageSelector.Items.Count - 1
                        If Me.LanguageSelector.Items(n).Value = selectedLanguage Then
                            languageSupported = True
                            Me.LanguageSelector.SelectedIndex = n
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub

        Protected Sub LanguageSelector_SelectedIndexChanged_Base(ByVal sender As Object)
            'Get the selected language from the language-selector dropdown.
            Dim selectedLanguage As String = CType(sender, DropDownList).SelectedItem.Value
            If Not String.IsNullOrEmpty(selectedLanguage) Then

                'Set the cookie.
                SetCookie(CookieSelectedLanguage(), selectedLanguage)

                'Update current thread UI culture.
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(selectedLanguage)

                'Update session variable to keep track of the user's language.
                Me.Session("AppCultureUI") = selectedLanguage

                Dim r As String = Page.Request.Url.AbsoluteUri
                Page.Response.Redirect(r)
            End If
        End Sub

        ''' Set the initial state of the SignIn button.
        ''' The button is hidden if authentication is disabled for the
        ''' application.  Otherwise, it is adjusted according to the signed-
        ''' in/signed-out status of the current user.
        ''' 
        Protected Overridable Sub SignInButtonInit()
            UserStatusLbl.Visible = False

            If Global.BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType = "None" Then
                SignIn.Visible = False
                Dim signInDiv As Control = Me.Page.FindControlRecursively("dvSignIn")
                If Not IsNothing(signInDiv) Then
                    Dim div As HtmlControls.HtmlGenericControl = DirectCast(signInDiv, _
                        HtmlControls.HtmlGenericControl)
                    div.Style.Add("display", "none")
                End If
            Else
                SignIn.Visible = True
                Dim signInDiv As Control = Me.Page.FindControlRecursively("dvSignIn")
                If Not IsNothing(signInDiv) Then
                    Dim div As HtmlControls.HtmlGenericControl = DirectCast(signInDiv, _
                        HtmlControls.HtmlGenericControl)
                    div.Style.Remove("display")
                End If
                UserStatusLbl.Visible = True
            End If
            
            ' Set the text and tooltip of the SignIn button.
            Dim userStatus As String = Me.Page.CurrentSecurity.GetUserStatus()

            If userStatus = Nothing OrElse userStatus = "" Then
                SignIn.Button.Text = Me.GetResourceValue("Txt:SignIn", "JobApplicationSystem")
                SignIn.Button.ToolTip = Me.GetResourceValue("Txt:SignIn", "JobApplicationSystem")
            Else
                SignIn.Button.Text = Me.GetResourceValue("Txt:SignOut", "JobApplicationSystem")
                SignIn.Button.ToolTip = Me.GetResourceValue("Txt:SignOut", "JobApplicationSystem")
            End If
        End Sub

        ''' Handles the user clicking on the sign in or sign out button. 
        ''' May be overridden to provide a custom implementation 
        ''' for navigation after the user logs in and logs out.
        ''' 
        ''' <param name="sender"></param>
        ''' <remarks>
        ''' To modify, override the <see cref="LogOut"></see> method.
        ''' </remarks>
        Protected Overridable Sub SignInOutProceed(ByVal sender As Object)

            Dim dvsize As String = Page.CheckDeviceSize()
            Dim redirectUrl As String
            Dim userStatus As String = Me.Page.CurrentSecurity.GetUserStatus()
            If userStatus = Nothing OrElse userStatus = "" Then
                If Utils.StringUtils.InvariantUCase(dvsize).Equals(Utils.StringUtils.InvariantUCase("Small")) Then
                    redirectUrl = ApplicationSettings.Current.MobileSignInPageUrl
                Else
                    redirectUrl = ApplicationSettings.Current.SignInPageUrl
                End If

                redirectUrl = ".." & redirectUrl.Substring(ApplicationSettings.Current.AppRootPath.Length - 1)

                Dim success As Boolean = True
                Try

                    DbUtils.StartTransaction()

                    ' If the "ReturnUrl" parameter is set on the current request, then preserve that value
                    ' for the next page.  This is an important feature that allows the framework to return
                    ' the user back to the page that (for example) redirected the user to the login page 
                    ' when (for example) a security violation occurred.
                    redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", False)

                    Me.Page.CommitTransaction(sender)
                Catch ex As Exception
                    ' An error has occurred, so roll-back the database transaction.
                    Me.Page.RollBackTransaction(sender)
                    success = False
                    Me.Page.ErrorOnPage = True
                    
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                    
                Finally
                    DbUtils.EndTransaction()
                End Try

                ' Navigate to the redirect URL if the database transaction was successful.
                ' Redirects cannot be done inside the try block or the ThreadAbortException
                ' raised would cause the database transaction to be rolled back.
                If success Then
                    Page.Response.Redirect(redirectUrl)
                End If
            Else
                ' Let user sign-out here.
                ' The redirect is done after other things (like any on-page-load processing)
                ' are short-circuited by the ThreadAbortException, so be careful what follows.
                If Utils.StringUtils.InvariantUCase(dvsize).Equals(Utils.StringUtils.InvariantUCase("Small")) Then
                    redirectUrl = ApplicationSettings.Current.MobileSignedOutPageUrl
                Else
                    redirectUrl = ApplicationSettings.Current.SignedOutPageUrl
                End If

                redirectUrl = ".." & redirectUrl.Substring(ApplicationSettings.Current.AppRootPath.Length - 1)

                If Not String.IsNullOrEmpty(DirectCast(Session("AppCultureUI"), String)) Then
                    If redirectUrl.Contains("?") Then
                        redirectUrl = redirectUrl & "&cultureui=" & DirectCast(Session("AppCultureUI"), String)
                    Else
                        redirectUrl = redirectUrl & "?cultureui=" & DirectCast(Session("AppCultureUI"), String)
                    End If
                End If

                If Request("RedirectStyle") <> "" Then
                    If redirectUrl.Contains("?") Then
                        redirectUrl = redirectUrl & "&RedirectStyle=" & Request("RedirectStyle")
                    Else
                        redirectUrl = redirectUrl & "?RedirectStyle=" & Request("RedirectStyle")
                    End If
                End If

                Dim success As Boolean = True
                Try

                    DbUtils.StartTransaction()

                    Me.LogOut()

                    ' If the "ReturnUrl" parameter is set on the current request, then preserve that value
                    ' for the next page.  This is an important feature that allows the framework to return
                    ' the user back to the page that (for example) redirected the user to the login page 
                    ' when (for example) a security violation occurred.
                    redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", False)

                    Me.Page.CommitTransaction(sender)

                Catch ex As Exception
                    ' An error has occurred, so roll-back the database transaction.
                    Me.Page.RollBackTransaction(sender)
                    success = False
                    Me.Page.ErrorOnPage = True
                    
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                    
                Finally
                    DbUtils.EndTransaction()
                End Try
                
                ' Navigate to the redirect URL if the database transaction was successful.
                ' Redirects cannot be done inside the try block or the ThreadAbortException
                ' raised would cause the database transaction to be rolled back.
                If success Then
                    Me.Page.ShouldSaveControlsToSession = True
                    Page.Response.Redirect(redirectUrl)
                End If
            End If
        End Sub

#Region "Data Load/Bind"
        
        Public Sub LoadData_Base()
            Try
                If Not Me.IsPostBack _
                    OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" _
                    OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                    DbUtils.StartTransaction()
                End If

                Me.DataBind()
                Me.SetSignIn()
            Catch ex As Exception
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack _
                    OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" _
                    OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                    DbUtils.EndTransaction()
                End If
            End Try
        End Sub

        Public Sub SetSignIn_Base()
        End Sub

        Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
                   ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            'Create a Formula Evaluator.  Pass in the object that will own any functions referenced by this formula.
            '
            Dim ev As FormulaEvaluator = New FormulaEvaluator()

            'initialize any passed variables
            '
            If variables IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, Object) In variables
                    ev.Variables.Add(kvp.Key, kvp.Value)
                Next
            End If

            ev.CallingControl = Me

            ev.DataSource = dataSourceForEvaluate

            '
            'Now do the formula evaluation
            Dim v As Object = ev.Evaluate(formula)
            If v Is Nothing Then
                Return ""
            End If
            '
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(v, format)
            Else
                Return v.ToString
            End If
        End Function

        Public Function EvaluateFormula(ByVal formula As String, _
                   ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String Implements IHeaderMobile.EvaluateFormula
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
        End Function

        Private Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
        End Function

        Public Function EvaluateFormula(ByVal formula As String, _
            ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
        End Function

        Public Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
        End Function

#End Region

#Region "Properties"

        <Bindable(True), _
        Category("Behavior"), _
            DefaultValue(""), _
        NotifyParentProperty(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property LanguageSelector() As DropDownList
            Get
                Return MiscUtils.FindControlRecursively(Me, "LanguageSelector")
            End Get
        End Property


        <Bindable(True), _
        Category("Behavior"), _
            DefaultValue(""), _
        NotifyParentProperty(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Logo() As System.Web.UI.WebControls.Image
            Get
                Return MiscUtils.FindControlRecursively(Me, "_Logo")
            End Get
        End Property

        <Bindable(True), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         NotifyParentProperty(True), _
         Category("Behavior"), _
         DefaultValue("")> _
         Public ReadOnly Property SignIn() As IThemeButtonMobile
            Get
                Return MiscUtils.FindControlRecursively(Me, "_SignIn")
            End Get
        End Property

        <Bindable(True), _
                    Category("Behavior"), _
                        DefaultValue(""), _
                    NotifyParentProperty(True), _
                    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ThemeSelector() As DropDownList
            Get
                Return MiscUtils.FindControlRecursively(Me, "ThemeSelector")
            End Get
        End Property

        <Bindable(True), _
              DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
              NotifyParentProperty(True), _
              Category("Behavior"), _
              DefaultValue("")> _
        Public ReadOnly Property UserStatusLbl() As Label
            Get
                Return MiscUtils.FindControlRecursively(Me, "_UserStatusLbl")
            End Get
        End Property

        Public Overrides Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
		
#End Region

End Class
