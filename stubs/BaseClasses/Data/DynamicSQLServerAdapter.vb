' Stand-in for the runtime library BaseClasses, which is not to be had: the SQL adapter of a table. It
' writes the SQL of the table's queries and changes (values as parameters) and runs it through the
' provider factory of the named connection string (SQLite here).
Imports System.Configuration
Imports System.Globalization
Imports BaseClasses.Utils

Namespace BaseClasses.Data.SqlProvider

    <Serializable()> _
    Public Class DynamicSQLServerAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionName As String)
            Me.ConnectionName = connectionName
        End Sub

        Public Property ConnectionName As String

        ''' <summary>The provider name of the adapter's connection string.</summary>
        Public ReadOnly Property AdapterMetaData() As Object
            Get
                Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(ConnectionName)
                If cs Is Nothing Then Return Nothing
                Return cs.ProviderName
            End Get
        End Property

        ''' <summary>A new, open connection of that connection-string name.</summary>
        Friend Shared Function OpenNewConnection(ByVal name As String) As DbConnection
            Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
            If cs Is Nothing Then Throw New ConfigurationErrorsException("No connection string named " & name & ".")
            Dim conn As DbConnection = DbProviderFactories.GetFactory(cs.ProviderName).CreateConnection()
            conn.ConnectionString = cs.ConnectionString
            conn.Open()
            Using cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = "PRAGMA foreign_keys = ON"
                cmd.ExecuteNonQuery()
            End Using
            Return conn
        End Function

#Region "Running SQL"

        Private Function Run(Of T)(ByVal sql As String, ByVal parameters As List(Of Object), ByVal write As Boolean, ByVal work As Func(Of DbCommand, T)) As T
            Dim tx As DbTransaction = Nothing
            Dim conn As DbConnection = DbUtils.GetConnection(ConnectionName, write, tx)
            Try
                Using cmd As DbCommand = conn.CreateCommand()
                    cmd.CommandText = sql
                    cmd.Transaction = tx
                    For i As Integer = 0 To parameters.Count - 1
                        Dim p As DbParameter = cmd.CreateParameter()
                        p.ParameterName = "@p" & i.ToString(CultureInfo.InvariantCulture)
                        p.Value = parameters(i)
                        cmd.Parameters.Add(p)
                    Next
                    Return work(cmd)
                End Using
            Finally
                DbUtils.ReleaseConnection(conn)
            End Try
        End Function

        Private Function ReadRows(ByVal sql As String, ByVal parameters As List(Of Object)) As List(Of Object())
            Return Run(sql, parameters, False, Function(cmd)
                                                   Dim rows As New List(Of Object())
                                                   Using reader As DbDataReader = cmd.ExecuteReader()
                                                       While reader.Read()
                                                           Dim row(reader.FieldCount - 1) As Object
                                                           reader.GetValues(row)
                                                           rows.Add(row)
                                                       End While
                                                   End Using
                                                   Return rows
                                               End Function)
        End Function

        Private Function ReadScalar(ByVal sql As String, ByVal parameters As List(Of Object)) As Object
            Return Run(sql, parameters, False, Function(cmd) cmd.ExecuteScalar())
        End Function

        Private Function Execute(ByVal sql As String, ByVal parameters As List(Of Object)) As Integer
            Return Run(sql, parameters, True, Function(cmd) cmd.ExecuteNonQuery())
        End Function

#End Region

