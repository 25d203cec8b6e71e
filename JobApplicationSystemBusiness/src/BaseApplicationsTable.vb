' Gives the application records table a typed data-access layer on top of PrimaryKeyTable: the
' constructor stores an XML table definition, and Initialize turns it into column metadata, a
' connection name and a SQL adapter. Instance column properties fetch columns by their position in
' that definition. The matching shared properties and the shared helpers forward to
' ApplicationsTable.Instance, so they need that instance to have been constructed. Query, count,
' value and statistic helpers turn a where string or WhereClause into a filter and call the
' instance's list or count methods; for record lists they cast the ArrayList result to an
' ApplicationsRecord array. Key helpers build or parse KeyValue objects, and the two GetDFKA
' overloads produce foreign-key display text, handing formula settings to EvaluateFormula.
Imports BaseClasses
Imports BaseClasses.Data

#Region "ApplicationsTable class"

''' <summary>
   '''  The generated superclass for the <see cref="ApplicationsTable"></see> class.
   ''' </summary>
   ''' <remarks>
   '''  This class is not intended to be instantiated directly.  To obtain an instance of this class, 
   '''  use the methods of the <see cref="ApplicationsTable"></see> class.
   ''' </remarks>
   ''' <seealso cref="ApplicationsTable"></seealso>

