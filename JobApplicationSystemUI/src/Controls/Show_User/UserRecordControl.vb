' Declares UserRecordControl with nothing added to BaseUserRecordControl; the user-role row's
' SaveData finds it by ID and copies its UserId0.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data



#End Region

  
Namespace Controls.Show_User


#Region "Section 1: Do not modify this section."

Public Class UserRecordControl
        Inherits BaseUserRecordControl


End Class

#End Region

  
End Namespace
