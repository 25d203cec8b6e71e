''' <summary>
''' Modern pager.
''' </summary>
Public Interface IPaginationModern

    Sub LoadData()

    Function GetCurrentPageSize() As Integer

End Interface
