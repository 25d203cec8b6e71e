' Gives typed access to one row of the employment history table. Each accessor looks up its column
' object on the shared TableUtils instance, then reads or writes through the base record's
' GetValue, SetValue and SetString. Getters come in pairs: one returns the raw ColumnValue and the
' other converts it to an Integer, String or DateTime. Properties offer the same reads and writes,
' each with Specified and Default companions. Handlers on the base record's inserting, updating
' and read events run the overridable Validate_ methods, and EvaluateFormula evaluates an
' expression against this record or against one the caller supplies.
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.Common
Imports System.ComponentModel

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports JobApplicationSystem.Data


	''' <summary>
	''' The generated superclass for the <see cref="EmploymentHistoryRecord"></see> class.
	''' </summary>
	''' <remarks>
	''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
	''' use the methods of the <see cref="EmploymentHistoryTable"></see> class.
	''' </remarks>
	''' <seealso cref="EmploymentHistoryTable"></seealso>
    ''' <seealso cref="EmploymentHistoryRecord"></seealso>

<Serializable()> _
Public Class BaseEmploymentHistoryRecord
    Inherits PrimaryKeyRecord

	''' <summary>
	''' Shared by every instance and passed to both constructors, so all column lookups below
	''' resolve against the same table object; being Shared ReadOnly, it is assigned once when the
	''' class is first initialized.
	''' </summary>
	Public Shared ReadOnly TableUtils As EmploymentHistoryTable = EmploymentHistoryTable.Instance

#Region "Constructors"

  ''' <summary>
  ''' Creates a record bound to TableUtils; being Protected, it can only be called from subclasses.
  ''' </summary>
  Protected Sub New()
		MyBase.New(TableUtils)

       
    End Sub

  ''' <summary>
  ''' Builds this record from an existing PrimaryKeyRecord, again tied to TableUtils so the column
  ''' accessors below apply to it.
  ''' </summary>
  Protected Sub New(ByVal [record] As PrimaryKeyRecord)
 	  MyBase.New([record], TableUtils)

       
    End Sub
#End Region

