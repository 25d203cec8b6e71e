' Stand-in for the AjaxControlToolkit tab container, which is not to be had here: a plain container
' that renders its tab panels one after another.
Imports System.Web.UI.WebControls

Namespace AjaxControlToolkit
    Public Class TabContainer
        Inherits Panel
    End Class
End Namespace
