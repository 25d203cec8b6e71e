''' <summary>
''' Pairs a settable Visible flag with read-only access to a Literal control.
''' </summary>
Public Interface IFooter


    '<f712f385-b96d-4895-95b3-9380bad7bae4>
    Property Visible() As Boolean


    '<2ca30ba4-7e9a-444c-8073-9da4ed3b0f2a>
    ReadOnly Property Copyright() As System.Web.UI.WebControls.Literal

End Interface
