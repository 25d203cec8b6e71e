Imports System.ComponentModel
Imports BaseClasses.Data
Imports JobApplicationSystem.Data

''' <summary>
''' The generated superclass for the <see cref="ApplicationsRecord"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, use the methods of the <see cref="ApplicationsTable"></see> class.
''' </remarks>
''' <seealso cref="ApplicationsTable"></seealso>
''' <seealso cref="ApplicationsRecord"></seealso>

<Serializable()> _
Public Class BaseApplicationsRecord
Inherits PrimaryKeyRecord
''' <summary>
''' One shared table object serves every record of this type in the AppDomain. Both constructors
''' hand it to the base class, and each column accessor below reads its column from it.
''' </summary>
Public Shared ReadOnly TableUtils As ApplicationsTable = ApplicationsTable.Instance

''' <summary>
''' Protected, so instances are obtained through the table class, as the class remarks state.
''' The base class is bound to the shared table.
''' </summary>
Protected Sub New()		
	MyBase.New(TableUtils)
End Sub

''' <summary>
''' Builds on an existing record while still binding to the same shared table.
''' </summary>
Protected Sub New(ByVal record As PrimaryKeyRecord)		
	MyBase.New(record, TableUtils)
End Sub

#Region "Convenience methods to get/set values of fields"

'''<summary>
''' This method is called directly before an insert operation. It can be overridden to add custom business logic.
''' It calls the <see cref="Validate_Inserting" /> method, so validation logic should go in <see cref="Validate_Inserting" />.
''' </summary>
Public Overridable Sub ApplicationsRecord_InsertingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.InsertingRecord
	' CType throws InvalidCastException if sender is some other type. A Nothing sender yields
	' Nothing, which the check below guards against.
	Dim rec as ApplicationsRecord = CType(sender, ApplicationsRecord)

	' Validation runs before the sender is checked for Nothing. An exception thrown by
	' Validate_Inserting leaves this handler before the read-only check is reached.
	Call Validate_Inserting()

	' This guards against a Nothing sender, which a failed cast cannot produce but a Nothing
	' argument can.
	If rec IsNot Nothing Then
		If rec.IsReadOnly			
		
           End If
       End If
End Sub

'''<summary>
''' This method is called directly before an update operation. It can be overridden to add custom business logic.
''' It calls the <see cref="Validate_Updating" /> method, so validation logic should go in <see cref="Validate_Updating" />.
''' </summary>
Public Overridable Sub ApplicationsRecord_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.UpdatingRecord
	Dim rec as ApplicationsRecord = CType(sender, ApplicationsRecord)

	' Validation runs first, before the sender is checked. An exception from Validate_Updating
	' propagates out of this handler.
	Call Validate_Updating()

	If rec IsNot Nothing Then
		If rec.IsReadOnly			
		
           End If
       End If
End Sub

