''' <summary>
''' Mobile page header with the sign-in button.
''' </summary>
Public Interface IHeaderMobile

    Sub LoadData()
    Sub SetSignIn()

    Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

End Interface
