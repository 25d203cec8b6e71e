Namespace Controls.Show_Education_Table
''' <summary>
''' The EducationTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class EducationTableControlRow

    Inherits BaseEducationTableControlRow

    
End Class

End Namespace
