Namespace Controls.Show_JobOpenings

  ''' <summary>
  ''' Declares nothing itself, so all row behaviour comes from BaseApplicationsTableControlRow.
  ''' </summary>
  Public Class ApplicationsTableControlRow
    Inherits BaseApplicationsTableControlRow

    ' Use this class to add event-handlers to the row, or to add methods to the class.

  End Class

End Namespace
