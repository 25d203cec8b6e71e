''' <summary>
''' Pager with page, page size and item count fields.
''' </summary>
Public Interface IPagination

    Property Visible() As Boolean
    ReadOnly Property CurrentPage() As System.Web.UI.WebControls.TextBox
    ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox
    ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' TotalItems and TotalPages are labels, for display only, while CurrentPage and PageSize are
    ''' text boxes the user can edit.
    ''' </summary>
    ReadOnly Property TotalItems() As System.Web.UI.WebControls.Label
    ReadOnly Property TotalPages() As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Gives the page size as an integer, so callers need not parse the PageSize text themselves.
    ''' </summary>
    Function GetCurrentPageSize() As Integer

End Interface
