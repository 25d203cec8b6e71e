Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Represents the custom menu control class for your application.
''' </summary>
Public Class BaseApplicationMenuControl
    Inherits BaseApplicationMenuControlGEN

End Class
