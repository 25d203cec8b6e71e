''' <summary>
''' Settable Visible flag alongside a read-only MultiLevelMenu that returns a Menu control.
''' </summary>
Public Interface IMenuMobile


    '<9903b7a1-c9c5-4fc0-8fac-ed3c6b2f4e68>
    Property Visible() As Boolean


    '<5e97467d-ca1a-4c43-83af-012be271443b>
    ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu

End Interface
