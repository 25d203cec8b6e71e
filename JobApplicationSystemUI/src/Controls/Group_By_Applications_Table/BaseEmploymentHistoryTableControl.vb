' Shows a paged, sortable table of employment-history records nested inside an applications row.
' It restores sort and paging state from session or view state, builds a filter that ties rows to
' the parent row's ID0, loads one page of records, and binds them through a repeater into row
' controls. New unsaved rows are kept at the top of the data source, in step with their preserved
' UI data. Deletions can be deferred by collecting row ids in a bracketed string that survives
' postbacks. Pagination handlers only change PageIndex, PageSize or DisplayLastPage and set
' DataChanged; the reload itself happens in Control_PreRender, which calls LoadData and then
' DataBind inside a transaction.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Group_By_Applications_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' The session, view-state, UIData, DataChanged, ResetData and AddNewRecord members used below are
''' inherited from BaseApplicationTableControl.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl
    ''' <summary>
    ''' Bound to whichever EvaluateFormula overload matches the delegate type, so code holding the
    ''' delegate calls back into this control's formula evaluation.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    ''' <summary>
    ''' A value of -1 means "not computed yet", and the TotalRecords and TotalPages getters then
    ''' compute it lazily. LoadData sets both to 0 when the query is suppressed, and
    ''' BindPaginationControls reads 0 as "no pages" and disables Next and Last.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1
    ''' <summary>
    ''' Set by the LastPage click and by LoadData's retry after an empty page; while it is True,
    ''' LoadData recomputes PageIndex as the last page.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
    

  
