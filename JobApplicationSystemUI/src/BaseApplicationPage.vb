Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Web.UI
Imports BaseClasses.Utils
Imports BaseClasses.Data

''' <summary>
''' Represents the custom page class for your application.
''' </summary>
Public Class BaseApplicationPage
    Inherits BaseApplicationPageGEN

End Class
