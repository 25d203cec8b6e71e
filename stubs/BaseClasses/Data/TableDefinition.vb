' Stand-in for the runtime library BaseClasses, which is not to be had: table metadata (columns, keys,
' foreign keys, names) and its reader from the definition XML of the application's *Definition classes.
Imports System.Xml

Namespace BaseClasses.Data

    Public Class BaseTableDefinition

        ''' <summary>True if the column is a one-column foreign key that has a display column or formula.</summary>
        Public Function IsExpandableNonCompositeForeignKey(ByVal col As BaseColumn) As Boolean
            Return Not CType(Me, TableDefinition).GetExpandableNonCompositeForeignKey(col) Is Nothing
        End Function
    End Class

    <Serializable()> _
    Public Class TableDefinition
        Inherits BaseTableDefinition

        Public Enum TableTypes
            Table
            VirtualTable
        End Enum

        Private Shared ReadOnly _byClassName As New Dictionary(Of String, TableDefinition)(StringComparer.OrdinalIgnoreCase)

        Private ReadOnly _columns As New ColumnList()

        Public Sub New()
        End Sub

        Public Property TableClassName As String
        Public Property AdapterMetaData As Object
        Public Property TableCodeName As String
        Public Property TableType As TableTypes = TableTypes.Table
        Public Property PrimaryKey As BaseKey
        Friend Property TableName As String
        Friend Property TableAliasName As String
        Friend Property ConnectionName As String

        Public ReadOnly Property ColumnList() As ColumnList
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property Columns() As BaseColumn()
            Get
                Return _columns.ToArray()
            End Get
        End Property

        Public Function GetExpandableNonCompositeForeignKey(ByVal col As BaseColumn) As ForeignKey
            If col Is Nothing OrElse col.ForeignKey Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(col.ForeignKey.PrimaryKeyDisplayColumns) Then Return Nothing
            Return col.ForeignKey
        End Function

        ''' <summary>The column's foreign key when it is shown as a plain column of its parent table (not a "=" formula).</summary>
        Friend Function GetPlainDisplayForeignKey(ByVal col As BaseColumn) As ForeignKey
            Dim fk As ForeignKey = GetExpandableNonCompositeForeignKey(col)
            If fk Is Nothing OrElse fk.PrimaryKeyDisplayColumns.Trim().StartsWith("=") OrElse fk.PrimaryKeyTableDefinition Is Nothing Then Return Nothing
            Return fk
        End Function

        Friend Sub Register()
            If Not String.IsNullOrEmpty(TableClassName) Then
                SyncLock _byClassName
                    _byClassName(TableClassName) = Me
                End SyncLock
            End If
        End Sub

        ''' <summary>The definition of the table class of that assembly-qualified name (creating the table if needed).</summary>
        Friend Shared Function FindByClassName(ByVal className As String) As TableDefinition
            SyncLock _byClassName
                If _byClassName.ContainsKey(className) Then Return _byClassName(className)
            End SyncLock
            Dim table As BaseTable = BaseTable.CreateInstance(className)
            If table Is Nothing Then Return Nothing
            Return table.TableDefinition
        End Function
    End Class

    ''' <summary>The key columns of a table.</summary>
    <Serializable()> _
    Public Class BaseKey
        Private ReadOnly _columns As New ColumnList()

        Public ReadOnly Property Columns() As ColumnList
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property IsCompositeKey() As Boolean
            Get
                Return _columns.Count > 1
            End Get
        End Property

        ''' <summary>The key that a key text stands for: an XML key, or the value of a one-column key.</summary>
        Public Function ParseValue(ByVal text As String) As KeyValue
            If KeyValue.IsXmlKey(text) Then Return KeyValue.XmlToKey(text)
            Dim kv As New KeyValue()
            If _columns.Count > 0 Then kv.AddElement(_columns(0).Name, text)
            Return kv
        End Function
    End Class

    ''' <summary>A foreign key from a column of one table to the key of another.</summary>
    <Serializable()> _
    Public Class ForeignKey
        Friend Property TableClassName As String
        Friend Property PrimaryKeyColumnName As String

        Public Property PrimaryKeyDisplayColumns As String

        Public ReadOnly Property PrimaryKeyTableDefinition() As TableDefinition
            Get
                Return TableDefinition.FindByClassName(TableClassName)
            End Get
        End Property

        Public Function GetPrimaryKeyColumnName(ByVal col As BaseColumn) As String
            Return PrimaryKeyColumnName
        End Function
    End Class

    ''' <summary>Reads a table definition from its XML text.</summary>
    Public Class XmlTableDefinition
        Private ReadOnly _doc As New XmlDocument()

        Public Sub New(ByVal xml As String)
            _doc.LoadXml(xml)
        End Sub

        Private Function Text(ByVal parent As XmlNode, ByVal name As String) As String
            Dim node As XmlNode = parent.SelectSingleNode(name)
            If node Is Nothing Then Return ""
            Return node.InnerText
        End Function

        Public Function GetConnectionName() As String
            Return Text(_doc.DocumentElement, "ConnectionName")
        End Function

        Public Sub InitializeTableDefinition(ByVal def As TableDefinition)
            Dim root As XmlElement = _doc.DocumentElement
            def.TableName = Text(root, "TableName")
            def.TableAliasName = Text(root, "TableAliasName")
            If def.TableAliasName = "" Then def.TableAliasName = def.TableName & "_"
            def.TableCodeName = Text(root, "TableCodeName")
            def.ConnectionName = GetConnectionName()
            def.PrimaryKey = New BaseKey()
            For Each node As XmlElement In root.SelectNodes("ColumnDefinition/Column")
                Dim col As BaseColumn = CreateColumn(Text(node, "columnType"))
                col.InternalName = node.GetAttribute("InternalName")
                col.Name = Text(node, "columnName")
                col.UniqueName = col.Name
                col.UIName = Text(node, "columnUIName")
                col.DbType = Text(node, "columnDBType")
                col.DefaultValue = Text(node, "columnDefault")
                col.IsPrimaryKey = Text(node, "columnPK") = "Y"
                col.IsIdentity = Text(node, "columnIdentity") = "Y"
                col.IsRequired = Text(node, "columnRequired") = "Y"
                col.IsValuesReadOnly = Text(node, "columnReadOnly") = "Y" OrElse Text(node, "columnComputed") = "Y"
                col.IsFullTextSearchable = Text(node, "columnFullText") = "Y"
                If TypeOf col Is NumberColumn Then CType(col, NumberColumn).IsApplyDisplayAs = Text(node, "applyDFKA") = "Y"
                col.ColumnType = ColumnTypeOf(col)
                col.TableDefinition = def
                Dim fkNode As XmlNode = node.SelectSingleNode("foreignKey")
                If Not fkNode Is Nothing Then
                    Dim fk As New ForeignKey()
                    fk.TableClassName = Text(fkNode, "columnFKTable")
                    fk.PrimaryKeyColumnName = Text(fkNode, "columnFKColumn")
                    fk.PrimaryKeyDisplayColumns = Text(fkNode, "columnFKColumnDisplay")
                    col.ForeignKey = fk
                End If
                def.ColumnList.Add(col)
                If col.IsPrimaryKey Then def.PrimaryKey.Columns.Add(col)
            Next
            def.Register()
        End Sub

        Private Shared Function CreateColumn(ByVal columnType As String) As BaseColumn
            Select Case columnType
                Case "Number" : Return New NumberColumn()
                Case "Date" : Return New DateColumn()
                Case "Image" : Return New ImageColumn()
                Case "Email" : Return New EmailColumn()
                Case "Password" : Return New PasswordColumn()
                Case "USA State" : Return New UsaStateColumn()
                Case "USA Zip Code" : Return New UsaZipCodeColumn()
                Case "Very Large String" : Return New ClobColumn()
                Case Else : Return New StringColumn()
            End Select
        End Function

        Private Shared Function ColumnTypeOf(ByVal col As BaseColumn) As BaseColumn.ColumnTypes
            If col.IsIdentity Then Return BaseColumn.ColumnTypes.AutoIncrement
            If TypeOf col Is NumberColumn Then
                If col.DbType.ToLowerInvariant().Contains("int") Then Return BaseColumn.ColumnTypes.[Integer]
                Return BaseColumn.ColumnTypes.Number
            End If
            If TypeOf col Is DateColumn Then Return BaseColumn.ColumnTypes.[Date]
            If TypeOf col Is ImageColumn Then Return BaseColumn.ColumnTypes.Binary
            Return BaseColumn.ColumnTypes.[String]
        End Function
    End Class

End Namespace
