#Region "Imports statements"

Option Strict On
Option Explicit On

Imports System
Imports BaseClasses
Imports BaseClasses.Data
Imports System.Collections.Generic

#End Region

''' <summary>
''' The generated superclass for the <see cref="UserTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="UserTable"></see> class.
''' </remarks>
''' <seealso cref="UserTable"></seealso>

<Serializable()> _
Public Class BaseUserTable
Inherits PrimaryKeyTable
  Implements IUserIdentityTable

#Region "Shared Factory method "

  ''' <summary>
  ''' Instance field initializers run before the body of New, so this string is already set when
  ''' Initialize reads it.
  ''' </summary>
  Private ReadOnly TableDefinitionString As String = UserDefinition.GetXMLString()

  Public ReadOnly Property UserIdColumn() As BaseClasses.Data.BaseColumn Implements BaseClasses.IUserTable.UserIdColumn
    Get
      ' Sign-in lookups reach the user id through position 0 of the column list, not by name.
      ' UserId0Column reads the same position. Reordering the table definition would change both
      ' without any error.
      Return Me.TableDefinition.ColumnList.GetByNumber(0)
    End Get
  End Property

  '''--------------------------------------------------------------------------------
  '''<exclude/>
  ''' <summary>
  ''' Gets all of the records for the specified 
  ''' User 
  ''' </summary>
  ''' <param name="userId">the User for which to retrieve the records</param>
  '''	<param name="filter">An optional <see cref="BaseFilter">filter</see>, may be null</param>
  '''	<param name="orderBy">An optional <see cref="OrderBy">Order By clause</see>, this
  '''			may be null to indicate no sort order.</param>
  '''	<param name="pageNumber">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="batchSize">pageSize parameter</paramref>
  '''  to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  '''	<param name="batchSize">The number of rows to a page,	which affects the pageNumber parameter.</param>
  '''	<param name="totalRows">an optional output parameter, the totalRows variable will
  ''' be set equal to the total nubmer of rows that could have been returned (this number
  '''  can of course vary from call to call depending on the pageNumber and batchSize parameters and
  ''' the number of rows matching the other parameters.</param>
  ''' <returns>A collection of record objects.</returns>
  '''--------------------------------------------------------------------------------
  Public Overloads Function GetRecordList(ByVal userId As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As ArrayList Implements BaseClasses.IUserTable.GetRecordList

    ' Only Nothing skips the user id filter. An empty string still builds a user id filter,
    ' while Nothing returns all rows that match filter.
    If Not IsNothing(userId) Then
      ' Add the filter (if it was specified) to the user id filters.
      filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, BaseFilter.CreateUserIdFilter(Me, userId))
    End If
    ' No join is passed, and the combined filter is the only restriction. totalRows is passed
    ' ByRef so the total comes back to the caller.
    Return GetRecordList(Nothing, filter, Nothing, orderBy, pageNumber, batchSize, totalRows)
  End Function

  ''' <summary>
  ''' Gets the user name column.
  ''' </summary>
  ''' <value>The user name column.</value>
  Public ReadOnly Property UserNameColumn() As BaseClasses.Data.BaseColumn Implements BaseClasses.IUserTable.UserNameColumn
    Get
      ' Position 1 must stay the user name column. UserName0Column reads the same index, and the
      ' authentication filter is built from this property.
      Return Me.TableDefinition.ColumnList.GetByNumber(1)
    End Get
  End Property

  ''' <summary>
  ''' Gets the user password column.
  ''' </summary>
  ''' <value>The user password column.</value>
  Public ReadOnly Property UserPasswordColumn() As BaseClasses.Data.BaseColumn Implements BaseClasses.IUserTable.UserPasswordColumn
    Get
      ' Position 2 must stay the password column. It must match PasswordColumn, which casts the
      ' same entry to PasswordColumn.
      Return Me.TableDefinition.ColumnList.GetByNumber(2)
    End Get
  End Property

  Public ReadOnly Property UserEmailColumn() As BaseClasses.Data.BaseColumn Implements BaseClasses.IUserTable.UserEmailColumn
    Get
      Return Me.EmailColumn
    End Get
  End Property

  Public Function GetUserRoleTable() As BaseClasses.IUserRoleTable Implements BaseClasses.IUserIdentityTable.GetUserRoleTable
    ' The shared UserRoleTable instance is returned, not a new table.
    Return UserRoleTable.Instance
  End Function

  Public Overloads Function GetRecordList(ByVal userName As String, ByVal userPassword As String, ByVal filter As BaseFilter, ByVal orderBy As OrderBy, ByVal pageNumber As Integer, ByVal batchSize As Integer, Optional ByRef totalRows As Integer = 0) As ArrayList Implements BaseClasses.IUserIdentityTable.GetRecordList
    ' The authentication filter is added when at least one of name or password is given. When
    ' both are Nothing, no credential filter is applied, and the call returns every row that
    ' matches filter.
    If Not IsNothing(userName) OrElse Not IsNothing(userPassword) Then
      ' Add the filter (if it was specified) to the user authentication filters.
      filter = BaseFilter.CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, filter, BaseFilter.CreateUserAuthenticationFilter(Me, userName, userPassword))
    End If
    ' Same call as the user id overload. Only the way the filter is built differs.
    Return GetRecordList(Nothing, filter, Nothing, orderBy, pageNumber, batchSize, totalRows)
  End Function

#End Region

#Region "Constructor"

  '''<exclude/>
  Protected Sub New() 
    ' Initialize is Overridable and runs from the constructor. An override therefore runs before
    ' the body of any derived constructor.
    Initialize()
  End Sub

  Protected Overridable Sub Initialize()
    ' The order below matters. The definition must be loaded before ConnectionName is read from
    ' it, the adapter needs that connection name, and the adapter metadata can only be copied
    ' once the adapter exists.
    Dim definition As New XmlTableDefinition(Me.TableDefinitionString)
    Me.TableDefinition = New TableDefinition()
    ' CreateQualifiedName(assembly, type) yields "JobApplicationSystem.Business.UserTable,
    ' JobApplicationSystem.Business", the type name followed by the assembly name.
    Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.UserTable")
      definition.InitializeTableDefinition(Me.TableDefinition)
      Me.ConnectionName = definition.GetConnectionName()
    ' Records for this table are created from this type name. UserRecord must stay in the
    ' JobApplicationSystem.Business assembly and namespace.
    Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.UserRecord")
    Me.ApplicationName = "JobApplicationSystem"

    'Get the data adapter for this table
    Me.DataAdapter = New JobApplicationSystem.Data.UserSqlTable()
    ' The DataAdapter property is typed as the base adapter, so the cast is needed to set the
    ' connection name on the SQL table.
    CType(Me.DataAdapter, JobApplicationSystem.Data.UserSqlTable).ConnectionName = Me.ConnectionName

    ' The metadata is copied only after the adapter exists. Moving this line above the adapter
    ' assignment would read from Nothing.
    Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData

    ' These rely on the column list being filled by InitializeTableDefinition. A definition
    ' whose column types differ makes the column properties' casts throw during construction.
    Me.UserId0Column.CodeName = "UserId0"
    Me.UserName0Column.CodeName = "UserName0"
    Me.PasswordColumn.CodeName = "Password"
    Me.FirstnameColumn.CodeName = "Firstname"
    Me.LastnameColumn.CodeName = "Lastname"
    Me.EmailColumn.CodeName = "Email"
    Me.PhoneColumn.CodeName = "Phone"


  End Sub
