Namespace Controls.Show_JobOpenings

  ''' <summary>
  ''' Declares nothing itself, so all record behaviour comes from BaseJobOpeningsRecordControl.
  ''' </summary>
  Public Class JobOpeningsRecordControl
    Inherits BaseJobOpeningsRecordControl

  ' Use this class to add event-handlers to the page, or add new methods to the class.

  End Class

End Namespace
