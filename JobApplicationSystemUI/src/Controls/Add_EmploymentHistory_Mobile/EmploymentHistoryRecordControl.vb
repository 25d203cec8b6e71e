Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Data.InformationSchema
Imports JobApplicationSystem.UI.Controls.Add_EmploymentHistory_Mobile


Namespace Controls.Add_EmploymentHistory_Mobile

Partial Public Class EmploymentHistoryRecordControl
    Inherits BaseEmploymentHistoryRecordControl
End Class
End Namespace
