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

  
Namespace Controls.Group_By_JobOpenings_Table 


#Region "Control Class: JobOpeningsTableControl"

'
' Summary description for JobOpeningsTableControl.
'
Public Class JobOpeningsTableControl
    Inherits BaseJobOpeningsTableControl

End Class
  
#End Region

End Namespace
