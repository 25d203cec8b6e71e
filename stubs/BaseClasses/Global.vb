' Stand-in for the runtime library BaseClasses, which is not to be had: the application class. A request
' for the signed-out page (SignedOutPageUrl / MobileSignedOutPageUrl in the settings) signs the user out and
' turns the automatic sign-in off.
Imports System.Web
Imports BaseClasses.Configuration
Imports BaseClasses.Utils

Namespace BaseClasses
    Public Class [Global]
        Inherits System.Web.HttpApplication

        Protected Overridable Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Public Overrides Sub Init()
            MyBase.Init()
            AddHandler Me.PostAcquireRequestState, AddressOf SignOutOnSignedOutPage
        End Sub

        Private Sub SignOutOnSignedOutPage(ByVal sender As Object, ByVal e As EventArgs)
            If Me.Context.Session Is Nothing Then Return
            Dim settings As ApplicationSettings = ApplicationSettings.Current
            If IsRequestFor(settings.SignedOutPageUrl) OrElse IsRequestFor(settings.MobileSignedOutPageUrl) Then
                Dim security As New SecurityControls()
                security.SignOut()
                NetUtils.SetCookie(NetUtils.CookieAutoLogin(), "False")
            End If
        End Sub

        ''' <summary>True when the request is for url's path and carries each of url's parameters with its value.</summary>
        Private Function IsRequestFor(ByVal url As String) As Boolean
            If String.IsNullOrEmpty(url) Then Return False
            Dim query As String = ""
            Dim path As String = url
            If url.Contains("?") Then
                path = url.Substring(0, url.IndexOf("?"c))
                query = url.Substring(url.IndexOf("?"c) + 1)
            End If
            If Not String.Equals(Me.Request.Path, path, StringComparison.OrdinalIgnoreCase) Then Return False
            Dim wanted As Specialized.NameValueCollection = HttpUtility.ParseQueryString(query)
            For Each key As String In wanted.AllKeys
                If Not String.Equals(Me.Request.QueryString(key), wanted(key), StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace
