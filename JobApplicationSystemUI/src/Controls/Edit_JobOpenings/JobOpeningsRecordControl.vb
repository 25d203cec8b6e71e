#Region "Imports statements"

Imports JobApplicationSystem.UI.Controls.Edit_JobOpenings
Imports Recaptcha
Imports JobApplicationSystem.BusinessLogicLayer

#End Region

Namespace Controls.Edit_JobOpenings

#Region "JobOpeningsRecordControl Class"

    ''' <summary>
    ''' The JobOpeningsRecordControl control class.
    ''' </summary>
    Public Class JobOpeningsRecordControl
        Inherits BaseJobOpeningsRecordControl
    End Class

#End Region
End Namespace
