#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Resources.BaseApplicationResources

#End Region

Namespace Controls.Edit_Role_Mobile

    Public Class RoleRecordControl
        Inherits BaseRoleRecordControl

        ' The BaseRoleRecordControl implements the LoadData, DataBind and other
        ' methods to load and display the data in a table control.

        ' This is the RoleRecordControl Class.
        ' 
        ' This was the table-level record control included in the Edit_Role_Mobile.aspx page.
        ' 
        ' To customize the appearance and style of this page change the RoleRecordControl.ascx file.
        ' To customize the properties, override the BaseRoleRecordControl properties.
        ' To add new event handlers or To override the Base event handlers 
        ' Override the BaseRoleRecordControl event handlers here.

    End Class
  
End Namespace