#Region "Convenience methods to get/set values of fields"
			
    ''' <summary>
    ''' Wired by Handles to the base InsertingRecord event. CType throws an InvalidCastException if
    ''' sender is some other type and yields Nothing for a Nothing sender, which the IsNot Nothing
    ''' check guards against; Validate_Inserting runs first, so any exception it throws leaves the
    ''' handler before the read-only check is reached.
    ''' </summary>
    Public Overridable Sub EmploymentHistoryRecord_InsertingRecord(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.InsertingRecord
		Dim thisTyped As EmploymentHistoryRecord = CType(sender, EmploymentHistoryRecord)
		
		' Enforce validate business rules and uniqueness
		Me.Validate_Inserting()

		' Check if record is read-only
		If (thisTyped IsNot Nothing) Then
			Dim isReadOnly As Boolean = thisTyped.IsReadOnly
		End If
    End Sub
			
    ''' <summary>
    ''' Same shape as the inserting handler, but for the UpdatingRecord event and calling
    ''' Validate_Updating.
    ''' </summary>
    Public Overridable Sub EmploymentHistoryRecord_UpdatingRecord(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.UpdatingRecord
		Dim thisTyped As EmploymentHistoryRecord = CType(sender, EmploymentHistoryRecord)
		
		' Enforce validate business rules and uniqueness
		Me.Validate_Updating()

		' Check if record is read-only
		If (thisTyped IsNot Nothing) Then
			Dim isReadOnly As Boolean = thisTyped.IsReadOnly
		End If
    End Sub
		
    ''' <summary>
    ''' Handles the ReadRecord event; there is no validation step, only the same cast and null
    ''' guard.
    ''' </summary>
    Public Overridable Sub EmploymentHistoryRecord_ReadRecord(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReadRecord
		Dim thisTyped As EmploymentHistoryRecord = CType(sender, EmploymentHistoryRecord)

		' Check if record is read-only
		If (thisTyped IsNot Nothing) Then
			Dim isReadOnly As Boolean = thisTyped.IsReadOnly
		End If
    End Sub
		
		''' <summary>
		''' Overridable so a subclass can add checks. The pattern appends each failing rule's text
		''' to messages followed by vbCrLf, then throws one Exception carrying all of them when
		''' messages is non-empty. A rule result passes when it is empty or equals "true" in any
		''' letter case, for example "True".
		''' </summary>
		Public Overridable Sub Validate_Inserting()
			' Enforce validate business rules and uniqueness
			Dim messages As String = ""
			Dim message As String = ""
			Dim isValid As String = ""
			If (Not (isValid = "" OrElse isValid.ToLower = "true")) Then
				messages = String.Concat(messages, isValid, vbCrLf)  
			End If
			If (messages <> "") Then
				Throw New Exception(messages)
			End If
		End Sub
		
		''' <summary>
		''' Mirrors Validate_Inserting for updates, with the same pass rule and the same combined
		''' Exception; override it separately when update checks differ from insert checks.
		''' </summary>
		Public Overridable Sub Validate_Updating()
			' Enforce validate business rules and uniqueness
			Dim messages As String = ""
			Dim message As String = ""
			Dim isValid As String = ""
			If (Not (isValid = "" OrElse isValid.ToLower = "true")) Then
				messages = String.Concat(messages, isValid, vbCrLf)  
			End If
			If (messages <> "") Then
				Throw New Exception(messages)
			End If
		End Sub
				
		''' <summary>
		''' Evaluates formula against dataSourceForEvaluate, or against this record when that
		''' argument is Nothing, since If(a, b) returns b only for a Nothing a. A Nothing result
		''' becomes an empty string; any other value goes to BaseFormulaUtilsGEN.Format with the
		''' optional format, which defaults to Nothing.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
			Dim formulaEvaluator As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
			formulaEvaluator.DataSource = If(dataSourceForEvaluate, Me)
			Dim value As Object = formulaEvaluator.Evaluate(formula)
			If (value Is Nothing) Then
				Return ""
			End If
			Return BaseFormulaUtilsGEN.Format(value, format)
		End Function

		''' <summary>
		''' ID0 has only getters among these methods; it is written through the ID0 property setter
		''' further down. The Value form returns the raw ColumnValue, so IsNull can be checked
		''' before converting.
		''' </summary>
		Public Function GetID0Value() As ColumnValue
			Return Me.GetValue(TableUtils.ID0Column)
		End Function

		Public Function GetID0FieldValue() As Integer
			Return Me.GetValue(TableUtils.ID0Column).ToInt32()
		End Function

		Public Function GetApplicantIDValue() As ColumnValue
			Return Me.GetValue(TableUtils.ApplicantIDColumn)
		End Function

		Public Function GetApplicantIDFieldValue() As Integer
			Return Me.GetValue(TableUtils.ApplicantIDColumn).ToInt32()
		End Function

		''' <summary>
		''' Overloads for ApplicantID: the ColumnValue form stores the value as given, the String
		''' form goes through SetString so the base record converts the text, and the Double,
		''' Decimal and Long forms first wrap the number in a new ColumnValue.
		''' </summary>
		Public Sub SetApplicantIDFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.ApplicantIDColumn)
		End Sub

    Public Sub SetApplicantIDFieldValue(ByVal val As String)
      Me.SetString(val, TableUtils.ApplicantIDColumn)
    End Sub

    Public Sub SetApplicantIDFieldValue(ByVal val As Double)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.ApplicantIDColumn)
    End Sub

    Public Sub SetApplicantIDFieldValue(ByVal val As Decimal)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.ApplicantIDColumn)
    End Sub

    Public Sub SetApplicantIDFieldValue(ByVal val As Long)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.ApplicantIDColumn)
    End Sub

		''' <summary>
		''' Reads EmployerName; the FieldValue form returns the ColumnValue's ToString text.
		''' </summary>
		Public Function GetEmployerNameValue() As ColumnValue
			Return Me.GetValue(TableUtils.EmployerNameColumn)
		End Function

		Public Function GetEmployerNameFieldValue() As String
			Return Me.GetValue(TableUtils.EmployerNameColumn).ToString()
		End Function

		Public Sub SetEmployerNameFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.EmployerNameColumn)
		End Sub

    ''' <summary>
    ''' Unlike the String overloads for ApplicantID and the dates, and unlike the EmployerName
    ''' property setter, this wraps the text directly in a ColumnValue rather than calling
    ''' SetString.
    ''' </summary>
    Public Sub SetEmployerNameFieldValue(ByVal val As String)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.EmployerNameColumn)
    End Sub

		Public Function GetEmployerLocationValue() As ColumnValue
			Return Me.GetValue(TableUtils.EmployerLocationColumn)
		End Function

		Public Function GetEmployerLocationFieldValue() As String
			Return Me.GetValue(TableUtils.EmployerLocationColumn).ToString()
		End Function

		Public Sub SetEmployerLocationFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.EmployerLocationColumn)
		End Sub

    ''' <summary>
    ''' Same direct ColumnValue wrapping as SetEmployerNameFieldValue(String); the EmployerLocation
    ''' property setter uses SetString instead.
    ''' </summary>
    Public Sub SetEmployerLocationFieldValue(ByVal val As String)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.EmployerLocationColumn)
    End Sub

		Public Function GetDateStartedValue() As ColumnValue
			Return Me.GetValue(TableUtils.DateStartedColumn)
		End Function

		''' <summary>
		''' Converts with ToDateTime; check GetDateStartedValue or DateStartedSpecified first when
		''' the column may hold no value.
		''' </summary>
		Public Function GetDateStartedFieldValue() As DateTime
			Return Me.GetValue(TableUtils.DateStartedColumn).ToDateTime()
		End Function

		Public Sub SetDateStartedFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.DateStartedColumn)
		End Sub

    ''' <summary>
    ''' Text dates go through SetString for conversion by the base record, while the DateTime
    ''' overload below wraps the value in a ColumnValue.
    ''' </summary>
    Public Sub SetDateStartedFieldValue(ByVal val As String)
      Me.SetString(val, TableUtils.DateStartedColumn)
    End Sub

    Public Sub SetDateStartedFieldValue(ByVal val As DateTime)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.DateStartedColumn)
    End Sub

		Public Function GetDateLeftValue() As ColumnValue
			Return Me.GetValue(TableUtils.DateLeftColumn)
		End Function

		''' <summary>
		''' DateLeft follows the same getter and setter pattern as DateStarted.
		''' </summary>
		Public Function GetDateLeftFieldValue() As DateTime
			Return Me.GetValue(TableUtils.DateLeftColumn).ToDateTime()
		End Function

		Public Sub SetDateLeftFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.DateLeftColumn)
		End Sub

    Public Sub SetDateLeftFieldValue(ByVal val As String)
      Me.SetString(val, TableUtils.DateLeftColumn)
    End Sub

    Public Sub SetDateLeftFieldValue(ByVal val As DateTime)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.DateLeftColumn)
    End Sub

		Public Function GetJobTitleValue() As ColumnValue
			Return Me.GetValue(TableUtils.JobTitleColumn)
		End Function

		Public Function GetJobTitleFieldValue() As String
			Return Me.GetValue(TableUtils.JobTitleColumn).ToString()
		End Function

		Public Sub SetJobTitleFieldValue(ByVal val As ColumnValue)
			Me.SetValue(val, TableUtils.JobTitleColumn)
		End Sub

    ''' <summary>
    ''' Wraps the text directly in a ColumnValue, like the other String field setters for text
    ''' columns.
    ''' </summary>
    Public Sub SetJobTitleFieldValue(ByVal val As String)
		Dim colValue As ColumnValue = New ColumnValue(val)
          Me.SetValue(colValue, TableUtils.JobTitleColumn)
    End Sub


