Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the USER ROLE table. 
''' </summary>
''' <seealso cref="UserRoleTable"></seealso>

<Serializable()> _
Public Class UserRoleRecord
    Inherits BaseUserRoleRecord

End Class
