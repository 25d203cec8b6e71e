' Row control for an applications record that adds only an empty constructor, so all of its
' behaviour comes from BaseApplicationsRecordControl.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils

#End Region

  
Namespace Controls.Show_Applications_Mobile

Public Class ApplicationsRecordControl
        Inherits BaseApplicationsRecordControl
    	
        Public Sub New()
        End Sub

    End Class
    
End Namespace
