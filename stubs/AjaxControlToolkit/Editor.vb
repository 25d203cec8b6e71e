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

        ' The box with its text after one line break, without the indent Mono writes after it: a
        ' browser drops the line break but would post the indent back as part of the text.
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            Me.RenderBeginTag(writer)
            writer.InnerWriter.Write(vbCrLf)
            System.Web.HttpUtility.HtmlEncode(Me.Text, writer)
            Me.RenderEndTag(writer)
        End Sub
    End Class
End Namespace
