' Stand-in for BaseClasses.Web.UI.WebControls.BaseMenuControl of the BaseClasses runtime library
' (not to be had): the base of the application's menu user controls.

Imports System.Web.UI

Namespace BaseClasses.Web.UI.WebControls

    Public Class BaseMenuControl
        Inherits System.Web.UI.UserControl
        Implements BaseClasses.IMenuComponent

        ''' <summary>
        ''' The name of the menu item of the page shown (e.g. "DepartmentsMenuItem").
        ''' </summary>
        Public Property HiliteSettings() As String Implements BaseClasses.IMenuComponent.HiliteSettings
            Get
                Return CStr(Me.ViewState("HiliteSettings"))
            End Get
            Set(ByVal value As String)
                Me.ViewState("HiliteSettings") = value
            End Set
        End Property

        Protected Overridable Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        End Sub

    End Class

End Namespace
