Namespace Controls.Show_Positions_Table_Mobile
'
' Derived from BasePositionsTableControlRow.
'
Public Class PositionsTableControlRow
      Inherits BasePositionsTableControlRow

End Class
End Namespace
