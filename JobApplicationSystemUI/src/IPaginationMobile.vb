''' <summary>
''' Mobile pager: the page buttons, the current page label and the page size.
''' </summary>
Public Interface IPaginationMobile

    Sub LoadData()

    ''' <summary>
    ''' Same formula signature as IPaginationMedium's, so a caller can evaluate formulas against
    ''' either pager in the same way.
    ''' </summary>
    Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

    Function GetCurrentPageSize() As Integer

    ''' <summary>
    ''' CurrentPage is a label and there is no PageSize text box, so the page size is read only
    ''' through GetCurrentPageSize.
    ''' </summary>
    ReadOnly Property CurrentPage() As System.Web.UI.WebControls.Label
    ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton
    ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton

End Interface
