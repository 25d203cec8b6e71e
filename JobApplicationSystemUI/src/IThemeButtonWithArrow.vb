''' <summary>
''' Theme button with an arrow image.
''' </summary>
Public Interface IThemeButtonWithArrow

    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

    ReadOnly Property ArrowImage() As System.Web.UI.WebControls.Image

End Interface
