''' <summary>
''' Settable Visible flag alongside a read-only Button property that returns a LinkButton.
''' </summary>
Public Interface IThemeButtonMobile


    '<fa9f13db-f219-42e9-b7e8-6d852fb5e9ab>
    Property Visible() As Boolean


    '<342f05be-4375-4d4f-bc20-6c07d6340273>
    ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton

End Interface
