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


#Region "Control Class: ApplicationsTableControlRow"

'
' Displays a single record in the same view as a row of the ApplicationsTableControl along with action controls.
'
Public Class ApplicationsTableControlRow
    Inherits BaseApplicationsTableControlRow

End Class
  
#End Region

End Namespace
