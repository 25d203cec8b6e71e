Imports System
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic

''' <summary>
''' The generated superclass for the <see cref="UserRoleTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="UserRoleTable"></see> class.
''' </remarks>
''' <seealso cref="UserRoleTable"></seealso>

<SerializableAttribute()> _
Public Class BaseUserRoleTable
    Inherits PrimaryKeyTable
    Implements IUserRoleTable

    Private ReadOnly TableDefinitionString As String = UserRoleDefinition.GetXMLString()

#Region "Convenience methods to get/set values of fields"

''' <summary>
''' This is a convenience method that provides direct access to the value of the associated field.
''' </summary>

    Public ReadOnly Property UserIdColumn() As BaseColumn Implements IUserRoleTable.UserIdColumn

Get
            ' This is the same column as UserId0Column: both take position 0 in the column
            ' list. Reordering the columns in the definition changes what both return.
            Return Me.TableDefinition.ColumnList.GetByNumber(0)
End Get

End Property

    ''' <summary>
    ''' Gets the records of the given user, combined with the supplied filter.
    ''' </summary>

    Public Overloads Function GetRecordList(ByVal userId As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As System.Collections.ArrayList Implements IUserRoleTable.GetRecordList

        ' A Nothing userId leaves the caller's filter unchanged. Otherwise the user filter is
        ' combined with it using AND, so both must hold.
        If Not IsNothing(userId) Then
            filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, BaseFilter.CreateUserIdFilter(Me, userId))
        End If
        Return Me.GetRecordList(Nothing, filter, Nothing, orderBy, pageNumber, batchSize, totalRows)
