' Empty subclass; all behavior comes from BaseRoleSqlTable.
Imports System

Namespace Data

Public Class RoleSqlTable
    Inherits BaseRoleSqlTable
	
End Class	' RoleSqlTable
End Namespace
