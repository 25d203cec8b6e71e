' EducationTableControl declares no members of its own and keeps BaseEducationTableControl's
' behavior unchanged.
Imports System.Web
Imports System.Web.UI.WebControls

Namespace Controls.Edit_Applications

Public Class EducationTableControl
  Inherits BaseEducationTableControl


End Class

End Namespace
