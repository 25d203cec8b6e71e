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

        ''' <summary>
        ''' A map of the location (an address), width by height pixels: the maps site's embedded map of
        ''' it, at the zoom level (1 to 21) and of the map type ("m" map, "k" satellite, "h" hybrid,
        ''' "p" terrain) when given.
        ''' </summary>
        Public Shared Function GoogleMap(ByVal location As String, ByVal width As Integer, ByVal height As Integer, ByVal zoom As Object, ByVal mapType As Object) As String
            Dim url As String = "https://maps.google.com/maps?output=embed&q=" & System.Web.HttpUtility.UrlEncode(location)
            If zoom IsNot Nothing Then
                url &= "&z=" & System.Web.HttpUtility.UrlEncode(zoom.ToString())
            End If
            If mapType IsNot Nothing Then
                url &= "&t=" & System.Web.HttpUtility.UrlEncode(mapType.ToString())
            End If
            Return "<iframe class=""map"" width=""" & width & """ height=""" & height & """ frameborder=""0"" src=""" & System.Web.HttpUtility.HtmlAttributeEncode(url) & """></iframe>"
        End Function

    End Class
End Namespace