#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Init runs before LoadViewState, so on a postback the view-state copies of sort order, page
    ''' index and page size overwrite what is set here from session.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
            ' Setup the sorting events.
        If Me.InSession(Me, "Order_By") Then
            ' The XML was written by SaveControlsToSession on an earlier request.
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If


        ' Setup default pagination settings.
        
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' Defaults are "10" rows and page "0". A stored value that is not numeric makes CInt
            ' throw during Init.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        
    End Sub

    ''' <summary>
    ''' Handlers attached with AddHandler do not persist across requests, so they are wired again on
    ''' every Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The path stored here is what the four-argument CreateWhereClause reads back from
        ' session.
        Me.SaveControlsToSession_Ajax()
        
        ' Setup the filter and search events.
        
        AddHandler Me.Pagination2.FirstPage.Click, AddressOf Pagination2_FirstPage_Click
        ' Each handler only changes paging state and flags DataChanged; Control_PreRender performs
        ' the actual reload.
        AddHandler Me.Pagination2.LastPage.Click, AddressOf Pagination2_LastPage_Click
        AddHandler Me.Pagination2.NextPage.Click, AddressOf Pagination2_NextPage_Click
        AddHandler Me.Pagination2.PageSizeButton.Click, AddressOf Pagination2_PageSizeButton_Click
        AddHandler Me.Pagination2.PreviousPage.Click, AddressOf Pagination2_PreviousPage_Click
            Dim options As String = ""
            
    End Sub

    ''' <summary>
    ''' Fills DataSource with one page of records for the current parent row, then prepends new rows
    ''' through AddNewRecords. When blank rows are being added, it rebuilds the list from the rows
    ''' already on screen instead. Control_PreRender calls it before DataBind, and it calls itself
    ''' once more when the requested page comes back empty.
    ''' </summary>
    Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
        Try
            ' The join filter is an empty CompoundFilter created fresh on each call.
            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
            
            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            ' RunQuery is False when the parent applications row has no record or ID yet. The
            ' table then shows only new rows, and both totals become 0 rather than -1, which makes
            ' the pager disable Next and Last.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                ' Add any new records to the list.
                Me.DataSource = DirectCast(alist.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                ' Add records to the list if needed.
                    Me.AddNewRecords()
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return
            End If

            ' Call OrderBy to determine the order for SQL sort.
            Dim orderBy As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Get the total number of records to be displayed.
        If Me.DisplayLastPage Then
                ' The cached _TotalRecords is reused when already known; otherwise the rows are
                ' counted with freshly built filters. Example: 23 records with PageSize 10 gives
                ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
                Dim recordCount As Integer = If(_TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), _TotalRecords)
                Dim lastPageIndex As Integer = CInt(Math.Ceiling(CType(recordCount, Double) / Me.PageSize))
                ' With zero records lastPageIndex is 0, so PageIndex becomes -1, and the clamp
                ' just below resets it to 0.
                Me.PageIndex = lastPageIndex - 1
        End If

        If Me.PageIndex < 0 Then
                Me.PageIndex = 0
        End If
        ' The paged query always receives a non-negative index and at least one row per page.
        If Me.PageSize < 1 Then
                Me.PageSize = 1
        End If
        
            ' A positive AddNewRecord means the user asked for blank rows. Existing saved rows are
            ' rebuilt from their controls, not re-queried, so any unsaved edits in them survive
            ' the postback.
            If Me.AddNewRecord > 0 Then
                ' Get the existing records so as to insert the new
                ' records at the beginning of the list.
        
                    Dim newList As New ArrayList
                    For Each rc As EmploymentHistoryTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            ' GetRecord loads the row's record, and GetUIData copies the control
                            ' values into it before it is added to the list.
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            newList.Add(rc.DataSource)
                            ' UIData is filled in the same order as newList, so DataBind can match
                            ' preserved UI data to records by index.
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
            
                ' Only saved rows are collected here; AddNewRecords below inserts the new rows
                ' ahead of them.
                Me.DataSource = DirectCast(newList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
            Else
                ' Get the records from the database
                Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
            End If

        
        ' When the loaded page has no created records and the last page was not already requested,
        ' the load is retried once on the last page. DisplayLastPage is now True, so the second
        ' call cannot recurse again. Returning skips the AddNewRecords call below because the
        ' nested call already made it.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not DisplayLastPage Then
                DisplayLastPage = True
                LoadData()
            Return
        End If
        
            ' Add any new records to the list.
            Me.AddNewRecords()

            
        
        Catch ex As Exception
        ' The inner exception's message is appended for display. The new exception wraps
        ' ex.InnerException, not ex, and Control_PreRender shows its message as an alert.
        Dim displayErrMessage As String = ex.Message
        If ex.InnerException IsNot Nothing Then
            displayErrMessage &= " InnerException: " & ex.InnerException.Message
        End If
            Throw New Exception(displayErrMessage, ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' groupByMatrix is created empty, so the static EmploymentHistoryTable.GetRecords path is
    ''' taken. The SelectedColumns branch only runs if columns are added to that list.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
            
            ' The GroupBy matrix will be empty when no columns are group-by in
        ' the query.
        Dim groupByMatrix As ColumnList = New ColumnList
        ' Call select on the table object only when no Group By 
        ' columns are selected.
        If groupByMatrix.Count = 0 Then
            Return EmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End If
        
        Dim table As EmploymentHistoryTable = New EmploymentHistoryTable()
        table.SelectedColumns.Clear()
        table.SelectedColumns.AddRange(groupByMatrix)
        
        ' This changes the OrderBy object the caller passed in, which is CurrentSortOrder itself
        ' when called from LoadData.
        orderBy.ExpandForeignKeyColums = False
        Dim listOfRecords As ArrayList = table.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
        Return DirectCast(listOfRecords.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
    End Function

    ''' <summary>
    ''' Follows the same group-by split as GetRecords and is used by LoadData's last-page
    ''' calculation. The TotalRecords getter calls EmploymentHistoryTable.GetRecordCount directly,
    ''' so overriding this method does not change that property.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        
        ' The GroupBy matrix will be empty when no columns are group-by in
        ' the query.
        Dim groupByMatrix As ColumnList = New ColumnList
        ' Call select on the table object only when no Group By 
        ' columns are selected.
        If groupByMatrix.Count = 0 Then
            Return EmploymentHistoryTable.GetRecordCount(join, where)
        End If

        Dim table As EmploymentHistoryTable = New EmploymentHistoryTable()
        table.SelectedColumns.Clear()
        table.SelectedColumns.AddRange(groupByMatrix)
        Return CInt(table.GetRecordListCount(join, where.GetFilter, Nothing, Nothing))
    End Function

    Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
    ' from the database record for each row in the table. To do this it calls the
    ' DataBind for each of the rows.

        MyBase.DataBind()

        ' Removes the sort, paging and deleted-id session entries that Control_Init reads;
        ' SaveControlsToSession writes them again.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
        
        
        ' Setup the pagination controls.
        BindPaginationControls()

        ' Bind the repeater with the list of records to expand the UI.
        
        Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then Return
        ' The repeater creates one item per record in DataSource; the row controls exist only
        ' after rep.DataBind.
        rep.DataSource = DataSource
        rep.DataBind()

        Dim index As Integer = 0
        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
            ' Repeater items are created from the same array, so item order and DataSource index
            ' line up.
            recControl.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then
                ' UIData is kept in step with DataSource by LoadData and AddNewRecords. Rows
                ' beyond the end of UIData receive no previous UI data.
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows whose unique id is in DeletedRecordIds stay bound but hidden until SaveData
            ' deletes them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next

        ' This is an empty hook in this class and is run only after every row has been bound.
        SetFormulaControls()
        
    End Sub

    
#End Region


  
' Following methods are or can be overridden in the user written class
#Region "Section 3: You can modify the following code as needed."
    


    ''' <summary>
    ''' Empty hook that DataBind runs after all rows are bound, for subclasses that compute
    ''' formula-driven controls.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
    End Sub

    ''' <summary>
    ''' Empty hook that Control_PreRender runs first, inside the transaction.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    
    ''' <summary>
    ''' Every other EvaluateFormula overload forwards to this one. It reuses the evaluator passed in
    ''' or creates a new one, loads the supplied variables, and evaluates the formula against the
    ''' given record with this control as the caller.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator
        End If
        ' Clearing first stops variables left over from an earlier call on a reused evaluator from
        ' leaking into this evaluation.
        e.Variables.Clear()
        If (variables IsNot Nothing) Then
            For Each de As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(de.Key, de.Value)
            Next
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        Dim objectValue As Object = e.Evaluate(formula)

        ' A Nothing result is returned as an empty string, so callers can bind the result straight
        ' to text.
        If (objectValue Is Nothing) Then
            Return ""
        End If

        If Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula does not already call Format( itself, so
            ' a value is not formatted twice. Example: with format "c" and formula "Format(x,
            ' ...)", the plain ToString result is returned.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtilsGEN.Format(objectValue, format)
            End If
        End If

        Return objectValue.ToString
    End Function

    ''' <summary>
    ''' The shorter overloads fill in defaults: includeDS is True unless given, format and variables
    ''' are Nothing, and a Nothing evaluator makes the main overload create a new one.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


    ''' <summary>
    ''' CurrentSortOrder must be non-null here because Reset is called on it before it is replaced
    ''' from session or with the default order. The page index also returns to the first page.
    ''' </summary>
    Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
    If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
        Me.CurrentSortOrder = New OrderBy(True, False)


        End If
        Me.PageIndex = 0

                
    End Sub

    ''' <summary>
    ''' Changes only the index; nothing flags DataChanged here, so this alone does not trigger a
    ''' reload in Control_PreRender.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub

    Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

        ' Bind the buttons for Pagination2
        
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' The page number is shown 1-based, so PageIndex 0 displays as 1.
                Me.Pagination2.CurrentPage.Text = (PageIndex + 1).ToString()
        Else
            Me.Pagination2.CurrentPage.Text = "0"
        End If
            Me.Pagination2.PageSize.Text = Me.PageSize.ToString()
            
        Me.Pagination2.FirstPage.Enabled = Not (Me.PageIndex = 0)
        ' A negative _TotalPages means the count is unknown, so Next and Last stay enabled without
        ' forcing a count query. Zero means there is nothing to page. Otherwise they are disabled
        ' on the last page; for example, with TotalPages 3 and PageIndex 2 both are off.
        If _TotalPages < 0 Then
            Me.Pagination2.LastPage.Enabled = True
        ElseIf _TotalPages = 0 Then
            Me.Pagination2.LastPage.Enabled = False
        Else
            Me.Pagination2.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        If _TotalPages < 0 Then
            Me.Pagination2.NextPage.Enabled = True
        ElseIf _TotalPages = 0 Then
            Me.Pagination2.NextPage.Enabled = False
        Else
            Me.Pagination2.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If
        Me.Pagination2.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        
    End Sub

    ''' <summary>
    ''' Rows listed in DeletedRecordIds are deleted, and visible rows are saved. Hidden rows not in
    ''' the list, such as new rows removed before saving, are skipped. The flags set afterwards make
    ''' Control_PreRender reload from the database.
    ''' </summary>
    Public Overridable Sub SaveData()
            ' Save the data from each record and table UI control.
    ' Ordering is important because child controls get 
    ' their parent ids from their parent UI controls.
                For Each rc As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            If Me.InDeletedRecordIds(rc) Then
                rc.Delete()
            ElseIf rc.Visible Then
                rc.SaveData()
            End If
        Next

        ' Refresh the dataset to reflect any new records created in the database.
        Me.DataChanged = True
                
        ' ResetData also makes AddNewRecords skip collecting on-screen new rows, so freshly saved
        ' rows are not added a second time.
        Me.ResetData = True

        ' Mark all records as old.
        For Each rc As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            ' Saved rows are no longer new, so a later AddNewRecords will not re-add them as
            ' unsaved records.
            rc.IsNewRecord = False
        Next
        ' Clear the deleted records
        Me.DeletedRecordIds = Nothing

    End Sub
    
    ''' <summary>
    ''' Returns a new empty filter on every call; override to add joins.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            Dim compoundJoinFilter As CompoundFilter = New CompoundFilter()
            
        Return compoundJoinFilter
    End Function

    ''' <summary>
    ''' Returns the same OrderBy object held in CurrentSortOrder, so changes made to it by
    ''' GetRecords persist on the control.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        ' Overriding this method allows you to change the sort field and order.
        
        Return Me.CurrentSortOrder
        
    End Function

    ''' <summary>
    ''' Clears the shared InnerFilter on the table instance, then limits rows to those whose
    ''' ApplicantID equals the enclosing applications row's ID0, compared as text. If that row or
    ''' its ID is unavailable, it returns a clause with RunQuery False.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
            ' Make sure there is no sub-query filtering.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        


        ' Create a new WHERE clause object.
        Dim wc As WhereClause = New WhereClause()

        Dim isRecordIdSet As Boolean = False
        Dim isRecordIdInMyList As Boolean = False
        Dim bCompare As Boolean = False
        Dim search As KeyValue = New KeyValue()
        Dim kv As KeyValue = Nothing
        ' Walks up the control tree to the applications row that hosts this nested table.
        Dim parentRowControl As ApplicationsTableControlRow = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControlRow"), ApplicationsTableControlRow)
        ' The AndAlso chain checks in order that the row was found, that its record is loaded, and
        ' that ID0 is set, so no member is called on Nothing.
        If Not IsNothing(parentRowControl) AndAlso Not IsNothing(parentRowControl.GetRecord()) AndAlso Not IsNothing(DirectCast(parentRowControl.GetRecord(), BaseApplicationsRecord).ID0) Then
        wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, DirectCast(parentRowControl.GetRecord(), BaseApplicationsRecord).ID0.ToString())
        Else
        ' Return an empty WHERE clause so that the query is not run
        ' because the Parent row might not be initialized yet.
        wc.RunQuery = False
        ' Returning here also skips the session write below.
        Return wc
        End If


        ' The four-argument CreateWhereClause reads this session key back.
        HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause") = search.ToXmlString()
        
        Return wc
    End Function


    ''' <summary>
    ''' Builds the ApplicantID filter from KeyValue XML stored in session instead of from the parent
    ''' row control. If the session value is missing or is not a key string, it returns an empty
    ''' clause that applies no filter.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' Make sure there is no sub-query filtering.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
    
        
        
    ' Create a new WHERE clause object.
        Dim wc As New WhereClause()
        Dim isRecordIdSet As Boolean = False
        Dim isRecordIdInMyList As Boolean = False
        Dim bCompare As Boolean = False
        
    
    
        Dim focusRecId As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
    Dim selectedRecordKeyValue As String = DirectCast(HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause"), String)
    ' The EmploymentHistoryTableControlWhereClause denotes if session variable contains data
        If (selectedRecordKeyValue IsNot Nothing AndAlso BaseClasses.Data.KeyValue.IsXmlKey(selectedRecordKeyValue)) Then
            Dim qs As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(selectedRecordKeyValue)
            If Not IsNothing(qs) Then
                If qs.ContainsColumn(EmploymentHistoryTable.ApplicantID) Then
                    wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, qs.GetColumnValue(EmploymentHistoryTable.ApplicantID).ToString())
                End If
            End If
        End If

        
        Return wc
    End Function

    ''' <summary>
    ''' Same as the full overload with stripHTML False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Cuts one display snippet from resultItem around the match of prefixText, sized to about
    ''' columnLength characters, adds it to resultList when it is new and non-empty, and returns
    ''' whether it was added. The mode strings are compared in invariant lower case.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            ' HTML is stripped before any positions are computed, so markup does not count toward
            ' match indexes or snippet length.
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)

            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' The match is case-insensitive in the current culture. The index is -1 when absent and 0
        ' when the item starts with the prefix.
        Dim prefixMatchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim targetString As String = ""
        Dim bShortText As Boolean = False
        Dim bAdded As Boolean = False
        Dim reBegin As Regex
        Dim reEnd As Regex
    
        ' Entered only in word-start mode when the item does not already start with the prefix.
        ' AddressOf separators are inserted as raw regex text and must form a valid pattern; only
        ' prefixText is escaped.
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (prefixMatchIndex = 0) Then
            reBegin = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)

        If reBegin.IsMatch(resultItem) Then
            ' The match starts at the separator before the word, and bShortText records that a
            ' word-start match was found.
            prefixMatchIndex = reBegin.Match(resultItem).Index
            bShortText = True
        End If
            ' In case there are multiple separators before
        ' the word, check if the characters before the match
        ' is set to one of the separators.
        If prefixMatchIndex >= 0 AndAlso Not resultItem(prefixMatchIndex).ToString() = " " Then
            ' When the matched position is not a space, the match is tried again with \S* in
            ' front, which moves the start back to the beginning of the non-space run before the
            ' separator.
            reEnd = New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If reEnd.IsMatch(resultItem) Then
                prefixMatchIndex = reEnd.Match(resultItem).Index
                bShortText = True
            End If
        End If
        End If

        ' Or evaluates all three conditions. Items that match none of them, such as a word-start
        ' search with no word starting with the prefix, return False.
        If prefixMatchIndex = 0 Or bShortText Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode the start moves back to the beginning of the word containing
                ' the match. Example: "Senior Developer" with prefix "velo" gives index 7, where
                ' "Developer" begins.
                Dim reFind As New System.Text.RegularExpressions.Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") = True Then
                    If reFind.IsMatch(resultItem) Then
                        prefixMatchIndex = reFind.Match(resultItem).Index
                        bShortText = True
                    End If
                End If
                ' If the text from the match to the end fits, it is used as is. Otherwise it is
                ' trimmed to whole words going forward. Example: a 30-character item with the
                ' match at 5 and columnLength 20 leaves 25 characters, so
                ' GetSubstringWithWholeWords(5, 25) is used.
                If Len(resultItem) - prefixMatchIndex <= columnLength Then
                    If prefixMatchIndex = 0 Then
                        targetString = resultItem
                    Else
                        targetString = resultItem.Substring(prefixMatchIndex)
                    End If
                Else
                    targetString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixMatchIndex, prefixMatchIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") = True Then
                ' Half the window, rounded. Math.Round rounds halves to even, so 25 gives 12 and
                ' 20 gives 10.
                Dim halfOflenght As Integer = CInt(Math.Round(CDbl(columnLength / 2)))
                If Len(resultItem) <= columnLength Then
                    targetString = resultItem
                Else
                    ' Three windows are possible: a match near the end shows the last columnLength
                    ' characters, a match in the first half shows the first columnLength
                    ' characters, and anything else is centred. Example: a 100-character item,
                    ' columnLength 20 and a match at 40 gives a window from 30 to 50, trimmed in
                    ' both directions.
                    If prefixMatchIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse _
                        Len(resultItem) - prefixMatchIndex < halfOflenght Then
                        targetString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords( _
                            resultItem, _
                            Len(resultItem) - 1 - columnLength, _
                            Len(resultItem) - 1, _
                            BaseClasses.Utils.StringUtils.Direction.Backward)
                    ElseIf prefixMatchIndex <= halfOflenght Then
                        targetString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords( _
                            resultItem, _
                            0, _
                            columnLength, _
                            BaseClasses.Utils.StringUtils.Direction.Forward)
                    Else
                        targetString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords( _
                            resultItem, _
                            prefixMatchIndex - halfOflenght, _
                            prefixMatchIndex - halfOflenght + columnLength, _
                            BaseClasses.Utils.StringUtils.Direction.Both)
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") = True Then
                Dim re As New System.Text.RegularExpressions.Regex("\s", RegexOptions.IgnoreCase)
                ' Math.Max guards against a -1 start index. The snippet end is moved past the
                ' prefix and then extended to the next whitespace.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(prefixMatchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), prefixMatchIndex + 1) Else endOfMatch = prefixMatchIndex + 1
                ' Example: "Project Manager Lead", prefix "man", match at 8. endOfMatch becomes
                ' 11, the next whitespace is at 15, so with columnLength 20 the snippet is
                ' "Project Manager".
                If re.IsMatch(resultItem, endOfMatch) Then
                    prefixMatchIndex = re.Match(resultItem, endOfMatch).Index
                Else
                    prefixMatchIndex = resultItem.Length
                End If
                If prefixMatchIndex > Len(resultItem) Then
                    prefixMatchIndex = Len(resultItem)
                End If
                ' Short prefixes keep the text from the start; longer ones keep the columnLength
                ' characters ending at the match end, trimmed backward to whole words.
                If prefixMatchIndex <= columnLength Then
                    targetString = resultItem.Substring(0, prefixMatchIndex)
                Else
                    targetString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords( _
                        resultItem, _
                        prefixMatchIndex - columnLength, _
                        prefixMatchIndex, _
                        BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If
            ' Trimming to whole words can cut the prefix out, so a snippet that no longer contains
            ' it is rejected.
            Dim prefixTextIndex As Integer = targetString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' If the string does not have the match (above), return false
            If prefixTextIndex < 0 Then
                Return False
            End If
            Dim re2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLineIndex1 As Integer = -1
            ' The snippet is cut at the first line break after the match.
            If re2.IsMatch(targetString, prefixTextIndex) Then
                newLineIndex1 = re2.Match(targetString, prefixTextIndex).Index
            End If
            ' If the string ends with the newline, then split
            ' the string at the newline.
            If newLineIndex1 > -1 Then
                targetString = targetString.Substring(0, newLineIndex1)
            End If
            ' Extract all characters after the last newline
            ' from the prefix text.
            Dim re3 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newLineIndex As Integer = -1
            If re3.IsMatch(targetString, prefixTextIndex) Then
                newLineIndex = re3.Match(targetString, prefixTextIndex).Index
            End If
            If newLineIndex > -1 Then
                targetString = targetString.Substring(newLineIndex + re3.Match(targetString, prefixTextIndex).Length)
            End If
            ' ArrayList.Contains uses ordinary string equality, so duplicates that differ only in
            ' case are both kept.
            If Not String.IsNullOrEmpty(targetString) AndAlso Not resultList.Contains(targetString) Then
                resultList.Add(targetString)
                bAdded = True
            End If
        End If
        Return bAdded
    End Function

        
    ''' <summary>
    ''' LoadData calls this before paging. When the pager's page-size box is blank, nothing is
    ''' attempted.
    ''' </summary>
    Protected Overridable Sub GetPageSize()
            If Not Me.Pagination2.PageSize.Text.Trim() = "" Then
            Try
                ' Pagesize can be changed using a dropdownlist or textbox (see EmploymentHistoryTableControl.ascx)
            Catch ex As Exception
                ' Leave the  PageSize unchanged. 
    End Try
        End If
      
    End Sub
    
  
    ''' <summary>
    ''' Unless ResetData is set, visible new rows in the repeater are turned into records parsed
    ''' from their text boxes. AddNewRecord blank records are then put in front of them, and the
    ''' combined block is prepended to both DataSource and UIData in matching order.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
            Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), Repeater)
            If rep Is Nothing Then Return

            For Each repItem As RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
                ' New rows hidden by DeleteSelectedRecords are dropped here, which is how deferred
                ' deletion of unsaved rows takes effect.
                If recControl.Visible AndAlso recControl.IsNewRecord Then

                    Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()

                    ' Only non-blank fields are parsed, so empty text boxes leave the record's
                    ' column values unset.
                    If recControl.DateLeft.Text <> "" Then
                        rec.Parse(recControl.DateLeft.Text, EmploymentHistoryTable.DateLeft)
                    End If
                    If recControl.DateStarted.Text <> "" Then
                        rec.Parse(recControl.DateStarted.Text, EmploymentHistoryTable.DateStarted)
                    End If
                    If recControl.EmployerLocation.Text <> "" Then
                        rec.Parse(recControl.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
                    End If
                    If recControl.EmployerName.Text <> "" Then
                        rec.Parse(recControl.EmployerName.Text, EmploymentHistoryTable.EmployerName)
                    End If
                    If recControl.JobTitle.Text <> "" Then
                        rec.Parse(recControl.JobTitle.Text, EmploymentHistoryTable.JobTitle)
                    End If
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        Dim index As Integer = 0
        ' Each blank row is inserted at position 0, so blank rows end up above the collected rows.
        ' Example: two collected rows A and B with AddNewRecord 1 gives [blank, A, B]. With
        ' AddNewRecord 0 the loop does not run.
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New EmploymentHistoryRecord())
            newUIDataList.Insert(0, New Hashtable())
        Next
        ' Reset so that the next LoadData queries the database normally instead of rebuilding from
        ' the controls.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' The new block goes in front of the existing records, matching the placement of the
            ' UI data below.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
        End If

        ' Add the existing UI data to this hash table.
        If newUIDataList.Count > 0 Then
            ' The same prefix is inserted into UIData so DataBind's index pairing stays correct.
            Me.UIData.InsertRange(0, newUIDataList)
        End If
                
    End Sub

    ''' <summary>
    ''' New rows are not recorded because they have nothing to delete in the database. Ids are
    ''' wrapped in brackets and joined with commas, for example "[12],[15]".
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow)
            If rec.IsNewRecord Then
            Return
            End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
                
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets make the substring test exact, so "[1]" is not found inside "[12]".
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
                
    End Function

    ''' <summary>
    ''' Saved in view state and session between requests and cleared by SaveData once the deletions
    ''' are done.
    ''' </summary>
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
    Private _DeletedRecordIds As String

    
    ''' <summary>
    ''' All reloading happens here inside a database transaction, after the click handlers have
    ''' changed the paging state. Errors are shown as a script alert, and EndTransaction runs on
    ''' every path.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            ' PreRender event is raised just before page is being rendered.

        Try
            DbUtils.StartTransaction
            
        Me.RegisterPostback()
                            ' A handler that failed sets ErrorOnPage, which skips the reload so
                            ' the rows stay as they were.
                            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                                ' Re-load the data if the page is being refreshed or the data has been changed
                                ' or the data should be reset.  This should be done only on a post back.  If the data
                                ' has been changed, then reloading is necessary to ensure that the data displayed is
                                ' still valid.
                ' Reload the data from the database into the DataSource table control.
                ' The flag ResetData determines if the data is loaded from the underlying
                ' table control or regenerated.
                                    Me.LoadData()
            ' Call DataBind method so that the new data is shown.
            Me.DataBind()
                            
                        End If

        Catch ex As Exception
            ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
  
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Only a GeoOrderBy sort order is written to session; other orders are carried between
        ' postbacks by view state.
        If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
              Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        ' These values are read back by Control_Init on the next request and removed again in
        ' DataBind.
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub

  '' Saving the session variable for AJAX requests
    Protected Sub SaveControlsToSession_Ajax()
        ' Stored under a fixed key, which the four-argument CreateWhereClause reads as focusRecId.
        HttpContext.Current.Session("AppRelativeVirtualPath") =  Me.Page.AppRelativeVirtualPath
    End Sub
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear sorting from the session.
        Me.RemoveFromSession(Me, "Order_By")
        

        ' Clear pagination from the session.
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        

        Me.RemoveFromSession(Me, "DeletedRecordIds")
        
    End Sub

    ''' <summary>
    ''' Runs after Init on postback, so these view-state values take precedence over the session
    ''' values. A missing or blank order falls back to the default OrderBy.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

    Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"),String)
    
    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
        Me.CurrentSortOrder = New OrderBy(True, False)
    End If

     ' The text of the pager's summary box tells which infinite-scroll mode, if any, is active.
     Dim PaginationControl As Control = Me.FindControl("Pagination2")
     Dim strFindtext As String = ""
    
     'Check for Infinite scroll
     If PaginationControl IsNot Nothing Then    
         Dim paginationSummaryControl As Control = PaginationControl.FindControl("_Summary")
         If paginationSummaryControl IsNot Nothing Then 
             If (CType(paginationSummaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")) Then     
                  strFindtext = "Infinite Pagination"      
             End If           
             If (CType(paginationSummaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")) Then     
                  strFindtext = "Infinite Pagination Mobile"      
             End If           
         End If                
     End If     
    
    ' In "Infinite Pagination" mode the stored page index is not applied. In the mobile mode, a
    ' request whose query string lacks "InfiIframe" resets the index to 0 before it is read.
    If Not strFindtext.Equals("Infinite Pagination") Then
        If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso strFindtext.Equals("Infinite Pagination Mobile") Then
            ViewState("Page_Index") = 0
        End If

    Dim pageIndexStr As String = CType(ViewState("Page_Index"),String)
    
    If pageIndexStr IsNot Nothing Then
        Me.PageIndex = CType(pageIndexStr, Integer)
    End If
    End If


    Dim pageSizeStr As String = CType(ViewState("Page_Size"),String)
    
    If pageSizeStr IsNot Nothing Then
        Me.PageSize = CType(pageSizeStr, Integer)
    End If
    
    Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"),String)
    
    End Sub

    ''' <summary>
    ''' ViewState is written before the base call, which is what makes these entries part of the
    ''' state being saved.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
    If CurrentSortOrder IsNot Nothing Then
        ViewState("EmploymentHistoryTableControl_OrderBy") = CurrentSortOrder.ToXmlString()
    End If
    ViewState("Page_Index") = Me.PageIndex
    ViewState("Page_Size") = Me.PageSize
    
    ViewState("DeletedRecordIds") = Me.DeletedRecordIds
    
    Return MyBase.SaveViewState()
    End Function

    ' Generate the event handling functions for filter and search events.
    
    ' event handler for ImageButton
    
  
    Public Overridable Sub Pagination2_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
        Try
      ' Only state changes here; Control_PreRender reloads because DataChanged is set.
      Me.PageIndex = 0
      
    Me.DataChanged = True
    

            
        Catch ex As Exception
      ' Setting ErrorOnPage makes Control_PreRender skip its reload for this request.
      Me.Page.ErrorOnPage = True
          
      ' Report the error message to the end user
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        ' Perform any logic that needs to execute no matter what happens in try or catch block above.
    
    End Try
    End Sub
    ' event handler for ImageButton
    
  
    Public Overridable Sub Pagination2_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
        Try
      ' The actual last page is worked out later in LoadData from the record count.
      Me.DisplayLastPage = True
      
    Me.DataChanged = True
    

            
        Catch ex As Exception
      Me.Page.ErrorOnPage = True
          
      ' Report the error message to the end user
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        ' Perform any logic that needs to execute no matter what happens in try or catch block above.
    
    End Try
    End Sub
    ' event handler for ImageButton
    
  
    Public Overridable Sub Pagination2_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
        Try
      ' There is no upper bound check here. A page past the end loads no records, and LoadData
      ' then retries on the last page.
      Me.PageIndex = Me.PageIndex + 1
      
    Me.DataChanged = True
    

            
        Catch ex As Exception
      Me.Page.ErrorOnPage = True
          
      ' Report the error message to the end user
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        ' Perform any logic that needs to execute no matter what happens in try or catch block above.
    
    End Try
    End Sub
    ' event handler for Button with Layout
    
  
    Public Overridable Sub Pagination2_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            
        Try
      Me.DataChanged = True
    ' The pager's current-page box is 1-based, so typing 3 sets PageIndex 2. Text that is not
    ' numeric makes Integer.Parse throw, which shows the alert below and sets ErrorOnPage.
    Me.PageSize = Me.Pagination2.GetCurrentPageSize()
    Me.PageIndex = Integer.Parse(Me.Pagination2.CurrentPage.Text) - 1
    

            
        Catch ex As Exception
      Me.Page.ErrorOnPage = True
          
      ' Report the error message to the end user
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        ' Perform any logic that needs to execute no matter what happens in try or catch block above.
    
    End Try
    End Sub
    ' event handler for ImageButton
    
  
    Public Overridable Sub Pagination2_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
        Try
      ' DataChanged is set only when the index actually moves, so clicking Previous on the first
      ' page causes no reload.
      If Me.PageIndex > 0 Then
      Me.PageIndex = Me.PageIndex - 1
      Me.DataChanged = True
      End If
    

            
        Catch ex As Exception
      Me.Page.ErrorOnPage = True
          
      ' Report the error message to the end user
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        ' Perform any logic that needs to execute no matter what happens in try or catch block above.
    
    End Try
    End Sub

    
    ''' <summary>
    ''' Counted lazily with the table's static GetRecordCount and the current filters. The setter
    ''' also derives TotalPages when PageSize is positive; for example, 23 records at 10 per page
    ''' gives 3.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If _TotalRecords < 0 Then
                _TotalRecords = EmploymentHistoryTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            If _TotalPages < 0 Then
                ' May trigger the record count through TotalRecords; the result is stored through
                ' the setter so it is not computed again.
                Me.TotalPages = CInt(Math.Ceiling(CType(Me.TotalRecords, Double) / Me.PageSize))
            End If
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

    Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return _CurrentSortOrder
        End Get
        Set(ByVal Value As OrderBy)
            _CurrentSortOrder = Value
        End Set
    End Property


      
      ''' <summary>
      ''' A typed view over the base _DataSource field. Because it is declared Shadows, code holding
      ''' a base-class reference sees the base property instead.
      ''' </summary>
      Public Shadows Property DataSource() As EmploymentHistoryRecord()
          Get
              Return CType(Me._DataSource, EmploymentHistoryRecord())
          End Get
          Set(ByVal value() As EmploymentHistoryRecord)
              Me._DataSource = value
          End Set
      End Property


  
    #Region "Helper Properties"
    
    ''' <summary>
    ''' Found by a recursive search on every access rather than cached, and Nothing if no control
    ''' with that id exists.
    ''' </summary>
    Public ReadOnly Property Pagination2() As IPaginationModern
        Get
                  return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination2"), IPaginationModern)
        End Get
    End Property

    #End Region

  
    ''' <summary>
    ''' URL expressions are evaluated by the page with this table control as the context.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' Only URLs carrying parameters meant for this control are processed. A URL containing "{"
    ''' needs a selected row, and because GetSelectedRecordControl returns Nothing in this class,
    ''' such a URL raises the localized no-record-selected error.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
              If (needToProcess) Then
                    Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
                    If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                        ' Localization.
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    End If
                    Dim rec As EmploymentHistoryRecord = Nothing
                    If recCtl IsNot Nothing Then
                        rec = recCtl.GetRecord()
                    End If
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
              End If
              Return url
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean ) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
              If (needToProcess) Then
                    Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
                    If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                        ' Localization.
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    End If
                    Dim rec As EmploymentHistoryRecord = Nothing
                    If recCtl IsNot Nothing Then
                        rec = recCtl.GetRecord()
                    End If
                    ' When includeSession is False, the five-argument overload is called with
                    ' False; otherwise the four-argument overload is used.
                    If includeSession Then
                        Return EvaluateExpressions(url, arg, rec, bEncrypt)
                    Else
                        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                    End If
              End If
              Return url
    End Function
    
    
    ''' <summary>
    ''' Returns Nothing in this class; a subclass override decides which row counts as selected.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControl() As EmploymentHistoryTableControlRow
        
            Return Nothing
          
    End Function

  
    ''' <summary>
    ''' Returns an empty array here, so DeleteSelectedRecords raises its no-selection error unless
    ''' this is overridden.
    ''' </summary>
    Public Overridable Function GetSelectedRecordControls() As EmploymentHistoryTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList()
          
            Return DirectCast(selectedList.ToArray(GetType(EmploymentHistoryTableControlRow)), EmploymentHistoryTableControlRow())
          
    End Function

    
    ''' <summary>
    ''' With deferDeletion, saved rows are marked in DeletedRecordIds and every selected row is
    ''' hidden until SaveData runs. Without it, each row is deleted at once and the table is flagged
    ''' for a fresh reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        
        Dim recCtl As EmploymentHistoryTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                        
                    Me.AddToDeletedRecordIds(recCtl)
                        
                End If
                ' Hidden new rows are later dropped by AddNewRecords, which collects only visible
                ' rows.
                recCtl.Visible = False
                
            Else
                
                recCtl.Delete()
                
                ' Refresh the data source after delete
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
        ' Matches every descendant with that id, and the typed For Each casts each match to the
        ' row type.
        Dim recCtls() As Control = MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
        Dim recList As List(Of EmploymentHistoryTableControlRow) = New List(Of EmploymentHistoryTableControlRow)()
        For Each recCtl As EmploymentHistoryTableControlRow In recCtls
            recList.Add(recCtl)
        Next
        Return recList.ToArray()
    End Function

    
    ''' <summary>
    ''' Casts the hosting page to BaseApplicationPage; DirectCast throws if the control sits on a
    ''' page of another type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


#End Region

  
End Class

#End Region

  
End Namespace
