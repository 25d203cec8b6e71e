Option Strict On

Imports System
Imports System.Data.SqlClient
Imports System.Runtime.Serialization
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

''' <summary>
''' The EducationTable object represents the EDUCATION table in the database and encloses all the
''' records in the table.
''' </summary>
''' <remarks>
''' It has members that return a Database object and the name of the table in the database.
''' </remarks>
''' <seealso cref="EducationRecord"></seealso>

<Serializable()> _
Public Class EducationTable
    Inherits BaseEducationTable
    Implements ISerializable, ISingleton

    ''' <summary>
    ''' Shared table object that every deserialized reference resolves back to.
    ''' </summary>
    Public Shared ReadOnly Instance As EducationTable = New EducationTable()


#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "ISerializable Members"

    ''' <summary>
    ''' Only the helper type goes into the stream, never table state; an override that drops SetType
    ''' breaks the restore to Instance.
    ''' </summary>
    Protected Overridable Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        info.SetType(GetType(EducationTable_SerializationHelper))
    End Sub

    ''' <summary>
    ''' Forwards to the overridable method so subclasses can change what is written.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        Call GetObjectData(info, context)
    End Sub

    ' Required by the ISerializable interface.
    <Serializable()> _
    Private Class EducationTable_SerializationHelper
        Implements IObjectReference

        Public Function GetRealObject(context As StreamingContext) As Object Implements IObjectReference.GetRealObject

            ' The formatter swaps the restored helper for this object.
            Return EducationTable.Instance
        End Function
    End Class

#End Region

End Class
