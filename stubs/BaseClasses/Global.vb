' Stand-in for the runtime library BaseClasses, which is not to be had: the application class.
Namespace BaseClasses
    Public Class [Global]
        Inherits System.Web.HttpApplication

        Protected Overridable Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        End Sub
    End Class
End Namespace