#End Region

#Region "Convenience methods to get/set values of fields"


  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.UserId0"></see>)
  ''' </summary>
  ''' <value>returns an NumberField object</value>
  Public ReadOnly Property UserId0Column() As NumberColumn
    Get
      ' DirectCast throws InvalidCastException if position 0 is not a NumberColumn, so the
      ' definition order and types must match these properties.
      Return DirectCast(Me.TableDefinition.ColumnList(0), NumberColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.UserId0"></see>)
''' </summary>
''' <value>returns a NumberField object</value>
  Public Shared ReadOnly Property UserId0() As BaseClasses.Data.NumberColumn
    Get
      ' Each shared accessor goes through UserTable.Instance, so the first use builds the table
      ' object and its definition.
      Return JobApplicationSystem.Business.UserTable.Instance.UserId0Column
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.UserName0"></see>)
  ''' </summary>
  ''' <value>returns an StringField object</value>
  Public ReadOnly Property UserName0Column() As StringColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(1), StringColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.UserName0"></see>)
''' </summary>
''' <value>returns a StringField object</value>
  Public Shared ReadOnly Property UserName0() As BaseClasses.Data.StringColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.UserName0Column
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.Password"></see>)
  ''' </summary>
  ''' <value>returns an PasswordField object</value>
  Public ReadOnly Property PasswordColumn() As PasswordColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(2), PasswordColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.Password"></see>)
''' </summary>
''' <value>returns a PasswordField object</value>
  Public Shared ReadOnly Property Password() As BaseClasses.Data.PasswordColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.PasswordColumn
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.Firstname"></see>)
  ''' </summary>
  ''' <value>returns an StringField object</value>
  Public ReadOnly Property FirstnameColumn() As StringColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(3), StringColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.Firstname"></see>)
''' </summary>
''' <value>returns a StringField object</value>
  Public Shared ReadOnly Property Firstname() As BaseClasses.Data.StringColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.FirstnameColumn
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.Lastname"></see>)
  ''' </summary>
  ''' <value>returns an StringField object</value>
  Public ReadOnly Property LastnameColumn() As StringColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(4), StringColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.Lastname"></see>)
''' </summary>
''' <value>returns a StringField object</value>
  Public Shared ReadOnly Property Lastname() As BaseClasses.Data.StringColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.LastnameColumn
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.Email"></see>)
  ''' </summary>
  ''' <value>returns an EmailField object</value>
  Public ReadOnly Property EmailColumn() As EmailColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(5), EmailColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.Email"></see>)
''' </summary>
''' <value>returns a EmailField object</value>
  Public Shared ReadOnly Property Email() As BaseClasses.Data.EmailColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.EmailColumn
    End Get
  End Property

  ''' <summary>
  ''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
  ''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
  ''' in the Record class (<see cref="UserRecord.Phone"></see>)
  ''' </summary>
  ''' <value>returns an StringField object</value>
  Public ReadOnly Property PhoneColumn() As StringColumn
    Get
      Return DirectCast(Me.TableDefinition.ColumnList(6), StringColumn)
    End Get
  End Property

''' <summary>
''' Convenience method that provides direct access to the value of the record that is in context.  In the event that 
''' there is no record in context, an exception is thrown.  It works exactly like its counterpart
''' in the Record class (<see cref="UserRecord.Phone"></see>)
''' </summary>
''' <value>returns a StringField object</value>
  Public Shared ReadOnly Property Phone() As BaseClasses.Data.StringColumn
    Get
      Return JobApplicationSystem.Business.UserTable.Instance.PhoneColumn
    End Get
  End Property


#End Region

#Region "Convenience methods to get field names"


#End Region

#Region "Convenience methods to operate on Where Clauses"

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal where As String) As UserRecord()

     ' Page 0 with a page size of 1073741824 (2^30) fetches everything up to that many rows.
     ' Rows beyond that count are never returned.
     Return GetRecords(where, Nothing, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(  ByVal join As BaseFilter , ByVal where As String) As UserRecord()

     Return GetRecords(join , where, Nothing, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy) As UserRecord()


    Return GetRecords(where, orderBy, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As UserRecord()


    Return GetRecords(join, where, orderBy, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize">pageSize parameter</paramref>
  '''  to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  '''	<param name="pageSize">The number of rows to a page,	which affects the pageNumber parameter.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, _
		ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()
    Dim whereFilter As SqlFilter = Nothing
    ' A where that is Nothing, empty or whitespace gives no filter, so every row is returned.
    ' Any other text is wrapped as raw SQL in a SqlFilter.
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    Dim join As BaseFilter = Nothing

    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, pageIndex, pageSize)

    ' ArrayList.ToArray with a type throws InvalidCastException if any element is not a
    ' UserRecord.
    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize">pageSize parameter</paramref>
  '''  to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  '''	<param name="pageSize">The number of rows to a page,	which affects the pageNumber parameter.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy,
                                    ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()
    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, pageIndex, pageSize)

    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, _
    ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()


    Dim join As BaseFilter = Nothing
    ' where must not be Nothing here, because GetFilter is called on it directly. Only Export
    ' checks for Nothing first.
    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)

    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
    ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()


    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)

    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

  ''' <summary>
  ''' Retrieves a list of User records
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize">pageSize parameter</paramref>
  '''  to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  '''	<param name="pageSize">The number of rows to a page,	which affects the pageNumber parameter.</param>
  '''	<param name="totalRecords">an output parameter, which tells you the total
  ''' number of records that could have been returned.  For instance, you may specify a
  ''' page size of 10 and pageNumber=0, which would return records 1-10; in addition the
  ''' totalRecords variable will tell you how many records would have been returned if the
  ''' page size weren't set to 10.  This may be used, for instance, to display "Page x of y" kind
  ''' of information to the user.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords as Integer) As UserRecord()

    Dim join As BaseFilter = Nothing
    ' totalRecords is passed ByRef, so the total match count from GetRecordList flows back to
    ' the caller.
    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex , pageSize, totalRecords)

    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

