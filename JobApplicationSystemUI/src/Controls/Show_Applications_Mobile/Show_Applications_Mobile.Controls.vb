Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports JobApplicationSystem.UI.Controls

Namespace Controls.Show_Applications_Mobile

Partial Public Class EducationTableControlRow
    Inherits BaseEducationTableControlRow

End Class

Partial Public Class EducationTableControl
    Inherits BaseEducationTableControl

End Class


Partial Public Class EmploymentHistoryTableControlRow
    Inherits BaseEmploymentHistoryTableControlRow

End Class

Partial Public Class EmploymentHistoryTableControl
    Inherits BaseEmploymentHistoryTableControl

End Class

End Namespace