'''<summary>
''' This method is called when a record is read from the database. It can be overridden to add custom business logic.
''' </summary>
Public Overridable Sub ApplicationsRecord_ReadRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReadRecord
	Dim rec as ApplicationsRecord = CType(sender, ApplicationsRecord)

	' Guards against a Nothing sender before any record property is read.
	If rec IsNot Nothing Then
		If rec.IsReadOnly			
		
		End If
       End If
End Sub

''' <summary>
   ''' This method can be overriden to provide custom validation of the record. This method is called directly before an insert.
   ''' </summary>
   ''' <remarks>
   ''' Code placed in this method should throw an exception if an error condition is encountered.  Error conditions include business logic errors, and field validation errors.
   ''' </remarks>
Public Overridable Sub Validate_Inserting()
	' Messages accumulate in errorMessage and are raised only once, at the end, so one failure
	' does not hide the others.
	Dim errorMessage As String = ""
	Dim fieldErrorMessage As String		
	Dim formulaErrorMessage As String = ""
	fieldErrorMessage = ""

	' A message of "true" in any letter case counts as a pass. For example, "TRUE" adds
	' nothing, while "Name required" is appended with a trailing line break.
	If Not formulaErrorMessage = "" AndAlso Not formulaErrorMessage.ToLower() = "true" Then
		errorMessage = errorMessage & formulaErrorMessage & vbCrLf
	End If

       ' All collected messages go out together in one System.Exception. An empty message means
       ' the insert may proceed.
       If Not errorMessage = "" Then
           Throw New System.Exception(errorMessage)
       End If
End Sub

''' <summary>
   ''' This method can be overriden to provide custom validation of the record. This method is called directly before an update.
   ''' </summary>
   ''' <remarks>
   ''' Code placed in this method should throw an exception if an error condition is encountered.  Error conditions include business logic errors, and field validation errors.
   ''' </remarks>
Public Overridable Sub Validate_Updating()
	' Messages collect here and are thrown together at the end of the method.
	Dim errorMessage As String = ""
	Dim fieldErrorMessage As String		
	Dim formulaErrorMessage As String = ""
	fieldErrorMessage = ""

	' Same rule as on insert: "true" in any case is a pass, and any other non-empty text is
	' appended with a line break.
	If Not formulaErrorMessage = "" AndAlso Not formulaErrorMessage.ToLower() = "true" Then
		errorMessage = errorMessage & formulaErrorMessage & vbCrLf
	End If

       ' Messages are raised together as one System.Exception. Nothing is thrown when no message
       ' was collected.
       If Not errorMessage = "" Then
           Throw New System.Exception(errorMessage)
       End If
End Sub

''' <summary>
   ''' This method can be overriden to provide custom evaluation of formulas when evaluating a formula involving a field of a record.
   ''' </summary>
Public Overridable Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing) As String
	' A new evaluator is created on every call, so no evaluation state carries over between
	' formulas.
	Dim converter As New BaseFormulaEvaluator(Nothing)
	' dataSourceForEvaluate defaults to Nothing, in which case this record is the data source.
	converter.DataSource = If(dataSourceForEvaluate, Me)
	Dim result As Object = converter.Evaluate(formula)
	' A formula that evaluates to Nothing returns an empty string, so callers never receive
	' Nothing from this method.
	If result is Nothing Then return ""
	
	' A non-null result goes through BaseFormulaUtilsGEN.Format, which applies the format when
	' one is given. Without one, numbers and dates come back in that type's default text form.
	Return BaseFormulaUtilsGEN.Format(result, format)
End Function

''' <summary>
''' Returns the ColumnValue itself, so a caller can test IsNull before converting to a typed
''' value.
''' </summary>
Public Function GetID0Value() As ColumnValue
	Return(Me.GetValue(TableUtils.ID0Column))
End Function
''' <summary>
''' The return type is a plain Integer and cannot show a null. Use ID0Specified to detect an
''' unset column first.
''' </summary>
Public Function GetID0FieldValue() As Integer
	Return Me.GetValue(TableUtils.ID0Column).ToInt32()
End Function
	
Public Function GetFirstNameValue() As ColumnValue
	Return(Me.GetValue(TableUtils.FirstNameColumn))
End Function
Public Function GetFirstNameFieldValue() As String
	Return Me.GetValue(TableUtils.FirstNameColumn).ToString()
End Function
Public Sub SetFirstNameFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.FirstNameColumn)
End Sub
''' <summary>
''' Unlike the FirstName property setter, which calls SetString, this overload wraps the text in
''' a ColumnValue itself. The same split holds for every other text column.
''' </summary>
Public Sub SetFirstNameFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.FirstNameColumn)
End Sub
	
Public Function GetLastNameValue() As ColumnValue
	Return(Me.GetValue(TableUtils.LastNameColumn))
End Function
Public Function GetLastNameFieldValue() As String
	Return Me.GetValue(TableUtils.LastNameColumn).ToString()
End Function
Public Sub SetLastNameFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.LastNameColumn)
End Sub
Public Sub SetLastNameFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.LastNameColumn)
End Sub
	
Public Function GetAddressValue() As ColumnValue
	Return(Me.GetValue(TableUtils.AddressColumn))
