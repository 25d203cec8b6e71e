Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem.Business

Namespace Controls.Show_EmploymentHistory_Mobile


''' <summary>
''' Adds no members, so the page's LoadData, DataBind and SaveData calls run inherited code.
''' </summary>
Public Class EmploymentHistoryRecordControl
    Inherits BaseEmploymentHistoryRecordControl

End Class

End Namespace
