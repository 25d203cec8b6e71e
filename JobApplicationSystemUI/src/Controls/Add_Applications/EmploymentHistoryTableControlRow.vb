Namespace Controls.Add_Applications

''' <summary>
''' Rows of EmploymentHistoryTableControl; the piece in EmploymentHistoryTableControlRow.Overrides.vb overrides
''' LoadData, EvaluateFormula and RegisterPostback.
''' </summary>
Partial Public Class EmploymentHistoryTableControlRow
    Inherits BaseEmploymentHistoryTableControlRow

End Class

End Namespace