<Serializable()> _
 Public Class BaseApplicationsTable
       Inherits BaseClasses.Data.PrimaryKeyTable

       ''' <summary>
       ''' Builds the runtime table metadata from the XML string stored by the constructor, so
       ''' TableDefinitionString must already be set when this runs. The steps are ordered: the
       ''' definition is filled from the XML before the connection name is read, and the adapter
       ''' exists before its metadata is copied. Column code names are assigned last, because the
       ''' ColumnList indices used by the column properties only resolve after
       ''' InitializeTableDefinition has added the columns. Being Overridable and called from the
       ''' base constructor, an override runs before the derived class's own field initializers and
       ''' constructor code.
       ''' </summary>
       Protected Overridable Sub Initialize()
           Dim def As BaseClasses.Data.XmlTableDefinition = New BaseClasses.Data.XmlTableDefinition(TableDefinitionString)
           Me.TableDefinition = New BaseClasses.Data.TableDefinition()
           ' Table and record classes are recorded as assembly-qualified name strings (type name
           ' plus assembly name) rather than as Type objects.
           Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.ApplicationsTable")
           def.InitializeTableDefinition(Me.TableDefinition)
		
           ' Read only after InitializeTableDefinition has parsed the definition; the same name is
           ' copied onto the adapter a few steps below.
           Me.ConnectionName = def.GetConnectionName()
           Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.ApplicationsRecord")

           Me.ApplicationName = "JobApplicationSystem"

           ' The concrete adapter for this table; the cast and the metadata copy that follow both
           ' depend on it being assigned first.
           Me.DataAdapter = New JobApplicationSystem.Data.ApplicationsSqlTable()
		
           ' The adapter must be a DynamicSQLServerAdapter or this cast throws
           ' InvalidCastException. ConnectionName has to be set above before it is copied here.
           CType(Me.DataAdapter, BaseClasses.Data.SqlProvider.DynamicSQLServerAdapter).ConnectionName = Me.ConnectionName
		 
           ' Placed after the adapter is created because the metadata is taken from it; the
           ' definition and the adapter then refer to the same metadata object.
           Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
		
           ' Each column property below looks its column up by position, so these assignments rely
           ' on the XML definition listing columns in the order 0 (ID0) through 14 (Photo).
           Me.ID0Column.CodeName = "ID0"
           Me.FirstNameColumn.CodeName = "FirstName"
           Me.LastNameColumn.CodeName = "LastName"
           Me.AddressColumn.CodeName = "Address"
           Me.CityColumn.CodeName = "City"
           Me.StateColumn.CodeName = "State"
           Me.ZIPColumn.CodeName = "ZIP"
           Me.EmailAddressColumn.CodeName = "EmailAddress"
           Me.HomePhoneColumn.CodeName = "HomePhone"
           Me.WorkPhoneColumn.CodeName = "WorkPhone"
           Me.SSNColumn.CodeName = "SSN"
           Me.ImageColumn.CodeName = "Image"
           Me.AvaliableToStartColumn.CodeName = "AvaliableToStart"
           Me.JobOpeningIDColumn.CodeName = "JobOpeningID"
           Me.PhotoColumn.CodeName = "Photo"
		
       End Sub
		
	''' <summary>
	''' Returns the element at position 0 of the definition's ColumnList, converted to NumberColumn
	''' on return. If the XML definition placed a different column type at that index, the
	''' conversion fails at run time with InvalidCastException. The other instance column properties
	''' follow the same pattern with indices 1 to 14.
	''' </summary>
	Public ReadOnly Property ID0Column() As BaseClasses.Data.NumberColumn
           Get
               Return Me.TableDefinition.ColumnList(0) 
           End Get
       End Property
	
       ''' <summary>
       ''' Shared shortcut to the same column object on ApplicationsTable.Instance, so callers can
       ''' write ApplicationsTable.ID0 when building filters or selections without holding a table
       ''' object. Each shared column property below works the same way.
       ''' </summary>
       Public Shared ReadOnly Property ID0() As BaseClasses.Data.NumberColumn
           Get
               Return ApplicationsTable.Instance.ID0Column
           End Get
       End Property

       Public ReadOnly Property FirstNameColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(1) 
           End Get
       End Property
	
       Public Shared ReadOnly Property FirstName() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.FirstNameColumn
           End Get
       End Property

       Public ReadOnly Property LastNameColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(2) 
           End Get
       End Property
	
       Public Shared ReadOnly Property LastName() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.LastNameColumn
           End Get
       End Property

       Public ReadOnly Property AddressColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(3) 
           End Get
       End Property
	
       Public Shared ReadOnly Property Address() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.AddressColumn
           End Get
       End Property

       Public ReadOnly Property CityColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(4) 
           End Get
       End Property
	
       Public Shared ReadOnly Property City() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.CityColumn
           End Get
       End Property

       ''' <summary>
       ''' State is a UsaStateColumn and ZIP (index 6) a UsaZipCodeColumn rather than plain
       ''' StringColumns, yet NewRecord still writes both through SetString as text.
       ''' </summary>
       Public ReadOnly Property StateColumn() As BaseClasses.Data.UsaStateColumn
           Get
               Return Me.TableDefinition.ColumnList(5) 
           End Get
       End Property
	
       Public Shared ReadOnly Property State() As BaseClasses.Data.UsaStateColumn
           Get
               Return ApplicationsTable.Instance.StateColumn
           End Get
       End Property

       Public ReadOnly Property ZIPColumn() As BaseClasses.Data.UsaZipCodeColumn
           Get
               Return Me.TableDefinition.ColumnList(6) 
           End Get
       End Property
	
       Public Shared ReadOnly Property ZIP() As BaseClasses.Data.UsaZipCodeColumn
           Get
               Return ApplicationsTable.Instance.ZIPColumn
           End Get
       End Property

       Public ReadOnly Property EmailAddressColumn() As BaseClasses.Data.EmailColumn
           Get
               Return Me.TableDefinition.ColumnList(7) 
           End Get
       End Property
	
       Public Shared ReadOnly Property EmailAddress() As BaseClasses.Data.EmailColumn
           Get
               Return ApplicationsTable.Instance.EmailAddressColumn
           End Get
       End Property

       Public ReadOnly Property HomePhoneColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(8) 
           End Get
       End Property
	
       Public Shared ReadOnly Property HomePhone() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.HomePhoneColumn
           End Get
       End Property

       Public ReadOnly Property WorkPhoneColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(9) 
           End Get
       End Property
	
       Public Shared ReadOnly Property WorkPhone() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.WorkPhoneColumn
           End Get
       End Property

       Public ReadOnly Property SSNColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(10) 
           End Get
       End Property
	
       Public Shared ReadOnly Property SSN() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.SSNColumn
           End Get
       End Property

       ''' <summary>
       ''' Image at index 11 is a StringColumn, unlike Photo at index 14, which is typed as
       ''' BaseClasses.Data.ImageColumn.
       ''' </summary>
       Public ReadOnly Property ImageColumn() As BaseClasses.Data.StringColumn
           Get
               Return Me.TableDefinition.ColumnList(11) 
           End Get
       End Property
	
       Public Shared ReadOnly Property Image() As BaseClasses.Data.StringColumn
           Get
               Return ApplicationsTable.Instance.ImageColumn
           End Get
       End Property

       ''' <summary>
       ''' AvaliableToStart is a DateColumn at index 12, yet NewRecord writes it through SetString
       ''' like the text columns.
       ''' </summary>
       Public ReadOnly Property AvaliableToStartColumn() As BaseClasses.Data.DateColumn
           Get
               Return Me.TableDefinition.ColumnList(12) 
           End Get
       End Property
	
       Public Shared ReadOnly Property AvaliableToStart() As BaseClasses.Data.DateColumn
           Get
               Return ApplicationsTable.Instance.AvaliableToStartColumn
           End Get
       End Property

       Public ReadOnly Property JobOpeningIDColumn() As BaseClasses.Data.NumberColumn
           Get
               Return Me.TableDefinition.ColumnList(13) 
           End Get
       End Property
	
       Public Shared ReadOnly Property JobOpeningID() As BaseClasses.Data.NumberColumn
           Get
               Return ApplicationsTable.Instance.JobOpeningIDColumn
           End Get
       End Property

       Public ReadOnly Property PhotoColumn() As BaseClasses.Data.ImageColumn
           Get
               Return Me.TableDefinition.ColumnList(14) 
           End Get
       End Property
	
       Public Shared ReadOnly Property Photo() As BaseClasses.Data.ImageColumn
           Get
               Return ApplicationsTable.Instance.PhotoColumn
           End Get
       End Property


#Region "Factory Methods"

       ''' <summary>
       ''' Convenience overload that requests page 0 with a page size of 1073741824, so the result
       ''' is one page capped at that many records. A Nothing or blank where string means no where
       ''' filter.
       ''' </summary>
       Public Shared Function GetRecords(ByVal where As String) As ApplicationsRecord()
	
           Return GetRecords(where, Nothing, 0, 1073741824)
       End Function
	
	
	''' <summary>
	''' Same as the where-only overload, but the caller's join filter is passed through unchanged.
	''' </summary>
	Public Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As ApplicationsRecord()
	
           Return GetRecords(join, where, Nothing, 0, 1073741824)
       End Function
	
	
       ''' <summary>
       ''' Adds sort order only; paging is fixed at page 0 with the 1073741824 page size.
       ''' </summary>
       Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As ApplicationsRecord()
	
           Return GetRecords(where, orderBy, 0, 1073741824)
       End Function
	
	
	Public Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As ApplicationsRecord()
	
           Return GetRecords(join, where, orderBy, 0, 1073741824)
       End Function
	
	
       ''' <summary>
       ''' Wraps a non-blank where string in a SqlFilter; Nothing, empty or whitespace-only strings
       ''' leave the filter Nothing. The ArrayList from GetRecordList is copied into a typed array,
       ''' and ToArray throws InvalidCastException if any element is not an ApplicationsRecord.
       ''' Example: since the other overloads use 0 for the first page, pageIndex 2 with pageSize 10
       ''' asks for the third page of ten.
       ''' </summary>
       Public Shared Function GetRecords(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
	
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Dim join As BaseClasses.Data.BaseFilter = Nothing
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, pageIndex, pageSize)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	''' <summary>
	''' Identical to the previous overload except that the join filter comes from the caller instead
	''' of being Nothing.
	''' </summary>
	Public Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
	
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, pageIndex, pageSize)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	''' <summary>
	''' The WhereClause overloads call where.GetFilter() directly, so where must not be Nothing
	''' here; the resulting filter goes to GetRecordList unchanged.
	''' </summary>
	Public Shared Function GetRecords(ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
	
           Dim join As BaseClasses.Data.BaseFilter = Nothing
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	Public Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	''' <summary>
	''' totalRecords is passed on by reference to GetRecordList, so any total it writes reaches the
	''' caller while only one page of records is returned.
	''' </summary>
	Public Shared Function GetRecords(ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ApplicationsRecord()
	
           Dim join As BaseClasses.Data.BaseFilter = Nothing
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	Public Shared Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ApplicationsRecord()
	
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize, totalRecords)
		
           Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		
       End Function
	
	
	''' <summary>
	''' Count request for posted queries: forwards the caller's column selection, join and final
	''' filter, together with this table's definition, to GetCountResponseForPost.
	''' </summary>
	Public Shared Function PostGetRecordCount(ByVal selectCols As BaseClasses.Data.SqlBuilderColumnSelection, ByVal join As BaseClasses.Data.BaseFilter, ByVal finalFilter As BaseClasses.Data.BaseFilter) As Integer
	
           Return ApplicationsTable.Instance.GetCountResponseForPost(ApplicationsTable.Instance.TableDefinition, selectCols, join, finalFilter)
       End Function
	
	
	
	''' <summary>
	''' Chooses what answers a posted list request. With no table, the query runs against this
	''' table's definition through GetRecordListResponseForPost; otherwise the supplied
	''' KeylessVirtualTable answers it. isGetColumnValues reaches only the first path, while
	''' totalCount is passed on by reference in both. The result is returned as the untyped
	''' ArrayList.
	''' </summary>
	Public Shared Function PostGetRecordList(ByVal requestedSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal workingSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal distinctSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal join As BaseClasses.Data.BaseFilter, ByVal filter As BaseClasses.Data.BaseFilter, ByVal groupBy As BaseClasses.Data.GroupBy, ByVal sortOrder As BaseClasses.Data.OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean, Optional ByVal table As BaseClasses.Data.KeylessVirtualTable = Nothing, Optional ByVal isGetColumnValues As Boolean = False) As System.Collections.ArrayList
           Dim intermediateResult As System.Collections.ArrayList = Nothing
        
           If IsNothing(table) Then
               intermediateResult = ApplicationsTable.Instance.GetRecordListResponseForPost(ApplicationsTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
           ElseIf IsNothing(table) = False Then
			intermediateResult = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)

           End If
           
           Return intermediateResult
       End Function
	
	
	
       ''' <summary>
       ''' Counts matching rows; as with GetRecords, a Nothing or blank where string is sent as no
       ''' filter rather than rejected.
       ''' </summary>
       Public Shared Function GetRecordCount(ByVal where As String) As Integer
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Return ApplicationsTable.Instance.GetRecordListCount(Nothing, whereFilter, Nothing, Nothing)
       End Function
	
	
	Public Shared Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As Integer
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Return ApplicationsTable.Instance.GetRecordListCount(join, whereFilter, Nothing, Nothing)
       End Function
	
	
	''' <summary>
	''' where must not be Nothing, since GetFilter is called on it without a check.
	''' </summary>
	Public Shared Function GetRecordCount(ByVal where As BaseClasses.Data.WhereClause) As Integer
		
           Return ApplicationsTable.Instance.GetRecordListCount(Nothing, where.GetFilter(), Nothing, Nothing)
       End Function
	
	
	Public Shared Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer
		
           Return ApplicationsTable.Instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
       End Function
	

       ''' <summary>
       ''' Delegates with a Nothing orderBy, so when several rows match, this code does not decide
       ''' which one comes back.
       ''' </summary>
       Public Shared Function GetRecord(ByVal where As String) As ApplicationsRecord
           Dim orderBy As BaseClasses.Data.OrderBy = Nothing
		
           Return GetRecord(where, orderBy)
       End Function
	
	
	Public Shared Function GetRecord(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As ApplicationsRecord
           Dim orderBy As BaseClasses.Data.OrderBy = Nothing
		
           Return GetRecord(join, where, orderBy)
       End Function
	
	
       ''' <summary>
       ''' Requests page 0 with a page size of 1 and returns its only element, or Nothing when no
       ''' row matches. Example: if the filter matches three rows, orderBy decides which of them is
       ''' element 0, and only that one is requested.
       ''' </summary>
       Public Shared Function GetRecord(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As ApplicationsRecord
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Dim join As BaseClasses.Data.BaseFilter = Nothing
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, 0, 1)
		
           Dim rec As ApplicationsRecord = Nothing
           If recList.Count > 0 Then
               rec = CType(recList(0), ApplicationsRecord)
           End If
		
           Return rec
		
       End Function

       ''' <summary>
       ''' Same single-row lookup, with a join filter supplied by the caller.
       ''' </summary>
       Public Shared Function GetRecord(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As ApplicationsRecord
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Dim recList As System.Collections.ArrayList = ApplicationsTable.Instance.GetRecordList(join, whereFilter, Nothing, orderBy, 0, 1)
		
           Dim rec As ApplicationsRecord = Nothing
           If recList.Count > 0 Then
               rec = CType(recList(0), ApplicationsRecord)
           End If
		
           Return rec
		
       End Function
	
	
	''' <summary>
	''' Puts the single column col into a new SqlBuilderColumnSelection and asks GetColumnValues for
	''' page 0 with maxItems as the page size, so at most maxItems values are requested. The values
	''' come back as strings whatever the column type.
	''' </summary>
	Public Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal maxItems As Integer) As String()
		
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, True)
           list.AddColumn(col)
           Return ApplicationsTable.Instance.GetColumnValues(list, Nothing, where.GetFilter(), Nothing, orderBy, 0, maxItems)
		
       End Function
	
	
	''' <summary>
	''' Same as the previous overload, with the caller's join passed to GetColumnValues.
	''' </summary>
	Public Shared Function GetValues(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal maxItems As Integer) As String()
		
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, True)
           list.AddColumn(col)
           Return ApplicationsTable.Instance.GetColumnValues(list, join, where.GetFilter(), Nothing, orderBy, 0, maxItems)
		
       End Function
	

       
       ''' <summary>
       ''' Loads matching records through the matching GetRecords overload, which for these short
       ''' forms means page 0 with the 1073741824 page size. The array is then converted to a
       ''' System.Data.DataTable by CreateDataTable, whose second argument is passed as Nothing.
       ''' </summary>
       Public Shared Function GetDataTable(ByVal where As String) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(where)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function
	
	
	Public Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(join, where)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function
	

       
       Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(where, orderBy)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function
	
	
	Public Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(join, where, orderBy)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function

       
       ''' <summary>
       ''' Paged variant: only the requested page of records ends up in the DataTable.
       ''' </summary>
       Public Shared Function GetDataTable(ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(where, orderBy, pageIndex, pageSize)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function
	
	
	Public Shared Function GetDataTable(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As String, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As System.Data.DataTable
           Dim recs() As ApplicationsRecord = GetRecords(join, where, orderBy, pageIndex, pageSize)
		
           Return ApplicationsTable.Instance.CreateDataTable(recs, Nothing)
		
       End Function
	

       
	''' <summary>
	''' Refuses to run without a condition: Nothing, empty or whitespace-only where strings return
	''' before DeleteRecordList is called, so this method never deletes without a filter. Example:
	''' DeleteRecords("  ") does nothing, while a non-blank string is passed as a SqlFilter to
	''' DeleteRecordList.
	''' </summary>
	Public Shared Sub DeleteRecords(ByVal where As String)
	
           If where Is Nothing Then ' Prevent accidental deletion of all records
               Return
           End If
           ' Every path below either assigns this or returns, so it is always set by the time
           ' DeleteRecordList is reached.
           Dim whereFilter As BaseClasses.Data.SqlFilter
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           Else
               Return
           End If
		
           ApplicationsTable.Instance.DeleteRecordList(whereFilter)
       End Sub
	

       ''' <summary>
       ''' Unlike DeleteRecords, a blank or Nothing where string is not rejected here: it becomes a
       ''' Nothing filter and is passed straight to ExportRecordData, whose string result is
       ''' returned.
       ''' </summary>
       Public Shared Function Export(ByVal where As String) As String
           
           Dim whereFilter As BaseClasses.Data.SqlFilter = Nothing
           If where IsNot Nothing AndAlso where.Trim() <> "" Then
               whereFilter = New BaseClasses.Data.SqlFilter(where)
           End If
		
           Return ApplicationsTable.Instance.ExportRecordData(whereFilter)
       End Function
	
	
	''' <summary>
	''' Unlike the other WhereClause helpers, this overload accepts a Nothing where and then passes
	''' a Nothing filter.
	''' </summary>
	Public Shared Function Export(ByVal where As BaseClasses.Data.WhereClause) As String
		Dim whereFilter As BaseClasses.Data.BaseFilter = Nothing
           If where Is Nothing = False Then
               whereFilter = where.GetFilter()
           End If
		
           Return ApplicationsTable.Instance.ExportRecordData(whereFilter)
       End Function
	

       ''' <summary>
       ''' Adds col to a selection with a Sum operation and lets GetColumnStatistics compute it over
       ''' the filtered rows. pageIndex and pageSize travel with the request, and the sum is
       ''' returned as a string.
       ''' </summary>
       Public Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)
           list.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Sum)

           Return ApplicationsTable.Instance.GetColumnStatistics(list, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
       End Function
	
	
	Public Shared Function GetSum(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)
           list.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Sum)

           Return ApplicationsTable.Instance.GetColumnStatistics(list, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
       End Function
	
	
	''' <summary>
	''' Same shape as GetSum, but with a Count operation on col and no join.
	''' </summary>
	Public Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)
           list.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Count)

           Return ApplicationsTable.Instance.GetColumnStatistics(list, Nothing, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
       End Function
	
	
	Public Shared Function GetCount(ByVal col As BaseClasses.Data.BaseColumn, ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
           REM Create a column selection containing the column with a Count operation.
           Dim list As BaseClasses.Data.SqlBuilderColumnSelection = New BaseClasses.Data.SqlBuilderColumnSelection(False, False)
           list.AddColumn(col, BaseClasses.Data.SqlBuilderColumnOperation.OperationType.Count)

           REM Return the statistic for the only column in the list.
           Return ApplicationsTable.Instance.GetColumnStatistics(list, join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
       End Function
	
	
	''' <summary>
	''' Both column helpers read the shared instance's definition: GetColumns returns its Columns
	''' array, and GetColumnList returns the ColumnList that the column properties index into.
	''' </summary>
	Public Shared Function GetColumns() As BaseClasses.Data.BaseColumn()
		
           Return ApplicationsTable.Instance.TableDefinition.Columns
       End Function
	
	
	Public Shared Function GetColumnList() As BaseClasses.Data.ColumnList
		
           Return ApplicationsTable.Instance.TableDefinition.ColumnList
       End Function
	
	
	''' <summary>
	''' Creates a record through the shared instance. NewRecord shows the full pattern:
	''' CreateRecord, set values, then Create.
	''' </summary>
	Public Shared Function CreateNewRecord() As BaseClasses.IRecord
	
           Return ApplicationsTable.Instance.CreateRecord()
       End Function
	
	
	''' <summary>
	''' Overload that hands a temporary id string to CreateRecord.
	''' </summary>
	Public Shared Function CreateNewRecord(ByVal tempId As String) As BaseClasses.IRecord
	
           Return ApplicationsTable.Instance.CreateRecord(tempId)
       End Function
	

       ''' <summary>
       ''' Resolves columnName with GetColumn, that is by unique name rather than internal name. For
       ''' a known column, the answer is that column's IsValuesReadOnly flag.
       ''' </summary>
       Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
       
           Dim col As BaseClasses.Data.BaseColumn = Nothing
           col = ApplicationsTable.GetColumn(columnName)
		
           If IsNothing(col) Then
               ' if the column name is not correct, return true so no values can be entered/updated
               Return True
           End If
		
           Return col.IsValuesReadOnly
       End Function
	

       ''' <summary>
       ''' Matches on the column's unique name; GetColumnByName below matches the internal name
       ''' instead. Both return whatever the ColumnList lookup gives for an unknown name.
       ''' </summary>
       Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseClasses.Data.BaseColumn
		
           Dim col As BaseClasses.Data.BaseColumn = ApplicationsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
		
           Return col
       End Function
	
	
	Public Shared Function GetColumnByName(ByVal name As String) As BaseClasses.Data.BaseColumn
		
           Dim col As BaseClasses.Data.BaseColumn = ApplicationsTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
		
           Return col
      
       End Function
	

#End Region

#Region "Convenience methods to get/set values of fields (based on field type)"

#End Region

#Region "Convenience methods to work with records (Create, Read, Update, Delete)."


       ''' <summary>
       '''  This method can be used to get a record given a list of values for the underlying database primary key.
       '''  The list of values can be given in the order the columns are specified in the primary key. Typically, 
       '''  this is the same order as they appear in the database.  
       ''' </summary>
       ''' <param Name="bMutable">
       '''  Specifies whether the record returned is mutable or not. You should only use a mutable copy of  
       '''  the record if you intend to change some or all of its values as this will be more memory and 
       '''  processing intensive than an immutable copy.
       ''' </param>
       Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As ApplicationsRecord
           ' The string id goes to GetRecordData unchanged, and the result is cast with CType, so
           ' a record object of another type raises InvalidCastException.
           Return CType(ApplicationsTable.Instance.GetRecordData(id, bMutable), ApplicationsRecord)
       End Function

       ''' <summary>
       '''  This method can be used to get a record given a primary key value. This method should be used when 
       '''  the primary key consists of 2 or more columns. The primary key value can be generated using the 
       '''  <see cref="ApplicationsTable.GetKeyValue(Object)">GetKeyValue</see>, <see cref="KeyValue">KeyValue's constuctors</see>, 
       '''  or its <see cref="KeyValue.Parse">Parse</see> method .   
       ''' </summary>
       ''' <param Name="bMutable">
       '''  Specifies whether the record returned is mutable or not. You should only use a mutable copy of  
       '''  the record if you intend to change some or all of its values as this will be more memory and 
       '''  processing intensive than an immutable copy.
       ''' </param>
       Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As ApplicationsRecord
           Return CType(ApplicationsTable.Instance.GetRecordData(id, bMutable), ApplicationsRecord)
       End Function

	''' <summary>
	''' Instance method. It creates a record via CreateRecord and assigns each of the fourteen
	''' columns other than ID0 from a string with SetString, so date and number values such as
	''' AvaliableToStart and JobOpeningID arrive as text and any parsing happens inside SetString.
	''' It then calls Create and returns the key read back with GetID. ID0 takes no argument here.
	''' </summary>
	Public Function NewRecord(ByVal FirstNameValue As String, ByVal LastNameValue As String, ByVal AddressValue As String, ByVal CityValue As String, ByVal StateValue As String, ByVal ZIPValue As String, ByVal EmailAddressValue As String, ByVal HomePhoneValue As String, ByVal WorkPhoneValue As String, ByVal SSNValue As String, ByVal ImageValue As String, ByVal AvaliableToStartValue As String, ByVal JobOpeningIDValue As String, ByVal PhotoValue As String) As KeyValue
           ' The cast throws InvalidCastException if CreateRecord returns a record that does not
           ' implement IPrimaryKeyRecord.
           Dim newRec As IPrimaryKeyRecord = CType(Me.CreateRecord(), IPrimaryKeyRecord)
           
           newRec.SetString(FirstNameValue, Me.FirstNameColumn)
           
           newRec.SetString(LastNameValue, Me.LastNameColumn)
           
           newRec.SetString(AddressValue, Me.AddressColumn)
           
           newRec.SetString(CityValue, Me.CityColumn)
           
           newRec.SetString(StateValue, Me.StateColumn)
           
           newRec.SetString(ZIPValue, Me.ZIPColumn)
           
           newRec.SetString(EmailAddressValue, Me.EmailAddressColumn)
           
           newRec.SetString(HomePhoneValue, Me.HomePhoneColumn)
           
           newRec.SetString(WorkPhoneValue, Me.WorkPhoneColumn)
           
           newRec.SetString(SSNValue, Me.SSNColumn)
           
           newRec.SetString(ImageValue, Me.ImageColumn)
           
           newRec.SetString(AvaliableToStartValue, Me.AvaliableToStartColumn)
           
           newRec.SetString(JobOpeningIDValue, Me.JobOpeningIDColumn)
           
           newRec.SetString(PhotoValue, Me.PhotoColumn)
           
           ' Must follow all the SetString calls so the assigned values are part of what Create
           ' writes, and must precede GetID, which reads the key afterwards.
           newRec.Create()
           
           Return newRec.GetID()
           
       End Function
	
	
	
       ''' <summary>
       '''  This method deletes the record which has the primary key represented by the 
       '''  specified <see cref="KeyValue">KeyValue object</see>.
       ''' </summary>
       Public Overloads Shared Sub DeleteRecord(ByVal kv As KeyValue)
           ' Deletes through the shared instance; the KeyValue can come from GetKeyValue or from
           ' NewRecord's return value.
           ApplicationsTable.Instance.DeleteOneRecord(kv)
       End Sub
	
	
	''' <summary>
	''' Reports existence by trying an immutable load with GetRecord(kv, False): the result starts
	''' True and becomes False if that call throws, whatever the exception's cause. The loaded
	''' record itself is discarded.
	''' </summary>
	Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
		Dim result As Boolean = True
           Try
               ApplicationsTable.GetRecord(kv, False)
           Catch ex As Exception
               result = False
           End Try
		Return result
       End Function
	
	

       ''' <summary>
       ''' Returns Nothing when the definition has no primary key; otherwise returns that key's
       ''' column list.
       ''' </summary>
       Public Shared Function GetPrimaryKeyColumns() As BaseClasses.Data.ColumnList
           If ApplicationsTable.Instance.TableDefinition.PrimaryKey Is Nothing Then
               Return Nothing
           End If
           Return ApplicationsTable.Instance.TableDefinition.PrimaryKey.Columns        
       End Function

       ''' <summary>
       ''' Builds a KeyValue from either an array of values or a single string, and returns Nothing
       ''' when the table has no primary key. For a composite key given as an array, the i-th array
       ''' element is paired with the i-th key column. Any other key is cast to String and parsed by
       ''' the primary key's ParseValue.
       ''' </summary>
       Public Overloads Shared Function GetKeyValue(ByVal key As Object) As KeyValue
	
		Dim result As KeyValue = Nothing
           If ApplicationsTable.Instance.TableDefinition.PrimaryKey Is Nothing Then
               Return result
           End If
           
           Dim isCompositeKey As Boolean = False
           isCompositeKey = ApplicationsTable.Instance.TableDefinition.PrimaryKey.IsCompositeKey           
           
           ' Both conditions must hold for element-by-element building. A single-column key passed
           ' as an array falls to the Else branch, where converting the array to String throws
           ' InvalidCastException.
           If isCompositeKey = True AndAlso key.GetType().IsArray() Then
               result = New KeyValue()
               Dim s As String = ""
               
               Dim values As System.Array = CType(key, System.Array)
               
               If Not values Is Nothing Then
                   Dim len As Integer = values.Length
                   Dim cols As BaseClasses.Data.ColumnList = ApplicationsTable.Instance.TableDefinition.PrimaryKey.Columns
                   Dim i As Integer = 0
                   ' Walks the key columns in ColumnList order with a parallel index i. Example:
                   ' key columns (A, B) and a key of {"5", "7"} give elements A=5 and B=7. An
                   ' array shorter than the column count makes GetValue throw
                   ' IndexOutOfRangeException, and extra array elements are ignored.
                   For Each c As BaseClasses.Data.BaseColumn In cols
                       ' Each element is converted with CType to String, so non-string values such
                       ' as integers are passed on in their string form.
                       Dim val As String = CType(values.GetValue(i), String)
                       ' Virtual tables name key elements by each column's UniqueName, and other
                       ' tables by its InternalName.
                       If ApplicationsTable.Instance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.VirtualTable Then
                           result.AddElement(c.UniqueName, val)
                       Else
                           result.AddElement(c.InternalName, val)
                       End If
                       i += 1
                   Next
               End If
           Else
               ' Covers single-column keys and composite keys already in text form. key must be
               ' convertible to String, and the accepted text format is whatever ParseValue
               ' accepts.
               result = ApplicationsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CType(key, String))
           End If
           
           Return result
       End Function

       ''' <summary>
       ''' Produces foreign-key display text from the record rec when the key's
       ''' PrimaryKeyDisplayColumns setting is a formula, meaning text starting with "=". Returns
       ''' Nothing when col has no expandable non-composite foreign key or when the setting is not a
       ''' formula.
       ''' </summary>
       Public Shared Function GetDFKA(ByVal rec As BaseClasses.Data.BaseRecord, ByVal col As BaseClasses.Data.BaseColumn) As String
       
		Dim fk As BaseClasses.Data.ForeignKey = ApplicationsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
                   
   		If fk Is Nothing Then
   			Return Nothing
   		End If

   	    Dim fmtString As String = fk.PrimaryKeyDisplayColumns
       	' Only formula settings are handled; plain display column settings fall through to the
       	' final Return Nothing.
       	If fmtString.Trim().StartsWith("=") Then
       		Dim tableVariableString As String = fk.PrimaryKeyTableDefinition.TableCodeName
               ' Strips "=" characters from both ends and then whitespace, then removes a leading
               ' "TableCodeName." prefix compared without regard to case. Example: with table code
               ' name Jobs, "=jobs.Title" becomes "jobs.Title" and then "Title".
               Dim expression As String = fmtString.Trim(New [Char]() {"="c}).Trim()
               If expression.StartsWith(tableVariableString + ".", StringComparison.InvariantCultureIgnoreCase) Then
                	expression = expression.Substring(tableVariableString.Length + 1)
               End If

               ' If what remains is exactly one parent column's CodeName, that column of rec is
               ' formatted with rec.Format and returned, and the formula evaluator is skipped. The
               ' match is a plain String equality against CodeName.
               For Each c As BaseClasses.Data.BaseColumn In fk.PrimaryKeyTableDefinition.Columns
                   If expression = c.CodeName Then
                       Return rec.Format(c)
                   End If
               Next

               ' Anything else, such as an expression combining several columns, is evaluated
               ' whole, with rec registered under the parent table's code name. This overload
               ' applies no format pattern.
               Return EvaluateFormula(fmtString, rec, Nothing, fk.PrimaryKeyTableDefinition.TableCodeName)
           End If

	    Return Nothing

       End Function

       ''' <summary>
       ''' Starts from a key value rather than a loaded record. It resolves the foreign key for col,
       ''' finds the parent table object by code name through DatabaseObjects.GetTableObject, loads
       ''' the parent record by keyValue, and then formats it as the record overload does. A Nothing
       ''' keyValue, no expandable foreign key, or a non-formula display setting each return
       ''' Nothing.
       ''' </summary>
       Public Shared Function GetDFKA(ByVal keyValue As String, ByVal col As BaseClasses.Data.BaseColumn, ByVal formatPattern As String) As String

           If keyValue Is Nothing Then
               Return Nothing
           End If
       
		Dim fk As BaseClasses.Data.ForeignKey = ApplicationsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
                   
   		If fk Is Nothing Then
   			Return Nothing
   		End If
   
   	    Dim fmtString As String = fk.PrimaryKeyDisplayColumns
       	If fmtString.Trim().StartsWith("=") Then
               Dim tableCodeName As String = fk.PrimaryKeyTableDefinition.TableCodeName
               ' The looked-up object is cast to PrimaryKeyTable; a lookup that yields no table is
               ' caught by the Nothing check on the next steps.
               Dim table As BaseClasses.Data.PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableCodeName), BaseClasses.Data.PrimaryKeyTable)
			Dim rec As BaseClasses.Data.BaseRecord = Nothing
               ' Any exception while loading the parent record is swallowed and treated as no
               ' record. Like a missing table, this returns an empty string rather than Nothing.
               Try
                   If Not table Is Nothing Then rec = CType(table.GetRecordData(keyValue, False), BaseClasses.Data.BaseRecord)
               Catch
                   rec = Nothing
               End Try
               If rec Is Nothing Then Return ""

               Dim tableVariableString As String = fk.PrimaryKeyTableDefinition.TableCodeName
               Dim expression As String = fmtString.Trim(New [Char]() {"="c}).Trim()
               If expression.StartsWith(tableVariableString + ".", StringComparison.InvariantCultureIgnoreCase) Then
                   expression = expression.Substring(tableVariableString.Length + 1)
               End If

               For Each c As BaseClasses.Data.BaseColumn In fk.PrimaryKeyTableDefinition.Columns
                   If expression = c.CodeName Then
                       Return rec.Format(c)
                   End If
               Next
           
               ' formatPattern is applied only here, to the formula result; a direct column match
               ' above is returned in rec.Format's own formatting.
               Return EvaluateFormula(fmtString, rec, formatPattern, tableCodeName)
           End If

   	    Return Nothing
       End Function

       ''' <summary>
       ''' Evaluates formula text with a new BaseFormulaEvaluator on each call. When a record is
       ''' given, it is added to the evaluator's variables under name and also set as DataSource. A
       ''' Nothing result becomes an empty string. A non-empty format routes the result through
       ''' BaseFormulaUtilsGEN.Format; otherwise ToString is returned.
       ''' </summary>
       Public Shared Function EvaluateFormula(ByVal formula As String, Optional ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord = Nothing, Optional ByVal format As String = Nothing, Optional ByVal name As String = "") As String
           Dim evaluator As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
           If dataSourceForEvaluate IsNot Nothing Then
               evaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
           End If
           evaluator.DataSource = dataSourceForEvaluate

           Dim resultObj As Object = evaluator.Evaluate(formula)
           If resultObj Is Nothing Then
               Return ""
           End If

           If Not String.IsNullOrEmpty(format) Then
               Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
           End If

           Return resultObj.ToString()
       End Function

#End Region


#Region "Convenience methods to get field names"
#End Region

#Region "GetXmlString()"

	''' <summary>
	''' Holds the XML table definition text, assigned once in the constructor and read by
	''' Initialize.
	''' </summary>
	Private ReadOnly TableDefinitionString As String

	''' <summary>
	''' The XML string must be stored before Initialize runs, because Initialize parses it
	''' immediately.
	''' </summary>
	Protected Sub New()
		
		Me.TableDefinitionString = ApplicationsDefinition.GetXMLString()
		
		Me.Initialize()
		
	End Sub
	
#End Region

End Class

#End Region
