' Wraps one row of the User table, binding every instance to the shared UserTable held in
' TableUtils so each column lookup resolves against that table. It gives typed access to the
' UserId0, UserName0, Password, Firstname, Lastname, Email and Phone columns three ways: raw
' ColumnValue getters, converting getters and setters, and properties. It also reports column
' defaults and whether a value is present. The InsertingRecord and UpdatingRecord events run the
' matching Validate_ method before the row is written. Through IUserIdentityRecord it exposes
' identity fields and builds the user's role list from this record or from the linked role table.
Imports System.Text
Imports BaseClasses
Imports BaseClasses.Data

Imports JobApplicationSystem.Data


'
' Base definition of the User table record.
'	Provides strongly typed access to columns defined for the table.
'	An instance of this class associates with a row in the database
'	and is used to update, remove and modify data.
'
<System.SerializableAttribute()> _
Public Class BaseUserRecord 
	Inherits PrimaryKeyRecord
	Implements IUserIdentityRecord 

	' Shortcut to table instance
	Public Shared ReadOnly TableUtils As UserTable = UserTable.Instance


	' ** Standard constructors **

	' Very simple constructor used to create a record
	' that is not associated with any particular database row.
	Protected Sub New()
		' Passing the shared TableUtils makes column lookups and persistence go to the User table
		' even though no row is loaded yet.
		MyBase.New(TableUtils)
 	End Sub


	' Constructs a record based on another instance of the same type.
	Protected Sub New(ByVal record As PrimaryKeyRecord) 
		' Copies from an existing record but still binds the copy to the User table, whatever
		' table the source record used.
		MyBase.New(record, TableUtils)
 	End Sub
	
