''' <summary>
''' Toggles visibility and hands out the Menu control, which callers cannot reassign.
''' </summary>
Public Interface IMenu3


    '<ac4ae05a-2106-4bcf-ad18-a44cc09c5b7d>
    Property Visible() As Boolean


    '<2b06c2b4-6144-48dd-b7d1-84ea00584824>
    ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu

End Interface
