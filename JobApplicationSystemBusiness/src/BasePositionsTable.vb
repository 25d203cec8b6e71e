' Provides the shared data-access surface for the positions table. A singleton reached through
' PositionsTable.Instance is built from an XML table definition and bound to a SQL Server adapter,
' and most shared methods forward to that instance. Query helpers turn a raw SQL string or a
' WhereClause into a filter and call GetRecordList, GetRecordListCount, GetColumnValues or
' GetColumnStatistics. They then convert the returned ArrayList into a typed PositionsRecord array
' or a DataTable. Key helpers parse or assemble KeyValue objects from the primary key definition.
' The import/export region resolves a foreign-key column's display formula by reading the
' referenced record and passing it to EvaluateFormula.
Imports System
Imports System.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


	
''' <summary>
''' The generated superclass for the <see cref="PositionsTable"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the <see cref="PositionsTable.Instance"></see> property.
''' </remarks>
''' <seealso cref="PositionsTable"></seealso>
 
<Serializable()> _
Public Class BasePositionsTable
		Inherits PrimaryKeyTable

#Region "Shared Fields"

	''' <summary>
	''' Field initializers run before the constructor body, so this XML string is already loaded
	''' when Initialize parses it.
	''' </summary>
	Private ReadOnly TableDefinitionString As String = PositionsDefinition.GetXMLString()

#End Region

#Region "Constructor"

	''' <summary>
	''' The constructor is Protected, so instances only come through subclasses, and all setup is
	''' delegated to Initialize.
	''' </summary>
	Protected Sub New() 
		Me.Initialize()
	End Sub

	Protected Overridable Sub Initialize()
		
		
		' The XML definition is parsed first; every later step reads either this parser or the
		' TableDefinition it fills.
		Dim def As XmlTableDefinition = New XmlTableDefinition(TableDefinitionString)
		' A fresh TableDefinition must exist before InitializeTableDefinition can populate its
		' columns and keys.
		Me.TableDefinition = New TableDefinition()
		Me.TableDefinition.TableClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.PositionsTable")
		def.InitializeTableDefinition(Me.TableDefinition)
		' The connection name comes from the XML definition and is handed to the adapter below, so
		' the table and its adapter use the same connection.
		Me.ConnectionName = def.GetConnectionName()
		Me.RecordClassName = System.Reflection.Assembly.CreateQualifiedName("JobApplicationSystem.Business", "JobApplicationSystem.Business.PositionsRecord")
		Me.ApplicationName = "JobApplicationSystem"
		' The adapter has to be created before its AdapterMetaData is copied into the table
		' definition.
		Me.DataAdapter = New JobApplicationSystem.Data.PositionsSqlTable()
		' The cast throws InvalidCastException unless PositionsSqlTable derives from
		' DynamicSQLServerAdapter.
		CType(Me.DataAdapter, SqlProvider.DynamicSQLServerAdapter).ConnectionName = Me.ConnectionName
		Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData

		' These assignments must follow InitializeTableDefinition, because the column accessors
		' read ColumnList slots that only exist once the definition is loaded.
		ID0Column.CodeName = "ID0"
		Title0Column.CodeName = "Title0"
		ImageColumn.CodeName = "Image"
		PhotoColumn.CodeName = "Photo"
	End Sub

#End Region

#Region "Tables and Columns collections"
	 

	''' <summary>
	''' Columns are fetched by position: slot 0 is ID0, 1 is Title0, 2 is Image and 3 is Photo. The
	''' column order in the XML definition must match these indices, or the CType casts fail.
	''' </summary>
	Public ReadOnly Property ID0Column() As NumberColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(0),NumberColumn)
		End Get
	End Property

	''' <summary>
	''' Returns the ID0 column.
	''' </summary>
	Public Shared ReadOnly Property ID0() As NumberColumn
		Get
			' Shared accessors resolve through the singleton instance, so callers can reach a
			' column without holding a table object.
			Return PositionsTable.Instance.ID0Column
		End Get
	End Property
	

	Public ReadOnly Property Title0Column() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(1),StringColumn)
		End Get
	End Property

	''' <summary>
	''' Returns the Title0 column.
	''' </summary>
	Public Shared ReadOnly Property Title0() As StringColumn
		Get
			Return PositionsTable.Instance.Title0Column
		End Get
	End Property
	

	Public ReadOnly Property ImageColumn() As StringColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(2),StringColumn)
		End Get
	End Property

	''' <summary>
	''' Returns the Image column.
	''' </summary>
	Public Shared ReadOnly Property Image() As StringColumn
		Get
			Return PositionsTable.Instance.ImageColumn
		End Get
	End Property
	

	''' <summary>
	''' Photo is typed as ImageColumn while Image is a StringColumn; the cast decides the type, not
	''' the column name.
	''' </summary>
	Public ReadOnly Property PhotoColumn() As ImageColumn
		Get
			Return CType(Me.TableDefinition.ColumnList(3),ImageColumn)
		End Get
	End Property

	''' <summary>
	''' Returns the Photo column.
	''' </summary>
	Public Shared ReadOnly Property Photo() As ImageColumn
		Get
			Return PositionsTable.Instance.PhotoColumn
		End Get
	End Property
	

#End Region

