Namespace Controls.Show_EmploymentHistory
''' <summary>
''' The EmploymentHistoryRecordControl.
''' This file can be customized as desired.
''' </summary>
Public Class EmploymentHistoryRecordControl

    Inherits BaseEmploymentHistoryRecordControl

    
End Class

End Namespace
