Namespace Controls.Show_JobOpenings

  ''' <summary>
  ''' Declares nothing itself, so all table behaviour comes from BaseApplicationsTableControl.
  ''' </summary>
  Public Class ApplicationsTableControl
    Inherits BaseApplicationsTableControl

    ' Use this class to add event-handlers to the table, or add new methods to the class.

  End Class

End Namespace
