Imports System.Web
Imports BaseClasses.Data

Namespace Global.JobApplicationSystem

    ' Exports a table's records to an Excel workbook: the table controls add the columns and rows,
    ' taking each cell's type, width, format and value from here.
    Public Class ExportDataToExcel
        Inherits ExportToExcelBaseClass

        Private data As DataForExport = Nothing
        Public pageSize As Integer = defaultPageSize

        Protected Overrides ReadOnly Property Title() As String
            Get
                Return data.Title
            End Get
        End Property

        Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy)
            data = New DataForExport(tbl, wc, orderBy, Nothing)
        End Sub

        ' Foreign keys shown by their display value are text; other columns take their own type.
        Public Function GetExcelDataType(ByVal col As ExcelColumn) As ISDDataType
            Dim column As BaseColumn = col.DisplayColumn
            If column.TableDefinition.IsExpandableNonCompositeForeignKey(column) Then Return ISDDataType.ISDString
            Select Case column.ColumnType
                Case BaseColumn.ColumnTypes.Number, BaseColumn.ColumnTypes.Integer, BaseColumn.ColumnTypes.AutoIncrement, BaseColumn.ColumnTypes.Currency
                    Return ISDDataType.ISDNumber
                Case BaseColumn.ColumnTypes.Date
                    Return ISDDataType.ISDDateTime
                Case Else
                    Return ISDDataType.ISDString
            End Select
        End Function

        ' The width of the column in characters: wide enough for its title, and wider for text.
        Public Function GetExcelCellWidth(ByVal col As ExcelColumn) As Integer
            Dim width As Integer = 12
            If GetExcelDataType(col) = ISDDataType.ISDString Then width = 30
            Return Math.Max(width, col.ToString().Length + 2)
        End Function

        Public Function GetDisplayFormat(ByVal col As ExcelColumn) As String
            Return ISDWorkbook.GetExcelFormat(col.DisplayFormat)
        End Function

        ' The record's value of the column as the cell takes it: a number or date for those types,
        ' else the formatted text; Nothing when the record has no value.
        Public Function GetValueForExcelExport(ByVal col As ExcelColumn, ByVal rec As BaseRecord) As Object
            Dim value As ColumnValue = rec.GetValue(col.DisplayColumn)
            If value Is Nothing OrElse value.IsNull Then Return Nothing
            Select Case GetExcelDataType(col)
                Case ISDDataType.ISDNumber
                    Return value.ToDouble()
                Case ISDDataType.ISDDateTime
                    Return value.ToDateTime()
                Case Else
                    Return rec.Format(col.DisplayColumn)
            End Select
        End Function

        Public Overrides Sub Export(ByVal response As HttpResponse)
            If (response Is Nothing) Then
                Return
            End If
            Me.CreateExcelBook()
            Dim colIndex As Integer = 0
            For Each col As ExcelColumn In data.ColumnList
                If data.IncludeInExport(col) Then
                    Me.AddColumnToExcelBook(colIndex, col.ToString(), GetExcelDataType(col), GetExcelCellWidth(col), GetDisplayFormat(col))
                    colIndex += 1
                End If
            Next
            Dim rows As ArrayList = data.GetRows(pageSize)
            While rows IsNot Nothing
                For Each rec As BaseRecord In rows
                    Me.AddRowToExcelBook()
                    colIndex = 0
                    For Each col As ExcelColumn In data.ColumnList
                        If data.IncludeInExport(col) Then
                            Me.AddCellToExcelRow(colIndex, GetExcelDataType(col), GetValueForExcelExport(col, rec), col.DisplayFormat)
                            colIndex += 1
                        End If
                    Next
                Next
                If rows.Count < pageSize Then Exit While
                rows = data.GetRows(pageSize)
            End While
            Me.SaveExcelBook(response)
        End Sub

    End Class

End Namespace
