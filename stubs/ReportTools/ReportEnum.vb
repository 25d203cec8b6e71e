' Stand-in for the report generator ReportTools, which is not to be had here: the alignments a
' report column or cell takes.
Namespace ReportTools.Shared
    Public Class ReportEnum
        Public Enum Align
            LeftAlign
            RightAlign
        End Enum
    End Class
End Namespace