#Region "Public Methods"

	
	''' <summary>
	''' These convenience overloads fix page index 0 and a page size of 1073741824 (2^30). In
	''' practice they return every matching row in a single page.
	''' </summary>
	Public Shared Function GetRecords(ByVal where as String) As PositionsRecord()
	
        
		Return GetRecords( _
			where _
            , Nothing _
            , 0, 1073741824)	
	End Function
	

	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where as String) As PositionsRecord()
	
        
		Return GetRecords( _
            join _
			, where _
            , Nothing _
            , 0, 1073741824)	
	End Function
	

	Public Shared Function GetRecords(ByVal where as String, ByVal orderBy As OrderBy) As PositionsRecord()
	
        
		Return GetRecords( _
			where _
            , orderBy _
            , 0, 1073741824)	
	End Function
	

	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where as String, ByVal orderBy As OrderBy) As PositionsRecord()
	
        
		Return GetRecords( _
            join _
			, where _
            , orderBy _
            , 0, 1073741824)	
	End Function
	

	''' <summary>
	''' A Nothing or whitespace-only where string yields no filter, so the query returns all rows.
	''' Any other text is wrapped unchanged in a SqlFilter.
	''' </summary>
	Public Shared Function GetRecords(ByVal where as String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
	
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
		Dim join As BaseFilter = Nothing
		
		
	
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    whereClause, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize)
		
		' ToArray with an element type builds a typed array, and it throws InvalidCastException if
		' any list entry is not a PositionsRecord.
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function	

	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where as String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
	
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
			
	
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    whereClause, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize)
	
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function		

	''' <summary>
	''' The WhereClause overloads call where.GetFilter directly, so where must not be Nothing here.
	''' </summary>
	Public Shared Function GetRecords(ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
		
		Dim join As BaseFilter = Nothing
		
	
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize)
		
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function

	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As PositionsRecord()
	
		
	
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize)
	
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function	

	Public Shared Function GetRecords(ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As PositionsRecord()
		
		Dim join As BaseFilter = Nothing
		
	
		' totalRecords is ByRef and goes straight to GetRecordList, which can write the overall
		' match count back alongside the single requested page.
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize, totalRecords)
		
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function

	Public Shared Function GetRecords(ByVal join As BaseFilter, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As PositionsRecord()
	
		
	
		Dim _recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			orderBy, _
			pageIndex, _
			pageSize, totalRecords)
	
		Return CType(_recList.ToArray(GetType(PositionsRecord)),PositionsRecord())
	End Function	

	
	Public Shared Function PostGetRecordCount(selectCols As SqlBuilderColumnSelection, join As BaseFilter, finalFilter As BaseFilter) As Integer
	  
	  ' The count is computed against the positions table definition from the caller's column
	  ' selection, join and filter, then narrowed to Integer.
	  Return CInt(PositionsTable.Instance.GetCountResponseForPost(PositionsTable.Instance.TableDefinition, selectCols, join, finalFilter))
	
	End Function

	''' <summary>
	''' When a KeylessVirtualTable is supplied, that table answers the query instead of the
	''' positions table. isGetColumnValues only reaches the positions-table path.
	''' </summary>
	Public Shared Function PostGetRecordList(requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, ByRef totalCount As Integer, fromDataSource As Boolean, Optional table As KeylessVirtualTable = Nothing, Optional isGetColumnValues As Boolean = False) As ArrayList
	  
	  Dim result As ArrayList = Nothing
		If IsNothing(table) 
		  result = PositionsTable.Instance.GetRecordListResponseForPost(PositionsTable.Instance.TableDefinition, requestedSelection, workingSelection, distinctSelection, join, filter, _
                                     groupBy, sortOrder, startIndex, count, totalCount, fromDataSource, isGetColumnValues)
		Elseif Not IsNothing(table)
      result = table.GetDataSourceResponseForPost(requestedSelection, workingSelection, distinctSelection, join, filter, _
                                     groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
    End If
    
    Return result
	
	End Function
		
	
	''' <summary>
	''' Counts use the same blank-where rule as GetRecords. The Long result is narrowed with CInt,
	''' which throws OverflowException above Integer.MaxValue.
	''' </summary>
	Public Shared Function GetRecordCount(ByVal where as String) As Integer
	
		
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
		Dim join As BaseFilter = Nothing
		
		Dim _count As Long = PositionsTable.Instance.GetRecordListCount( _
		    join, _
		    whereClause, _
			Nothing, _
			Nothing _
			)
		
		Return CInt(_count)
	End Function
	

	Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where as String) As Integer
	
		
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
		Dim _count As Long = PositionsTable.Instance.GetRecordListCount( _
		    join, _
		    whereClause, _
			Nothing, _
			Nothing _
            )
		
		Return CInt(_count)
	End Function

	Public Shared Function GetRecordCount(ByVal where As WhereClause) As Integer
		
		Dim join As BaseFilter = Nothing
		
		Dim _count As Long = PositionsTable.Instance.GetRecordListCount( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			Nothing _
			)
		
		Return CInt(_count)
	End Function

	Public Shared Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
	

		Dim _count As Long = PositionsTable.Instance.GetRecordListCount( _
		    join, _
		    where.GetFilter, _
			Nothing, _
			Nothing _
			)
	
		Return CInt(_count)
	End Function
		
	
	Public Shared Function GetRecord(ByVal where as String) As PositionsRecord
	
		' A Nothing OrderBy leaves row order to the adapter, so when several rows match, which one
		' comes back is not fixed.
		Dim OrderBy As OrderBy = Nothing
		
		Return GetRecord(where, OrderBy)

	End Function
	
	Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where as String) As PositionsRecord
	
		Dim OrderBy As OrderBy = Nothing
		
		Return GetRecord(join, where, OrderBy)

	End Function

	
	Public Shared Function GetRecord(ByVal where as String, ByVal orderBy As OrderBy) As PositionsRecord
	
		
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
		Dim join As BaseFilter = Nothing
	
		' Page 0 with size 1 asks for at most one row; with an orderBy set, that row is the first
		' one in that order.
		Dim recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    whereClause, _
			Nothing, _
			orderBy, _
			0, _
			1)
		
		Dim rec As PositionsRecord = Nothing
		' No match returns Nothing rather than throwing, so callers must check the result.
		If recList.Count > 0 Then
			rec = CType(recList(0), PositionsRecord)
		End If
		
		Return rec
	End Function
	

	Public Shared Function GetRecord(ByVal join As BaseFilter, ByVal where as String, ByVal orderBy As OrderBy) As PositionsRecord
	
		
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
		
	
		Dim recList As ArrayList = PositionsTable.Instance.GetRecordList( _
		    join, _
		    whereClause, _
			Nothing, _
			orderBy, _
			0, _
			1)
	
		Dim rec As PositionsRecord = Nothing
		If recList.Count > 0 Then
			rec = CType(recList(0), PositionsRecord)
		End If
	
		Return rec
	End Function	
		
	
	' return a delimited list of values		
	Public Shared Function GetValues(ByVal col As BaseColumn, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
		
		' The chosen column is the only selection; start index 0 and maxItems bound how many
		' values come back.
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
		sbc.AddColumn(col)
		Return PositionsTable.Instance.GetColumnValues(sbc, nothing, where.GetFilter, Nothing, orderBy, 0, maxItems)
	
	End Function		
	 
	' return a delimited list of values		
	
	Public Shared Function GetValues(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal maxItems As Integer) As String()
		
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, True)
		sbc.AddColumn(col)
		Return PositionsTable.Instance.GetColumnValues(sbc, join, where.GetFilter, Nothing, orderBy, 0, maxItems)
	
	End Function		
	

#Region "GetDataTable"
	
	Public Shared Function GetDataTable(ByVal where as String) As DataTable
	
		' The whole matching set is first loaded into a PositionsRecord array and only then
		' converted, so memory grows with the number of rows.
		Dim recs As PositionsRecord() = GetRecords(where)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function
	

	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where as String) As DataTable
	
		Dim recs As PositionsRecord() = GetRecords(join, where)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function
	

	Public Shared Function GetDataTable(ByVal where as String, ByVal orderBy As OrderBy) As DataTable
	
		Dim recs As PositionsRecord() = GetRecords(where, orderBy)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function
	

	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where as String, ByVal orderBy As OrderBy) As DataTable
	
		Dim recs As PositionsRecord() = GetRecords(join, where, orderBy)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function
	

	Public Shared Function GetDataTable(ByVal where as String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
	
		Dim recs As PositionsRecord() = GetRecords(where, orderBy, pageIndex, pageSize)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function	

	Public Shared Function GetDataTable(ByVal join As BaseFilter, ByVal where as String, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As DataTable
	
		Dim recs As PositionsRecord() = GetRecords(join, where, orderBy, pageIndex, pageSize)
	
		Return PositionsTable.Instance.CreateDataTable(recs, Nothing)
	
	End Function
	
	
#End Region	
	
	
	Public Shared Sub DeleteRecords(ByVal where as String)
		
		' In VB, comparing a String to Nothing with = is also true for an empty string, so both
		' Nothing and "" return here. The Trim check below catches whitespace, so a blank filter
		' never deletes every row.
		If where = Nothing then
		   Return
		End If
			
		If where.Trim = "" Then
			Return
		End If
		
		Dim whereClause As SqlFilter = New SqlFilter(where)
		
		PositionsTable.Instance.DeleteRecordList(whereClause)
	
	End Sub
	
	
	''' <summary>
	''' Unlike DeleteRecords, a blank where string here means no filter, so every row is exported.
	''' </summary>
	Public Shared Function Export(ByVal where as String) As String
		
		Dim whereClause As SqlFilter = Nothing
		If where IsNot Nothing AndAlso where.Trim <> "" Then
			whereClause = New SqlFilter(where)
		End If
	
		Return PositionsTable.Instance.ExportRecordData(whereClause)
	End Function
		
	
	Public Shared Function Export(ByVal where as WhereClause) As String
		
		Dim whereFilter As BaseFilter = Nothing
		' A Nothing WhereClause is accepted here and means no filter, unlike the other WhereClause
		' overloads.
		If where IsNot Nothing Then
			whereFilter = where.GetFilter()
		End If
	
		Return PositionsTable.Instance.ExportRecordData(whereFilter)
	End Function
	
    
	''' <summary>
	''' The column is selected with a Sum operation and the aggregate comes back as a string. The
	''' paging arguments pass unchanged to GetColumnStatistics.
	''' </summary>
	Public Shared Function GetSum(ByVal col As BaseColumn, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		sbc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		Return PositionsTable.Instance.GetColumnStatistics(sbc, nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
	
	End Function		
	 
	
	Public Shared Function GetSum(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		sbc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Sum)
		Return PositionsTable.Instance.GetColumnStatistics(sbc, join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
	
	End Function
	
	
	''' <summary>
	''' This works the same way as GetSum, but selects the column with a Count operation.
	''' </summary>
	Public Shared Function GetCount(ByVal col As BaseColumn, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		sbc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		Return PositionsTable.Instance.GetColumnStatistics(sbc, nothing, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
	
	End Function		
	 
	
	Public Shared Function GetCount(ByVal col As BaseColumn, ByVal join As BaseFilter, ByVal where as WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
		
		Dim sbc As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)
		sbc.AddColumn(col, SqlBuilderColumnOperation.OperationType.Count)
		Return PositionsTable.Instance.GetColumnStatistics(sbc, join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
	
	End Function

	Public Shared Function GetColumns() As BaseColumn()
		Return PositionsTable.Instance.TableDefinition.Columns
	End Function
		
	Public Shared Function GetColumnList() As ColumnList
		Return PositionsTable.Instance.TableDefinition.ColumnList
	End Function
	
	Public Shared Function CreateNewRecord() As IRecord
		Return PositionsTable.Instance.CreateRecord()
	End Function

	Public Shared Function CreateNewRecord(ByVal tempId As String) As IRecord
		Return PositionsTable.Instance.CreateRecord(tempId)
	End Function
	
	''' <summary>
	''' A name that matches no column counts as read-only, so callers are not led to write a column
	''' that is not in the definition.
	''' </summary>
	Public Shared Function isReadOnlyColumn(ByVal columnName As String) As Boolean
		Dim col As BaseColumn = GetColumn(columnName)
		Return IsNothing(col) OrElse col.IsValuesReadOnly
	End Function

	
	''' <summary>
	''' This lookup uses the column's unique name, while GetColumnByName below uses its internal
	''' name.
	''' </summary>
	Public Shared Function GetColumn(ByVal uniqueColumnName As String) As BaseColumn
		
		Dim col As BaseColumn = PositionsTable.Instance.TableDefinition.ColumnList.GetByUniqueName(uniqueColumnName)
		Return col
	End Function
	
	Public Shared Function GetColumnByName(ByVal name As String) As BaseColumn
		
		Dim col As BaseColumn = PositionsTable.Instance.TableDefinition.ColumnList.GetByInternalName(name)
		Return col
	End Function

	''' <summary>
	''' The record is fetched by primary key, and bMutable is passed through to GetRecordData.
	''' </summary>
	Public Shared Function GetRecord(ByVal id As String, ByVal bMutable As Boolean) As PositionsRecord
		Return CType(PositionsTable.Instance.GetRecordData(id, bMutable),PositionsRecord)
	End Function

	Public Shared Function GetRecord(ByVal id As KeyValue, ByVal bMutable As Boolean) As PositionsRecord
		Return CType(PositionsTable.Instance.GetRecordData(id, bMutable),PositionsRecord)
	End Function	

	
	 
	''' <summary>
	''' Unlike the shared helpers, this is an instance method. It creates a record and sets Title0,
	''' Image and Photo as strings (Photo too, through SetString), then stores it with Create and
	''' returns its key. ID0 is not assigned here.
	''' </summary>
	Public Function NewRecord(ByVal Title0Value As String, ByVal ImageValue As String, ByVal PhotoValue As String) As KeyValue
		
		Dim rec As IPrimaryKeyRecord = Me.CreateRecord()
		
				
		rec.SetString(Title0Value, Title0Column)
				
		rec.SetString(ImageValue, ImageColumn)
				
		rec.SetString(PhotoValue, PhotoColumn)
		
		rec.Create()

        Return rec.GetID()
	End Function

    
	Public Shared Sub DeleteRecord(ByVal kv As KeyValue)
		PositionsTable.Instance.DeleteOneRecord(kv)
	End Sub	

	Public Shared Function DoesRecordExist(ByVal kv As KeyValue) As Boolean
		' result starts True and flips on any exception from GetRecord. A connection or other
		' failure therefore also reads as the record not existing.
		Dim result As Boolean = True
		Try 
			' just do a select on all the primary key values.
			GetRecord(kv, False)
		Catch ex As Exception
			result = False
		End Try
		
		Return result
	
	End Function

	
	Public Shared Function GetPrimaryKeyColumns() As ColumnList
		' The result is Nothing when the table definition has no primary key.
		If Not IsNothing(PositionsTable.Instance.TableDefinition.PrimaryKey) Then
			Return PositionsTable.Instance.TableDefinition.PrimaryKey.Columns
		End If
    
		Return Nothing
	End Function

	
	''' <summary>
	''' This builds a KeyValue from a key object. It returns Nothing when there is no primary key,
	''' and key must not be Nothing on the composite-key path, which calls key.GetType.
	''' </summary>
	Public Shared Function GetKeyValue(ByVal key As Object) As KeyValue
		
		Dim rvKey As KeyValue = Nothing
		
		If Not IsNothing(PositionsTable.Instance.TableDefinition.PrimaryKey)
			Dim isCompKey As Boolean = False
			
			
			isCompKey = PositionsTable.Instance.TableDefinition.PrimaryKey.IsCompositeKey
			' An array is split into parts only for a composite key; any other key is converted
			' with CStr and parsed by the primary key definition.
			If isCompKey AndAlso key.GetType.IsArray Then 
				rvKey = New KeyValue()
				Dim keyString As String = ""
				' special handling to turn array contents into a single string
				' and check the types.
				Dim values As Array = CType(key, Array)
				if not IsNothing(values)
					Dim length As Integer = values.Length
					Dim column As BaseColumn
		            Dim icolist As ColumnList = PositionsTable.Instance.TableDefinition.PrimaryKey.Columns
					Dim colIndex As Integer = 0
					Dim val As String
					' Array items are paired with key columns by position. For a two-column key
					' and key = {"5", "7"}, the first key column gets "5" and the second gets "7".
					' An array shorter than the column list makes GetValue throw, and extra items
					' are ignored.
					For Each column In icolist
					
						val = CType(values.GetValue(colIndex), String)
						
						' Virtual tables are keyed by the column's unique name and tables by its internal
						' name, so the KeyValue matches how each kind of table looks up its keys.
						If PositionsTable.Instance.TableDefinition.TableType = TableDefinition.TableTypes.VirtualTable Then
							rvKey.AddElement(column.UniqueName, val)
						Else
							rvKey.AddElement(column.InternalName, val)
						End If
						colIndex = colIndex + 1
					Next 
				End If
			Else 
				rvKey = PositionsTable.Instance.TableDefinition.PrimaryKey.ParseValue(CStr(key))
			
			End If
		End If
				
		Return rvKey
	
	End Function

#Region "ImportExport"
	''' <summary>
	''' This returns the display text for a foreign-key column, formatted from the given record. It
	''' returns Nothing when the column has no expandable non-composite foreign key or its display
	''' format is not a formula.
	''' </summary>
	Public Shared Function GetDFKA(rec As BaseRecord, col As BaseColumn) As String
		
		' see if there is a display format with a formula.
        Dim expandFK As ForeignKey = PositionsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
                
        If expandFK Is Nothing Then
        	Return Nothing
        End If
        
        Dim dispFormat As String
		dispFormat = expandFK.PrimaryKeyDisplayColumns
		
		' Only a display format beginning with = is treated as a formula; plain display columns
		' fall through to Nothing.
		If dispFormat.Trim.StartsWith("=") Then 
		    
			Dim tableCodeName As String = expandFK.PrimaryKeyTableDefinition.TableCodeName

			' The = is stripped and then the table prefix. For example, with code name Positions,
			' "=Positions.Title0" becomes "Positions.Title0" and then "Title0".
			Dim fmla As String = dispFormat.Trim( New Char(){"="c} ).Trim()
			If fmla.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase ) Then
				fmla = fmla.Substring( tableCodeName.Length + 1)
			End If
			
			For Each col0 As BaseColumn In expandFK.PrimaryKeyTableDefinition.Columns
				' The comparison with CodeName is case-sensitive. Only an exact single-column name
				' is formatted directly; anything else is evaluated as a full formula.
				If fmla = col0.CodeName Then
					' just do a simply column expansion.
					Return rec.Format(col0)
				End If
			Next
                
 
			' The untrimmed format, leading = included, goes to the evaluator with the record
			' registered under the referenced table's code name.
			Return EvaluateFormula(dispFormat, rec, Nothing, expandFK.PrimaryKeyTableDefinition.TableCodeName)
		End If
		
        
        Return Nothing
	End Function
	
	Public Shared Function GetDFKA(keyValue As String, col As BaseColumn, formatPattern As String) As String
		
		' A Nothing key returns Nothing before any lookup takes place.
		If keyValue Is Nothing Then
			Return Nothing
		End If
	
		' see if there is a display format with a formula.
        Dim expandFK As ForeignKey = PositionsTable.Instance.TableDefinition.GetExpandableNonCompositeForeignKey(col)
                
        If expandFK Is Nothing Then
        	Return Nothing
        End If
        
        Dim dispFormat As String
		dispFormat = expandFK.PrimaryKeyDisplayColumns
		
		If dispFormat.Trim.StartsWith("=") Then 
			
			' there is at least one column in the display format.  
			' we need to get the record for it.
			Dim tableCodeName As String = expandFK.PrimaryKeyTableDefinition.TableCodeName
			
			' The referenced table is looked up by code name, and the cast requires it to be a
			' PrimaryKeyTable.
			Dim tbl As PrimaryKeyTable = CType(DatabaseObjects.GetTableObject(tableCodeName),PrimaryKeyTable)
			Dim rec As BaseRecord = Nothing
			If Not IsNothing(tbl) Then
			    Try
			        rec = tbl.GetRecordData(keyValue, false)
			    Catch e As Exception
			        'suppress 'record not found' errors
			        'completely bogus key value or deleted record
			        rec = Nothing
			    End try
			End If

			' Two empty results mean different things: "" means a formula applies but no record
			' was found, while Nothing means there is no expandable key or no formula.
			If IsNothing(rec) Then
				Return ""
			End If
			
			tableCodeName = expandFK.PrimaryKeyTableDefinition.TableCodeName

			Dim fmla As String = dispFormat.Trim( New Char(){"="c} ).Trim()
			If fmla.StartsWith(tableCodeName + ".", StringComparison.InvariantCultureIgnoreCase ) Then
				fmla = fmla.Substring( tableCodeName.Length + 1)
			End If
			
			For Each col0 As BaseColumn In expandFK.PrimaryKeyTableDefinition.Columns
				If fmla = col0.CodeName Then
					' just do a simply column expansion.
					Return rec.Format(col0)
				End If
			Next
                
 
			' Unlike the record overload, this overload passes formatPattern on, so the evaluated
			' value can be formatted.
			Return EvaluateFormula(dispFormat, rec, formatPattern, expandFK.PrimaryKeyTableDefinition.TableCodeName)
		End If
		
		Return Nothing      
	End Function	
#End Region
	
	
    Public Shared Function EvaluateFormula(formula As String, Optional dataSourceForEvaluate As BaseRecord = Nothing, Optional format As String = Nothing, Optional name As String = "") As String
		' A new evaluator is built on every call, so variables from one evaluation do not carry
		' into the next.
		Dim formulaEvaluator As JobApplicationSystem.Data.BaseFormulaEvaluator = New JobApplicationSystem.Data.BaseFormulaEvaluator(Nothing)
        If Not IsNothing(dataSourceForEvaluate) Then
            ' The record is exposed both as a variable under name (default "") and as the
            ' evaluator's DataSource.
            formulaEvaluator.Evaluator.Variables.Add(name, dataSourceForEvaluate)
        End If
        formulaEvaluator.DataSource = dataSourceForEvaluate

        Dim val As Object = formulaEvaluator.Evaluate(formula)
        ' A Nothing result becomes "" so callers always receive a string.
        If val Is Nothing Then
            Return ""
        End If


        ' The format is applied only when it is non-empty; otherwise the raw value's ToString is
        ' returned.
        If Not String.IsNullOrEmpty(format) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
        Else
            Return val.ToString()
        End If
    End Function

#End Region

End  Class
	