#Region "Trigger Functions"
	
	''' <summary>
	''' Runs when the base raises InsertingRecord. Validation comes first, so an exception from
	''' Validate_Inserting leaves the event before the read-only check; the CancelEventArgs is not
	''' touched here.
	''' </summary>
	Public Overridable Sub UserRecord_InsertingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
		' CType throws InvalidCastException if the sender is some other record type, but a Nothing
		' sender stays Nothing, which the check below handles.
		Dim ThisUserRecord As UserRecord = CType(sender, UserRecord)
		'Cast the sender to the Record type
		Validate_Inserting()
		If ThisUserRecord IsNot Nothing Then
			If ThisUserRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub
	
	''' <summary>
	''' Same flow as the insert handler, but it runs Validate_Updating when the base raises
	''' UpdatingRecord.
	''' </summary>
	Public Overridable Sub UserRecord_UpdatingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
		Dim ThisUserRecord As UserRecord = CType(sender, UserRecord)
		'Cast the sender to the Record type
		Validate_Updating()
		If ThisUserRecord IsNot Nothing Then
			If ThisUserRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub

	''' <summary>
	''' Runs after a row is read into the record; unlike the insert and update handlers it does no
	''' validation.
	''' </summary>
	Public Overridable Sub UserRecord_ReadRecord(sender As Object, e As System.EventArgs) Handles MyBase.ReadRecord
		Dim ThisUserRecord As UserRecord = CType(sender, UserRecord)
		'Cast the sender to the Record type
		If ThisUserRecord IsNot Nothing Then
			If ThisUserRecord.IsReadOnly Then
				Return
			End If
			'Set the readonly state of the record if necessary here.
		End If
	End Sub

#End Region  
 
#Region "Convenience methods to get/set values of fields"

	''' <summary>
	''' A message fails validation unless it is "" or "true" in any letter case. For example, a
	''' message of "Name required" becomes "Name required" plus CRLF and is thrown as a plain
	''' Exception. As written, the message starts as "", so nothing is thrown.
	''' </summary>
	Public Overridable Sub Validate_Inserting()
		Dim errMessage As String = ""
		Dim msgUserRecordInsert As String = ""
		Dim formatStr As String

		formatStr = ""
		' ToLower makes "True" and "TRUE" count as passing, the same as "true".
		If msgUserRecordInsert <> "" AndAlso msgUserRecordInsert.ToLower() <> "true" Then
			errMessage = errMessage & msgUserRecordInsert & vbCrLf
		End If
		
		If errMessage <> "" Then
			Throw New Exception(errMessage)
		End If
	End Sub
	
	''' <summary>
	''' Uses the same pass/fail rule as Validate_Inserting, applied to the update message.
	''' </summary>
	Public Overridable Sub Validate_Updating()
		Dim errMessage As String = ""
		Dim msgUserRecordUpdate As String = ""
		Dim formatStr As String

		formatStr = ""
		If msgUserRecordUpdate <> "" AndAlso msgUserRecordUpdate.ToLower() <> "true" Then
			errMessage = errMessage & msgUserRecordUpdate & vbCrLf
		End If
		
		If errMessage <> "" Then
			Throw New Exception(errMessage)
		End If
	End Sub

	''' <summary>
	''' Returns "" instead of Nothing when the formula yields no value. The evaluator is created
	''' with Nothing and gets the optional record, or else this record, as its data source.
	''' </summary>
	Public Overridable Function EvaluateFormula (  formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
		
		Dim formulaEvaluator As New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
		formulaEvaluator.DataSource = If(dataSourceForEvaluate, Me)
		Dim result As Object = formulaEvaluator.Evaluate(formula)
		
		If Not result Is Nothing Then
			' The optional format string goes straight to BaseFormulaUtilsGEN.Format, so a Nothing
			' format leaves formatting to that method.
			Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format) 
		Else 
			Return "" 
		End If
	End Function


	' Methods from interface: IUserIdentityRecord

	Public Function GetUserId() As String Implements IUserIdentityRecord.GetUserId
		' "UserId"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserTable).UserIdColumn)
	End Function

	''' <summary>
	''' The column comes from the table cast to IUserIdentityTable, so the cast throws if
	''' TableAccess does not implement that interface; the password and email getters below depend
	''' on the same cast.
	''' </summary>
	Public Function GetUserName() As String Implements IUserIdentityRecord.GetUserName
		' "UserName"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserIdentityTable).UserNameColumn)
	End Function

	Public Function GetUserPassword() As String Implements IUserIdentityRecord.GetUserPassword
		' "UserPassword"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserIdentityTable).UserPasswordColumn)
	End Function

	Public Function GetUserEmail() As String Implements IUserIdentityRecord.GetUserEmail
		' "UserEmail"
		Return CType(Me, IRecord).GetString(CType(Me.TableAccess, IUserIdentityTable).UserEmailColumn)
	End Function

	''' <summary>
	''' Roles come from one of two sources: this record itself when it is also a role record, or
	''' else a query on the role table for rows matching this user's id.
	''' </summary>
	Public Function GetUserRoles() As String() Implements IUserIdentityRecord.GetUserRoles
		' "UserRoles"
		' First, see if the current record is a UserRoleRecord.  If so,
		' use that row's UserRole value as the return value.
		Dim currentRecord As IUserRoleRecord = TryCast(Me, IUserRoleRecord)
		Dim roles As String()
		' A record that is its own role row yields a one-element array holding its role, with no
		' query.
		If currentRecord IsNot Nothing Then
			roles = new String(0) {}
			roles(0) = currentRecord.GetUserRole()
			return roles
		End If

		Dim uit As IUserIdentityTable = CType(Me.TableAccess, IUserIdentityTable)
		Dim uiu As IUserRoleTable = uit.GetUserRoleTable()
		' With no role table the result is Nothing rather than an empty array, so callers must
		' check for both.
		If IsNothing(uiu) Then
			Return Nothing
		End If

		Dim selectFilter0 As ColumnValueFilter
		Dim selectFilter As BaseFilter
		Dim sortOrder As OrderBy
		Dim selectList As ArrayList
		Dim roleList As ArrayList
		selectFilter = Nothing
		' The filter matches role rows on the value returned by GetUserId, the identity user-id
		' column.
		selectFilter0 = BaseFilter.CreateUserIdFilter(uiu, Me.GetUserId())
		sortOrder = New OrderBy( False, False)
		selectList = uiu.GetRecordList(selectFilter, selectFilter0, Nothing, sortOrder, 0, 1073741824)  
		' Presizing to the row count avoids regrowth while roles are copied.
		roleList = New ArrayList( selectList.Count )
		Dim currentRecord2 As IUserRoleRecord
		' The typed loop variable casts each element, so any row not implementing IUserRoleRecord
		' throws InvalidCastException.
		For Each currentRecord2 In selectList
			roleList.Add (currentRecord2.GetUserRole())
		Next
		' For example, two matching rows with roles "A" and "B" give {"A", "B"}, and no matching
		' rows give an empty array, unlike the Nothing at the role-table check.
		roles = CType(roleList.ToArray(GetType(System.String)), string())

		Return roles
	End Function

