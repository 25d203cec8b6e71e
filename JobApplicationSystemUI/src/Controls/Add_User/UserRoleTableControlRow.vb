#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_User

#Region "Section 1: Do not modify this section."

''' <summary>
''' Row control for one user-role record. Binding, saving and deletion are inherited from
''' BaseUserRoleTableControlRow, so overrides placed here replace that behaviour.
''' </summary>
Public Class UserRoleTableControlRow
        Inherits BaseUserRoleTableControlRow
      
        ' The BaseUserRoleTableControlRow implements the DataBinding functionality
        ' for this UserControl.
      
        ' This is where you put the functionality of your UserControl.
        ' Developing UserControls, Part III
        ' http://www.15seconds.com/issue/020220.htm
      
End Class

#End Region
  
End Namespace
