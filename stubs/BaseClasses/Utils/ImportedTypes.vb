' Stand-in for the runtime library BaseClasses, which is not to be had: helper classes that the code
' imports (Imports BaseClasses.Utils.DateUtils etc.) but none of whose members it calls.
Namespace BaseClasses.Utils
    Public Class DateUtils
    End Class

    Public Class NumberUtils
    End Class

    Public Class ValidatorUtils
    End Class

    Public Class NameValue
    End Class
End Namespace
