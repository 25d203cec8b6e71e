' Stand-in for BaseClasses.Web.UI.BasePage of the BaseClasses runtime library (not to be had):
' the base of every page, with the members the application calls — sign-in check, transactions,
' encryption of URL parameters, resource texts and the navigation history kept in session.

Imports System.Web
Imports System.Web.UI
Imports System.Collections.Generic

Imports BaseClasses.Configuration
Imports BaseClasses.Utils

Namespace BaseClasses.Web.UI

    Public Class BasePage
        Inherits System.Web.UI.Page

        Private Const NavigationHistoryKey As String = "NavigationHistory"
        Private Const NavigationHistoryLength As Integer = 20

#Region "Sign-in"

        ''' <summary>
        ''' The signed-in user of this request.
        ''' </summary>
        Public ReadOnly Property CurrentSecurity() As SecurityControls
            Get
                Return New SecurityControls()
            End Get
        End Property

        ''' <summary>
        ''' Sends a user who is not signed in to the sign-in page; the page asked for stays in the
        ''' navigation history, so the sign-in page returns to it. With roles (separated by ";"),
        ''' a signed-in user who has none of them is sent to the sign-in page too.
        ''' </summary>
        Public Overridable Sub Authorize(ByVal roles As String)
            If ApplicationSettings.Current.SecurityDisabled Then
                Return
            End If
            Dim userId As String = Me.CurrentSecurity.GetUserStatus()
            Dim allowed As Boolean = Not String.IsNullOrEmpty(userId)
            If allowed AndAlso roles IsNot Nothing AndAlso roles.Trim() <> "" Then
                allowed = SecurityControls.IsUserInRole(Me.Context, roles.Split(";"c))
            End If
            If Not allowed Then
                AddToSessionNavigationHistory(Me.Request.RawUrl)
                Me.Response.Redirect(ApplicationSettings.Current.MobileSignInPageUrl)
            End If
        End Sub

#End Region

#Region "Transactions"

        ''' <summary>
        ''' Commits the request's transaction (a button handler calls it once its work is done).
        ''' </summary>
        Public Shadows Sub CommitTransaction(ByVal sender As Object)
            DbUtils.CommitTransaction()
        End Sub

        Public Sub RollBackTransaction(ByVal sender As Object)
            DbUtils.RollBackTransaction()
        End Sub

#End Region

#Region "Encryption"

        ''' <summary>
        ''' Encrypts a value; forUrl gives text that stands in a URL as it is.
        ''' </summary>
        Public Function Encrypt(ByVal value As String, ByVal forUrl As Boolean) As String
            If String.IsNullOrEmpty(value) Then
                Return value
            End If
            Return New Crypto().Encrypt(value, ApplicationSettings.Current.UrlEncryptionKey, System.Text.Encoding.UTF8, forUrl)
        End Function

        ''' <summary>
        ''' Decrypts a value made by Encrypt; a value that was not encrypted (e.g. RedirectStyle=Popup
        ''' added as it is) comes back unchanged.
        ''' </summary>
        Public Function Decrypt(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return value
            End If
            Dim text As String = New Crypto().Decrypt(value, ApplicationSettings.Current.UrlEncryptionKey, System.Text.Encoding.UTF8, True)
            If String.IsNullOrEmpty(text) Then
                Return value
            End If
            Return text
        End Function

        Public Function GetDecryptedURLParameter(ByVal name As String) As String
            Return Decrypt(Me.Request.QueryString(name))
        End Function

#End Region

#Region "Resources"

        Public Function GetResourceValue(ByVal key As String, ByVal appName As String) As String
            Return BaseClasses.Resources.AppResources.GetResourceValue(key, appName)
        End Function

        Public Function GetResourceValue(ByVal key As String) As String
            Return BaseClasses.Resources.AppResources.GetResourceValue(key, Nothing)
        End Function

#End Region

#Region "Navigation history"

        ' The pages visited in this session, oldest first (URLs as requested). RedirectBack goes to
        ' the one before the current page. The pages opened in pop-up windows (RedirectStyle=Popup) stay
        ' in it only until the main window opens or leaves a page: they are not pages of its history.

        Private Sub BasePage_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If Not Me.IsPostBack Then
                AddToSessionNavigationHistory(Me.Request.RawUrl)
            End If
        End Sub

        Protected Overridable Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        End Sub

        Private Function GetSessionNavigationHistory() As List(Of String)
            Dim history As List(Of String) = TryCast(Me.Session(NavigationHistoryKey), List(Of String))
            If history Is Nothing Then
                history = New List(Of String)()
                Me.Session(NavigationHistoryKey) = history
            End If
            If Not IsPopupPage(Me.Request.RawUrl) Then
                While history.Count > 0 AndAlso IsPopupPage(history(history.Count - 1))
                    history.RemoveAt(history.Count - 1)
                End While
            End If
            Return history
        End Function

        Private Function IsPopupPage(ByVal url As String) As Boolean
            Return Decrypt(HttpUtility.ParseQueryString(url.Substring(url.IndexOf("?"c) + 1))("RedirectStyle")) = "Popup"
        End Function

        ''' <summary>
        ''' Adds url as the current page. Coming back to a page already in the history drops the
        ''' pages after it.
        ''' </summary>
        Private Sub AddToSessionNavigationHistory(ByVal url As String)
            Dim history As List(Of String) = GetSessionNavigationHistory()
            Dim at As Integer = history.LastIndexOf(url)
            If at >= 0 Then
                history.RemoveRange(at + 1, history.Count - at - 1)
                Return
            End If
            history.Add(url)
            If history.Count > NavigationHistoryLength Then
                history.RemoveAt(0)
            End If
        End Sub

        Public Sub RemoveCurrentRequestFromSessionNavigationHistory()
            Dim history As List(Of String) = GetSessionNavigationHistory()
            If history.Count > 0 AndAlso history(history.Count - 1) = Me.Request.RawUrl Then
                history.RemoveAt(history.Count - 1)
            End If
        End Sub

        Public Sub RedirectBack()
            RedirectBack(False)
        End Sub

        ''' <summary>
        ''' Redirects to the page visited before this one; skipSignInPage also passes over the
        ''' sign-in pages before it (coming back from signing in). Without such a page, goes to the
        ''' application's root.
        ''' </summary>
        Public Sub RedirectBack(ByVal skipSignInPage As Boolean)
            Dim history As List(Of String) = GetSessionNavigationHistory()
            RemoveCurrentRequestFromSessionNavigationHistory()
            If skipSignInPage Then
                Dim signInPath As String = VirtualPathUtility.ToAbsolute(ApplicationSettings.Current.MobileSignInPageUrl)
                While history.Count > 0 AndAlso history(history.Count - 1).StartsWith(signInPath, StringComparison.OrdinalIgnoreCase)
                    history.RemoveAt(history.Count - 1)
                End While
            End If
            If history.Count = 0 Then
                Me.Response.Redirect("~/")
            Else
                Me.Response.Redirect(history(history.Count - 1))
            End If
        End Sub

#End Region

    End Class

End Namespace
