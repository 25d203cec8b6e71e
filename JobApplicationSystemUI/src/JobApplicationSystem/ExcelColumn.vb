Imports BaseClasses.Data

Namespace Global.JobApplicationSystem

    ' A column of an Excel export: the table column shown and the display format of its cells.
    Public Class ExcelColumn

        Public DisplayColumn As BaseColumn
        Public DisplayFormat As String

        Public Sub New(ByVal col As BaseColumn, ByVal format As String)
            Me.DisplayColumn = col
            Me.DisplayFormat = format
        End Sub

        ' The column's title, as the header cell shows it.
        Public Overrides Function ToString() As String
            Return Me.DisplayColumn.Name
        End Function

    End Class

End Namespace
