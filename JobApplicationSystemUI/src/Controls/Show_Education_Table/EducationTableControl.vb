Namespace Controls.Show_Education_Table
''' <summary>
''' The EducationTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class EducationTableControl

    Inherits BaseEducationTableControl

    
End Class

End Namespace
