Imports JobApplicationSystem.UI
Imports System.Web.SessionState

Namespace Global.JobApplicationSystem
''' <summary>
''' Application class; apart from creating a component container, all behavior comes from
''' BaseGlobal.
''' </summary>
Public Class [Global]
  Inherits JobApplicationSystem.BaseGlobal

  Private components As System.ComponentModel.IContainer

  Public Sub New()
    InitializeComponent()
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
  End Sub
End Class
End Namespace
