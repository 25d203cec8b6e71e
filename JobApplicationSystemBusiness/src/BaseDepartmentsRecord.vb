#Region "Imports statements"

Option Strict On
Imports System
Imports BaseClasses
Imports BaseClasses.Data

Imports JobApplicationSystem.Data

#End Region

''' <summary>
''' The generated superclass for the <see cref="DepartmentsRecord"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="DepartmentsTable"></see> class.
''' </remarks>
''' <seealso cref="DepartmentsTable"></seealso>
''' <seealso cref="DepartmentsRecord"></seealso>

<Serializable()> _
Public class BaseDepartmentsRecord
	Inherits PrimaryKeyRecord   
		''' <summary>
		''' One shared table instance serves every record. All accessors below read and write
		''' through its column objects.
		''' </summary>
		Public Shared ReadOnly TableUtils As DepartmentsTable = DepartmentsTable.Instance
		
		Protected Sub New()
		    ' Binds the new record to the Departments table through TableUtils.
		    MyBase.New(TableUtils)
		End Sub
		
		Protected Sub New(ByVal record As PrimaryKeyRecord)
		    ' Builds from an existing primary-key record, bound to the same Departments table.
		    MyBase.New(record, TableUtils)
		End Sub
		
		#Region "Section for the DepartmentsRecord_InsertingRecord Event (See the Help file for details)"
		
		''' <summary>
		''' Raised by the base class before an insert. Validate_Inserting runs first and any
		''' exception it throws leaves this handler. CType yields Nothing for a Nothing sender and
		''' throws InvalidCastException for a sender that is not a DepartmentsRecord.
		''' </summary>
		Public Overridable Sub DepartmentsRecord_InsertingRecord(sender As object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
			Dim thisRecord As DepartmentsRecord = CType(sender, DepartmentsRecord)
		    Validate_Inserting()
			
			If Not (thisRecord Is Nothing) AndAlso thisRecord.IsReadOnly Then
			End If
		    
		End Sub
		#End Region  
		
		#Region "Section for the DepartmentsRecord_UpdatingRecord Event (See the Help file for details)"
		
		''' <summary>
		''' Raised by the base class before an update. Validate_Updating runs first and any
		''' exception it throws leaves this handler. The sender cast behaves as in the inserting
		''' handler.
		''' </summary>
		Public Overridable Sub DepartmentsRecord_UpdatingRecord(sender As object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
			Dim thisRecord As DepartmentsRecord = CType(sender, DepartmentsRecord)
		    Validate_Updating()
	
			If Not (thisRecord Is Nothing) AndAlso thisRecord.IsReadOnly Then
			End If
		    
		End Sub
		#End Region  
		
		#Region "Section for the DepartmentsRecord_ReadRecord Event (See the Help file for details)"
		
		Public Overridable Sub DepartmentsRecord_ReadRecord(sender As object, e As System.EventArgs) Handles MyBase.ReadRecord
			Dim thisRecord As DepartmentsRecord = CType(sender, DepartmentsRecord)
			
			If Not (thisRecord Is Nothing) AndAlso thisRecord.IsReadOnly Then
			End If
		End Sub
		#End Region
					
		#Region "Validate Method"	
		''' <summary>
		''' Overridable so a subclass can add insert rules. With no criteria message nothing is
		''' thrown and the insert goes ahead.
		''' </summary>
		Public Overridable Sub Validate_Inserting()
			Dim errMsgs As String = ""
			Dim criteriaMsg As String = ""
			Dim fieldsToSkip As String = "" 
			' A criteria message equal to "true" in any letter case counts as passing. Any other
			' non-empty text is kept as an error line followed by vbCrLf.
			If (Not (criteriaMsg = "")) AndAlso (Not (criteriaMsg).ToLower() = "true") Then errMsgs = errMsgs & criteriaMsg & vbCrLf
			
			
			If Not (errMsgs = "") Then 
				' All collected messages go into one Exception. For example, messages "A" and "B"
				' give "A" & vbCrLf & "B" & vbCrLf.
				Throw New Exception(errMsgs)
			End If 
		End Sub
		
		''' <summary>
		''' Overridable so a subclass can add update rules. It follows the same pass and throw rules
		''' as Validate_Inserting.
		''' </summary>
		Public Overridable Sub Validate_Updating()
			Dim errMsgs As String = ""
			Dim criteriaMsg As String = ""  
			Dim fieldsToSkip As String = "" 
			If (Not (criteriaMsg = "")) AndAlso (Not (criteriaMsg).ToLower() = "true") Then errMsgs = errMsgs & criteriaMsg & vbCrLf
			
			If Not (errMsgs = "") Then 
				Throw New Exception(errMsgs)
			End If 
		End Sub
		
		#End Region
		
		''' <summary>
		''' Each call builds its own evaluator, so no evaluator state is shared between calls or
		''' records.
		''' </summary>
		Public Overridable Function EvaluateFormula(formula as String, Optional dataSourceForEvaluate as BaseClasses.Data.BaseRecord = Nothing, Optional format as String = Nothing) As String
			
			Dim fe As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
			' The data source is whatever the caller passes, or this record when the argument is
			' omitted.
			fe.DataSource = If(dataSourceForEvaluate, Me)
			Dim result As Object = fe.Evaluate(formula)
			' A Nothing result becomes an empty string, so callers always receive a String.
			If result Is Nothing Then Return ""

			return BaseFormulaUtilsGEN.Format(result, format)
		End Function
		
		#Region "Convenience methods to get/set values of fields"
		''' <summary>
		''' This is a convenience method that provides direct access to the value of the record's ID0 field.
		''' Use <see cref="ID0Column">ID0Column</see> column object to access
		'''  all the properties of this field such as the default value, data type, etc.
		''' </summary>
		''' <returns>
		''' returns <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see> object.
		''' In addition to standard properties such as
		''' <see cref="T:BaseClasses.Data.ColumnValue.IsNull">IsNull</see>, etc, 
		''' see the methods on 
		''' <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see>
		''' for retrieving the column value as a particular datatype.
		''' </returns>
		Public Function GetID0Value() As BaseClasses.Data.ColumnValue
			return Me.GetValue(TableUtils.ID0Column)
		End Function
		
		Public Function GetID0FieldValue() As Int32
			return Me.GetValue(TableUtils.ID0Column).ToInt32()
		End Function
		
		''' <summary>
		''' This is a convenience method that provides direct access to the value of the record's Name field.
		''' Use <see cref="NameColumn">NameColumn</see> column object to access
		'''  all the properties of this field such as the default value, data type, etc.
		''' </summary>
		''' <returns>
		''' returns <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see> object.
		''' In addition to standard properties such as
		''' <see cref="T:BaseClasses.Data.ColumnValue.IsNull">IsNull</see>, etc, 
		''' see the methods on 
		''' <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see>
		''' for retrieving the column value as a particular datatype.
		''' </returns>
		Public Function GetNameValue() As BaseClasses.Data.ColumnValue
			return Me.GetValue(TableUtils.NameColumn)
		End Function
		
		Public Function GetNameFieldValue() As String
			return Me.GetValue(TableUtils.NameColumn).ToString()
		End Function
		
		Public Sub SetNameFieldValue(Byval val As BaseClasses.Data.ColumnValue)
			Me.SetValue(val, TableUtils.NameColumn)
		End Sub		
		
		Public Sub SetNameFieldValue(Byval val As String)
			' The Name property setter goes through SetString instead. This overload wraps the
			' string in a ColumnValue first.
			Dim newVal As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
			Me.SetValue(newVal, TableUtils.NameColumn)
		End Sub		
		''' <summary>
		''' This is a convenience method that provides direct access to the value of the record's Image field.
		''' Use <see cref="ImageColumn">ImageColumn</see> column object to access
		'''  all the properties of this field such as the default value, data type, etc.
		''' </summary>
		''' <returns>
		''' returns <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see> object.
		''' In addition to standard properties such as
		''' <see cref="T:BaseClasses.Data.ColumnValue.IsNull">IsNull</see>, etc, 
		''' see the methods on 
		''' <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see>
		''' for retrieving the column value as a particular datatype.
		''' </returns>
		Public Function GetImageValue() As BaseClasses.Data.ColumnValue
			return Me.GetValue(TableUtils.ImageColumn)
		End Function
		
		Public Function GetImageFieldValue() As String
			return Me.GetValue(TableUtils.ImageColumn).ToString()
		End Function
		
		Public Sub SetImageFieldValue(Byval val As BaseClasses.Data.ColumnValue)
			Me.SetValue(val, TableUtils.ImageColumn)
		End Sub		
		
		Public Sub SetImageFieldValue(Byval val As String)
			Dim newVal As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
			Me.SetValue(newVal, TableUtils.ImageColumn)
		End Sub		
		''' <summary>
		''' This is a convenience method that provides direct access to the value of the record's Photo field.
		''' Use <see cref="PhotoColumn">PhotoColumn</see> column object to access
		'''  all the properties of this field such as the default value, data type, etc.
		''' </summary>
		''' <returns>
		''' returns <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see> object.
		''' In addition to standard properties such as
		''' <see cref="T:BaseClasses.Data.ColumnValue.IsNull">IsNull</see>, etc, 
		''' see the methods on 
		''' <see cref="T:BaseClasses.Data.ColumnValue">ColumnValue</see>
		''' for retrieving the column value as a particular datatype.
		''' </returns>
		Public Function GetPhotoValue() As BaseClasses.Data.ColumnValue
			return Me.GetValue(TableUtils.PhotoColumn)
		End Function
		
		Public Function GetPhotoFieldValue() As Byte()
			return Me.GetValue(TableUtils.PhotoColumn).ToBinary()
		End Function
		
		Public Sub SetPhotoFieldValue(Byval val As BaseClasses.Data.ColumnValue)
			Me.SetValue(val, TableUtils.PhotoColumn)
		End Sub		
		
		Public Sub SetPhotoFieldValue(Byval val As String)
			' The string goes through SetString, not through a ColumnValue wrapper as in the other
			' overloads.
			MyBase.SetString(val, TableUtils.PhotoColumn)
		End Sub
		
		Public Sub SetPhotoFieldValue(Byval val() As Byte)
			Dim newVal As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(val)
			Me.SetValue(newVal, TableUtils.PhotoColumn)
		End Sub		
		
		Public Property ID0() As Int32
		    Get
		        Return GetValue(TableUtils.ID0Column).ToInt32()
		    End Get
		    Set 
				Dim newVal As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(value)
		        SetValue(newVal, TableUtils.ID0Column)
		    End Set
		End Property
		''' <summary>
		''' Returns False only when the value is missing or null. Any other value returns True.
		''' </summary>
		Public ReadOnly Property ID0Specified() As Boolean
		    Get
		        Dim val As BaseClasses.Data.ColumnValue = GetValue(TableUtils.ID0Column)
				
		        If val Is Nothing OrElse val.IsNull Then
		            Return False
		        End If
		        Return True
		    End Get
		End Property

		''' <summary>
		''' The default is returned as a String, even though ID0 is read as Int32.
		''' </summary>
		Public ReadOnly Property ID0Default() As String
		    Get
		        Return TableUtils.ID0Column.DefaultValue
		    End Get
		End Property

		
		Public Property Name() As String
		    Get
		        Return GetValue(TableUtils.NameColumn).ToString()
		    End Get
		    Set 
				MyBase.SetString(value, TableUtils.NameColumn)
		    End Set
		End Property
		''' <summary>
		''' Returns False only when the value is missing or null.
		''' </summary>
		Public ReadOnly Property NameSpecified() As Boolean
		    Get
		        Dim val As BaseClasses.Data.ColumnValue = GetValue(TableUtils.NameColumn)
				
		        If val Is Nothing OrElse val.IsNull Then
		            Return False
		        End If
		        Return True
		    End Get
		End Property

		Public ReadOnly Property NameDefault() As String
		    Get
		        Return TableUtils.NameColumn.DefaultValue
		    End Get
		End Property

		
		Public Property Image() As String
		    Get
		        Return GetValue(TableUtils.ImageColumn).ToString()
		    End Get
		    Set 
				MyBase.SetString(value, TableUtils.ImageColumn)
		    End Set
		End Property
		''' <summary>
		''' Returns False only when the value is missing or null.
		''' </summary>
		Public ReadOnly Property ImageSpecified() As Boolean
		    Get
		        Dim val As BaseClasses.Data.ColumnValue = GetValue(TableUtils.ImageColumn)
				
		        If val Is Nothing OrElse val.IsNull Then
		            Return False
		        End If
		        Return True
		    End Get
		End Property

		Public ReadOnly Property ImageDefault() As String
		    Get
		        Return TableUtils.ImageColumn.DefaultValue
		    End Get
		End Property

		
		Public Property Photo() As Byte()
		    Get
		        Return GetValue(TableUtils.PhotoColumn).ToBinary()
		    End Get
		    Set 
				' The byte array is wrapped in a ColumnValue before it is stored, matching
				' SetPhotoFieldValue(Byte()).
				Dim newVal As BaseClasses.Data.ColumnValue = New BaseClasses.Data.ColumnValue(value)
		        SetValue(newVal, TableUtils.PhotoColumn)
		    End Set
		End Property
		''' <summary>
		''' Returns False only when the value is missing or null.
		''' </summary>
		Public ReadOnly Property PhotoSpecified() As Boolean
		    Get
		        Dim val As BaseClasses.Data.ColumnValue = GetValue(TableUtils.PhotoColumn)
				
		        If val Is Nothing OrElse val.IsNull Then
		            Return False
		        End If
		        Return True
		    End Get
		End Property

		''' <summary>
		''' The default is returned as a String, even though Photo is read as a byte array.
		''' </summary>
		Public ReadOnly Property PhotoDefault() As String
		    Get
		        Return TableUtils.PhotoColumn.DefaultValue
		    End Get
		End Property

		#End Region

End Class