End Function

    ''' <summary>
    ''' This is a convenience method that provides direct access to the value of the associated field.
    ''' </summary>

    Public ReadOnly Property UserRoleColumn() As BaseColumn Implements IUserRoleTable.UserRoleColumn

Get
            ' This is the same column as RoleIDColumn, at position 1 in the column list.
            Return Me.TableDefinition.ColumnList.GetByNumber(1)
End Get

End Property

#End Region

#Region "Constructor and Initialization"

    ''' <summary>
    ''' The constructor is protected. Callers obtain the table through UserRoleTable.Instance.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Initialize is called from the base constructor. An override therefore runs before any
    ''' subclass constructor body, and must not depend on fields that body sets.
    ''' </summary>
    Protected Overridable Sub Initialize()
        ' The steps are ordered. The definition must be loaded into TableDefinition before
        ' ConnectionName can be read from it. The adapter must exist before it receives that
        ' connection name. Its AdapterMetaData is copied only after that.
        Dim def As New XmlTableDefinition(TableDefinitionString)
        Me.TableDefinition = New TableDefinition()
        Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.UserRoleTable")
        def.InitializeTableDefinition(Me.TableDefinition)
        Me.ConnectionName = def.GetConnectionName()
        Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.UserRoleRecord")
        Me.ApplicationName = "JobApplicationSystem"
        Me.DataAdapter = New UserRoleSqlTable()
        CType(Me.DataAdapter, UserRoleSqlTable).ConnectionName = Me.ConnectionName
        Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
        ' The column properties read from TableDefinition.ColumnList, so code names can only
        ' be set after InitializeTableDefinition has filled it.
        UserId0Column.CodeName = "UserId0"
        RoleIDColumn.CodeName = "RoleID"
    End Sub

#End Region

#Region "Properties for columns"

    ''' <summary>
    ''' This is a convenience property that provides direct access to the table's UserRole_.UserId column object.
    ''' </summary>
    Public ReadOnly Property UserId0Column() As NumberColumn
        Get
            ' The cast assumes column 0 is a NumberColumn. If the definition changes that
            ' column's type, this cast throws InvalidCastException.
            Return CType(Me.TableDefinition.ColumnList(0), NumberColumn)
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the table's UserRole_.UserId column object.
    ''' </summary>
    Public Shared ReadOnly Property UserId0() As NumberColumn
        Get
            ' The shared accessors all go through the single UserRoleTable.Instance, so they
            ' see that instance's definition.
            Return UserRoleTable.Instance.UserId0Column
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the table's UserRole_.RoleID column object.
    ''' </summary>
    Public ReadOnly Property RoleIDColumn() As NumberColumn
        Get
            Return CType(Me.TableDefinition.ColumnList(1), NumberColumn)
        End Get
    End Property

    ''' <summary>
    ''' This is a convenience property that provides direct access to the table's UserRole_.RoleID column object.
    ''' </summary>
    Public Shared ReadOnly Property RoleID() As NumberColumn
        Get
            Return UserRoleTable.Instance.RoleIDColumn
        End Get
    End Property

#End Region

#Region "Methods to Find Records"

#Region "Typed Read Methods."

#Region "GetRecords Methods"

#Region "Where clause"

    Public Shared Function GetRecords(ByVal where As String) As UserRoleRecord()

        ' The page size 1073741824 is 2^30. Page 0 of that size returns every matching row in
        ' one call.
        Return GetRecords(where, Nothing, 0, 1073741824)
    End Function

    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String) As UserRoleRecord()

        Return GetRecords(join, where, Nothing, 0, 1073741824)
    End Function

#End Region

#Region "Where clause with Order object"

    Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As UserRoleRecord()

        Return GetRecords(where, orderBy, 0, 1073741824)
    End Function

    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As UserRoleRecord()

        Return GetRecords(join, where, orderBy, 0, 1073741824)
    End Function

#End Region

#Region "Where clause with Order object with paging"


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

Dim whereClause As SqlFilter = Nothing
' Null, empty or whitespace-only criteria produce no filter, so every row of the table
' matches.
If Not where Is Nothing AndAlso where.Trim() <> "" Then
whereClause = New SqlFilter(where)
End If
Dim join As BaseFilter = Nothing
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, pageIndex, pageSize)
Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

Dim whereClause As SqlFilter = Nothing
If Not where Is Nothing AndAlso where.Trim() <> "" Then
whereClause = New SqlFilter(where)
End If
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


#End Region

#Region "WhereClause with Order object with Paging"


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

    Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

Dim join As BaseFilter = Nothing
' where must not be Nothing, because GetFilter is called on it directly.
' Export(WhereClause) is the only overload that accepts Nothing.
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


#End Region

#Region "WhereClause with Order object (with paging, with array return type)"


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <param name="totalRecords">You must pass an integer for this value.  Upon return, it will
''' contain the total number of records found by this query.  Typically, you will pass an integer
''' set to 0 as this parameter.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

    Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As UserRoleRecord()

Dim join As BaseFilter = Nothing
' totalRecords is passed by reference and holds the total match count across all pages
' when the call returns.
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
        Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
''' <param name="pageSize">The number of records to be on each page of data.</param>
''' <param name="totalRecords">You must pass an integer for this value.  Upon return, it will
''' contain the total number of records found by this query.  Typically, you will pass an integer
''' set to 0 as this parameter.</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="orderBy"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="where"></paramref> 
''' parameter.</remarks>
''' <seealso cref="GetRecordList" />

    Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As UserRoleRecord()

Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
        Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
End Function


#End Region

#End Region

#Region "Post Method to Get Select Columns Record List(Get method internally calls same method which is there for posted method)"

''' <summary>
    ''' Gets the count of records for the posted selection. See <see cref="PostGetRecordList"></see>.
''' </summary>
''' <param name="selectCols">Select columns</param>
''' <param name="join">Join filter</param>
''' <param name="finalFilter">Final Where Clause Filter to be considered.</param>
    Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer
        Return UserRoleTable.Instance.GetCountResponseForPost(UserRoleTable.Instance.TableDefinition, selectCols, join, finalFilter)
    End Function

''' <summary>
''' Gets an array of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="requestedSelection">SqlBuilderColumnSelection object with requested columns marked as selected. This includes even the hidden column needed for insert update. </param>
''' <param name="workingSelection">A second SqlBuilderColumnSelection object that contains all select columns( can be different from requested selection in case of related record Display field).</param>
''' <param name="distinctSelection">SqlBuilderColumnSelection object that contains columns needed for distinct on clause</param>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="filter">filters for the conditions</param>
''' <param name="groupBy">The groupby columns</param>
''' <param name="sortOrder">Sort order object</param>
''' <param name="startIndex">Start index for the query</param>
''' <param name="count">Page size for the query</param>
''' <param name="totalCount">Total number of records satisfying the query. Passed as a reference and calculated inside the method.</param>
''' <param name="fromDataSource">If True - uses the Data Source Sql for the query, if false uses the table definition for the query</param>
''' <param name="table">Virtual table in case of Virtual Query</param>
''' <param name="isGetColumnValues">If false return record data object otherwise return only 1 dimensional value for first column in the selection</param>
''' <remarks>This method returns an array of <see cref="UserRoleRecord"></see> objects, 
''' ordered according to the <paramref name="sortOrder"></paramref> parameter, limited
''' to those records that match the search criteria specified in the <paramref name="filter"></paramref> 
'''</remarks>
''' <seealso cref="GetRecordList" />

    Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As ArrayList
        Dim arrList As ArrayList = Nothing
        ' With no virtual table, the query runs against this table's definition. Otherwise the
        ' virtual table answers it.
        If IsNothing(table) Then
            arrList = UserRoleTable.Instance.GetRecordListResponseForPost(UserRoleTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
        ElseIf Not IsNothing(table) Then
            arrList = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
        End If
        Return arrList
    End Function

#End Region

#Region "GetRecordCount"

#Region "WhereClause (no join)"

    ''' <summary>
    ''' Gets the Count of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
    ''' </summary>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <remarks>This method returns count of <see cref="UserRoleRecord"></see> objects, 
    ''' limited to those records that match the search criteria specified in the <paramref name="where"></paramref> 
    ''' parameter.</remarks>
    ''' <seealso cref="GetRecords" />

    Public Shared Function GetRecordCount(ByVal where As String) As Integer

        Dim whereClause As SqlFilter = Nothing
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            whereClause = New SqlFilter(where)
        End If
        Dim join As BaseFilter = Nothing
        Return UserRoleTable.Instance.GetRecordListCount(join, whereClause, Nothing, Nothing)
    End Function

#End Region

#Region "WhereClause with Join filter"

    ''' <summary>
    ''' Gets the Count of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
    ''' </summary>
    ''' <param name="join">Joins to be added to the query.</param>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <remarks>This method returns count of <see cref="UserRoleRecord"></see> objects, 
    ''' limited to those records that match the search criteria specified in the <paramref name="where"></paramref> 
    ''' parameter.</remarks>
    ''' <seealso cref="GetRecords" />

    Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As String) As Integer

        Dim whereClause As SqlFilter = Nothing
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            whereClause = New SqlFilter(where)
        End If
        Return UserRoleTable.Instance.GetRecordListCount(join, whereClause, Nothing, Nothing)
    End Function

#End Region

#Region "WhereClause object (no join)"


    ''' <summary>
    ''' Gets the Count of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
    ''' </summary>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <remarks>This method returns count of <see cref="UserRoleRecord"></see> objects, 
    ''' limited to those records that match the search criteria specified in the <paramref name="where"></paramref> 
    ''' parameter.</remarks>
    ''' <seealso cref="GetRecords" />

    Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer

        Dim join As BaseFilter = Nothing
        Return UserRoleTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
    End Function

#End Region

#Region "WhereClause object with join filter"


    ''' <summary>
    ''' Gets the Count of <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
    ''' </summary>
    ''' <param name="join">Joins to be added to the query.</param>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <remarks>This method returns count of <see cref="UserRoleRecord"></see> objects, 
    ''' limited to those records that match the search criteria specified in the <paramref name="where"></paramref> 
    ''' parameter.</remarks>
    ''' <seealso cref="GetRecords" />

    Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

        Return UserRoleTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
    End Function

#End Region

#End Region

#Region "GetRecord Methods"

#Region "Where clause"

    ''' <summary>
    ''' Gets a single record from the UserRole table based on passed in parameter.
    ''' This method returns the first record that matches the search criteria specified in 
    ''' <paramref name="where"></paramref>.  If no records match, it returns <b>null</b> (<b>Nothing</b> in Visual Basic). 
    ''' </summary>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <returns>A <see cref="UserRoleRecord"></see> object that meets the given criteria, 
    ''' or <b>null</b> if no records are found.</returns>
    ''' <seealso cref="GetRecords">Use GetRecords to return an array of records.</seealso>

    Public Shared Function GetRecord(ByVal where As String) As UserRoleRecord

        Dim orderBy As OrderBy = Nothing
        Return GetRecord(where, orderBy)
    End Function

    Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String) As UserRoleRecord

        Dim orderBy As OrderBy = Nothing
        Return GetRecord(join, where, orderBy)
    End Function

#End Region

#Region "Where clause with Order object"


''' <summary>
''' Gets a single record from the UserRole table based on passed in parameter.
''' This method returns the first record that matches the search criteria specified in 
''' <paramref name="where"></paramref>.  If no records match, it returns <b>null</b> (<b>Nothing</b> in Visual Basic). 
''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <returns>A <see cref="UserRoleRecord"></see> object that meets the given criteria, 
    ''' or <b>null</b> if no records are found.</returns>
''' <seealso cref="GetRecords">Use GetRecords to return an array of records.</seealso>

    Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As UserRoleRecord

Dim whereClause As SqlFilter = Nothing
If Not where Is Nothing AndAlso where.Trim() <> "" Then
whereClause = New SqlFilter(where)
End If
Dim join As BaseFilter = Nothing
' Only page 0 of size 1 is fetched. Without an orderBy, which matching row comes first
' is left to the database. A null return means no row matched.
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, 0, 1)
        Dim retRec As UserRoleRecord = Nothing
if recList.Count > 0 Then
retRec = CType(recList(0), UserRoleRecord)
End If
Return retRec
End Function


''' <summary>
''' Gets a single record from the UserRole table based on passed in parameter.
''' This method returns the first record that matches the search criteria specified in 
''' <paramref name="where"></paramref>.  If no records match, it returns <b>null</b> (<b>Nothing</b> in Visual Basic). 
''' </summary>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <returns>A <see cref="UserRoleRecord"></see> object that meets the given criteria, 
    ''' or <b>null</b> if no records are found.</returns>
''' <seealso cref="GetRecords">Use GetRecords to return an array of records.</seealso>

    Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As UserRoleRecord

Dim whereClause As SqlFilter = Nothing
If Not where Is Nothing AndAlso where.Trim() <> "" Then
whereClause = New SqlFilter(where)
End If
Dim recList As ArrayList = UserRoleTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, 0, 1)
        Dim retRec As UserRoleRecord = Nothing
