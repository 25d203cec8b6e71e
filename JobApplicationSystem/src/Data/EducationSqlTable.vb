' Declares a class adding no members, so all behavior comes from BaseEducationSqlTable.
Namespace Data

  Public Class EducationSqlTable
    Inherits BaseEducationSqlTable


  End Class

End Namespace
