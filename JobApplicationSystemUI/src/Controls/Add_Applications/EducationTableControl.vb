' Declares EducationTableControl with no members of its own, so it inherits all its behaviour from
' BaseEducationTableControl.
Namespace Controls.Add_Applications

Public Class EducationTableControl
    Inherits BaseEducationTableControl

End Class

End Namespace
