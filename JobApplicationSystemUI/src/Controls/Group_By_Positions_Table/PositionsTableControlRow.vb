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

  
Namespace Controls.Group_By_Positions_Table 


#Region "Control Class: PositionsTableControlRow"

'
' Displays a single record in the same view as a row of the PositionsTableControl along with action controls.
'
Public Class PositionsTableControlRow
    Inherits BasePositionsTableControlRow

End Class
  
#End Region

End Namespace
