Option Strict On
Imports Microsoft.VisualBasic
Imports System


Namespace Data
' There are no comments for EmploymentHistorySqlTable in the schema.
Public Class EmploymentHistorySqlTable
    Inherits BaseEmploymentHistorySqlTable
End Class

End Namespace
