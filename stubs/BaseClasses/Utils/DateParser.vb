' Stand-in for the runtime library BaseClasses, which is not to be had: reading dates.
Imports System.Globalization

Namespace BaseClasses.Utils
    Public Class DateParser
        ''' <summary>The date in text, written in the given .NET format (any usual form when it does not match).</summary>
        Public Shared Function ParseDate(ByVal text As String, ByVal format As String) As DateTime
            Dim result As DateTime
            If DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, result) Then
                Return result
            End If
            Return DateTime.Parse(text, CultureInfo.CurrentCulture)
        End Function
    End Class
End Namespace