''' <summary>
''' Retrieves a list of User records
''' </summary>
'''	<param name="join">This is a clause which defer from the default join logic</param>
'''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
'''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
'''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
''' parameter works in conjunction with the <paramref cref="pageSize">pageSize parameter</paramref>
'''  to allow you to "page" through a result set.  If you specify a page size of 10, then
''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
'''	<param name="pageSize">The number of rows to a page,	which affects the pageNumber parameter.</param>
'''	<param name="totalRecords">an output parameter, which tells you the total
''' number of records that could have been returned.  For instance, you may specify a
''' page size of 10 and pageNumber=0, which would return records 1-10; in addition the
''' totalRecords variable will tell you how many records would have been returned if the
''' page size weren't set to 10.  This may be used, for instance, to display "Page x of y" kind
''' of information to the user.</param>
  ''' <returns>An array of UserRecord objects.</returns>
  Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, _
	ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords as Integer) As UserRecord()


    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex , pageSize, totalRecords)

    Return DirectCast(recList.ToArray(GetType(UserRecord)), UserRecord())
  End Function

  ''' <summary>
  ''' This method may be called after a Get... method on a table.
  ''' <example>
  ''' <code>Dim ds As DataSet = myTable.Get(...)
  '''Dim count As Integer = myTable.PostGetRecordCount(ds, mycolumns, where, filter, havingFilter)
  ''' </code>
  ''' </example>
  ''' </summary>
  Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer

    Return CType(UserTable.Instance.GetCountResponseForPost(UserTable.Instance.TableDefinition, selectCols, join, finalFilter), Integer)

  End Function


  Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As ArrayList

    Dim list As ArrayList = Nothing

    ' When a virtual table is given, its data source answers the request. isGetColumnValues is
    ' then not passed on, and only this table's path uses it.
    If IsNothing(table) Then
      list = UserTable.Instance.GetRecordListResponseForPost(UserTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
    ElseIf Not IsNothing(table) Then
      ' The virtual table's response replaces any lookup against this table.
      list = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
    End If

    Return list

  End Function

#End Region

#Region "Convenience methods to get the count of records matching a where clause"

  ''' <summary>
  ''' Gets a count of User records
  ''' </summary>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  ''' <returns>an integer value</returns>
  Public Shared Function GetRecordCount(ByVal where As String) As Integer

    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    ' A blank where counts all rows in the table.
    Return CType(UserTable.Instance.GetRecordListCount(Nothing, whereFilter, Nothing, Nothing), Integer)
  End Function

  ''' <summary>
  ''' Gets a count of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - this may be null or an empty string to indicate no filter.</param>
  ''' <returns>an integer value</returns>
  Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As String) As Integer

    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    Return CType(UserTable.Instance.GetRecordListCount(join, whereFilter, Nothing, Nothing), Integer)
  End Function


  ''' <summary>
  ''' Gets a count of User records
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  ''' <returns>an integer value</returns>
  Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer


    ' where must not be Nothing, because GetFilter is called on it without a check.
    Return CType(UserTable.Instance.GetRecordListCount(Nothing, [where].GetFilter(), Nothing, Nothing), Integer)
  End Function

  ''' <summary>
  ''' Gets a count of User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  ''' <returns>an integer value</returns>
  Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer


    Return CType(UserTable.Instance.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing), Integer)
  End Function

