Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Data

Namespace Controls.Edit_JobOpenings_Mobile

    ''' <summary>
    ''' Declares no members of its own, so every load, bind and save call on this control resolves
    ''' to BaseJobOpeningsRecordControl.
    ''' </summary>
    Public Class JobOpeningsRecordControl
        Inherits BaseJobOpeningsRecordControl

    End Class

End Namespace
