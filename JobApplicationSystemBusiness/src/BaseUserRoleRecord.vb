Imports System.Text
Imports BaseClasses
Imports BaseClasses.Data

Imports JobApplicationSystem.Data


'
' Base definition of the UserRole table record.
'	Provides strongly typed access to columns defined for the table.
'	An instance of this class associates with a row in the database
'	and is used to update, remove and modify data.
'
<System.SerializableAttribute()> _
Public Class BaseUserRoleRecord 
	Inherits PrimaryKeyRecord
	Implements IUserRoleRecord 

	' Shortcut to table instance
	Public Shared ReadOnly TableUtils As UserRoleTable = UserRoleTable.Instance


	' ** Standard constructors **

	' Very simple constructor used to create a record
	' that is not associated with any particular database row.
	Protected Sub New()
		' Every instance binds to the shared UserRoleTable singleton.
		MyBase.New(TableUtils)
 	End Sub


	' Constructs a record based on another instance of the same type.
	Protected Sub New(ByVal record As PrimaryKeyRecord) 
		MyBase.New(record, TableUtils)
 	End Sub
	
#Region "Trigger Functions"
	
	Public Overridable Sub UserRoleRecord_InsertingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
		' CType passes Nothing through but throws InvalidCastException for a sender that is not a
		' UserRoleRecord.
		Dim ThisUserRoleRecord As UserRoleRecord = CType(sender, UserRoleRecord)
		'Cast the sender to the Record type
		Validate_Inserting()
		' Validation has already run by this point, so read-only records are validated too.
		If ThisUserRoleRecord IsNot Nothing Then
			If ThisUserRoleRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub
	
	Public Overridable Sub UserRoleRecord_UpdatingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
		Dim ThisUserRoleRecord As UserRoleRecord = CType(sender, UserRoleRecord)
		'Cast the sender to the Record type
		Validate_Updating()
		If ThisUserRoleRecord IsNot Nothing Then
			If ThisUserRoleRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub

	Public Overridable Sub UserRoleRecord_ReadRecord(sender As Object, e As System.EventArgs) Handles MyBase.ReadRecord
		Dim ThisUserRoleRecord As UserRoleRecord = CType(sender, UserRoleRecord)
		'Cast the sender to the Record type
		If ThisUserRoleRecord IsNot Nothing Then
			If ThisUserRoleRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub

#End Region  
 
