Namespace Controls.Show_UserRole_Table
''' <summary>
''' The UserRoleTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class UserRoleTableControlRow

    Inherits BaseUserRoleTableControlRow

    
End Class

End Namespace
