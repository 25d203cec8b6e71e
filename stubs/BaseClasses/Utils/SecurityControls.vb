' Stand-in for the runtime library BaseClasses, which is not to be had: signing in and out, and the
' signed-in user's name and roles (a page's CurrentSecurity).
Imports System.Web
Imports BaseClasses.Configuration

Namespace BaseClasses.Utils
    Public Class SecurityControls

        Private Const UserNameKey As String = "BaseClasses.Security.UserName"
        Private Const UserRolesKey As String = "BaseClasses.Security.UserRoles"

        ''' <summary>
        ''' Signs the user in when the identity table holds exactly one user with this name and
        ''' password, keeping the user's name and roles in the session. Otherwise returns False,
        ''' with invalidMessage left as it is.
        ''' </summary>
        Public Function SetLoginInfo(ByVal userName As String, ByVal password As String, ByRef invalidMessage As String) As Boolean
            SignOut()
            Dim table As IUserIdentityTable = ApplicationSettings.Current.GetUserIdentityTable()
            If table Is Nothing OrElse String.IsNullOrEmpty(userName) Then Return False

            Dim users As ArrayList = table.GetRecordList(userName, If(password, ""), Nothing, Nothing, 0, 2)
            If users Is Nothing OrElse users.Count <> 1 Then Return False

            Dim user As IUserIdentityRecord = CType(users(0), IUserIdentityRecord)
            Dim roles As String() = user.GetUserRoles()
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            session(UserNameKey) = user.GetUserName()
            session(UserRolesKey) = If(roles, New String() {})
            Return True
        End Function

        ''' <summary>The signed-in user's name, or "" when nobody is signed in.</summary>
        Public Function GetUserStatus() As String
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            If session Is Nothing Then Return ""
            Return If(CStr(session(UserNameKey)), "")
        End Function

        ''' <summary>Forgets the signed-in user (the signed-out page calls it).</summary>
        Public Sub SignOut()
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            If session Is Nothing Then Return
            session.Remove(UserNameKey)
            session.Remove(UserRolesKey)
        End Sub

        ''' <summary>True when the signed-in user has one of the roles.</summary>
        Public Shared Function IsUserInRole(ByVal context As HttpContext, ByVal roles As IList) As Boolean
            If context Is Nothing OrElse context.Session Is Nothing OrElse roles Is Nothing Then Return False
            Dim userRoles As String() = TryCast(context.Session(UserRolesKey), String())
            If userRoles Is Nothing Then Return False
            For Each role As Object In roles
                For Each userRole As String In userRoles
                    If String.Equals(CStr(role), userRole, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            Next
            Return False
        End Function

    End Class
End Namespace
