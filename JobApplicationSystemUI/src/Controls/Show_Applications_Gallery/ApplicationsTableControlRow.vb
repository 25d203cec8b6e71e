Namespace Controls.Show_Applications_Gallery
''' <summary>
''' The ApplicationsTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class ApplicationsTableControlRow

    Inherits BaseApplicationsTableControlRow

    
End Class

End Namespace
