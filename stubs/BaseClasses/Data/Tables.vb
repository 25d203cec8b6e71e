' Stand-in for the runtime library BaseClasses, which is not to be had: tables (record lists and counts,
' a record by key, column values and statistics, deletes, exports) over the table adapter's SQL.
Imports System.Globalization
Imports BaseClasses.Data.SqlProvider

Namespace BaseClasses.Data

    <Serializable()> _
    Public Class BaseTable
        Implements ITable

        Private ReadOnly _selectedColumns As New ColumnList()

        Public Property TableDefinition As TableDefinition
        Public Property InnerFilter As BaseFilter
        Public Property DataAdapter As DynamicSQLServerAdapter
        Public Property ConnectionName As String
        Public Property ApplicationName As String
        Public Property RecordClassName As String

        Public ReadOnly Property SelectedColumns() As ColumnList
            Get
                Return _selectedColumns
            End Get
        End Property

        ''' <summary>The table of that assembly-qualified class name: its Shared Instance, or a new one.</summary>
        Public Shared Function CreateInstance(ByVal className As String) As BaseTable
            Dim t As Type = Type.GetType(className, False, True)
            If t Is Nothing Then Return Nothing
            Dim instanceField As Reflection.FieldInfo = t.GetField("Instance", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If Not instanceField Is Nothing Then Return CType(instanceField.GetValue(Nothing), BaseTable)
            Return CType(Activator.CreateInstance(t, True), BaseTable)
        End Function

        Public Function GetRecordList(ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ArrayList Implements ITable.GetRecordList
            Return DataAdapter.GetRecords(Me, join, CombinedWhere(where), orderBy, CLng(pageIndex) * pageSize, pageSize)
        End Function

        Public Function GetRecordList(ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ArrayList
            totalRecords = CInt(GetRecordListCount(join, where, groupBy, orderBy))
            Return GetRecordList(join, where, groupBy, orderBy, pageIndex, pageSize)
        End Function

        Public Function GetRecordListCount(ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy) As Long
            Return DataAdapter.GetCount(Me, join, CombinedWhere(where))
        End Function

        Friend Function CombinedWhere(ByVal where As BaseFilter) As BaseFilter
            Return BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, where, InnerFilter)
        End Function

        ''' <summary>A new record object of this table (not yet in the database).</summary>
        Friend Function NewRecordObject() As BaseRecord
            Dim t As Type = Type.GetType(RecordClassName, True)
            Return CType(Activator.CreateInstance(t, True), BaseRecord)
        End Function
    End Class

    <Serializable()> _
    Public Class PrimaryKeyTable
        Inherits BaseTable

        Public Sub New()
        End Sub

        Public Function CreateRecord() As PrimaryKeyRecord
            Return CType(NewRecordObject(), PrimaryKeyRecord)
        End Function

        Public Function CreateRecord(ByVal tempId As String) As PrimaryKeyRecord
            Return CreateRecord()
        End Function

        ''' <summary>The record of that key (key text or XML key); throws when there is none.</summary>
        Public Function GetRecordData(ByVal id As String, ByVal bMutable As Boolean) As PrimaryKeyRecord
            Return GetRecordData(TableDefinition.PrimaryKey.ParseValue(id), bMutable)
        End Function

        Public Function GetRecordData(ByVal id As KeyValue, ByVal bMutable As Boolean) As PrimaryKeyRecord
            Dim list As ArrayList = DataAdapter.GetRecords(Me, Nothing, KeyFilter(id), Nothing, 0, 1)
            If list.Count = 0 Then Throw New ArgumentException("No " & TableDefinition.TableCodeName & " record has the key " & id.ToString() & ".")
            Dim rec As PrimaryKeyRecord = CType(list(0), PrimaryKeyRecord)
            rec.IsReadOnly = Not bMutable
            Return rec
        End Function

        Friend Function KeyFilter(ByVal id As KeyValue) As BaseFilter
            Dim filter As New CompoundFilter()
            For Each col As BaseColumn In TableDefinition.PrimaryKey.Columns
                filter.AddFilter(New ColumnValueFilter(col, id.ValueOf(col), BaseFilter.ComparisonOperator.EqualsTo, False))
            Next
            Return filter
        End Function

        Public Sub DeleteOneRecord(ByVal id As KeyValue)
            DataAdapter.DeleteRecords(Me, KeyFilter(id))
        End Sub

        Public Sub DeleteRecordList(ByVal where As BaseFilter)
            DataAdapter.DeleteRecords(Me, where)
        End Sub

        ''' <summary>Distinct values of the selected column, in order, as text.</summary>
        Public Function GetColumnValues(ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String()
            Dim values As New List(Of String)
            For Each row As Object() In DataAdapter.GetColumnRows(Me, selection, join, CombinedWhere(where), orderBy, CLng(pageIndex) * pageSize, pageSize)
                Dim v As Object = selection.Columns(0).FromDb(row(0))
                If v Is Nothing Then
                    values.Add(Nothing)
                Else
                    values.Add(Convert.ToString(selection.Columns(0).ToDb(v), CultureInfo.InvariantCulture))
                End If
            Next
            Return values.ToArray()
        End Function

        ''' <summary>The SUM or COUNT of the selected column over the rows of that page.</summary>
        Public Function GetColumnStatistics(ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal where As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
            Dim result As Object = DataAdapter.GetStatistic(Me, selection, join, CombinedWhere(where), orderBy, CLng(pageIndex) * pageSize, pageSize)
            If result Is Nothing OrElse TypeOf result Is DBNull Then Return ""
            Return Convert.ToString(result, CultureInfo.CurrentCulture)
        End Function

        Public Function GetCountResponseForPost(ByVal def As TableDefinition, ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter) As Integer
            Return CInt(GetRecordListCount(join, filter, Nothing, Nothing))
        End Function

        ''' <summary>Records (or, for column values, distinct values) from row startIndex on, with the total count.</summary>
        Public Function GetRecordListResponseForPost(ByVal def As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, ByVal isGetColumnValues As Boolean) As ArrayList
            totalCount = CInt(GetRecordListCount(join, filter, groupBy, orderBy))
            If isGetColumnValues AndAlso Not distinctSelection Is Nothing AndAlso distinctSelection.Columns.Count > 0 Then
                Dim values As New ArrayList()
                For Each row As Object() In DataAdapter.GetColumnRows(Me, distinctSelection, join, CombinedWhere(filter), orderBy, startIndex, count)
                    values.Add(distinctSelection.Columns(0).FormatValue(distinctSelection.Columns(0).FromDb(row(0))))
                Next
                Return values
            End If
            Return DataAdapter.GetRecords(Me, join, CombinedWhere(filter), orderBy, startIndex, count)
        End Function

        ''' <summary>The matching rows as CSV text: a header of column names, then one line a record.</summary>
        Public Function ExportRecordData(ByVal where As BaseFilter) As String
            Dim sb As New System.Text.StringBuilder()
            Dim cols As BaseColumn() = TableDefinition.Columns
            Dim names As New List(Of String)
            For Each col As BaseColumn In cols
                names.Add(CsvField(col.Name))
            Next
            sb.AppendLine(String.Join(",", names.ToArray()))
            For Each rec As BaseRecord In GetRecordList(Nothing, where, Nothing, Nothing, 0, 1073741824)
                Dim fields As New List(Of String)
                For Each col As BaseColumn In cols
                    fields.Add(CsvField(rec.Format(col)))
                Next
                sb.AppendLine(String.Join(",", fields.ToArray()))
            Next
            Return sb.ToString()
        End Function

        Private Shared Function CsvField(ByVal text As String) As String
            If text Is Nothing Then Return ""
            If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return text
            Return """" & text.Replace("""", """""") & """"
        End Function

        ''' <summary>The records as a DataTable with one column a table column (or one a given column).</summary>
        Public Function CreateDataTable(ByVal records As BaseRecord(), ByVal columns As ColumnList) As DataTable
            Dim cols As New List(Of BaseColumn)
            If columns Is Nothing Then
                cols.AddRange(TableDefinition.Columns)
            Else
                For Each col As BaseColumn In columns
                    cols.Add(col)
                Next
            End If
            Dim table As New DataTable(TableDefinition.TableName)
            For Each col As BaseColumn In cols
                Dim dc As DataColumn = table.Columns.Add(col.Name)
                If TypeOf col Is ImageColumn Then dc.DataType = GetType(Byte())
            Next
            For Each rec As BaseRecord In records
                Dim row As DataRow = table.NewRow()
                For i As Integer = 0 To cols.Count - 1
                    Dim v As Object = Nothing
                    rec.Values.TryGetValue(cols(i).InternalName, v)
                    If v Is Nothing Then
                        row(i) = DBNull.Value
                    ElseIf TypeOf v Is Byte() Then
                        row(i) = v
                    Else
                        row(i) = rec.Format(cols(i))
                    End If
                Next
                table.Rows.Add(row)
            Next
            Return table
        End Function
    End Class

    ''' <summary>A table without a primary key whose rows come from a data source query.</summary>
    <Serializable()> _
    Public Class KeylessVirtualTable
        Inherits BaseTable

        Public Function GetDataSourceResponseForPost(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal orderBy As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList
            totalCount = CInt(GetRecordListCount(join, filter, groupBy, orderBy))
            Return DataAdapter.GetRecords(Me, join, CombinedWhere(filter), orderBy, startIndex, count)
        End Function
    End Class

End Namespace
