' Models a spreadsheet in memory (workbook properties, worksheet, table, rows and cells) and
' provides base classes that prepare an HTTP response for a file download. The Excel base keeps a
' current workbook, sheet and row. CreateExcelBook must run first, then AddColumnToExcelBook for
' header cells, AddRowToExcelBook and AddCellToExcelRow for each data row, and SaveExcelBook last.
' The CSV exporter pages records out of a table query and writes each included column's formatted
' text. Its Export runs StartExport, WriteRows and FinishExport in that order.
Imports JobApplicationSystem.UI
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports NPOI.HSSF.Util
Imports BaseClasses.Data
Namespace Global.JobApplicationSystem
''' <summary>
''' Holds the workbook title; CreateExcelBook copies the exporter's Title into it.
''' </summary>
Public Class ISDWorkbookProperties
	Public Title As String = ""

End Class

''' <summary>
''' A named sheet that owns one table; CreateExcelBook creates a single sheet named "Sheet1".
''' </summary>
Public Class ISDWorksheet

    Public Table As New ISDTable
    Public Name As String = ""
    Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class


Public Class ISDTable
    ''' <summary>
    ''' Rows holds ISDWorksheetRow objects in the order they were added. Columns holds column widths
    ''' as boxed Integers, one per header cell, because AddColumnToExcelBook adds the width argument
    ''' itself.
    ''' </summary>
    Public Rows As New System.Collections.ArrayList
    Public Columns As New System.Collections.ArrayList

End Class

Public Class ISDWorksheetRow
    Public Cells As New System.Collections.ArrayList

End Class

''' <summary>
''' Value defaults to an empty string and Type to ISDString; only the four-argument constructor sets
''' Type or Format.
''' </summary>
Public Class ISDWorksheetCell

    Public Value As Object = ""
    Public Type As ISDDataType = ISDDataType.ISDString
    Public StyleID As String = ""
    Public Format As String = ""
    Public ReadOnly Property Text() As String
        Get
            ' A Nothing value gives Nothing rather than an empty string, so callers of Text must
            ' handle both.
            If Value Is Nothing Then
                Return Nothing
            Else
                Return Value.ToString
            End If
        End Get
    End Property


    Public Sub New()
        Me.Value = ""
        Me.Type = ISDDataType.ISDString
        Me.StyleID = ""
    End Sub

    Public Sub New(ByVal text As Object)
        Me.Value = text
        Me.Type = ISDDataType.ISDString
        Me.StyleID = ""
    End Sub

    ''' <summary>
    ''' AddColumnToExcelBook uses this overload for header cells, passing "HeaderRowStyle".
    ''' </summary>
    Public Sub New(ByVal text As Object, ByVal styleID As String)
        Me.Value = text
        Me.Type = ISDDataType.ISDString
        Me.StyleID = styleID
    End Sub

    Public Sub New(ByVal text As Object, ByVal type As ISDDataType, ByVal styleID As String, ByVal format As String)
        Me.Value = text
        Me.Type = type
        Me.StyleID = styleID
        Me.Format = format
    End Sub

End Class


