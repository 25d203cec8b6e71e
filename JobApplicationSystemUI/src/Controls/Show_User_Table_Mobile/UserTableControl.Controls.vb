Option Strict On
Option Explicit On
Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Data.BaseFilter
Imports JobApplicationSystem.BusinessLogicLayer

Namespace Controls.Show_User_Table_Mobile

''' <summary>
''' Row type that gets all of its behavior from BaseUserTableControlRow and adds no members of its
''' own.
''' </summary>
Public Class UserTableControlRow
    Inherits BaseUserTableControlRow

End Class


''' <summary>
''' Table control that inherits its behavior unchanged from BaseUserTableControl.
''' </summary>
Public Class UserTableControl
    Inherits BaseUserTableControl

End Class


End Namespace
