' Stand-in for the runtime library BaseClasses, which is not to be had: the column classes of a table
' definition, the column list, and the typed value of one column.
Imports System.Globalization

Namespace BaseClasses.Data

    ''' <summary>One column of a table definition, as the definition XML describes it.</summary>
    Public Class BaseColumn

        Public Enum ColumnTypes
            [String]
            Number
            [Integer]
            AutoIncrement
            [Date]
            Binary
            [Boolean]
            Currency
        End Enum

        Friend Const DateStorageFormat As String = "yyyy-MM-dd HH:mm:ss"

        Private _codeName As String

        Public Property Name As String
        Public Property InternalName As String
        Public Property UniqueName As String
        Public Property UIName As String
        Public Property DefaultValue As String = ""
        Public Property IsFullTextSearchable As Boolean
        Public Property IsValuesReadOnly As Boolean
        Public Property IsApplyDisplayAs As Boolean
        Public Property TableDefinition As TableDefinition
        Public Property ColumnType As ColumnTypes
        Friend Property DbType As String = ""
        Friend Property IsPrimaryKey As Boolean
        Friend Property IsIdentity As Boolean
        Friend Property IsRequired As Boolean
        Friend Property ForeignKey As ForeignKey

        Public Property CodeName As String
            Get
                If String.IsNullOrEmpty(_codeName) Then Return Name
                Return _codeName
            End Get
            Set(ByVal value As String)
                _codeName = value
            End Set
        End Property

        ''' <summary>Formats a raw (stored or default) value as display text for this column type.</summary>
        Public Function Format(ByVal rawValue As String) As String
            If String.IsNullOrEmpty(rawValue) Then Return ""
            Return FormatValue(ParseText(rawValue))
        End Function

        ''' <summary>Display text of a typed value.</summary>
        Friend Overridable Function FormatValue(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Typed value of text a user typed (Nothing for empty text).</summary>
        Friend Overridable Function ParseText(ByVal text As String) As Object
            If text Is Nothing OrElse text = "" Then Return Nothing
            Return text
        End Function

        ''' <summary>Typed value of a value read from the database.</summary>
        Friend Overridable Function FromDb(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Parameter value to store in the database.</summary>
        Friend Overridable Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            Return value
        End Function
    End Class

    Public Class NumberColumn
        Inherits BaseColumn

        Private ReadOnly Property IsWholeNumber As Boolean
            Get
                Return Me.DbType.ToLowerInvariant().Contains("int")
            End Get
        End Property

        Friend Overrides Function ParseText(ByVal text As String) As Object
            If text Is Nothing OrElse text.Trim() = "" Then Return Nothing
            Dim d As Decimal = Decimal.Parse(text.Trim(), NumberStyles.Any, CultureInfo.CurrentCulture)
            If IsWholeNumber Then Return Convert.ToInt32(d)
            Return Convert.ToDouble(d)
        End Function

        Friend Overrides Function FromDb(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If TypeOf value Is String Then
                If CStr(value) = "" Then Return Nothing
                value = Double.Parse(CStr(value), CultureInfo.InvariantCulture)
            End If
            If IsWholeNumber Then Return Convert.ToInt32(value)
            Return Convert.ToDouble(value)
        End Function

        Friend Overrides Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If IsWholeNumber Then Return Convert.ToInt64(value)
            Return Convert.ToDouble(value)
        End Function
    End Class

    Public Class StringColumn
        Inherits BaseColumn

        ''' <summary>True when the column holds Boolean values as text.</summary>
        Public Function IsColumnValueTypeBoolean() As Boolean
            Return Me.DbType.ToLowerInvariant() = "bit" OrElse Me.ColumnType = ColumnTypes.[Boolean]
        End Function
    End Class

    Public Class EmailColumn
        Inherits StringColumn
    End Class

    Public Class PasswordColumn
        Inherits StringColumn
    End Class

    Public Class UsaStateColumn
        Inherits StringColumn
    End Class

    Public Class UsaZipCodeColumn
        Inherits StringColumn
    End Class

    Public Class ClobColumn
        Inherits StringColumn
    End Class

    Public Class DateColumn
        Inherits BaseColumn

        Friend Overrides Function ParseText(ByVal text As String) As Object
            If text Is Nothing OrElse text.Trim() = "" Then Return Nothing
            Dim d As DateTime
            If DateTime.TryParseExact(text.Trim(), DateStorageFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            ' Text that is no date is refused with the library's own message.
            If Not DateTime.TryParse(text.Trim(), CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Throw New FormatException(BaseClasses.Resources.AppResources.GetResourceValue("Err:ValidDate"))
            Return d
        End Function

        Friend Overrides Function FormatValue(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Dim d As DateTime = Convert.ToDateTime(value)
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("d", CultureInfo.CurrentCulture)
            Return d.ToString("g", CultureInfo.CurrentCulture)
        End Function

        Friend Overrides Function FromDb(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If TypeOf value Is DateTime Then Return value
            Dim s As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            If s = "" Then Return Nothing
            Dim d As DateTime
            If DateTime.TryParseExact(s, DateStorageFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return DateTime.Parse(s, CultureInfo.InvariantCulture)
        End Function

        Friend Overrides Function ToDb(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            Return Convert.ToDateTime(value).ToString(DateStorageFormat, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class ImageColumn
        Inherits BaseColumn

        Friend Overrides Function ParseText(ByVal text As String) As Object
            If text Is Nothing OrElse text = "" Then Return Nothing
            Return System.Text.Encoding.UTF8.GetBytes(text)
        End Function

        Friend Overrides Function FormatValue(ByVal value As Object) As String
            Return ""
        End Function

        Friend Overrides Function FromDb(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If TypeOf value Is Byte() Then Return value
            Return System.Text.Encoding.UTF8.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>The columns of a table definition (or a selection of them), in order.</summary>
    <Serializable()> _
    Public Class ColumnList
        Implements IEnumerable

        Private ReadOnly _items As New List(Of BaseColumn)

        Public Sub New()
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As BaseColumn
            Get
                Return _items(index)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Sub Add(ByVal col As BaseColumn, Optional ByVal allowDuplicate As Boolean = False)
            If col Is Nothing Then Return
            If Not allowDuplicate AndAlso _items.Contains(col) Then Return
            _items.Add(col)
        End Sub

        Public Sub AddRange(ByVal cols As ICollection)
            For Each col As BaseColumn In cols
                Add(col)
            Next
        End Sub

        Public Sub AddRange(ByVal cols As ColumnList)
            For Each col As BaseColumn In cols
                Add(col)
            Next
        End Sub

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public Function Contains(ByVal col As BaseColumn) As Boolean
            Return _items.Contains(col)
        End Function

        Public Function GetByNumber(ByVal index As Integer) As BaseColumn
            If index < 0 OrElse index >= _items.Count Then Return Nothing
            Return _items(index)
        End Function

        ''' <summary>The column of that internal name, else of that name (the quick selectors ask by IndexField and DFKA).</summary>
        Public Function GetByInternalName(ByVal name As String) As BaseColumn
            Return If(_items.Find(Function(c) String.Equals(c.InternalName, name, StringComparison.OrdinalIgnoreCase)), GetByAnyName(name))
        End Function

        Public Function GetByUniqueName(ByVal name As String) As BaseColumn
            Return _items.Find(Function(c) String.Equals(c.UniqueName, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Finds a column by its code name, database name, unique name or internal name.</summary>
        Public Function GetByAnyName(ByVal name As String) As BaseColumn
            If name Is Nothing Then Return Nothing
            For Each c As BaseColumn In _items
                If String.Equals(c.CodeName, name, StringComparison.OrdinalIgnoreCase) OrElse _
                   String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) OrElse _
                   String.Equals(c.UniqueName, name, StringComparison.OrdinalIgnoreCase) OrElse _
                   String.Equals(c.InternalName, name, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        Public Function HasPrimaryKey() As Boolean
            Return _items.Exists(Function(c) c.IsPrimaryKey)
        End Function

        Friend Function ToArray() As BaseColumn()
            Return _items.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>The value of one column of a record; Nothing inside means NULL.</summary>
    <Serializable()> _
    Public Class ColumnValue
        Private ReadOnly _value As Object

        Public Sub New(ByVal value As String)
            _value = value
        End Sub
        Public Sub New(ByVal value As Integer)
            _value = value
        End Sub
        Public Sub New(ByVal value As Long)
            _value = value
        End Sub
        Public Sub New(ByVal value As Double)
            _value = value
        End Sub
        Public Sub New(ByVal value As Decimal)
            _value = value
        End Sub
        Public Sub New(ByVal value As DateTime)
            _value = value
        End Sub
        Public Sub New(ByVal value As Byte())
            _value = value
        End Sub
        Friend Sub New(ByVal value As Object, ByVal typed As Boolean)
            _value = value
        End Sub

        Friend ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property IsNull() As Boolean
            Get
                Return _value Is Nothing OrElse TypeOf _value Is DBNull
            End Get
        End Property

        Public Function ToInt32() As Integer
            If IsNull Then Return 0
            Return Convert.ToInt32(_value, CultureInfo.CurrentCulture)
        End Function

        Public Function ToDouble() As Double
            If IsNull Then Return 0
            Return Convert.ToDouble(_value, CultureInfo.CurrentCulture)
        End Function

        Public Function ToDateTime() As DateTime
            If IsNull Then Return DateTime.MinValue
            If TypeOf _value Is String Then Return DateTime.Parse(CStr(_value), CultureInfo.CurrentCulture)
            Return Convert.ToDateTime(_value)
        End Function

        Public Function ToBinary() As Byte()
            If IsNull Then Return Nothing
            If TypeOf _value Is Byte() Then Return CType(_value, Byte())
            Return System.Text.Encoding.UTF8.GetBytes(Me.ToString())
        End Function

        Public Overrides Function ToString() As String
            If IsNull Then Return ""
            Return Convert.ToString(_value, CultureInfo.CurrentCulture)
        End Function
    End Class

End Namespace
