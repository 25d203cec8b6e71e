Namespace Controls.Add_Applications

''' <summary>
''' Rows of EmploymentHistoryTableControl; the piece in EmploymentHistoryTableControlRow.2.vb overrides
''' LoadData, EvaluateFormula and RegisterPostback.
''' </summary>
Partial Public Class EmploymentHistoryTableControlRow
    Inherits BaseEmploymentHistoryTableControlRow

End Class

End Namespace
