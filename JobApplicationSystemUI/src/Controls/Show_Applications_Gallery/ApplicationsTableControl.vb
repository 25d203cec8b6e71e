Namespace Controls.Show_Applications_Gallery
''' <summary>
''' The ApplicationsTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class ApplicationsTableControl

    Inherits BaseApplicationsTableControl

    
End Class

End Namespace
