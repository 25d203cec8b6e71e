Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Web.UI.WebControls

' The table controls name this converter in System.Web.Script.Serialization, so it is declared there.
Namespace Global.System.Web.Script.Serialization

    ''' <summary>
    ''' Lets the JavaScriptSerializer write a ListItemCollection into a hidden field and read it back:
    ''' {"Items":[{"Text":…,"Value":…,"Selected":…},…]}.
    ''' </summary>
    Public Class ListItemCollectionConverter
        Inherits JavaScriptConverter

        ''' <summary>
        ''' Only ListItemCollection is listed, so the serializer hands this converter that type and
        ''' no other.
        ''' </summary>
        Public Overrides ReadOnly Property SupportedTypes() As IEnumerable(Of Type)
            Get
                Return New ReadOnlyCollection(Of Type)(New Type() {GetType(ListItemCollection)})
            End Get
        End Property

        Public Overrides Function Serialize(ByVal obj As Object, ByVal serializer As JavaScriptSerializer) As IDictionary(Of String, Object)
            Dim items As New List(Of Object)
            ' Each item becomes a three-key dictionary, which the serializer writes out as a JSON
            ' object, keeping the order of the items.
            For Each item As ListItem In CType(obj, ListItemCollection)
                Dim entry As New Dictionary(Of String, Object)
                entry("Text") = item.Text
                entry("Value") = item.Value
                entry("Selected") = item.Selected
                items.Add(entry)
            Next
            ' The list is wrapped under an Items key because Serialize has to return a dictionary,
            ' not a bare list.
            Dim result As New Dictionary(Of String, Object)
            result("Items") = items
            Return result
        End Function

        Public Overrides Function Deserialize(ByVal dictionary As IDictionary(Of String, Object), ByVal type As Type, ByVal serializer As JavaScriptSerializer) As Object
            Dim list As New ListItemCollection()
            ' A missing or null Items key yields an empty collection rather than an error.
            If dictionary.ContainsKey("Items") AndAlso dictionary("Items") IsNot Nothing Then
                ' The serializer reads each JSON object in the array back as a string-keyed
                ' dictionary, which is what each element is cast to here.
                For Each entry As IDictionary(Of String, Object) In CType(dictionary("Items"), IEnumerable)
                    ' Each entry needs Text, Value and Selected keys; if one is missing, the
                    ' dictionary indexer throws and the whole read fails.
                    Dim item As New ListItem(CStr(entry("Text")), CStr(entry("Value")))
                    item.Selected = CBool(entry("Selected"))
                    list.Add(item)
                Next
            End If
            Return list
        End Function

    End Class

End Namespace
