#Region "Imports statements"

Imports JobApplicationSystem.UI.Controls.Edit_JobOpenings
Imports JobApplicationSystem.BusinessLogicLayer

#End Region

Namespace Controls.Edit_JobOpenings

#Region "ApplicationsTableControlRow Class"

    ''' <summary>
    ''' The ApplicationsTableControlRow record control class.
    ''' </summary>
    Public Class ApplicationsTableControlRow
        Inherits BaseApplicationsTableControlRow

    End Class

#End Region


End Namespace