if recList.Count > 0 Then
retRec = CType(recList(0), UserRoleRecord)
End If
Return retRec
End Function


#End Region

#Region "String Array of values for dropdowns"

''' <summary>
''' This method will return the list of distinct values of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
''' </summary>
''' <param name="col">The column from which to get values.</param>
''' <param name="where">The criteria that specifies which records to filter on,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param> 
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="maxItems">The max number of items to be returned.</param>	
''' <returns>Returns a distinct list of values of a column of the type string array.</returns>

    Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
        Dim selectQuery As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
        selectQuery.AddColumn(col)
        ' The result holds at most maxItems values, starting from the first row (index 0).
        Return UserRoleTable.Instance.GetColumnValues(selectQuery, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
    End Function

''' <summary>
''' This method will return the list of distinct values of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
''' </summary>
''' <param name="col">The column from which to get values.</param>
''' <param name="join">The base filter that specifies the join condition.</param>
''' <param name="where">The criteria that specifies which records to filter on,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param> 
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <param name="maxItems">The max number of items to be returned.</param>	
''' <returns>Returns a distinct list of values of a column of the type string array.</returns>

    Public Shared Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
        Dim selectQuery As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
        selectQuery.AddColumn(col)
        Return UserRoleTable.Instance.GetColumnValues(selectQuery, join, where.GetFilter(), Nothing, orderBy, 0, maxItems)
    End Function

#End Region

#Region "Get DataTable"

#Region "WhereClause"

    ''' <summary>
    ''' Gets an ADO.NET DataTable containing <see cref="UserRoleRecord"></see> objects that meet the search criteria.
    ''' </summary>
    ''' <remarks>Contains all the records of the UserRole table that satisfy the
    ''' given criteria.  If no records match, it returns an empty table.</remarks>
    ''' <param name="where">The criteria that specifies which records to return,
    ''' formatted as the body of a SQL WHERE clause.  For more information, 
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <returns>A <see cref="DataTable"></see> containing objects of the UserRole table.</returns>

    Public Shared Function GetDataTable(ByVal where As String) As DataTable

        ' Every matching record is loaded into memory as records before the DataTable is
        ' built.
        Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(where)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function

    Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String) As DataTable

        Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(join, where)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function

