Namespace Controls.Add_Applications

''' <summary>
''' Declares no members, so rows behave exactly as BaseEmploymentHistoryTableControlRow.
''' </summary>
Public Class EmploymentHistoryTableControlRow
    Inherits BaseEmploymentHistoryTableControlRow

End Class

End Namespace
