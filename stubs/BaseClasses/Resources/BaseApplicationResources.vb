' Stand-in for the runtime library BaseClasses, which is not to be had: lookup of the site's resource
' strings (App_GlobalResources/<name>.resx).
Imports System.Web
Imports BaseClasses.Configuration

Namespace BaseClasses.Resources
    Public Class BaseApplicationResources

        ''' <summary>
        ''' The text of key in the site's resources of appName (of the application named in the settings
        ''' when appName is Nothing or empty), else in the resources of BaseClasses; "" when neither has it.
        ''' </summary>
        Public Shared Function GetResourceValue(ByVal key As String, Optional ByVal appName As String = Nothing) As String
            If String.IsNullOrEmpty(appName) Then appName = ApplicationSettings.Current.ApplicationName
            Dim value As String = GetGlobalResource(appName, key)
            If value Is Nothing Then value = GetGlobalResource("BaseClasses", key)
            Return If(value, "")
        End Function

        Private Shared Function GetGlobalResource(ByVal className As String, ByVal key As String) As String
            If String.IsNullOrEmpty(className) OrElse String.IsNullOrEmpty(key) Then Return Nothing
            Try
                Return TryCast(HttpContext.GetGlobalResourceObject(className, key), String)
            Catch ex As Exception When TypeOf ex Is System.Resources.MissingManifestResourceException OrElse TypeOf ex Is InvalidOperationException
                ' The site has no resource file of this name.
                Return Nothing
            End Try
        End Function

    End Class

    Public Class AppResources
        Inherits BaseApplicationResources
    End Class
End Namespace
