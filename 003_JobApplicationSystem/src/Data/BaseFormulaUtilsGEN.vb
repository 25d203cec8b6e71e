Imports BaseClasses.Data

Namespace Data

    ''' <summary>
    ''' Shared helpers for formula results, reached through BaseFormulaUtils.
    ''' </summary>
    Public Class BaseFormulaUtilsGEN

        ''' <summary>
        ''' Applies a .NET format pattern (e.g. "N0", "d") to a number or date; any other value,
        ''' and any value with an empty pattern, gives its ToString. Nothing gives "".
        ''' </summary>
        Public Shared Function Format(ByVal value As Object, ByVal formatPattern As String) As String
            If value Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(formatPattern) AndAlso TypeOf value Is IFormattable Then
                Return CType(value, IFormattable).ToString(formatPattern, System.Globalization.CultureInfo.CurrentCulture)
            End If
            Return value.ToString()
        End Function

        ''' <summary>
        ''' Evaluates the formula against the record; a Nothing result gives "".
        ''' </summary>
        Public Shared Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Dim evaluator As New FormulaEvaluator()
            evaluator.DataSource = dataSourceForEvaluate
            Dim result As Object = evaluator.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            Return result.ToString()
        End Function

    End Class
End Namespace
