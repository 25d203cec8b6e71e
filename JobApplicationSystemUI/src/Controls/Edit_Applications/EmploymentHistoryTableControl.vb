' EmploymentHistoryTableControl declares no members and keeps BaseEmploymentHistoryTableControl's
' behavior unchanged.
Imports System.Web
Imports System.Web.UI.WebControls

Namespace Controls.Edit_Applications

Public Class EmploymentHistoryTableControl
  Inherits BaseEmploymentHistoryTableControl


End Class

End Namespace
