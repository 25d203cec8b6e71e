Imports System.Drawing.Imaging
Imports System.IO

Imports BaseClasses.Data

''' <summary>
''' Shared/ExportFieldValue.aspx, the address of FormatImageUrl and of the pages' GetImage: sends the
''' bytes of the image or file column Field of the record Record (its key) of the table Table, the
''' three encrypted as the pages encrypt them, with the image's content type.
''' </summary>
Public Class ExportFieldValue
    Inherits BaseApplicationPage

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The image is part of the page that shows it, not a page of its own to go back to.
        Me.RemoveCurrentRequestFromSessionNavigationHistory()
        Me.Authorize("")

        Dim table As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(Me.GetDecryptedURLParameter("Table")), PrimaryKeyTable)
        Dim column As BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(Me.GetDecryptedURLParameter("Field"))
        Dim data As Byte() = table.GetRecordData(Me.GetDecryptedURLParameter("Record"), False).GetValue(column).ToBinary()

        Me.Response.Clear()
        Me.Response.ContentType = ContentTypeOf(data)
        If data IsNot Nothing Then Me.Response.OutputStream.Write(data, 0, data.Length)
        ' The bytes are sent, and nothing the page might write afterwards follows them.
        Me.Response.Flush()
        Me.Response.SuppressContent = True
        Me.Context.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>The MIME type of the image the data holds, as its decoder names it; application/octet-stream for other files.</summary>
    Private Shared Function ContentTypeOf(ByVal data As Byte()) As String
        Try
            Using image As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(data))
                For Each codec As ImageCodecInfo In ImageCodecInfo.GetImageDecoders()
                    If codec.FormatID = image.RawFormat.Guid Then Return codec.MimeType
                Next
            End Using
        Catch ex As ArgumentException
        End Try
        Return "application/octet-stream"
    End Function

End Class
