' Stand-in for the runtime library BaseClasses, which is not to be had: cookies and HTML output helpers.
Imports System.Web

Namespace BaseClasses.Utils
    Public Class NetUtils

        Public Shared Function CookieUserName() As String
            Return "UserName"
        End Function

        Public Shared Function CookiePassword() As String
            Return "Password"
        End Function

        Public Shared Function CookieRememberName() As String
            Return "RememberName"
        End Function

        Public Shared Function CookieRememberPassword() As String
            Return "RememberPassword"
        End Function

        Public Shared Function CookieAutoLogin() As String
            Return "AutoLogin"
        End Function

        Public Shared Function CookieSelectedLanguage() As String
            Return "SelectedLanguage"
        End Function

        ''' <summary>The value of the request's cookie, or "" when there is none.</summary>
        Public Shared Function GetCookie(ByVal name As String) As String
            Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(name)
            If cookie Is Nothing OrElse cookie.Value Is Nothing Then Return ""
            Return HttpUtility.UrlDecode(cookie.Value)
        End Function

        ''' <summary>Sends a cookie that lasts a year; the rest of the request reads the new value, as under ASP.NET.</summary>
        Public Shared Sub SetCookie(ByVal name As String, ByVal value As String)
            Dim cookie As New HttpCookie(name, HttpUtility.UrlEncode(If(value, "")))
            cookie.Expires = DateTime.Now.AddYears(1)
            cookie.HttpOnly = True
            HttpContext.Current.Response.Cookies.Set(cookie)
            HttpContext.Current.Request.Cookies.Set(New HttpCookie(name, cookie.Value))
        End Sub

        ''' <summary>HTML-encoded text with its line breaks as &lt;br/&gt;.</summary>
        Public Shared Function EncodeStringForHtmlDisplay(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            Return HttpUtility.HtmlEncode(text).Replace(vbCrLf, "<br/>").Replace(vbLf, "<br/>")
        End Function

        ''' <summary>
        ''' Sends data (from offset onward) as a file download named fileName; the request is completed
        ''' afterwards when endResponse is True, and whatever the page writes after it is dropped (not ended
        ''' with End: under Mono its abort after a flush made the worker thread fail a later request).
        ''' </summary>
        Public Shared Sub WriteResponseBinaryAttachment(ByVal response As HttpResponse, ByVal fileName As String, ByVal data As Byte(), ByVal offset As Integer, ByVal endResponse As Boolean)
            response.Clear()
            response.ContentType = MimeMapping.GetMimeMapping(fileName)
            response.AddHeader("Content-Disposition", "attachment; filename=""" & fileName.Replace("""", "") & """")
            If data IsNot Nothing AndAlso offset < data.Length Then
                response.OutputStream.Write(data, offset, data.Length - offset)
            End If
            response.Flush()
            If endResponse Then
                response.SuppressContent = True
                HttpContext.Current.ApplicationInstance.CompleteRequest()
            End If
        End Sub

    End Class
End Namespace
