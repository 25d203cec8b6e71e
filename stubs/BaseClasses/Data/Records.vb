' Stand-in for the runtime library BaseClasses, which is not to be had: records (typed values, parse and
' format by column type, the specified and changed state, save and delete through the table's adapter).
Imports System.ComponentModel

Namespace BaseClasses.Data

    ''' <summary>Holds the formula delegate the pages hand to their data sources.</summary>
    Public Class DataSource
        Public Delegate Function EvaluateFormulaDelegate(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    End Class

    ''' <summary>Formats any value with a .NET format string.</summary>
    Public Class UniversalField
        Public Shared Function Format(ByVal value As Object, ByVal formatString As String) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If Not String.IsNullOrEmpty(formatString) AndAlso TypeOf value Is IFormattable Then
                Return CType(value, IFormattable).ToString(formatString, Globalization.CultureInfo.CurrentCulture)
            End If
            Return value.ToString()
        End Function
    End Class

    <Serializable()> _
    Public Class BaseRecord
        Implements IRecord

        ' Values by column internal name; a column that was never read or set has no entry.
        Friend ReadOnly Values As New Dictionary(Of String, Object)
        Friend ReadOnly Changed As New List(Of String)
        Private ReadOnly _table As BaseTable
        Private _isCreated As Boolean
        ' The key the record has in the database (to update and delete it by).
        Friend OriginalKey As KeyValue

        Public Event InsertingRecord As CancelEventHandler
        Public Event UpdatingRecord As CancelEventHandler
        Public Event ReadRecord As EventHandler

        Friend Sub New(ByVal table As BaseTable)
            _table = table
        End Sub

        Public ReadOnly Property TableAccess() As BaseTable
            Get
                Return _table
            End Get
        End Property

        Public Property IsCreated() As Boolean
            Get
                Return _isCreated
            End Get
            Friend Set(ByVal value As Boolean)
                _isCreated = value
            End Set
        End Property

        Public ReadOnly Property IsAnyValueChanged() As Boolean
            Get
                Return Changed.Count > 0
            End Get
        End Property

        Public Property IsReadOnly() As Boolean

        Public Function GetValue(ByVal col As BaseColumn) As ColumnValue
            Dim v As Object = Nothing
            If Not col Is Nothing Then Values.TryGetValue(col.InternalName, v)
            Return New ColumnValue(v, True)
        End Function

        ''' <summary>Stores a value as its column's type (a string value is parsed as typed text).</summary>
        Public Sub SetValue(ByVal value As ColumnValue, ByVal col As BaseColumn)
            Dim v As Object = Nothing
            If Not value Is Nothing AndAlso Not value.IsNull Then
                v = value.Value
                If TypeOf v Is String Then
                    v = col.ParseText(CStr(v))
                ElseIf TypeOf col Is NumberColumn OrElse TypeOf col Is DateColumn Then
                    v = col.FromDb(v)
                End If
            End If
            Store(col, v)
        End Sub

        Friend Sub Store(ByVal col As BaseColumn, ByVal value As Object)
            Values(col.InternalName) = value
            If Not Changed.Contains(col.InternalName) Then Changed.Add(col.InternalName)
        End Sub

        Public Sub SetString(ByVal value As String, ByVal col As BaseColumn)
            Store(col, col.ParseText(value))
        End Sub

        ''' <summary>Parses what a user typed into the column's value.</summary>
        Public Sub Parse(ByVal text As String, ByVal col As BaseColumn)
            Store(col, col.ParseText(text))
        End Sub

        Public Sub Parse(ByVal data As Byte(), ByVal col As BaseColumn)
            If data Is Nothing OrElse data.Length = 0 Then
                Store(col, Nothing)
            Else
                Store(col, data)
            End If
        End Sub

        ''' <summary>The column's value as display text.</summary>
        Public Function Format(ByVal col As BaseColumn) As String
            Dim v As Object = Nothing
            If Not col Is Nothing Then Values.TryGetValue(col.InternalName, v)
            Dim shown As String = ForeignDisplayText(col, v)
            If Not shown Is Nothing Then Return shown
            Return col.FormatValue(v)
        End Function

        ''' <summary>For a foreign key shown as a plain column of its parent table (not a "=" formula), that column of the parent record.</summary>
        Private Shared Function ForeignDisplayText(ByVal col As BaseColumn, ByVal value As Object) As String
            If col Is Nothing OrElse value Is Nothing OrElse col.TableDefinition Is Nothing Then Return Nothing
            Dim fk As ForeignKey = col.TableDefinition.GetPlainDisplayForeignKey(col)
            If fk Is Nothing Then Return Nothing
            Dim display As String = fk.PrimaryKeyDisplayColumns.Trim()
            Dim parent As PrimaryKeyTable = TryCast(BaseTable.CreateInstance(fk.TableClassName), PrimaryKeyTable)
            If parent Is Nothing Then Return Nothing
            For Each parentCol As BaseColumn In parent.TableDefinition.Columns
                If parentCol.Name = display OrElse parentCol.CodeName = display Then
                    Try
                        Return parent.GetRecordData(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), False).Format(parentCol)
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End If
            Next
            Return Nothing
        End Function

        Public Function GetString(ByVal col As BaseColumn) As String Implements IRecord.GetString
            If col Is Nothing Then Return Nothing
            Return GetValue(col).ToString()
        End Function

        ''' <summary>A copy of the record (its values and state).</summary>
        Public Shared Function Copy(Of T As BaseRecord)(ByVal record As T, ByVal deep As Boolean) As T
            If record Is Nothing Then Return Nothing
            Return CType(record.MemberwiseCloneRecord(), T)
        End Function

        ''' <summary>True for the prefixes of URL expressions that name no control: resource text (Txt) and NoUrlEncode.</summary>
        Public Shared Function IsKnownExpressionPrefix(ByVal prefix As String) As Boolean
            If prefix Is Nothing Then Return False
            Dim p As String = prefix.TrimEnd(":"c)
            Return String.Equals(p, "Txt", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(p, "NoUrlEncode", StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Function MemberwiseCloneRecord() As BaseRecord
            Dim result As BaseRecord = CType(Activator.CreateInstance(Me.GetType(), True), BaseRecord)
            For Each pair As KeyValuePair(Of String, Object) In Values
                result.Values(pair.Key) = pair.Value
            Next
            result.Changed.AddRange(Changed)
            result._isCreated = _isCreated
            result.IsReadOnly = IsReadOnly
            Return result
        End Function

        Friend Function OnInserting() As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent InsertingRecord(Me, e)
            Return Not e.Cancel
        End Function

        Friend Function OnUpdating() As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent UpdatingRecord(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub OnRead()
            RaiseEvent ReadRecord(Me, EventArgs.Empty)
        End Sub
    End Class

    <Serializable()> _
    Public Class PrimaryKeyRecord
        Inherits BaseRecord
        Implements IPrimaryKeyRecord

        Protected Sub New(ByVal table As PrimaryKeyTable)
            MyBase.New(table)
        End Sub

        Protected Sub New(ByVal record As PrimaryKeyRecord, ByVal table As PrimaryKeyTable)
            MyBase.New(table)
            If Not record Is Nothing Then
                For Each pair As KeyValuePair(Of String, Object) In record.Values
                    Values(pair.Key) = pair.Value
                Next
                Changed.AddRange(record.Changed)
                IsCreated = record.IsCreated
            End If
        End Sub

        Private ReadOnly Property Table As PrimaryKeyTable
            Get
                Return CType(TableAccess, PrimaryKeyTable)
            End Get
        End Property

        Public Function GetID() As KeyValue Implements IPrimaryKeyRecord.GetID
            Dim kv As New KeyValue()
            For Each col As BaseColumn In Table.TableDefinition.PrimaryKey.Columns
                Dim v As Object = Nothing
                Values.TryGetValue(col.InternalName, v)
                If v Is Nothing Then
                    kv.AddElement(col.Name, Nothing)
                Else
                    kv.AddElement(col.Name, Convert.ToString(col.ToDb(v), Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            Return kv
        End Function

        Private Sub SetStringOfInterface(ByVal value As String, ByVal col As BaseColumn) Implements IPrimaryKeyRecord.SetString
            SetString(value, col)
        End Sub

        ''' <summary>Inserts the new record.</summary>
        Public Sub Create() Implements IPrimaryKeyRecord.Create
            Save()
        End Sub

        ''' <summary>Inserts the record if it is new, else updates its changed values; the events may cancel.</summary>
        Public Sub Save()
            If Not IsCreated Then
                If Not OnInserting() Then Return
                Table.DataAdapter.InsertRecord(Me)
                IsCreated = True
            Else
                If Not OnUpdating() Then Return
                Table.DataAdapter.UpdateRecord(Me)
            End If
            Changed.Clear()
        End Sub

        Public Sub Delete()
            Table.DeleteOneRecord(GetID())
        End Sub

        ''' <summary>The URL of the image stored in the column (the application's ExportFieldValue page), or "" when there is none.</summary>
        Public Function FormatImageUrl(ByVal col As ImageColumn, ByVal tableName As String, ByVal columnName As String, ByVal recordID As String, ByVal size As Object) As String
            If GetValue(col).IsNull Then Return ""
            Return "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        End Function

        Public Function FormatFormulaResult(ByVal result As Object, ByVal format As String) As String
            Return UniversalField.Format(result, format)
        End Function

        Public Function Clone() As PrimaryKeyRecord
            Return CType(MemberwiseCloneRecord(), PrimaryKeyRecord)
        End Function
    End Class

End Namespace
