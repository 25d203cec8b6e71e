Option Strict On
Option Explicit On


Partial Class Show_Positions_Table_Mobile
  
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
  Public WithEvents NewButton As Global.System.Web.UI.WebControls.ImageButton
  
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
  Public WithEvents Pagination As Global.JobApplicationSystem.UI.InfinitePaginationMobile
  
  '''<summary>
  '''PositionsTableControl control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents PositionsTableControl As Global.JobApplicationSystem.UI.Controls.Show_Positions_Table_Mobile.PositionsTableControl
  
  '''<summary>
  '''SearchButton control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents SearchButton As Global.JobApplicationSystem.UI.ThemeButtonMobile
  
  '''<summary>
  '''SearchText control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents SearchText As Global.System.Web.UI.WebControls.TextBox
  
  '''<summary>
  '''SortByLabel control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents SortByLabel As Global.System.Web.UI.WebControls.Label
  
  '''<summary>
  '''Title2 control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents Title2 As Global.System.Web.UI.WebControls.Literal
  
  '''<summary>
  '''TitleLabel control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents TitleLabel As Global.System.Web.UI.WebControls.Literal
  
  '''<summary>
  '''ValidationSummary1 control.
  '''</summary>
  '''<remarks>
  '''Auto-generated field.
  '''To modify move field declaration from designer file to code-behind file.
  '''</remarks>
  Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
End Class
