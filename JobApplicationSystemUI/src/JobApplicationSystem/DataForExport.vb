Imports BaseClasses.Data

Namespace Global.JobApplicationSystem

    ' The records of an export: a table's records that match a where clause (and join), in order,
    ' read a page at a time, and the columns to write.
    Public Class DataForExport

        Public DBTable As BaseTable
        ' The columns to export: BaseColumn or ExcelColumn items; a Nothing item is skipped by the writers.
        Public ColumnList As New System.Collections.ArrayList

        Private _where As WhereClause
        Private _orderBy As OrderBy
        Private _join As BaseFilter
        Private _pageIndex As Integer = 0

        Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy, ByVal columns As BaseColumn())
            Me.New(tbl, wc, orderBy, columns, Nothing)
        End Sub

        Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy, ByVal columns As BaseColumn(), ByVal join As BaseFilter)
            Me.DBTable = tbl
            Me._where = wc
            Me._orderBy = orderBy
            Me._join = join
            If columns IsNot Nothing Then Me.ColumnList.AddRange(columns)
        End Sub

        ' The table's name, which names the exported file.
        Public ReadOnly Property Title() As String
            Get
                Return Me.DBTable.TableDefinition.TableCodeName
            End Get
        End Property

        ' Binary columns (images, files) have no text to export.
        Public Function IncludeInExport(ByVal col As Object) As Boolean
            Dim column As BaseColumn
            If TypeOf col Is ExcelColumn Then
                column = CType(col, ExcelColumn).DisplayColumn
            Else
                column = CType(col, BaseColumn)
            End If
            If column Is Nothing Then Return False
            Return column.ColumnType <> BaseColumn.ColumnTypes.Binary
        End Function

        ' Whether the column's values are text (quoted in a CSV file) rather than numbers or yes/no.
        Public Function IsString(ByVal col As BaseColumn) As Boolean
            Select Case col.ColumnType
                Case BaseColumn.ColumnTypes.Number, BaseColumn.ColumnTypes.Integer, BaseColumn.ColumnTypes.AutoIncrement,
                     BaseColumn.ColumnTypes.Currency, BaseColumn.ColumnTypes.Boolean
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ' The next page of at most pageSize records; Nothing once no record is left or the where
        ' clause says not to run the query.
        Public Function GetRows(ByVal pageSize As Integer) As ArrayList
            If Me._where IsNot Nothing AndAlso Not Me._where.RunQuery Then Return Nothing
            Dim filter As BaseFilter = Nothing
            If Me._where IsNot Nothing Then filter = Me._where.GetFilter()
            Dim rows As ArrayList = Me.DBTable.GetRecordList(Me._join, filter, Nothing, Me._orderBy, Me._pageIndex, pageSize)
            Me._pageIndex += 1
            If rows Is Nothing OrElse rows.Count = 0 Then Return Nothing
            Return rows
        End Function

    End Class

End Namespace
