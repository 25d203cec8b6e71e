Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports JobApplicationSystem.Data

''' <summary>
''' The generated superclass for the <see cref="RoleTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="RoleTable"></see> class.
''' </remarks>
''' <seealso cref="RoleTable"></seealso>
<Serializable()> _
Public Class BaseRoleTable
	Inherits PrimaryKeyTable
	
	
	''' <summary>
	''' Field initializers run before the constructor body, so this string is already loaded when
	''' Initialize is called from New.
	''' </summary>
	Private ReadOnly TableDefinitionString As String = JobApplicationSystem.Business.RoleDefinition.GetXMLString()

	Protected Sub New()
		Initialize()
	End Sub
	
	''' <summary>
	''' This runs during construction, so an override must call this base version or the table
	''' definition, adapter and column code names stay unset.
	''' </summary>
	Protected Overridable Sub Initialize()
		Dim tableDef As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)

		' The definition must exist and carry its class name before InitializeTableDefinition
		' fills it from the XML. The column list is built in that call, which is why the column
		' code names are set only at the end.
		Me.TableDefinition = New TableDefinition()
		Me.TableDefinition.TableClassName = Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.RoleTable")
		tableDef.InitializeTableDefinition(Me.TableDefinition)
		
		Me.ConnectionName = tableDef.GetConnectionName()
		Me.RecordClassName = Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.RoleRecord")
		Me.ApplicationName = "JobApplicationSystem"
	
		' The adapter takes the connection name read from the XML definition. Its metadata is
		' copied into the table definition only after the adapter exists.
		Me.DataAdapter = New JobApplicationSystem.Data.RoleSqlTable()
		CType(Me.DataAdapter, JobApplicationSystem.Data.RoleSqlTable).ConnectionName = Me.ConnectionName
		
		
		Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData


		' Column information
		RoleIDColumn.CodeName = "RoleID"
		RoleNameColumn.CodeName = "RoleName"
		
	End Sub
	
	
	
	''' <summary>
	''' The RoleID column.
	''' </summary>
	''' <value>An instance of the NumberColumn class.</value>
	''' <remarks>This column is available directly in the database by the same name.<br>It has the following description: </br></remarks>
	''' <seealso cref="NumberColumn"></seealso>

	public ReadOnly Property RoleIDColumn() As NumberColumn
	
		Get
			' Columns are looked up by position, so RoleID must stay first in the XML column list
			' and RoleName second. Reordering that list would break this cast.
			Return CType(Me.TableDefinition.ColumnList(0), NumberColumn)
		End Get

	End Property

	
	''' <summary>
	''' The shared accessors go through the RoleTable singleton, so every caller shares one table
	''' definition.
	''' </summary>
	Public Shared ReadOnly Property RoleID() As NumberColumn
		Get
			Return JobApplicationSystem.Business.RoleTable.Instance.RoleIDColumn
		End Get
	End Property
	

	
	''' <summary>
	''' The RoleName column.
	''' </summary>
	''' <value>An instance of the StringColumn class.</value>
	''' <remarks>This column is available directly in the database by the same name.<br>It has the following description: </br></remarks>
	''' <seealso cref="StringColumn"></seealso>

	public ReadOnly Property RoleNameColumn() As StringColumn
	
		Get
			Return CType(Me.TableDefinition.ColumnList(1), StringColumn)
		End Get

	End Property

	
	Public Shared ReadOnly Property RoleName() As StringColumn
		Get
			Return JobApplicationSystem.Business.RoleTable.Instance.RoleNameColumn
		End Get
	End Property
	


