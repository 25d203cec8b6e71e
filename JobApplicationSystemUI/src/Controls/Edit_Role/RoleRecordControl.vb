Namespace Controls.Edit_Role
''' <summary>
''' The RoleRecordControl.
''' This file can be customized as desired.
''' </summary>
Public Class RoleRecordControl

    Inherits BaseRoleRecordControl

    
End Class

End Namespace
