Option Strict On
Option Explicit On
Imports BaseClasses.Web.UI.WebControls

Partial Public Class ThemeButton

 End Class
