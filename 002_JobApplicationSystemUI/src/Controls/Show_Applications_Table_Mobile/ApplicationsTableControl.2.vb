#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports BaseClasses.Web.UI.WebControls

#End Region

  
Namespace Controls.Show_Applications_Table_Mobile

#Region "Section 1: Do not modify this section."

Partial Public Class ApplicationsTableControl
        Inherits BaseApplicationsTableControl
    
#End Region

#Region "Section 3: You may safely modify the code in this section."

   

#End Region

  
End Class

  
End Namespace
