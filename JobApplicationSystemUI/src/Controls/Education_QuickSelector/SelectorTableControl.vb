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


#Region "Control Class: SelectorTableControl"

'
' Summary description for SelectorTableControl.
'
Public Class SelectorTableControl
    Inherits BaseSelectorTableControl

End Class
  
#End Region

End Namespace
