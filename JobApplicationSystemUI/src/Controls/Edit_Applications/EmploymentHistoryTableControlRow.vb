' EmploymentHistoryTableControlRow adds nothing, so all of its behavior comes from
' BaseEmploymentHistoryTableControlRow.
Imports System.Web.UI.WebControls

Namespace Controls.Edit_Applications

Public Class EmploymentHistoryTableControlRow
  Inherits BaseEmploymentHistoryTableControlRow

End Class

End Namespace
