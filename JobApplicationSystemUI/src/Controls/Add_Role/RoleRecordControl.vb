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
''' Rows look this control up anywhere on the page by the ID "RoleRecordControl". A row save fails
''' with Err:NoParentRecId when it is absent or has no record.
''' </summary>
Public Class RoleRecordControl
	Inherits BaseRoleRecordControl
        ' The RoleRecordControl class is the code portion of the RoleRecordControl control.
        ' The RoleRecordControl control class is responsible for rendering the bound controls with
        ' the data context of a Role  record.
        ' The customizations to the appearance (layout) of the controls on the web page(s)
        ' this control can be found on are done in the control template: RoleRecordControl.ascx .

End Class


End Namespace
