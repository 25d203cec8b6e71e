#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_Role
  
''' <summary>
''' Adds nothing of its own, so every row behaviour comes from BaseUserRoleTableControlRow. The
''' delete handler casts the row to this type before handing it to the parent table.
''' </summary>
Public Class UserRoleTableControlRow
		Inherits BaseUserRoleTableControlRow
        ' The BaseUserRoleTableControlRow implements code for a ROW within
        ' the UserRoleTableControl table.  The BaseUserRoleTableControlRow implements the DataBind and SaveData methods.
        ' The BaseUserRoleTableControlRow handles events raised by the controls in each UserRoleTableControlRow row
        ' represented as SELECT and IMAGE controls with the onChange() or onClick() event attributes.
        ' The rendering (format) of the row is handled by the UserRoleTableControlRow.ascx template.  
  
    End Class
   
End Namespace
