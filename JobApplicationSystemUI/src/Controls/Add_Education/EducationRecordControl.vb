Namespace Controls.Add_Education
''' <summary>
''' The EducationRecordControl.
''' This file can be customized as desired.
''' </summary>
Public Class EducationRecordControl

    Inherits BaseEducationRecordControl

    
End Class

End Namespace
