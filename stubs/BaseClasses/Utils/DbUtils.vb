' Stand-in for the runtime library BaseClasses, which is not to be had: the transaction around the work
' of a request (one per HttpContext when there is one, else one per thread).
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Namespace BaseClasses.Utils

    Public Class DbUtils

        ''' <summary>The open connections and transactions of one request.</summary>
        Private Class Scope
            Public Depth As Integer
            Public ReadOnly Connections As New Dictionary(Of String, DbConnection)
            Public ReadOnly Transactions As New Dictionary(Of String, DbTransaction)
        End Class

        Private Const ScopeKey As String = "BaseClasses.Utils.DbUtils.Scope"

        <ThreadStatic()> _
        Private Shared _threadScope As Scope

        Private Shared Property Current As Scope
            Get
                If Not HttpContext.Current Is Nothing Then Return CType(HttpContext.Current.Items(ScopeKey), Scope)
                Return _threadScope
            End Get
            Set(ByVal value As Scope)
                If Not HttpContext.Current Is Nothing Then
                    HttpContext.Current.Items(ScopeKey) = value
                Else
                    _threadScope = value
                End If
            End Set
        End Property

        ''' <summary>Begins (or joins) the transaction of the current request.</summary>
        Public Shared Sub StartTransaction()
            If Current Is Nothing Then Current = New Scope()
            Current.Depth += 1
        End Sub

        Public Shared Sub CommitTransaction()
            Dim s As Scope = Current
            If s Is Nothing Then Return
            For Each tx As DbTransaction In s.Transactions.Values
                tx.Commit()
                tx.Dispose()
            Next
            s.Transactions.Clear()
        End Sub

        Public Shared Sub RollBackTransaction()
            Dim s As Scope = Current
            If s Is Nothing Then Return
            For Each tx As DbTransaction In s.Transactions.Values
                tx.Rollback()
                tx.Dispose()
            Next
            s.Transactions.Clear()
        End Sub

        ''' <summary>Ends the transaction begun by the matching StartTransaction; what was not committed is rolled back.</summary>
        Public Shared Sub EndTransaction()
            Dim s As Scope = Current
            If s Is Nothing Then Return
            s.Depth -= 1
            If s.Depth > 0 Then Return
            Try
                RollBackTransaction()
            Finally
                For Each conn As DbConnection In s.Connections.Values
                    conn.Dispose()
                Next
                Current = Nothing
            End Try
        End Sub

        ''' <summary>Those of the records that are in the database.</summary>
        Public Shared Function GetCreatedRecords(Of T As BaseRecord)(ByVal records As T()) As T()
            Dim result As New List(Of T)
            If Not records Is Nothing Then
                For Each rec As T In records
                    If Not rec Is Nothing AndAlso rec.IsCreated Then result.Add(rec)
                Next
            End If
            Return result.ToArray()
        End Function

        ''' <summary>The connection to run a statement on: the request's (in its transaction when writing), or a new one.</summary>
        Friend Shared Function GetConnection(ByVal name As String, ByVal write As Boolean, ByRef tx As DbTransaction) As DbConnection
            Dim s As Scope = Current
            tx = Nothing
            If s Is Nothing Then Return DynamicSQLServerAdapter.OpenNewConnection(name)
            Dim conn As DbConnection = Nothing
            If Not s.Connections.TryGetValue(name, conn) Then
                conn = DynamicSQLServerAdapter.OpenNewConnection(name)
                s.Connections(name) = conn
            End If
            If write AndAlso Not s.Transactions.ContainsKey(name) Then s.Transactions(name) = conn.BeginTransaction()
            s.Transactions.TryGetValue(name, tx)
            Return conn
        End Function

        ''' <summary>Closes a connection that belongs to no request transaction.</summary>
        Friend Shared Sub ReleaseConnection(ByVal conn As DbConnection)
            Dim s As Scope = Current
            If s Is Nothing OrElse Not s.Connections.ContainsValue(conn) Then conn.Dispose()
        End Sub
    End Class

End Namespace
