Option Strict On
Option Explicit On

Namespace Controls.Show_JobOpenings_Mobile

Public Class ApplicationsTableControlRow
    Inherits BaseApplicationsTableControlRow
End Class
End Namespace

Namespace Controls.Show_JobOpenings_Mobile

Public Class ApplicationsTableControl
    Inherits BaseApplicationsTableControl
End Class
End Namespace

Namespace Controls.Show_JobOpenings_Mobile

Public Class JobOpeningsRecordControl
    Inherits BaseJobOpeningsRecordControl
End Class
End Namespace


Partial Public Class Show_JobOpenings_Mobile

    '''<summary>
    '''ApplicationsTableControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ApplicationsTableControl As JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.ApplicationsTableControl

    '''<summary>
    '''CancelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''DeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DeleteButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''DepartmentID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DepartmentID As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''DepartmentIDLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DepartmentIDLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Description As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DescriptionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents DescriptionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''EditButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents EditButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ExpirationDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ExpirationDate As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ExpirationDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ExpirationDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''JobOpeningsRecordControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents JobOpeningsRecordControl As JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.JobOpeningsRecordControl

    '''<summary>
    '''JobPosition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents JobPosition As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''JobPositionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents JobPositionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OpenDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OpenDate As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''OpenDateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents OpenDateLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Pagination control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Pagination As PaginationMobile

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
