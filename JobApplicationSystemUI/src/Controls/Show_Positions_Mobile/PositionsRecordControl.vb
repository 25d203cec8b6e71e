Option Strict On
Imports Microsoft.VisualBasic
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports Recaptcha
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls.Show_Positions_Mobile


#Region "Section 1: Do not change this section."

  ''' <summary>
  ''' Declares the positions record control as an empty subclass, so its loading, binding and saving
  ''' all come from BasePositionsRecordControl.
  ''' </summary>
  Public Class PositionsRecordControl
    Inherits BasePositionsRecordControl

  End Class

#End Region

End Namespace
