' Stand-in for the report generator ReportTools, which is not to be had here. No report generator is
' part of this build: making a PDF or Word report refuses with a NotSupportedException, which the
' table controls show to the user as an alert.
Imports ReportTools.Shared

Namespace ReportTools.ReportCreator
    Public MustInherit Class Report
        Public Property Title As String
        Public Property Page As String
        Public Property ApplicationPath As String
        Public Property SpecificReportFileName As String

        Protected Sub New(ByVal kind As String)
            Throw New NotSupportedException(kind & " reports are not available: no report generator is part of this build.")
        End Sub

        Public ReadOnly Property ReportInByteArray() As Byte()
            Get
                Return Nothing
            End Get
        End Property

        Public Sub AddColumn(ByVal columnName As String, ByVal headerAlign As ReportEnum.Align, ByVal dataKey As String, ByVal dataAlign As ReportEnum.Align, ByVal width As Single)
        End Sub

        Public Sub AddData(ByVal dataKey As String, ByVal value As String, ByVal align As ReportEnum.Align, Optional ByVal maxLength As Integer = 0)
        End Sub

        Public Sub WriteRow()
        End Sub
    End Class

    Public Class PDFReport
        Inherits Report

        Public Sub New()
            MyBase.New("PDF")
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class WordReport
        Inherits Report

        Public Sub New()
            MyBase.New("Word")
        End Sub

        Public Sub save()
        End Sub
    End Class
End Namespace
