Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The PDF, Word and Import buttons of a desktop table, driven through the running site.
Public Class DesktopReportsImportTests

    Private Const List As String = "Departments/Group-By-Departments-Table.aspx"

    ' The list searched for "Fin", then the report of the button.
    Private Shared Function Report(button As String) As Byte()
        Dim s = SiteSession.SignedIn()
        s.Open(List)
        s.SetField("SearchText", "Fin")
        s.Click("SearchButton")
        s.Click(button)
        Return s.Bytes
    End Function

    <Fact>
    Public Sub GroupBy_PdfHoldsTheListedRows()
        Dim pdf = Path.GetTempFileName()
        Dim bytes = Report("PDFButton")
        ' The body ends where the PDF ends, with no page after it.
        Assert.EndsWith("%%EOF", System.Text.Encoding.ASCII.GetString(bytes).TrimEnd())
        File.WriteAllBytes(pdf, bytes)
        Dim pdftotext = Process.Start(New ProcessStartInfo("pdftotext", pdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text = pdftotext.StandardOutput.ReadToEnd()
        pdftotext.WaitForExit()
        File.Delete(pdf)
        Assert.Contains("Departments", text)
        Assert.Contains("Finance", text)
        Assert.DoesNotContain("Engineering", text)
    End Sub

    <Fact>
    Public Sub GroupBy_WordHoldsTheListedRows()
        Dim bytes = Report("WordButton")
        ' The body ends with the zip's end record (22 bytes, no comment), with no page after it.
        Assert.Equal(New Byte() {&H50, &H4B, 5, 6}, bytes.Skip(bytes.Length - 22).Take(4))
        Using docx As New ZipArchive(New MemoryStream(bytes))
            Dim text = New StreamReader(docx.GetEntry("word/document.xml").Open()).ReadToEnd()
            Assert.Contains(">Finance<", text)
            Assert.DoesNotContain("Engineering", text)
        End Using
    End Sub

    <Fact>
    Public Sub GroupBy_ImportAddsTheRowsOfACsvAndRefusesAnUnknownColumn()
        Dim s = SiteSession.SignedIn()
        Dim name = "Imported " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Import opens the import page in a window of its own.
        Dim import = Regex.Match(WebUtility.HtmlDecode(s.Open(List)), "window.open\('([^']*SelectFileToImport[^']*)'").Groups(1).Value
        s.Open(import)
        Assert.Contains("has no column Colour", s.Click("ImportButton", "ImportFile", "Name,Colour" & vbLf & name & " X,red"))
        s.Open(import)
        s.Click("ImportButton", "ImportFile", "Name,Image" & vbCrLf & name & " A,a.png" & vbCrLf & """" & name & ", B"",")
        Assert.Contains(List, s.Url)
        s.SetField("SearchText", name)
        Dim names = SiteSession.Cells(s.Click("SearchButton"), "Name")
        Assert.Contains(name & " A", names)
        Assert.Contains(name & ", B", names)
        Assert.Equal(2, names.Count)
    End Sub

End Class
