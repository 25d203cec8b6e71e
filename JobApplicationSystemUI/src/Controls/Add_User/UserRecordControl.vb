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


#End Region

  
Namespace Controls.Add_User

''' <summary>
''' Parent user record. Rows find it by the ID "UserRecordControl" and copy its UserId0 into each
''' role they save.
''' </summary>
Public Class UserRecordControl
    Inherits BaseUserRecordControl
  
    ' The BaseUserRecordControl class implements the LoadData, DataBind and other
    ' methods to load and display the data in a table control.

    ' This is where you put the functionality of your UserControl.
    
End Class
      
End Namespace
