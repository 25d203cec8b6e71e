' Stand-in for the runtime library BaseClasses, which is not to be had: filters, where clauses, sort
' orders and column selections, each turned into SQL (values as parameters) for the table adapter.
Imports System.Globalization
Imports System.Xml

Namespace BaseClasses.Data

    ''' <summary>What one statement collects while its SQL is written: parameters and the tables named.</summary>
    Friend Class SqlContext
        Public ReadOnly Parameters As New List(Of Object)
        Public ReadOnly Tables As New List(Of TableDefinition)

        Public Sub New(ByVal main As TableDefinition)
            Tables.Add(main)
        End Sub

        Public Function AddParameter(ByVal value As Object) As String
            If value Is Nothing Then value = DBNull.Value
            Parameters.Add(value)
            Return "@p" & (Parameters.Count - 1).ToString(CultureInfo.InvariantCulture)
        End Function

        Public Function ColumnRef(ByVal col As BaseColumn) As String
            Dim td As TableDefinition = col.TableDefinition
            If td Is Nothing Then Return "[" & col.Name & "]"
            ' Another object of the same table class (e.g. New UserTable() for a column selection) names the same table.
            If Not Tables.Exists(Function(t) t.TableAliasName = td.TableAliasName) Then Tables.Add(td)
            Return "[" & td.TableAliasName & "].[" & col.Name & "]"
        End Function

        Public Function FromClause() As String
            Dim parts As New List(Of String)
            For Each td As TableDefinition In Tables
                parts.Add("[" & td.TableName & "] [" & td.TableAliasName & "]")
            Next
            Return String.Join(", ", parts.ToArray())
        End Function
    End Class

    <Serializable()> _
    Public MustInherit Class BaseFilter

        Public Enum ComparisonOperator
            EqualsTo
            Contains
            Starts_With
            Greater_Than_Or_Equal
            Less_Than_Or_Equal
        End Enum

        ''' <summary>The SQL condition of the filter ("" when it holds no condition).</summary>
        Friend MustOverride Function ToSql(ByVal ctx As SqlContext) As String

        Public Shared Function CombineFilters(ByVal op As CompoundFilter.CompoundingOperators, ByVal filter1 As BaseFilter, ByVal filter2 As BaseFilter) As BaseFilter
            If filter1 Is Nothing Then Return filter2
            If filter2 Is Nothing Then Return filter1
            Return New CompoundFilter(op, New BaseFilter() {filter1, filter2})
        End Function

        Public Shared Function CreateUserIdFilter(ByVal table As IUserTable, ByVal userId As String) As ColumnValueFilter
            Return New ColumnValueFilter(table.UserIdColumn, userId, ComparisonOperator.EqualsTo, False)
        End Function

        Public Shared Function CreateUserIdFilter(ByVal table As IUserRoleTable, ByVal userId As String) As ColumnValueFilter
            Return New ColumnValueFilter(table.UserIdColumn, userId, ComparisonOperator.EqualsTo, False)
        End Function

        ''' <summary>User name and password (each when given) must both match.</summary>
        Public Shared Function CreateUserAuthenticationFilter(ByVal table As IUserTable, ByVal userName As String, ByVal password As String) As BaseFilter
            Dim filter As New CompoundFilter()
            If Not userName Is Nothing Then filter.AddFilter(New ColumnValueFilter(table.UserNameColumn, userName, ComparisonOperator.EqualsTo, False))
            If Not password Is Nothing Then filter.AddFilter(New ColumnValueFilter(table.UserPasswordColumn, password, ComparisonOperator.EqualsTo, False))
            Return filter
        End Function
    End Class

    ''' <summary>Raw SQL condition text, used as it is.</summary>
    <Serializable()> _
    Public Class SqlFilter
        Inherits BaseFilter

        Private ReadOnly _text As String

        Public Sub New(ByVal text As String)
            _text = text
        End Sub

        Friend Overrides Function ToSql(ByVal ctx As SqlContext) As String
            If _text Is Nothing OrElse _text.Trim() = "" Then Return ""
            Return "(" & _text & ")"
        End Function
    End Class

    ''' <summary>A column compared with a value.</summary>
    <Serializable()> _
    Public Class ColumnValueFilter
        Inherits BaseFilter

        Private ReadOnly _column As BaseColumn
        Private ReadOnly _value As String
        Private ReadOnly _operator As ComparisonOperator

        Public Sub New(ByVal col As BaseColumn, ByVal value As String, Optional ByVal op As ComparisonOperator = ComparisonOperator.EqualsTo, Optional ByVal ignoreCase As Boolean = False)
            _column = col
            _value = value
            _operator = op
        End Sub

        Friend Overrides Function ToSql(ByVal ctx As SqlContext) As String
            Return ConditionSql(ctx, _column, _operator, _value)
        End Function

        Friend Shared Function ConditionSql(ByVal ctx As SqlContext, ByVal col As BaseColumn, ByVal op As ComparisonOperator, ByVal value As String) As String
            Dim ref As String = ctx.ColumnRef(col)
            Select Case op
                Case ComparisonOperator.Contains
                    Return TextMatchSql(ref, col, ctx.AddParameter("%" & value & "%"))
                Case ComparisonOperator.Starts_With
                    Return TextMatchSql(ref, col, ctx.AddParameter(value & "%"))
                Case Else
                    If value Is Nothing Then Return ref & " IS NULL"
                    Dim comparison As String = " = "
                    If op = ComparisonOperator.Greater_Than_Or_Equal Then comparison = " >= "
                    If op = ComparisonOperator.Less_Than_Or_Equal Then comparison = " <= "
                    Return ref & comparison & ctx.AddParameter(TypedValue(col, value))
            End Select
        End Function

        ''' <summary>
        ''' A text match on the column; on a foreign key shown as a plain column of its parent table,
        ''' also a match on that column, as the user sees the value.
        ''' </summary>
        Private Shared Function TextMatchSql(ByVal ref As String, ByVal col As BaseColumn, ByVal pattern As String) As String
            Dim fk As ForeignKey = Nothing
            If col.TableDefinition IsNot Nothing Then fk = col.TableDefinition.GetPlainDisplayForeignKey(col)
            If fk Is Nothing Then
                Return ref & " LIKE " & pattern
            End If
            Return "(" & ref & " LIKE " & pattern & " OR " & ref & " IN (SELECT [" & fk.PrimaryKeyColumnName & "] FROM [" & _
                fk.PrimaryKeyTableDefinition.TableName & "] WHERE [" & fk.PrimaryKeyDisplayColumns.Trim() & "] LIKE " & pattern & "))"
        End Function

        ''' <summary>The stored form of a value given as text (the text itself when it does not parse).</summary>
        Private Shared Function TypedValue(ByVal col As BaseColumn, ByVal value As String) As Object
            Try
                Dim typed As Object = col.ParseText(value)
                If typed Is Nothing Then Return value
                Return col.ToDb(typed)
            Catch ex As FormatException
                Return value
            Catch ex As OverflowException
                Return value
            End Try
        End Function
    End Class

    ''' <summary>A group of filters and join conditions joined by AND (or OR).</summary>
    <Serializable()> _
    Public Class CompoundFilter
        Inherits BaseFilter

        Public Enum CompoundingOperators
            And_Operator
            Or_Operator
        End Enum

        Private ReadOnly _operator As CompoundingOperators
        Private ReadOnly _filters As New List(Of BaseFilter)

        Public Sub New()
            _operator = CompoundingOperators.And_Operator
        End Sub

        Public Sub New(ByVal op As CompoundingOperators, ByVal filters As BaseFilter())
            _operator = op
            If Not filters Is Nothing Then
                For Each f As BaseFilter In filters
                    AddFilter(f)
                Next
            End If
        End Sub

        Public Sub AddFilter(ByVal filter As BaseFilter)
            If Not filter Is Nothing Then _filters.Add(filter)
        End Sub

        ''' <summary>Joins the table of the first column with that of the second: first = second.</summary>
        Public Sub AddJoin(ByVal col1 As BaseColumn, ByVal alias1 As IdentifierAliasInfo, ByVal col2 As BaseColumn, ByVal alias2 As IdentifierAliasInfo)
            _filters.Add(New JoinCondition(col1, col2))
        End Sub

        Friend Overrides Function ToSql(ByVal ctx As SqlContext) As String
            Dim parts As New List(Of String)
            For Each f As BaseFilter In _filters
                Dim s As String = f.ToSql(ctx)
                If s <> "" Then parts.Add(s)
            Next
            If parts.Count = 0 Then Return ""
            Dim glue As String = " AND "
            If _operator = CompoundingOperators.Or_Operator Then glue = " OR "
            Return "(" & String.Join(glue, parts.ToArray()) & ")"
        End Function

        <Serializable()> _
        Private Class JoinCondition
            Inherits BaseFilter

            Private ReadOnly _col1 As BaseColumn
            Private ReadOnly _col2 As BaseColumn

            Public Sub New(ByVal col1 As BaseColumn, ByVal col2 As BaseColumn)
                _col1 = col1
                _col2 = col2
            End Sub

            Friend Overrides Function ToSql(ByVal ctx As SqlContext) As String
                Return ctx.ColumnRef(_col1) & " = " & ctx.ColumnRef(_col2)
            End Function
        End Class
    End Class

    ''' <summary>Alias information of a joined table.</summary>
    <Serializable()> _
    Public Class IdentifierAliasInfo
    End Class

    ''' <summary>A GROUP BY of a query.</summary>
    <Serializable()> _
    Public Class GroupBy
    End Class

    ''' <summary>A where clause built up of conditions joined by AND and OR.</summary>
    <Serializable()> _
    Public Class WhereClause
        Private _filter As BaseFilter

        Public Property RunQuery As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(ByVal col As BaseColumn, ByVal op As BaseFilter.ComparisonOperator, ByVal value As String)
            iAND(col, op, value)
        End Sub

        Private Sub Combine(ByVal op As CompoundFilter.CompoundingOperators, ByVal filter As BaseFilter)
            _filter = BaseFilter.CombineFilters(op, _filter, filter)
        End Sub

        Public Sub iAND(ByVal wc As WhereClause)
            If wc Is Nothing Then Return
            Combine(CompoundFilter.CompoundingOperators.And_Operator, wc.GetFilter())
        End Sub

        Public Sub iAND(ByVal col As BaseColumn, ByVal op As BaseFilter.ComparisonOperator, ByVal value As String, Optional ByVal ignoreCase As Boolean = False, Optional ByVal negate As Boolean = False)
            Combine(CompoundFilter.CompoundingOperators.And_Operator, New ColumnValueFilter(col, value, op, ignoreCase))
        End Sub

        Public Sub iOR(ByVal col As BaseColumn, ByVal op As BaseFilter.ComparisonOperator, ByVal value As String, Optional ByVal ignoreCase As Boolean = False, Optional ByVal negate As Boolean = False)
            Combine(CompoundFilter.CompoundingOperators.Or_Operator, New ColumnValueFilter(col, value, op, ignoreCase))
        End Sub

        Public Sub AddFilter(ByVal filter As CompoundFilter, ByVal op As CompoundFilter.CompoundingOperators)
            Combine(op, filter)
        End Sub

        Public Function GetFilter() As BaseFilter
            Return _filter
        End Function
    End Class

    ''' <summary>Search text of a full-text search box.</summary>
    Public Class FullTextExpression
        Public Sub New()
        End Sub

        ''' <summary>The first term that is not excluded (by a leading "-" or as an operator word), without quotes or "+".</summary>
        Public Function GetFirstNonExcludedTerm(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            Dim m As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(text, "[-+]?""[^""]*""|\S+")
            For Each t As System.Text.RegularExpressions.Match In m
                Dim term As String = t.Value
                If term.StartsWith("-") Then Continue For
                Dim upper As String = term.ToUpperInvariant()
                If upper = "AND" OrElse upper = "OR" OrElse upper = "NOT" Then Continue For
                Return term.TrimStart("+"c).Trim(""""c)
            Next
            Return ""
        End Function
    End Class

    <Serializable()> _
    Public Class OrderByItem
        Public Enum OrderDir
            Asc
            Desc
        End Enum

        Friend Property Column As BaseColumn
        Friend Property Direction As OrderDir
    End Class

    <Serializable()> _
    Public Class GeoOrderBy
        Inherits OrderBy
    End Class

    ''' <summary>A sort order: columns with directions, and its XML form.</summary>
    <Serializable()> _
    Public Class OrderBy
        Private ReadOnly _items As New List(Of OrderByItem)

        Public Property ExpandForeignKeyColums As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal expandForeignKeyColums As Boolean, ByVal geoSort As Boolean)
            Me.ExpandForeignKeyColums = expandForeignKeyColums
        End Sub

        Public Sub Add(ByVal col As BaseColumn, ByVal dir As OrderByItem.OrderDir)
            If col Is Nothing Then Return
            Dim item As New OrderByItem()
            item.Column = col
            item.Direction = dir
            _items.Add(item)
        End Sub

        Public Function Find(ByVal col As BaseColumn) As OrderByItem
            Return _items.Find(Function(i) i.Column Is col)
        End Function

        Public Sub Reset()
            _items.Clear()
        End Sub

        Public ReadOnly Property Items() As OrderByItem()
            Get
                Return _items.ToArray()
            End Get
        End Property

        Friend Function ToSql(ByVal ctx As SqlContext) As String
            Dim parts As New List(Of String)
            For Each i As OrderByItem In _items
                parts.Add(ctx.ColumnRef(i.Column) & If(i.Direction = OrderByItem.OrderDir.Desc, " DESC", " ASC"))
            Next
            Return String.Join(", ", parts.ToArray())
        End Function

        Public Function ToXmlString() As String
            Dim doc As New XmlDocument()
            Dim root As XmlElement = doc.CreateElement("OrderBy")
            root.SetAttribute("ExpandForeignKeyColums", If(ExpandForeignKeyColums, "Y", "N"))
            doc.AppendChild(root)
            For Each i As OrderByItem In _items
                Dim el As XmlElement = doc.CreateElement("Item")
                el.SetAttribute("Table", i.Column.TableDefinition.TableClassName)
                el.SetAttribute("Column", i.Column.InternalName)
                el.SetAttribute("Direction", i.Direction.ToString())
                root.AppendChild(el)
            Next
            Return doc.OuterXml
        End Function

        Public Shared Function FromXmlString(ByVal text As String) As OrderBy
            Dim result As New OrderBy()
            If text Is Nothing OrElse Not text.TrimStart().StartsWith("<OrderBy", StringComparison.Ordinal) Then Return result
            Dim doc As New XmlDocument()
            doc.LoadXml(text)
            result.ExpandForeignKeyColums = doc.DocumentElement.GetAttribute("ExpandForeignKeyColums") = "Y"
            For Each el As XmlElement In doc.DocumentElement.SelectNodes("Item")
                Dim td As TableDefinition = TableDefinition.FindByClassName(el.GetAttribute("Table"))
                If td Is Nothing Then Continue For
                Dim dir As OrderByItem.OrderDir = CType([Enum].Parse(GetType(OrderByItem.OrderDir), el.GetAttribute("Direction")), OrderByItem.OrderDir)
                result.Add(td.ColumnList.GetByInternalName(el.GetAttribute("Column")), dir)
            Next
            Return result
        End Function
    End Class

    Public Class SqlBuilderColumnOperation
        Public Enum OperationType
            Sum
            Count
        End Enum
    End Class

    ''' <summary>The columns a query selects, each with an optional aggregate.</summary>
    <Serializable()> _
    Public Class SqlBuilderColumnSelection
        Friend ReadOnly Columns As New List(Of BaseColumn)
        Friend ReadOnly Operations As New List(Of String)
        Friend ReadOnly IsDistinct As Boolean

        Public Sub New(ByVal expandForeignKeyColumns As Boolean, ByVal isDistinct As Boolean)
            Me.IsDistinct = isDistinct
        End Sub

        Public Sub AddColumn(ByVal col As BaseColumn)
            Columns.Add(col)
            Operations.Add(Nothing)
        End Sub

        Public Sub AddColumn(ByVal col As BaseColumn, ByVal op As SqlBuilderColumnOperation.OperationType)
            Columns.Add(col)
            Operations.Add(If(op = SqlBuilderColumnOperation.OperationType.Sum, "SUM", "COUNT"))
        End Sub
    End Class

End Namespace
