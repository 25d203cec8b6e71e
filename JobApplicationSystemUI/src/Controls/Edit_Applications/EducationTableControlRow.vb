' EducationTableControlRow adds nothing, so every behavior it has comes from
' BaseEducationTableControlRow.
Imports System.Web.UI.WebControls

Namespace Controls.Edit_Applications

Public Class EducationTableControlRow
  Inherits BaseEducationTableControlRow

End Class

End Namespace
