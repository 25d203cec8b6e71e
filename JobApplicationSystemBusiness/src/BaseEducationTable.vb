Option Strict Off
Option Explicit On

Imports BaseClasses
Imports BaseClasses.Data
Imports JobApplicationSystem.Data


''' <summary>
''' The generated superclass for the <see cref="EducationTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="EducationTable"></see> class.
''' </remarks>
''' <seealso cref="EducationTable"></seealso>

<System.Serializable()> _
Public Class BaseEducationTable
	Inherits BaseClasses.Data.PrimaryKeyTable

	''' <summary>
	''' Holds the XML table definition read once at construction. Initialize parses it each time it
	''' runs.
	''' </summary>
	Private ReadOnly TableDefinitionString As String

#Region "Constructor"

	''' <summary>
	''' Protected constructor for internal use only.
	''' </summary>
	''' <remarks>
	''' This constructor should be used in limited circumstances.  It is not intended to be used to obtain an instance of this class.  
	''' </remarks>

	Protected Sub New()
		' The definition string must be assigned before Initialize runs, because Initialize parses
		' it. The field is ReadOnly, so only a constructor can set it. An override of Initialize
		' can read it but cannot replace it.
		TableDefinitionString = EducationDefinition.GetXMLString()
		Initialize()
	End Sub 

	''' <summary>
	''' Initializes the table metadata.
	''' </summary>

	Protected Overridable Sub Initialize()
		' The order of these steps matters. TableDefinition must exist before
		' InitializeTableDefinition fills it. ConnectionName must be read before it is handed to
		' the adapter. The adapter must exist before its metadata is attached.
		Dim definition As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)
		TableDefinition = New TableDefinition
		' CreateQualifiedName puts the type name first and the assembly second, giving
		' "JobApplicationSystem.Business.EducationTable, JobApplicationSystem.Business".
		TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.EducationTable")
		definition.InitializeTableDefinition(TableDefinition)
		ConnectionName = definition.GetConnectionName
		RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.EducationRecord")
		ApplicationName = "JobApplicationSystem"
		DataAdapter = New EducationSqlTable
		' The connection name is copied into the adapter only after it has been read from the
		' definition, so the table and its adapter share one connection name.
		CType(DataAdapter, EducationSqlTable).ConnectionName = ConnectionName
		TableDefinition.AdapterMetaData = DataAdapter.AdapterMetaData
		' The CodeName assignments depend on ColumnList having been filled by
		' InitializeTableDefinition above. Moved earlier, the indexed accessors would not return
		' these columns.
		ID0Column.CodeName = "ID0"
		ApplicationIDColumn.CodeName = "ApplicationID"
		SchoolNameColumn.CodeName = "SchoolName"
		SchoolLocationColumn.CodeName = "SchoolLocation"
		AttendedFromColumn.CodeName = "AttendedFrom"
		AttendedToColumn.CodeName = "AttendedTo"
		CreditHoursCompletedColumn.CodeName = "CreditHoursCompleted"
		GraduateColumn.CodeName = "Graduate"
		MajorColumn.CodeName = "Major"
		MinorColumn.CodeName = "Minor"
	End Sub

#End Region 'Constructor


#Region "ID0"

	''' <summary>
	''' Metadata for the primary key column of the Education table.
	''' </summary>
	Public ReadOnly Property ID0Column() As BaseClasses.Data.NumberColumn
		Get
			' Every column accessor reads a fixed position in ColumnList, 0 through 9. The column
			' order in the XML definition must match these indexes. With Option Strict Off, the
			' element is converted to the declared column type at run time, so a reordered
			' definition fails with InvalidCastException rather than at compile time.
			Return MyBase.TableDefinition.ColumnList(0)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the ID0 column
	''' </summary>
	Public Shared ReadOnly Property ID0() As BaseClasses.Data.NumberColumn
		Get
			' The shared accessors always go through the EducationTable singleton, so every caller
			' sees the same column metadata objects.
			Return EducationTable.Instance.ID0Column
		End Get
	End Property

#End Region

#Region "ApplicationID"

	''' <summary>
	''' Metadata for the ApplicationID column of the Education table.
	''' </summary>
	Public ReadOnly Property ApplicationIDColumn() As BaseClasses.Data.NumberColumn
		Get
			Return MyBase.TableDefinition.ColumnList(1)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the ApplicationID column
	''' </summary>
	Public Shared ReadOnly Property ApplicationID() As BaseClasses.Data.NumberColumn
		Get
			Return EducationTable.Instance.ApplicationIDColumn
		End Get
	End Property

#End Region

#Region "SchoolName"

	''' <summary>
	''' Metadata for the SchoolName column of the Education table.
	''' </summary>
	Public ReadOnly Property SchoolNameColumn() As BaseClasses.Data.StringColumn
		Get
			Return MyBase.TableDefinition.ColumnList(2)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the SchoolName column
	''' </summary>
	Public Shared ReadOnly Property SchoolName() As BaseClasses.Data.StringColumn
		Get
			Return EducationTable.Instance.SchoolNameColumn
		End Get
	End Property

#End Region

#Region "SchoolLocation"

	''' <summary>
	''' Metadata for the SchoolLocation column of the Education table.
	''' </summary>
	Public ReadOnly Property SchoolLocationColumn() As BaseClasses.Data.StringColumn
		Get
			Return MyBase.TableDefinition.ColumnList(3)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the SchoolLocation column
	''' </summary>
	Public Shared ReadOnly Property SchoolLocation() As BaseClasses.Data.StringColumn
		Get
			Return EducationTable.Instance.SchoolLocationColumn
		End Get
	End Property

#End Region

#Region "AttendedFrom"

	''' <summary>
	''' Metadata for the AttendedFrom column of the Education table.
	''' </summary>
	Public ReadOnly Property AttendedFromColumn() As BaseClasses.Data.DateColumn
		Get
			Return MyBase.TableDefinition.ColumnList(4)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the AttendedFrom column
	''' </summary>
	Public Shared ReadOnly Property AttendedFrom() As BaseClasses.Data.DateColumn
		Get
			Return EducationTable.Instance.AttendedFromColumn
		End Get
	End Property

#End Region

#Region "AttendedTo"

	''' <summary>
	''' Metadata for the AttendedTo column of the Education table.
	''' </summary>
	Public ReadOnly Property AttendedToColumn() As BaseClasses.Data.DateColumn
		Get
			Return MyBase.TableDefinition.ColumnList(5)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the AttendedTo column
	''' </summary>
	Public Shared ReadOnly Property AttendedTo() As BaseClasses.Data.DateColumn
		Get
			Return EducationTable.Instance.AttendedToColumn
		End Get
	End Property

#End Region

#Region "CreditHoursCompleted"

	''' <summary>
	''' Metadata for the CreditHoursCompleted column of the Education table.
	''' </summary>
	Public ReadOnly Property CreditHoursCompletedColumn() As BaseClasses.Data.NumberColumn
		Get
			Return MyBase.TableDefinition.ColumnList(6)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the CreditHoursCompleted column
	''' </summary>
	Public Shared ReadOnly Property CreditHoursCompleted() As BaseClasses.Data.NumberColumn
		Get
			Return EducationTable.Instance.CreditHoursCompletedColumn
		End Get
	End Property

#End Region

#Region "Graduate"

	''' <summary>
	''' Metadata for the Graduate column of the Education table.
	''' </summary>
	Public ReadOnly Property GraduateColumn() As BaseClasses.Data.StringColumn
		Get
			Return MyBase.TableDefinition.ColumnList(7)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the Graduate column
	''' </summary>
	Public Shared ReadOnly Property Graduate() As BaseClasses.Data.StringColumn
		Get
			Return EducationTable.Instance.GraduateColumn
		End Get
	End Property

#End Region

#Region "Major"

	''' <summary>
	''' Metadata for the Major column of the Education table.
	''' </summary>
	Public ReadOnly Property MajorColumn() As BaseClasses.Data.StringColumn
		Get
			Return MyBase.TableDefinition.ColumnList(8)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the Major column
	''' </summary>
	Public Shared ReadOnly Property Major() As BaseClasses.Data.StringColumn
		Get
			Return EducationTable.Instance.MajorColumn
		End Get
	End Property

#End Region

#Region "Minor"

	''' <summary>
	''' Metadata for the Minor column of the Education table.
	''' </summary>
	Public ReadOnly Property MinorColumn() As BaseClasses.Data.StringColumn
		Get
			Return MyBase.TableDefinition.ColumnList(9)
		End Get
	End Property

	''' <summary>
	''' Shared accessor for the metadata for the Minor column
	''' </summary>
	Public Shared ReadOnly Property Minor() As BaseClasses.Data.StringColumn
		Get
			Return EducationTable.Instance.MinorColumn
		End Get
	End Property

#End Region


	''' <summary>
	''' Gets a collection of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetRecords(ByVal where As String ) As EducationRecord()
		' 1073741824 is 2^30. With page 0, this asks for every matching row, up to 1,073,741,824,
		' so the overloads without paging behave as unpaged.
		Return GetRecords (where, Nothing, 0, 1073741824)
	End Function 

	''' <summary>
	''' Gets a collection of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause and INNER JOIN.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String ) As EducationRecord()
		Return GetRecords (join, where, Nothing, 0, 1073741824)
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause with a ORDER BY clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	'''   
	'''   <example>
	'''   To order by OrderDate ascending and Freight descending:
	'''   <code>Order.GetRecords("OrderDate", "Freight DESC")</code>
	'''   </example>
	''' </remarks>

	Public Overloads Shared Function GetRecords(ByVal where As String , ByVal orderBy As BaseClasses.Data.OrderBy  ) As EducationRecord()
		Return GetRecords(where, orderBy, 0, 1073741824)
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause and INNER JOIN, with a ORDER BY clause.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	''' </remarks>

	Public Overloads Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String , ByVal orderBy As BaseClasses.Data.OrderBy  ) As EducationRecord()
		Return GetRecords(join, where, orderBy, 0, 1073741824)
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause with a ORDER BY clause.
	''' </summary>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	'''   
	'''   <example>
	'''   To order by OrderDate ascending and Freight descending:
	'''   <code>Order.GetRecords("OrderDate", "Freight DESC")</code>
	'''   </example>
	''' </remarks>

	Public Overloads Shared Function GetRecords(ByVal where As String , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()
		Dim join As BaseClasses.Data.BaseFilter 	
	Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
	' A Nothing or whitespace-only where leaves finalFilter as Nothing, so no filter is passed and
	' the query is not narrowed.
	If Not where Is Nothing AndAlso where.Trim <> "" Then
		finalFilter = New BaseClasses.Data.SqlFilter(where)
	End If

	join = Nothing

		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, finalFilter, Nothing, orderBy, pageIndex, pageSize)
		' ToArray with a type builds a typed EducationRecord array. An element that is not an
		' EducationRecord makes the conversion throw InvalidCastException.
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects using a SQL-style WHERE clause and INNER JOIN, with a ORDER BY clause.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	''' </remarks>

	Public Overloads Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()
		
	Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
	If Not where Is Nothing AndAlso where.Trim <> "" Then
		finalFilter = New BaseClasses.Data.SqlFilter(where)
	End If

		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, finalFilter, Nothing, orderBy, pageIndex, pageSize)
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects in a given WhereClause.
	''' </summary>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
		
	Public Overloads Shared Function GetRecords(ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy  , ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()
		
		Dim join As BaseClasses.Data.BaseFilter = Nothing

		' The WhereClause overloads call GetFilter on where, so where must not be Nothing. This
		' differs from the string overloads, which accept Nothing and blank.
		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects in a given WhereClause.
	''' </summary>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="join">The join to use in the query</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>

	Public Overloads Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()
		
		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects in a given WhereClause.
	''' </summary>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="totalRecords">Total number of records found using the filter</param>

	Public Overloads Shared Function GetRecords(ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy  , ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As EducationRecord()
		
		Dim join As BaseClasses.Data.BaseFilter = Nothing

		' totalRecords is passed by reference, so the value set by GetRecordList reaches the
		' caller alongside the requested page.
		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

	''' <summary>
	''' Gets an array of <see cref="EducationRecord"></see> objects in a given WhereClause.
	''' </summary>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="join">The join to use in the query</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <param name="pageSize">The size of a page</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <param name="totalRecords">Total number of records found using the filter</param>

	Public Overloads Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As EducationRecord()
		
		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		Return CType( recList.ToArray(GetType(EducationRecord)), EducationRecord())
	End Function 

			
	''' <summary>
	''' Returns the count of records filtered by the given parameters
	''' So the pattern of query ...POST returns result from the table
	''' PostGET Returns number of records
	''' </summary>
	''' <param name="selectCols">Selected columns to be passed</param>
	'''  <param name="join">The join filter to be passed</param>
	'''  <param name="finalFilter">Resolved filter to be passed</param>
	''' <returns></returns>

	Public Shared Function PostGetRecordCount(ByVal selectCols As BaseClasses.Data.SqlBuilderColumnSelection, ByVal join As BaseClasses.Data.BaseFilter, ByVal finalFilter As BaseClasses.Data.BaseFilter) As Integer
		' CInt narrows the count to Integer. A value outside the Integer range throws
		' OverflowException instead of wrapping.
		Return CInt(EducationTable.Instance.GetCountResponseForPost(EducationTable.Instance.TableDefinition, selectCols, join, finalFilter))
	End Function

	''' <summary>
	''' Returns the list of records in ArrayList
	''' So the pattern of query ...POST returns result from the table
	''' POSTGET Returns ArrayList
	''' </summary>
	''' <param name="requestedSelection">Requested columns</param>
	'''  <param name="workingSelection">Selected columns</param>
	'''  <param name="distinctSelection">Distinct columns if any</param>
	'''  <param name="join">Join Filter</param>
	'''  <param name="filter">filter</param>
	'''  <param name="groupBy">Group by columns</param>
	'''  <param name="sortOrder">Order by</param>
	'''  <param name="startIndex">Start index</param>
	'''  <param name="count">Page count</param>
	'''  <param name="totalCount">total count of records</param>
	'''  <param name="fromDataSource">From data source</param>
	'''  <param name="table">The key less virtual table in case of data source post</param>
	'''  <param name="isGetColumnValues">This flag is true in case of GetColumnValues calls to get ArrayList of records</param>
	'''  <returns>ArrayList</returns>

	Public Shared Function PostGetRecordList(ByVal requestedSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal workingSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal distinctSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal join As BaseClasses.Data.BaseFilter, ByVal filter As BaseClasses.Data.BaseFilter, ByVal groupBy As BaseClasses.Data.GroupBy, ByVal sortOrder As BaseClasses.Data.OrderBy, ByVal startIndex As Integer, ByVal count As Integer, 
	ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As BaseClasses.Data.KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As ArrayList
		Dim orgRecList As ArrayList = Nothing
		' With no keyless virtual table, the query runs against this table's own definition.
		' Otherwise the supplied table answers from its data source, using the same selection,
		' filter, grouping, sort and paging arguments.
		If IsNothing(table) Then
			orgRecList = EducationTable.Instance.GetRecordListResponseForPost(EducationTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
		ElseIf Not IsNothing(table) Then
			orgRecList =  table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
		End If
		Return orgRecList
	End Function

	''' <summary>
	''' Gets the count of records using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetRecordCount(ByVal where As String) As Integer
		Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			finalFilter = New BaseClasses.Data.SqlFilter(where)
		End If
		' As in GetRecords, a Nothing or blank where counts every row of the table.
		Return CInt(EducationTable.Instance.GetRecordListCount(Nothing, finalFilter,Nothing,Nothing))
	End Function

	''' <summary>
	''' Gets the count of records using a SQL-style WHERE clause and INNER JOIN.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving the count.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String ) As Integer
		Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			finalFilter = New BaseClasses.Data.SqlFilter(where)
		End If
		Return CInt(EducationTable.Instance.GetRecordListCount(join, finalFilter,Nothing,Nothing))
	End Function

	''' <summary>
	''' Gets the count of records conforming to the where clause.
	''' </summary>
	''' <param name="where">Filter</param>
	''' <returns>int - count</returns>

	Public Overloads Shared Function GetRecordCount(ByVal where As BaseClasses.Data.WhereClause) As Integer
		
		' where must not be Nothing here, since GetFilter is called on it directly.
		Return CInt(EducationTable.Instance.GetRecordListCount(Nothing, where.GetFilter(),Nothing,Nothing))
	End Function

	''' <summary>
	''' Gets the count of records conforming to the where clause.
	''' </summary>
	''' <param name="where">Filter</param>
	''' <param name="join">Join</param>
	''' <returns>int - count</returns>

	Public Overloads Shared Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer
		
		Return CInt(EducationTable.Instance.GetRecordListCount(join, where.GetFilter(),Nothing,Nothing))
	End Function

	''' <summary>
	''' Gets a single record using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to get the record.</param>
	'''<remarks>If more than one record is returned by the filter, only the first will be returned.</remarks>

	Public Overloads Shared Function GetRecord(ByVal where As String) As EducationRecord
		 Dim orderBy As OrderBy = Nothing
		
		Return GetRecord(where, orderBy)
	End Function

	''' <summary>
	''' Gets a single record using a SQL-style WHERE clause and INNER JOIN.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving the record.</param>
	''' <param name="where">The SQL-style WHERE clause to use to get the record.</param>
	'''<remarks>If more than one record is returned by the filter, only the first will be returned.</remarks>

	Public Overloads Shared Function GetRecord(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As EducationRecord
		 Dim orderBy As OrderBy = Nothing
		
		Return GetRecord(join, where, orderBy)
	End Function

	''' <summary>
	''' Gets a single record using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to get the record.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	'''<remarks>If more than one record is returned by the filter, only the first will be returned.</remarks>

	Public Overloads Shared Function GetRecord(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy ) As EducationRecord
		Dim join As BaseClasses.Data.BaseFilter 	
	Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
	If Not where Is Nothing AndAlso where.Trim <> "" Then
		finalFilter = New BaseClasses.Data.SqlFilter(where)
	End If

	join = Nothing
		' Page 0 with size 1 fetches at most one row. Without an orderBy, SQL guarantees no row
		' order, so which matching row comes back is not fixed.
		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, finalFilter, Nothing, orderBy, 0, 1)
	Dim retRec As EducationRecord = Nothing
	' No match returns Nothing rather than throwing, so callers must test the result.
	If recList.Count > 0 Then
		retRec = CType(recList(0), EducationRecord)
	End If
	Return retRec

	End Function

	''' <summary>
	''' Gets a single record using a SQL-style WHERE clause and INNER JOIN.
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving the record.</param>
	''' <param name="where">The SQL-style WHERE clause to use to get the record.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	'''<remarks>If more than one record is returned by the filter, only the first will be returned.</remarks>

	Public Overloads Shared Function GetRecord(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy ) As EducationRecord
		
	Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
	If Not where Is Nothing AndAlso where.Trim <> "" Then
		finalFilter = New BaseClasses.Data.SqlFilter(where)
	End If

		Dim recList As ArrayList = EducationTable.Instance.GetRecordList(join, finalFilter, Nothing, orderBy, 0, 1)
	Dim retRec As EducationRecord = Nothing
	If recList.Count > 0 Then
		retRec = CType(recList(0), EducationRecord)
	End If
	Return retRec

	End Function

	''' <summary>
	'''	 Gets an array of the Values for this column in all records conforming to the WhereClause
	''' </summary>
	''' <param name="col">The column to be selected.</param>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	''' <param name="maxItems">An upper-limit (Top) of the number of values to retrieve.</param>
	''' <returns>String[]</returns>

	Public Overloads Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause     , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal maxItems As Integer) As String()
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(false, True)
		cols.AddColumn(col)
		
		' maxItems is used as the page size, with the page index fixed at 0. That makes it a cap
		' on how many values come back.
		Return EducationTable.Instance.GetColumnValues(cols, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
	End Function

	''' <summary>
	'''	 Gets an array of the Values for this column in all records conforming to the WhereClause
	''' </summary>
	''' <param name="col">The column to be selected.</param>
	''' <param name="join">The join to use in the query.</param>
	''' <param name="where">An instance of <see cref="BaseClasses.Data.WhereClause"></see> used to filter records.</param>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	''' <param name="maxItems">An upper-limit (Top) of the number of values to retrieve.</param>
	''' <returns>String[]</returns>

	Public Overloads Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal maxItems As Integer) As String()
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(false, True)
		cols.AddColumn(col)
		
		Return EducationTable.Instance.GetColumnValues(cols, join, where.GetFilter(), Nothing, orderBy, 0, maxItems)
	End Function

	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects.
	''' </remarks>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetDataTable(ByVal where As String) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(where)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function

	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause and INNER JOIN.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects.
	''' </remarks>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>

	Public Overloads Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(join, where)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function

	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause and ORDER BY clauses.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects. 
	''' </remarks>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	'''   
	'''   <example>
	'''   To order by OrderDate ascending and Freight descending:
	'''   <code>Order.GetDataTable("OrderDate", "Freight DESC")</code>
	'''   </example>
	''' </remarks>

	Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy ) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(where, orderBy)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function

	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause and ORDER BY clauses.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects.
	''' </remarks>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	''' </remarks>

	Public Overloads Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy ) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(join, where, orderBy)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function
	
	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause and ORDER BY clauses.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects.
	''' </remarks>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <param name="pageIndex">The page of records to return</param>
 	''' <param name="pageSize">The size of a page.</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	''' </remarks>       

	Public Overloads Shared Function GetDataTable(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function

	''' <summary>
	''' Gets a DataTable using a SQL-style WHERE clause, INNER JOIN, and ORDER BY clauses.
	''' </summary>
	'''<remarks>
	''' Use caution with this method! DataTables are very memory-inefficient, especially when
	''' compared to data readers or arrays of business objects.
	''' </remarks>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="where">The SQL-style WHERE clause to use to filter records.</param>
	''' <param name="orderBy">The SQL-style ORDER BY clause to use to sort records.</param>
	''' <param name="pageSize">The size of a page.</param>
	''' <param name="pageIndex">The page of records to return</param>
	''' <remarks>
	'''   <para>The syntax of the <i>orderBy</i> parameter is most-often a CSV list of column names, 
	'''   with a "DESC" suffix if you want to reverse the ordering for that column.</para>
	''' </remarks>

	Public Overloads Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As System.Data.DataTable 
		Dim recs As EducationRecord() = GetRecords(join, where, orderBy, pageIndex, pageSize)
		Return  EducationTable.Instance.CreateDataTable(recs, Nothing)
	End Function

	''' <summary>
	''' Deletes all records using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to select the records to delete.</param>

	Public Shared Sub DeleteRecords(ByVal where As String)
		' A Nothing, empty or blank where deletes nothing at all. In Visual Basic, comparing a
		' string to Nothing with = is also True for "", and the Trim test catches whitespace. This
		' is the opposite of GetRecords, GetRecordCount and Export, where a blank where means no
		' filter. Keep this guard so an empty clause can never reach DeleteRecordList unfiltered.
		If where = Nothing Then
		Else
			If where.Trim = "" Then
			Else
				Dim finalFilter As BaseClasses.Data.SqlFilter = New BaseClasses.Data.SqlFilter(where)
				EducationTable.Instance.DeleteRecordList(finalFilter)
			End If
		End If
	End Sub

	''' <summary>
	''' Exports all records using a SQL-style WHERE clause.
	''' </summary>
	''' <param name="where">The SQL-style WHERE clause to use to select the records to export.</param>

	Public Overloads  Shared Function [Export](ByVal where As String) As String
		Dim finalFilter As BaseClasses.Data.SqlFilter = Nothing
		' A Nothing or blank where passes no filter to ExportRecordData. This is unlike
		' DeleteRecords, where the same input does nothing.
		If Not where Is Nothing AndAlso where.Trim <> "" Then
			finalFilter = New BaseClasses.Data.SqlFilter(where)
		End If
		Return EducationTable.Instance.ExportRecordData(finalFilter)
	
	End Function  

	''' <summary>
	''' Exports all records conforming to the where clause
	''' </summary>
	''' <param name="where">where filter</param>
	''' <returns>String</returns>

	Public Overloads Shared Function [Export](ByVal where As BaseClasses.Data.WhereClause) As String
		Dim finalFilter As BaseClasses.Data.BaseFilter = Nothing
		' This overload accepts a Nothing WhereClause and then exports with no filter. The other
		' WhereClause overloads would throw on it.
		If Not where Is Nothing Then
			finalFilter = where.GetFilter
		End If
		Return EducationTable.Instance.ExportRecordData(finalFilter)
	End Function

	''' <summary>
	''' Gets a Sum using the specified WhereClause, OrderBy and Pagesize. 
	''' </summary>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	'''	<param name="col">The column to sum.</param>
	'''	<param name="where">The WhereClause to constrain the IDs selected.</param>
	''' <returns>String</returns>

	Public Overloads Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause     , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)		
		cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
	
		' The sum comes back as a String, and the paging arguments are passed through to
		' GetColumnStatistics together with the filter.
		Return EducationTable.Instance.GetColumnStatistics(cols, Nothing, where.GetFilter(),Nothing,orderBy, pageIndex, pageSize)
	End Function 

	''' <summary>
	''' Gets a Sum using the specified WhereClause, OrderBy and Pagesize. 
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	'''	<param name="col">The column to sum.</param>
	'''	<param name="where">The WhereClause to constrain the IDs selected.</param>
	''' <returns>String</returns>

	Public Overloads Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause     , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)		
		cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
	
		Return EducationTable.Instance.GetColumnStatistics(cols, join, where.GetFilter(),Nothing,orderBy, pageIndex, pageSize)
	End Function 

	''' <summary>
	''' Gets a Count using the specified WhereClause, OrderBy and Pagesize. 
	''' </summary>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	'''	<param name="col">The column to count.</param>
	'''	<param name="where">The WhereClause to constrain the IDs selected.</param>
	''' <returns>String</returns>

	Public Overloads Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause     , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)		
		' Same shape as GetSum, but the column is added with the Count operation. The result is
		' likewise returned as a String.
		cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
	
		Return EducationTable.Instance.GetColumnStatistics(cols, Nothing, where.GetFilter(),Nothing,orderBy, pageIndex, pageSize)
	End Function 

	''' <summary>
	''' Gets a Count using the specified WhereClause, OrderBy and Pagesize. 
	''' </summary>
	''' <param name="join">The INNER JOIN to use when retrieving records.</param>
	''' <param name="orderBy">The ORDER BY clause to use to sort records.</param>
	'''	<param name="col">The column to count.</param>
	'''	<param name="where">The WhereClause to constrain the IDs selected.</param>
	''' <returns>String</returns>

	Public Overloads Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause     , ByVal orderBy As BaseClasses.Data.OrderBy , ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		Dim cols As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)		
		cols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
	
		Return EducationTable.Instance.GetColumnStatistics(cols, join, where.GetFilter(),Nothing,orderBy, pageIndex, pageSize)
	End Function 

	''' <summary>
	''' Gets the columns.
	''' </summary>

	Public Overloads Shared Function GetColumns() As BaseClasses.Data.BaseColumn()
		Return EducationTable.Instance.TableDefinition.Columns
	End Function

	''' <summary>
	''' Gets the column list.
	''' </summary>

	Public Overloads Shared Function GetColumnList() As BaseClasses.Data.ColumnList
		Return EducationTable.Instance.TableDefinition.ColumnList
	End Function

	''' <summary>
	''' Creates a new instance of the <see cref="BaseClasses.Data.BaseRecord"></see> class that can be added to this table.
	''' </summary>

	Public Overloads Shared Function CreateNewRecord() As BaseClasses.IRecord
		Return EducationTable.Instance.CreateRecord()
	End Function

	''' <summary>
	''' Creates a new instance of the <see cref="BaseClasses.Data.BaseRecord"></see> class that can be added to this table, assigning a temporary ID.
	''' </summary>

	Public Overloads Shared Function CreateNewRecord(ByVal tempId As String) As BaseClasses.IRecord
		Return EducationTable.Instance.CreateRecord(tempId)
	End Function

	''' <summary>
	''' Checks whether the given column name represents is a read-only column
	''' in the Education table.
	''' </summary>
	''' <param name="columnName">The name of the column to check</param>
	''' <returns>True if the column given by <c>columnName</c> is read-only,
	''' false otherwise</returns>
	Public Shared Function isReadOnlyColumn(columnName as String) As Boolean
		' An unknown column name is reported as read-only, so callers never treat a name this
		' table cannot resolve as writable.
		Dim col as BaseClasses.Data.BaseColumn = GetColumn(columnName)
		If IsNothing(col) Then
			return True
		End If
		Return col.IsValuesReadOnly
	End Function

	''' <summary>
	''' Gets a single column using the unique name of the column.
	''' </summary>
	''' <param name="uniqueColumnName">Unique name of the column in the form of Table.ColumnName.</param>
	''' <remarks>Returns Nothing if the column cannot be found.</remarks>
	''' <returns>The column specified by the name.</returns>

	Public Overloads Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseClasses.Data.BaseColumn
		' Lookup is by unique name in the Table.ColumnName form. Nothing is returned when no
		' column matches, and isReadOnlyColumn relies on that.
		Dim col As BaseClasses.Data.BaseColumn = EducationTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
		Return col
	End Function

	''' <summary>
	''' Gets a single column using the internal name of the column.
	''' </summary>
	''' <param name="name">Internal name of the column.</param>
	''' <remarks>Returns Nothing if the column cannot be found.</remarks>
	''' <returns>The column specified by the name.</returns>

	Public Overloads Shared Function GetColumnByName(ByVal name As String) As BaseClasses.Data.BaseColumn
		' Lookup is by internal name, not the Table.ColumnName form used by GetColumn. Passing one
		' kind of name to the other method finds nothing.
		Dim col As BaseClasses.Data.BaseColumn = EducationTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
		Return col
	End Function

	''' <summary>
	''' Gets a record by its primary key value.
	''' </summary>

	Public Overloads Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As EducationRecord
		Return (EducationTable.Instance.GetRecordData(id, bMutable))
	End Function

	''' <summary>
	''' Gets a record by its primary key value.
	''' </summary>

	Public Overloads Shared Function GetRecord(ByVal id As BaseClasses.Data.KeyValue, ByVal bMutable As Boolean) As EducationRecord
		Return (EducationTable.Instance.GetRecordData(id, bMutable))
	End Function

	'''<summary>
	''' Creates a record that represents a new row in the Education table.  Do not use the constructor for <see cref="EducationRecord"></see>; 
	'''use this method so that the framework can fully track the new instance.
	'''</summary>

	Public Function NewRecord( ApplicationIDValue As String, SchoolNameValue As String, SchoolLocationValue As String, AttendedFromValue As String, AttendedToValue As String, CreditHoursCompletedValue As String, GraduateValue As String, MajorValue As String, MinorValue As String) As BaseClasses.Data.KeyValue
		' ID0 is not assigned here. Only the nine data columns are set, and the key is read back
		' from the record once Create has run.
		Dim newRecord_ As BaseClasses.IPrimaryKeyRecord = CType(Me.CreateRecord(), BaseClasses.IPrimaryKeyRecord)

		' Every value, including dates and numbers, is passed as text through SetString.
		' Conversion to the column type happens inside the record.
		newRecord_.SetString(ApplicationIDValue, ApplicationIDColumn)
		newRecord_.SetString(SchoolNameValue, SchoolNameColumn)
		newRecord_.SetString(SchoolLocationValue, SchoolLocationColumn)
		newRecord_.SetString(AttendedFromValue, AttendedFromColumn)
		newRecord_.SetString(AttendedToValue, AttendedToColumn)
		newRecord_.SetString(CreditHoursCompletedValue, CreditHoursCompletedColumn)
		newRecord_.SetString(GraduateValue, GraduateColumn)
		newRecord_.SetString(MajorValue, MajorColumn)
		newRecord_.SetString(MinorValue, MinorColumn)
		newRecord_.Create()
		Return newRecord_.GetID
	End Function 

	''' <summary>
	''' Deletes a record from the Education table by its primary key.
	''' </summary>
	''' <param name="kv">The single- or multi-column primary key that uniquely identifies a record.</param>
	Public Shared Sub DeleteRecord(ByVal kv As BaseClasses.Data.KeyValue)
		EducationTable.Instance.DeleteOneRecord(kv)
	End Sub

	''' <summary>
	''' Checks the existence of a record in the Education table using a given key value
	''' </summary>
	''' <param name="kv">The key value used to check the existence of a record.</param>
	Public Shared Function DoesRecordExist(ByVal kv As BaseClasses.Data.KeyValue) As Boolean
		' Any exception thrown by GetRecord counts as "does not exist", including connection or
		' query failures. Existence is judged only by whether GetRecord throws; the returned
		' record is not inspected.
		Dim recordExists as Boolean = True
		Try
			' bMutable is False because the record is only fetched to test for it and is never
			' changed.
			GetRecord(kv, False)
		Catch ex As System.Exception
			recordExists = False
		End Try
		Return recordExists
	End Function

	''' <summary>
	''' Gets the columns that make up the primary key of the Education table.
	'''	</summary>
	''' <returns>A <see cref="BaseClasses.Data.ColumnList"></see> containing the primary key columns.</returns>
	Public Shared Function GetPrimaryKeyColumns() As BaseClasses.Data.ColumnList
		' Nothing is returned when the table definition carries no primary key.
		If (Not IsNothing(EducationTable.Instance.TableDefinition.PrimaryKey)) Then 
			Return CType(EducationTable.Instance.TableDefinition.PrimaryKey, BaseClasses.Data.BaseKey).Columns
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Returns a <see cref="BaseClasses.Data.KeyValue"></see> object with the primary key column(s) set to the values in the given array.
	'''	</summary>
	''' <returns>A <see cref="BaseClasses.Data.KeyValue"></see> object with the primary key column(s) set.</returns>
	Public Shared Function GetKeyValue(ByVal key As Object) As BaseClasses.Data.KeyValue
		Dim aKeyVal As BaseClasses.Data.KeyValue = Nothing
		If Not IsNothing(EducationTable.Instance.TableDefinition.PrimaryKey) Then 
			Dim compositeKey As Boolean = false
			compositeKey = CType(EducationTable.Instance.TableDefinition.PrimaryKey, BaseClasses.Data.BaseKey).IsCompositeKey
			' Element-wise building is used only when the table has a composite key and key is an
			' array. Every other case converts key to String and leaves the parsing to the key
			' definition. For a composite-key table, key must not be Nothing, because GetType is
			' called on it.
			If compositeKey AndAlso key.GetType.IsArray Then
				aKeyVal = New BaseClasses.Data.KeyValue
				
				Dim keyVal As String = ""
				' key is converted to Array only after the IsArray test above, so this conversion
				' cannot fail on a non-array key.
				Dim values As Array = CType(key, Array)
				If Not (IsNothing(values)) Then 
					Dim count As Integer = values.Length
					Dim columns As BaseClasses.Data.ColumnList = CType(EducationTable.Instance.TableDefinition.PrimaryKey, BaseClasses.Data.BaseKey).Columns
					Dim i As Integer = 0
					' Key values are matched to the primary key columns by position: values(0)
					' goes to the first key column, and so on. The array needs at least one
					' element per key column, or GetValue throws. Elements beyond the column count
					' are ignored.
					For Each bColumn As BaseClasses.Data.BaseColumn In columns
						Dim value As String  = CType(values.GetValue(i), String)
						' Virtual tables key their KeyValue elements by UniqueName and all others
						' by InternalName. Mixing the two would give a KeyValue the table cannot
						' match.
						If EducationTable.Instance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.VirtualTable Then
							aKeyVal.AddElement(bColumn.UniqueName, value)
						Else
							aKeyVal.AddElement(bColumn.InternalName, value)
						End If
						i = i + 1
					Next
				End If
			Else
				' Option Strict is Off, so a non-string key converts to its text form. For
				' example, the integer 42 becomes "42" before ParseValue sees it.
				aKeyVal = EducationTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
			End If
		End If
		Return aKeyVal
	End Function

	''' <summary>
	''' Gets the display value of the foreign key column of the given record, using the display pattern of the referenced table.
	''' </summary>

	Public Overloads Shared Function GetDFKA(ByVal rec As BaseClasses.Data.BaseRecord, ByVal col As BaseClasses.Data.BaseColumn) As String
		' Nothing is returned when the column is not an expandable, non-composite foreign key. In
		' that case there is no display pattern to apply.
		Dim fkey As BaseClasses.Data.ForeignKey = EducationTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
		If fkey Is Nothing Then
			Return Nothing
		End If
		Dim pattern As String = fkey.PrimaryKeyDisplayColumns
		' Only a display pattern starting with "=" is treated as a formula. Any other pattern
		' gives Nothing here.
		If pattern.Trim.StartsWith("=") Then
            Dim tableCodeName As String = fkey.PrimaryKeyTableDefinition.TableCodeName
            Dim tempFormula = pattern
            ' Trim with '=' strips the equals signs at both ends, and the second Trim removes the
            ' spaces that follow. For example, "= Schools.Name" becomes "Schools.Name".
            Dim formulaWithoutBrackets = tempFormula.Trim(New Char(){"="c}).Trim
            ' The table prefix is removed case-insensitively. With table code name "Schools",
            ' "Schools.Name" becomes "Name".
            If formulaWithoutBrackets.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase) Then
                formulaWithoutBrackets = formulaWithoutBrackets.Substring(tableCodeName.Length + 1)
            End If
            For Each distCol As BaseClasses.Data.BaseColumn In fkey.PrimaryKeyTableDefinition.Columns
                ' This match is an ordinary case-sensitive string comparison. "name" would not
                ' match a column whose CodeName is "Name", and it would fall through to the
                ' evaluator.
                If formulaWithoutBrackets = distCol.CodeName Then
                    ' A pattern naming a single column is formatted directly from the record,
                    ' without building a formula evaluator.
                    Return rec.Format(distCol)
                End If
            Next
            Dim nameOfTableInClass As String = fkey.PrimaryKeyTableDefinition.TableCodeName
            ' The untrimmed pattern, including its leading "=", goes to the evaluator. The record
            ' is bound under the referenced table's code name, so the formula can refer to it by
            ' that name.
            Return EvaluateFormula(pattern, rec, Nothing, nameOfTableInClass)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gets the display value of the record referenced by the given foreign key value, using the display pattern of the referenced table.
    ''' </summary>

    Public Overloads Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseClasses.Data.BaseColumn, ByVal formatPattern As String) As String
        ' A Nothing key gives Nothing, while a key whose record cannot be loaded gives "". Callers
        ' can tell "no key" apart from "key not found".
        If keyValue Is Nothing Then
            Return Nothing
        End If
        Dim fkey As BaseClasses.Data.ForeignKey = EducationTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
        If fkey Is Nothing Then
            Return Nothing
        End If
        Dim pattern As String = fkey.PrimaryKeyDisplayColumns
        If pattern.Trim.StartsWith("=") Then
            Dim tableCodeName As String = fkey.PrimaryKeyTableDefinition.TableCodeName
            ' The referenced table is looked up by its code name. If no table object is returned,
            ' the record stays Nothing and the result is "".
            Dim customTable as BaseClasses.Data.PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableCodeName), BaseClasses.Data.PrimaryKeyTable)
            Dim aRecord as BaseClasses.Data.BaseRecord = Nothing
            If Not customTable Is Nothing Then
                ' Any failure while loading the referenced record is treated as a missing record,
                ' which yields "" rather than an exception.
                Try
                    ' The key is looked up as an immutable record, since it is only read for
                    ' display.
                    aRecord = CType(customTable.GetRecordData(keyValue, False), BaseClasses.Data.BaseRecord)
                Catch e as Exception
                    aRecord = Nothing
                End Try
            End If
            If aRecord Is Nothing Then
                Return ""
            End If
            Dim nameOfTableInClass As String = fkey.PrimaryKeyTableDefinition.TableCodeName
            Dim tempFormula = pattern
            Dim formulaWithoutBrackets = tempFormula.Trim(New Char(){"="c}).Trim
            If formulaWithoutBrackets.StartsWith(nameOfTableInClass + ".", StringComparison.InvariantCultureIgnoreCase) Then
                formulaWithoutBrackets = formulaWithoutBrackets.Substring(nameOfTableInClass.Length + 1)
            End If
            For Each distCol As BaseClasses.Data.BaseColumn In fkey.PrimaryKeyTableDefinition.Columns
                If formulaWithoutBrackets = distCol.CodeName Then
                    Return aRecord.Format(distCol)
                End If
            Next
            ' The record is bound under tableCodeName, matching the prefix
            ' stripped above.
            Return EvaluateFormula(pattern, aRecord, formatPattern, tableCodeName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' This method should be used to evaluate the formulas. This is a centralized place for formula evaluation.
    ''' All the access to the Evaluator object (from Flee library) must be through this method.
    ''' </summary>
    ''' <param name="formula">Formula expression to evaluate</param>
    ''' <param name="dataSourceForEvaluate">If the formula expression references to a Business Object Property then
    ''' this object is substituted here for evaluating the formula</param>
    ''' <param name="format">The format string (this the format of the notation: very similar to string.Format in C#)
    ''' As we support both, the value and the formatted value, in case of formatted value FormatObjectAsstring is called
    ''' So if this object is not null not empty then the format of this string is used to format the resultant expression value 
    ''' </param>
    ''' <param name="name">This is the variable name to which the aRecord is mapped to when creating a formula evaluator object</param>
    ''' <returns>String. the resultant string formatted according to the format string or if not given the default string representation is returned.
    ''' A null or empty string is returned if the resultant expression value is a null.</returns>

	Public Shared Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional format As String = Nothing, Optional name As String = "") As String
        ' Formulas are evaluated only through this method. Each call builds its own evaluator and
        ' fills it from the arguments alone.
        Dim evaluatorLocal As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
        ' The record is registered as a variable only when one is supplied. The name defaults to
        ' "", so a formula that refers to a table name needs name set.
        If dataSourceForEvaluate IsNot Nothing Then
            evaluatorLocal.Evaluator.Variables.Add(name, dataSourceForEvaluate)
        End If
        ' DataSource is assigned even when it is Nothing, so the evaluator never works against a
        ' record other than the one passed in.
        evaluatorLocal.DataSource = dataSourceForEvaluate
        Dim result As Object = evaluatorLocal.Evaluate(formula)
        ' A Nothing result is returned as "" rather than Nothing, so callers always receive a
        ' string from this method.
        If result Is Nothing Then
            Return ""
        End If
        ' The format string is applied only when it is non-empty. Otherwise the result's own
        ' ToString is used.
        If Not String.IsNullOrEmpty(format) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
        End If
        Return result.ToString()
    End Function

	
End Class
