Namespace Controls.Show_User_Table
''' <summary>
''' The UserTableControlRow.
''' This file can be customized as desired.
''' </summary>
Public Class UserTableControlRow

    Inherits BaseUserTableControlRow

    
End Class

End Namespace
