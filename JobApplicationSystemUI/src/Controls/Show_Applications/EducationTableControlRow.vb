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
''' Adds no members, so binding, saving, deleting and the edit redirect all come from
''' BaseEducationTableControlRow. Overrides placed here replace those Overridable methods.
''' </summary>
Public Class EducationTableControlRow
        Inherits BaseEducationTableControlRow

#Region "Section 1: Do not modify this section."

    ' The BaseEducationTableControlRow implements code for a ROW within the
    ' EducationTableControl table.
    ' 
    ' This class is intended so you can add your own code and methods to the 
    ' Row without it being overridden when code is regenerated.

#End Region


End Class

End Namespace
