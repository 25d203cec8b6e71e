Namespace Controls.Add_Applications

Partial Public Class EmploymentHistoryTableControlRow
    Inherits BaseEmploymentHistoryTableControlRow

End Class

End Namespace
