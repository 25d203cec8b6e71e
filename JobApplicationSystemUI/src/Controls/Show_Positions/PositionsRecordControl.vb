' Declares the positions record control for this page as an empty subclass of
' BasePositionsRecordControl, with no members of its own.
Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


Namespace Controls.Show_Positions

  Public Class PositionsRecordControl
    Inherits BasePositionsRecordControl
  End Class
  
End Namespace
