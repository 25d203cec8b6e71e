''' <summary>
''' Has the same members as the other LinkButton contracts here: a settable Visible flag and a
''' read-only Button.
''' </summary>
Public Interface IMenu_Item_HighlightedVertical


    '<8991f18c-90d8-40c0-9326-3056b9d064d4>
    Property Visible() As Boolean


    '<9e563135-2ae0-443b-bd7a-c4d4ec7350fb>
    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

End Interface
