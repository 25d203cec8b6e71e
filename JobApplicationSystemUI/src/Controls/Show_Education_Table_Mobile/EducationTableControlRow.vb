#Region "Imports statements"

Option Strict On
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

  
Namespace Controls.Show_Education_Table_Mobile
  
''' <summary>
''' Row subclass of BaseEducationTableControlRow with no members of its own, so each row of the
''' education grid behaves as its base class defines.
''' </summary>
Public Class EducationTableControlRow
        Inherits BaseEducationTableControlRow
#Region "Event Handlers"

#End Region

End Class

End Namespace
