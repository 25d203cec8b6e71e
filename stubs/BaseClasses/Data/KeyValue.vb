' Stand-in for the runtime library BaseClasses, which is not to be had: the key of a record, with its
' XML form that travels through URLs, session and view state.
Imports System.Xml

Namespace BaseClasses.Data

    <Serializable()> _
    Public Class KeyValue
        Private ReadOnly _names As New List(Of String)
        Private ReadOnly _values As New List(Of String)

        Public Sub New()
        End Sub

        Public Sub AddElement(ByVal columnName As String, ByVal value As String)
            _names.Add(columnName)
            _values.Add(value)
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return _names.Count
            End Get
        End Property

        Public Function ColumnValueByName(ByVal columnName As String) As String
            Dim i As Integer = _names.FindIndex(Function(n) String.Equals(n, columnName, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Return Nothing
            Return _values(i)
        End Function

        ''' <summary>The value of a key column: the element named by its internal, unique or database name.</summary>
        Friend Function ValueOf(ByVal col As BaseColumn) As String
            Dim v As String = ColumnValueByName(col.InternalName)
            If v Is Nothing Then v = ColumnValueByName(col.UniqueName)
            If v Is Nothing Then v = ColumnValueByName(col.Name)
            Return v
        End Function

        Public Function ContainsColumn(ByVal col As BaseColumn) As Boolean
            Return Not ValueOf(col) Is Nothing
        End Function

        Public Function GetColumnValue(ByVal col As BaseColumn) As ColumnValue
            Dim v As String = ValueOf(col)
            If v Is Nothing Then Return Nothing
            Return New ColumnValue(v)
        End Function

        Public Function GetColumnValueString(ByVal col As BaseColumn) As String
            Return ValueOf(col)
        End Function

        Public Function ToXmlString() As String
            Dim doc As New XmlDocument()
            Dim root As XmlElement = doc.CreateElement("KeyValue")
            doc.AppendChild(root)
            For i As Integer = 0 To _names.Count - 1
                Dim el As XmlElement = doc.CreateElement("Element")
                el.SetAttribute("Name", _names(i))
                If Not _values(i) Is Nothing Then el.SetAttribute("Value", _values(i))
                root.AppendChild(el)
            Next
            Return doc.OuterXml
        End Function

        Public Shared Function IsXmlKey(ByVal text As String) As Boolean
            Return Not text Is Nothing AndAlso text.TrimStart().StartsWith("<KeyValue", StringComparison.Ordinal)
        End Function

        Public Shared Function XmlToKey(ByVal text As String) As KeyValue
            Dim kv As New KeyValue()
            If Not IsXmlKey(text) Then Return kv
            Dim doc As New XmlDocument()
            doc.LoadXml(text)
            For Each el As XmlElement In doc.DocumentElement.SelectNodes("Element")
                If el.HasAttribute("Value") Then
                    kv.AddElement(el.GetAttribute("Name"), el.GetAttribute("Value"))
                Else
                    kv.AddElement(el.GetAttribute("Name"), Nothing)
                End If
            Next
            Return kv
        End Function

        ''' <summary>The key values, joined by commas.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(",", _values.ToArray())
        End Function
    End Class

End Namespace
