' Stand-in for the AjaxControlToolkit HTML editor, which is not to be had here: a multi-line text box
' whose Content is the posted text.
Imports System.Web.UI.WebControls

Namespace AjaxControlToolkit.HTMLEditor
    Public Class Editor
        Inherits TextBox

        Public Sub New()
            Me.TextMode = TextBoxMode.MultiLine
        End Sub

        Public Property Content() As String
            Get
                Return Me.Text
            End Get
            Set(ByVal value As String)
                Me.Text = value
            End Set
        End Property
    End Class
End Namespace
