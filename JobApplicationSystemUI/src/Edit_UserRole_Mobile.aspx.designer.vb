Option Strict On
Option Explicit On


Partial Public Class Edit_UserRole_Mobile

    '''<summary>
    '''CancelButton control.
    '''</summary>
    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''PageTitle control.
    '''</summary>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RoleID control.
    '''</summary>
    Public WithEvents RoleID As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RoleIDLabel control.
    '''</summary>
    Public WithEvents RoleIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''SaveButton control.
    '''</summary>
    Public WithEvents SaveButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''UserId0 control.
    '''</summary>
    Public WithEvents UserId0 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''UserIDLabel control.
    '''</summary>
    Public WithEvents UserIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''UserRoleRecordControl control.
    '''</summary>
    Public WithEvents UserRoleRecordControl As Global.JobApplicationSystem.UI.Controls.Edit_UserRole_Mobile.UserRoleRecordControl

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
