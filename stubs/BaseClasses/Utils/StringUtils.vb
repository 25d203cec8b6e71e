' Stand-in for the runtime library BaseClasses, which is not to be had: string helpers.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace BaseClasses.Utils
    Public Class StringUtils

        ''' <summary>Which side of the window is cut back to a word boundary.</summary>
        Public Enum Direction
            ''' <summary>The start stays; the end is cut back to the last whole word.</summary>
            Forward = 0
            ''' <summary>The end stays (finishing the word it falls in); the start moves to the next whole word.</summary>
            Backward = 1
            ''' <summary>Both ends are cut inward to whole words.</summary>
            Both = 2
        End Enum

        Public Shared Function InvariantLCase(ByVal s As String) As String
            If s Is Nothing Then Return Nothing
            Return s.ToLower(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function InvariantUCase(ByVal s As String) As String
            If s Is Nothing Then Return Nothing
            Return s.ToUpper(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function InvariantEquals(ByVal s1 As String, ByVal s2 As String, ByVal ignoreCase As Boolean) As Boolean
            If ignoreCase Then
                Return String.Equals(s1, s2, StringComparison.InvariantCultureIgnoreCase)
            End If
            Return String.Equals(s1, s2, StringComparison.InvariantCulture)
        End Function

        ''' <summary>
        ''' The text from startIndex up to endIndex (exclusive), with no word cut in half on the side(s)
        ''' the direction names. Indexes outside the text are clamped to it.
        ''' </summary>
        Public Shared Function GetSubstringWithWholeWords(ByVal s As String, ByVal startIndex As Integer, ByVal endIndex As Integer, Optional ByVal dir As Direction = Direction.Forward) As String
            If s Is Nothing Then Return Nothing
            If startIndex < 0 Then startIndex = 0
            If endIndex > s.Length Then endIndex = s.Length
            If startIndex >= endIndex Then Return ""

            If dir = Direction.Backward Then
                ' The fixed end finishes the word it falls in.
                While endIndex < s.Length AndAlso Not Char.IsWhiteSpace(s(endIndex)) AndAlso Not Char.IsWhiteSpace(s(endIndex - 1))
                    endIndex += 1
                End While
            Else
                ' The end is cut back to the last word boundary inside the window.
                If endIndex < s.Length AndAlso Not Char.IsWhiteSpace(s(endIndex)) AndAlso Not Char.IsWhiteSpace(s(endIndex - 1)) Then
                    Dim cut As Integer = s.LastIndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, endIndex - 1, endIndex - startIndex)
                    If cut > startIndex Then endIndex = cut
                End If
            End If

            If dir <> Direction.Forward Then
                ' The start moves to the beginning of the next whole word inside the window.
                If startIndex > 0 AndAlso Not Char.IsWhiteSpace(s(startIndex - 1)) AndAlso Not Char.IsWhiteSpace(s(startIndex)) Then
                    Dim cut As Integer = s.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, startIndex, endIndex - startIndex)
                    If cut >= 0 AndAlso cut + 1 < endIndex Then startIndex = cut + 1
                End If
            End If

            Return s.Substring(startIndex, endIndex - startIndex).Trim()
        End Function

        ''' <summary>The text of an HTML fragment: tags dropped, line breaks kept, entities decoded.</summary>
        Public Shared Function ConvertHTMLToPlainText(ByVal html As String) As String
            If html Is Nothing Then Return Nothing
            Dim text As String = Regex.Replace(html, "<\s*br\s*/?\s*>|<\s*/\s*p\s*>", vbCrLf, RegexOptions.IgnoreCase)
            text = Regex.Replace(text, "<[^>]*>", "")
            Return System.Web.HttpUtility.HtmlDecode(text)
        End Function

    End Class
End Namespace
