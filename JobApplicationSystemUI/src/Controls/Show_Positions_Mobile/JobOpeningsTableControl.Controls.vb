Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Show_Positions_Mobile


#Region "Section 1: Do not modify this section."

  ''' <summary>
  ''' Declares the job openings row and table controls as empty subclasses, so all of their behavior
  ''' comes from the base classes they inherit.
  ''' </summary>
  Public Class JobOpeningsTableControlRow
    Inherits BaseJobOpeningsTableControlRow
  End Class

  Public Class JobOpeningsTableControl
    Inherits BaseJobOpeningsTableControl
  End Class

#End Region

End Namespace
