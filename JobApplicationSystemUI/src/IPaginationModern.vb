''' <summary>
''' Modern pager.
''' </summary>
Public Interface IPaginationModern

    ''' <summary>
    ''' Has no Visible property, unlike IPagination and IPaginationShort, so it cannot be hidden
    ''' through this interface; CurrentPage and PageSize are editable text boxes beside the five
    ''' buttons.
    ''' </summary>
    ReadOnly Property CurrentPage() As System.Web.UI.WebControls.TextBox
    ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox
    ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton

    Sub LoadData()

    Function GetCurrentPageSize() As Integer

End Interface
