''' <summary>
''' Page header with the sign-in and settings buttons.
''' </summary>
Public Interface IHeader

    Property Visible() As Boolean

    Sub LoadData()
    Sub SetHeaderSettings()
    Sub SetSignIn()
    Sub HeaderSettings_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    Sub SignIn_Click(ByVal sender As Object, ByVal args As System.EventArgs)

End Interface
