' Stand-in for the runtime library BaseClasses, which is not to be had: the quick selector, a list whose
' items a pop-up page can fill and select.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace BaseClasses.Web.UI.WebControls
    Public Class QuickSelector
        Inherits ListBox

        Private _fieldMaxLength As Integer = 0

        Public Sub New()
            Me.Rows = 1
        End Sub

        ''' <summary>Items longer than maxLength characters are shown cut to that length.</summary>
        Public Sub SetFieldMaxLength(ByVal maxLength As Integer)
            _fieldMaxLength = maxLength
        End Sub

        ''' <summary>
        ''' A value picked in the selector page is added to the list on the client: the posted values that
        ''' are not items yet become items, so that they can be selected.
        ''' </summary>
        Protected Overrides Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean
            Dim posted() As String = postCollection.GetValues(postDataKey)
            If posted IsNot Nothing Then
                For Each value As String In posted
                    If Me.Items.FindByValue(value) Is Nothing Then
                        Me.Items.Add(New ListItem(value, value))
                    End If
                Next
            End If
            Return MyBase.LoadPostData(postDataKey, postCollection)
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            If _fieldMaxLength > 0 Then
                For Each item As ListItem In Me.Items
                    If item.Text IsNot Nothing AndAlso item.Text.Length > _fieldMaxLength Then
                        item.Text = item.Text.Substring(0, _fieldMaxLength)
                    End If
                Next
            End If
            MyBase.OnPreRender(e)
        End Sub
    End Class
End Namespace
