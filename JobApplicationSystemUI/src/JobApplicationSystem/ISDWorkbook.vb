Imports System.IO
Imports System.Web
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel

Namespace Global.JobApplicationSystem

    ' The kinds of value a cell of the export workbook holds.
    Public Enum ISDDataType
        ISDString
        ISDNumber
        ISDDateTime
    End Enum

    ' The export workbook: worksheets of rows of cells, written out as an Excel (.xls) file.
    Public Class ISDWorkbook

        ''' <summary>
        ''' Properties.Title is used both as the workbook's title property and as the name of the
        ''' downloaded file.
        ''' </summary>
        Public Properties As New ISDWorkbookProperties
        ''' <summary>
        ''' Each item is an ISDWorksheet that Save turns into one sheet, in list order.
        ''' </summary>
        Public Worksheets As New System.Collections.ArrayList

        ' The Excel number format of a column's display format ("Default" is Excel's General format).
        Public Shared Function GetExcelFormat(ByVal displayFormat As String) As String
            ' Unknown formats pass through as Excel format codes, so already-mapped values map to
            ' themselves: "Standard" gives "#,##0.00", and "#,##0.00" stays "#,##0.00".
            Select Case displayFormat
                Case Nothing, "", "Default"
                    Return "General"
                Case "Short Date"
                    Return "m/d/yyyy"
                Case "Standard"
                    Return "#,##0.00"
                Case Else
                    Return displayFormat
            End Select
        End Function

        ' Sends the workbook as an .xls attachment named after the workbook's title.
        Public Sub Save(ByVal stream As Stream, ByVal response As HttpResponse)
            ' HSSFWorkbook writes the binary .xls format, which matches the content type and file
            ' extension set below.
            Dim book As New HSSFWorkbook()
            Dim styles As New System.Collections.Generic.Dictionary(Of String, ICellStyle)

            Dim headerFont As IFont = book.CreateFont()
            headerFont.IsBold = True
            Dim headerStyle As ICellStyle = book.CreateCellStyle()
            headerStyle.SetFont(headerFont)
            styles("HeaderRowStyle") = headerStyle

            For Each ws As ISDWorksheet In Me.Worksheets
                Dim sheet As ISheet = book.CreateSheet(ws.Name)
                For c As Integer = 0 To ws.Table.Columns.Count - 1
                    ' Excel measures width in 1/256 of a character and allows at most 255
                    ' characters; for example, a width of 30 becomes 7680 and a width of 300 is
                    ' capped at 255 × 256.
                    sheet.SetColumnWidth(c, Math.Min(255, CInt(ws.Table.Columns(c))) * 256)
                Next
                For r As Integer = 0 To ws.Table.Rows.Count - 1
                    Dim isdRow As ISDWorksheetRow = CType(ws.Table.Rows(r), ISDWorksheetRow)
                    Dim row As IRow = sheet.CreateRow(r)
                    For c As Integer = 0 To isdRow.Cells.Count - 1
                        Dim isdCell As ISDWorksheetCell = CType(isdRow.Cells(c), ISDWorksheetCell)
                        Dim cell As ICell = row.CreateCell(c)
                        SetCellValue(cell, isdCell)
                        ' Styles are shared per StyleID and format pair, because an .xls file
                        ' allows only a limited number of cell styles; two cells with the same key
                        ' reuse one style.
                        Dim key As String = isdCell.StyleID & "|" & isdCell.Format
                        If Not styles.ContainsKey(key) Then
                            Dim style As ICellStyle = book.CreateCellStyle()
                            ' The format goes through GetExcelFormat again here; since mapped
                            ' codes map to themselves, a format that was already converted is
                            ' unchanged.
                            style.DataFormat = book.CreateDataFormat().GetFormat(GetExcelFormat(isdCell.Format))
                            styles(key) = style
                        End If
                        cell.CellStyle = styles(key)
                    Next
                Next
            Next

            book.CreateInformationProperties()
            book.SummaryInformation.Title = Me.Properties.Title

            Dim buffer As New MemoryStream()
            ' The file is built in memory first, so a failure while writing it throws before the
            ' response is cleared.
            book.Write(buffer)

            ' Headers and any output already buffered are discarded so that the attachment holds
            ' only the workbook.
            response.ClearHeaders()
            response.Clear()
            response.ContentType = "application/vnd.ms-excel"
            response.AppendHeader("Content-Disposition", "attachment; filename=""" & Me.Properties.Title & ".xls""")
            buffer.WriteTo(stream)
        End Sub

        Private Shared Sub SetCellValue(ByVal cell As ICell, ByVal isdCell As ISDWorksheetCell)
            Dim value As Object = isdCell.Value
            ' A cell whose text is empty stays blank, whatever its type or value.
            If value Is Nothing OrElse TypeOf value Is DBNull OrElse isdCell.Text = "" Then Return
            Select Case isdCell.Type
                Case ISDDataType.ISDNumber
                    cell.SetCellValue(Convert.ToDouble(value))
                Case ISDDataType.ISDDateTime
                    cell.SetCellValue(Convert.ToDateTime(value))
                Case Else
                    cell.SetCellValue(isdCell.Text)
            End Select
        End Sub

    End Class

End Namespace
