' Holds one row of the role table as a primary-key record and exposes its role ID and role name
' columns through typed getters, setters and properties. All of these read and write through the
' shared RoleTable instance. Insert and update events raised by the base record are routed to
' validation methods, which collect messages and throw one exception carrying them.
' EvaluateFormula computes formula text against this record or a supplied one and returns the
' formatted result as a string.
Imports System
Imports System.Data

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports JobApplicationSystem.Data

''' <summary>
''' The generated superclass for the <see cref="RoleRecord"></see> object.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="RoleTable"></see> object.
''' </remarks>
''' <seealso cref="RoleTable"></seealso>
''' <seealso cref="RoleRecord"></seealso>

<Serializable()> _
Public Class BaseRoleRecord
    Inherits PrimaryKeyRecord

    ''' <summary>
    ''' Shared by every instance and shadowing the base member, so each column lookup below uses
    ''' this one RoleTable instance.
    ''' </summary>
    Public Shadows Shared ReadOnly TableUtils As RoleTable = RoleTable.Instance

#Region "Constructors"

    ''' <summary>
    ''' Both constructors hand the shared table to the base so the record is bound to the role
    ''' table; the second also wraps an existing record.
    ''' </summary>
    Protected Sub New()
        MyBase.New(TableUtils)
    End Sub

    Protected Sub New(ByVal record As PrimaryKeyRecord)
        MyBase.New(record, TableUtils)
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Runs on the base InsertingRecord event. Validation runs before the null and read-only check,
    ''' so a thrown validation exception ends the handler whatever the sender. CType throws if
    ''' sender is not a RoleRecord.
    ''' </summary>
    Public Overridable Sub RoleRecord_InsertingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
        Dim rec As RoleRecord = CType(sender, RoleRecord)
        Validate_Inserting()
        If Not rec Is Nothing AndAlso Not rec.IsReadOnly Then
        End If
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the insert handler, but calls Validate_Updating.
    ''' </summary>
    Public Overridable Sub RoleRecord_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
        Dim rec As RoleRecord = CType(sender, RoleRecord)
        Validate_Updating()
        If Not rec Is Nothing AndAlso Not rec.IsReadOnly Then
        End If
    End Sub

    ''' <summary>
    ''' Handles ReadRecord; no validation runs when a record is read.
    ''' </summary>
    Public Overridable Sub RoleRecord_ReadRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReadRecord
        Dim rec As RoleRecord = CType(sender, RoleRecord)
        If Not rec Is Nothing AndAlso Not rec.IsReadOnly Then
        End If
    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' A message is appended with a line break only if it is non-empty and is not the text true,
    ''' compared case-insensitively. If anything was collected, one Exception is thrown carrying all
    ''' of it. For example, "Name required" throws with that text plus CRLF, while "TRUE" passes.
    ''' </summary>
    Public Overridable Sub Validate_Inserting()
        Dim fullValidationMessage As String = ""
        Dim validationMessage As String = ""
        Dim formula As String = ""
        If validationMessage <> "" AndAlso validationMessage.ToLower() <> "true" Then
            fullValidationMessage = fullValidationMessage & validationMessage & vbCrLf
        End If
        If fullValidationMessage <> "" Then
            Throw New Exception(fullValidationMessage)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same message-collecting rule as Validate_Inserting, here for updates.
    ''' </summary>
    Public Overridable Sub Validate_Updating()
        Dim fullValidationMessage As String = ""
        Dim validationMessage As String = ""
        Dim formula As String = ""
        If validationMessage <> "" AndAlso validationMessage.ToLower() <> "true" Then
            fullValidationMessage = fullValidationMessage & validationMessage & vbCrLf
        End If
        If fullValidationMessage <> "" Then
            Throw New Exception(fullValidationMessage)
        End If
    End Sub

    ''' <summary>
    ''' Creates a new evaluator on each call. If no record is supplied, the formula is evaluated
    ''' against this record. A Nothing result becomes an empty string; any other result is passed
    ''' with the optional format to the shared formatter.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
        Dim evaluator As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
        evaluator.DataSource = If(dataSourceForEvaluate, Me)
        Dim resultObj As Object = evaluator.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If
        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
    End Function

#End Region

#Region "Data Access"

    ''' <summary>
    ''' The Value variants return the raw ColumnValue, which can still be checked for null. The
    ''' FieldValue variants convert it to Int32 or String.
    ''' </summary>
    Public Function GetRoleIDValue() As BaseClasses.Data.ColumnValue
        Return MyBase.GetValue(TableUtils.RoleIDColumn)
    End Function

    Public Function GetRoleIDFieldValue() As Int32
        Return MyBase.GetValue(TableUtils.RoleIDColumn).ToInt32()
    End Function

    Public Function GetRoleNameValue() As BaseClasses.Data.ColumnValue
        Return MyBase.GetValue(TableUtils.RoleNameColumn)
    End Function

    Public Function GetRoleNameFieldValue() As String
        Return MyBase.GetValue(TableUtils.RoleNameColumn).ToString()
    End Function

    ''' <summary>
    ''' Both overloads store through SetValue; the String overload first wraps the text in a
    ''' ColumnValue.
    ''' </summary>
    Public Sub SetRoleNameFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
        MyBase.SetValue(val, TableUtils.RoleNameColumn)
    End Sub

    Public Sub SetRoleNameFieldValue(ByVal val As String)
        SetRoleNameFieldValue(new BaseClasses.Data.ColumnValue(val))
    End Sub

#End Region

#Region "Convenience methods to get/set values of fields"

    ''' <summary>
    ''' Reads and writes the same column as GetRoleIDFieldValue; the setter wraps the integer in a
    ''' ColumnValue.
    ''' </summary>
    Public Property RoleID() As Int32
        Get
            Return Me.GetValue(Me.TableUtils.RoleIDColumn).ToInt32()
        End Get
        Set(ByVal value As Int32)
            Me.SetValue(New BaseClasses.Data.ColumnValue(value), Me.TableUtils.RoleIDColumn)
        End Set
    End Property

    ''' <summary>
    ''' False when the column has no value object or holds a database null.
    ''' </summary>
    Public ReadOnly Property RoleIDSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(Me.TableUtils.RoleIDColumn)
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the column's declared default as text, not converted to Int32.
    ''' </summary>
    Public ReadOnly Property RoleIDDefault() As String
        Get
            Return Me.TableUtils.RoleIDColumn.DefaultValue
        End Get
    End Property

    Public Property RoleName() As String
        Get
            Return Me.GetValue(Me.TableUtils.RoleNameColumn).ToString()
        End Get
        Set(ByVal value As String)
            ' Unlike SetRoleNameFieldValue, this stores through the base SetString helper.
            MyBase.SetString(value, Me.TableUtils.RoleNameColumn)
        End Set
    End Property

    ''' <summary>
    ''' Applies the same null rule as RoleIDSpecified to the role name column.
    ''' </summary>
    Public ReadOnly Property RoleNameSpecified() As Boolean
        Get
            Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(Me.TableUtils.RoleNameColumn)
            If (val Is Nothing OrElse val.IsNull) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property RoleNameDefault() As String
        Get
            Return Me.TableUtils.RoleNameColumn.DefaultValue
        End Get
    End Property

#End Region

End Class
