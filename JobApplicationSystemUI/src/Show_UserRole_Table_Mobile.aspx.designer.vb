Option Strict On
Option Explicit On

Imports BaseClasses.Web.UI.WebControls


Partial Public Class Show_UserRole_Table_Mobile

    '''<summary>
    '''FilterButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents FilterButton As Global.JobApplicationSystem.UI.ThemeButtonMobile

    '''<summary>
    '''MenuButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents MenuButton As Global.JobApplicationSystem.UI.ThemeButtonMobile

    '''<summary>
    '''NewButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    '''<summary>
    '''Pagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Pagination As Global.JobApplicationSystem.UI.InfinitePaginationMobile

    '''<summary>
    '''RoleIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents RoleIDLabel As System.Web.UI.WebControls.Literal

    '''<summary>
    '''SortByLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents SortByLabel As System.Web.UI.WebControls.Label

    '''<summary>
    '''UserIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UserIDLabel As System.Web.UI.WebControls.Literal

    '''<summary>
    '''UserRoleTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents UserRoleTableControl As JobApplicationSystem.UI.Controls.Show_UserRole_Table_Mobile.UserRoleTableControl

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
End Class
