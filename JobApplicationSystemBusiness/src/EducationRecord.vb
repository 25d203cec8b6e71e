Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the EDUCATION table. 
''' </summary>
''' <seealso cref="EducationTable"></seealso>

<Serializable()> _
Public Class EducationRecord
    Inherits BaseEducationRecord

End Class