Public MustInherit Class ExportDataBaseClass

    ''' <summary>
    ''' Backing field for HeaderString; the parameterless constructors leave it Nothing.
    ''' </summary>
    Protected _headerString As String
    Public MustOverride Sub Export(ByVal response As HttpResponse)
    Protected Sub New()
        HeaderString = Nothing

    End Sub

    Protected MustOverride ReadOnly Property Title() As String

    Protected Property HeaderString() As String
        Get
            Return _headerString
        End Get
        Set(ByVal Value As String)
            _headerString = Value
        End Set
    End Property

    Protected Sub New(ByVal header As String)
        HeaderString = header
    End Sub

    ''' <summary>
    ''' Clears earlier headers and buffered output so only the attachment is sent. The cache is set
    ''' to private, max age zero, and an expiry of the default DateTime (year one, already past),
    ''' with no server caching, so each export is fetched fresh.
    ''' </summary>
    Public Sub SetupResponse(ByVal response As HttpResponse, ByVal fileName As String)
        response.ClearHeaders()
        response.Clear()
        response.Cache.SetCacheability(HttpCacheability.Private)
        response.Cache.SetMaxAge(New TimeSpan(0))
        response.Cache.SetExpires(New DateTime())
        response.Cache.SetNoServerCaching()
        response.AppendHeader("Content-Disposition", "attachment; filename=""" & fileName & """")

    End Sub

    ''' <summary>
    ''' Starting value of ExportDataToCSV.pageSize, the number of records asked for per GetRows
    ''' call.
    ''' </summary>
    Protected defaultPageSize As Integer = 5000

End Class
''' <summary>
''' The three private properties hold the workbook, its single sheet and the row that cells are
''' currently appended to.
''' </summary>
Public MustInherit Class ExportToExcelBaseClass
    Inherits ExportDataBaseClass


    Private _ISDexcelBook As ISDWorkbook
    Private Property ISDExcelBook() As ISDWorkbook
        Get
            Return Me._ISDexcelBook
        End Get

        Set(ByVal value As ISDWorkbook)
            Me._ISDexcelBook = value
        End Set
    End Property


    Private _ISDexcelSheet As ISDWorksheet
    Private Property ISDExcelSheet() As ISDWorksheet
        Get
            Return Me._ISDexcelSheet
        End Get

        Set(ByVal value As ISDWorksheet)
            Me._ISDexcelSheet = value
        End Set
    End Property


    Private _ISDexcelRow As ISDWorksheetRow
    Private Property ISDExcelRow() As ISDWorksheetRow
        Get
            Return Me._ISDexcelRow
        End Get

        Set(ByVal value As ISDWorksheetRow)
            Me._ISDexcelRow = value
        End Set
    End Property


    Protected Sub New()
        HeaderString = Nothing

    End Sub

    Protected Sub New(ByVal header As String)
        HeaderString = header
    End Sub

    ' Adds a column (header cell) to the excel book
    Protected Friend Sub AddColumnToExcelBook(ByVal column As Integer, ByVal caption As String, ByVal type As ISDDataType, ByVal width As Integer, ByVal format As String)
        ' Before CreateExcelBook the current row is Nothing and the call does nothing. Afterward
        ' the header cell goes into the first row, and the width is recorded in Columns in the
        ' same order.
        If Me.ISDExcelRow Is Nothing Then Exit Sub
        Me.ISDExcelRow.Cells.Add(New ISDWorksheetCell(caption, "HeaderRowStyle"))
        Me.ISDExcelSheet.Table.Columns.Add(width)
    End Sub

    ' Adds a cell to a row in a excel book.
    Protected Friend Sub AddCellToExcelRow(ByVal column As Integer, ByVal type As ISDDataType, ByVal val As Object, ByVal format As String)
        ' The style ID combines "Style" with the column number, so column 3 gives "Style3" and
        ' every cell in one column shares a style ID.
        Dim styleID As String = "Style"
        If Me.ISDExcelRow Is Nothing Then Exit Sub
        Me.ISDExcelRow.Cells.Add(New ISDWorksheetCell(val, type, styleID & column, format))
    End Sub

    ' Inserts a row in the active worksheet and makes it the current row
    Protected Friend Sub AddRowToExcelBook()
        If Me.ISDExcelSheet Is Nothing Then Exit Sub
        ' The new row replaces the current row, so the AddCellToExcelRow calls that follow fill
        ' this row.
        Me.ISDExcelRow = New ISDWorksheetRow
        Me.ISDExcelSheet.Table.Rows.Add(Me.ISDExcelRow)
    End Sub

    ' Creates the final workbook excel/ATTACHMENT and sends it to response stream.
    Protected Friend Sub SaveExcelBook(ByVal response As HttpResponse)
        Try
            Me.ISDExcelBook.Save(response.OutputStream, response)
        Catch ex As Exception
            Throw ex
        End Try
        ' The workbook is sent, and whatever the page writes afterwards is dropped. The request is
        ' completed rather than ended: under Mono the abort of response.End after a flush made the worker
        ' thread fail a later request.
        response.Flush()
        response.SuppressContent = True
        HttpContext.Current.ApplicationInstance.CompleteRequest()

    End Sub

    ' Creates master worksheet and table etc. (skeleton)
    Protected Friend Sub CreateExcelBook()
        ' The sheet and its first row are created here, so header cells added next land in row
        ' zero of Sheet1.
        Me.ISDExcelBook = New ISDWorkbook
        Me.ISDExcelBook.Properties.Title = Me.Title
        Me.ISDExcelSheet = New ISDWorksheet("Sheet1")
        Me.ISDExcelBook.Worksheets.Add(Me.ISDExcelSheet)
        Me.ISDExcelRow = New ISDWorksheetRow
        Me.ISDExcelSheet.Table.Rows.Add(Me.ISDExcelRow)
    End Sub


End Class


''' <summary>
''' Each public constructor wraps the table, filter and sort order in a DataForExport. It passes
''' Nothing when no column list is given, and the header string goes to the base class when one is
''' supplied.
''' </summary>
Public Class ExportDataToCSV
    Inherits ExportToCSVBaseClass

    Private data As DataForExport = Nothing ' used if tbl, wc etc are provided
    Public pageSize As Integer = defaultPageSize
    ''' <summary>
    ''' Read from data, so it needs one of the public constructors; the private one leaves data
    ''' Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property Title() As String
        Get
            Return data.Title
        End Get
    End Property


    Private Sub New()


    End Sub

    Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy, ByVal columns As BaseColumn())
        data = New DataForExport(tbl, wc, orderBy, columns)

    End Sub
    Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy)
        data = New DataForExport(tbl, wc, orderBy, Nothing)

    End Sub

    Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy, ByVal columns As BaseColumn(), ByVal header As String)
        MyBase.New(header)
        data = New DataForExport(tbl, wc, orderBy, columns)

    End Sub
    Public Sub New(ByVal tbl As BaseTable, ByVal wc As WhereClause, ByVal orderBy As OrderBy, ByVal header As String)
        MyBase.New(header)
        data = New DataForExport(tbl, wc, orderBy, Nothing)

    End Sub

    Public Function GetDataForExport(ByVal col As BaseColumn, ByVal rec As BaseRecord) As String
        Dim s As String = ""
        ' The expandable foreign key test runs before the column type switch, so such a column is
        ' formatted by rec.Format whatever its type.
        If col.TableDefinition.IsExpandableNonCompositeForeignKey(col) Then
            s = rec.Format(col)
        Else
            Select Case col.ColumnType
                ' Binary columns are always exported as an empty string. Every other
                ' type goes through rec.Format.
                Case BaseColumn.ColumnTypes.Binary
                Case BaseColumn.ColumnTypes.Currency, BaseColumn.ColumnTypes.AutoIncrement, BaseColumn.ColumnTypes.Integer
                    s = rec.Format(col)
                Case Else
                    s = rec.Format(col)
            End Select
        End If
        Return s
    End Function


    Protected Overrides Function WriteColumnHeader(ByVal exportRawValues As Boolean) As Boolean
        ' When the base class reports that it handled the header, no column titles are written
        ' here.
        If MyBase.WriteColumnHeader(exportRawValues) Then Return True
        Dim isForeignKey As Boolean
        Dim fk As ForeignKey
        Dim primaryKey As String
        For Each col As BaseColumn In data.ColumnList
            ' Uses the same null and IncludeInExport filter as WriteRows, so the titles line up
            ' with the data columns.
            If (col Is Nothing) OrElse data.IncludeInExport(col) = False Then
                Continue For
            End If

            If exportRawValues = False Then
                ' export title -- never use raw values
                WriteColumnTitle(col.Name)
            Else
                isForeignKey = col.TableDefinition.IsExpandableNonCompositeForeignKey(col)
                ' For raw values, an expandable foreign key column is titled with the primary key
                ' column name that GetPrimaryKeyColumnName returns, not with the column's own
                ' name.
                If isForeignKey Then
                    'get the primary key info
                    fk = data.DBTable.TableDefinition.GetExpandableNonCompositeForeignKey(col)
                    primaryKey = fk.GetPrimaryKeyColumnName(col)
                    WriteColumnTitle(primaryKey)
                Else
                    WriteColumnTitle(col.Name)
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Asks GetRows for up to pageSize records at a time. It stops when GetRows returns Nothing or
    ''' a page shorter than pageSize. With pageSize 5000, pages of 5000, 5000 and 2000 end after the
    ''' third call. A last page of exactly 5000 causes one more call, which ends the loop with
    ''' Nothing or an empty list (0 &lt; 5000).
    ''' </summary>
    Protected Sub WriteRows()
        Dim rows As ArrayList
        Dim exitFromLoop As Boolean = False
        Dim recCount As Integer = 0

        While (exitFromLoop = False)

            rows = data.GetRows(pageSize)
            If rows Is Nothing Then Exit While

            recCount = rows.Count

            For Each row As BaseRecord In rows
                For Each col As BaseColumn In data.ColumnList
                    ' Null entries in the column list are skipped, and Continue For skips excluded
                    ' columns in the inner loop only.
                    If col Is Nothing Then
                    Else
                        If data.IncludeInExport(col) = False Then
                            Continue For
                        End If


                        Dim val As String = GetDataForExport(col, row)

                        ' Passes the text together with data.IsString for the column to the
                        ' writer.
                        WriteColumnData(val, data.IsString(col))
                    End If
                Next


                ' Ends the output row once every included column of the record has been written.
                WriteNewRow()
            Next

            If recCount < pageSize Then exitFromLoop = True

        End While

    End Sub

    Public Overrides Sub Export(ByVal response As HttpResponse)
        ' A Nothing response returns without writing anything.
        If (response Is Nothing) Then
            Return
        End If
        Me.StartExport(response, False)
        Me.WriteRows()
        Me.FinishExport(response)
    End Sub

End Class
End Namespace
