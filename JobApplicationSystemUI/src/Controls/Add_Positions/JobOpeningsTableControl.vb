' Empty table control whose behaviour all comes from BaseJobOpeningsTableControl.
Namespace Controls.Add_Positions

Public Class JobOpeningsTableControl
        Inherits BaseJobOpeningsTableControl
End Class

End Namespace
