' Stand-in for the runtime library BaseClasses, which is not to be had: the order of list items.
Imports System.Collections.Generic
Imports System.Web.UI.WebControls

Namespace BaseClasses.Utils
    Public Class ListItemComparer
        Implements IComparer(Of ListItem)

        Public Enum SortBy
            Text
            Value
        End Enum

        Private ReadOnly _ascending As Boolean
        Private ReadOnly _sortBy As SortBy

        Public Sub New(ByVal ascending As Boolean, ByVal sortBy As SortBy)
            _ascending = ascending
            _sortBy = sortBy
        End Sub

        Public Function Compare(ByVal x As ListItem, ByVal y As ListItem) As Integer Implements IComparer(Of ListItem).Compare
            Dim result As Integer
            If _sortBy = SortBy.Text Then
                result = String.Compare(x.Text, y.Text, StringComparison.CurrentCultureIgnoreCase)
            Else
                result = String.Compare(x.Value, y.Value, StringComparison.CurrentCultureIgnoreCase)
            End If
            Return If(_ascending, result, -result)
        End Function
    End Class
End Namespace
