#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region

Namespace Controls.Show_EmploymentHistory_Table_Mobile

Public Class EmploymentHistoryTableControlRow
        Inherits BaseEmploymentHistoryTableControlRow

End Class

Public Class EmploymentHistoryTableControl
        Inherits BaseEmploymentHistoryTableControl

        ' The BaseEmploymentHistoryTableControl class implements code to:
        ' - Populate the table from the from the database
        ' - Add a row on add button click
        ' - Sort the table

End Class

End Namespace
