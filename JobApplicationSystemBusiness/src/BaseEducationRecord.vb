' Wraps one row of the education table as a record object: each column gets a raw getter, a typed
' getter, overloaded setters and a property trio of value, Specified flag and default. All of
' these read and write through the base record's GetValue, SetValue and SetString, using column
' descriptors taken from the shared TableUtils instance. The base record's inserting and updating
' events are handled here and route into Validate_Inserting and Validate_Updating, which throw an
' Exception out of the handler when a status message has been collected. EvaluateFormula runs a
' formula against this record, or against another record it is given, and returns text. Subclasses
' change behaviour by overriding the event handlers and the validation methods.
Imports BaseClasses.Data
Imports JobApplicationSystem.Data
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' The generated superclass for the <see cref="EducationRecord"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="EducationTable"></see> class.
''' </remarks>
''' <seealso cref="EducationTable"></seealso>
''' <seealso cref="EducationRecord"></seealso>

<Serializable()> _
Public Class BaseEducationRecord
	Inherits PrimaryKeyRecord

    ''' <summary>
    ''' Shared by every instance and set once when the type initialises. It supplies the column
    ''' descriptor that each accessor below passes to the base record, so all instances resolve
    ''' columns against the same table object.
    ''' </summary>
    Public Shared ReadOnly TableUtils as EducationTable = EducationTable.Instance
	
	''' <summary>
	''' Protected, so only subclasses can construct an instance; the base constructor binds the new
	''' record to TableUtils.
	''' </summary>
	Protected Sub New()
		MyBase.New(TableUtils)
	End Sub
	
	''' <summary>
	''' Builds a record from an existing PrimaryKeyRecord and binds it to TableUtils as well, so
	''' column lookups on the new record use this table's descriptors.
	''' </summary>
	Protected Sub New(ByVal record As PrimaryKeyRecord)
		MyBase.New(record, TableUtils)
	End Sub
	
	'child classes can override this method to provide default values for a new record
	Public overridable Sub EducationRecord_InsertingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.InsertingRecord
		' sender is an Object and is narrowed implicitly. A sender that is not an EducationRecord
		' raises InvalidCastException here, before validation runs, while a Nothing sender leaves
		' thisRecord as Nothing.
		Dim thisRecord as EducationRecord = sender
		
		
		
		' Validation runs before the read-only check and runs even when sender was Nothing. The
		' handler never sets e.Cancel, so a rejection surfaces only as the thrown Exception. The
		' method is Overridable, so the Handles hookup dispatches to a subclass override, and an
		' override that does not call MyBase or Validate_Inserting skips this check.
		Validate_Inserting()
		
        If thisRecord IsNot Nothing Then
			If thisRecord.IsReadOnly Then
			End If 
		End If
		
	End Sub
	
	'child classes can override this method to provide default values for a new record
	Public overridable Sub EducationRecord_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.UpdatingRecord
		Dim thisRecord as EducationRecord = sender
		
		
		
		' Follows the same order as on insert: Validate_Updating runs first, and a thrown
		' Exception leaves the handler before the read-only branch is reached.
		Validate_Updating()
		
        If thisRecord IsNot Nothing Then
			If thisRecord.IsReadOnly Then
			End If 
		End If
		
	End Sub
	
	'child classes can override this method to provide default values for a new record
	Public overridable Sub EducationRecord_ReadRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReadRecord
		' ReadRecord carries plain EventArgs, so unlike the insert and update handlers there is
		' nothing to cancel, and no validation is called.
		Dim thisRecord as EducationRecord = sender
		
        If thisRecord IsNot Nothing Then
			If thisRecord.IsReadOnly Then
			End If 
		End If
		
	End Sub
	
	Public Overridable Sub Validate_Inserting()
		
		Dim validationResult As String
		' errorMessage collects one CRLF-terminated line for each failed status, while status
		' holds the outcome of a single check.
		Dim errorMessage As String = ""
		Dim status As String = ""
		validationResult = ""
		
		' A status counts as a failure only when it is non-empty and is not "true" in any casing.
		' For example, "False" lowers to "false", so "False" followed by CRLF is appended; "TRUE"
		' and "" append nothing.
		If status <> "" AndAlso status.ToLower() <> "true" Then
			errorMessage += status & vbCrLf					
		End If
		
        If Not String.IsNullOrEmpty(errorMessage) Then
            ' Any collected text is thrown as a plain Exception whose message lists every failed
            ' status, one per line.
            Throw New Exception(errorMessage)
        End If
		
	End Sub
	
	''' <summary>
	''' Mirrors Validate_Inserting for updates. Overriding one of them leaves the other unchanged,
	''' so a check meant for both events must be added to both.
	''' </summary>
	Public Overridable Sub Validate_Updating()
		
		Dim validationResult As String
		Dim errorMessage As String = ""
		Dim status As String = ""
		validationResult = ""
		
		' Uses the same failure rule as on insert: only a non-empty status other than a
		' case-insensitive "true" is appended.
		If status <> "" AndAlso status.ToLower() <> "true" Then
			errorMessage += status & vbCrLf					
		End If
		
        If Not String.IsNullOrEmpty(errorMessage) Then
            Throw New Exception(errorMessage)
        End If
		
	End Sub
	' This applies a formula (passed as a string) and returns the string value.
	Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
		' A new evaluator is built on each call, so no data source carries over between calls.
		' When dataSourceForEvaluate is omitted, the formula is evaluated against this record.
		Dim evaluator As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
		evaluator.DataSource = If(dataSourceForEvaluate, Me)
		Dim value As Object = evaluator.Evaluate(formula)
		' A Nothing result becomes "" so callers never get Nothing back. Any other result goes
		' through BaseFormulaUtilsGEN.Format, which applies the format when one is given, so
		' numbers and dates follow the current culture's format.
		If value Is Nothing Then
			Return ""
		Else
			Return BaseFormulaUtilsGEN.Format(value, format)
		End If
	End Function
				
	' This retrieves the underlying field value as a <see cref="BaseClasses.Data.ColumnValue"/> object.
	Public Function GetID0Value() As BaseClasses.Data.ColumnValue
		' Returns the stored ColumnValue unconverted, so a null column can still be told apart;
		' the FieldValue variant below converts it.
		Return Me.GetValue(TableUtils.ID0Column)
	End Function 
	
	' This retrieves the underlying field value as a Int32 object.
	Public Function GetID0FieldValue() As Integer
		' Converts with ColumnValue.ToInt32, and that conversion decides what a null column
		' yields. Check ID0Specified first when null matters.
		Return Me.GetValue(TableUtils.ID0Column).ToInt32()
	End Function 
	
	' This retrieves the underlying field value as a <see cref="BaseClasses.Data.ColumnValue"/> object.
	Public Function GetApplicationIDValue() As BaseClasses.Data.ColumnValue
		Return Me.GetValue(TableUtils.ApplicationIDColumn)
	End Function 
	
	' This retrieves the underlying field value as a Int32 object.
	Public Function GetApplicationIDFieldValue() As Integer
		Return Me.GetValue(TableUtils.ApplicationIDColumn).ToInt32()
	End Function 
	
	''' <summary>
	''' Stores the ColumnValue exactly as given, with no conversion in this class.
	''' </summary>
	Public Sub SetApplicationIDFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.ApplicationIDColumn)
	End Sub
	
	''' <summary>
	''' String input goes through the base SetString, which interprets the text for this column,
	''' rather than being wrapped in a ColumnValue directly.
	''' </summary>
	Public Sub SetApplicationIDFieldValue(ByVal val As String)
		Me.SetString(val, TableUtils.ApplicationIDColumn)
	End Sub
	
	''' <summary>
	''' The numeric overloads wrap the value in a ColumnValue of the caller's type, even though the
	''' getter reads it back as Int32. No rounding or range check happens here, so 2.7 is passed on
	''' as 2.7.
	''' </summary>
	Public Sub SetApplicationIDFieldValue(ByVal val As Double)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.ApplicationIDColumn)
	End Sub
	
	Public Sub SetApplicationIDFieldValue(ByVal val As Decimal)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.ApplicationIDColumn)
	End Sub
	
	Public Sub SetApplicationIDFieldValue(ByVal val As Long)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.ApplicationIDColumn)
	End Sub
	
	Public Function GetSchoolNameValue() As BaseClasses.Data.ColumnValue 
		Return Me.GetValue(TableUtils.SchoolNameColumn) 
	End Function 
	
	Public Function GetSchoolNameFieldValue() As String 
		Return Me.GetValue(TableUtils.SchoolNameColumn).ToString
	End Function 
	
	Public Sub SetSchoolNameFieldValue(val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.SchoolNameColumn)
	End Sub
	
	''' <summary>
	''' Unlike the SchoolName property setter, which calls SetString, this overload wraps the text
	''' in a ColumnValue directly.
	''' </summary>
	Public Sub SetSchoolNameFieldValue(ByVal val As String) 
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.SchoolNameColumn)
	End Sub
	
	Public Function GetSchoolLocationValue() As BaseClasses.Data.ColumnValue 
		Return Me.GetValue(TableUtils.SchoolLocationColumn) 
	End Function 
	
	Public Function GetSchoolLocationFieldValue() As String 
		Return Me.GetValue(TableUtils.SchoolLocationColumn).ToString
	End Function 
	
	Public Sub SetSchoolLocationFieldValue(val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.SchoolLocationColumn)
	End Sub
	
	Public Sub SetSchoolLocationFieldValue(ByVal val As String) 
		' Uses the same direct wrapping as SetSchoolNameFieldValue(String); the SchoolLocation
		' property setter uses SetString instead.
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.SchoolLocationColumn)
	End Sub
	
	' This retrieves the underlying field value as a <see cref="BaseClasses.Data.ColumnValue"/> object.
	Public Function GetAttendedFromValue() As BaseClasses.Data.ColumnValue
		Return Me.GetValue(TableUtils.AttendedFromColumn)
	End Function 
	
	' This retrieves the underlying field value as a DateTime object.
	Public Function GetAttendedFromFieldValue() As Date
		' Converts with ToDateTime. Read AttendedFromSpecified to tell an absent date from the
		' converted result.
		Return Me.GetValue(TableUtils.AttendedFromColumn).ToDateTime()
	End Function 
	
	Public Sub SetAttendedFromFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.AttendedFromColumn)
	End Sub
	
	Public Sub SetAttendedFromFieldValue(ByVal val As String)
		' A text date is handed to SetString, so parsing the string is done by the base record,
		' not by this class.
		Me.SetString(val, TableUtils.AttendedFromColumn)
	End Sub
	
	Public Sub SetAttendedFromFieldValue(ByVal val As DateTime)
		' A DateTime is wrapped as is; any time-of-day part is passed along with it.
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.AttendedFromColumn)
	End Sub
	
	' This retrieves the underlying field value as a <see cref="BaseClasses.Data.ColumnValue"/> object.
	Public Function GetAttendedToValue() As BaseClasses.Data.ColumnValue
		Return Me.GetValue(TableUtils.AttendedToColumn)
	End Function 
	
	' This retrieves the underlying field value as a DateTime object.
	Public Function GetAttendedToFieldValue() As Date
		' Has the same null caveat as GetAttendedFromFieldValue; check AttendedToSpecified when
		' the distinction matters.
		Return Me.GetValue(TableUtils.AttendedToColumn).ToDateTime()
	End Function 
	
	Public Sub SetAttendedToFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.AttendedToColumn)
	End Sub
	
	Public Sub SetAttendedToFieldValue(ByVal val As String)
		Me.SetString(val, TableUtils.AttendedToColumn)
	End Sub
	
	Public Sub SetAttendedToFieldValue(ByVal val As DateTime)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.AttendedToColumn)
	End Sub
	
	' This retrieves the underlying field value as a <see cref="BaseClasses.Data.ColumnValue"/> object.
	Public Function GetCreditHoursCompletedValue() As BaseClasses.Data.ColumnValue
		Return Me.GetValue(TableUtils.CreditHoursCompletedColumn)
	End Function 
	
	' This retrieves the underlying field value as a Double object.
	Public Function GetCreditHoursCompletedFieldValue() As Double
		Return Me.GetValue(TableUtils.CreditHoursCompletedColumn).ToDouble()
	End Function 
	
	Public Sub SetCreditHoursCompletedFieldValue(ByVal val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.CreditHoursCompletedColumn)
	End Sub
	
	Public Sub SetCreditHoursCompletedFieldValue(ByVal val As String)
		' Text such as "12.5" goes to SetString for interpretation, unlike the numeric overloads
		' below, which wrap the value directly.
		Me.SetString(val, TableUtils.CreditHoursCompletedColumn)
	End Sub
	
	Public Sub SetCreditHoursCompletedFieldValue(ByVal val As Double)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.CreditHoursCompletedColumn)
	End Sub
	
	Public Sub SetCreditHoursCompletedFieldValue(ByVal val As Decimal)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.CreditHoursCompletedColumn)
	End Sub
	
	Public Sub SetCreditHoursCompletedFieldValue(ByVal val As Long)
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.CreditHoursCompletedColumn)
	End Sub
	
	Public Function GetGraduateValue() As BaseClasses.Data.ColumnValue 
		Return Me.GetValue(TableUtils.GraduateColumn) 
	End Function 
	
	Public Function GetGraduateFieldValue() As String 
		Return Me.GetValue(TableUtils.GraduateColumn).ToString
	End Function 
	
	Public Sub SetGraduateFieldValue(val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.GraduateColumn)
	End Sub
	
	Public Sub SetGraduateFieldValue(ByVal val As String) 
		' Wraps the text directly, while the Graduate property setter goes through SetString.
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.GraduateColumn)
	End Sub
	
	Public Function GetMajorValue() As BaseClasses.Data.ColumnValue 
		Return Me.GetValue(TableUtils.MajorColumn) 
	End Function 
	
	Public Function GetMajorFieldValue() As String 
		Return Me.GetValue(TableUtils.MajorColumn).ToString
	End Function 
	
	Public Sub SetMajorFieldValue(val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.MajorColumn)
	End Sub
	
	Public Sub SetMajorFieldValue(ByVal val As String) 
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.MajorColumn)
	End Sub
	
	Public Function GetMinorValue() As BaseClasses.Data.ColumnValue 
		Return Me.GetValue(TableUtils.MinorColumn) 
	End Function 
	
	Public Function GetMinorFieldValue() As String 
		Return Me.GetValue(TableUtils.MinorColumn).ToString
	End Function 
	
	Public Sub SetMinorFieldValue(val As BaseClasses.Data.ColumnValue)
		Me.SetValue(val, TableUtils.MinorColumn)
	End Sub
	
	Public Sub SetMinorFieldValue(ByVal val As String) 
		Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.MinorColumn)
	End Sub
	
	'
	' Some Public Properties
	'
	
	Public property ID0() As Integer
		Get
			' No SetID0FieldValue method exists, so within this class this setter is the only
			' writer of the ID0 column; it wraps the Integer in a ColumnValue.
			Return Me.GetValue(TableUtils.ID0Column).ToInt32()
		End Get
		Set(ByVal val As Integer)
			 Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.ID0Column)
		End Set
	End Property

		
	Public ReadOnly Property ID0Specified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.ID0Column)
			' A missing ColumnValue (Nothing) and one marked IsNull both count as unspecified.
			' Every Specified property below applies the same two-part test.
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property ID0Default() As String
		Get
			' Returns the descriptor's DefaultValue as a String whatever the column type, so
			' callers must parse it for numeric or date columns.
			Return TableUtils.ID0Column.DefaultValue
		End Get
	End Property
	
	Public property ApplicationID() As Integer
		Get
			' Reads back as Int32 even when one of the Double, Decimal or Long setter overloads
			' stored the value.
			Return Me.GetValue(TableUtils.ApplicationIDColumn).ToInt32()
		End Get
		Set(ByVal val As Integer)
			 Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.ApplicationIDColumn)
		End Set
	End Property

		
	Public ReadOnly Property ApplicationIDSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.ApplicationIDColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property ApplicationIDDefault() As String
		Get
			' Reads only the shared descriptor, so the result is the same for every record,
			' whatever value this record holds.
			Return TableUtils.ApplicationIDColumn.DefaultValue
		End Get
	End Property
	
	Public property SchoolName() As String
		Get
			Return Me.GetValue(TableUtils.SchoolNameColumn).ToString()
		End Get
		Set(ByVal val As String)
			' Routes through SetString, the same path the String overload of
			' SetApplicationIDFieldValue uses for its text.
			Me.SetString(val, TableUtils.SchoolNameColumn)
		End Set
	End Property

		
	Public ReadOnly Property SchoolNameSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.SchoolNameColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property SchoolNameDefault() As String
		Get
			Return TableUtils.SchoolNameColumn.DefaultValue
		End Get
	End Property
	
	Public property SchoolLocation() As String
		Get
			Return Me.GetValue(TableUtils.SchoolLocationColumn).ToString()
		End Get
		Set(ByVal val As String)
			Me.SetString(val, TableUtils.SchoolLocationColumn)
		End Set
	End Property

		
	Public ReadOnly Property SchoolLocationSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.SchoolLocationColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property SchoolLocationDefault() As String
		Get
			Return TableUtils.SchoolLocationColumn.DefaultValue
		End Get
	End Property
	
	Public property AttendedFrom() As DateTime
		Get
			' Converts the stored value on every read; nothing is cached in this class.
			Return Me.GetValue(TableUtils.AttendedFromColumn).ToDateTime()
		End Get
		Set(ByVal val As DateTime)
			 Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.AttendedFromColumn)
		End Set
	End Property

		
	Public ReadOnly Property AttendedFromSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.AttendedFromColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property AttendedFromDefault() As String
		Get
			Return TableUtils.AttendedFromColumn.DefaultValue
		End Get
	End Property
	
	Public property AttendedTo() As DateTime
		Get
			Return Me.GetValue(TableUtils.AttendedToColumn).ToDateTime()
		End Get
		Set(ByVal val As DateTime)
			 Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.AttendedToColumn)
		End Set
	End Property

		
	Public ReadOnly Property AttendedToSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.AttendedToColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property AttendedToDefault() As String
		Get
			Return TableUtils.AttendedToColumn.DefaultValue
		End Get
	End Property
	
	Public property CreditHoursCompleted() As Double
		Get
			Return Me.GetValue(TableUtils.CreditHoursCompletedColumn).ToDouble()
		End Get
		Set(ByVal val As Double)
			 ' Stores a Double; the Decimal and Long paths exist only on the
			 ' SetCreditHoursCompletedFieldValue overloads.
			 Me.SetValue(New BaseClasses.Data.ColumnValue(val), TableUtils.CreditHoursCompletedColumn)
		End Set
	End Property

		
	Public ReadOnly Property CreditHoursCompletedSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.CreditHoursCompletedColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property CreditHoursCompletedDefault() As String
		Get
			Return TableUtils.CreditHoursCompletedColumn.DefaultValue
		End Get
	End Property
	
	Public property Graduate() As String
		Get
			Return Me.GetValue(TableUtils.GraduateColumn).ToString()
		End Get
		Set(ByVal val As String)
			' Kept as text. Any meaning given to particular values is not enforced in this class.
			Me.SetString(val, TableUtils.GraduateColumn)
		End Set
	End Property

		
	Public ReadOnly Property GraduateSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.GraduateColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property GraduateDefault() As String
		Get
			Return TableUtils.GraduateColumn.DefaultValue
		End Get
	End Property
	
	Public property Major() As String
		Get
			Return Me.GetValue(TableUtils.MajorColumn).ToString()
		End Get
		Set(ByVal val As String)
			' Goes through SetString, unlike SetMajorFieldValue(String), which wraps the text
			' directly.
			Me.SetString(val, TableUtils.MajorColumn)
		End Set
	End Property

		
	Public ReadOnly Property MajorSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.MajorColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property MajorDefault() As String
		Get
			Return TableUtils.MajorColumn.DefaultValue
		End Get
	End Property
	
	Public property Minor() As String
		Get
			Return Me.GetValue(TableUtils.MinorColumn).ToString()
		End Get
		Set(ByVal val As String)
			' Uses the same SetString path as the other text properties here.
			Me.SetString(val, TableUtils.MinorColumn)
		End Set
	End Property

		
	Public ReadOnly Property MinorSpecified() As Boolean
		Get
			Dim val As BaseClasses.Data.ColumnValue = Me.GetValue(TableUtils.MinorColumn)
			If val Is Nothing OrElse val.IsNull Then
				Return false
			End If
			Return true
			
		End Get
	End Property

	Public ReadOnly Property MinorDefault() As String
		Get
			' Like every Default property in this class, reads only the shared descriptor and
			' never this record's stored value.
			Return TableUtils.MinorColumn.DefaultValue
		End Get
	End Property
	

	
End Class
	
