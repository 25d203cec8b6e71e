' Declares ApplicationsRecordControl with no members of its own, so it inherits all its behaviour
' from BaseApplicationsRecordControl.
Namespace Controls.Add_Applications

Public Class ApplicationsRecordControl
    Inherits BaseApplicationsRecordControl

End Class

End Namespace
