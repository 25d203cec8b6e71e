Imports System.Data
Imports System.Data.SqlClient

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Client
Imports BaseClasses.Util

Imports JobApplicationSystem.Data

''' <summary>
''' The generated superclass for the <see cref="JobOpeningsTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="JobOpeningsTable"></see> class.
''' </remarks>
''' <seealso cref="JobOpeningsTable"></seealso>

<Serializable()> _
Public Class BaseJobOpeningsTable
    Inherits PrimaryKeyTable

    Private ReadOnly TableDefinitionString As String

#Region "Constructor"


    Protected Sub New()
        ' The definition string must be set before Initialize runs, because Initialize parses it.
        ' Initialize is Overridable and called from the constructor, so an override runs before
        ' the derived class's own field initializers and constructor body.
        TableDefinitionString = JobOpeningsDefinition.GetXMLString()
        Initialize()
    End Sub

    Protected Overridable Sub Initialize()
        Dim definition As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)

        TableDefinition = New TableDefinition
        ' CreateQualifiedName takes the assembly name first. This yields
        ' "JobApplicationSystem.Business.JobOpeningsTable, JobApplicationSystem.Business".
        TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.JobOpeningsTable")

        definition.InitializeTableDefinition(Me.TableDefinition)

        ConnectionName = definition.GetConnectionName()
    
        ' Dynamic SQL
        RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.JobOpeningsRecord")
        ApplicationName = "JobApplicationSystem"
        DataAdapter = New JobOpeningsSqlTable
        ' This copies the connection name read above, so it must stay after that assignment. The
        ' cast throws InvalidCastException if the adapter is not a DynamicSQLServerAdapter.
        CType(DataAdapter, SqlProvider.DynamicSQLServerAdapter).ConnectionName = Me.ConnectionName

        ' This takes metadata from the adapter created above, so it cannot move before that line.
        TableDefinition.AdapterMetaData = DataAdapter.AdapterMetaData

        ' The properties below fetch columns by fixed positions 0 to 5. The column order in the
        ' XML definition must match those positions, or these names land on the wrong columns.
        ID0Column.CodeName = "ID0"
        JobPositionColumn.CodeName = "JobPosition"
        OpenDateColumn.CodeName = "OpenDate"
        ExpirationDateColumn.CodeName = "ExpirationDate"
        DescriptionColumn.CodeName = "Description"
        DepartmentIDColumn.CodeName = "DepartmentID"
    End Sub
#End Region

#Region "Column Definitions"

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.ID0Column"></see>
    ''' </summary>
    Public ReadOnly Property ID0Column() As NumberColumn
        Get
            ' If the column at this position is of another type, the cast throws
            ' InvalidCastException.
            Return (CType(TableDefinition.ColumnList(0), NumberColumn))
        End Get
    End Property

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.ID0Column"></see>
    ''' </summary>
    Public Shared ReadOnly Property ID0() As NumberColumn
        Get
            ' The shared shortcuts always resolve through the JobOpeningsTable singleton.
            Return JobOpeningsTable.Instance.ID0Column
        End Get
    End Property
    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.JobPositionColumn"></see>
    ''' </summary>
    Public ReadOnly Property JobPositionColumn() As NumberColumn
        Get
            Return (CType(TableDefinition.ColumnList(1), NumberColumn))
        End Get
    End Property

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.JobPositionColumn"></see>
    ''' </summary>
    Public Shared ReadOnly Property JobPosition() As NumberColumn
        Get
            Return JobOpeningsTable.Instance.JobPositionColumn
        End Get
    End Property
    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.OpenDateColumn"></see>
    ''' </summary>
    Public ReadOnly Property OpenDateColumn() As DateColumn
        Get
            Return (CType(TableDefinition.ColumnList(2), DateColumn))
        End Get
    End Property

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.OpenDateColumn"></see>
    ''' </summary>
    Public Shared ReadOnly Property OpenDate() As DateColumn
        Get
            Return JobOpeningsTable.Instance.OpenDateColumn
        End Get
    End Property
    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.ExpirationDateColumn"></see>
    ''' </summary>
    Public ReadOnly Property ExpirationDateColumn() As DateColumn
        Get
            Return (CType(TableDefinition.ColumnList(3), DateColumn))
        End Get
    End Property

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.ExpirationDateColumn"></see>
    ''' </summary>
    Public Shared ReadOnly Property ExpirationDate() As DateColumn
        Get
            Return JobOpeningsTable.Instance.ExpirationDateColumn
        End Get
    End Property
    ''' <summary>
    ''' This is a short cut to the column defined by <see cref="JobOpeningsTable.DescriptionColumn"></see>
    ''' </summary>
    Public ReadOnly Property DescriptionColumn() As ClobColumn
        Get
            Return (CType(TableDefinition.ColumnList(4), ClobColumn))
        End Get
    End Property

    ''' <summary>
    ''' This is a short cut to the column defined by <see cref="JobOpeningsTable.DescriptionColumn"></see>
    ''' </summary>
    Public Shared ReadOnly Property Description() As ClobColumn
        Get
            Return JobOpeningsTable.Instance.DescriptionColumn
        End Get
    End Property
    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.DepartmentIDColumn"></see>
    ''' </summary>
    Public ReadOnly Property DepartmentIDColumn() As NumberColumn
        Get
            Return (CType(TableDefinition.ColumnList(5), NumberColumn))
        End Get
    End Property

    ''' <summary>
    ''' This static property is a short cut to the column defined by <see cref="JobOpeningsTable.DepartmentIDColumn"></see>
    ''' </summary>
    Public Shared ReadOnly Property DepartmentID() As NumberColumn
        Get
            Return JobOpeningsTable.Instance.DepartmentIDColumn
        End Get
    End Property

