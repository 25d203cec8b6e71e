#Region " Imports statements "


Option Strict On
Imports System.Web.UI.WebControls

Imports BaseClasses.Data
Imports BaseClasses.Web.UI
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_Education_Mobile

#Region " EducationRecordControl class "

''' <summary>
''' Adds no members of its own, so all behavior of this control comes from the inherited
''' BaseEducationRecordControl.
''' </summary>
Public Class EducationRecordControl
 Inherits BaseEducationRecordControl


End Class

#End Region

End Namespace
