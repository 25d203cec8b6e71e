' Binds a record type to the positions table and gives typed access to its ID0, Title0, Image and
' Photo columns on top of the base primary-key record. The shared TableUtils instance supplies
' both the table passed to the base constructors and every column descriptor the accessors use.
' All reads and writes therefore go through the base GetValue, SetValue and SetString calls
' against those columns. Insert and update events raised by the base class reach overridable
' handlers that run the matching validation method. Formula evaluation reads field values from
' this record unless another record is passed in.
Imports BaseClasses.Data

Imports JobApplicationSystem.Data

''' <summary>
''' The generated superclass for the <see cref="PositionsRecord"></see> object.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="PositionsTable"></see> class.
''' </remarks>
''' <seealso cref="PositionsTable"></seealso>
''' <seealso cref="PositionsRecord"></seealso>

<Serializable()> _
Public Class BasePositionsRecord 
        Inherits PrimaryKeyRecord
	
    ''' <summary>
    ''' Shared across all instances and set once when the type is first used, so every record and
    ''' accessor refers to the same table descriptor.
    ''' </summary>
    Public Shared ReadOnly TableUtils As PositionsTable = PositionsTable.Instance

	#Region "Initialization"

    ''' <summary>
    ''' Protected, so instances come from the table class or from subclasses. Passing TableUtils
    ''' ties the new record to the positions table's column set.
    ''' </summary>
    Protected Sub New()
        MyBase.New(TableUtils)
    End Sub
	
    ''' <summary>
    ''' Builds this record from an existing primary-key record, again against the positions table.
    ''' </summary>
    Protected Sub New(ByVal [record] As PrimaryKeyRecord)
        MyBase.New([record], TableUtils)
    End Sub
	#End Region
    ''' <summary>
    ''' Wired through Handles to the base InsertingRecord event. CType throws InvalidCastException
    ''' if the sender is some other type, while a Nothing sender passes through as Nothing and is
    ''' caught by the null check. Validation runs before the read-only test, so an exception from
    ''' Validate_Inserting propagates out of this handler even for a read-only record.
    ''' </summary>
    Public Overridable Sub PositionsRecord_InsertingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.InsertingRecord
        Dim [thisRecord] As PositionsRecord = CType(sender, PositionsRecord)
        Validate_Inserting()
        If [thisRecord] IsNot Nothing AndAlso [thisRecord].IsReadOnly Then
            Return
        End If
    End Sub


    ''' <summary>
    ''' Same pattern as the inserting handler, but it handles the base UpdatingRecord event and
    ''' calls Validate_Updating.
    ''' </summary>
    Public Overridable Sub PositionsRecord_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.UpdatingRecord
        Dim [thisRecord] As PositionsRecord = CType(sender, PositionsRecord)
        Validate_Updating()
        If [thisRecord] IsNot Nothing AndAlso [thisRecord].IsReadOnly Then
            Return
        End If
    End Sub


    ''' <summary>
    ''' Handles the base ReadRecord event. Only the cast and the read-only test run here; no
    ''' validation is called.
    ''' </summary>
    Public Overridable Sub PositionsRecord_ReadRecord(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReadRecord
        Dim [thisRecord] As PositionsRecord = CType(sender, PositionsRecord)
        If [thisRecord] IsNot Nothing AndAlso [thisRecord].IsReadOnly Then
            Return
        End If
    End Sub
	
    ''' <summary>
    ''' Overridable hook. An error text of "true", in any letter case, counts as passing. Any other
    ''' non-empty text is appended followed by vbNewLine, and the accumulated text is thrown as one
    ''' System.Exception that propagates out of the inserting handler.
    ''' </summary>
    Public Overridable Sub Validate_Inserting()
        Dim errorMessages As String = ""
        Dim validationError As String
        Dim validationSummary As String

        validationError = ""
        validationSummary = ""
        If validationError <> "" AndAlso validationError.ToLower <> "true" Then
            errorMessages = errorMessages & validationError & vbNewLine
        End If


        If errorMessages <> "" Then
            Throw New System.Exception(errorMessages)
        End If
    End Sub
	
    ''' <summary>
    ''' Keeps the same rules as Validate_Inserting and is called from the updating handler.
    ''' </summary>
    Public Overridable Sub Validate_Updating()
        Dim errorMessages As String = ""
        Dim validationError As String
        Dim validationSummary As String

        validationError = ""
        validationSummary = ""
        If validationError <> "" AndAlso validationError.ToLower <> "true" Then
            errorMessages = errorMessages & validationError & vbNewLine
        End If


        If errorMessages <> "" Then
            Throw New System.Exception(errorMessages)
        End If
    End Sub
	
    ''' <summary>
    ''' A new evaluator is created for each call. With no data source passed, it gets this record
    ''' as its record.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                          Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, _
                                                          Optional ByVal format As String = Nothing) As String
        Dim evaluator As New BaseFormulaEvaluator(Nothing)
        evaluator.DataSource = If(dataSourceForEvaluate, Me)
        Dim result As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string rather than being passed to the formatter.
        ' Otherwise the format string, which may itself be Nothing, is handed to
        ' BaseFormulaUtilsGEN.Format together with the result.
        If result Is Nothing Then
            Return ""
        Else
            Return BaseFormulaUtilsGEN.Format(result, format)
        End If
    End Function

#Region "Convenience methods to get/set values of fields"
#Region "include=ID0, type=various"
    ''' <summary>
    ''' Returns the raw ColumnValue so callers can test for null themselves, unlike the typed
    ''' getters, which convert directly.
    ''' </summary>
    Public Function GetID0Value() As ColumnValue
        Return MyBase.GetValue(TableUtils.ID0Column)
    End Function

    Public Function GetID0FieldValue() As Integer
        Return MyBase.GetValue(TableUtils.ID0Column).ToInt32()
    End Function

    ''' <summary>
    ''' The getter converts through ToInt32. The setter wraps the integer in a new ColumnValue and
    ''' stores it with SetValue.
    ''' </summary>
    Public Property ID0() As Integer
        Get
            Return MyBase.GetValue(TableUtils.ID0Column).ToInt32()
        End Get
        Set(ByVal value As Integer)
            Dim val As ColumnValue = New ColumnValue(value)
            MyBase.SetValue(val, TableUtils.ID0Column)
        End Set
    End Property


    ''' <summary>
    ''' False when the base returns Nothing or a ColumnValue flagged as null, otherwise True. Check
    ''' it before the typed getters when the column may be empty.
    ''' </summary>
    Public ReadOnly Property ID0Specified() As Boolean
        Get
            Dim val As ColumnValue = MyBase.GetValue(TableUtils.ID0Column)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property


    ''' <summary>
    ''' The column default as declared on the table descriptor, returned as a string.
    ''' </summary>
    Public ReadOnly Property ID0Default() As String
        Get
            Return TableUtils.ID0Column.DefaultValue
        End Get
    End Property

#End Region
#Region "include=Title0, type=various"
    Public Function GetTitle0Value() As ColumnValue
        Return MyBase.GetValue(TableUtils.Title0Column)
    End Function

    Public Function GetTitle0FieldValue() As String
        Return MyBase.GetValue(TableUtils.Title0Column).ToString()
    End Function

    ''' <summary>
    ''' There are two setter paths here: this overload stores the given ColumnValue as is, and the
    ''' String overload wraps the text in a new ColumnValue. The Title0 property setter goes through
    ''' SetString instead.
    ''' </summary>
    Public Sub SetTitle0FieldValue(ByVal val As ColumnValue)
        MyBase.SetValue(val, TableUtils.Title0Column)
    End Sub

    Public Sub SetTitle0FieldValue(ByVal val As String)
        Dim colVal As ColumnValue = New ColumnValue(val)
        MyBase.SetValue(colVal, TableUtils.Title0Column)
    End Sub

    ''' <summary>
    ''' Reads convert the stored value with ToString.
    ''' </summary>
    Public Property Title0() As String
        Get
            Return MyBase.GetValue(TableUtils.Title0Column).ToString()
        End Get
        Set(ByVal value As String)
            MyBase.SetString(value, TableUtils.Title0Column)
        End Set
    End Property


    Public ReadOnly Property Title0Specified() As Boolean
        Get
            Dim val As ColumnValue = MyBase.GetValue(TableUtils.Title0Column)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property


    Public ReadOnly Property Title0Default() As String
        Get
            Return TableUtils.Title0Column.DefaultValue
        End Get
    End Property

#End Region
#Region "include=Image, type=various"
    ''' <summary>
    ''' Image repeats the Title0 pattern: raw and string getters, ColumnValue and String setters,
    ''' and a property whose setter uses SetString.
    ''' </summary>
    Public Function GetImageValue() As ColumnValue
        Return MyBase.GetValue(TableUtils.ImageColumn)
    End Function

    Public Function GetImageFieldValue() As String
        Return MyBase.GetValue(TableUtils.ImageColumn).ToString()
    End Function

    Public Sub SetImageFieldValue(ByVal val As ColumnValue)
        MyBase.SetValue(val, TableUtils.ImageColumn)
    End Sub

    Public Sub SetImageFieldValue(ByVal val As String)
        Dim colVal As ColumnValue = New ColumnValue(val)
        MyBase.SetValue(colVal, TableUtils.ImageColumn)
    End Sub

    Public Property Image() As String
        Get
            Return MyBase.GetValue(TableUtils.ImageColumn).ToString()
        End Get
        Set(ByVal value As String)
            MyBase.SetString(value, TableUtils.ImageColumn)
        End Set
    End Property


    Public ReadOnly Property ImageSpecified() As Boolean
        Get
            Dim val As ColumnValue = MyBase.GetValue(TableUtils.ImageColumn)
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

#End Region
#Region "include=Photo, type=various"
    Public Function GetPhotoValue() As ColumnValue
        Return MyBase.GetValue(TableUtils.PhotoColumn)
    End Function

    ''' <summary>
    ''' Converted with ToBinary, so callers get a byte array.
    ''' </summary>
    Public Function GetPhotoFieldValue() As Byte()
        Return MyBase.GetValue(TableUtils.PhotoColumn).ToBinary()
    End Function

    Public Sub SetPhotoFieldValue(ByVal val As ColumnValue)
        MyBase.SetValue(val, TableUtils.PhotoColumn)
    End Sub

    ''' <summary>
    ''' Text input goes through SetString. The byte-array overload and the Photo property setter
    ''' instead wrap the bytes in a new ColumnValue.
    ''' </summary>
    Public Sub SetPhotoFieldValue(ByVal val As String)
        MyBase.SetString(val, TableUtils.PhotoColumn)
    End Sub

    Public Sub SetPhotoFieldValue(ByVal val As Byte())
        Dim colVal As ColumnValue = New ColumnValue(val)
        MyBase.SetValue(colVal, TableUtils.PhotoColumn)
    End Sub


    Public Property Photo() As Byte()
        Get
            Return MyBase.GetValue(TableUtils.PhotoColumn).ToBinary()
        End Get
        Set(ByVal value As Byte())
            Dim val As ColumnValue = New ColumnValue(value)
            MyBase.SetValue(val, TableUtils.PhotoColumn)
        End Set
    End Property


    ''' <summary>
    ''' Same null test as the other Specified properties, applied to the photo column.
    ''' </summary>
    Public ReadOnly Property PhotoSpecified() As Boolean
        Get
            Dim val As ColumnValue = MyBase.GetValue(TableUtils.PhotoColumn)
            If val Is Nothing OrElse val.IsNull Then
                Return False
            End If
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Returned as a string even though the column holds binary data.
    ''' </summary>
    Public ReadOnly Property PhotoDefault() As String
        Get
            Return TableUtils.PhotoColumn.DefaultValue
        End Get
    End Property

#End Region

#End Region

End Class
