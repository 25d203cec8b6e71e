#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region


Namespace Controls.Show_UserRole_Mobile

  ''' <summary>
  ''' Adds no members of its own, so its loading, binding and saving all come from
  ''' BaseUserRoleRecordControl, as the page calls them.
  ''' </summary>
  Public Class UserRoleRecordControl
    Inherits BaseUserRoleRecordControl

#Region "Custom Methods"


#End Region


End Class

End Namespace