End Function
Public Function GetAddressFieldValue() As String
	Return Me.GetValue(TableUtils.AddressColumn).ToString()
End Function
Public Sub SetAddressFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.AddressColumn)
End Sub
Public Sub SetAddressFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.AddressColumn)
End Sub
	
Public Function GetCityValue() As ColumnValue
	Return(Me.GetValue(TableUtils.CityColumn))
End Function
Public Function GetCityFieldValue() As String
	Return Me.GetValue(TableUtils.CityColumn).ToString()
End Function
Public Sub SetCityFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.CityColumn)
End Sub
Public Sub SetCityFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.CityColumn)
End Sub
	
Public Function GetStateValue() As ColumnValue
	Return(Me.GetValue(TableUtils.StateColumn))
End Function
Public Function GetStateFieldValue() As String
	Return Me.GetValue(TableUtils.StateColumn).ToString()
End Function
Public Sub SetStateFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.StateColumn)
End Sub
Public Sub SetStateFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.StateColumn)
End Sub
	
Public Function GetZIPValue() As ColumnValue
	Return(Me.GetValue(TableUtils.ZIPColumn))
End Function
Public Function GetZIPFieldValue() As String
	Return Me.GetValue(TableUtils.ZIPColumn).ToString()
End Function
Public Sub SetZIPFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.ZIPColumn)
End Sub
Public Sub SetZIPFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.ZIPColumn)
End Sub
	
Public Function GetEmailAddressValue() As ColumnValue
	Return(Me.GetValue(TableUtils.EmailAddressColumn))
End Function
Public Function GetEmailAddressFieldValue() As String
	Return Me.GetValue(TableUtils.EmailAddressColumn).ToString()
End Function
Public Sub SetEmailAddressFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.EmailAddressColumn)
End Sub
Public Sub SetEmailAddressFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.EmailAddressColumn)
End Sub
	
Public Function GetHomePhoneValue() As ColumnValue
	Return(Me.GetValue(TableUtils.HomePhoneColumn))
End Function
Public Function GetHomePhoneFieldValue() As String
	Return Me.GetValue(TableUtils.HomePhoneColumn).ToString()
End Function
Public Sub SetHomePhoneFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.HomePhoneColumn)
End Sub
Public Sub SetHomePhoneFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.HomePhoneColumn)
End Sub
	
Public Function GetWorkPhoneValue() As ColumnValue
	Return(Me.GetValue(TableUtils.WorkPhoneColumn))
End Function
Public Function GetWorkPhoneFieldValue() As String
	Return Me.GetValue(TableUtils.WorkPhoneColumn).ToString()
End Function
Public Sub SetWorkPhoneFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.WorkPhoneColumn)
End Sub
Public Sub SetWorkPhoneFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.WorkPhoneColumn)
End Sub
	
Public Function GetSSNValue() As ColumnValue
	Return(Me.GetValue(TableUtils.SSNColumn))
End Function
Public Function GetSSNFieldValue() As String
	Return Me.GetValue(TableUtils.SSNColumn).ToString()
End Function
Public Sub SetSSNFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.SSNColumn)
End Sub
Public Sub SetSSNFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.SSNColumn)
End Sub
	
Public Function GetImageValue() As ColumnValue
	Return(Me.GetValue(TableUtils.ImageColumn))
End Function
Public Function GetImageFieldValue() As String
	Return Me.GetValue(TableUtils.ImageColumn).ToString()
End Function
Public Sub SetImageFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.ImageColumn)
End Sub
Public Sub SetImageFieldValue(ByVal val As String)
	SetValue(New ColumnValue(val), TableUtils.ImageColumn)
End Sub
	
Public Function GetAvaliableToStartValue() As ColumnValue
	Return(Me.GetValue(TableUtils.AvaliableToStartColumn))
End Function
''' <summary>
''' The return type is a plain Date and cannot show a null. Check AvaliableToStartSpecified
''' first.
''' </summary>
Public Function GetAvaliableToStartFieldValue() As Date
	Return Me.GetValue(TableUtils.AvaliableToStartColumn).ToDateTime()
