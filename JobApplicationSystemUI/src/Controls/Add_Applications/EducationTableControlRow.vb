' Declares EducationTableControlRow with no members of its own, so it inherits all its behaviour
' from BaseEducationTableControlRow.
Namespace Controls.Add_Applications

Public Class EducationTableControlRow
    Inherits BaseEducationTableControlRow

End Class

End Namespace