#Region " GetRecord Method(s) "
	
	' GetRecord methods
	
	
	''' <summary>
	''' Given a valid WHERE clause, this method will return all records that match the condition.
	''' </summary>
	''' <param name="where"> A valid SQL WHERE clause.</param>
	''' <returns>An array of <see cref="RoleRecord"></see> objects.</returns>
	''' <seealso cref="GetRecords(string, string, int, int)"></seealso>
	Public Shared Function GetRecords(ByVal where As String) As RoleRecord()
		' The page size 1073741824 (2^30) with page index 0 puts every matching row on a single
		' page, so these short overloads return all matches.
		Return GetRecords(where, Nothing, 0, 1073741824)
	End Function
	
	''' <param name="join">A valid SQL join. This is most often a table name, but can be a complex join expression.</param>
	''' <param name="where">A valid SQL WHERE clause.</param>
	''' <returns>An array of <see cref="RoleRecord"></see> objects.</returns>
	''' <seealso cref="GetRecords(string, string, int, int)"></seealso>
	''' <seealso cref="GetJoin"></seealso>
	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String) As RoleRecord()
		Return GetRecords(join, where, Nothing, 0, 1073741824)
	End Function
	
	
	''' <param name="orderBy">A valid SQL ORDER BY clause.</param>
	''' <inheritdoc cref="GetRecords(string, string, int, int)"/>
	Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As RoleRecord()
		Return GetRecords(where, orderBy, 0, 1073741824)
	End Function

	''' <inheritdoc cref="GetRecords(string, string, int, int)"/>
	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As RoleRecord()
		Return GetRecords(join, where, orderBy, 0, 1073741824)
	End Function
	
	''' <inheritdoc cref="GetRecords(string, string, int, int)"/>
	''' <param name="pageIndex">The index of the page to return.  Indexes start at 0.</param>
	''' <param name="pageSize">The size of the page to return.</param>
	Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, _
						 ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
		Dim sqlFilter As SqlFilter = Nothing
		' A Nothing, empty or whitespace-only clause means no filter, so every row is returned.
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
						
		Dim join As BaseFilter = Nothing
		
		
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, sqlFilter, Nothing, orderBy, pageIndex, pageSize)
		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
		
	End Function

	
	
	''' <inheritdoc cref="GetRecords(string, string, int, int)"/>
	''' <param name="join">A valid SQL join.  <i>This cannot reference any tables that are not defined as LEFT JOINS in the DataView.</i></param>
	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, _
							 ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
		Dim sqlFilter As SqlFilter = Nothing
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
						
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, sqlFilter, Nothing, orderBy, _
																		pageIndex, pageSize)

		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
	End Function
	
	Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, _
					             ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
		
		Dim join As BaseFilter = Nothing
		' This overload calls where.GetFilter() with no check, so where must not be Nothing.
		' Export(WhereClause) is the only WhereClause overload that accepts Nothing.
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
	End Function
	
	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
							 ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
		
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, _
																		pageIndex, pageSize)
		
		
		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
		
	End Function
	
	Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, _
					             ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords as Integer) As RoleRecord()
		
		Dim join As BaseFilter = Nothing
		' totalRecords is passed ByRef and receives the full match count, not just the size of the
		' returned page.
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
	End Function
	
	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
							 ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords as Integer) As RoleRecord()
		
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		
		Return CType(recList.ToArray(GetType(RoleRecord)), RoleRecord())
		
	End Function
	
	Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer
		return RoleTable.Instance.GetCountResponseForPost(RoleTable.Instance.TableDefinition, selectCols, join, finalFilter)
	End Function
	
	Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues as Boolean = false) As ArrayList
		Dim list As ArrayList = Nothing		    		
		' With no virtual table, the query runs against RoleTable. Otherwise the virtual table's
		' own data source answers, and isGetColumnValues is not passed on that path.
		If (IsNothing(table)) Then
			list = RoleTable.Instance.GetRecordListResponseForPost(RoleTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)		
		ElseIf (Not IsNothing(table)) Then
			list = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)		
		End If
		Return list
	End Function
	
#End Region

#Region " GetRecordCount Method(s) "
	
	Public Shared Function GetRecordCount(ByVal where As String) as Integer
		Dim sqlFilter As SqlFilter = Nothing
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
		' A blank clause counts every row in the table.
		Return RoleTable.Instance.GetRecordListCount(Nothing, sqlFilter, Nothing, Nothing)
	End Function
	
	
	Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As String) as Integer
		Dim sqlFilter As SqlFilter = Nothing
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
		Return RoleTable.Instance.GetRecordListCount(join, sqlFilter, Nothing, Nothing)
	End Function
	
	
	Public Shared Function GetRecordCount(ByVal where As WhereClause) as Integer
		' where must not be Nothing, because GetFilter is called on it directly.
		Return RoleTable.Instance.GetRecordListCount(Nothing, where.GetFilter(), Nothing, Nothing)
	End Function
	Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) as Integer
		Return RoleTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
	End Function
	
#End Region

#Region " GetRecord Method(s) "
	
	''' <param name="where">A valid SQL where clause.</param>
	''' <returns>Returns at most one record.  May return null if no records match.</returns>
	''' <seealso cref="GetRecord(string, OrderBy)"></seealso>
	Public Shared Function GetRecord(ByVal where As String) As RoleRecord
		Dim orderBy As OrderBy = Nothing
		
		Return GetRecord(where, orderBy)
	End Function
	
	''' <param name="join">A valid SQL join.</param>
	''' <param name="where">A valid SQL where clause.</param>
	''' <inheritdoc cref="GetRecord(string, OrderBy)"/>
	Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String) As RoleRecord
		Dim orderBy As OrderBy = Nothing
		
		Return GetRecord(join, where, orderBy)
	End Function
	
	
	
	''' <inheritdoc cref="GetRecords(string, OrderBy, int, int)"/>
	Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As RoleRecord
	
		Dim join As BaseFilter = Nothing
	
		Dim sqlFilter As SqlFilter = Nothing
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
				
				
		' Only page 0 of size 1 is fetched, so this returns the first row in orderBy order, or
		' Nothing when nothing matches. With no orderBy, which row comes first is left to the
		' database.
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, sqlFilter, Nothing, orderBy, 0, 1)
		Dim rec As RoleRecord = Nothing
		If recList.Count > 0 Then
			rec = CType(recList(0), RoleRecord)
		End If
		
		Return rec
	End Function
	
	''' <inheritdoc cref="GetRecords(string, OrderBy, int, int)"/>
	Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As RoleRecord
	
		
		Dim sqlFilter As SqlFilter = Nothing
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then 
			sqlFilter = New SqlFilter(where)
		End If
				
				
		' Same single-row fetch as the overload without a join. The result is Nothing when no row
		' matches.
		Dim recList As ArrayList = RoleTable.Instance.GetRecordList(join, sqlFilter, Nothing, orderBy, 0, 1)
		Dim rec As RoleRecord = Nothing
		If recList.Count > 0 Then
			rec = CType(recList(0), RoleRecord)
		End If
		
		Return rec
			
	End Function
		
#End Region

#Region "GetValues and GetValuesAdvanced"
	
	Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, true)
		selection.AddColumn(col)
		' maxItems caps how many values are returned, always starting from the first row.
		Return RoleTable.Instance.GetColumnValues(selection, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
	End Function
	
	Public Shared Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, true)
		selection.AddColumn(col)
		Return RoleTable.Instance.GetColumnValues(selection, join, where.GetFilter(), Nothing, orderBy, 0, maxItems)
	End Function
	
#End Region	

#Region "GetDataTable Methods"
	
	''' <inheritdoc cref="GetRecords(string)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal where As String) As DataTable
		Dim recs As RoleRecord() = GetRecords(where)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <inheritdoc cref="GetRecords(BaseFilter, string)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String) As DataTable
		Dim recs As RoleRecord() = GetRecords(join, where)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <inheritdoc cref="GetRecords(string, OrderBy)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
		Dim recs As RoleRecord() = GetRecords(where, orderBy)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <inheritdoc cref="GetRecords(BaseFilter, string, OrderBy)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As DataTable
		Dim recs As RoleRecord() = GetRecords(join, where, orderBy)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <inheritdoc cref="GetRecords(string, OrderBy, int, int)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, _
						 ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
		Dim recs As RoleRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <inheritdoc cref="GetRecords(BaseFilter, string, OrderBy, int, int)"/>
	''' <returns>Returns the records as a DataTable object.</returns>
	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, _
							 ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
		Dim recs As RoleRecord() = GetRecords(join, where, orderBy, pageIndex, pageSize)
		Return RoleTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	
#End Region

#Region " DeleteRecords Methods "

	Public Shared Sub DeleteRecords(ByVal where As String)
		' A Nothing or blank clause deletes nothing, unlike GetRecords and GetRecordCount, where a
		' blank clause selects every row. In VB, comparing a String to Nothing is also true for
		' "", so an empty string returns here.
		If where = Nothing Then
			Return
		End If
		
		If where.Trim() = "" Then
			Return
		End If
		Dim sqlFilter As BaseFilter = New SqlFilter(where)
		RoleTable.Instance.DeleteRecordList(sqlFilter)
	End Sub

#End Region	


#Region " Export Methods "

	Public Shared Function Export(ByVal where As String) As String
		Dim sqlFilter As SqlFilter = Nothing
		
		If (where IsNot Nothing AndAlso where.Trim() <> "") Then
			sqlFilter = New SqlFilter(where)       
		End If
		
		
		' A blank clause exports every row.
		Return RoleTable.Instance.ExportRecordData(sqlFilter)
	End Function
	
	Public Shared Function Export(ByVal where As WhereClause) As String
		Dim filter As BaseFilter = Nothing
		' A Nothing WhereClause is allowed here and exports every row.
		If where IsNot Nothing Then
			filter = where.GetFilter() 
		End If
                
		Return RoleTable.Instance.ExportRecordData(filter)
	End Function	
#End Region


#Region "GetSum and GetCount methods"

	Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	                                  ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		' The sum comes back as a String, computed over the requested page only.
		Return RoleTable.Instance.GetColumnStatistics(selection, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
	End Function
	
	Public Shared Function GetSum(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	                                 ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		
		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		Return RoleTable.Instance.GetColumnStatistics(selection, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
	End Function
	
	
	Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	                                  ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
	
		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		' The count comes back as a String, computed over the requested page only.
		Return RoleTable.Instance.GetColumnStatistics(selection, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
	End Function
	
	Public Shared Function GetCount(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	                                 ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

		Dim selection as SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, false)
		selection.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		Return RoleTable.Instance.GetColumnStatistics(selection, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
	
	End Function


#End Region	
#Region " The GetColumns and the GetColumnList methods "
	''' <summary>
	''' Returns an array of all of the columns in the table.
	''' </summary>
	Public Shared Function GetColumns() As BaseColumn()
		return RoleTable.Instance.TableDefinition.Columns
	End Function
	''' <summary>
	''' Returns a TableColumnCollection of all of the columns in the table.
	''' </summary>
	Public Shared Function GetColumnList() As ColumnList
		return RoleTable.Instance.TableDefinition.ColumnList
	End Function
#End Region

#Region " The CreateNewRecord methods "

	''' <summary>
	''' Creates a new <see cref="RoleRecord"></see> and inserts a corresponding row to the database table.
	''' </summary>
	''' <returns>A new record instance.</returns>
	''' <seealso cref="CreateNewRecord(string)"></seealso>
	''' <seealso cref="JobApplicationSystem.Business.RoleTable.CreateRecord(string)"></seealso>
	''' <seealso cref="JobApplicationSystem.Business.RoleRecord"></seealso>
	
	Public Shared Function CreateNewRecord() As IRecord
		Return RoleTable.Instance.CreateRecord()
	End Function
	
	''' <param name="tempID">An alphanumeric identifier used as the primary key for the record.<br>Instead of using an Int32 or Guid value to uniquely identify the record the developer calling this method
	''' is required to supply their own alphanumeric key.</br></param>
	''' <inheritdoc cref="CreateNewRecord()"/>
	Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
		Return RoleTable.Instance.CreateRecord(tempId)		
	End Function

#End Region

#Region " GetColumn and other misc methods"
	
	''' <summary>
	''' Returns true if the given column name is readonly.
	''' </summary>
	''' <param name="columnName">The name of the column to check.</param>
	Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
		Dim column As BaseColumn = GetColumn(columnName)
		' An unknown column name counts as read-only, so callers never try to write to a column
		' that does not exist.
		Return IsNothing(column) OrElse column.IsValuesReadOnly()
	End Function
	
	''' <summary>
	''' Returns a BaseColumn identified by the name provided. It must be the Unique Name of the column.
	''' </summary>
	''' <param name="uniqueColumnName">The unique name of this column.</param>
	''' <returns>A column in the table that has the name provided.</returns>
	Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
		' This matches only the unique name. GetColumnByName matches the internal name and returns
		' the first match.
		Dim col as BaseColumn = RoleTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
		Return col
	End Function
	
	''' <summary>
	''' Returns a BaseColumn identified by the name provided. If more than one column has the same name, the first one will be returned.
	''' </summary>
	''' <param name="name">The name of the column.</param>
	Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn	
		Dim col As BaseColumn = RoleTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
		Return col
	End Function
	
