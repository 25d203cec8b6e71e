''' <summary>
''' Pairs a settable Visible flag with read-only access to a Menu control.
''' </summary>
Public Interface IMenu


    '<1b9d8a30-c7b9-4e76-8080-8655ee57d4ec>
    Property Visible() As Boolean


    '<46b98ce5-b8f8-4ce1-bd09-f7cdfa76feaf>
    ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu

End Interface
