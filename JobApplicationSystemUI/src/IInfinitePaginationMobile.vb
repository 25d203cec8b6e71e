''' <summary>
''' Mobile pager of the infinite lists.
''' </summary>
Public Interface IInfinitePaginationMobile

    Property Visible() As Boolean
    ''' <summary>
    ''' CurrentPage is a label here, where IInfinitePagination has a text box, so this pager shows
    ''' the page number without a field to type one; PageSize and Summary stay text boxes.
    ''' </summary>
    ReadOnly Property CurrentPage() As System.Web.UI.WebControls.Label
    ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox
    ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton
    ReadOnly Property Summary() As System.Web.UI.WebControls.TextBox

    Function GetCurrentPageSize() As Integer

End Interface
