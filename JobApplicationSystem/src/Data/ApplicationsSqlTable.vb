' Empty subclass; VB supplies only a parameterless constructor, not the base's overload.
Namespace Data

  Public Class ApplicationsSqlTable
      Inherits BaseApplicationsSqlTable

  End Class
End Namespace
