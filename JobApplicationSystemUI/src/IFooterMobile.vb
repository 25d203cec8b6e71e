Public Interface IFooterMobile


    '<c4de3d9b-f503-44b0-8d36-07b7d220ab20>
    Property Visible() As Boolean


    '<fade165a-2eca-4e55-987b-b9afc8fdd4c6>
    ReadOnly Property CopyrightMobile() As System.Web.UI.WebControls.Literal

End Interface
