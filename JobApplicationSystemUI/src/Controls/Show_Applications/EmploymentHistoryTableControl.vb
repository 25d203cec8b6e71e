#Region "Imports statements"

Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Applications 

''' <summary>
''' Declares no members of its own. Loading, paging and rendering of the employment history table
''' all come from BaseEmploymentHistoryTableControl, and overrides placed here replace them.
''' </summary>
Public Class EmploymentHistoryTableControl
        Inherits BaseEmploymentHistoryTableControl

  
#Region "Section 1: Do not modify this section."

      ' The implementation of the table control is in the BaseEmploymentHistoryTableControl
      ' class. In this class you can override the Load, LoadData, or Render functions or
      ' put any other custom code.

      ' This class is intended so you can add your own custom code
      ' without it being overwritten when code is regenerated.

#End Region

End Class

End Namespace
