' Declares EmploymentHistoryTableControl with no members of its own, so it inherits all its
' behaviour from BaseEmploymentHistoryTableControl.
Namespace Controls.Add_Applications

Public Class EmploymentHistoryTableControl
    Inherits BaseEmploymentHistoryTableControl

End Class

End Namespace
