''' <summary>
''' Short pager: page buttons and the total page count.
''' </summary>
Public Interface IPaginationShort

    ''' <summary>
    ''' Has no PageSize text box and no GetCurrentPageSize, so the page size cannot be read or set
    ''' through this interface; only TotalPages is shown as a label.
    ''' </summary>
    Property Visible() As Boolean
    ReadOnly Property CurrentPage() As System.Web.UI.WebControls.TextBox
    ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton
    ReadOnly Property TotalPages() As System.Web.UI.WebControls.Label

End Interface
