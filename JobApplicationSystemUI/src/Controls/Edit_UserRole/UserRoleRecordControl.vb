Namespace Controls.Edit_UserRole
''' <summary>
''' The UserRoleRecordControl.
''' This file can be customized as desired.
''' </summary>
Public Class UserRoleRecordControl

    Inherits BaseUserRoleRecordControl

    
End Class

End Namespace
