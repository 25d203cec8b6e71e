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

  
Namespace Controls.Group_By_Departments_Table 


#Region "Control Class: PositionsTableControl"

'
' Summary description for PositionsTableControl.
'
Public Class PositionsTableControl
    Inherits BasePositionsTableControl

End Class
  
#End Region

End Namespace
