#Region "Imports statements"

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Group_By_Applications_Table 


#Region "Control Class: EmploymentHistoryTableControl"

'
' Summary description for EmploymentHistoryTableControl.
'
Public Class EmploymentHistoryTableControl
    Inherits BaseEmploymentHistoryTableControl

End Class
  
#End Region

End Namespace
