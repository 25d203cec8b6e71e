Imports JobApplicationSystem.UI
Namespace Global.JobApplicationSystem
Public Class BaseGlobal
    Inherits BaseClasses.Global

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Application_Start(sender, e)

        ' Set the property to support projects migrated from
        ' previous versions of Web Compiler. 
        System.AppDomain.CurrentDomain.SetData("SQLServerCompactEditionUnderWebHosting", True)

    End Sub


End Class
End Namespace
