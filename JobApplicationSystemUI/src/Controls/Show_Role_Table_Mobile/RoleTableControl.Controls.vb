#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Role_Table_Mobile


#Region " Class RoleTableControlRow "


  ''' <summary>
  ''' Adds no members of its own, so every behavior of a row comes from BaseRoleTableControlRow;
  ''' members declared here would extend or override that base.
  ''' </summary>
  Public Class RoleTableControlRow
    Inherits JobApplicationSystem.UI.Controls.Show_Role_Table_Mobile.BaseRoleTableControlRow


  End Class

#End Region

#Region " Class RoleTableControl "


  ''' <summary>
  ''' Declares nothing beyond its base, so the whole table behavior is inherited unchanged from
  ''' BaseRoleTableControl.
  ''' </summary>
  Public Class RoleTableControl
    Inherits JobApplicationSystem.UI.Controls.Show_Role_Table_Mobile.BaseRoleTableControl

  End Class

#End Region

End Namespace
