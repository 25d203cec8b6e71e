Option Strict On
Imports System
Imports System.Data
Imports System.Collections
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


#Region "BaseEmploymentHistoryTable Class"

<Serializable()> _
Public Class BaseEmploymentHistoryTable
  Inherits PrimaryKeyTable
  
  Private ReadOnly TableDefinitionString As String
  
  Protected Sub New()
    ' Must be assigned before Initialize, which parses it. Being ReadOnly, it can only be set in
    ' a constructor.
    TableDefinitionString = EmploymentHistoryDefinition.GetXMLString()
    Initialize()
  End Sub
  
  ''' <summary>
  ''' Runs from the constructor. Because it is Overridable, an override runs before any
  ''' constructor code of a derived class, so it must not rely on fields that such a constructor
  ''' sets.
  ''' </summary>
  Protected Overridable Sub Initialize()
    Dim def As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)
    
    TableDefinition = New TableDefinition()
    ' CreateQualifiedName joins the two parts into "type name, assembly name". Renaming the
    ' class, its namespace or the assembly requires updating both strings here and the one for
    ' the record class below.
    TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.EmploymentHistoryTable")
    ' Fills the new TableDefinition, including ColumnList, from the definition. Everything below
    ' that reads columns, the connection name or the adapter depends on this running first.
    def.InitializeTableDefinition(TableDefinition)
    
    ' Must be read before the adapter is built, because the adapter takes its connection name
    ' from this value.
    ConnectionName = def.GetConnectionName()     
    RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.EmploymentHistoryRecord")
    ApplicationName = "JobApplicationSystem"
    
    DataAdapter = New JobApplicationSystem.Data.EmploymentHistorySqlTable()
    ' DataAdapter is held as a base type, so the cast is needed to reach ConnectionName on the
    ' concrete adapter.
    CType(DataAdapter, JobApplicationSystem.Data.EmploymentHistorySqlTable).ConnectionName = ConnectionName
    ' The adapter's metadata is shared with the table definition only after the adapter exists.
    ' Reordering these lines would copy a Nothing adapter.
    TableDefinition.AdapterMetaData = DataAdapter.AdapterMetaData
    
    
    
  
    ' These lookups index ColumnList, so they only work after InitializeTableDefinition has
    ' filled it.
    ID0Column.CodeName = "ID0"
    ApplicantIDColumn.CodeName = "ApplicantID"
    EmployerNameColumn.CodeName = "EmployerName"
    EmployerLocationColumn.CodeName = "EmployerLocation"
    DateStartedColumn.CodeName = "DateStarted"
    DateLeftColumn.CodeName = "DateLeft"
    JobTitleColumn.CodeName = "JobTitle"
  End Sub
  
  
   Public ReadOnly Property ID0Column() As NumberColumn
    Get
      ' Each column accessor relies on the fixed position of its column in the table definition,
      ' from 0 for ID0 to 6 for JobTitle. Reordering the definition makes the cast return the
      ' wrong column or throw InvalidCastException.
      Return CType(Me.TableDefinition.ColumnList(0), NumberColumn)
    End Get
   End Property
  
  
   ''' <summary>
   ''' The Shared column accessors all go through EmploymentHistoryTable.Instance, so they return
   ''' the same column objects as the instance properties.
   ''' </summary>
   Public ReadOnly Shared Property ID0() As NumberColumn
    Get
      Return EmploymentHistoryTable.Instance.ID0Column
    End Get
End Property

   Public ReadOnly Property ApplicantIDColumn() As NumberColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(1), NumberColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property ApplicantID() As NumberColumn
    Get
      Return EmploymentHistoryTable.Instance.ApplicantIDColumn
    End Get
End Property

   Public ReadOnly Property EmployerNameColumn() As StringColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(2), StringColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property EmployerName() As StringColumn
    Get
      Return EmploymentHistoryTable.Instance.EmployerNameColumn
    End Get
End Property

   Public ReadOnly Property EmployerLocationColumn() As StringColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(3), StringColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property EmployerLocation() As StringColumn
    Get
      Return EmploymentHistoryTable.Instance.EmployerLocationColumn
    End Get
End Property

   Public ReadOnly Property DateStartedColumn() As DateColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(4), DateColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property DateStarted() As DateColumn
    Get
      Return EmploymentHistoryTable.Instance.DateStartedColumn
    End Get
End Property

   Public ReadOnly Property DateLeftColumn() As DateColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(5), DateColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property DateLeft() As DateColumn
    Get
      Return EmploymentHistoryTable.Instance.DateLeftColumn
    End Get
End Property

   Public ReadOnly Property JobTitleColumn() As StringColumn
    Get
      Return CType(Me.TableDefinition.ColumnList(6), StringColumn)
    End Get
   End Property
  
  
   Public ReadOnly Shared Property JobTitle() As StringColumn
    Get
      Return EmploymentHistoryTable.Instance.JobTitleColumn
    End Get
End Property

''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecords(ByVal where As String) As EmploymentHistoryRecord()
    ' Page 0 with a page size of 1073741824 (2^30) returns every matching row in one page, up to
    ' that many.
    Return GetRecords(where, Nothing, 0, 1073741824)
  End Function

''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecords(ByVal join As BaseFilter, ByVal  where As String) As EmploymentHistoryRecord()
    Return GetRecords(join, where, Nothing, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  Public Shared Overloads Function GetRecords(ByVal where As String,ByVal orderBy As OrderBy) As EmploymentHistoryRecord()
    Return GetRecords(where, orderBy, 0, 1073741824)
  End Function

  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  Public Shared Overloads Function GetRecords(ByVal join As BaseFilter, ByVal where As String,ByVal orderBy As OrderBy) As EmploymentHistoryRecord()
    Return GetRecords(join, where, orderBy, 0, 1073741824)
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  Public Shared Overloads Function GetRecords(ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
    Dim whereClause As SqlFilter = Nothing
    
    ' A Nothing or whitespace-only filter leaves whereClause as Nothing, so every record is
    ' queried.
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    Dim join As BaseFilter = Nothing
    
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, pageIndex, pageSize)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  Public Shared Overloads Function GetRecords(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, whereClause, Nothing, orderBy, pageIndex, pageSize)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  Public Shared Overloads Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
    Dim join As BaseFilter = Nothing
    ' The WhereClause overloads call where.GetFilter() without a check, so where must not be
    ' Nothing. Pass an empty WhereClause to select all rows.
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  Public Shared Overloads Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  ''' <param name="totalRecords">An out parameter that returns the total number of records that match the query, which may be more than were returned.</param>
  Public Shared Overloads Function GetRecords(ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As EmploymentHistoryRecord()
    Dim join As BaseFilter = Nothing
    ' totalRecords is filled by GetRecordList with the full match count, which can exceed the
    ' length of the returned page.
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function
  
  ''' <summary>
  ''' Return all the Employment histories for this instance filtered by the parameters.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <param name="pageIndex">The zero based page index of the records.</param>
  ''' <param name="pageSize">The total number of records in each page.</param>
  ''' <param name="totalRecords">An out parameter that returns the total number of records that match the query, which may be more than were returned.</param>
  Public Shared Overloads Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As EmploymentHistoryRecord()
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
    
    Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
  End Function


  ''' <summary>
  ''' This method performs the GetRecordCount operation on a POST request.
  ''' </summary>
  Public Shared Function PostGetRecordCount(ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Integer
    
    ' The count response is converted to Integer with CType.
    Return CType(EmploymentHistoryTable.Instance.GetCountResponseForPost(EmploymentHistoryTable.Instance.TableDefinition, selectCols, join, finalFilter), Integer)
  End Function

  

  ''' <summary>
  ''' This method performs the GetRecordList operation on a POST request.
  ''' </summary>
  Public Shared Function PostGetRecordList(ByVal requestedSelection As SqlBuilderColumnSelection, _
                ByVal workingSelection As SqlBuilderColumnSelection, _
                ByVal distinctSelection As SqlBuilderColumnSelection, _
                ByVal join As BaseFilter, ByVal filter As BaseFilter, _
                ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, _
                ByVal startIndex As Integer, ByVal count As Integer, _
                ByRef totalCount As Integer, ByVal fromDataSource As Boolean, _
                Optional ByVal table As KeylessVirtualTable = Nothing, _
                Optional ByVal isGetColumnValues As Boolean = False) As ArrayList
    
    Dim recList As ArrayList = Nothing
    
    ' With no virtual table given, this table answers the request. Otherwise the virtual table
    ' does. Exactly one branch always runs, and isGetColumnValues reaches only the first one.
    If IsNothing(table) Then
      recList = EmploymentHistoryTable.Instance.GetRecordListResponseForPost( _
                                  EmploymentHistoryTable.Instance.TableDefinition, _
                                  requestedSelection, _
                                  workingSelection, _
                                  distinctSelection, _
                                  join, filter, _
                                  groupBy, sortOrder, startIndex, _
                                  count, totalCount, fromDataSource, _
                                  isGetColumnValues)
    ElseIf Not IsNothing(table) Then
        recList = table.GetDataSourceResponseForPost( _
                                requestedSelection, _
                                workingSelection, _
                                distinctSelection, _
                                join, filter, _
                                groupBy, sortOrder, startIndex, _
                                count, totalCount, fromDataSource)
    End If
      
    Return recList
  End Function

  ''' <summary>
  ''' Gets the number of employment histories in this instance that match the the selection criteria.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecordCount(ByVal where As String) As Integer
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    ' A Nothing filter counts every record.
    Return CInt(EmploymentHistoryTable.Instance.GetRecordListCount(Nothing, whereClause, Nothing, Nothing))
  End Function

  ''' <summary>
  ''' Gets the number of employment histories in this instance that match the the selection criteria.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecordCount(ByVal join As BaseFilter, ByVal where As String) As Integer
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    Return CInt(EmploymentHistoryTable.Instance.GetRecordListCount(join, whereClause, Nothing, Nothing))
  End Function

  ''' <summary>
  ''' Gets the number of employment histories in this instance that match the the selection criteria.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecordCount(ByVal where As WhereClause) As Integer
    Return CInt(EmploymentHistoryTable.Instance.GetRecordListCount(Nothing, where.GetFilter(), Nothing, Nothing))
  End Function

  ''' <summary>
  ''' Gets the number of employment histories in this instance that match the the selection criteria.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
    Return CInt(EmploymentHistoryTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
  End Function

  ''' <summary>
  ''' Return the first employment history that matches the passed filter.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecord(ByVal where As String) As EmploymentHistoryRecord
    Dim orderBy As OrderBy = Nothing
    Return GetRecord(where,orderBy)
  End Function
  
  ''' <summary>
  ''' Return the first employment history that matches the passed filter.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  Public Shared Overloads Function GetRecord(ByVal join As BaseFilter, ByVal where As String) As EmploymentHistoryRecord
    Dim orderBy As OrderBy = Nothing
    Return GetRecord(join, where, orderBy)
  End Function
  
  ''' <summary>
  ''' Return the first employment history that matches the passed filter.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  Public Shared Overloads Function GetRecord(ByVal where As String,ByVal orderBy As OrderBy) As EmploymentHistoryRecord
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    Dim join As BaseFilter = Nothing
    ' Page 0 of size 1 fetches at most one row. Without an orderBy, which matching row counts as
    ' first is not fixed by this code.
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join,whereClause, Nothing, orderBy, 0, 1)
    
    Dim rec As EmploymentHistoryRecord = Nothing
    ' No match returns Nothing, not an exception.
    If recList.Count > 0 Then
      rec = CType(recList(0), EmploymentHistoryRecord)
    End If
    
    Return rec
  End Function
 
  ''' <summary>
  ''' Return the first employment history that matches the passed filter.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  Public Shared Overloads Function GetRecord(ByVal join As BaseFilter, ByVal where As String,ByVal orderBy As OrderBy) As EmploymentHistoryRecord
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    Dim recList As ArrayList = EmploymentHistoryTable.Instance.GetRecordList(join,whereClause, Nothing, orderBy, 0, 1)
    
    Dim rec As EmploymentHistoryRecord = Nothing
    If recList.Count > 0 Then
      rec = CType(recList(0), EmploymentHistoryRecord)
    End If
    
    Return rec
  End Function
  
  ''' <summary>
  ''' Gets the values in this table for the passed Column for the records that match the passed WhereClause.
  ''' </summary>
  ''' <param name="col">Column for which to get the values</param>
  ''' <param name="where">WhereClause that limits the records from which the values are taken.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before the values are returned.</param>
  ''' <param name="maxItems">Maximum number of items to be returned in the list.</param>
  ''' <returns>Array of strings representing the requested column values.</returns>
  Public Shared Overloads Function GetValues(ByVal col As BaseColumn, ByVal where As WhereClause, _
                                             ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
    selectedCols.AddColumn(col)
    ' maxItems is applied as the page size of page 0.
    Return EmploymentHistoryTable.Instance.GetColumnValues(selectedCols, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
  End Function

  ''' <summary>
  ''' Gets the values in this table for the passed Column for the records that match the passed WhereClause.
  ''' </summary>
  ''' <param name="col">Column for which to get the values</param>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">WhereClause that limits the records from which the values are taken.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before the values are returned.</param>
  ''' <param name="maxItems">Maximum number of items to be returned in the list.</param>
  ''' <returns>Array of strings representing the requested column values.</returns>
  Public Shared Overloads Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where As WhereClause, _
                                             ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
    selectedCols.AddColumn(col)
    Return EmploymentHistoryTable.Instance.GetColumnValues(selectedCols, join, where.GetFilter(), Nothing, orderBy, 0 , maxItems)
  End Function
  

      
  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal where As String) As DataTable
    ' Loads all matching records into memory, up to 2^30, before building the DataTable.
    Dim recList As EmploymentHistoryRecord() = GetRecords(where)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function

 
  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal join As BaseFilter, ByVal where As String) As DataTable
    Dim recList As EmploymentHistoryRecord() = GetRecords(join, where)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function
  
  
  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal where As String,ByVal orderBy As OrderBy) As DataTable
    Dim recList As EmploymentHistoryRecord() = GetRecords(where, orderBy)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function

  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <param name="where">A WhereClause that will filter the items retrieved from the database.</param>
  ''' <param name="orderBy">An OrderBy object used to sort the data before it is returned.</param>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal join As BaseFilter, ByVal where As String,ByVal orderBy As OrderBy) As DataTable
    Dim recList As EmploymentHistoryRecord() = GetRecords(join, where, orderBy)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function
  
  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal where As String, ByVal orderBy As OrderBy, _
                                                ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recList As EmploymentHistoryRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function
  
  ''' <summary>
  ''' This is a convenience method that provides direct access to the data store on each of the fields in a
  ''' table, providing the developer with the ability to directly, and programmatically, set and retrieve a
  ''' record value. The DataTable that gets returned can be held in memory and operated against. For example,
  ''' performing aggregate calculations.
  ''' </summary>
  ''' <param name="join">A BaseFilter that contains join information for the query.</param>
  ''' <returns>DataTable</returns>
  Public Shared Overloads Function GetDataTable(ByVal join As BaseFilter, ByVal where As String, ByVal orderBy As OrderBy, _
                                                ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
    Dim recList As EmploymentHistoryRecord() = GetRecords(join, where, orderBy, pageIndex, pageSize)
    Return EmploymentHistoryTable.Instance.CreateDataTable(recList, Nothing)
  End Function
  
  
  Public Shared Overloads Sub DeleteRecords(ByVal where As String)
    ' In Visual Basic a String compared with "= Nothing" is also true for "", so both Nothing
    ' and an empty filter leave here without deleting anything. The query methods treat a blank
    ' filter as "no filter"; here a blank filter deletes nothing instead of every row.
    If where = Nothing Then
      Exit Sub
    End If
    
    ' A filter of only spaces is caught here, because the check above does not trim. Only a
    ' filter with real text ever reaches DeleteRecordList.
    If where.Trim = "" Then
      Exit Sub
    End If
    
    Dim whereClause As New SqlFilter(where)
    
    EmploymentHistoryTable.Instance.DeleteRecordList(whereClause)
  End Sub

  Public Shared Overloads Function Export(ByVal where As String) As String
    Dim whereClause As SqlFilter = Nothing
    If (where IsNot Nothing) AndAlso (where.Trim() <> "") Then
      whereClause = New SqlFilter(where)
    End If
    
    ' A blank filter reaches ExportRecordData as Nothing.
    Return EmploymentHistoryTable.Instance.ExportRecordData(whereClause)
  End Function
  
  ''' <summary>
  ''' Unlike the other WhereClause overloads, a Nothing where is accepted here and passes no
  ''' filter.
  ''' </summary>
  Public Shared Overloads Function Export(ByVal where As WhereClause) As String

    Dim whereClause As BaseFilter = Nothing
    If where IsNot Nothing Then
       whereClause = where.GetFilter()
    End If
    
    Return EmploymentHistoryTable.Instance.ExportRecordData(whereClause)
 
  End Function


  ''' <summary>
  ''' The sum comes back as a String. The page index and size are passed through to
  ''' GetColumnStatistics together with the filter.
  ''' </summary>
  Public Shared Overloads Function GetSum(ByVal col As BaseColumn, _
                                          ByVal where As WhereClause, _
                                          ByVal orderBy As OrderBy, _
                                          ByVal pageIndex As Integer, _
                                          ByVal pageSize As Integer) As String
    
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
    selectedCols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
    Return EmploymentHistoryTable.Instance.GetColumnStatistics(selectedCols, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
  End Function
      
  Public Shared Overloads Function GetSum(ByVal col As BaseColumn, ByVal join As BaseFilter, _
                                          ByVal where As WhereClause, _
                                          ByVal orderBy As OrderBy, _
                                          ByVal pageIndex As Integer, _
                                          ByVal pageSize As Integer) As String
    
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
    selectedCols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
    Return EmploymentHistoryTable.Instance.GetColumnStatistics(selectedCols, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                                       
  End Function
  
  ''' <summary>
  ''' The count comes back as a String, like GetSum, and is limited by the same filter and paging
  ''' arguments.
  ''' </summary>
  Public Shared Overloads Function GetCount(ByVal col As BaseColumn, _
                                            ByVal where As WhereClause, _
                                            ByVal orderBy As OrderBy, _
                                            ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, False)
    selectedCols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
    Return EmploymentHistoryTable.Instance.GetColumnStatistics(selectedCols, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                                       
  End Function
      
  Public Shared Overloads Function GetCount(ByVal col As BaseColumn,ByVal join As BaseFilter, _
                                            ByVal where As WhereClause, _
                                            ByVal orderBy As OrderBy, _
                                            ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
    
    Dim selectedCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(false, False)
    selectedCols.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
    Return EmploymentHistoryTable.Instance.GetColumnStatistics(selectedCols, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                                       
  End Function
  
''' <summary>
  ''' Returns the all the columns in the EmploymentHistory table.
  ''' </summary>
  Public Shared Function GetColumns() As BaseColumn()
    Return EmploymentHistoryTable.Instance.TableDefinition.Columns
  End Function

  ''' <summary>
  ''' Returns the ColumnList object for the table.
  ''' </summary>
  Public Shared Function GetColumnList() As ColumnList
    Return EmploymentHistoryTable.Instance.TableDefinition.ColumnList
  End Function
  
 
  ''' <summary>
  ''' Creates a new EmploymentHistoryRecord instance.
  ''' </summary>
  Public Shared Function CreateNewRecord() As IRecord
    Return EmploymentHistoryTable.Instance.CreateRecord()
  End Function

  Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
    Return EmploymentHistoryTable.Instance.CreateRecord(tempId)
  End Function

  '''<summary>
  '''Returns true if the passed column can not be directly written to.
  '''<param>columnName - the column being checked</param>
  '''</summary>
 Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
        ' A name that matches no column is reported as read-only, so callers never try to write
        ' to it.
        Dim col As BaseColumn = GetColumn(columnName)
        If IsNothing(col) Then
          Return True
        Else
          Return col.IsValuesReadOnly
        End If
  End Function
  
  ''' <summary>
  ''' Method to get the table's column objects
  ''' <param>uniqueColumnName - the unique name for the column object</param>
  ''' </summary>
  Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
    ' Looks up by unique name. GetColumnByName below looks up by internal name, and the two
    ' names need not be the same.
    Dim column As BaseColumn = EmploymentHistoryTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
    Return column
  End Function

  Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn
    Dim column As BaseColumn = EmploymentHistoryTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
    Return column
  End Function

  ''' <summary>
  ''' Returns an EmploymentHistoryRecord populated with the data for an identifier.
  ''' </summary>
  ''' <param name="id">The key that points to the record.</param>
  ''' <param name="bMutable">If true, the record will be opened for edit.</param>
  Public Shared Overloads Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As EmploymentHistoryRecord
    Return  CType(EmploymentHistoryTable.Instance.GetRecordData(id, bMutable), EmploymentHistoryRecord)
  End Function

  ''' <summary>
  ''' Returns an EmploymentHistoryRecord populated with the data for an identifier.
  ''' </summary>
  ''' <param name="id">The identifier that points to the record.</param>
  ''' <param name="bMutable">If true, the record will be opened for edit.</param>
  Public Shared Overloads Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As EmploymentHistoryRecord
    Return  CType(EmploymentHistoryTable.Instance.GetRecordData(id, bMutable), EmploymentHistoryRecord)
  End Function

  ''' <summary>
  ''' Creates a new record from the passed values and returns its key.
  ''' </summary>
  ''' <param name="ApplicantIDValue">ApplicantIDColumn</param>
  ''' <param name="EmployerNameValue">EmployerNameColumn</param>
  ''' <param name="EmployerLocationValue">EmployerLocationColumn</param>
  ''' <param name="DateStartedValue">DateStartedColumn</param>
  ''' <param name="DateLeftValue">DateLeftColumn</param>
  ''' <param name="JobTitleValue">JobTitleColumn</param>
  Public Function NewRecord(
                              ByVal ApplicantIDValue As String, _
                              ByVal EmployerNameValue As String, _
                              ByVal EmployerLocationValue As String, _
                              ByVal DateStartedValue As String, _
                              ByVal DateLeftValue As String, _
                              ByVal JobTitleValue As String) As KeyValue
                              
      ' Every value is passed as text and converted by SetString for its column's type. ID0 is
      ' not set here, and the key is read back after Create.
      Dim rec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)
      
      rec.SetString(ApplicantIDValue, Me.ApplicantIDColumn)
      rec.SetString(EmployerNameValue, Me.EmployerNameColumn)
      rec.SetString(EmployerLocationValue, Me.EmployerLocationColumn)
      rec.SetString(DateStartedValue, Me.DateStartedColumn)
      rec.SetString(DateLeftValue, Me.DateLeftColumn)
      rec.SetString(JobTitleValue, Me.JobTitleColumn)
      
      ' Create must run before GetID so that the returned key belongs to the stored record.
      rec.Create()
      
      Return rec.GetID()
  End Function

  Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
    EmploymentHistoryTable.Instance.DeleteOneRecord(kv)
  End Sub
  
  ''' <summary>
  ''' Any exception from the lookup counts as "no such record", whatever its cause. A failed
  ''' connection therefore also returns False, just like a missing key.
  ''' </summary>
  Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean    
    Dim recordExists As Boolean = True
    Try
      GetRecord(kv, False)
    Catch ex As Exception
      recordExists = False           
    End Try
    Return recordExists
  End Function
  
  Public Shared Function GetPrimaryKeyColumns() As ColumnList      
    ' Returns Nothing when the table has no primary key.
    If IsNothing(EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey) = False Then            
      Return CType(EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns        
    End If
    Return Nothing    
  End Function
  
  ''' <summary>
  ''' Turns a caller's key into a KeyValue. If the table has no primary key, this returns Nothing.
  ''' If there is a primary key, key must not be Nothing, because key.GetType() is called on it.
  ''' </summary>
  Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
    Dim kv As KeyValue = Nothing  
    If IsNothing(EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey) = False Then              
      Dim bComposite As Boolean = False		
      bComposite = CType(EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey, BaseKey).IsCompositeKey	
      ' An array is split into key parts only when the key really is composite. Any other key is
      ' cast to String and parsed by the primary key, so for a single-column key the value must
      ' convert to String.
      If (bComposite AndAlso key.GetType().IsArray) Then
        kv = New KeyValue()
        Dim colName As String = ""
        Dim keyValues As Array = CType(key, Array)
        If IsNothing(keyValues) = False Then
          Dim len As Integer = keyValues.Length
          Dim cols As ColumnList = CType(EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey, BaseKey).Columns           
          Dim pos As Integer = 0	    
   ' Array elements are matched to key columns by position. For a two-column key, {"5", "7"}
   ' puts "5" on the first key column and "7" on the second. Each element is cast to String,
   ' and the array needs at least as many elements as there are key columns.
   For Each col As BaseColumn In cols
            Dim val As String = CType(keyValues.GetValue(pos), String)	     
            ' Virtual tables name key parts by the column's unique name, and all other tables
            ' use the internal name. A KeyValue built with the wrong kind of name will not match
            ' the table's key.
            If EmploymentHistoryTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
              kv.AddElement(col.UniqueName, val)
            Else
              kv.AddElement(col.InternalName, val)
            End If
            pos += 1
   Next
 End If
      Else               
      kv = EmploymentHistoryTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
      End If
    End If
    Return kv
  End Function
  
  
  	
   ''' <summary>
   ''' Returns display text for a foreign key column of this table. It only applies when the
   ''' referenced table's display columns start with "=", which marks them as a formula. It
   ''' returns Nothing when col has no expandable single-column foreign key or when the display
   ''' columns are not a formula.
   ''' </summary>
   Public Shared Function GetDFKA(ByVal rec As BaseRecord, ByVal col As BaseColumn) As String
    Dim key As ForeignKey = EmploymentHistoryTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
    If key Is Nothing Then
      Return Nothing
    End If
  
    Dim keyDKAColumns As String = key.PrimaryKeyDisplayColumns
    ' Only the trimmed text is tested for "=", so display columns with leading spaces still
    ' count as a formula.
    If keyDKAColumns.Trim().StartsWith("=") Then
      Dim tableCodeName As String = key.PrimaryKeyTableDefinition.TableCodeName 
   ' Strips every leading and trailing "=" and then the spaces. A further optional
   ' "TableCodeName." prefix, matched case-insensitively, is removed below. For example,
   ' "=Applicant.FullName" on a table coded "Applicant" leaves "FullName".
   Dim Formula As String = keyDKAColumns.Trim(New Char() {"="c}).Trim()
If Formula.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase) Then
Formula = Formula.Substring(tableCodeName.Length + 1)
End If
      For Each column As BaseColumn In key.PrimaryKeyTableDefinition.Columns
        ' If what remains is exactly one column code name (a case-sensitive comparison), that
        ' column is formatted directly and the formula evaluator is skipped.
        If Formula = column.CodeName Then
          Return rec.Format(column)
        End If
      Next  
      Dim name As String = key.PrimaryKeyTableDefinition.TableCodeName
      ' The original, unstripped text (still starting with "=") is what gets evaluated. The
      ' record is registered under the table code name so that the formula can refer to
      ' "TableCodeName.Column".
      Return EvaluateFormula(keyDKAColumns, rec ,Nothing, name)
    End If      
    Return Nothing
  End Function
  	
   ''' <summary>
   ''' Same as the overload above, but the referenced record is first loaded by keyValue. A
   ''' Nothing keyValue, a missing foreign key or a display setting that is not a formula give
   ''' Nothing. A formula whose referenced record cannot be loaded gives "".
   ''' </summary>
   Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseColumn, ByVal formatPattern As String) As String
    If keyValue Is Nothing Then
      Return Nothing
    End If
 
    Dim key As ForeignKey = EmploymentHistoryTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
    If key Is Nothing Then
      Return Nothing
    End If
  
    Dim keyDKAColumns As String = key.PrimaryKeyDisplayColumns
    If keyDKAColumns.Trim().StartsWith("=") Then
      Dim tableCodeName As String = key.PrimaryKeyTableDefinition.TableCodeName 
      ' The table object is looked up by the referenced table's code name. When the lookup
      ' yields Nothing, no record is loaded and "" is returned below.
      Dim keyTable As PrimaryKeyTable = CType(Global.JobApplicationSystem.DatabaseObjects.GetTableObject(tableCodeName), PrimaryKeyTable) 
      Dim keyRecord As BaseRecord = Nothing
      If keyTable IsNot Nothing Then 
        ' Any exception while loading the referenced record is treated as "record not found", so
        ' a bad key value shows as empty text instead of failing the caller.
        Try
          keyRecord = CType(keyTable.GetRecordData(keyValue, False), BaseRecord)
        Catch ex As Exception
          keyRecord = Nothing
        End Try
      End If
      ' An empty string here means "formula applies but the record is missing". This keeps it
      ' distinct from the Nothing returned when no formula applies.
      If keyRecord Is Nothing Then
        Return ""
      End If
      Dim name As String = key.PrimaryKeyTableDefinition.TableCodeName
Dim formula As String = keyDKAColumns.Trim(New Char() {"="c}).Trim()
If formula.StartsWith(name + ".", StringComparison.InvariantCultureIgnoreCase) then
formula = formula.Substring(name.Length + 1)
End If
      For Each column As BaseColumn In key.PrimaryKeyTableDefinition.Columns
        If formula = column.CodeName Then
          Return keyRecord.Format(column)
        End If
      Next
       
      Return EvaluateFormula(keyDKAColumns, keyRecord, formatPattern, tableCodeName)        
    End If      
    Return Nothing                                     
  End Function
  	
   ''' <summary>
   ''' Evaluates a formula and returns its result as text. A Nothing result becomes "". The result
   ''' is formatted only when format is neither Nothing nor empty; otherwise ToString() is used.
   ''' </summary>
   Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseRecord = Nothing, _
          Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
    ' A new evaluator is made on every call, so variables added for one record never carry over
    ' into the next evaluation.
    Dim eval As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator (Nothing)
    
    If dataSourceForEvaluate IsNot Nothing Then
      ' The record is added as a named variable only when one is given. DataSource is still
      ' assigned below in either case, so a formula without a record runs with a Nothing data
      ' source.
      eval.Evaluator.Variables.Add(name, dataSourceForEvaluate)
    End If
    
    eval.DataSource = dataSourceForEvaluate
    Dim result As Object = eval.Evaluate(formula)
    If result Is Nothing Then
      Return ""
    End If
    
    If Not String.IsNullOrEmpty(format) Then
      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
    Else
      Return result.ToString()
    End If
  End Function
    
End Class

#End Region