#End Region

#Region " GetRecord (for Web) "
	''' <summary>
	''' Gets a RoleRecord by the key value of the record.
	''' </summary>
	''' 
	''' <param name="id">The valid KeyValue of the current record for this table. It cannot be null.</param>
	Public Shared Function GetRecord(ID as String, ByVal bMutable As Boolean) As RoleRecord
              
		return CType(RoleTable.Instance.GetRecordData(ID, bMutable), RoleRecord)
		
	End Function

	''' <summary>
	''' Gets a RoleRecord by a KeyValue object that points to the record.
	''' </summary>
	Public Shared Function GetRecord(ID as KeyValue, ByVal bMutable As Boolean) As RoleRecord
              
		return CType(RoleTable.Instance.GetRecordData(ID, bMutable), RoleRecord)
		
	End Function
	
#End Region


#Region "NewRecord methods"
	''' <param name="RoleNameValue">A value between 0 and 255 characters long.</param>
	''' <see cref="CreateNewRecord()"></see>
	Public Overloads Function NewRecord(ByVal RoleNameValue As String) As KeyValue
		' The value is set before Create so it is part of the inserted row. RoleName is the only
		' value this method sets.
		Dim rec As IPrimaryKeyRecord = CType(CreateRecord(), IPrimaryKeyRecord)
		
		
		rec.SetString(RoleNameValue, RoleNameColumn)		

		rec.Create()

		' Returns the key of the record just created.
		Return rec.GetID()
	End Function


