#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_User
  
''' <summary>
''' Table holding UserRoleTableControlRow rows. Rows set its DataChanged and ResetData flags after a
''' save or delete so that it reloads.
''' </summary>
Public Class UserRoleTableControl
        Inherits BaseUserRoleTableControl
        ' The BaseUserRoleTableControl class implements the LoadData, DataBind and other
        ' methods to load and display the data in a table control.

        ' This is where you put the functionality of your UserControl.
    
End Class

End Namespace
