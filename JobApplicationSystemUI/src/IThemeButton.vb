''' <summary>
''' Toggles visibility and hands out the LinkButton control, which callers cannot reassign.
''' </summary>
Public Interface IThemeButton


    '<2c0cf7c3-4f7e-49bb-a011-e6ce12b594d9>
    Property Visible() As Boolean


    '<4be02e02-0b5c-4f19-a399-927e7405a528>
    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

End Interface
