' Stand-in for the report generator ReportTools, which is not to be had here: a small working
' replacement with the members the desktop tables' PDF and Word buttons call. A report is the columns
' given by AddColumn and the rows given by AddData and WriteRow, laid out as a table under its Title,
' with page numbers ("<Page> n / m"): PDFReport.Close writes a PDF through the package PDFsharp,
' WordReport.save a Word document (.docx) through NPOI's XWPF; ReportInByteArray then holds the file.
' Column widths are relative; a table wider than a portrait page's text (widths taken as millimetres)
' goes on landscape pages. SpecificReportFileName names a layout file of the original generator; its
' format is the generator's own, so it is not read, and a missing one is no error.
Imports System.Collections.Generic
Imports System.IO
Imports NPOI.OpenXmlFormats.Wordprocessing
Imports NPOI.XWPF.Model
Imports NPOI.XWPF.UserModel
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports ReportTools.Shared

Namespace ReportTools.ReportCreator
    Public MustInherit Class Report
        Protected Class Column
            Public Header As String
            Public HeaderAlign As ReportEnum.Align
            Public Key As String
            Public Width As Single
        End Class

        Protected Class Cell
            Public Text As String
            Public Align As ReportEnum.Align
        End Class

        ' A portrait A4 page's text width in millimetres (210 less two margins of 15).
        Private Const PortraitTextWidth As Single = 180

        Protected ReadOnly Columns As New List(Of Column)
        Protected ReadOnly Rows As New List(Of Cell())
        Protected Bytes As Byte()
        Private ReadOnly _row As New Dictionary(Of String, Cell)

        Public Property Title As String
        ''' <summary>The word set before the page number.</summary>
        Public Property Page As String
        Public Property ApplicationPath As String
        Public Property SpecificReportFileName As String

        ''' <summary>The file made by Close (PDF) or save (Word).</summary>
        Public ReadOnly Property ReportInByteArray() As Byte()
            Get
                Return Bytes
            End Get
        End Property

        Public Sub AddColumn(ByVal columnName As String, ByVal headerAlign As ReportEnum.Align, ByVal dataKey As String, ByVal dataAlign As ReportEnum.Align, ByVal width As Single)
            Columns.Add(New Column With {.Header = columnName, .HeaderAlign = headerAlign, .Key = dataKey, .Width = width})
        End Sub

        ''' <summary>Sets the current row's cell of the column whose key is dataKey; maxLength (if above 0) cuts the value.</summary>
        Public Sub AddData(ByVal dataKey As String, ByVal value As String, ByVal align As ReportEnum.Align, Optional ByVal maxLength As Integer = 0)
            value = If(value, "")
            If maxLength > 0 AndAlso value.Length > maxLength Then value = value.Substring(0, maxLength)
            _row(dataKey) = New Cell With {.Text = value, .Align = align}
        End Sub

        ''' <summary>Adds the current row (a column without data stays empty) and starts a new one.</summary>
        Public Sub WriteRow()
            Dim cells(Columns.Count - 1) As Cell
            For i As Integer = 0 To Columns.Count - 1
                If Not _row.TryGetValue(Columns(i).Key, cells(i)) Then cells(i) = New Cell With {.Text = ""}
            Next
            Rows.Add(cells)
            _row.Clear()
        End Sub

        Protected ReadOnly Property Landscape() As Boolean
            Get
                Dim total As Single = 0
                For Each c As Column In Columns
                    total += c.Width
                Next
                Return total > PortraitTextWidth
            End Get
        End Property

        ''' <summary>The columns' widths, in proportion, adding up to total.</summary>
        Protected Function ColumnWidths(ByVal total As Double) As Double()
            Dim sum As Double = 0
            For Each c As Column In Columns
                sum += Math.Max(c.Width, 1)
            Next
            Dim result(Columns.Count - 1) As Double
            For i As Integer = 0 To Columns.Count - 1
                result(i) = total * Math.Max(Columns(i).Width, 1) / sum
            Next
            Return result
        End Function

        Protected Function HeaderCells() As Cell()
            Dim cells(Columns.Count - 1) As Cell
            For i As Integer = 0 To Columns.Count - 1
                cells(i) = New Cell With {.Text = Columns(i).Header, .Align = Columns(i).HeaderAlign}
            Next
            Return cells
        End Function
    End Class

    Public Class PDFReport
        Inherits Report

        Private Const Margin As Double = 42.5 ' 15 mm in points
        Private Const Pad As Double = 3
        Private ReadOnly _font As XFont
        Private ReadOnly _bold As XFont
        Private ReadOnly _titleFont As XFont

        Public Sub New()
            DejaVuFontResolver.Register()
            _font = New XFont(DejaVuFontResolver.Family, 9, XFontStyleEx.Regular, XPdfFontOptions.UnicodeDefault)
            _bold = New XFont(DejaVuFontResolver.Family, 9, XFontStyleEx.Bold, XPdfFontOptions.UnicodeDefault)
            _titleFont = New XFont(DejaVuFontResolver.Family, 14, XFontStyleEx.Bold, XPdfFontOptions.UnicodeDefault)
        End Sub

        ''' <summary>Writes the PDF into ReportInByteArray.</summary>
        Public Sub Close()
            Using doc As New PdfDocument()
                doc.Info.Title = If(Title, "")
                Dim gfx As XGraphics = Nothing
                Dim y As Double, bottom As Double, widths As Double() = Nothing
                For i As Integer = -1 To Rows.Count - 1
                    Dim cells As Cell() = If(i < 0, HeaderCells(), Rows(i))
                    Dim lines As List(Of String)() = Nothing
                    Dim height As Double = 0
                    If gfx IsNot Nothing Then height = Measure(gfx, cells, widths, lines, _font)
                    If gfx Is Nothing OrElse y + height > bottom Then
                        ' A new page: the title and the column headers on top.
                        If gfx IsNot Nothing Then gfx.Dispose()
                        Dim pdfPage As PdfPage = doc.AddPage()
                        pdfPage.Size = PdfSharp.PageSize.A4
                        If Landscape Then pdfPage.Orientation = PdfSharp.PageOrientation.Landscape
                        gfx = XGraphics.FromPdfPage(pdfPage)
                        widths = ColumnWidths(pdfPage.Width.Point - 2 * Margin)
                        bottom = pdfPage.Height.Point - Margin - 2 * _font.GetHeight()
                        gfx.DrawString(If(Title, ""), _titleFont, XBrushes.Black, Margin, Margin, XStringFormats.TopLeft)
                        y = Margin + 28
                        Dim headerLines As List(Of String)() = Nothing
                        Dim headerHeight As Double = Measure(gfx, HeaderCells(), widths, headerLines, _bold)
                        gfx.DrawRectangle(XBrushes.LightGray, Margin, y, pdfPage.Width.Point - 2 * Margin, headerHeight)
                        y = DrawRow(gfx, HeaderCells(), widths, headerLines, _bold, y, headerHeight)
                        If i < 0 Then Continue For
                        height = Measure(gfx, cells, widths, lines, _font)
                    End If
                    y = DrawRow(gfx, cells, widths, lines, _font, y, height)
                Next
                gfx.Dispose()
                ' Page numbers, once the number of pages is known.
                For n As Integer = 0 To doc.PageCount - 1
                    Using g As XGraphics = XGraphics.FromPdfPage(doc.Pages(n), XGraphicsPdfPageOptions.Append)
                        g.DrawString(Page & " " & (n + 1) & " / " & doc.PageCount, _font, XBrushes.Black,
                                     doc.Pages(n).Width.Point - Margin, doc.Pages(n).Height.Point - Margin, XStringFormats.BottomRight)
                    End Using
                Next
                Using stream As New MemoryStream()
                    doc.Save(stream, False)
                    Bytes = stream.ToArray()
                End Using
            End Using
        End Sub

        ''' <summary>Wraps each cell's text into its column; returns the row's height.</summary>
        Private Function Measure(ByVal gfx As XGraphics, ByVal cells As Cell(), ByVal widths As Double(), ByRef lines As List(Of String)(), ByVal font As XFont) As Double
            Dim most As Integer = 1
            ReDim lines(cells.Length - 1)
            For c As Integer = 0 To cells.Length - 1
                lines(c) = Wrap(gfx, cells(c).Text, widths(c) - 2 * Pad, font)
                most = Math.Max(most, lines(c).Count)
            Next
            Return most * _font.GetHeight() + 2 * Pad
        End Function

        Private Function DrawRow(ByVal gfx As XGraphics, ByVal cells As Cell(), ByVal widths As Double(), ByVal lines As List(Of String)(), ByVal font As XFont, ByVal y As Double, ByVal height As Double) As Double
            Dim x As Double = Margin
            For c As Integer = 0 To cells.Length - 1
                Dim right As Boolean = cells(c).Align = ReportEnum.Align.RightAlign
                For l As Integer = 0 To lines(c).Count - 1
                    gfx.DrawString(lines(c)(l), font, XBrushes.Black, If(right, x + widths(c) - Pad, x + Pad), y + Pad + l * _font.GetHeight(),
                                   If(right, XStringFormats.TopRight, XStringFormats.TopLeft))
                Next
                x += widths(c)
            Next
            gfx.DrawLine(XPens.Gray, Margin, y + height, x, y + height)
            Return y + height
        End Function

        ''' <summary>The text in lines that fit width: broken at spaces, and inside words longer than a line.</summary>
        Private Shared Function Wrap(ByVal gfx As XGraphics, ByVal text As String, ByVal width As Double, ByVal font As XFont) As List(Of String)
            Dim lines As New List(Of String)
            For Each paragraph As String In text.Replace(vbCr, "").Split(ControlChars.Lf)
                Dim line As String = ""
                For Each word As String In paragraph.Split(" "c)
                    Dim candidate As String = If(line = "", word, line & " " & word)
                    If line <> "" AndAlso gfx.MeasureString(candidate, font).Width > width Then
                        lines.Add(line)
                        candidate = word
                    End If
                    line = candidate
                    While line.Length > 1 AndAlso gfx.MeasureString(line, font).Width > width
                        Dim n As Integer = line.Length - 1
                        While n > 1 AndAlso gfx.MeasureString(line.Substring(0, n), font).Width > width
                            n -= 1
                        End While
                        lines.Add(line.Substring(0, n))
                        line = line.Substring(n)
                    End While
                Next
                lines.Add(line)
            Next
            Return lines
        End Function
    End Class

    Public Class WordReport
        Inherits Report

        ' A4 in twentieths of a point, with margins of 2 cm.
        Private Const ShortSide As Integer = 11906
        Private Const LongSide As Integer = 16838
        Private Const Margin As Integer = 1134

        ''' <summary>Writes the Word document (.docx) into ReportInByteArray.</summary>
        Public Sub save()
            Dim doc As New XWPFDocument()
            Dim head As XWPFRun = doc.CreateParagraph().CreateRun()
            head.IsBold = True
            head.FontSize = 14
            head.SetText(If(Title, ""))

            Dim table As XWPFTable = doc.CreateTable(1, Columns.Count)
            Dim pageWidth As Integer = If(Landscape, LongSide, ShortSide)
            Dim widths As Double() = ColumnWidths(pageWidth - 2 * Margin)
            For c As Integer = 0 To Columns.Count - 1
                table.SetColumnWidth(c, CULng(widths(c)))
            Next
            Fill(table.GetRow(0), HeaderCells(), True)
            table.GetRow(0).IsRepeatHeader = True
            For Each cells As Cell() In Rows
                Fill(table.CreateRow(), cells, False)
            Next

            ' Footer: the page word and a PAGE field.
            Dim footer As New XWPFParagraph(New CT_P(), doc)
            footer.Alignment = ParagraphAlignment.RIGHT
            footer.CreateRun().SetText(Page & " ")
            footer.CreateRun().GetCTR().AddNewFldChar().fldCharType = ST_FldCharType.begin
            footer.CreateRun().GetCTR().AddNewInstrText().Value = "PAGE"
            footer.CreateRun().GetCTR().AddNewFldChar().fldCharType = ST_FldCharType.end
            Dim section As New CT_SectPr With {.headerReference = New List(Of CT_HdrFtrRef), .footerReference = New List(Of CT_HdrFtrRef)}
            doc.Document.body.sectPr = section
            Dim policy As New XWPFHeaderFooterPolicy(doc, section)
            policy.CreateFooter(ST_HdrFtr.[default], New XWPFParagraph() {footer})
            section.pgSz = New CT_PageSz With {.w = CULng(pageWidth), .h = CULng(If(Landscape, ShortSide, LongSide))}
            If Landscape Then section.pgSz.orient = ST_PageOrientation.landscape
            section.pgMar = New CT_PageMar With {.top = CStr(Margin), .bottom = CStr(Margin), .left = CULng(Margin), .right = CULng(Margin), .header = 709, .footer = 709}

            Using stream As New MemoryStream()
                doc.Write(stream)
                Bytes = stream.ToArray()
            End Using
        End Sub

        Private Shared Sub Fill(ByVal row As XWPFTableRow, ByVal cells As Cell(), ByVal bold As Boolean)
            For c As Integer = 0 To cells.Length - 1
                Dim p As XWPFParagraph = row.GetCell(c).Paragraphs(0)
                p.Alignment = If(cells(c).Align = ReportEnum.Align.RightAlign, ParagraphAlignment.RIGHT, ParagraphAlignment.LEFT)
                Dim run As XWPFRun = p.CreateRun()
                run.IsBold = bold
                run.SetText(cells(c).Text)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Gives PDFsharp, which finds no fonts of its own on Linux, DejaVu Sans (regular and bold) from
    ''' Debian's package fonts-dejavu-core (start.sh and test.sh install it when missing).
    ''' </summary>
    Friend Class DejaVuFontResolver
        Implements IFontResolver

        Public Const Family As String = "DejaVu Sans"
        Private Const Folder As String = "/usr/share/fonts/truetype/dejavu/"
        Private Shared ReadOnly Lock As New Object()

        Public Shared Sub Register()
            SyncLock Lock
                If Not TypeOf GlobalFontSettings.FontResolver Is DejaVuFontResolver Then GlobalFontSettings.FontResolver = New DejaVuFontResolver()
            End SyncLock
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(If(bold, "DejaVuSans-Bold", "DejaVuSans"), False, italic)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(Folder & faceName & ".ttf")
        End Function
    End Class
End Namespace
