' Declares PositionsSqlTable, which adds nothing to BasePositionsSqlTable and inherits all its
' members.
Option Strict Off
Option Explicit On


Namespace Data

Public Class PositionsSqlTable
	Inherits BasePositionsSqlTable
End Class

End Namespace