#End Region ' Column Definitions

#Region "Convenience methods to get/set typed Columns"

#Region "GetRecord methods"

    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering.
    ''' </summary>
    Public Shared Function GetRecords(ByVal where As String) As JobOpeningsRecord()
        ' Page 0 with a page size of 1073741824 (2^30) returns every matching row in a single
        ' page.
        Return JobOpeningsTable.GetRecords(where, Nothing, 0, 1073741824)
    End Function


    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering with joined tables.
    ''' </summary>
    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String) As JobOpeningsRecord()
        Return JobOpeningsTable.GetRecords(join, where, Nothing, 0, 1073741824)
    End Function

    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering and ordering.
    ''' </summary>
    Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As JobOpeningsRecord()
        Return JobOpeningsTable.GetRecords(where, orderBy, 0, 1073741824)
    End Function


    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering and ordering with joined tables.
    ''' </summary>
    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As JobOpeningsRecord()
        Return JobOpeningsTable.GetRecords(join, where, orderBy, 0, 1073741824)
    End Function


    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering and ordering.
    ''' </summary>
    Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()

        Dim whereFilter As SqlFilter = Nothing

        ' A Nothing, empty or whitespace-only condition leaves the filter Nothing, so all rows are
        ' returned.
        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(Nothing, whereFilter, Nothing, orderBy, pageIndex, pageSize)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function


    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records with optional filtering and ordering with joined tables.
    ''' </summary>
    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()

        Dim whereFilter As SqlFilter = Nothing

        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, pageIndex, pageSize)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see> with optional ordering.
    ''' </summary>
    Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()
        Dim join As BaseFilter = Nothing
        ' where must not be Nothing, because GetFilter is called on it without a check.
        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see> with joined tables and optional ordering.
    ''' </summary>
    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()
        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see> with joined tables and optional ordering.
    ''' Records returned in DataReader.
    ''' </summary>
    Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As JobOpeningsRecord()
        Dim join As BaseFilter = Nothing
        ' totalRecords is passed ByRef into GetRecordList, so whatever that call assigns reaches
        ' the caller.
        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function


    ''' <summary>
    ''' Returns an array containing <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see> with joined tables and optional ordering.
    ''' Records returned in DataReader.
    ''' </summary>
    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As JobOpeningsRecord()
        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
        Return CType(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

    Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer
        Return JobOpeningsTable.Instance.GetCountResponseForPost(JobOpeningsTable.Instance.TableDefinition, selectCols, join, finalFilter)
    End Function

    Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As ArrayList
        ' If there is no incoming virtual table, this is just like a normal select from the actual db table.  Otherwise use the incoming virtual table
        ' to create a new dataset from the actual table by running the query on top of the virtual table.  This is used in developer and client modes.
        Dim records As ArrayList

        ' Without a virtual table the query runs against the database table; with one, it runs
        ' over that table's data instead. isGetColumnValues reaches only the database path.
        ' records is assigned on both branches.
        If IsNothing(table) Then
            records = JobOpeningsTable.Instance.GetRecordListResponseForPost(JobOpeningsTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
        ElseIf Not IsNothing(table) Then
            records = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
        End If

        Return records

    End Function

    ''' <summary>
    ''' Gets a count of <see cref="JobOpeningsRecord"></see> records with optional filtering.
    ''' </summary>
    Public Shared Function GetRecordCount(ByVal where As String) As Integer

        Dim whereFilter As SqlFilter = Nothing

        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        ' Counts take no paging or ordering, so they cover every row matching the filter.
        Return JobOpeningsTable.Instance.GetRecordListCount(Nothing, whereFilter, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Gets a count of <see cref="JobOpeningsRecord"></see> records with optional filtering with joined tables.
    ''' </summary>
    Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As String) As Integer

        Dim whereFilter As SqlFilter = Nothing

        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        Return JobOpeningsTable.Instance.GetRecordListCount(join, whereFilter, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Gets a count of <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see>.
    ''' </summary>
    Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
        Dim join As BaseFilter = Nothing
        Return JobOpeningsTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Gets a count of <see cref="JobOpeningsRecord"></see> records using a <see cref="WhereClause"></see> with joined tables.
    ''' </summary>
    Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Return JobOpeningsTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns a single record using the specified filter.
    ''' </summary>
    Public Shared Function GetRecord(ByVal where As String) As JobOpeningsRecord
        Dim orderBy As OrderBy = Nothing
        Return GetRecord(where, orderBy)
    End Function

    ''' <summary>
    ''' Returns a single record using the specified filter with joined tables.
    ''' </summary>
    Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String) As JobOpeningsRecord
        Dim orderBy As OrderBy = Nothing
        Return GetRecord(join, where, orderBy)
    End Function

    ''' <summary>
    ''' Returns a single record using the specified filter and order by clause.
    ''' </summary>
    Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As JobOpeningsRecord
        Dim whereFilter As SqlFilter = Nothing

        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        ' This requests page 0 with size 1, so only the first row is read. Without orderBy, which
        ' row comes first is left to the query. No match returns Nothing, not an exception.
        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(Nothing, whereFilter, Nothing, orderBy, 0, 1)
        Dim retRec As JobOpeningsRecord = Nothing

        If list.Count > 0 Then
            retRec = CType(list(0), JobOpeningsRecord)
        End If

        Return retRec
    End Function

    ''' <summary>
    ''' Returns a single record using the specified filter and order by clause.
    ''' </summary>
    Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As JobOpeningsRecord

        Dim whereFilter As SqlFilter = Nothing
        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        Dim list As ArrayList = JobOpeningsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, 0, 1)
        Dim retRec As JobOpeningsRecord = Nothing

        If list.Count > 0 Then
            retRec = CType(list(0), JobOpeningsRecord)
        End If

        Return retRec
    End Function