#Region "Convenience methods to get/set values of fields"

	''' <summary>
	''' A message fails only when it is non-empty and not "true" in any letter case. Failures are
	''' joined with CRLF and raised as one Exception. As written the message stays empty, so nothing
	''' is thrown.
	''' </summary>
	Public Overridable Sub Validate_Inserting()
		Dim errMessage As String = ""
		Dim msgUserRoleRecordInsert As String = ""
		Dim formatStr As String

		formatStr = ""
		If msgUserRoleRecordInsert <> "" AndAlso msgUserRoleRecordInsert.ToLower() <> "true" Then
			errMessage = errMessage & msgUserRoleRecordInsert & vbCrLf
		End If
		
		If errMessage <> "" Then
			Throw New Exception(errMessage)
		End If
	End Sub
	
	Public Overridable Sub Validate_Updating()
		Dim errMessage As String = ""
		Dim msgUserRoleRecordUpdate As String = ""
		Dim formatStr As String

		formatStr = ""
		If msgUserRoleRecordUpdate <> "" AndAlso msgUserRoleRecordUpdate.ToLower() <> "true" Then
			errMessage = errMessage & msgUserRoleRecordUpdate & vbCrLf
		End If
		
		If errMessage <> "" Then
			Throw New Exception(errMessage)
		End If
	End Sub

	''' <summary>
	''' Returns "" instead of Nothing when the formula yields no value. The optional record, or else
	''' this record, is the data source.
	''' </summary>
	Public Overridable Function EvaluateFormula (  formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
		
		Dim formulaEvaluator As New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
		formulaEvaluator.DataSource = If(dataSourceForEvaluate, Me)
		Dim result As Object = formulaEvaluator.Evaluate(formula)
		
		If Not result Is Nothing Then
			Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format) 
		Else 
			Return "" 
		End If
	End Function


	' Methods from interface: IUserRoleRecord

	Public Function GetUserId() As String Implements IUserRoleRecord.GetUserId
		' "UserId"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserRoleTable).UserIdColumn)
	End Function

	''' <summary>
	''' This is the value BaseUserRecord.GetUserRoles collects for each role row, and returns alone
	''' when the record itself is a role row.
	''' </summary>
	Public Function GetUserRole() As String Implements IUserRoleRecord.GetUserRole
		' "UserRole"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserRoleTable).UserRoleColumn)
	End Function

#End Region

#Region "Convenience methods to get field names"

	''' <summary>
	''' Defaults come from the shared table's column definitions.
	''' </summary>
	Public ReadOnly Property UserId0Default() As String
		Get
			Return TableUtils.UserId0Column.DefaultValue
		End Get
	End Property


	Public ReadOnly Property RoleIDDefault() As String
		Get
			Return TableUtils.RoleIDColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' False both when no value is held and when the held value is a database null.
	''' </summary>
	Public ReadOnly Property UserId0Specified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.UserId0Column)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property RoleIDSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.RoleIDColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

#End Region

#Region "Convenience methods to get/set values of fields by Column"
	
	Public Function GetUserId0Value() As ColumnValue
		Return Me.GetValue(TableUtils.UserId0Column)
	End Function

	Public Function GetUserId0FieldValue() As Integer
		Return Me.GetValue(TableUtils.UserId0Column).ToInt32()
	End Function

	Public Sub SetUserId0FieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.UserId0Column)
	End Sub

	''' <summary>
	''' The String overload goes through SetString, while the numeric overloads wrap the value in a
	''' ColumnValue. All of them write the same column, which reads back through ToInt32.
	''' </summary>
	Public Sub SetUserId0FieldValue(ByVal val As String)
		Me.SetString(val, TableUtils.UserId0Column)
	End Sub

	Public Sub SetUserId0FieldValue(ByVal val As Double)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.UserId0Column)
	End Sub

	Public Sub SetUserId0FieldValue(ByVal val As Decimal)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.UserId0Column)
	End Sub

	Public Sub SetUserId0FieldValue(ByVal val As Long)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.UserId0Column)
	End Sub

	Public Function GetRoleIDValue() As ColumnValue
		Return Me.GetValue(TableUtils.RoleIDColumn)
	End Function

	''' <summary>
	''' Check RoleIDSpecified first. This converts with ToInt32 without testing for Nothing or null.
	''' </summary>
	Public Function GetRoleIDFieldValue() As Integer
		Return Me.GetValue(TableUtils.RoleIDColumn).ToInt32()
	End Function

	Public Sub SetRoleIDFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.RoleIDColumn)
	End Sub

	''' <summary>
	''' Same split as for UserId0: String goes through SetString, and numbers are wrapped in a
	''' ColumnValue.
	''' </summary>
	Public Sub SetRoleIDFieldValue(ByVal val As String)
		Me.SetString(val, TableUtils.RoleIDColumn)
	End Sub

	Public Sub SetRoleIDFieldValue(ByVal val As Double)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.RoleIDColumn)
	End Sub

	Public Sub SetRoleIDFieldValue(ByVal val As Decimal)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.RoleIDColumn)
	End Sub

	Public Sub SetRoleIDFieldValue(ByVal val As Long)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.RoleIDColumn)
	End Sub

#End Region
	
#Region "Convenience methods to get/set values of fields by Property"

	''' <summary>
	''' The getter converts with ToInt32 and the setter wraps the Integer in a ColumnValue.
	''' </summary>
	Public Property UserId0() As Integer
		Get
			Return Me.GetValue(TableUtils.UserId0Column).ToInt32()
		End Get
		Set(value As Integer)
			Dim newValue As New ColumnValue(value)
			Me.SetValue(newValue, TableUtils.UserId0Column)
		End Set
	End Property

	Public Property RoleID() As Integer
		Get
			Return Me.GetValue(TableUtils.RoleIDColumn).ToInt32()
		End Get
		Set(value As Integer)
			Dim newValue As New ColumnValue(value)
			Me.SetValue(newValue, TableUtils.RoleIDColumn)
		End Set
	End Property

#End Region

End Class
