' Table adapter that relays either the default or the connection-name constructor to
' DynamicSQLServerAdapter and adds nothing else.
Imports BaseClasses.Data.SqlProvider

Namespace Data

  Public Class BaseJobOpeningsSqlTable
  
    Inherits BaseClasses.Data.SqlProvider.DynamicSQLServerAdapter

    Public Sub New()
      MyBase.New()
    End Sub
	
    Public Sub New(ByVal connectionName As String)
      MyBase.New(connectionName)
    End Sub

  End Class
End Namespace