#End Region

#Region "Where clause with Order object"

    ''' <summary>
    ''' Gets an ADO.NET DataTable containing <see cref="UserRoleRecord"></see> objects that meet the search criteria.
    ''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <returns>A <see cref="DataTable"></see> containing objects of the UserRole table.</returns>

    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable

        Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(where, orderBy)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function


Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As DataTable
Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(join, where, orderBy)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function

#End Region

#Region "Where clause with Order object with paging"

    ''' <summary>
''' Gets an ADO.NET DataTable containing <see cref="UserRoleRecord"></see> objects that meet the search criteria.
''' </summary>
''' <remarks>Contains a subset of records of the UserRole table that satisfy the
''' given criteria.  If no records match, it returns an empty table.</remarks>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
    ''' <returns>A <see cref="DataTable"></see> containing objects of the UserRole table.</returns>

    Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable

        Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(where, orderBy, pageIndex, pageSize)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function


''' <summary>
''' Gets an ADO.NET DataTable containing <see cref="UserRoleRecord"></see> objects that meet the search criteria.
''' </summary>
''' <remarks>Contains a subset of records of the UserRole table that satisfy the
''' given criteria.  If no records match, it returns an empty table.</remarks>
''' <param name="join">Joins to be added to the query.</param>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting array.</param>
''' <returns>A <see cref="DataTable"></see> containing objects of the UserRole table.</returns>

    Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable

        Dim recs As UserRoleRecord() = UserRoleTable.GetRecords(join, where, orderBy, pageIndex, pageSize)
        Return UserRoleTable.Instance.CreateDataTable(recs, Nothing)
    End Function


#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Methods to Delete Records"

    ''' <summary>
    ''' Deletes the UserRole records that match the given criteria. Nothing is deleted for an empty criteria.
    ''' </summary>
    Public Shared Sub DeleteRecords(ByVal where As String)

        ' In Visual Basic a Nothing string compares equal to "", so both null and empty
        ' criteria skip this block. With the whitespace check below, this method never deletes
        ' anything unless real criteria are given. The read methods differ: there, blank
        ' criteria mean no filter, so every row matches.
        If where <> Nothing Then
            If where.Trim() = "" Then
                Return
            End If
            Dim whereClause As New SqlFilter(where)
            UserRoleTable.Instance.DeleteRecordList(whereClause)
        End If
    End Sub