#End Region

#Region "GetValues methods"

    ''' <summary>
    ''' Get column values for specific column.
    ''' </summary>
    Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()

        Dim cols As New SqlBuilderColumnSelection(False, True)
        cols.AddColumn(col)

        ' Values start at page 0 and stop at maxItems.
        Return JobOpeningsTable.Instance.GetColumnValues(cols, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
    End Function


    ''' <summary>
    ''' Get column values for specific column with joined tables.
    ''' </summary>
    Public Shared Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()

        Dim cols As New SqlBuilderColumnSelection(False, True)
        cols.AddColumn(col)

        Return JobOpeningsTable.Instance.GetColumnValues(cols, join, where.GetFilter(), Nothing, orderBy, 0, maxItems)
    End Function
#End Region

#Region "GetAsDataTable methods"


    Public Shared Function GetDataTable(ByVal where As String) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(where)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function


    Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(join, where)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function


    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(where, orderBy)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function


    Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(join, where, orderBy)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function


    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(where, orderBy, pageIndex, pageSize)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
        Dim recs As JobOpeningsRecord()  = GetRecords(join, where, orderBy, pageIndex, pageSize)
        Return JobOpeningsTable.Instance.CreateDataTable(recs, Nothing)
    End Function
#End Region

#Region "DeleteRecords method"

    ''' <summary>
    ''' Deletes records from the database by a whereclause.
    ''' </summary>
    Public Shared Sub DeleteRecords(ByVal where As String)

        ' In Visual Basic a string compared with "= Nothing" is also True for "", so both Nothing
        ' and an empty string return here. With the whitespace check below, a blank condition
        ' never reaches DeleteRecordList. The read methods do the opposite: there a blank
        ' condition means no filter and every row.
        If where = Nothing Then
            Return
        End If

        If where.Trim() = "" Then
            Return
        End If

        Dim whereFilter As New SqlFilter(where)
        JobOpeningsTable.Instance.DeleteRecordList(whereFilter)
    End Sub

#End Region
  
#Region "Export method"

    ''' <summary>
    ''' Gets the data for the specified records in an XML format suitable for Excel.
    ''' </summary>
    Public Shared Function [Export](ByVal where As String) As String
        Dim whereFilter As SqlFilter = Nothing

        If where IsNot Nothing AndAlso where.Trim() <> "" Then
            whereFilter = New SqlFilter(where)
        End If

        ' With a blank condition the filter is Nothing, so the whole table is exported.
        Return JobOpeningsTable.Instance.ExportRecordData(whereFilter)
    End Function


    ''' <summary>
    ''' Gets the data for the specified records in an XML format suitable for Excel.
    ''' </summary>
    Public Shared Function [Export](ByVal where As WhereClause) As String
        Dim whereFilter As BaseFilter = Nothing
        ' Unlike the other WhereClause overloads, this one accepts Nothing and treats it as no
        ' filter.
        If where IsNot Nothing Then
            whereFilter = where.GetFilter()
        End If

        Return JobOpeningsTable.Instance.ExportRecordData(whereFilter)
    End Function

#End Region

#Region "GetSum and GetCount methods"

    Public Shared Function [GetSum](ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

        Dim cols As New SqlBuilderColumnSelection(False, False)
        ' The sum comes back as a String, not a number.
        cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)

        Return JobOpeningsTable.Instance.GetColumnStatistics(cols, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

    Public Shared Function [GetSum](ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

        Dim cols As New SqlBuilderColumnSelection(False, False)
        cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)

        Return JobOpeningsTable.Instance.GetColumnStatistics(cols, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

    Public Shared Function [GetCount](ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim cols As New SqlBuilderColumnSelection(False, False)
        cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)

        Return JobOpeningsTable.Instance.GetColumnStatistics(cols, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

    Public Shared Function [GetCount](ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim cols As New SqlBuilderColumnSelection(False, False)
        cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)

        Return JobOpeningsTable.Instance.GetColumnStatistics(cols, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

#End Region
#Region "GetColumns method"



    ''' <summary>
    ''' Returns a list of all of the columns.
    ''' </summary>
    Public Shared Function GetColumns() As BaseColumn()
        Return JobOpeningsTable.Instance.TableDefinition.Columns
    End Function

    ''' <summary>
    ''' Returns a list of all of the columns.
    ''' </summary>
    Public Shared Function GetColumnList() As ColumnList
        Return JobOpeningsTable.Instance.TableDefinition.ColumnList
    End Function


#End Region

#Region "CreateNewRecord and DoesRecordExist methods"

    ''' <summary>
    ''' Returns a <see cref="JobOpeningsRecord"/> that can be used to create a new record.
    ''' </summary>
    Public Shared Function CreateNewRecord() As IRecord
        Return JobOpeningsTable.Instance.CreateRecord()
    End Function

    ''' <summary>
    ''' Returns a <see cref="JobOpeningsRecord"/> that can be used to create a new record, with the specified temporary id.
    ''' </summary>
    Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
        Return JobOpeningsTable.Instance.CreateRecord(tempId)
    End Function

    ''' <summary>
    ''' Returns boolean if the column does not exist or is read only.
    ''' </summary>
    Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
        Dim column As BaseColumn = GetColumn(columnName)
        ' An unknown column name counts as read-only, so callers asking before a write treat it as
        ' not writable.
        If IsNothing(column) Then
            Return True
        End If
        Return column.IsValuesReadOnly
    End Function

    ''' <summary>
    ''' Returns a BaseColumn when given a unique column name
    ''' </summary>
    Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
        Dim column As BaseColumn = JobOpeningsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
        Return column
    End Function

    ''' <summary>
    ''' Returns a BaseColumn when given a name
    ''' </summary>
    Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn
        Dim column As BaseColumn = JobOpeningsTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
        Return column
    End Function

