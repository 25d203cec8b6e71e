Option Strict On

Imports System
Imports System.Data.SqlClient
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data

''' <summary>
''' The middle tier object that represents records of the POSITIONS table. 
''' </summary>
''' <seealso cref="PositionsTable"></seealso>

<Serializable()> _
Public Class PositionsRecord
    Inherits BasePositionsRecord

End Class
