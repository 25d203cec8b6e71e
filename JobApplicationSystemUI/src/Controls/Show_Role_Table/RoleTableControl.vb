Namespace Controls.Show_Role_Table
''' <summary>
''' The RoleTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class RoleTableControl

    Inherits BaseRoleTableControl

    
End Class

End Namespace
