Imports BaseClasses.Data
Imports JobApplicationSystem.BusinessLogicLayer
Imports BaseClasses.Data.BaseFilter.ComparisonOperator


Namespace Controls.Show_UserRole_Table_Mobile

''' <summary>
''' Declares no members, so all its behavior is inherited from BaseUserRoleTableControlRow.
''' </summary>
Public Class UserRoleTableControlRow 
        Inherits BaseUserRoleTableControlRow
        


        
End Class

''' <summary>
''' Also empty, so BaseUserRoleTableControl supplies everything this class does.
''' </summary>
Public Class UserRoleTableControl
        Inherits BaseUserRoleTableControl
        

        
End Class
End Namespace
