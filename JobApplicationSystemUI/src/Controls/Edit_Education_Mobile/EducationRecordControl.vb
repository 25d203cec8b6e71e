#Region "Imports statements"


Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_Education_Mobile

    ''' <summary>
    ''' Adds no members of its own, so all loading, binding and saving behavior comes from
    ''' BaseEducationRecordControl.
    ''' </summary>
    Public Class EducationRecordControl
        Inherits BaseEducationRecordControl

    End Class

End Namespace
