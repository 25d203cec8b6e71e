''' <summary>
''' Medium pager.
''' </summary>
Public Interface IPaginationMedium

    Sub LoadData()

    ''' <summary>
    ''' includeDS is handed on with the record, format and variables; what it changes is left to the
    ''' implementation.
    ''' </summary>
    Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

    Function GetCurrentPageSize() As Integer

End Interface