#End Region

#Region "Methods to Export Records"

''' <summary>
''' Returns xml data containing <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>
''' <param name="where">The criteria that specifies which records to return,
''' formatted as the body of a SQL WHERE clause.  For more information, 
''' see <see cref="WhereClause"></see>.</param>

    Public Shared Function Export(ByVal where As String) As String

        Dim whereClause As SqlFilter = Nothing
        If Not where Is Nothing AndAlso where.Trim() <> "" Then
            whereClause = New SqlFilter(where)
        End If
        ' Blank criteria produce no filter, so the whole table is exported.
        Return UserRoleTable.Instance.ExportRecordData(whereClause)
    End Function

''' <summary>
''' Returns xml data containing <see cref="UserRoleRecord"></see> objects that satisfy the supplied criteria.
''' </summary>

    Public Shared Function Export(ByVal where As WhereClause) As String

        Dim whereClause As BaseFilter = Nothing
        ' A Nothing WhereClause leaves the filter empty, so every row is exported.
        If Not where Is Nothing Then whereClause = where.GetFilter

        Return UserRoleTable.Instance.ExportRecordData(whereClause)
    End Function

#End Region

#Region "Methods for Column Statistics"

#Region "Sum Methods"

    ''' <summary>
    ''' This method will return the sum of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
    ''' </summary>
    ''' <param name="col">The column to sum values up.</param>
    ''' <param name="where">The criteria to get Column's sum for the users' given condition, formatted as the body of a SQL WHERE clause.  For more information,				
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
    ''' resulting .</param> 
    ''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
    ''' <param name="pageSize">The number of records to be on each page of data.</param>
    ''' <returns>Actual Sum Value of a column. Returns String Value.</returns>
   
    Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Return GetSum(col, Nothing, where, orderBy, pageIndex, pageSize)
    End Function

''' <summary>
    ''' This method will return the sum of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
    ''' </summary>
    ''' <param name="col">The column to sum values up.</param>
''' <param name="join">The base filter that specifies the join condition.</param>
''' <param name="where">The criteria to get Column's sum for the users' given condition, formatted as the body of a SQL WHERE clause.  For more information,
''' see <see cref="WhereClause"></see>.</param> 
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
''' resulting .</param>
    ''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
    ''' <param name="pageSize">The number of records to be on each page of data.</param>		
    ''' <returns>Actual Sum Value of a column. Returns String Value.</returns>
    
