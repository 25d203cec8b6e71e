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
''' BaseEducationTableControlRow finds this table by the name "EducationTableControl" after a save
''' or delete, to set DataChanged and ResetData. Renaming it breaks that lookup.
''' </summary>
Public Class EducationTableControl
        Inherits BaseEducationTableControl

#Region "Section 1: Do not modify this section."

      ' The implementation of the table control is in the BaseEducationTableControl
      ' class. In this class you can override the Load, LoadData, or Render functions or
      ' put any other custom code.

      ' This class is intended so you can add your own custom code
      ' without it being overwritten when code is regenerated.

#End Region

End Class

End Namespace