#End Region

#Region "Convenience methods to get a record"

  ''' <summary>
  ''' Gets a single record from User based on the where clause.
  ''' </summary>
  '''	<param name="where">The where clause - must not be null or an empty string.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal where As String) As UserRecord

    Dim orderBy As OrderBy = Nothing
    Return GetRecord(where, orderBy)
  End Function


  ''' <summary>
  ''' Gets a single record from User based on the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - must not be null or an empty string.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String) As UserRecord

    Dim orderBy As OrderBy = Nothing
    Return GetRecord(join, where, orderBy)
  End Function

  ''' <summary>
  ''' Gets a single record from User based on the where clause.
  ''' </summary>
  '''	<param name="where">The where clause - must not be null or an empty string.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As OrderBy) As UserRecord

    ' A blank where is not rejected. It gives no filter, and the first row of the whole table
    ' under orderBy is returned.
    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    Dim join As BaseFilter = Nothing
    ' Page 0 with size 1 fetches at most one row. With no orderBy, which matching row comes
    ' first is left to the database. Several matches are not reported as an error.
    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, 0, 1)

    Dim rec As UserRecord = Nothing
    ' No match returns Nothing rather than throwing.
    If recList.Count > 0 Then
      rec = DirectCast(recList(0), UserRecord)
    End If

    Return rec
  End Function


  ''' <summary>
  ''' Gets a single record from User based on the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where clause - must not be null or an empty string.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As UserRecord

    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    Dim recList As ArrayList = UserTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, 0, 1)

    Dim rec As UserRecord = Nothing
    If recList.Count > 0 Then
      rec = DirectCast(recList(0), UserRecord)
    End If

    Return rec
  End Function