#End Region

#Region "Convenience properties to get/set values of fields"

		''' <summary>
		''' The only member that writes ID0; the setter wraps the Integer in a ColumnValue, so for
		''' example 7 is stored on ID0Column as a ColumnValue holding 7.
		''' </summary>
		Public Property ID0() As Integer
			Get
				Return Me.GetValue(TableUtils.ID0Column).ToInt32()
			End Get
			Set(ByVal value As Integer)
				Dim colValue As ColumnValue = New ColumnValue(value)
				Me.SetValue(colValue, TableUtils.ID0Column)
			End Set
		End Property

		''' <summary>
		''' True only when a ColumnValue exists and is not null, so callers can test for a missing
		''' value before reading ID0; each Specified property below uses the same test on its own
		''' column.
		''' </summary>
		Public ReadOnly Property ID0Specified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.ID0Column)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		''' <summary>
		''' Returns the column's DefaultValue as text, not converted to Integer; each Default
		''' property below does the same for its column.
		''' </summary>
		Public ReadOnly Property ID0Default() As String
			Get
				Return TableUtils.ID0Column.DefaultValue
			End Get
		End Property

		''' <summary>
		''' Getter converts with ToInt32 and setter wraps the Integer, matching the ApplicantID
		''' accessor methods above.
		''' </summary>
		Public Property ApplicantID() As Integer
			Get
				Return Me.GetValue(TableUtils.ApplicantIDColumn).ToInt32()
			End Get
			Set(ByVal value As Integer)
				Dim colValue As ColumnValue = New ColumnValue(value)
				Me.SetValue(colValue, TableUtils.ApplicantIDColumn)
			End Set
		End Property

		Public ReadOnly Property ApplicantIDSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.ApplicantIDColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property ApplicantIDDefault() As String
			Get
				Return TableUtils.ApplicantIDColumn.DefaultValue
			End Get
		End Property

		''' <summary>
		''' The setter uses SetString, while SetEmployerNameFieldValue(String) wraps the text in a
		''' ColumnValue, so the same text can reach the column by two different routes.
		''' </summary>
		Public Property EmployerName() As String
			Get
				Return Me.GetValue(TableUtils.EmployerNameColumn).ToString()
			End Get
			Set(ByVal value As String)
				Me.SetString(value, TableUtils.EmployerNameColumn)
			End Set
		End Property

		Public ReadOnly Property EmployerNameSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.EmployerNameColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property EmployerNameDefault() As String
			Get
				Return TableUtils.EmployerNameColumn.DefaultValue
			End Get
		End Property

		''' <summary>
		''' Same pattern as EmployerName, with SetString in the setter.
		''' </summary>
		Public Property EmployerLocation() As String
			Get
				Return Me.GetValue(TableUtils.EmployerLocationColumn).ToString()
			End Get
			Set(ByVal value As String)
				Me.SetString(value, TableUtils.EmployerLocationColumn)
			End Set
		End Property

		Public ReadOnly Property EmployerLocationSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.EmployerLocationColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property EmployerLocationDefault() As String
			Get
				Return TableUtils.EmployerLocationColumn.DefaultValue
			End Get
		End Property

		''' <summary>
		''' The getter converts with ToDateTime; DateStartedSpecified tells whether a value is
		''' present before it is read.
		''' </summary>
		Public Property DateStarted() As DateTime
			Get
				Return Me.GetValue(TableUtils.DateStartedColumn).ToDateTime()
			End Get
			Set(ByVal value As DateTime)
				Dim colValue As ColumnValue = New ColumnValue(value)
				Me.SetValue(colValue, TableUtils.DateStartedColumn)
			End Set
		End Property

		Public ReadOnly Property DateStartedSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.DateStartedColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property DateStartedDefault() As String
			Get
				Return TableUtils.DateStartedColumn.DefaultValue
			End Get
		End Property

		''' <summary>
		''' Same as DateStarted, for DateLeftColumn.
		''' </summary>
		Public Property DateLeft() As DateTime
			Get
				Return Me.GetValue(TableUtils.DateLeftColumn).ToDateTime()
			End Get
			Set(ByVal value As DateTime)
				Dim colValue As ColumnValue = New ColumnValue(value)
				Me.SetValue(colValue, TableUtils.DateLeftColumn)
			End Set
		End Property

		Public ReadOnly Property DateLeftSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.DateLeftColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property DateLeftDefault() As String
			Get
				Return TableUtils.DateLeftColumn.DefaultValue
			End Get
		End Property

		''' <summary>
		''' The setter uses SetString, like the other text properties.
		''' </summary>
		Public Property JobTitle() As String
			Get
				Return Me.GetValue(TableUtils.JobTitleColumn).ToString()
			End Get
			Set(ByVal value As String)
				Me.SetString(value, TableUtils.JobTitleColumn)
			End Set
		End Property

		Public ReadOnly Property JobTitleSpecified() As Boolean
			Get
				Dim val As ColumnValue = Me.GetValue(TableUtils.JobTitleColumn)
				If (val Is Nothing OrElse val.IsNull) Then
					Return False
				End If 
				Return True
			End Get
		End Property

		Public ReadOnly Property JobTitleDefault() As String
			Get
				Return TableUtils.JobTitleColumn.DefaultValue
			End Get
		End Property


#End Region
	
End Class
