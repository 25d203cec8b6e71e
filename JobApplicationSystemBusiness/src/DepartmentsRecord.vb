Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the DEPARTMENTS table. 
''' </summary>
''' <seealso cref="DepartmentsTable"></seealso>

<Serializable()> _
Public Class DepartmentsRecord
    Inherits BaseDepartmentsRecord

End Class
