Imports System.Web

Namespace Global.JobApplicationSystem

    ' Writes an export as a CSV file straight into the response: an optional header line, then one
    ' line a row, the values separated by commas and text values quoted.
    Public MustInherit Class ExportToCSVBaseClass
        Inherits ExportDataBaseClass

        Private _response As HttpResponse
        Private _columnsInRow As Integer = 0

        Protected Sub New()
            HeaderString = Nothing
        End Sub

        Protected Sub New(ByVal header As String)
            HeaderString = header
        End Sub

        ' Sets the response up for a CSV attachment named after the title and writes the column titles.
        Public Sub StartExport(ByVal response As HttpResponse, ByVal exportRawValues As Boolean)
            Me._response = response
            SetupResponse(response, Me.Title & ".csv")
            response.ContentType = "text/csv"
            response.ContentEncoding = System.Text.Encoding.UTF8
            WriteColumnHeader(exportRawValues)
            If Me._columnsInRow > 0 Then WriteNewRow()
        End Sub

        ' Writes the header string given to the constructor, if any, and says whether it did: the
        ' column titles are then not written.
        Protected Overridable Function WriteColumnHeader(ByVal exportRawValues As Boolean) As Boolean
            If String.IsNullOrEmpty(HeaderString) Then Return False
            Me._response.Write(HeaderString)
            WriteNewRow()
            Return True
        End Function

        Public Sub WriteColumnTitle(ByVal title As String)
            WriteColumnData(title, True)
        End Sub

        Public Sub WriteColumnData(ByVal value As Object, ByVal isString As Boolean)
            Dim text As String = ""
            If value IsNot Nothing Then text = value.ToString()
            If isString Then text = """" & text.Replace("""", """""") & """"
            If Me._columnsInRow > 0 Then Me._response.Write(",")
            Me._response.Write(text)
            Me._columnsInRow += 1
        End Sub

        Public Sub WriteNewRow()
            Me._response.Write(vbCrLf)
            Me._columnsInRow = 0
        End Sub

        ' Sends what was written and completes the request; whatever the page writes afterwards is dropped.
        ' The request is not ended with response.End: under Mono its abort after a flush made the worker
        ' thread fail a later request.
        Public Sub FinishExport(ByVal response As HttpResponse)
            response.Flush()
            response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Sub

    End Class

End Namespace
