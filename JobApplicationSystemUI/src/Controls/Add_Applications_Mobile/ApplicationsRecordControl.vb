Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem
Imports System.Web.UI
Imports BaseClasses.Data
Imports JobApplicationSystem.Data

Namespace Controls.Add_Applications_Mobile

Public Class ApplicationsRecordControl
    Inherits BaseApplicationsRecordControl

' This is a dummy class to facilitate overrides in the generated classes.
End Class

End Namespace