#End Region

#End Region

#Region "GetRecord"

    ''' <summary>
    ''' Shadows hides every inherited member named GetRecord, not only the one with this signature.
    ''' </summary>
    Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As JobOpeningsRecord
        Return CType(JobOpeningsTable.Instance.GetRecordData(id, bMutable), JobOpeningsRecord)
    End Function

    Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As JobOpeningsRecord
        Return CType(JobOpeningsTable.Instance.GetRecordData(id, bMutable), JobOpeningsRecord)
    End Function
#End Region

#Region "Convenience methods to create a New Record"
    ''' <summary>
    ''' Creates a new <see cref="JobOpeningsRecord"></see> record.
    ''' </summary>
    Public Overloads Function [NewRecord](ByVal JobPositionValue As String, ByVal OpenDateValue As String, ByVal ExpirationDateValue As String, ByVal DescriptionValue As String, ByVal DepartmentIDValue As String) As KeyValue
        ' Each value is given as a string and set through SetString on its column. Create runs
        ' before GetID, so the returned key is read after the record is created.
        Dim newRec As IPrimaryKeyRecord = CType(Me.CreateRecord, IPrimaryKeyRecord)

        newRec.SetString(JobPositionValue, Me.JobPositionColumn)
        newRec.SetString(OpenDateValue, Me.OpenDateColumn)
        newRec.SetString(ExpirationDateValue, Me.ExpirationDateColumn)
        newRec.SetString(DescriptionValue, Me.DescriptionColumn)
        newRec.SetString(DepartmentIDValue, Me.DepartmentIDColumn)

        newRec.Create()
        Return newRec.GetID()
    End Function

