''' <summary>
''' Exposes a Visible flag and the MultiLevelMenu Menu control, the latter read-only.
''' </summary>
Public Interface IMenu1


    '<aeafd0b2-5b3b-43ee-9ceb-db0bd441cf75>
    Property Visible() As Boolean


    '<1439a1af-50f5-4521-b205-328e2d966f42>
    ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu

End Interface