End Function
Public Sub SetAvaliableToStartFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.AvaliableToStartColumn)
End Sub
''' <summary>
''' The raw text goes to SetString rather than into a new ColumnValue. Turning it into the
''' column's date value is therefore left to SetString.
''' </summary>
Public Sub SetAvaliableToStartFieldValue(ByVal val As String)
	Me.SetString(val, TableUtils.AvaliableToStartColumn)
End Sub
''' <summary>
''' A Date is wrapped in a ColumnValue as it stands, with no text conversion.
''' </summary>
Public Sub SetAvaliableToStartFieldValue(ByVal val As Date)
	SetValue(New ColumnValue(val), TableUtils.AvaliableToStartColumn)
End Sub
	
Public Function GetJobOpeningIDValue() As ColumnValue
	Return(Me.GetValue(TableUtils.JobOpeningIDColumn))
End Function
''' <summary>
''' The return type is a plain Integer. Check JobOpeningIDSpecified to detect an unset column.
''' </summary>
Public Function GetJobOpeningIDFieldValue() As Integer
	Return Me.GetValue(TableUtils.JobOpeningIDColumn).ToInt32()
End Function
Public Sub SetJobOpeningIDFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.JobOpeningIDColumn)
End Sub
''' <summary>
''' Text goes through SetString, whereas the numeric overloads below wrap the number in a
''' ColumnValue directly.
''' </summary>
Public Sub SetJobOpeningIDFieldValue(ByVal val As String)
	Me.SetString(val, TableUtils.JobOpeningIDColumn)
End Sub
''' <summary>
''' No range check is made here. The getter and the JobOpeningID property read the column back
''' as an Integer.
''' </summary>
Public Sub SetJobOpeningIDFieldValue(ByVal val As Double)
	SetValue(New ColumnValue(val), TableUtils.JobOpeningIDColumn)
End Sub
Public Sub SetJobOpeningIDFieldValue(ByVal val As Decimal)
	SetValue(New ColumnValue(val), TableUtils.JobOpeningIDColumn)
End Sub
''' <summary>
''' A Long is stored as given. Values outside the Integer range are not checked at this point,
''' even though the column is read back through ToInt32.
''' </summary>
Public Sub SetJobOpeningIDFieldValue(ByVal val As Long)
	SetValue(New ColumnValue(val), TableUtils.JobOpeningIDColumn)
End Sub
	
Public Function GetPhotoValue() As ColumnValue
	Return(Me.GetValue(TableUtils.PhotoColumn))
End Function
Public Function GetPhotoFieldValue() As Byte()
	Return Me.GetValue(TableUtils.PhotoColumn).ToBinary()
End Function
Public Sub SetPhotoFieldValue(ByVal val As ColumnValue)
	SetValue(val, TableUtils.PhotoColumn)
