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
''' Overrides of BaseUserRoleTableControlRow's Overridable members go here. With none, the row
''' behaves exactly as the base class.
''' </summary>
Public Class UserRoleTableControlRow
        Inherits BaseUserRoleTableControlRow

        ' The BaseUserRoleTableControlRow implements the LoadData, DataBind and other
        ' methods to load and display the data in a table control row.

End Class

#End Region

  
End Namespace