#End Region

#Region "Convenience methods to get field names"

	''' <summary>
	''' These Default properties read the column's DefaultValue from table metadata, not from this
	''' row, so they stay the same whatever the record holds.
	''' </summary>
	Public ReadOnly Property UserId0Default() As String
		Get
			Return TableUtils.UserId0Column.DefaultValue
		End Get
	End Property


	Public ReadOnly Property UserName0Default() As String
		Get
			Return TableUtils.UserName0Column.DefaultValue
		End Get
	End Property


	Public ReadOnly Property PasswordDefault() As String
		Get
			Return TableUtils.PasswordColumn.DefaultValue
		End Get
	End Property


	Public ReadOnly Property FirstnameDefault() As String
		Get
			Return TableUtils.FirstnameColumn.DefaultValue
		End Get
	End Property


	Public ReadOnly Property LastnameDefault() As String
		Get
			Return TableUtils.LastnameColumn.DefaultValue
		End Get
	End Property


	Public ReadOnly Property EmailDefault() As String
		Get
			Return TableUtils.EmailColumn.DefaultValue
		End Get
	End Property


	Public ReadOnly Property PhoneDefault() As String
		Get
			Return TableUtils.PhoneColumn.DefaultValue
		End Get
	End Property

	''' <summary>
	''' Returns False both when the record holds no value for the column and when the held value is
	''' null; the other Specified properties use the same test.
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

	Public ReadOnly Property UserName0Specified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.UserName0Column)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property PasswordSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.PasswordColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property FirstnameSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.FirstnameColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property LastnameSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.LastnameColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property EmailSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.EmailColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

	Public ReadOnly Property PhoneSpecified() As Boolean
		Get
            Dim value As ColumnValue
            value = Me.GetValue(TableUtils.PhoneColumn)
            If value Is Nothing OrElse value.IsNull Then
                Return False
			End If
			Return True
        End Get
    End Property

#End Region

#Region "Convenience methods to get/set values of fields by Column"
	
	''' <summary>
	''' Returns the raw ColumnValue, null or missing included; the FieldValue variant converts it
	''' instead.
	''' </summary>
	Public Function GetUserId0Value() As ColumnValue
		Return Me.GetValue(TableUtils.UserId0Column)
	End Function

	Public Function GetUserId0FieldValue() As Integer
		' GetValue can return Nothing, as the Specified checks allow, and ToInt32 would then be
		' called on Nothing, so check UserId0Specified first when the value may be absent.
		Return Me.GetValue(TableUtils.UserId0Column).ToInt32()
	End Function

	Public Function GetUserName0Value() As ColumnValue
		Return Me.GetValue(TableUtils.UserName0Column)
	End Function

	Public Function GetUserName0FieldValue() As String
		Return Me.GetValue(TableUtils.UserName0Column).ToString()
	End Function

	''' <summary>
	''' Stores the given ColumnValue as is, including a null one, which is how a column is cleared.
	''' </summary>
	Public Sub SetUserName0FieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.UserName0Column)
	End Sub

	''' <summary>
	''' The String overload wraps the text in a new ColumnValue and goes through SetValue, the same
	''' path as the ColumnValue overload.
	''' </summary>
	Public Sub SetUserName0FieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.UserName0Column)
	End Sub

	Public Function GetPasswordValue() As ColumnValue
		Return Me.GetValue(TableUtils.PasswordColumn)
	End Function

	Public Function GetPasswordFieldValue() As String
		Return Me.GetValue(TableUtils.PasswordColumn).ToString()
	End Function

	Public Sub SetPasswordFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.PasswordColumn)
	End Sub

	Public Sub SetPasswordFieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.PasswordColumn)
	End Sub

	Public Function GetFirstnameValue() As ColumnValue
		Return Me.GetValue(TableUtils.FirstnameColumn)
	End Function

	Public Function GetFirstnameFieldValue() As String
		Return Me.GetValue(TableUtils.FirstnameColumn).ToString()
	End Function

	Public Sub SetFirstnameFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.FirstnameColumn)
	End Sub

	Public Sub SetFirstnameFieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.FirstnameColumn)
	End Sub

	Public Function GetLastnameValue() As ColumnValue
		Return Me.GetValue(TableUtils.LastnameColumn)
	End Function

	Public Function GetLastnameFieldValue() As String
		Return Me.GetValue(TableUtils.LastnameColumn).ToString()
	End Function

	Public Sub SetLastnameFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.LastnameColumn)
	End Sub

	Public Sub SetLastnameFieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.LastnameColumn)
	End Sub

	Public Function GetEmailValue() As ColumnValue
		Return Me.GetValue(TableUtils.EmailColumn)
	End Function

	Public Function GetEmailFieldValue() As String
		Return Me.GetValue(TableUtils.EmailColumn).ToString()
	End Function

	Public Sub SetEmailFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.EmailColumn)
	End Sub

	Public Sub SetEmailFieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.EmailColumn)
	End Sub

	Public Function GetPhoneValue() As ColumnValue
		Return Me.GetValue(TableUtils.PhoneColumn)
	End Function

	Public Function GetPhoneFieldValue() As String
		Return Me.GetValue(TableUtils.PhoneColumn).ToString()
	End Function

	Public Sub SetPhoneFieldValue(ByVal val As ColumnValue)
		Me.SetValue(val, TableUtils.PhoneColumn)
	End Sub

	Public Sub SetPhoneFieldValue(ByVal val As String)
		Dim colValue As New ColumnValue(val)
		Me.SetValue(colValue, TableUtils.PhoneColumn)
	End Sub

