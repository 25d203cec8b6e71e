' Empty row subclass inheriting all its behaviour from BaseJobOpeningsTableControlRow.
Namespace Controls.Add_Positions

Public Class JobOpeningsTableControlRow
        Inherits BaseJobOpeningsTableControlRow
End Class

End Namespace
