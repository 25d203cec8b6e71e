Namespace Controls.Show_Role
''' <summary>
''' The UserRoleTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class UserRoleTableControl

    Inherits BaseUserRoleTableControl

    
End Class

End Namespace
