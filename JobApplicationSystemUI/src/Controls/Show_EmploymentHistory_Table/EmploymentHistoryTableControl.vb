Namespace Controls.Show_EmploymentHistory_Table
''' <summary>
''' The EmploymentHistoryTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class EmploymentHistoryTableControl

    Inherits BaseEmploymentHistoryTableControl

    
End Class

End Namespace