#End Region

#Region "Convenience methods to get field values"

  ''' <summary>
  ''' Gets an array of values from the given column for records selected by the where clause.
  ''' </summary>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  ''' <returns>An array of string values</returns>
  Public Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
    ' Only the one requested column is selected. maxItems caps the values returned from page 0.
    Dim selColList = New SqlBuilderColumnSelection(False, True)
    selColList.AddColumn(col)

    Return UserTable.Instance.GetColumnValues(selColList, Nothing, [where].GetFilter(), Nothing, orderBy, 0, maxItems)
  End Function
  ''' <summary>
  ''' Gets an array of values from the given column for records selected by the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  ''' <returns>An array of string values</returns>
  Public Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseFilter , ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
    Dim selColList = New SqlBuilderColumnSelection(False, True)
    selColList.AddColumn(col)

    Return UserTable.Instance.GetColumnValues(selColList, join, [where].GetFilter(), Nothing, orderBy, 0, maxItems)
  End Function
#End Region

#Region "Convenience methods to get a DataTable for use in a data grid"

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  ''' <remarks></remarks>
  Public Shared Function GetDataTable(ByVal where As String) As DataTable
    ' Every matching record, up to 2^30, is loaded into memory as UserRecord objects before the
    ' DataTable is built.
    Dim recs As UserRecord() = UserTable.GetRecords(where)
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  ''' <remarks></remarks>
  Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String) As DataTable
    Dim recs As UserRecord() = UserTable.GetRecords(join , where)
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be Nothing to indicate no ordering.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy) As DataTable
    Dim recs As UserRecord() = UserTable.GetRecords(where, orderBy)
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be Nothing to indicate no ordering.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy) As DataTable
    Dim recs As UserRecord() = UserTable.GetRecords(join , where, orderBy )
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be Nothing to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recs As UserRecord() = UserTable.GetRecords(where, orderBy, pageIndex, pageSize)
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

  ''' <summary>
  ''' Gets an ADO.NET data table which contains all of the records in the 
  ''' database that satisfy the where clause.
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">A where-clause - this may be Nothing or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be Nothing to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>An ADO.NET <see cref="System.Data.DataTable">datatable</see>.</returns>
  Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recs As UserRecord() = UserTable.GetRecords(join , where, orderBy, pageIndex, pageSize)
    Return UserTable.Instance.CreateDataTable(recs, Nothing)
  End Function

#End Region

#Region "Convenience methods to operate over multiple records"

  ''' <summary>
  ''' Deletes a set of records from User based on the passed-in where clause.
  ''' </summary>
  '''	<param name="where">The where-clause that determines the scope of the record deletion - nothing is deleted when it is null or an empty string.</param>
  Public Shared Sub DeleteRecords(ByVal where As String)
    ' String comparison in Visual Basic treats Nothing as an empty string, so this test is False
    ' for both Nothing and "". Either one skips the delete, and only text with real characters
    ' gets to the Trim check below.
    If [where] <> Nothing Then
      ' Whitespace-only text is caught here. DeleteRecordList is therefore never called without
      ' a filter, and a blank argument can never clear the whole table.
      If [where].Trim() = "" Then
        Return
      End If

      ' The text goes into the SQL filter as is. Every row it matches is deleted in one call.
      Dim whereFilter As New SqlFilter([where])

      UserTable.Instance.DeleteRecordList(whereFilter)
    End If
  End Sub

  ''' <summary>
  ''' Gets a string representation of data from User based on the where clause.
  ''' </summary>
  '''	<param name="where">The where clause - may be null or an empty string to indicate no filter.</param>
  ''' <returns>A string value</returns>
  Public Shared Function [Export](ByVal where As String) As String

    Dim whereFilter As SqlFilter = Nothing
    If Not [where] Is Nothing AndAlso [where].Trim() <> "" Then
      whereFilter = New SqlFilter([where])
    End If

    ' A blank where exports every row of the table.
    Return UserTable.Instance.ExportRecordData(whereFilter)
  End Function

  ''' <summary>
  ''' Gets a string representation of data from User based on the where clause.
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null to indicate no filter.</param>
  ''' <returns>A string value.</returns>
  Public Shared Function [Export](ByVal where As WhereClause) As String

    Dim whereFilter As BaseFilter = Nothing
    ' Unlike the other WhereClause overloads, a Nothing where is allowed here and exports every
    ' row.
    If Not [where] Is Nothing Then
      whereFilter = [where].GetFilter()
    End If

    Return UserTable.Instance.ExportRecordData(whereFilter )
  End Function

#End Region

