Namespace Controls.Edit_UserRole_Mobile

    ''' <summary>
    ''' Declares no members of its own, so all of its behavior comes from BaseUserRoleRecordControl.
    ''' </summary>
    Public Class UserRoleRecordControl
        Inherits BaseUserRoleRecordControl

#Region "Event Handlers"

#End Region

#Region "Helper Functions"

#End Region


    End Class

End Namespace
