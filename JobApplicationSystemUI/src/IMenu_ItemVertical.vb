''' <summary>
''' Exposes a Visible flag and the Button LinkButton control, the latter read-only.
''' </summary>
Public Interface IMenu_ItemVertical


    '<8b459afb-d36e-4d91-9ee5-59ddf1b09ae2>
    Property Visible() As Boolean


    '<f0160e6b-0eb2-415d-8582-e0a1535bf60f>
    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

End Interface
