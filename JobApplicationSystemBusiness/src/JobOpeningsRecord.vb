Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the JOB OPENINGS table. 
''' </summary>
''' <seealso cref="JobOpeningsTable"></seealso>

<Serializable()> _
Public Class JobOpeningsRecord
    Inherits BaseJobOpeningsRecord

End Class
