Imports System.Data
Imports System.Data.Common

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports System.Collections
Imports System.Collections.Generic




''' <summary>
'''  The generated superclass for the <see cref="DepartmentsTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="DepartmentsTable"></see> class.
''' Use methods of the methods of the <see cref="DepartmentsTable"></see> class to retrieve records
''' as <see cref="DepartmentsRecord"></see> objects.
''' </remarks>
''' <seealso cref="DepartmentsTable"></seealso>
<System.SerializableAttribute()> _
Public Class BaseDepartmentsTable
	Inherits BaseClasses.Data.PrimaryKeyTable


#Region " Generated Code "
	
	''' <summary>
	''' This field initializer runs before the constructor body, so the XML is already available
	''' when New calls Initialize.
	''' </summary>
	Private ReadOnly TableDefinitionString As String = DepartmentsDefinition.GetXMLString()
	
	Protected Sub New() 
		Me.Initialize()
	End Sub
	
	Protected Overridable Sub Initialize()
		' The steps below depend on their order. TableDefinition must exist before the XML
		' fills it. The connection name is read from the definition and then handed to the
		' adapter. AdapterMetaData can only be copied once the adapter is created.
		Dim definition As BaseClasses.Data.XmlTableDefinition = New BaseClasses.Data.XmlTableDefinition(Me.TableDefinitionString)
		Me.TableDefinition = New BaseClasses.Data.TableDefinition
		Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.DepartmentsTable")

		definition.InitializeTableDefinition(Me.TableDefinition)
		
		Me.ConnectionName = definition.GetConnectionName
		
		Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.DepartmentsRecord")
		Me.ApplicationName = "JobApplicationSystem"

		Me.DataAdapter = New JobApplicationSystem.Data.DepartmentsSqlTable
		CType(Me.DataAdapter, JobApplicationSystem.Data.DepartmentsSqlTable).ConnectionName = Me.ConnectionName
		Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
   
           ' CodeName is set last because the column properties index into ColumnList, which is
           ' empty until InitializeTableDefinition has run.
           Me.ID0Column.CodeName = "ID0"
           Me.NameColumn.CodeName = "Name"
           Me.ImageColumn.CodeName = "Image"
           Me.PhotoColumn.CodeName = "Photo"
	End Sub
	
	Public ReadOnly Property ID0Column() As BaseClasses.Data.NumberColumn
		Get
			' Columns are taken by position, 0 to 3 in the order ID0, Name, Image, Photo.
			' Reordering the columns in the XML definition breaks these casts or returns the
			' wrong column.
			Return CType((Me.TableDefinition.ColumnList(0)), BaseClasses.Data.NumberColumn)
		End Get
	End Property
	
	Public Shared ReadOnly Property ID0() As BaseClasses.Data.NumberColumn
		Get
			' The shared column accessors all go through DepartmentsTable.Instance. They
			' return the same column objects as the instance properties.
			Return DepartmentsTable.Instance.ID0Column
		End Get
	End Property
	
	Public ReadOnly Property NameColumn() As BaseClasses.Data.StringColumn
		Get
			Return CType((Me.TableDefinition.ColumnList(1)), BaseClasses.Data.StringColumn)
		End Get
	End Property
	
	Public Shared ReadOnly Property Name() As BaseClasses.Data.StringColumn
		Get
			Return DepartmentsTable.Instance.NameColumn
		End Get
	End Property
	
	Public ReadOnly Property ImageColumn() As BaseClasses.Data.StringColumn
		Get
			Return CType((Me.TableDefinition.ColumnList(2)), BaseClasses.Data.StringColumn)
		End Get
	End Property
	
	Public Shared ReadOnly Property Image() As BaseClasses.Data.StringColumn
		Get
			Return DepartmentsTable.Instance.ImageColumn
		End Get
	End Property
	
	Public ReadOnly Property PhotoColumn() As BaseClasses.Data.ImageColumn
		Get
			Return CType((Me.TableDefinition.ColumnList(3)), BaseClasses.Data.ImageColumn)
		End Get
	End Property
	
	Public Shared ReadOnly Property Photo() As BaseClasses.Data.ImageColumn
		Get
			Return DepartmentsTable.Instance.PhotoColumn
		End Get
	End Property
	

	
#End Region
	
