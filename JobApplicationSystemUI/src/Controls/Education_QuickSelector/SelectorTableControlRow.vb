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

  
Namespace Controls.Education_QuickSelector 


#Region "Control Class: SelectorTableControlRow"

'
' Displays a single record in the same view as a row of the SelectorTableControl along with action controls.
'
Public Class SelectorTableControlRow
    Inherits BaseSelectorTableControlRow

End Class
  
#End Region

End Namespace
