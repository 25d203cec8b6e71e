' Declares the departments table control for the positions page as an empty subclass of
' BaseDepartmentsTableControl, with no members of its own.
Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


Namespace Controls.Show_Positions

  Public Class DepartmentsTableControl
    Inherits BaseDepartmentsTableControl
  End Class
  
End Namespace
