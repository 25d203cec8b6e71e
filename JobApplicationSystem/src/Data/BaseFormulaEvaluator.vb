Imports System.Collections.Generic
Imports System.Text
Imports System.Web.UI
Imports BaseClasses.Data

Namespace Data

    ''' <summary>
    ''' Evaluates the formulas the application hands it: the display formulas of foreign keys
    ''' (e.g. "= Lastname + "", "" + Firstname") and the formulas of the pages (e.g. URL("Name")).
    ''' A formula, after an optional leading "=", is one or more terms joined by "+", which
    ''' concatenates their text. A term is a string literal in double quotes, URL("name") (that
    ''' parameter of the current request's query string, decrypted), or a name: a column of DataSource by its
    ''' code name, else a variable, else the calling control or the one of its parents with that ID.
    ''' A name may be followed by .Method(term, ...), which calls that method of its value (e.g.
    ''' SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)). Names match
    ''' without regard to case. A single term gives its value, several give a String.
    ''' </summary>
    Public Class BaseFormulaEvaluator

        Private _Variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _DataSource As BaseRecord
        Private _CallingControl As Control

        Public Sub New(ByVal callingControl As Control)
            Me._CallingControl = callingControl
        End Sub

        ''' <summary>
        ''' The object that holds the variables a formula can name; the evaluator itself.
        ''' </summary>
        Public ReadOnly Property Evaluator() As BaseFormulaEvaluator
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Variables() As IDictionary(Of String, Object)
            Get
                Return Me._Variables
            End Get
        End Property

        ''' <summary>
        ''' The record whose columns a formula names.
        ''' </summary>
        Public Property DataSource() As BaseRecord
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As BaseRecord)
                Me._DataSource = value
            End Set
        End Property

        Public Property CallingControl() As Control
            Get
                Return Me._CallingControl
            End Get
            Set(ByVal value As Control)
                Me._CallingControl = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for an empty formula; throws a FormatException for text it cannot read
        ''' and for a name that is neither a column nor a variable.
        ''' </summary>
        Public Function Evaluate(ByVal formula As String) As Object
            If String.IsNullOrEmpty(formula) Then
                Return Nothing
            End If
            Dim text As String = formula.Trim()
            If text.StartsWith("=") Then
                text = text.Substring(1)
            End If
            Dim pos As Integer = 0
            Dim values As New List(Of Object)
            Do
                values.Add(Me.ReadTerm(text, pos))
                SkipSpaces(text, pos)
                If pos >= text.Length Then
                    Exit Do
                End If
                If text(pos) <> "+"c Then
                    Throw New FormatException("Unexpected '" & text(pos) & "' in formula: " & formula)
                End If
                pos += 1
            Loop
            If values.Count = 1 Then
                Return values(0)
            End If
            Dim result As New StringBuilder()
            For Each value As Object In values
                If value IsNot Nothing Then
                    result.Append(value.ToString())
                End If
            Next
            Return result.ToString()
        End Function

        Private Function ReadTerm(ByVal text As String, ByRef pos As Integer) As Object
            SkipSpaces(text, pos)
            If pos < text.Length AndAlso text(pos) = """"c Then
                Return ReadString(text, pos)
            End If
            Dim start As Integer = pos
            While pos < text.Length AndAlso (Char.IsLetterOrDigit(text(pos)) OrElse text(pos) = "_"c)
                pos += 1
            End While
            If pos = start Then
                Throw New FormatException("Name or string expected at position " & pos & " of formula: " & text)
            End If
            Dim name As String = text.Substring(start, pos - start)
            SkipSpaces(text, pos)
            Dim number As Integer
            If Integer.TryParse(name, number) Then
                Return number
            ElseIf String.Equals(name, "null", StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            ElseIf pos < text.Length AndAlso text(pos) = "("c AndAlso Not String.Equals(name, "URL", StringComparison.OrdinalIgnoreCase) Then
                Return Me.CallFunction(name, text, pos)
            End If
            If pos < text.Length AndAlso text(pos) = "("c AndAlso String.Equals(name, "URL", StringComparison.OrdinalIgnoreCase) Then
                pos += 1
                SkipSpaces(text, pos)
                Dim parameter As String = ReadString(text, pos)
                SkipSpaces(text, pos)
                If pos >= text.Length OrElse text(pos) <> ")"c Then
                    Throw New FormatException("')' expected in formula: " & text)
                End If
                pos += 1
                ' The pages encrypt the values they put into links (e.g. Add-UserRole.aspx?UserId0=...).
                Dim page As BaseClasses.Web.UI.BasePage = TryCast(HttpContext.Current.Handler, BaseClasses.Web.UI.BasePage)
                Return If(page Is Nothing, HttpContext.Current.Request.QueryString(parameter), page.GetDecryptedURLParameter(parameter))
            End If
            Dim value As Object = Me.GetNamedValue(name)
            If pos < text.Length AndAlso text(pos) = "."c Then
                pos += 1
                Dim start2 As Integer = pos
                While pos < text.Length AndAlso (Char.IsLetterOrDigit(text(pos)) OrElse text(pos) = "_"c)
                    pos += 1
                End While
                Dim method As String = text.Substring(start2, pos - start2)
                SkipSpaces(text, pos)
                If method = "" OrElse pos >= text.Length OrElse text(pos) <> "("c Then
                    Throw New FormatException("Method call expected after '" & name & ".' in formula: " & text)
                End If
                pos += 1
                Dim args As New List(Of Object)
                SkipSpaces(text, pos)
                While pos < text.Length AndAlso text(pos) <> ")"c
                    args.Add(Me.ReadTerm(text, pos))
                    SkipSpaces(text, pos)
                    If pos < text.Length AndAlso text(pos) = ","c Then pos += 1
                End While
                If pos >= text.Length Then
                    Throw New FormatException("')' expected in formula: " & text)
                End If
                pos += 1
                Return CallByName(value, method, CallType.Method, args.ToArray())
            End If
            Return value
        End Function

        ''' <summary>
        ''' A column of DataSource gives its display text (the record's Format of that column).
        ''' </summary>
        Private Function GetNamedValue(ByVal name As String) As Object
            If Me.DataSource IsNot Nothing Then
                For Each column As BaseColumn In Me.DataSource.TableAccess.TableDefinition.Columns
                    If String.Equals(column.CodeName, name, StringComparison.OrdinalIgnoreCase) Then
                        Return Me.DataSource.Format(column)
                    End If
                Next
            End If
            If Me.Variables.ContainsKey(name) Then
                Return Me.Variables(name)
            End If
            Dim c As Control = Me.CallingControl
            While c IsNot Nothing
                If String.Equals(c.ID, name, StringComparison.OrdinalIgnoreCase) Then
                    Return c
                End If
                c = c.Parent
            End While
            Throw New FormatException("Unknown name '" & name & "' in formula.")
        End Function

        ''' <summary>
        ''' A term name(argument, ...): the shared function of that name of BaseFormulaUtils (e.g.
        ''' GoogleMap(Address + "," + City, 300, 150, null, null)); each argument is terms joined by "+",
        ''' as a formula is, where a term may also be a whole number or null.
        ''' </summary>
        Private Function CallFunction(ByVal name As String, ByVal text As String, ByRef pos As Integer) As Object
            pos += 1
            Dim args As New List(Of Object)
            SkipSpaces(text, pos)
            While pos < text.Length AndAlso text(pos) <> ")"c
                Dim parts As New List(Of Object) From {Me.ReadTerm(text, pos)}
                SkipSpaces(text, pos)
                While pos < text.Length AndAlso text(pos) = "+"c
                    pos += 1
                    parts.Add(Me.ReadTerm(text, pos))
                    SkipSpaces(text, pos)
                End While
                args.Add(If(parts.Count = 1, parts(0), String.Concat(parts.ToArray())))
                If pos < text.Length AndAlso text(pos) = ","c Then
                    pos += 1
                    SkipSpaces(text, pos)
                End If
            End While
            If pos >= text.Length Then
                Throw New FormatException("')' expected in formula: " & text)
            End If
            pos += 1
            Dim method As System.Reflection.MethodInfo = GetType(BaseFormulaUtils).GetMethod(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.FlattenHierarchy)
            If method Is Nothing OrElse method.GetParameters().Length <> args.Count Then
                Throw New FormatException("Unknown function '" & name & "' in formula.")
            End If
            For i As Integer = 0 To args.Count - 1
                Dim type As Type = method.GetParameters()(i).ParameterType
                If args(i) IsNot Nothing AndAlso Not type.IsInstanceOfType(args(i)) Then
                    args(i) = Convert.ChangeType(args(i), type)
                End If
            Next
            Return method.Invoke(Nothing, args.ToArray())
        End Function

        Private Shared Function ReadString(ByVal text As String, ByRef pos As Integer) As String
            If pos >= text.Length OrElse text(pos) <> """"c Then
                Throw New FormatException("String expected at position " & pos & " of formula: " & text)
            End If
            Dim close As Integer = text.IndexOf(""""c, pos + 1)
            If close < 0 Then
                Throw New FormatException("Unterminated string in formula: " & text)
            End If
            Dim result As String = text.Substring(pos + 1, close - pos - 1)
            pos = close + 1
            Return result
        End Function

        Private Shared Sub SkipSpaces(ByVal text As String, ByRef pos As Integer)
            While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                pos += 1
            End While
        End Sub

    End Class

End Namespace
