' Stand-in for the runtime library BaseClasses, which is not to be had: the application's settings, read
' from the <appSettings> section of web.config.
Imports System.Configuration
Imports System.Web

Namespace BaseClasses.Configuration
    Public Class ApplicationSettings

        Private Shared ReadOnly _current As New ApplicationSettings()

        Public Shared ReadOnly Property Current() As ApplicationSettings
            Get
                Return _current
            End Get
        End Property

        Private Shared Function Setting(ByVal key As String) As String
            Return If(ConfigurationManager.AppSettings(key), "")
        End Function

        ''' <summary>An application URL ("~/...") as a path from the server root.</summary>
        Private Shared Function Url(ByVal key As String) As String
            Dim value As String = Setting(key)
            If value.StartsWith("~/") Then
                Return AppRootPath_() & value.Substring(2)
            End If
            Return value
        End Function

        Private Shared Function AppRootPath_() As String
            Dim root As String = HttpRuntime.AppDomainAppVirtualPath
            If String.IsNullOrEmpty(root) Then root = "/"
            If Not root.EndsWith("/") Then root &= "/"
            Return root
        End Function

        ''' <summary>The application's path from the server root, ending in "/".</summary>
        Public ReadOnly Property AppRootPath() As String
            Get
                Return AppRootPath_()
            End Get
        End Property

        ''' <summary>None, ProprietorySecurity, ActiveDirectory or WindowsSecurity.</summary>
        Public ReadOnly Property AuthenticationType() As String
            Get
                Return Setting("AuthenticationType")
            End Get
        End Property

        ''' <summary>True when the application signs nobody in (AuthenticationType None).</summary>
        Public ReadOnly Property SecurityDisabled() As Boolean
            Get
                Return AuthenticationType = "None"
            End Get
        End Property

        Public ReadOnly Property CookieEncryptionKey() As String
            Get
                Return Setting("CookieEncryptionKey")
            End Get
        End Property

        ''' <summary>The key of the URL parameters' encryption.</summary>
        Public ReadOnly Property UrlEncryptionKey() As String
            Get
                Return Setting("UrlEncryptionKey")
            End Get
        End Property

        ''' <summary>The name of the application's resource file that lookups without an application name read.</summary>
        Public ReadOnly Property ApplicationName() As String
            Get
                Return Setting("ApplicationName")
            End Get
        End Property

        Public ReadOnly Property SignInPageUrl() As String
            Get
                Return Url("SignInPageUrl")
            End Get
        End Property

        Public ReadOnly Property MobileSignInPageUrl() As String
            Get
                Return Url("MobileSignInPageUrl")
            End Get
        End Property

        Public ReadOnly Property SignedOutPageUrl() As String
            Get
                Return Url("SignedOutPageUrl")
            End Get
        End Property

        Public ReadOnly Property MobileSignedOutPageUrl() As String
            Get
                Return Url("MobileSignedOutPageUrl")
            End Get
        End Property

        Public ReadOnly Property MobileForgotUserPageUrl() As String
            Get
                Return Url("MobileForgotUserPageUrl")
            End Get
        End Property

        Public ReadOnly Property ShowRememberUserCheckBox() As String
            Get
                Return Setting("ShowRememberUserCheckBox")
            End Get
        End Property

        Public ReadOnly Property ShowRememberPasswordCheckBox() As String
            Get
                Return Setting("ShowRememberPasswordCheckBox")
            End Get
        End Property

        Public ReadOnly Property ShowAutoSignInCheckBox() As String
            Get
                Return Setting("ShowAutoSignInCheckBox")
            End Get
        End Property

        ''' <summary>
        ''' The table of users (setting UserIdentityTable: the assembly-qualified name of a table class
        ''' with a shared Instance that implements IUserIdentityTable), or Nothing when none is named.
        ''' </summary>
        Public Function GetUserIdentityTable() As IUserIdentityTable
            Dim typeName As String = Setting("UserIdentityTable")
            If typeName = "" Then Return Nothing
            Dim t As Type = Type.GetType(typeName, True)
            Dim field As Reflection.FieldInfo = t.GetField("Instance", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If field IsNot Nothing Then Return CType(field.GetValue(Nothing), IUserIdentityTable)
            Return CType(t.GetProperty("Instance", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).GetValue(Nothing, Nothing), IUserIdentityTable)
        End Function

    End Class
End Namespace
