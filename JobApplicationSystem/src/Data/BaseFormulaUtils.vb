Namespace Data

''' <summary>
''' Adds nothing of its own; every shared formula helper comes from BaseFormulaUtilsGEN.
''' </summary>
Public Class BaseFormulaUtils
	Inherits BaseFormulaUtilsGEN
End Class
End Namespace