#End Region

#Region "Convenience methods to delete a record."

    ''' <summary>
    ''' Deletes a record, discarding the resultset.
    ''' </summary>
    Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
        JobOpeningsTable.Instance.DeleteOneRecord(kv)
    End Sub

    ''' <summary>
    ''' Existence is judged only by whether GetRecord throws. Any exception, whatever its cause,
    ''' yields False, and a call that returns without throwing yields True.
    ''' </summary>
    Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
        Dim doesExist As Boolean = True

        Try
            GetRecord(kv, False)

        Catch ex1 As Exception
            doesExist = False
        End Try

        Return doesExist
    End Function
#End Region

#Region "GetKeyValue"

    Public Shared Function GetPrimaryKeyColumns() As ColumnList
        ' The result is Nothing when the table has no primary key, so callers must check.
        If Not IsNothing(JobOpeningsTable.Instance.TableDefinition.PrimaryKey) Then
            Return CType(JobOpeningsTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
        Dim kv As KeyValue = Nothing

        ' Without a primary key the result is Nothing for any input.
        If Not IsNothing(JobOpeningsTable.Instance.TableDefinition.PrimaryKey) Then
            Dim isCompositeKey As Boolean = False

            isCompositeKey = CType(JobOpeningsTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey
            ' Array elements are matched to primary key columns by position. For example,
            ' {"3","7"} against key columns A, B gives A=3, B=7. An array shorter than the key
            ' column list makes GetValue throw, and extra elements are ignored. A composite key
            ' passed as something other than an array falls through to ParseValue below.
            If isCompositeKey AndAlso key.GetType().IsArray Then
                kv = New KeyValue
                Dim keyval As String = ""
                Dim values As System.Array = CType(key, System.Array)

                If Not IsNothing(values) Then
                    Dim n As Integer
                    Dim count As Integer = values.Length
                    Dim col As BaseColumn
                    Dim cols As ColumnList = CType(JobOpeningsTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
                    Dim columnValue As String

                    n = 0


                    For Each col In cols

                        columnValue = CStr(values.GetValue(n))


                        ' Virtual tables name their key elements by UniqueName, and database
                        ' tables by InternalName.
                        If JobOpeningsTable.Instance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.VirtualTable Then
                            kv.AddElement(col.UniqueName, columnValue)
                        Else
                            kv.AddElement(col.InternalName, columnValue)
                        End If
                        n = n + 1
                    Next
                End If

            Else
                kv = JobOpeningsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
            End If
        End If

        Return kv
    End Function

#End Region

#Region "Private Helper Methods"

    Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String
        Dim fk As ForeignKey = JobOpeningsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
        ' Nothing is returned when the column is not a non-composite foreign key marked as
        ' expandable in the definition.
        If fk Is Nothing Then
             Return Nothing
        End If

        Dim displayFormula As String = fk.PrimaryKeyDisplayColumns
        ' Only display formulas starting with "=" are resolved; any other value returns Nothing.
        ' The Trim requires PrimaryKeyDisplayColumns not to be Nothing.
        If displayFormula.Trim().StartsWith("=") Then
            Dim tableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
            ' Trim("="c) strips '=' characters from both ends, then spaces. For example, "=
            ' Departments.Name" with a key table code name of "Departments" becomes
            ' "Departments.Name" here and "Name" after the prefix check below.
            Dim columnName As String = displayFormula.Trim("="c).Trim()
            ' check for formula like this -> = Table.Column where Table is first part of the column name
            ' also lets handle formulas like =Column -> get column from the same table
            If columnName.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase) Then
                columnName = columnName.Substring(tableCodeName.Length + 1)
            End If
            ' Only an exact match against a column CodeName is formatted directly. Anything else,
            ' such as an expression, falls through to the formula evaluator.
            For Each column As BaseColumn In fk.PrimaryKeyTableDefinition.Columns
                If columnName = column.CodeName Then
                    Return rec.Format(column)
                End If
            Next
            Dim formulaName = fk.PrimaryKeyTableDefinition.TableCodeName
            ' The formula is passed with its leading "=", and the record is bound under the key
            ' table's code name.
            Return EvaluateFormula(displayFormula, rec, Nothing, formulaName)
        End If

        Return Nothing
    End Function

    Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String
        ' A Nothing key skips the lookup entirely.
        If keyValue Is Nothing Then
            Return Nothing
        End If

        Dim fk As ForeignKey = JobOpeningsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
        If fk Is Nothing Then
             Return Nothing
        End If

        Dim displayFormula As String = fk.PrimaryKeyDisplayColumns
        If displayFormula.Trim().StartsWith("=") Then
            Dim tableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
            Dim table As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableCodeName), PrimaryKeyTable)
            Dim record As BaseRecord = Nothing
            If (Not table Is Nothing) Then
                Try  'This way of getting primary key may not work for composite primary key, in that case, return Nothing
                    ' Any exception from the lookup is swallowed and treated as no record.
                    record = CType(table.GetRecordData(keyValue, False), BaseRecord)
                Catch ex As Exception
                    record = Nothing
                End Try
            End If

            ' An empty string, not Nothing, signals a key that resolved to no record (no table
            ' object, a failed lookup or an exception). Nothing is returned only for a Nothing
            ' key, a column without an expandable foreign key, or a display formula not starting
            ' with "=".
            If record Is Nothing Then
                Return ""
            End If

            Dim columnName As String = displayFormula.Trim("="c).Trim()
            ' check for formula like this -> = Table.Column where Table is first part of the column name
            ' also lets handle formulas like =Column -> get column from the same table
            If columnName.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase) Then
                columnName = columnName.Substring(tableCodeName.Length + 1)
            End If
            For Each column As BaseColumn In fk.PrimaryKeyTableDefinition.Columns
                If columnName = column.CodeName Then
                    Return record.Format(column)
                End If
            Next
            Dim formulaName = fk.PrimaryKeyTableDefinition.TableCodeName
            Return EvaluateFormula(displayFormula, record, formatPattern, formulaName)
        End If

        Return Nothing
    End Function

    Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, 
        Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String

        ' A new evaluator is built on every call, so the variable added below never collides with
        ' one registered by an earlier call.
        Dim formulaEvaluator As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
        If dataSourceForEvaluate IsNot Nothing Then
            ' The record is registered under the given name, so a formula such as
            ' "=Departments.Name" can reach its fields through that name. When no record is given,
            ' no variable is added.
            formulaEvaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
        End If
        formulaEvaluator.DataSource = dataSourceForEvaluate
        Dim value As Object = formulaEvaluator.Evaluate(formula)

        ' A null result becomes "" rather than Nothing. The format is applied only when it is not
        ' empty; otherwise ToString is used.
        If value Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) Then
            Return BaseFormulaUtilsGEN.Format(value, format)
        Else
            Return value.ToString()
        End If
    End Function

#End Region

#Region "Form Validation"

#End Region

End Class
