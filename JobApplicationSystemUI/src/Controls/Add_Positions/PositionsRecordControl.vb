' Empty record control inheriting all its behaviour from BasePositionsRecordControl.
Namespace Controls.Add_Positions

Public Class PositionsRecordControl
        Inherits BasePositionsRecordControl
End Class

End Namespace