#End Region
	
#Region "Convenience methods to get/set values of fields by Property"

	''' <summary>
	''' UserId0 gets a setter only through this property, which wraps the Integer in a ColumnValue;
	''' the getter follows the same Nothing rule as GetUserId0FieldValue.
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

	Public Property UserName0() As String
		Get
			Return Me.GetValue(TableUtils.UserName0Column).ToString()
		End Get
		Set(value As String)
			' Goes through SetString, whereas SetUserName0FieldValue(String) builds a ColumnValue
			' and calls SetValue, so the two setters take different paths to the same column.
			Me.SetString(value, TableUtils.UserName0Column)
		End Set
	End Property

	Public Property Password() As String
		Get
			Return Me.GetValue(TableUtils.PasswordColumn).ToString()
		End Get
		Set(value As String)
			' Like the other string properties, Password writes via SetString and reads by calling
			' ToString on the stored ColumnValue.
			Me.SetString(value, TableUtils.PasswordColumn)
		End Set
	End Property

	Public Property Firstname() As String
		Get
			Return Me.GetValue(TableUtils.FirstnameColumn).ToString()
		End Get
		Set(value As String)
			Me.SetString(value, TableUtils.FirstnameColumn)
		End Set
	End Property

	Public Property Lastname() As String
		Get
			Return Me.GetValue(TableUtils.LastnameColumn).ToString()
		End Get
		Set(value As String)
			Me.SetString(value, TableUtils.LastnameColumn)
		End Set
	End Property

	Public Property Email() As String
		Get
			Return Me.GetValue(TableUtils.EmailColumn).ToString()
		End Get
		Set(value As String)
			Me.SetString(value, TableUtils.EmailColumn)
		End Set
	End Property

	Public Property Phone() As String
		Get
			Return Me.GetValue(TableUtils.PhoneColumn).ToString()
		End Get
		Set(value As String)
			' Phone follows the same read and write pattern as the other string columns: ToString
			' on the stored value, SetString to write.
			Me.SetString(value, TableUtils.PhoneColumn)
		End Set
	End Property

#End Region

End Class