End Sub
''' <summary>
''' Text goes through SetString. The byte-array overload below stores the bytes as given.
''' </summary>
Public Sub SetPhotoFieldValue(ByVal val As String)
	Me.SetString(val, TableUtils.PhotoColumn)
End Sub
Public Sub SetPhotoFieldValue(ByVal val As Byte())
	SetValue(New ColumnValue(val), TableUtils.PhotoColumn)
End Sub
#End Region

#Region "Convenience properties to get/set values of fields"

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's ID0 field, without having to call GetValue.
   ''' </summary>
   Public Property ID0() As Integer
       Get
           ' The column is read and converted on every access. Nothing is cached on the record.
           Return Me.GetValue(TableUtils.ID0Column).ToInt32()
       End Get
	Set(ByVal value As Integer)									
           ' Writes through SetValue, the same path the typed Set...FieldValue methods use.
           Me.SetValue(New ColumnValue(value), TableUtils.ID0Column)			
	End Set
   End Property

   ''' <summary>
   ''' Integer cannot hold a null, so ID0 alone cannot show an unset column. This property is the
   ''' way to tell them apart.
   ''' </summary>
   Public ReadOnly Property ID0Specified() As Boolean
       Get
           ' The ColumnValue itself may be Nothing, which is tested before IsNull is read.
           Dim val as ColumnValue = GetValue(TableUtils.ID0Column)
           ' False covers both cases: no ColumnValue at all, and a ColumnValue marked null.
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   ''' <summary>
   ''' The default is returned as text, even though ID0 is an Integer. Callers must convert it
   ''' themselves.
   ''' </summary>
   Public ReadOnly Property ID0Default() As String
       Get
           ' The default comes from the shared column definition, so it is the same for every
           ' record.
           Return TableUtils.ID0Column.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's FirstName field, without having to call GetValue.
   ''' </summary>
   Public Property FirstName() As String
       Get
           Return Me.GetValue(TableUtils.FirstNameColumn).ToString()
       End Get
	Set(ByVal value As String)									
           ' Property setters for text columns go through SetString, while the String overloads
           ' of the Set...FieldValue methods build a ColumnValue instead.
           Me.SetString(value, TableUtils.FirstNameColumn)			
	End Set
   End Property

   Public ReadOnly Property FirstNameSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.FirstNameColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property FirstNameDefault() As String
       Get
           Return TableUtils.FirstNameColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's LastName field, without having to call GetValue.
   ''' </summary>
   Public Property LastName() As String
       Get
           Return Me.GetValue(TableUtils.LastNameColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.LastNameColumn)			
	End Set
   End Property

   Public ReadOnly Property LastNameSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.LastNameColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property LastNameDefault() As String
       Get
           Return TableUtils.LastNameColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's Address field, without having to call GetValue.
   ''' </summary>
   Public Property Address() As String
       Get
           Return Me.GetValue(TableUtils.AddressColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.AddressColumn)			
	End Set
   End Property

   Public ReadOnly Property AddressSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.AddressColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property AddressDefault() As String
       Get
           Return TableUtils.AddressColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's City field, without having to call GetValue.
   ''' </summary>
   Public Property City() As String
       Get
           Return Me.GetValue(TableUtils.CityColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.CityColumn)			
	End Set
   End Property

   Public ReadOnly Property CitySpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.CityColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property CityDefault() As String
       Get
           Return TableUtils.CityColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's State field, without having to call GetValue.
   ''' </summary>
   Public Property State() As String
       Get
           Return Me.GetValue(TableUtils.StateColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.StateColumn)			
	End Set
   End Property

   Public ReadOnly Property StateSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.StateColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property StateDefault() As String
       Get
           Return TableUtils.StateColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's ZIP field, without having to call GetValue.
   ''' </summary>
   Public Property ZIP() As String
       Get
           Return Me.GetValue(TableUtils.ZIPColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.ZIPColumn)			
	End Set
   End Property

   Public ReadOnly Property ZIPSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.ZIPColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property ZIPDefault() As String
       Get
           Return TableUtils.ZIPColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's EmailAddress field, without having to call GetValue.
   ''' </summary>
   Public Property EmailAddress() As String
       Get
           Return Me.GetValue(TableUtils.EmailAddressColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.EmailAddressColumn)			
	End Set
   End Property

   Public ReadOnly Property EmailAddressSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.EmailAddressColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property EmailAddressDefault() As String
       Get
           Return TableUtils.EmailAddressColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's HomePhone field, without having to call GetValue.
   ''' </summary>
   Public Property HomePhone() As String
       Get
           Return Me.GetValue(TableUtils.HomePhoneColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.HomePhoneColumn)			
	End Set
   End Property

   Public ReadOnly Property HomePhoneSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.HomePhoneColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property HomePhoneDefault() As String
       Get
           Return TableUtils.HomePhoneColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's WorkPhone field, without having to call GetValue.
   ''' </summary>
   Public Property WorkPhone() As String
       Get
           Return Me.GetValue(TableUtils.WorkPhoneColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.WorkPhoneColumn)			
	End Set
   End Property

   Public ReadOnly Property WorkPhoneSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.WorkPhoneColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property WorkPhoneDefault() As String
       Get
           Return TableUtils.WorkPhoneColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's SSN field, without having to call GetValue.
   ''' </summary>
   Public Property SSN() As String
       Get
           Return Me.GetValue(TableUtils.SSNColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.SSNColumn)			
	End Set
   End Property

   Public ReadOnly Property SSNSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.SSNColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property SSNDefault() As String
       Get
           Return TableUtils.SSNColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's Image field, without having to call GetValue.
   ''' </summary>
   Public Property Image() As String
       Get
           Return Me.GetValue(TableUtils.ImageColumn).ToString()
       End Get
	Set(ByVal value As String)									
           Me.SetString(value, TableUtils.ImageColumn)			
	End Set
   End Property

   Public ReadOnly Property ImageSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.ImageColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   Public ReadOnly Property ImageDefault() As String
       Get
           Return TableUtils.ImageColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's AvaliableToStart field, without having to call GetValue.
   ''' </summary>
   Public Property AvaliableToStart() As Date
       Get
           Return Me.GetValue(TableUtils.AvaliableToStartColumn).ToDateTime()
       End Get
	Set(ByVal value As Date)									
           ' The Date property setter wraps the value directly. Text input for this column is
           ' handled only by the String overload of SetAvaliableToStartFieldValue.
           Me.SetValue(New ColumnValue(value), TableUtils.AvaliableToStartColumn)			
	End Set
   End Property

   ''' <summary>
   ''' A Date cannot hold a null, so check this before relying on AvaliableToStart.
   ''' </summary>
   Public ReadOnly Property AvaliableToStartSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.AvaliableToStartColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   ''' <summary>
   ''' Returned as text, even though the column is read as a Date.
   ''' </summary>
   Public ReadOnly Property AvaliableToStartDefault() As String
       Get
           Return TableUtils.AvaliableToStartColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's JobOpeningID field, without having to call GetValue.
   ''' </summary>
   Public Property JobOpeningID() As Integer
       Get
           Return Me.GetValue(TableUtils.JobOpeningIDColumn).ToInt32()
       End Get
	Set(ByVal value As Integer)									
           Me.SetValue(New ColumnValue(value), TableUtils.JobOpeningIDColumn)			
	End Set
   End Property

   ''' <summary>
   ''' Check this before trusting JobOpeningID, since an Integer cannot show an unset value.
   ''' </summary>
   Public ReadOnly Property JobOpeningIDSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.JobOpeningIDColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   ''' <summary>
   ''' Returned as text, even though the column is read as an Integer.
   ''' </summary>
   Public ReadOnly Property JobOpeningIDDefault() As String
       Get
           Return TableUtils.JobOpeningIDColumn.DefaultValue
       End Get
   End Property

   ''' <summary>
   ''' This is a convenience property that provides direct access to the value of the record's Photo field, without having to call GetValue.
   ''' </summary>
   Public Property Photo() As Byte()
       Get
           ' Each access reads the column again and converts it to bytes.
           Return Me.GetValue(TableUtils.PhotoColumn).ToBinary()
       End Get
	Set(ByVal value As Byte())									
           ' The array is wrapped in a ColumnValue as given.
           Me.SetValue(New ColumnValue(value), TableUtils.PhotoColumn)			
	End Set
   End Property

   ''' <summary>
   ''' True only when the column holds a non-null value.
   ''' </summary>
   Public ReadOnly Property PhotoSpecified() As Boolean
       Get
           Dim val as ColumnValue = GetValue(TableUtils.PhotoColumn)
           If val Is Nothing OrElse val.IsNull Then return False
           Return True
       End Get
   End Property

   ''' <summary>
   ''' Returned as text, even though the column is read as a byte array.
   ''' </summary>
   Public ReadOnly Property PhotoDefault() As String
       Get
           Return TableUtils.PhotoColumn.DefaultValue
       End Get
   End Property

#End Region

End Class
