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
''' Declares no members of its own. Every event handler, binding step and data operation for an
''' employment history row is inherited from BaseEmploymentHistoryTableControlRow, and overrides
''' added here take precedence over it.
''' </summary>
Public Class EmploymentHistoryTableControlRow
        Inherits BaseEmploymentHistoryTableControlRow

  
#Region "Section 1: Do not modify this section."

    ' The BaseEmploymentHistoryTableControlRow implements code for a ROW within the
    ' EmploymentHistoryTableControl table.
    ' 
    ' This class is intended so you can add your own code and methods to the 
    ' Row without it being overridden when code is regenerated.
    '
    ' Note: the Init, Load, DataBind, and PreRender (and other events) can be
    ' implemented here or in the BaseEmploymentHistoryTableControlRow class,
    ' depending on your needs.
    '


#End Region


End Class

End Namespace
