Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the APPLICATIONS table. 
''' </summary>
''' <seealso cref="ApplicationsTable"></seealso>

<Serializable()> _
Public Class ApplicationsRecord
    Inherits BaseApplicationsRecord

End Class
