' Stand-in for the runtime library BaseClasses, which is not to be had: the SQL adapter of a table.
Namespace BaseClasses.Data.SqlProvider
    Public Class DynamicSQLServerAdapter
        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionName As String)
        End Sub
    End Class
End Namespace
