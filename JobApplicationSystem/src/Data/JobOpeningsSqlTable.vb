Namespace Data

''' <summary>
''' Declares nothing of its own. All members come from BaseJobOpeningsSqlTable.
''' </summary>
Public Class JobOpeningsSqlTable
	Inherits BaseJobOpeningsSqlTable
End Class

End Namespace
