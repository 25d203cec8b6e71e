Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Partial Public Class Show_Role_Mobile

    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents DeleteButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents EditButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    Public WithEvents Pagination As Global.JobApplicationSystem.UI.PaginationMobile

    Public WithEvents RoleName As Global.System.Web.UI.WebControls.Literal

    Public WithEvents RoleNameLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents RoleRecordControl As JobApplicationSystem.UI.Controls.Show_Role_Mobile.RoleRecordControl

    Public WithEvents UserRoleTableControl As JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControl

    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