#End Region	

#Region " DeleteRecord methods "

	Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
		RoleTable.Instance.DeleteOneRecord(kv)
	End Sub

#End Region
	
#Region " RecordExists method "

	''' <summary>
	''' Any exception from the lookup counts as "does not exist", whatever its cause, including
	''' connection failures.
	''' </summary>
	Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
		Dim ret As Boolean = True
		Try
			GetRecord(kv, False)
		Catch e As Exception
			ret = False
		End Try
				
		return ret
		
	End Function

#End Region	

#Region " GetPrimaryKeyColumns	"

	Shared Function GetPrimaryKeyColumns() As ColumnList
		' Returns Nothing when the table defines no primary key.
		If Not IsNothing(RoleTable.Instance.TableDefinition.PrimaryKey) Then
			return CType(RoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
		Else 
			return Nothing
		End If
	End Function
#End Region

#Region " GetKeyValue helper method	"

	Shared Function GetKeyValue(ByVal key As Object) As KeyValue
		Dim ret As KeyValue = Nothing
		' Returns Nothing when the table has no primary key.
		If Not IsNothing(RoleTable.Instance.TableDefinition.PrimaryKey) Then
			Dim composite As Boolean = False
			composite = CType(RoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey
			'check to see if we have a composite key and the passed in key Is an array 
			If (composite AndAlso key.GetType().IsArray) Then 
				ret = New KeyValue() 
				Dim arr As String = "" 
				Dim objArray As Array = CType(key, Array) 
				If Not IsNothing(objArray) Then 
					Dim size As Integer = objArray.Length 
					Dim cols As ColumnList = CType(RoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
					Dim i As Integer = 0
					For Each col As BaseColumn In cols
						Dim val As String = CType(objArray.GetValue(i), String)
						' Virtual tables key their elements by the column's unique name. Other
						' tables use the internal name.
						If RoleTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
							ret.AddElement(col.UniqueName, val)
						Else
							ret.AddElement(col.InternalName, val)
						End If
						i = i + 1
					Next col 'for each key value
				End If
			Else 
				' When the key is not composite, or the value is not an array, the value is cast
				' to String and parsed as a single key.
				ret = RoleTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
			End If
		End If
		
		Return ret		
	End Function
	
#End Region	

#Region "GetDFKA methods"
	' helper method for the RecordControl
    ' it takes in a BaseRecord and a BaseColumn that is a FK in this record and returns the DFKA string
	Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String    
        ' first get the foreign key object from the table definition
        Dim fk As ForeignKey = RoleTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)        
        ' Nothing means the column has no expandable, non-composite foreign key, so there is no
        ' display text to build.
        If (fk Is Nothing) Then 
            Return Nothing
        End If        
        ' get the DFKA string from the foreign key    
        Dim dfkaString As String = fk.PrimaryKeyDisplayColumns
        
        ' Only display definitions starting with "=" are formulas. Any other definition returns
        ' Nothing here.
        If (dfkaString.Trim().StartsWith("=")) Then
            ' its a formula - parse it, replace {colname} with the value and return that
        	
        	Dim tableName As String = fk.PrimaryKeyTableDefinition.TableCodeName
			
        	' Trim removes "=" from both ends. For example, "= Role.RoleName" becomes
        	' "Role.RoleName".
        	Dim formula As String = dfkaString.Trim(new Char(){"="c}).Trim()        	
            ' strip the table name prefix from the formula
            If (formula.StartsWith(tableName + ".", StringComparison.InvariantCultureIgnoreCase)) Then 
            	' The table prefix is stripped case-insensitively. For example, "Role.RoleName"
            	' becomes "RoleName".
            	formula = formula.Substring(tableName.Length + 1)
            End If
                        
            ' If the formula is just a column name then return its formatted value.
            Dim col2 As BaseColumn
            For Each col2 In fk.PrimaryKeyTableDefinition.Columns
            	' This comparison is case-sensitive. A bare column code name is formatted from rec
            	' directly, without running the evaluator.
            	If (formula = col2.CodeName) Then
            		Return rec.Format(col2)
            	End If
            Next
            
            ' Otherwise defer to the other method to do the evaluation.
			Dim objTableName as String = fk.PrimaryKeyTableDefinition.TableCodeName
			' The evaluator receives the untrimmed definition, not the stripped formula. The table
			' code name is registered as the variable for rec, so a table-qualified reference can
			' still resolve.
			Return EvaluateFormula(dfkaString, rec, Nothing, objTableName)
            
        Else
            Return Nothing
        End If        
    End Function
    
	Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String	    
        ' A Nothing key returns Nothing before any lookup takes place.
        If (keyValue Is Nothing) Then 
            Return Nothing
        End If        
        ' first get the foreign key object from the table definition
        Dim fk As ForeignKey = RoleTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)        
        If (fk Is Nothing) Then 
            Return Nothing
        End If        
        ' get the DFKA string from the foreign key    
        Dim dfkaString As String = fk.PrimaryKeyDisplayColumns

        If (dfkaString.Trim().StartsWith("=")) Then
            Dim tableName As String = fk.PrimaryKeyTableDefinition.TableCodeName
            ' The linked record is loaded from the foreign key's target table by its code name.
            Dim pkTable As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableName), PrimaryKeyTable)
            Dim rec As BaseRecord = Nothing
            If (pkTable IsNot Nothing) Then
                Try
                    
                    ' Any failure while loading the record is treated as a missing record.
                    rec = CType(pkTable.GetRecordData(keyValue, False), BaseRecord)
                Catch 
                    rec = Nothing
                End Try
            End If
            If (rec Is Nothing) Then 
                ' An unknown key or unknown table gives "" rather than Nothing. Nothing is
                ' returned only when there is no foreign key or no formula.
                Return ""
            End If
        	
			Dim objTableName as String = fk.PrimaryKeyTableDefinition.TableCodeName        	
        	' Same trim-and-strip as the record overload. For example, "=Role.RoleName" becomes
        	' "RoleName".
        	Dim formula As String = dfkaString.Trim(new Char(){"="c}).Trim()        	
            ' strip the table name prefix from the formula
            If (formula.StartsWith(objTableName + ".", StringComparison.InvariantCultureIgnoreCase)) Then 
            	formula = formula.Substring(objTableName.Length + 1)
            End If

            ' If the formula is just a column name then return its formatted value.
            Dim col2 As BaseColumn
            For Each col2 In fk.PrimaryKeyTableDefinition.Columns
            	' A bare column name is formatted from the loaded linked record.
            	If (formula = col2.CodeName) Then
            		Return rec.Format(col2)
            	End If
            Next

            ' Otherwise defer to the other method to do the evaluation.
			Return EvaluateFormula(dfkaString, rec, formatPattern, tableName)
	    Else
	        Return Nothing
        End If        
    End Function
    
    Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate as BaseRecord = Nothing, Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
        ' A new evaluator is built for every call, so no variables carry over from one evaluation
        ' to the next.
        Dim eval as BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
        If dataSourceForEvaluate IsNot Nothing
           ' The record is registered under name, which is "" when the caller passes none. With no
           ' record, no variable is added.
           eval.Evaluator.Variables.Add(name, dataSourceForEvaluate)
        End If
        eval.DataSource = dataSourceForEvaluate
        Dim retVal As Object = eval.Evaluate(formula)
        ' A formula that evaluates to Nothing yields "".
        If retVal Is Nothing Then
            Return ""	
        End If
    	
		' A Nothing or empty format falls back to ToString on the result.
		If Not String.IsNullOrEmpty(format)
			Return BaseFormulaUtilsGEN.Format(retVal, format)
		Else
	       	Return retVal.ToString()
		End If
    End Function    
#End Region
End Class
