#Region "Imports statements"

Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Add_Role_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' Adds nothing of its own; every behaviour is inherited from BaseRoleRecordControl.
''' </summary>
Public Class RoleRecordControl
    Inherits BaseRoleRecordControl
    
End Class

#End Region

End Namespace
