Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Data

Namespace Controls.Add_EmploymentHistory_Mobile
Partial Public Class EmploymentHistoryRecordControl

End Class
End Namespace
