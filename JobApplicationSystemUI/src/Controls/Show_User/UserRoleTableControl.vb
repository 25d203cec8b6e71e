#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_User


#Region "Section 1: Do not modify this section."

''' <summary>
''' Rows set DataChanged and ResetData on this control after a save or delete, so the table reloads
''' its rows. It adds nothing to BaseUserRoleTableControl.
''' </summary>
Public Class UserRoleTableControl
        Inherits BaseUserRoleTableControl

        ' The BaseUserRoleTableControl implements the LoadData, DataBind and other
        ' methods to load and display the data in a table control.

        ' This is the ideal place to add your code customizations. For example, you can override the LoadData, 
        ' CreateWhereClause, DataBind, SaveData, GetUIData, and Validate methods.
        

End Class

#End Region

  
End Namespace
