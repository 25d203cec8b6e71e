' Data-layer class for the User table that adds nothing to its base class.
Imports JobApplicationSystem.Business

Namespace Data
Public Class UserSqlTable
    Inherits JobApplicationSystem.Data.BaseUserSqlTable


End Class
End Namespace
