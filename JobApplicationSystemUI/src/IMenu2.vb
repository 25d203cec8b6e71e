''' <summary>
''' Settable visibility plus a getter that returns a Menu control as MultiLevelMenu.
''' </summary>
Public Interface IMenu2


    '<074b4240-2f16-43b2-995a-d888bf3764b3>
    Property Visible() As Boolean


    '<206eb20c-7a0b-4dbe-97f6-a452904c3e2e>
    ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu

End Interface
