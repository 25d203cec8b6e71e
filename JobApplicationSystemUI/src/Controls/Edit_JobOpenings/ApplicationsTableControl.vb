#Region "Imports statements"

Imports JobApplicationSystem.UI.Controls.Edit_JobOpenings
Imports JobApplicationSystem.BusinessLogicLayer

#End Region

Namespace Controls.Edit_JobOpenings

#Region "ApplicationsTableControl Class"

    ''' <summary>
    ''' Represents an Applications table control
    ''' </summary>
    Public Class ApplicationsTableControl
        Inherits BaseApplicationsTableControl

    End Class

#End Region

End Namespace
