Namespace Controls.Show_Role_Table
''' <summary>
''' The RoleTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class RoleTableControlRow

    Inherits BaseRoleTableControlRow

    
End Class

End Namespace
