Namespace Controls.Show_User_Table
''' <summary>
''' The UserTableControl.
''' This file can be customized as desired.
''' </summary>
Public Class UserTableControl

    Inherits BaseUserTableControl

    
End Class

End Namespace