Public Shared Function GetSum(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim selectQuery As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
        selectQuery.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
        ' The sum is taken over the given page only, and is returned as a string.
        Return UserRoleTable.Instance.GetColumnStatistics(selectQuery, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

#End Region

#Region "Count Methods"

    ''' <summary>
    ''' This method will return the count of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
    ''' </summary>
    ''' <param name="col">The column to count values of.</param>
    ''' <param name="where">The criteria to get Column's count with the given condition, formatted as the body of a SQL WHERE clause.  For more information,				
    ''' see <see cref="WhereClause"></see>.</param>
    ''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying how to order the records in the
    ''' resulting .</param> 
    ''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
    ''' <param name="pageSize">The number of records to be on each page of data.</param>
    ''' <returns>Actual Count Value of a column. Returns String Value.</returns>
 
    Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Return GetCount(col, Nothing, where, orderBy, pageIndex, pageSize)
    End Function

''' <summary>
    ''' This method will return the count of selected column <paramref name="col"></paramref> for the given filter condition <paramref name="where"></paramref>.
    ''' </summary>
    ''' <param name="col">The column to count values of.</param>
    ''' <param name="join">The base filter that specifies the join condition.</param>
''' <param name="where">The criteria to get Column's count with the given condition, formatted as the body of a SQL WHERE clause.  For more information,
''' see <see cref="WhereClause"></see>.</param> 
''' <param name="orderBy">An <see cref="OrderBy"></see> object specifying  how to order the records in the
''' resulting .</param>
    ''' <param name="pageIndex">The zero-based index of the page of data to fetch.</param>
    ''' <param name="pageSize">The number of records to be on each page of data.</param>		
    ''' <returns>Actual Count Value of a column. Returns String Value.</returns>
   
Public Shared Function GetCount(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        Dim selectQuery As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
        selectQuery.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
        ' The count is taken over the given page only, and is returned as a string.
        Return UserRoleTable.Instance.GetColumnStatistics(selectQuery, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    End Function

#End Region

#End Region

#Region "Methods for getting column value BaseColumn Object"

    ''' <summary>
    ''' Returns the Columns for the UserRole table.
    ''' </summary>
    Public Shared Function GetColumns() As BaseColumn()
        Return UserRoleTable.Instance.TableDefinition.Columns
    End Function

    ''' <summary>
    ''' Returns the Columns for the UserRole table.
    ''' </summary>
    Public Shared Function GetColumnList() As ColumnList
        Return UserRoleTable.Instance.TableDefinition.ColumnList
    End Function

#End Region

#Region "Methods to create a new record"

''' <summary>
''' Creates a new <see cref="UserRoleRecord"></see> instance.
''' </summary>

    Public Shared Function CreateNewRecord() As IRecord
        Return UserRoleTable.Instance.CreateRecord()
    End Function

''' <summary>
''' Creates a new <see cref="UserRoleRecord"></see> instance for the <paramref name="tempId"></paramref> passed in.
''' </summary>
Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
Return UserRoleTable.Instance.CreateRecord(tempId)
End Function

#End Region

#Region "Methods for Read/Write permissions of fields"

''' <summary>
''' This method returns if the column passed in is read only column for the current user
''' </summary>
''' <param name="columnName"></param>
''' <returns></returns>

    Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
        Dim col As BaseColumn = GetColumn(columnName)
        ' A column name that is not found counts as read-only.
        Return IsNothing(col) OrElse col.IsValuesReadOnly
    End Function

#End Region

#Region "GetColumn Method"

''' <summary>
    ''' Gets the <see cref="BaseColumn"></see> object for the given column of the UserRole table.
''' </summary>
''' <param name="uniqueColumnName">Name of the column.  This should be the unique name of the column.
''' You may use the helper method, 
    ''' <see cref="JobApplicationSystem.Business.UserRoleTable.GetColumn">UserRoleTable.GetColumn</see>
''' in most cases to get the <see cref="BaseColumn"></see> object.</param>
''' <returns>The desired <see cref="BaseColumn"></see> object from the UserRole table.</returns>

    Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn

        Dim col As BaseColumn
        col = UserRoleTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
        Return col


    End Function
#End Region

#Region "GetColumnByName Method"

    ''' <summary>
    ''' Gets the <see cref="BaseColumn"></see> object for the given column of the UserRole table.
    ''' </summary>
    ''' <param name="name">name of the column.  This should be the internal name of the column.
    ''' You may use the helper method, 
    ''' <see cref="JobApplicationSystem.Business.UserRoleTable.GetColumn">UserRoleTable.GetColumn</see>
    ''' in most cases to get the <see cref="BaseColumn"></see> object.</param>
    ''' <returns>The desired <see cref="BaseColumn"></see> object from the UserRole table.</returns>

    Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn

        Dim col As BaseColumn
        col = UserRoleTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
        Return col
    End Function

#End Region

#Region "GetRecord Method"

    ''' <summary>
    ''' Gets a record from the UserRole table by its primary key.
    ''' </summary>

    Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As UserRoleRecord
        ' bMutable is passed through to the lookup unchanged.
        Return CType(UserRoleTable.Instance.GetRecordData(id, bMutable), UserRoleRecord)
    End Function

''' <summary>
''' Gets a record from the UserRole table by its primary key.
''' </summary>

    Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As UserRoleRecord
        Return CType(UserRoleTable.Instance.GetRecordData(id, bMutable), UserRoleRecord)
End Function

#End Region

#Region "NewRecord Method"

''' <summary>
''' This is a convenience method that adds a new record to the associated table.
''' </summary>

Public Function NewRecord(ByVal UserId0Value As String, ByVal RoleIDValue As String) As KeyValue
' Create the new record.
Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)
        ' Set the values of the key.
        rec.SetString(UserId0Value, UserId0Column)
        ' Both key columns are set as strings and converted by the column. Nothing is written
        ' to the database until Create runs.
        rec.SetString(RoleIDValue, RoleIDColumn)

        ' Create the record (database insert)
        rec.Create()
        ' Return the newly created id so the user can use it.
Return rec.GetID()
End Function

#End Region

#Region "DeleteRecord Method"

''' <summary>
''' This method wraps the DeleteOneRecord DataAdapter method.
    ''' The row is identified by the primary key of the associated DataRecord.
''' </summary>
''' <param name="kv">The KeyValue object that has the primary key information.</param>

    Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
        ' The row is identified only by the key values in kv.
        UserRoleTable.Instance.DeleteOneRecord(kv)
    End Sub

#End Region

#Region "DoesRecordExist Method"

    ''' <summary>
    ''' Checks existence of a record in the UserRole table by its primary key.
    ''' </summary>

    Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean

        ' Existence is judged only by whether the key lookup throws. Any exception during the
        ' lookup makes this return False, including one that does not mean the row is absent.
        Dim ret As Boolean = True
        Try
            GetRecord(kv, False)
Catch e As Exception
ret = False
End Try

        Return ret
    End Function
#End Region

#Region "GetKeyValue Method"
    ''' <summary>
    ''' Gets the primary key column for this table.
    ''' </summary>
    Public Shared Function GetPrimaryKeyColumns() As ColumnList
        ' Returns Nothing when the table defines no primary key.
        If Not IsNothing(UserRoleTable.Instance.TableDefinition.PrimaryKey) Then
            Return CType(UserRoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
        End If
        Return Nothing
    End Function


''' <summary>
    ''' Converts the key to the KeyValue Object.
''' </summary>
''' <param name="key">Primary key.</param>
    ''' <remarks>Parses the object to give the KeyValue Object.</remarks>

Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
If Not IsNothing(UserRoleTable.Instance.TableDefinition.PrimaryKey) Then

Dim keyVal As KeyValue = Nothing
Dim isCompositeKey As Boolean = False

isCompositeKey = CType(UserRoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey

' Array values are matched to the primary key columns by position, in the key's
' column order. Extra array elements are ignored. A shorter array makes GetValue
' throw IndexOutOfRangeException. A key that is not an array, or any key on a
' table without a composite key, goes to ParseValue as a string instead.
If isCompositeKey AndAlso key.GetType().IsArray Then

	keyVal = New KeyValue
	Dim pk_column_name As String = ""
	Dim key_array As Array = CType(key, Array)
	If Not IsNothing(key_array) Then

		Dim arrayLength As Integer = key_array.Length
		Dim columnList As ColumnList = CType(UserRoleTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
		Dim count As Integer = 0

		For Each column As BaseColumn In columnList
			Dim valueInArray As String = key_array.GetValue(count)
			' Virtual tables name key elements by the column's unique name.
			' Other tables use the internal name. KeyValue lookups must use the
			' same naming, or the elements will not match.
			If UserRoleTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
				keyVal.AddElement(column.UniqueName, valueInArray)
			Else
				keyVal.AddElement(column.InternalName, valueInArray)
			End If
			count = count + 1
		Next

	End If
Else
	keyVal = UserRoleTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
End If
Return keyVal
End If

' Returns Nothing when the table has no primary key, whatever the key argument was.
Return Nothing
End Function

#End Region

#Region "GetDFKA Method"

''' <summary>
    ''' Determines the DisplayField of the DFKA(Default ForeignKey Attribute) defined for the column and evaluates it using the given record.
''' </summary>
''' <param name="rec">The BaseRecord Object.</param>
    ''' <param name="col">The column for which value will be checked for DFKA.</param>

Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String
Dim result As String

Dim fk As ForeignKey = UserRoleTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
If fk Is Nothing Then
Return Nothing
Else
result = fk.PrimaryKeyDisplayColumns()
End If

' Only a display expression that starts with "=" is handled. Any other expression
' makes this method return Nothing. For example, with a foreign table code name of T,
' "= T.Name" is trimmed to "T.Name", then to "Name". If that matches a column code
' name, the column is formatted directly and the formula evaluator is not used.
If result.Trim().StartsWith("=") Then
Dim foreignKeyObjectName As String = fk.PrimaryKeyTableDefinition().TableCodeName
' Trim("="c) removes every leading and trailing '=' character, not just the first
' one.
Dim value As String = result.Trim("="c).Trim()
' The table-name prefix is matched without regard to case. The code-name
' comparison in the loop below is a plain string equality.
If (value.StartsWith(foreignKeyObjectName + ".", StringComparison.InvariantCultureIgnoreCase)) Then
	value = value.Substring((foreignKeyObjectName.Length + 1))
End If
For Each column As BaseColumn In fk.PrimaryKeyTableDefinition().Columns
	If value = column.CodeName Then
		Return rec.Format(column)
	End If
Next column
Dim tableCode As String = fk.PrimaryKeyTableDefinition.TableCodeName
' The full expression, with its "=" still in place, goes to the evaluator. The
' table code name is passed so the formula can refer to the record through that
' name.
Return EvaluateFormula(result, rec, Nothing, tableCode)
End If
Return Nothing
End Function	

''' <summary>
    ''' Determines the DisplayField of the DFKA(Default ForeignKey Attribute) defined for the column and evaluates it using the given key value.
''' </summary>
''' <param name="keyValue">Primary Key.</param>
    ''' <param name="col">The column for which value will be checked for DFKA.</param>
    ''' <param name="formatPattern">Format Pattern which will be used while applying the format.</param>

Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String
' There are two kinds of empty result. Nothing means there is no key, no expandable
' foreign key, or no "=" expression. An empty string means the foreign record could
' not be loaded.
If keyValue Is Nothing Then
Return Nothing
End If
Dim result As String
Dim fk As ForeignKey = UserRoleTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
If fk Is Nothing Then
Return Nothing
Else
result = fk.PrimaryKeyDisplayColumns()
End If

If result.Trim().StartsWith("=") Then
Dim tableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
' The foreign table is found by its code name. If it is not registered, or its
' lookup throws, rec stays Nothing and the method returns "".
Dim fkTable As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableCodeName), PrimaryKeyTable)
Dim rec As BaseRecord = Nothing
If Not fkTable Is Nothing Then
	Try
		rec = CType(fkTable.GetRecordData(keyValue, False), BaseRecord)
	Catch
		rec = Nothing
	End Try
End If
If rec Is Nothing Then
	Return ""
End If
Dim value As String = result.Trim("="c).Trim()
If (value.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase)) Then
	value = value.Substring((tableCodeName.Length + 1))
