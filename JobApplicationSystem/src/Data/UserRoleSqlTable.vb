' Data-layer class for the UserRole table that adds nothing to its base class.
Imports JobApplicationSystem.Business

Namespace Data
Public Class UserRoleSqlTable
    Inherits JobApplicationSystem.Data.BaseUserRoleSqlTable


End Class
End Namespace
