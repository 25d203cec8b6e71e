Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the EMPLOYMENT HISTORY table. 
''' </summary>
''' <seealso cref="EmploymentHistoryTable"></seealso>

<Serializable()> _
Public Class EmploymentHistoryRecord
    Inherits BaseEmploymentHistoryRecord

End Class
