Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' Gives the business tests their own copy of the site's database: a new temp folder holding
''' JobApplication.db, made from the site's App_Data/schema.sql and sample.sql, and set as the
''' |DataDirectory| that App.config's connection string names. Made once per test run.
''' </summary>
Public NotInheritable Class ScratchDatabase
    Private Shared ReadOnly Lock As New Object()
    Private Shared _folder As String

    Public Shared Sub EnsureCreated()
        SyncLock Lock
            If _folder IsNot Nothing Then Return
            Dim appData As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(appData, "JobApplicationSystemUI"))
                appData = Path.GetDirectoryName(appData.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            appData = Path.Combine(appData, "JobApplicationSystemUI", "src", "App_Data")
            Dim folder As String = Path.Combine(Path.GetTempPath(), "JobApplicationSystem.Tests." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Using conn As New SqliteConnection("Data Source=" & Path.Combine(folder, "JobApplication.db") & ";Version=3")
                conn.Open()
                For Each script As String In {"schema.sql", "sample.sql"}
                    Using cmd As SqliteCommand = conn.CreateCommand()
                        cmd.CommandText = File.ReadAllText(Path.Combine(appData, script))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            AppDomain.CurrentDomain.SetData("DataDirectory", folder)
            AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Delete
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Delete
            _folder = folder
        End SyncLock
    End Sub

    Private Shared Sub Delete(sender As Object, e As EventArgs)
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub
End Class
