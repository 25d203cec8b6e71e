Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the USER table. 
''' </summary>
''' <seealso cref="UserTable"></seealso>

<Serializable()> _
Public Class UserRecord
    Inherits BaseUserRecord

End Class
