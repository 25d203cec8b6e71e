' ApplicationsRecordControl adds no members, so all of its behavior comes unchanged from
' BaseApplicationsRecordControl.
Imports System.Web
Imports System.Web.UI.WebControls

Namespace Controls.Edit_Applications

Public Class ApplicationsRecordControl
  Inherits BaseApplicationsRecordControl

End Class

End Namespace