End If
For Each column As BaseColumn In fk.PrimaryKeyTableDefinition().Columns
	If value = column.CodeName Then
		Return rec.Format(column)
	End If
Next column
' Same handling as the record overload. A bare column reference is formatted
' directly, and any other expression is evaluated against the foreign record.
Return EvaluateFormula(result, rec, formatPattern, tableCodeName)
End If
Return Nothing
End Function	

#End Region

#Region "EvaluateFormula Method"

''' <summary>
''' A new evaluator is built on every call, so the variable name is added only once and no
''' state carries over between formulas. A formula that evaluates to Nothing gives "". The
''' format pattern is applied only when it is non-empty. Otherwise the result's ToString is
''' returned.
''' </summary>
Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
Dim evaluator As BaseFormulaEvaluator = New BaseFormulaEvaluator(Nothing)
If Not dataSourceForEvaluate Is Nothing Then
' The record is registered as a variable only when one is supplied. By default the
' variable name is "".
evaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
End If
evaluator.DataSource = dataSourceForEvaluate
Dim result As Object = evaluator.Evaluate(formula)
If result Is Nothing Then
Return ""
End If
If Not String.IsNullOrEmpty(format) Then
Return BaseFormulaUtilsGEN.Format(result, format)
Else
Return result.ToString()
End If
End Function

#End Region

End Class
