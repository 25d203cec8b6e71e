Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Base of the application's user controls (headers, footers, pagers, theme buttons): the hooks
''' the controls override, saving their values to session when the page asks, and resource texts.
''' </summary>
Public Class BaseApplicationUserControl
    Inherits System.Web.UI.UserControl

    Protected Overridable Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    ''' <summary>
    ''' Saves the control's values when the page asks for it, as the page is unloaded.
    ''' </summary>
    Private Sub Control_SaveControls_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Dim thisPage As BaseApplicationPage = TryCast(Me.Page, BaseApplicationPage)
        If thisPage IsNot Nothing AndAlso thisPage.ShouldSaveControlsToSession Then
            SaveControlsToSession()
        End If
    End Sub

    Protected Overridable Sub SaveControlsToSession()
    End Sub

    Protected Overridable Sub ClearControlsFromSession()
    End Sub

    Public Overridable Sub SetControl(ByVal control As String)
    End Sub

    Public Overridable Sub SaveData()
    End Sub

    Public Overridable Function GetResourceValue(ByVal keyVal As String, ByVal appName As String) As String
        Return BaseClasses.Resources.AppResources.GetResourceValue(keyVal, appName)
    End Function

    Public Overridable Function GetResourceValue(ByVal keyVal As String) As String
        Return BaseClasses.Resources.AppResources.GetResourceValue(keyVal, Nothing)
    End Function

End Class
