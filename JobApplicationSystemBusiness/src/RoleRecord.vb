Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the ROLE table. 
''' </summary>
''' <seealso cref="RoleTable"></seealso>

<Serializable()> _
Public Class RoleRecord
    Inherits BaseRoleRecord

End Class
