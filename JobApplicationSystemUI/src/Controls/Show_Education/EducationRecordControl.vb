Namespace Controls.Show_Education
''' <summary>
''' The EducationRecordControl.
''' This file can be customized as desired.
''' </summary>
Public Class EducationRecordControl

    Inherits BaseEducationRecordControl

    
End Class

End Namespace