#Region "Writing SQL"

        ''' <summary>SELECT [DISTINCT] list FROM tables WHERE conditions ORDER BY … LIMIT … OFFSET ….</summary>
        Private Shared Function Query(ByVal ctx As SqlContext, ByVal selectList As Func(Of SqlContext, String), ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal orderBy As OrderBy, ByVal offset As Long, ByVal limit As Long, ByVal distinct As Boolean) As String
            Dim conditions As String = WhereSql(ctx, join, where)
            Dim order As String = ""
            If Not orderBy Is Nothing Then order = orderBy.ToSql(ctx)
            Dim list As String = selectList(ctx)
            If ctx.Tables.Count > 1 Then distinct = True
            Dim sql As String = "SELECT " & If(distinct, "DISTINCT ", "") & list & " FROM " & ctx.FromClause() & conditions
            If order <> "" Then sql &= " ORDER BY " & order
            If limit >= 0 Then sql &= " LIMIT " & limit.ToString(CultureInfo.InvariantCulture) & " OFFSET " & Math.Max(0, offset).ToString(CultureInfo.InvariantCulture)
            Return sql
        End Function

        Private Shared Function WhereSql(ByVal ctx As SqlContext, ByVal join As BaseFilter, ByVal where As BaseFilter) As String
            Dim parts As New List(Of String)
            For Each f As BaseFilter In New BaseFilter() {join, where}
                If Not f Is Nothing Then
                    Dim s As String = f.ToSql(ctx)
                    If s <> "" Then parts.Add(s)
                End If
            Next
            If parts.Count = 0 Then Return ""
            Return " WHERE " & String.Join(" AND ", parts.ToArray())
        End Function

        Private Shared Function RecordColumns(ByVal def As TableDefinition) As Func(Of SqlContext, String)
            Return Function(ctx)
                       Dim refs As New List(Of String)
                       For Each col As BaseColumn In def.ColumnList
                           refs.Add(ctx.ColumnRef(col))
                       Next
                       Return String.Join(", ", refs.ToArray())
                   End Function
        End Function

#End Region

#Region "Table operations"

        ''' <summary>The table's records that match, from row offset on (at most limit of them).</summary>
        Friend Function GetRecords(ByVal table As BaseTable, ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal orderBy As OrderBy, ByVal offset As Long, ByVal limit As Long) As ArrayList
            Dim def As TableDefinition = table.TableDefinition
            Dim ctx As New SqlContext(def)
            Dim sql As String = Query(ctx, RecordColumns(def), join, where, orderBy, offset, limit, False)
            Dim result As New ArrayList()
            Dim cols As BaseColumn() = def.Columns
            For Each row As Object() In ReadRows(sql, ctx.Parameters)
                Dim rec As BaseRecord = table.NewRecordObject()
                For i As Integer = 0 To cols.Length - 1
                    rec.Values(cols(i).InternalName) = cols(i).FromDb(row(i))
                Next
                rec.IsCreated = True
                If TypeOf rec Is PrimaryKeyRecord Then rec.OriginalKey = CType(rec, PrimaryKeyRecord).GetID()
                rec.OnRead()
                result.Add(rec)
            Next
            Return result
        End Function

        Friend Function GetCount(ByVal table As BaseTable, ByVal join As BaseFilter, ByVal where As BaseFilter) As Long
            Dim def As TableDefinition = table.TableDefinition
            Dim ctx As New SqlContext(def)
            Dim inner As String = Query(ctx, RecordColumns(def), join, where, Nothing, 0, -1, False)
            Return Convert.ToInt64(ReadScalar("SELECT COUNT(*) FROM (" & inner & ")", ctx.Parameters), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Rows of the selected columns (distinct when the selection says so).</summary>
        Friend Function GetColumnRows(ByVal table As BaseTable, ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal orderBy As OrderBy, ByVal offset As Long, ByVal limit As Long) As List(Of Object())
            Dim ctx As New SqlContext(table.TableDefinition)
            Dim sql As String = Query(ctx, Function(c)
                                               Dim refs As New List(Of String)
                                               For Each col As BaseColumn In selection.Columns
                                                   refs.Add(c.ColumnRef(col))
                                               Next
                                               Return String.Join(", ", refs.ToArray())
                                           End Function, join, where, orderBy, offset, limit, selection.IsDistinct)
            Return ReadRows(sql, ctx.Parameters)
        End Function

        ''' <summary>The aggregate of the selection's first column over the rows of that page.</summary>
        Friend Function GetStatistic(ByVal table As BaseTable, ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal orderBy As OrderBy, ByVal offset As Long, ByVal limit As Long) As Object
            Dim ctx As New SqlContext(table.TableDefinition)
            Dim col As BaseColumn = selection.Columns(0)
            Dim op As String = If(selection.Operations(0), "COUNT")
            Dim inner As String = Query(ctx, Function(c) c.ColumnRef(col) & " AS v", join, where, orderBy, offset, limit, False)
            Return ReadScalar("SELECT " & op & "(v) FROM (" & inner & ")", ctx.Parameters)
        End Function

        Friend Function DeleteRecords(ByVal table As BaseTable, ByVal where As BaseFilter) As Integer
            Dim def As TableDefinition = table.TableDefinition
            Dim ctx As New SqlContext(def)
            ' The rows are selected through the filter (which may name the table's alias).
            Dim conditions As String = WhereSql(ctx, Nothing, where)
            Dim sql As String = "DELETE FROM [" & def.TableName & "] WHERE rowid IN (SELECT [" & def.TableAliasName & "].rowid FROM " & ctx.FromClause() & conditions & ")"
            Return Execute(sql, ctx.Parameters)
        End Function

        ''' <summary>INSERT of the record's values; the identity value is read back into the record.</summary>
        Friend Sub InsertRecord(ByVal rec As PrimaryKeyRecord)
            Dim def As TableDefinition = rec.TableAccess.TableDefinition
            Dim ctx As New SqlContext(def)
            Dim names As New List(Of String)
            Dim params As New List(Of String)
            Dim identity As BaseColumn = Nothing
            For Each col As BaseColumn In def.ColumnList
                If col.IsIdentity Then
                    identity = col
                ElseIf rec.Values.ContainsKey(col.InternalName) Then
                    names.Add("[" & col.Name & "]")
                    params.Add(ctx.AddParameter(col.ToDb(rec.Values(col.InternalName))))
                End If
            Next
            Dim sql As String = "INSERT INTO [" & def.TableName & "] "
            If names.Count = 0 Then
                sql &= "DEFAULT VALUES"
            Else
                sql &= "(" & String.Join(", ", names.ToArray()) & ") VALUES (" & String.Join(", ", params.ToArray()) & ")"
            End If
            Dim newId As Object = Run(sql, ctx.Parameters, True, Function(cmd)
                                                                    cmd.ExecuteNonQuery()
                                                                    cmd.Parameters.Clear()
                                                                    cmd.CommandText = "SELECT last_insert_rowid()"
                                                                    Return cmd.ExecuteScalar()
                                                                End Function)
            If Not identity Is Nothing Then rec.Values(identity.InternalName) = identity.FromDb(newId)
            rec.OriginalKey = rec.GetID()
        End Sub

        ''' <summary>UPDATE of the record's changed values, by the key it was read with.</summary>
        Friend Sub UpdateRecord(ByVal rec As PrimaryKeyRecord)
            If rec.Changed.Count = 0 Then Return
            Dim def As TableDefinition = rec.TableAccess.TableDefinition
            Dim ctx As New SqlContext(def)
            Dim sets As New List(Of String)
            For Each col As BaseColumn In def.ColumnList
                If Not col.IsIdentity AndAlso rec.Changed.Contains(col.InternalName) Then
                    sets.Add("[" & col.Name & "] = " & ctx.AddParameter(col.ToDb(rec.Values(col.InternalName))))
                End If
            Next
            If sets.Count = 0 Then Return
            Dim key As KeyValue = If(rec.OriginalKey, rec.GetID())
            Dim conditions As New List(Of String)
            For Each col As BaseColumn In def.PrimaryKey.Columns
                conditions.Add("[" & col.Name & "] = " & ctx.AddParameter(col.ToDb(col.ParseText(key.ValueOf(col)))))
            Next
            Dim sql As String = "UPDATE [" & def.TableName & "] SET " & String.Join(", ", sets.ToArray()) & " WHERE " & String.Join(" AND ", conditions.ToArray())
            Execute(sql, ctx.Parameters)
            rec.OriginalKey = rec.GetID()
        End Sub

#End Region

    End Class

End Namespace
