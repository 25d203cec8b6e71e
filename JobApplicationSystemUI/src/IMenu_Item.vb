''' <summary>
''' Pairs a settable Visible flag with read-only access to a LinkButton control.
''' </summary>
Public Interface IMenu_Item


    '<04b8a721-95de-499d-9fc9-11ac3cd28b76>
    Property Visible() As Boolean


    '<7a64d6a4-0ea1-420e-9094-d825da18bbfd>
    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

End Interface
