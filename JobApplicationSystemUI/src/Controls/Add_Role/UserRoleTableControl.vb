#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_Role
  
''' <summary>
''' Rows find this control by the ID "UserRoleTableControl" and cast it to this type. They do this
''' to set DataChanged and ResetData after a save or delete.
''' </summary>
Public Class UserRoleTableControl
	Inherits BaseUserRoleTableControl
        ' The UserRoleTableControl class is the code portion of the UserRoleTableControl table type control.
        ' The UserRoleTableControl control class is responsible for rendering the web table and saving the table to the database.
        ' The UserRoleTableControl can be found on the WebPage(s):
             ' Dashboard.Controls.Add_Role.RoleRecordControl

End Class


End Namespace
