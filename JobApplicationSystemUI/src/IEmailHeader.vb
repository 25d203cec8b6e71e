''' <summary>
''' Lets callers toggle visibility and reach the Logo Image control directly.
''' </summary>
Public Interface IEmailHeader


    '<ac934f92-e3bb-44c2-b243-d94865394745>
    Property Visible() As Boolean


    '<f2177c5b-2abb-4832-bd9f-eeea7d8db2e3>
    ReadOnly Property Logo() As System.Web.UI.WebControls.Image

End Interface
