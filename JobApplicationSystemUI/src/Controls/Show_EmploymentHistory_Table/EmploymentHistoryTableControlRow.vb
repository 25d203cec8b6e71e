Namespace Controls.Show_EmploymentHistory_Table
''' <summary>
''' The EmploymentHistoryTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class EmploymentHistoryTableControlRow

    Inherits BaseEmploymentHistoryTableControlRow

    
End Class

End Namespace
