Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Namespace Controls.Show_Departments_Mobile

  ''' <summary>
  ''' Row subclass of BaseJobOpeningsTableControlRow with only an empty public constructor; all row
  ''' behaviour comes from the base.
  ''' </summary>
  Public Class JobOpeningsTableControlRow
    Inherits BaseJobOpeningsTableControlRow

    Public Sub New()
    End Sub
  End Class

End Namespace
