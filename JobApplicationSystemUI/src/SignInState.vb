''' <summary>
''' What the sign-in page knows about one sign-in: the user name and password typed or read from
''' the cookies, and the remember-me and automatic sign-in choices. The page makes a new object on
''' each request, so the values are kept in the session: a choice made on one postback (a check box)
''' is still there when the user signs in on the next.
''' </summary>
Public Class SignInState

    Private Property Item(ByVal name As String) As Object
        Get
            Return HttpContext.Current.Session("SignInState." & name)
        End Get
        Set(ByVal value As Object)
            HttpContext.Current.Session("SignInState." & name) = value
        End Set
    End Property

    Private Function Flag(ByVal name As String) As Boolean
        Return Item(name) IsNot Nothing AndAlso CBool(Item(name))
    End Function

    Public Property UserName() As String
        Get
            Return CStr(Item("UserName"))
        End Get
        Set(ByVal value As String)
            Item("UserName") = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return CStr(Item("Password"))
        End Get
        Set(ByVal value As String)
            Item("Password") = value
        End Set
    End Property

    Public Property LoginPassword() As String
        Get
            Return CStr(Item("LoginPassword"))
        End Get
        Set(ByVal value As String)
            Item("LoginPassword") = value
        End Set
    End Property

    Public Property OriginalUserName() As String
        Get
            Return CStr(Item("OriginalUserName"))
        End Get
        Set(ByVal value As String)
            Item("OriginalUserName") = value
        End Set
    End Property

    Public Property OriginalPassword() As String
        Get
            Return CStr(Item("OriginalPassword"))
        End Get
        Set(ByVal value As String)
            Item("OriginalPassword") = value
        End Set
    End Property

    Public Property OriginalRememberUser() As String
        Get
            Return CStr(Item("OriginalRememberUser"))
        End Get
        Set(ByVal value As String)
            Item("OriginalRememberUser") = value
        End Set
    End Property

    Public Property OriginalRememberPassword() As String
        Get
            Return CStr(Item("OriginalRememberPassword"))
        End Get
        Set(ByVal value As String)
            Item("OriginalRememberPassword") = value
        End Set
    End Property

    Public Property IsUNToRemember() As Boolean
        Get
            Return Flag("IsUNToRemember")
        End Get
        Set(ByVal value As Boolean)
            Item("IsUNToRemember") = value
        End Set
    End Property

    Public Property IsPassToRemember() As Boolean
        Get
            Return Flag("IsPassToRemember")
        End Get
        Set(ByVal value As Boolean)
            Item("IsPassToRemember") = value
        End Set
    End Property

    Public Property IsAutoLogin() As Boolean
        Get
            Return Item("IsAutoLogin") Is Nothing OrElse Flag("IsAutoLogin")
        End Get
        Set(ByVal value As Boolean)
            Item("IsAutoLogin") = value
        End Set
    End Property

    Public Property IsCancelled() As Boolean
        Get
            Return Flag("IsCancelled")
        End Get
        Set(ByVal value As Boolean)
            Item("IsCancelled") = value
        End Set
    End Property

End Class