#Region "Convenience methods to get 'aggregates' of field values"

  ''' <summary>
  ''' Retrieves the sum of values from User records
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>A string value</returns>
  Public Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As WhereClause , ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

    Dim aggSelColList = New SqlBuilderColumnSelection(False, False)
    ' The sum is computed over the rows selected by where, orderBy and the page. Values outside
    ' the page do not count.
    aggSelColList.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Sum)

    ' The result comes back as a string, not a number. Callers must parse it.
    Return UserTable.Instance.GetColumnStatistics(aggSelColList , Nothing, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
  End Function

  ''' <summary>
  ''' Retrieves the sum of values from User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>A string value</returns>
  Public Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseFilter , ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

    ' Get the statistics from the database -- pass the orderBy as a parameter.
    Dim aggSelColList = New SqlBuilderColumnSelection(False, False)
    aggSelColList.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Sum)

    Return UserTable.Instance.GetColumnStatistics(aggSelColList, join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
  End Function

  ''' <summary>
  ''' Retrieves the count of values from User records
  ''' </summary>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>A string value</returns>
  Public Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn,ByVal  where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

    Dim aggSelColList = New SqlBuilderColumnSelection(False, False)
    ' Count applies to this column over the paged selection, and is returned as a string.
    aggSelColList.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Count)

    Return UserTable.Instance.GetColumnStatistics(aggSelColList, Nothing, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
  End Function

  ''' <summary>
  ''' Retrieves the count of values from User records
  ''' </summary>
  '''	<param name="join">This is a clause which defer from the default join logic</param>
  '''	<param name="where">The where-clause - this may be null or an empty collection to indicate no filter.</param>
  '''	<param name="orderBy">Order By expression.  May be null to indicate no ordering.</param>
  '''	<param name="pageIndex">zero-based page number to retrieve (e.g. 0, 1, 2...) This
  ''' parameter works in conjunction with the <paramref cref="pageSize parameter">pageSize
  ''' </paramref>
  ''' to allow you to "page" through a result set.  If you specify a page size of 10, then
  ''' pageNumber=0 will return records 1-10, pageNumber=1 will return records 11-20, etc.</param>
  ''' <param name="pageSize">The number of rows to a page, which affects the pageNumber parameter.
  ''' This parameter also affects the totalPages result.</param>
  ''' <returns>A string value</returns>
  Public Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn,ByVal  join As BaseFilter , ByVal  where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String

      Dim aggSelColList = New SqlBuilderColumnSelection(False, False)
      aggSelColList.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Count)

      Return UserTable.Instance.GetColumnStatistics(aggSelColList, join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
  End Function

#End Region

#Region "Convenience methods to get the Columns collection and CurrencyFormat"
  Public Shared Function GetColumns() As BaseColumn()
      Return UserTable.Instance.TableDefinition.Columns
  End Function

  Public Shared Function GetColumnList() As ColumnList
      Return UserTable.Instance.TableDefinition.ColumnList
  End Function

#End Region

#Region "Convenience method to create a Record"

  ''' <summary>
  ''' Creates an empty record - it is not added to the database until you call Save() on 
  ''' the returned record.
  ''' </summary>
  ''' <returns>A new User object.</returns>
  Public Shared Function CreateNewRecord() As IRecord

    Return UserTable.Instance.CreateRecord()
  End Function

  ''' <summary>
  ''' The record is created under the given temporary id instead of a generated one. Like the
  ''' overload above, it is not stored until saved.
  ''' </summary>
  Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord

    Return UserTable.Instance.CreateRecord(tempId)
  End Function


#End Region

#Region "Convenience methods to discover information about this table and it's columns"

  Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
      Dim col As BaseColumn = GetColumn(columnName)

      ' An unknown column name is reported as read-only. Callers can then treat a mistyped name
      ' as "do not edit".
      If IsNothing(col) OrElse col.IsValuesReadOnly Then
          Return True
      Else
          Return False
      End If
  End Function

  Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
      ' The lookup is by unique name. GetColumnByName below looks up by internal name, and the
      ' two can differ for the same column.
      Dim col As BaseColumn = UserTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
      Return col
  End Function

  Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn
    Dim col As BaseColumn = UserTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
    Return col
  End Function

#End Region

#Region "Convenience methods to get a typed Record object"

  ''' <summary>
  ''' Returns a UserRecord object for the given record id.  Note that 
  ''' this will cause a hit to the database to verify the id.
  ''' <example>
  ''' The following code snippet demonstrates how to set the Description column
  ''' of a record retrieved in this way:
  ''' <code>User.GetRecord("User_1;User_2", false).Description = "I am doing X."</code>
  ''' <code>GetRecord(objKey.ToString(), false).Description = "I am doing X."</code>
  ''' </example>
  ''' </summary>
  ''' <param name="id">The id of the record to retrieve.</param>
  ''' <param name="bMutable">Determines if the Records fetched can be modified.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As UserRecord
          ' Shadows hides every inherited GetRecord by name, so base overloads are not reachable
          ' through this class.
          Return DirectCast(UserTable.Instance.GetRecordData(id, bMutable), UserRecord)
  End Function

  ''' <summary>
  ''' Returns a UserRecord object for the given RecordIdentifier.  Note that 
  ''' this will cause a hit to the database to verify the id.
  ''' </summary>
  ''' <param name="id">The RecordIdentifier for the record to retrieve.</param>
  ''' <param name="bMutable">Determines if the Records fetched can be modified.</param>
  ''' <returns>A UserRecord object.</returns>
  Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As UserRecord
    Return DirectCast(UserTable.Instance.GetRecordData(id, bMutable), UserRecord)
  End Function

  ''' <summary>
  ''' Creates a new UserRecord object.
  ''' </summary>
  ''' <returns>The key of the new record.</returns>
  Public Function NewRecord(  ByVal UserName0Value As String, _
    ByVal PasswordValue As String, _
    ByVal FirstnameValue As String, _
    ByVal LastnameValue As String, _
    ByVal EmailValue As String, _
    ByVal PhoneValue As String ) as BaseClasses.Data.KeyValue

      ' UserId0 is left unset here. Create is the step that stores the record, and GetID is only
      ' read after it.
      Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)

      rec.SetString(UserName0Value, Me.UserName0Column)
      rec.SetString(PasswordValue, Me.PasswordColumn)
      rec.SetString(FirstnameValue, Me.FirstnameColumn)
      rec.SetString(LastnameValue, Me.LastnameColumn)
      rec.SetString(EmailValue, Me.EmailColumn)
      rec.SetString(PhoneValue, Me.PhoneColumn)
      ' The six string values must be set before Create. Values set after this call are not part
      ' of the stored record.
      rec.Create()
      return rec.GetID()
  End Function

  Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
      UserTable.Instance.DeleteOneRecord(kv)
  End Sub

  Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
      ' Any exception from GetRecord counts as "not found", including connection or query
      ' failures. A False result does not prove the row is absent.
      Dim found As Boolean = True
      Try
          GetRecord(kv, False)
      Catch ex As Exception
          found = False
      End Try

      Return found


  End Function

#End Region

#Region "Convenience methods to get the key of the record from an object that contains a key"

  Public Shared Function GetPrimaryKeyColumns() As ColumnList
    ' Returns Nothing when the definition has no primary key, so callers must check before using
    ' the list.
    If (Not IsNothing(UserTable.Instance.TableDefinition.PrimaryKey)) Then
      Return UserTable.Instance.TableDefinition.PrimaryKey.Columns
    End If

  return Nothing   
  End Function

  Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
    Dim keyValue As KeyValue = Nothing

    If (Not IsNothing(UserTable.Instance.TableDefinition.PrimaryKey)) Then
      Dim isCompositeKey As Boolean = False
      ' CType throws if the primary key is not a BaseKey, so this cast relies on the definition
      ' producing one.
      isCompositeKey = CType(UserTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey

      ' An array key is split per column only when the primary key is composite. Otherwise, or
      ' for a non-array key, the whole key goes through CStr and ParseValue. With a composite
      ' key, a Nothing key throws at key.GetType().
      If (isCompositeKey AndAlso key.GetType().IsArray) Then
        keyValue = New KeyValue()
        Dim keyStr As String = ""

        Dim keyValues As Array = CType(key, Array)
        If (Not IsNothing(keyValues)) Then
          Dim len As Integer = keyValues.Length
          Dim cols As ColumnList = CType(UserTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns
          Dim colsCount As Integer = 0

          For Each col As BaseColumn In cols
              ' Array elements map to key columns by position. An array shorter than the column
              ' list throws when GetValue runs past its end. Extra elements are ignored.
              Dim colValue As String = CStr(keyValues.GetValue(colsCount))
              ' Virtual tables store key parts under the column UniqueName and tables under InternalName.
              ' A KeyValue built the other way will not match the definition.
              If UserTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
                keyValue.AddElement(col.UniqueName, colValue)
              Else
                keyValue.AddElement(col.InternalName, colValue)
              End If

              colsCount += 1
          Next
        End If
      Else
        ' A non-composite key is passed through CStr and parsed as one value.
        keyValue = UserTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
      End If
    End If

    ' Nothing is returned when the table has no primary key.
    Return keyValue
  End Function

#End Region

#Region "Convenience methods to get at records via DisplayFormat"


  Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String
    ' Only an expandable foreign key on a single column is handled. Any other column yields
    ' Nothing.
    Dim fk As ForeignKey = UserTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
    If fk Is Nothing Then
      Return Nothing
    End If

    Dim displayCols As String = fk.PrimaryKeyDisplayColumns

    ' Only display settings that start with "=" are treated as formulas. Any other setting
    ' returns Nothing from this method, even when a foreign key exists.
    If displayCols.Trim().StartsWith("=") Then
      Dim dfkaTableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
      ' Trim("="c) strips '=' from both ends, then spaces are trimmed. For example, "=
      ' Dept.Title" becomes "Dept.Title", and the prefix step below turns it into "Title".
      Dim dfkaFormula As String = displayCols.Trim("="c).Trim()

      ' The table prefix is matched ignoring case. "dept.Title" is cut the same way as
      ' "Dept.Title".
      If dfkaFormula.StartsWith(dfkaTableCodeName & ".", StringComparison.InvariantCultureIgnoreCase) Then
        dfkaFormula = dfkaFormula.Substring(dfkaTableCodeName.Length + 1)
      End If

      For Each fkRefCol As BaseColumn In fk.PrimaryKeyTableDefinition.Columns

        ' This match uses the = operator, so it follows Option Compare (Binary unless the
        ' project sets it), unlike the case-insensitive prefix test above. A plain column
        ' reference is formatted directly and skips the formula evaluator.
        If dfkaFormula = fkRefCol.CodeName Then
          Return rec.Format(fkRefCol)
        End If

      Next

      ' The untrimmed display text, with its leading "=", is passed to the evaluator. The record
      ' is registered under the referenced table's code name so the formula can name it.
      Return EvaluateFormula(displayCols, rec, Nothing, fk.PrimaryKeyTableDefinition.TableCodeName)
    End If

    Return Nothing
  End Function

  Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String
    ' A Nothing key gives Nothing, while a missing table or a failed lookup below gives "".
    ' Callers can tell "no key" apart from "key not resolved".
    If keyValue Is Nothing Then
      Return Nothing
    End If

    Dim fk As ForeignKey = UserTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
    If fk Is Nothing Then
      Return Nothing
    End If

    Dim displayCols As String = fk.PrimaryKeyDisplayColumns

    If displayCols.Trim().StartsWith("=") Then
      Dim dfkaTableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
      ' CType throws if the registered table object is not a PrimaryKeyTable. A Nothing result
      ' is allowed and leads to "".
      Dim table As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(dfkaTableCodeName), PrimaryKeyTable)

      Dim record As BaseRecord = Nothing
      If Not table Is Nothing Then
        Try
          ' Any failure while loading the referenced record is swallowed here and turned into an
          ' empty display value.
          record = CType(table.GetRecordData(keyValue, False), BaseRecord)
        Catch
          record = Nothing
        End Try
      End If

      If record Is Nothing Then
        ' An unresolved key is shown as an empty string, not as the raw key value.
        Return ""
      End If

      Dim dfkaCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
      Dim dfkaFormula As String = displayCols.Trim("="c).Trim()

      If dfkaFormula.StartsWith(dfkaCodeName & ".", StringComparison.InvariantCultureIgnoreCase) Then
        dfkaFormula = dfkaFormula.Substring(dfkaCodeName.Length + 1)
      End If

      For Each fkRefCol As BaseColumn In fk.PrimaryKeyTableDefinition.Columns

        If dfkaFormula = fkRefCol.CodeName Then
          Return record.Format(fkRefCol)
        End If

      Next


      ' The referenced record, not a record of this table, is the data source for the formula.
      Return EvaluateFormula(displayCols, record, formatPattern, dfkaTableCodeName)
    End If

    Return Nothing
  End Function
#End Region

#Region "Convenience methods to deal with Formulas"

  Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
    ' A new evaluator is built on every call, so variables added below never collide with ones
    ' from an earlier call.
    Dim evaluator As New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)

    If Not IsNothing(dataSourceForEvaluate) Then
      ' A variable is only registered when there is a data source. A formula that names the
      ' record then cannot resolve it when dataSourceForEvaluate is Nothing.
      evaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
    End If
    evaluator.DataSource = dataSourceForEvaluate

    Dim res As Object = evaluator.Evaluate(formula)

    ' A Nothing result is returned as "", so callers never get Nothing from this method.
    If res Is Nothing Then
      Return ""
    End If

    ' The format pattern is applied only when it has text. Otherwise the raw result's ToString
    ' is used.
    If Not String.IsNullOrEmpty(format) Then
      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(res, format)
    Else
      Return res.ToString()
    End If

  End Function

#End Region


End Class
