''' <summary>
''' What the sign-in page knows about one sign-in: the user name and password typed or read from
''' the cookies, and the remember-me and automatic sign-in choices.
''' </summary>
Public Class SignInState

    Public UserName As String
    Public Password As String
    Public LoginPassword As String
    Public OriginalUserName As String
    Public OriginalPassword As String
    Public OriginalRememberUser As String
    Public OriginalRememberPassword As String

    Public IsUNToRemember As Boolean
    Public IsPassToRemember As Boolean
    Public IsAutoLogin As Boolean
    Public IsCancelled As Boolean

End Class