#Region "Convenience methods to get/set values of fields"
	
       ''' <summary>
       ''' 'This is a convenience method that provides direct access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <returns><c>DepartmentsRecord[]</c></returns>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetRecords(ByVal [where] As String) As DepartmentsRecord()
           ' 1073741824 (2^30) is used as the page size with page index 0, so the whole result
           ' fits in one page. This overload is the "no paging" form.
           Return GetRecords([where], Nothing, 0, 1073741824)
       End Function

       Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal [where] As String) As DepartmentsRecord()
           Return GetRecords(join, [where], Nothing, 0, 1073741824)
       End Function

       ''' <summary>
       ''' 'This provides access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <param name="orderBy">
       ''' 	An OrderBy object that defines how the results will be ordered.
       ''' </param>
       ''' <returns><c>DepartmentsRecord[]</c></returns>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetRecords(ByVal [where] As String, ByVal orderBy As OrderBy) As DepartmentsRecord()
           Return GetRecords([where], orderBy, 0, 1073741824)
       End Function

       Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal [where] As String, ByVal orderBy As OrderBy) As DepartmentsRecord()
           Return GetRecords(join, [where], orderBy, 0, 1073741824)
       End Function

       ''' <summary>
       ''' 'This provides access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <param name="orderBy">
       ''' 	An OrderBy object that defines how the results will be ordered.
       ''' </param>
       ''' <param name="pageIndex">
       ''' 	Which page of the results to return (assuming pageSize number of records per page).
       ''' </param>
       ''' <param name="pageSize">
       ''' 	The number of records in a "page" of data.
       ''' </param>
       ''' <returns><c>DepartmentsRecord[]</c></returns>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetRecords(ByVal [where] As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DepartmentsRecord()
           Dim _where As SqlFilter = Nothing
           ' A Nothing or whitespace-only filter becomes no filter at all, so every record
           ' matches. Non-blank text is passed on as raw SQL.
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If

           Dim join As BaseFilter = Nothing

           ' This form has no join. The third argument to GetRecordList is always Nothing in this
           ' class.
           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, _where, Nothing, orderBy, pageIndex, pageSize)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal [where] As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DepartmentsRecord()
           Dim _where As SqlFilter = Nothing
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If

           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, _where, Nothing, orderBy, pageIndex, pageSize)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       ''' <summary>
       ''' 'This provides access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <param name="orderBy">
       ''' 	An OrderBy object that defines how the results will be ordered.
       ''' </param>
       ''' <param name="pageIndex">
       ''' 	Which page of the results to return (assuming pageSize number of records per page).
       ''' </param>
       ''' <param name="pageSize">
       ''' 	The number of records in a "page" of data.
       ''' </param>
       ''' <returns><c>DepartmentsRecord[]</c></returns>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DepartmentsRecord()
           ' The WhereClause overloads call where.GetFilter directly, so where must not be
           ' Nothing. Passing Nothing raises a NullReferenceException before any query runs.
           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(Nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DepartmentsRecord()
           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As DepartmentsRecord()
           ' totalRecords is filled with the full match count, independent of pageIndex and
           ' pageSize. This lets the caller compute the page count, e.g. 45 matches at 10 per
           ' page gives 5 pages.
           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(Nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize, totalRecords)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As DepartmentsRecord()
           Dim _recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize, totalRecords)
           Return CType(_recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
       End Function

       Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer
           Return CType(DepartmentsTable.Instance.GetCountResponseForPost(DepartmentsTable.Instance.TableDefinition, selectCols, join, finalFilter), Integer)
       End Function

       Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As ArrayList
           Dim list As ArrayList = Nothing

           ' With no virtual table, the request goes to this table. isGetColumnValues is passed
           ' only on that path; the data-source path does not take it.
           If (IsNothing(table)) Then
               ' use the regular table.
               list = DepartmentsTable.Instance.GetRecordListResponseForPost(DepartmentsTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
           ElseIf (Not IsNothing(table)) Then
               ' Use the virtual table (from the data source)
               list = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
           End If

           Return list
       End Function

       ''' <summary>
       ''' 'This method is created for easy DNA from HTML Table'
       ''' </summary>
       ''' <returns><c>int</c></returns>
       Public Shared Function GetRecordCount(ByVal [where] As String) As Integer
           Dim _where As SqlFilter = Nothing
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If
           ' A blank filter counts every record in the table.
           Return CType(DepartmentsTable.Instance.GetRecordListCount(Nothing, _where, Nothing, Nothing), Integer)
       End Function

       Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As String) As Integer
           Dim _where As SqlFilter = Nothing
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If
           Return CType(DepartmentsTable.Instance.GetRecordListCount(join, _where, Nothing, Nothing), Integer)
       End Function

       ''' <summary>
       ''' 'This method is created for easy DNA from HTML Table'
       ''' </summary>
       ''' <returns><c>int</c></returns>
       Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
           Return CType(DepartmentsTable.Instance.GetRecordListCount(Nothing, where.GetFilter, Nothing, Nothing), Integer)
       End Function

       Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
           Return CType(DepartmentsTable.Instance.GetRecordListCount(join, where.GetFilter, Nothing, Nothing), Integer)
       End Function

       ''' <summary>
       ''' 'This provides access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <returns><c>DepartmentsRecord</c></returns>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetRecord(ByVal [where] As String) As DepartmentsRecord
           Dim orderBy As OrderBy = Nothing
           Return GetRecord([where], orderBy)
       End Function

       Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal [where] As String) As DepartmentsRecord
           Dim orderBy As OrderBy = Nothing
           Return GetRecord(join, [where], orderBy)
       End Function

       ''' <summary>
       ''' 'This provides access to DepartmentsRecord objects via a wrapper class, instead of having to use DataSet Rows and Columns'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <param name="orderBy">
       ''' 	An OrderBy object that defines how the results will be ordered.
       ''' </param>
       ''' <returns><c>DepartmentsRecord</c></returns>
       Public Shared Function GetRecord(ByVal [where] As String, ByVal orderBy As OrderBy) As DepartmentsRecord
           Dim _where As SqlFilter = Nothing
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If

           Dim join As BaseFilter = Nothing
           ' Page 0 with size 1 fetches at most one row. With no orderBy, which of several
           ' matching rows is returned is left to the database.
           Dim recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, _where, Nothing, orderBy, 0, 1)
           Dim rec As DepartmentsRecord = Nothing
           ' No match returns Nothing rather than throwing.
           If recList.Count > 0 Then
               rec = CType(recList(0), DepartmentsRecord)
           End If

           Return rec
       End Function

       Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal [where] As String, ByVal orderBy As OrderBy) As DepartmentsRecord
           Dim _where As SqlFilter = Nothing
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If

           Dim recList As ArrayList = DepartmentsTable.Instance.GetRecordList(join, _where, Nothing, orderBy, 0, 1)
           Dim rec As DepartmentsRecord = Nothing
           If recList.Count > 0 Then
               rec = CType(recList(0), DepartmentsRecord)
           End If

           Return rec
       End Function

       'Simplified GetPage Method.
       Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
           ' maxItems is used as the page size for page 0, so at most maxItems values are
           ' returned.
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
           selection.AddColumn(col)
           Return DepartmentsTable.Instance.GetColumnValues(selection, Nothing, where.GetFilter, Nothing, orderBy, 0, maxItems)
       End Function

       'Simplified GetPage Method.
       Public Shared Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
           selection.AddColumn(col)
           Return DepartmentsTable.Instance.GetColumnValues(selection, join, where.GetFilter, Nothing, orderBy, 0, maxItems)
       End Function

       ''' <summary>
       ''' 'This is used to create the DataTable for the KeylessDepartments.aspx. It is created to avoid having the XXXTable become bloated from the DataTable.Merge function. Instead this function an XXXRecord[] in a DataTable without recourse to another DataTable.Merge Function'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being retrieved from the database.
       ''' </param>
       ''' <returns><c>DataTable </c></returns>
       ''' <remarks>It is functionally identical to the Merge function.
       ''' </remarks>
       Public Shared Function GetDataTable(ByVal [where] As String) As DataTable
           ' The whole matching set is loaded into records before the DataTable is built, since
           ' no page limit is applied.
           Dim recs() As DepartmentsRecord = GetRecords([where])
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal [where] As String) As DataTable
           Dim recs() As DepartmentsRecord = GetRecords(join, [where])
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       ''' <returns><c>DataTable</c></returns>
       Public Shared Function GetDataTable(ByVal [where] As String, ByVal orderBy As OrderBy) As DataTable
           Dim recs() As DepartmentsRecord = GetRecords([where], orderBy)
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal [where] As String, ByVal orderBy As OrderBy) As DataTable
           Dim recs() As DepartmentsRecord = GetRecords(join, [where], orderBy)
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       ''' <returns><c>DataTable</c></returns>
       Public Shared Function GetDataTable(ByVal [where] As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
           Dim recs() As DepartmentsRecord = GetRecords([where], orderBy, pageIndex, pageSize)
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal [where] As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
           Dim recs() As DepartmentsRecord = GetRecords(join, [where], orderBy, pageIndex, pageSize)
           Return DepartmentsTable.Instance.CreateDataTable(recs, Nothing)
       End Function

       ''' <summary>
       ''' 'Deletes the records of the Departments table that match the where clause.'
       ''' </summary>
       ''' <param name="where">
       ''' 	A WhereClause that has been defined to filter records being deleted.
       ''' </param>
       Public Shared Sub DeleteRecords(ByVal [where] As String)
           ' A Nothing string compares equal to "" here, so both Nothing and an empty filter
           ' return at this point. Together with the Trim check below, this method never deletes
           ' with an empty filter, unlike Export and GetRecords, which treat an empty filter as
           ' "all rows".
           If [where] = Nothing Then
               Return
           End If
           If [where].Trim = "" Then
               Return
           End If
           Dim _where As SqlFilter = New SqlFilter([where])
           DepartmentsTable.Instance.DeleteRecordList(_where)
       End Sub

       Public Shared Function [Export](ByVal [where] As String) As String
           Dim _where As SqlFilter = Nothing
           ' An empty or blank filter leaves _where as Nothing, so the export covers every record
           ' in the table.
           If (Not [where] Is Nothing) AndAlso ([where].Trim <> "") Then
               _where = New SqlFilter([where])
           End If
           Return DepartmentsTable.Instance.ExportRecordData(_where)
       End Function

       Public Shared Function [Export](ByVal where As WhereClause) As String
           Dim filter As BaseFilter = Nothing
           ' Unlike the other WhereClause overloads, this one accepts Nothing and then exports
           ' every record.
           If Not where Is Nothing Then
               filter = where.GetFilter
           End If

           Return DepartmentsTable.Instance.ExportRecordData(filter)
       End Function

       ''' <summary>
       ''' Sum and count are returned as strings. pageIndex and pageSize restrict the rows that
       ''' feed the aggregate.
       ''' </summary>
       Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
           selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.SUM)
           Return DepartmentsTable.Instance.GetColumnStatistics(selection, Nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
       End Function

       Public Shared Function GetSum(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
           selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.SUM)
           Return DepartmentsTable.Instance.GetColumnStatistics(selection, join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
       End Function

       Public Shared Function [GetCount](ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
           selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.COUNT)
           Return DepartmentsTable.Instance.GetColumnStatistics(selection, Nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
       End Function

       Public Shared Function [GetCount](ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim selection As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
           selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.COUNT)
           Return DepartmentsTable.Instance.GetColumnStatistics(selection, join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
       End Function

       ''' <summary>
       ''' 'This method returns the table definition for the table columns and relationships'
       ''' </summary>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetColumns() As BaseColumn()
           Return DepartmentsTable.Instance.TableDefinition.Columns
       End Function

       Public Shared Function GetColumnList() As ColumnList
           Return DepartmentsTable.Instance.TableDefinition.ColumnList
       End Function

       ''' <summary>
       ''' 'This method is used to create a new Record for the Departments table'
       ''' </summary>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function CreateNewRecord() As IRecord
           Return DepartmentsTable.Instance.CreateRecord()
       End Function

       Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
           Return DepartmentsTable.Instance.CreateRecord(tempId)
       End Function

       Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
           Dim column As BaseColumn = GetColumn(columnName)
           ' An unknown column name counts as read-only, so callers never try to write to a
           ' column that cannot be found.
           Return IsNothing(column) OrElse column.IsValuesReadOnly
       End Function

       Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
           Dim col As BaseColumn
           ' This looks the column up by its unique name; GetColumnByName below uses the internal
           ' name. The two are not interchangeable.
           col = DepartmentsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
           Return col
       End Function

       Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn
           Dim col As BaseColumn
           col = DepartmentsTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
           Return col
       End Function

       Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As DepartmentsRecord
           ' bMutable is passed straight to GetRecordData. A missing key surfaces as whatever
           ' GetRecordData does; DoesRecordExist relies on it throwing.
           Return CType(DepartmentsTable.Instance.GetRecordData(id, bMutable), DepartmentsRecord)
       End Function

       Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As DepartmentsRecord
           Return CType(DepartmentsTable.Instance.GetRecordData(id, bMutable), DepartmentsRecord)
       End Function

       'NewRecord for Primary key.
       Public Function NewRecord(ByVal NameValue As String, ByVal ImageValue As String, ByVal PhotoValue As String) As BaseClasses.Data.KeyValue
           ' ID0 is not set here. The key is read only after Create, so it reflects what Create
           ' stored.
           Dim _PrimaryKeyRecord As IPrimaryKeyRecord = Me.CreateRecord()

           _PrimaryKeyRecord.SetString(NameValue, Me.NameColumn)
           _PrimaryKeyRecord.SetString(ImageValue, Me.ImageColumn)
           ' Photo is an image column but is written through SetString, so PhotoValue must be in
           ' the string form that column accepts.
           _PrimaryKeyRecord.SetString(PhotoValue, Me.PhotoColumn)
           _PrimaryKeyRecord.Create()

           Return _PrimaryKeyRecord.GetID
       End Function

       ''' <summary>
       ''' Deletes a record from the Departments table by a composite primary key.'
       ''' </summary>
       ''' <param name="kv">
       ''' 	The primary key whose record to delete
       ''' </param>
       ''' <remarks>
       ''' </remarks>
       Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
           ' Removes one record identified by kv; GetKeyValue can build kv from a string or an
           ' array.
           DepartmentsTable.Instance.DeleteOneRecord(kv)
       End Sub

       Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
           ' Any exception from the lookup counts as "does not exist", including failures
           ' unrelated to the key itself. The fetched record is not used; only whether the call
           ' throws matters.
           Dim bRetVal As Boolean = True
           Try
               GetRecord(kv, False)
           Catch e As Exception
               bRetVal = False
           End Try
           Return bRetVal
       End Function

       ''' <summary>
       ''' Gets the parameters of the PrimaryKey.'
       ''' </summary>
       Public Shared Function GetPrimaryKeyColumns() As ColumnList
           ' Returns Nothing when the table definition has no primary key.
           If Not IsNothing(DepartmentsTable.Instance.TableDefinition.PrimaryKey) Then
               Return DepartmentsTable.Instance.TableDefinition.PrimaryKey.Columns
           End If
           Return Nothing
       End Function

       Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
           Dim kv As KeyValue = Nothing
           ' With no primary key defined, the method returns Nothing for any input.
           If Not IsNothing(DepartmentsTable.Instance.TableDefinition.PrimaryKey) Then
               Dim bCompositeKey As Boolean = False
               bCompositeKey = CType(DepartmentsTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey
               ' The array path is taken only when the key is composite and the caller passed an
               ' array. Every other case, including an array for a single-column key, goes
               ' through ParseValue and needs a value convertible to String.
               If bCompositeKey AndAlso key.GetType.IsArray Then
                   ' We have a composite key or a multi part key and multiple key values pass in.
                   ' This means we have a key value passed in as a string or multiple parts. First we try Enumerator
                   kv = New KeyValue()
                   Dim sKey As String = ""
                   Dim arKey As Array 'Using a generic array allows us to get any number of key values.
                   arKey = CType(key, Array) ' An Array of key values should be passed in to match the multiple key values in a composite key.
                   If Not (IsNothing(arKey)) Then
                       ' This array should have key values that are not null.
                       Dim iNoParts As Integer = arKey.Length
                       Dim columns As ColumnList = CType(DepartmentsTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
                       Dim iPart As Integer = 0
                       Dim col As BaseColumn
                       ' Array elements are matched to key columns by position, in
                       ' PrimaryKey.Columns order. For a two-column key, {"3", "7"} gives the
                       ' first column "3" and the second "7". A shorter array fails in GetValue.
                       ' Extra elements are ignored.
                       For Each col In CType(columns, IEnumerable)
                           Dim sPart As String = CStr(arKey.GetValue(iPart))
                           ' Virtual tables address key elements by UniqueName; all others use
                           ' InternalName. The KeyValue must match whichever form the table
                           ' lookup expects.
                           If DepartmentsTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
                               kv.AddElement(col.UniqueName, sPart)
                           Else
                               kv.AddElement(col.InternalName, sPart)
                           End If
                           iPart = iPart + 1
                       Next
                   End If
               Else
                   kv = DepartmentsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
               End If
           End If
           Return kv
       End Function

       ''' <summary>
       ''' 'Get DFKA formatted value based-on expand foreign key.'
       ''' </summary>
       ''' <remarks>
       ''' </remarks>
       Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String
           ' Only expandable foreign keys with a single column are resolved. Composite keys and
           ' columns that are not foreign keys return Nothing.
           Dim fk As ForeignKey = DepartmentsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
           If (fk Is Nothing) Then Return Nothing
           Dim formula As String = fk.PrimaryKeyDisplayColumns

           ' Only display formulas that begin with "=" are resolved. Any other value makes this
           ' method return Nothing.
           If (formula.Trim.StartsWith("=")) Then
               Dim tableName As String = fk.PrimaryKeyTableDefinition.TableCodeName
               ' Trim("="c) removes every leading and trailing '='. An optional "TableCode."
               ' prefix is then dropped without regard to case, so "= Departments.Name" becomes
               ' "Name".
               Dim variable As String = formula.Trim("="c).Trim()
               If (variable.StartsWith(tableName & ".", StringComparison.InvariantCultureIgnoreCase)) Then
                   variable = variable.Substring(tableName.Length + 1)
               End If

               Dim pkColumn As BaseColumn
               For Each pkColumn In fk.PrimaryKeyTableDefinition.Columns
                   ' This is a plain string comparison, which is case-sensitive under the default
                   ' Option Compare Binary. When the formula names exactly one parent column, the
                   ' value is formatted directly and no evaluator is built.
                   If variable = pkColumn.CodeName Then

                       Return rec.Format(pkColumn)
                   End If
               Next
               Dim strTableCode As String = fk.PrimaryKeyTableDefinition.TableCodeName
               ' Anything more complex than a single column reference is evaluated in full. rec
               ' is bound under the parent table's code name.
               Return EvaluateFormula(formula, rec, Nothing, strTableCode)
           End If
           Return Nothing
       End Function

       Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String
           ' The result is Nothing when no key, foreign key or "=" formula is available. It is ""
           ' when the formula applies but the parent record cannot be loaded.
           If keyValue Is Nothing Then Return Nothing
           Dim fk As ForeignKey = DepartmentsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
           If (fk Is Nothing) Then Return Nothing
           Dim formula As String = fk.PrimaryKeyDisplayColumns

           If (formula.Trim.StartsWith("=")) Then
               Dim tableName As String = fk.PrimaryKeyTableDefinition.TableCodeName
               Dim pkTable As PrimaryKeyTable = DatabaseObjects.GetTableObject(tableName)

               'Don't let it freak out on us if the record is not found!
               Dim pkRec As BaseRecord = Nothing

               ' A parent table that cannot be resolved, or a lookup that throws, leaves pkRec as
               ' Nothing. This gives an empty display value instead of an exception.
               If Not pkTable Is Nothing Then
                   Try
                       pkRec = CType(pkTable.GetRecordData(keyValue, False), BaseRecord)
                   Catch re As System.Exception
                       pkRec = Nothing
                   End Try
               End If

               If (pkRec Is Nothing) Then
                   Return ""
               End If

               Dim strTableCode As String = fk.PrimaryKeyTableDefinition.TableCodeName
               Dim variable As String = formula.Trim("="c).Trim()
               If (variable.StartsWith(strTableCode & ".", StringComparison.InvariantCultureIgnoreCase)) Then
                   variable = variable.Substring(strTableCode.Length + 1)
               End If

               Dim pkColumn As BaseColumn
               For Each pkColumn In fk.PrimaryKeyTableDefinition.Columns
                   If variable = pkColumn.CodeName Then
                       Return pkRec.Format(pkColumn)
                   End If
               Next
               ' The full formula is evaluated against the loaded parent record, bound under the
               ' parent table's code name.
               Return EvaluateFormula(formula, pkRec, formatPattern, tableName)
           End If
           Return Nothing
       End Function

       Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
           ' A new evaluator is built on every call, so variables never carry over between
           ' evaluations.
           Dim formulaEvaluator As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
           ' The record is registered as a formula variable only when one is supplied. name
           ' defaults to "", which is the key used when the caller passes none.
           If Not dataSourceForEvaluate Is Nothing Then
               formulaEvaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
           End If

           formulaEvaluator.DataSource = dataSourceForEvaluate
           Dim obj As Object = formulaEvaluator.Evaluate(formula)
           ' A Nothing result is returned as "", so callers never receive Nothing from this
           ' method.
           If obj Is Nothing Then
               Return ""
           End If

           ' A format is applied only when it is non-empty; otherwise the value's own ToString is
           ' used.
           If Not String.IsNullOrEmpty(format) Then
               Return Data.BaseFormulaUtilsGEN.Format(obj, format)
           End If
           Return obj.ToString()

       End Function

#End Region

   End Class
