' Shows a paged list of employment-history records belonging to the application record found
' elsewhere on the page, and lets the user add, edit and delete rows. Init restores the sort
' order, page size and page index from session, and LoadViewState overwrites them on postback. The
' pagination handlers only change PageIndex or DisplayLastPage and set DataChanged; PreRender then
' runs LoadData and DataBind inside a transaction. LoadData filters on the application's ID,
' fetches one page and puts new rows in front of it. DataBind hands each record, with its saved UI
' values, to a repeater row. Deferred deletions are kept as a bracketed ID list in view state and
' carried out by SaveData.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Text.RegularExpressions
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Applications_Mobile

''' <summary>
''' Uses the inherited PageIndex, PageSize, DataChanged, ResetData, UIData and AddNewRecord members.
''' Row controls are not held in a field; they are found each time by the control ID
''' EmploymentHistoryTableControlRow.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' AddressOf binds to the EvaluateFormula overload whose parameters match the delegate
        ''' type. Because the target is an Overridable method on Me, calls through this delegate
        ''' reach a subclass override.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        
#Region "Protected Members"

        
#End Region

#Region "Properties"

        ''' <summary>
        ''' Holds a comma-separated list of "[id]" tokens for rows marked for deferred deletion.
        ''' AddToDeletedRecordIds builds it, InDeletedRecordIds tests it, view state carries it
        ''' between requests, and SaveData clears it after deleting.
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
        ''' -1 means "not counted yet". The TotalRecords getter fills it lazily, and LoadData sets
        ''' it to 0 when the where clause says no query can run.
        ''' </summary>
        Protected _TotalRecords As Int32 = -1

        ''' <summary>
        ''' -1 means "unknown". BindPaginationControls treats that as "more pages may exist" and
        ''' enables Next and Last. 0 disables them.
        ''' </summary>
        Protected _TotalPages As Int32 = -1
        
        ''' <summary>
        ''' Set by the Last page button, or by LoadData when the requested page comes back empty.
        ''' While it is true, LoadData derives PageIndex from the record count instead of keeping
        ''' the stored index.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
        
        Private _CurrentSortOrder As OrderBy = Nothing
       
#End Region

#Region "Default Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Event Handlers"

        '        
        ' The Init event step handler.
        ' 
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.
          
            If Me.InSession(Me, "Order_By") Then
                ' The sort order is stored in session as XML. SaveControlsToSession only writes it
                ' when it is a GeoOrderBy, so in other cases this key is usually absent and the
                ' default below is used.
                CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                ' The same default OrderBy is built by ResetControl and LoadViewState, so all
                ' three paths start from an identical empty sort.
                CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Session stores these as strings, and CInt converts them. With no saved values, the
            ' table shows 20 rows starting at page index 0. On postback, LoadViewState later
            ' replaces both values with the view-state copies.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    
        End Sub

        ' 
        ' The Load event step handler. 
        ' 
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Puts the page's app-relative path into session. The four-argument CreateWhereClause
            ' overload reads it back from there.
            Me.SaveControlsToSession_Ajax()

            ' Setup the pagination events.
            AddHandler Pagination1.FirstPage.Click, AddressOf Pagination1_FirstPage_Click
            ' These handlers, with FirstPage's just above, are attached on every Load because
            ' dynamically added handlers are not kept across requests. ASP.NET raises postback
            ' click events after Load, so they are in place in time.
            AddHandler Pagination1.LastPage.Click, AddressOf Pagination1_LastPage_Click
            AddHandler Pagination1.NextPage.Click, AddressOf Pagination1_NextPage_Click
            AddHandler Pagination1.PageSizeButton.Click, AddressOf Pagination1_PageSizeButton_Click
            AddHandler Pagination1.PreviousPage.Click, AddressOf Pagination1_PreviousPage_Click
                        
            Dim ctrlVal As String = ""
            Dim Value As String = ""
  
        End Sub

#End Region
  
#Region "Helper Functions"

        ''' <summary>
        ''' Order of work: where clause, then sort, then page index and size fix-ups, then fetch,
        ''' then the empty-page fallback, then AddNewRecords. PreRender and DataBind rely on
        ''' DataSource being set when this returns normally.
        ''' </summary>
        Public Overridable Sub LoadData()
            Try
                ' Since this is a row in the table, the data for this row is loaded by the
                ' management code in the parent table.  This allows for the efficient loading of many
                ' rows.
                '
                ' This method is also used to load the data when ajax calls this control directly.

                Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()

                ' CreateWhereClause sets RunQuery to False when no saved application record is
                ' found. In that case no employment rows are fetched.
                Dim whereCondition As WhereClause = Me.CreateWhereClause()

                ' If the where clause is false then it is impossible for the user to obtain any records and so we set the
                ' data source to an empty array and return.
                If whereCondition IsNot Nothing AndAlso whereCondition.RunQuery = False Then
                    ' An empty typed array keeps DataSource non-null, so AddNewRecords and
                    ' DataBind still run. Unsaved new rows and requested blank rows therefore
                    ' still show for an application that has not been saved yet.
                    Dim valList_inner As New ArrayList(0)
                    Me.DataSource = DirectCast(valList_inner.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())

                    Me.AddNewRecords()
                    ' Zero totals make BindPaginationControls disable Next and Last, and show page
                    ' "0" when no created records are bound.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                Dim sortOrder As OrderBy = Me.CreateOrderBy()
                ' GetPageSize is an empty hook here. A subclass can adjust PageSize at this point,
                ' before it is used below.
                Me.GetPageSize()

                If Me.DisplayLastPage Then
                    ' Counts records only when the total isn't cached. Example: 45 records with
                    ' PageSize 20 gives Ceiling(2.25) = 3 pages, so PageIndex becomes 2. With 0
                    ' records the result is -1, which the check below turns into 0.
                    Dim cnt As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                    Dim pageCount As Integer = CInt(Math.Ceiling(CDbl(cnt) / CDbl(Me.PageSize)))
                    Me.PageIndex = pageCount - 1
                End If

                ' A negative index can come from an empty count on the last-page path, or from a
                ' typed page number below 1.
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If

                ' Keeps the fetch from asking for zero or negative rows per page.
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' Call the "GetRecords" function to load the data.

                If AddNewRecord > 0 Then
                    ' When blank rows are being added, the table does not re-query. It rebuilds
                    ' the current page from the row controls already on the page. Each saved row
                    ' re-reads its record and takes in the typed values, and its preserved UI
                    ' state is appended to UIData in the same order. This way, edits survive when
                    ' blanks are put in front.
                    Dim outOfRangeValList As New ArrayList
                    Dim row As EmploymentHistoryTableControlRow
                    For Each row In Me.GetRecordControls()
               
                        If Not row.IsNewRecord Then
                            row.DataSource = row.GetRecord()
                            row.GetUIData()
                            outOfRangeValList.Add(row.DataSource)
                            UIData.Add(row.PreservedUIData())
                        End If
                    Next row
                    ' New rows were skipped in the loop above. AddNewRecords puts them back in
                    ' front of these records.
                    Me.DataSource = DirectCast(outOfRangeValList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                Else
                    'get the records
                    Me.DataSource = Me.GetRecords(joinFilter, whereCondition, sortOrder, Me.PageIndex, Me.PageSize)
                End If

                ' If the requested page holds no created records and this is not already the
                ' last-page pass, the method switches to the last page and reloads once. Example:
                ' on page index 2 with 20 rows per page, the count drops to 40. Index 2 comes back
                ' empty, so the second pass moves to index 1. DisplayLastPage stays true
                ' afterwards, which stops further recursion even when the table is empty.
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(DataSource).Length = 0 AndAlso Not DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Exit Sub
                End If

                ' Runs on the normal path. The empty-query path above already called it before
                ' returning.
                Me.AddNewRecords()
            Catch ex As Exception
                ' The new exception carries the outer message with the inner message appended.
                ' Only the inner exception is attached to it, not the caught exception itself.
                Dim message As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    message = message & " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(message, ex.InnerException)
            End Try

        End Sub 'LoadData

        ' Get the table and the join.
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()

            ' Setup the default Selected Columns
            Dim selectColumns As New ColumnList()

            ' Nothing is added to selectColumns, so the first branch runs and the static table
            ' query does the work. That query takes the page from the control's own PageIndex and
            ' PageSize, which are the same values LoadData passes in.
            If selectColumns.Count = 0 Then
                Return BaseEmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                Dim row As EmploymentHistoryTable = New EmploymentHistoryTable()
                row.SelectedColumns.Clear()
                row.SelectedColumns.AddRange(selectColumns)

                ' With a custom column list, foreign-key columns in the sort are not expanded
                ' before the list query runs.
                orderBy.ExpandForeignKeyColums = False

                Dim columnList As ArrayList = row.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

                Return DirectCast(columnList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
            End If

        End Function

        ' Get the total number of records to be returned.
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

            ' Setup the default Selected Columns
            Dim selectColumns As ColumnList = New ColumnList()

            ' Same shape as GetRecords. The empty column list sends the count to the static table
            ' method.
            If selectColumns.Count = 0 Then
                Return BaseEmploymentHistoryTable.GetRecordCount(join, where)
            Else
                Dim row As EmploymentHistoryTable = New EmploymentHistoryTable()
                row.SelectedColumns.Clear()
                row.SelectedColumns.AddRange(selectColumns)

                Return CInt(row.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
            End If

        End Function

        ''' <summary>
        ''' MyBase.DataBind runs first. The session copies of sort, page and deletion state are then
        ''' removed, so on later requests Init falls back to defaults and view state supplies the
        ''' live values.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' DataSource is Nothing until LoadData has run. Binding is then skipped entirely,
                ' including the pagination controls.
                Exit Sub
            End If

            ' Pagination is bound from PageIndex and the totals before the rows, so it reflects
            ' the page LoadData just fetched.
            Me.BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If
        
            ' The repeater creates one item per record. The loop below relies on item order
            ' matching DataSource order, one to one.
            rep.DataSource = Me.DataSource
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
                   
                ' Uses the running index into the same array the repeater was bound to. Item n
                ' therefore gets record n, including new records placed first by AddNewRecords.
                recControl.DataSource = Me.DataSource(index)
                ' Set the PreviousUIData. At every postback, the row.DataSource is set from the viewstate of the
                ' previous request and not from the database. This is to preserve the previous state of the row.
                ' However, the row.UIData (properties of the controls such as label text, textbox text etc) is being 
                ' stored in the viewstate variable in the UIData collection and is initialized with the value retrieved from
                ' the database. The UIData in the viewstate variable in the UIData collection is passed to the row through 
                ' these properties and set in the DataBind() method.
                If Me.UIData.Count > index Then
                    ' UIData is indexed in step with DataSource. AddNewRecords inserts entries at
                    ' the front for exactly the records it puts in front, and rows beyond UIData's
                    ' count get no previous UI values.
                    recControl.PreviousUIData = CType(Me.UIData(index), Hashtable)
                End If
                recControl.DataBind()

                ' Rows marked for deferred deletion are still bound but hidden. The mark survives
                ' rebinding until SaveData deletes them or the list is cleared.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)

                index += 1
            Next repItem

            ' Empty hook, called only after every row is bound, so a subclass can compute totals
            ' or formulas from bound rows.
            Me.SetFormulaControls()
            
        End Sub

        Public Overridable Sub SetFormulaControls()
                  
        End Sub

        ''' <summary>
        ''' Registers the client side script that fires when a user clicks on a row
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub
  
        ''' <summary>
        ''' Evaluates the formula.
        ''' </summary>
        ''' <param name="formula">The formula definition</param>
        ''' <param name="dataSourceForEvaluate">The data source used for evaluate</param>
        ''' <param name="format">The format string</param>
        ''' <param name="variables">Dictionary collection containing any variables used in formula.</param>
        ''' <param name="includeDS">If true qualify evaluate with table name of dataSourceForEvaluate variable</param>
        ''' <returns>The result from the evaluated formula</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, _
                                                ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, _
                                                ByVal e As FormulaEvaluator) As String
            'Create new evaluator if necessary
            If e Is Nothing Then
                ' When the caller passes no evaluator, a new one is made for this call alone.
                e = New FormulaEvaluator()
            End If

            'Clear out the previous variables
            e.Variables.Clear()

            'Add the variables to the FE's variable collection
            If Not variables Is Nothing Then
                ' Variables were cleared just above, so a reused evaluator does not carry values
                ' from a previous call. Dictionary keys are unique, so Add here meets no
                ' duplicates from this source.
                Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

            'Determine which data source to use for the formula.
            'For a RecordControl one can use the primary record as the base data source
            e.DataSource = dataSourceForEvaluate

            ' The evaluator receives this table as the calling control, together with the record
            ' set as its data source.
            e.CallingControl = Me

            'Evaluate the formula.
            Dim result As Object = e.Evaluate(formula)

            'Return the value
            If result Is Nothing Then
                ' A Nothing result becomes an empty string rather than an error.
                Return ""
            Else
                If Not String.IsNullOrEmpty(format) Then
                    ' The format string is applied only when the formula does not call Format(
                    ' itself, so output is not formatted twice. Example: "Salary * 2" with a
                    ' format goes through BaseFormulaUtilsGEN.Format, while "Format(Salary, ...)"
                    ' returns the result's ToString. An empty formula still gets the format.
                    If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                        Return BaseFormulaUtilsGEN.Format(result, format)
                    End If
                End If
                Return result.ToString()
            End If
        End Function

        ''' <summary>
        ''' The shorter overloads fill in defaults and forward to the six-argument version. The
        ''' defaults are no format, no variables, includeDS True and a fresh evaluator, except where
        ''' a caller supplies one.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, _
                                                   ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, _
                                                   ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
                                                  ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' No record is passed here, so the formula is evaluated with a Nothing data source.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub ResetControl()
                   
            ' Reset is called on the existing object before it is replaced. CurrentSortOrder must
            ' therefore already be set, as Init and LoadViewState do.
            CurrentSortOrder.Reset()

            If Me.InSession(Me, "Order_By") Then
                CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                CurrentSortOrder = New OrderBy(True, False)
            End If
            ' Returning to the first page keeps a changed sort from landing on a page index that
            ' no longer makes sense.
            PageIndex = 0
        End Sub
        
        ''' <summary>
        ''' Moves back to the first page but keeps the sort. The reload happens only if something
        ''' else sets DataChanged or ResetData.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            PageIndex = 0
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' set the current page number
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
                ' Shows a 1-based page number, so index 0 displays "1". It shows "0" when the
                ' bound data holds no created records.
                Pagination1.CurrentPage.Text = (PageIndex + 1).ToString()
            Else
                Pagination1.CurrentPage.Text = "0"
            End If
    
            ' set the first page button  
            Pagination1.FirstPage.Enabled = Not (PageIndex = 0) 
            ' The field is read, not the TotalPages property, so no count query runs here. Unless
            ' TotalRecords or TotalPages has been read or set, _TotalPages is still -1, leaving
            ' Last and Next enabled. A Next past the end is then handled by LoadData's empty-page
            ' fallback.
            If (_TotalPages < 0) Then
                Pagination1.LastPage.Enabled = True
            Else
                If (_TotalPages = 0) Then
                    Pagination1.LastPage.Enabled = False
                Else
                    ' When totals are known, Last and Next are disabled on the final page.
                    ' Example: 3 pages with PageIndex 2 disables both.
                    Pagination1.LastPage.Enabled = Not (PageIndex = (TotalPages - 1))
                End If
            End If
            If (_TotalPages < 0) Then
                Pagination1.NextPage.Enabled = True
            Else
                If (_TotalPages = 0) Then
                    Pagination1.NextPage.Enabled = False
                Else
                    Pagination1.NextPage.Enabled = Not (PageIndex = (TotalPages - 1))
                End If
            End If
            Pagination1.PreviousPage.Enabled = Not (PageIndex = 0)

        End Sub

        ''' <summary>
        ''' Rows marked for deferred deletion are deleted. Other visible rows are saved, and hidden
        ''' rows that are not in the list are skipped.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' delete each row that is marked for deletion.
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In Me.GetRecordControls()
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                Else
                    If recCtl.Visible Then recCtl.SaveData()
                End If
            Next recCtl

            ' DataChanged makes PreRender reload from the database. ResetData makes AddNewRecords
            ' skip rebuilding new rows from the controls, so saved rows are not added twice.
            Me.DataChanged = True
            Me.ResetData = True

            ' The saved rows are no longer new.
            For Each recCtl In Me.GetRecordControls()
                ' Every row is marked as no longer new, so later logic stops treating just-saved
                ' rows as unsaved.
                recCtl.IsNewRecord = False
            Next recCtl

            ' The deletions have just been carried out, so the list is emptied. This also un-hides
            ' no rows, since DataBind hides only listed IDs.
            Me.DeletedRecordIds = Nothing
        End Sub


        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
      
            ' No joins are used. An empty compound filter is returned for GetRecords and the
            ' count.
            Dim join As New CompoundFilter()

            Return join

        End Function


        Public Overridable Function CreateOrderBy() As OrderBy

            ' Returns the live sort object, not a copy. Changes made by callers affect the stored
            ' sort.
            Return Me.CurrentSortOrder

        End Function


        Public Overridable Function CreateWhereClause() As WhereClause

            ' Clears any inner filter on the shared table instance before a new clause is built.
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.
          
            Dim joinTableFilterApplied As Boolean = False
            Dim searchClauseApplied As Boolean = False
            Dim filterClauseApplied As Boolean = False
            Dim selectedRecordKeyValue As KeyValue = New KeyValue
          
                    
            ' Searches the whole page, not just this control's subtree, for the application record
            ' control.
            Dim _ApplicationsRecordControl As ApplicationsRecordControl = DirectCast(MiscUtils.FindControlRecursively(Me.Page, "ApplicationsRecordControl"), ApplicationsRecordControl)

            ' Employment rows are filtered by ApplicantID only when that control exists and its
            ' record is created and has an ID0. Otherwise RunQuery is False and LoadData shows no
            ' stored rows. For example, this happens for an application that has not been saved
            ' yet.
            If Not IsNothing(_ApplicationsRecordControl) AndAlso Not IsNothing(_ApplicationsRecordControl.GetRecord) AndAlso _ApplicationsRecordControl.GetRecord.IsCreated AndAlso Not IsNothing(CType(_ApplicationsRecordControl.GetRecord, ApplicationsRecord).ID0) Then
                wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, CType(_ApplicationsRecordControl.GetRecord, ApplicationsRecord).ID0.ToString)
                ' The same applicant key is recorded so it can be written to session below.
                selectedRecordKeyValue.AddElement(EmploymentHistoryTable.ApplicantID.InternalName, CType(_ApplicationsRecordControl.GetRecord, ApplicationsRecord).ID0.ToString)
            Else
                wc.RunQuery = False
                Return wc
            End If

            ' Saved as key XML for the four-argument overload to read back. On the early-return
            ' path above, the previous session value is left unchanged.
            System.Web.HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause") = selectedRecordKeyValue.ToXmlString 'Persist for other tables

            Return wc

        End Function

        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Read from the session value that SaveControlsToSession_Ajax writes during Load.
            Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.
          
            Dim joinTableFilterApplied As Boolean = False
            Dim searchClauseApplied As Boolean = False
            Dim filterClauseApplied As Boolean = False
          
            ' Rebuilds the ApplicantID filter from the key XML written by the parameterless
            ' overload, without touching page controls. If the value is missing, not key XML or
            ' lacks that column, no ApplicantID condition is added.
            Dim selectedRecordKeyValue As String = DirectCast(HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause"), String)
            If Not selectedRecordKeyValue Is Nothing AndAlso KeyValue.IsXmlKey(selectedRecordKeyValue) Then
                Dim keys As KeyValue = KeyValue.XmlToKey(selectedRecordKeyValue)
                If Not IsNothing(keys) AndAlso keys.ContainsColumn(EmploymentHistoryTable.ApplicantID) Then
                    wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, keys.GetColumnValue(EmploymentHistoryTable.ApplicantID).ToString)
                End If
            End If

            Return wc

        End Function
        
      
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                 ByVal AutoTypeAheadDisplayFoundText As String, _
                 ByVal autoTypeAheadSearch As String, _
                    ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' Same as the full overload with stripHTML False, so positions are computed on the raw
            ' text.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
    
        ''' <summary>
        ''' Builds one display snippet of resultItem around prefixText, within about columnLength
        ''' characters. It adds the snippet to resultList only if it is non-empty and not already
        ''' present. Returns True only when an entry was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                       ByVal AutoTypeAheadDisplayFoundText As String, _
                       ByVal autoTypeAheadSearch As String, _
                          ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            If stripHTML Then
                ' Both strings are stripped of HTML, so every position below refers to the same
                ' plain text.
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Case-insensitive search using the current culture. The result is 0 when the item
            ' starts with the prefix and -1 when the prefix is absent.
            Dim foundPos As Int32 = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim foundPos2 As Int32
            Dim textToAdd As String = ""

            Dim foundTextAtWordStartingWithSearch As Boolean = False
            Dim addedNewEntry As Boolean = False


       
            'First check if there are any words in the resultitem that START with the search string
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not foundPos = 0 Then
                ' AutoTypeAheadWordSeparators and the escaped prefixText are joined into a regex
                ' pattern. Separators must be given as regex text; the prefix is matched as
                ' literal text.
                Dim regexp As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' Example, with separators "\s" and prefix "ann": "Mary Ann Lee" gives 5 from
                ' IndexOf, but "\sann" matches at 4, so foundPos becomes 4, the space before the
                ' word.
                If regexp.IsMatch(resultItem) Then
                    foundPos = regexp.Match(resultItem).Index
                    foundTextAtWordStartingWithSearch = True
                End If

                ' When the position does not start on a space, for example because the separator
                ' is a comma, "\S*" pulls the position back to the start of the non-space run that
                ' leads into separator plus prefix.
                If foundPos >= 0 AndAlso Not (resultItem.Chars(foundPos) = " ") Then
                    Dim reg As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If reg.IsMatch(resultItem) Then
                        foundPos = reg.Match(resultItem).Index
                        foundTextAtWordStartingWithSearch = True
                    End If

                End If
            End If

            ' Snippets are built only when the item starts with the prefix, a word-start match was
            ' found, or the mode is anywhere in string.
            If foundPos = 0 Or foundTextAtWordStartingWithSearch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                    Dim regText As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regText.IsMatch(resultItem) Then
                        ' In anywhere mode the start moves back to the beginning of the word
                        ' containing the match. For example, "ware" in "Software" starts the
                        ' snippet at "Software".
                        foundPos = regText.Match(resultItem).Index
                        foundTextAtWordStartingWithSearch = True
                    End If

                    ' Example: in "Senior Software Engineer" with foundPos 7 and columnLength 30,
                    ' the 17 remaining characters fit, giving "Software Engineer". A longer tail
                    ' is cut at whole words going forward.
                    If Len(resultItem) - foundPos <= columnLength Then
                        If foundPos = 0 Then
                            textToAdd = resultItem
                        Else
                            textToAdd = resultItem.Substring(foundPos)
                        End If
                    Else
                        textToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, foundPos, foundPos + columnLength, StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                    ' Integer division is not used. The Double result is rounded by CType, so 25
                    ' gives 12 (12.5 rounds to even) and 15 gives 8.
                    Dim halfColumnLength As Integer = CType(columnLength / 2, Int32)
                    If (Len(resultItem) <= columnLength) Then
                        textToAdd = resultItem
                    Else
                        ' Chooses one of three windows. A match near the end takes the last
                        ' columnLength characters, cut backward. A match within half a column of
                        ' the start takes the first columnLength. Otherwise the window is centred
                        ' on the match. Example: length 60, columnLength 20, foundPos 30, prefix
                        ' length 3 gives a window from 20 to 40.
                        If foundPos + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundPos < halfColumnLength Then
                            textToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        ElseIf foundPos <= halfColumnLength Then
                            textToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            textToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, foundPos - halfColumnLength, foundPos - halfColumnLength + columnLength, StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim regText As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' Moves the end to the first whitespace after the matched text, or to the
                    ' item's end. Up to columnLength characters ending there are kept.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundPos, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' Example: "Senior Software Engineer" with prefix "soft" and foundPos 7 gives
                    ' endOfMatch = max(11, 8) = 11. The next whitespace is at 15, which is within
                    ' 30, so the snippet is "Senior Software".
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundPos + 1) Else endOfMatch = foundPos + 1
                    If regText.IsMatch(resultItem, endOfMatch) Then
                        foundPos = regText.Match(resultItem, endOfMatch).Index
                    Else
                        foundPos = resultItem.Length
                    End If
                    ' Keeps the end inside the string before it is used as a Substring length.
                    If foundPos > Len(resultItem) Then
                        foundPos = Len(resultItem)

                    End If
                    If foundPos <= columnLength Then
                        textToAdd = resultItem.Substring(0, foundPos)
                    Else
                        textToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, foundPos - columnLength, foundPos, StringUtils.Direction.Backward)
                    End If

                End If

                ' Cutting at whole words can drop the prefix from the window. In that case no
                ' entry is added.
                foundPos2 = textToAdd.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                If foundPos2 < 0 Then Return False

                ' check for new lines after the matched text. Remove any new lines and everything after
                Dim lineEnd As Int32 = -1
                ' Searches forward from the match for the first line break, and keeps only the
                ' text before it.
                Dim lineEndRegexp As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                If lineEndRegexp.IsMatch(textToAdd, foundPos2) Then
                    lineEnd = lineEndRegexp.Match(textToAdd, foundPos2).Index
                End If
                If lineEnd > -1 Then
                    textToAdd = textToAdd.Substring(0, lineEnd)
                End If

                'Now check for new lines before the matched text. Remove everything before and including new line
                Dim firstNewLine As Int32 = -1
                ' RightToLeft from the match finds the nearest line break before it. Text up to
                ' and including that break is dropped, using the match's own Length so a CRLF pair
                ' goes as a whole.
                Dim newLineRegexp As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                If newLineRegexp.IsMatch(textToAdd, foundPos2) Then
                    firstNewLine = newLineRegexp.Match(textToAdd, foundPos2).Index
                End If

                If (firstNewLine > -1) Then
                    textToAdd = textToAdd.Substring(firstNewLine + newLineRegexp.Match(textToAdd, foundPos2).Length)
                End If

                ' ArrayList.Contains uses string equality, so entries differing only in case are
                ' both kept.
                If Not String.IsNullOrEmpty(textToAdd) AndAlso Not resultList.Contains(textToAdd) Then
                    resultList.Add(textToAdd)
                    addedNewEntry = True
                End If

            End If
            Return addedNewEntry

        End Function
        
        ''' <summary>
        ''' Empty hook that LoadData calls before using PageSize.
        ''' </summary>
        Protected Overridable Sub GetPageSize()
            ' Nothing to do here
        End Sub
        
        ''' <summary>
        ''' Builds the rows that appear before the fetched records. In-progress new rows come first,
        ''' rebuilt from their text boxes unless ResetData is set, and requested blank rows go in
        ''' front of those. DataSource and UIData are kept aligned.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then

                Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                ' With no repeater, the method returns here, so no requested blank rows are added
                ' and AddNewRecord is not reset.
                If rep Is Nothing Then
                    Return
                End If
                Dim repItem As System.Web.UI.WebControls.RepeaterItem
                For Each repItem In rep.Items
                    Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)

                    ' Hidden new rows, such as those removed with deferred deletion, are dropped
                    ' here rather than rebuilt.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()

                        ' Only non-empty text boxes are parsed into the record. Empty fields are
                        ' left unset on the new record.
                        If recControl.DateStarted.Text <> "" Then
                            rec.Parse(recControl.DateStarted.Text, EmploymentHistoryTable.DateStarted)
                        End If
                        If recControl.EmployerLocation.Text <> "" Then
                            rec.Parse(recControl.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
                        End If
                        If recControl.EmployerName.Text <> "" Then
                            rec.Parse(recControl.EmployerName.Text, EmploymentHistoryTable.EmployerName)
                        End If
                        ' The row's UI state is added at the same position as its record, keeping
                        ' UIData parallel to DataSource.
                        newUIDataList.Add(recControl.PreservedUIData())

                        newRecordList.Add(rec)
                    End If
                Next repItem
            End If

            Dim index As Integer = 0
            ' Runs zero times when AddNewRecord is 0 or less. Each blank goes in at index 0, so
            ' with one in-progress row and AddNewRecord 2 the order is blank, blank, in-progress,
            ' then fetched records.
            For index = 1 To Me.AddNewRecord
                ' Add as many new rows as specified by Me.AddNewRecord.
                newRecordList.Insert(0, New EmploymentHistoryRecord())
                ' Add an empty hashtable to the UIData collection to take care of the rows added by the AddNewRecord property.
                newUIDataList.Insert(0, New Hashtable())
            Next index

            ' Reset the number of new rows to add to 0 since we've already added the rows.
            Me.AddNewRecord = 0

            ' Copies the current DataSource, so it relies on LoadData having set DataSource before
            ' this call.
            If newRecordList.Count > 0 Then
                ' An array list of existing out of range values
                Dim outOfRangeValList As New ArrayList(Me.DataSource)
                ' Insert the new records at the beginning
                outOfRangeValList.InsertRange(0, newRecordList)
                ' Bind to the existing ArrayList + the new rows, rather than just the
                ' new rows
                Me.DataSource = DirectCast(outOfRangeValList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
            End If

            ' Save the UIData
            If newUIDataList.Count > 0 Then
                ' The new rows' UI entries go in front, matching the records put in front of
                ' DataSource, so DataBind's index lookup pairs them correctly.
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        
        Public Sub AddToDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow)
            ' New rows have no stored record to delete, so they are not listed. Hiding them is
            ' enough.
            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds += ","
            End If

            ' Example: marking IDs 5 then 9 gives "[5],[9]". Marking the same row twice adds a
            ' duplicate token, which the IndexOf test below treats the same way.
            Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If

            ' The brackets make the test exact per ID. "[1]" is not found inside "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

#End Region

#Region "Control Event Handlers"
        
        ' 
        ' The Pre-Render event step handler.
        ' 
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    
            Try
                ' The reload reads the database inside a transaction. The Finally block ends it
                ' whether LoadData succeeds or fails.
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' Reloads only when the page has no error and something asked for it. That can be
                ' a page refresh, DataChanged from pagination, delete or save, or ResetData.
                ' LoadData must come before DataBind so the rows bind to fresh data.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data again if any of the data for this naming container have changed.
                    Me.LoadData()
                    Me.DataBind()
                End If


            Catch ex As Exception
                ' Errors are shown to the user as a script alert rather than rethrown, so the page
                ' still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub


        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            
            If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                ' Only a GeoOrderBy sort is written to session. Other sort orders reach the next
                ' request through view state.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            ' The deferred-deletion list is kept in session along with paging, and
            ' ClearControlsFromSession removes the same keys.
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
      
        End Sub
        
        Protected Sub SaveControlsToSession_Ajax()
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
                       
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            
            Me.RemoveFromSession(Me, "Order_By")
            ' These are the same keys SaveControlsToSession writes. DataBind calls this, so after
            ' a bind Init finds no saved paging.
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
      
            Me.RemoveFromSession(Me, "DeletedRecordIds")
      
        End Sub

        ' 
        ' Load ViewState event handler
        '  
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
      
            Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)
      
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                ' The view-state sort overrides whatever Init read from session.
                CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
            Else
                CurrentSortOrder = New OrderBy(True, False)
            End If
        
      
            Dim pageSizeStr As String
            ' The pagination mode is read from the text of a "_Summary" text box inside the
            ' pagination control.
            Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination1")
            Dim pagination As String = ""
            If paginationControl IsNot Nothing Then
                Dim mySummary As System.Web.UI.Control = paginationControl.FindControl("_Summary")
                If mySummary IsNot Nothing Then
                    If DirectCast(mySummary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                        pagination = "Infinite Pagination"
                    End If
                    If DirectCast(mySummary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        pagination = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' In plain infinite pagination the page index is not restored from view state. Init's
            ' session or default value is kept.
            If Not pagination.Equals("Infinite Pagination") Then
                ' In mobile infinite mode, a request whose query string lacks "InfiIframe" starts
                ' again at page 0.
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso pagination.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                ' SaveViewState stores PageIndex as an integer. CType turns it back into a string
                ' here, and CInt below converts it to a number again.
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If pageIndexStr IsNot Nothing Then
                    PageIndex = CInt(pageIndexStr)
                End If
            End If
        
            pageSizeStr = CType(ViewState("Page_Size"), String)
        
            If pageSizeStr IsNot Nothing Then
                PageSize = CInt(pageSizeStr)
            End If
      
            ' Restores the deferred-deletion list, so rows marked on earlier postbacks stay hidden
            ' until SaveData.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
      
        End Sub

        ' 
        ' SaveViewState event handler
        '  
        Protected Overrides Function SaveViewState() As Object
            ' The values are written before MyBase.SaveViewState runs, so they are included in the
            ' state it returns.
            With Me

                If Me.CurrentSortOrder IsNot Nothing Then 
                    .ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString() 
                End If
                .ViewState("Page_Index") = Me.PageIndex
                .ViewState("Page_Size") = Me.PageSize
      
                .ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            End With
  
            Return MyBase.SaveViewState()
        End Function
  
        '  Generate event handler stubs 
  
        ' Generated event handler stub for PaginationPostBack
        Public Overridable Sub Pagination1_FirstPage_Click(sender as Object, args as ImageClickEventArgs)

            Try
                Me.PageIndex = 0
                      
                Me.DataChanged = True

            Catch ex As Exception
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub

        ' Generated event handler stub for PaginationPostBack
        Public Overridable Sub Pagination1_LastPage_Click(sender as Object, args as ImageClickEventArgs)

            Try
                ' The page number is not set directly. LoadData sees DisplayLastPage and computes
                ' the last index from the record count.
                Me.DisplayLastPage = True
                      
                Me.DataChanged = True

            Catch ex As Exception
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub

        ' Generated event handler stub for PaginationPostBack
        Public Overridable Sub Pagination1_NextPage_Click(sender as Object, args as ImageClickEventArgs)

            Try
                ' There is no upper bound check. A page past the end comes back empty, and
                ' LoadData then falls back to the last page.
                Me.PageIndex = Me.PageIndex + 1
                      
                Me.DataChanged = True

            Catch ex As Exception
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub

        ' Generated event handler stub for PaginationPostBack
        Public Overridable Sub Pagination1_PageSizeButton_Click(sender as Object, args as EventArgs)

            Try
                Me.DataChanged = True
                       
                ' The typed page number is 1-based, so "3" becomes index 2. Non-numeric text
                ' throws, sets ErrorOnPage and shows an alert, and ErrorOnPage stops the PreRender
                ' reload.
                Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1

            Catch ex As Exception
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub

        ' Generated event handler stub for PaginationPostBack
        Public Overridable Sub Pagination1_PreviousPage_Click(sender as Object, args as ImageClickEventArgs)

            Try
                ' At the first page nothing changes and no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                                          
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                Page.ErrorOnPage = True
    
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            
        End Sub

        
        Public Property TotalRecords() As Int32
            Get
                If Me._TotalRecords < 0 Then
                    ' Counts with the table's static method, using the join filter and where
                    ' clause this control builds, and caches the result.
                    Me._TotalRecords = EmploymentHistoryTable.GetRecordCount(DirectCast(Me.CreateCompoundJoinFilter(), BaseFilter), Me.CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Int32)
                ' Setting the total also sets the page count. For example, 45 records with
                ' PageSize 20 gives 3 pages. The PageSize check avoids dividing by zero.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Public Property TotalPages() As Int32
            Get
                ' If we haven't yet successfully evaluated the total pages, do it now.
                If Me._TotalPages < 0 Then
                    ' Reading this may trigger TotalRecords, and with it a count query, when
                    ' neither total is cached.
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
                End If
                Return Me._TotalPages
            End Get
            Set(ByVal value As Int32)
                Me._TotalPages = value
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

        Public Property CurrentSortOrder as OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(Value as OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property
       
        ''' <summary>
        ''' A typed view over the inherited _DataSource field. DirectCast throws if an array of
        ''' another type was stored there.
        ''' </summary>
        Shadows Public Property DataSource() As EmploymentHistoryRecord()
            Get
                Return DirectCast(Me._DataSource, EmploymentHistoryRecord())
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property

        Public Shadows ReadOnly Property Pagination1() As IPaginationMobile
            Get
                ' Looked up with a recursive search on every access rather than cached.
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationMobile )
            End Get
        End Property
    
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' Both overloads hand the work to the page's expression evaluator, passing this table
            ' as the control whose selected record fills the URL.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' URLs with no parameters meant for this control are returned unchanged.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
                ' A URL containing "{" needs a record value, so having no selected row is an error
                ' here. Without braces, Nothing is passed as the record.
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
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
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
       
                ' When includeSession is True, the four-argument overload is used. When it is
                ' False, the five-argument overload receives False explicitly.
                If (includeSession) Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
                End If
            End If
            Return url
        End Function

        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In Me.GetRecordControls()
      
                ' Returns the position of the first checked row, in GetRecordControls order, or -1
                ' when none is checked.
                If recControl.SelectRow2.Checked Then
                    Return counter
                End If
                counter += 1
            Next recControl
  
            Return -1
  
        End Function
    
        Public Overridable Function GetSelectedRecordControl() As EmploymentHistoryTableControlRow
            Dim selectedList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            ' When several rows are checked, only the first in control order is used.
            Return selectedList(0)
  
        End Function

        Public Overridable Function GetSelectedRecordControls() As EmploymentHistoryTableControlRow()

            ' 25 is only the initial capacity. The list grows as needed.
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow2 IsNot Nothing AndAlso recControl.SelectRow2.Checked Then
                    selectedList.Add(recControl)
                End If
            Next recControl
            Return DirectCast(selectedList.ToArray(GetType(EmploymentHistoryTableControlRow)), EmploymentHistoryTableControlRow())
  
        End Function
    
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            ' Deleting with nothing selected raises a localized error instead of doing nothing.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
          
            End If
		
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In recList
                ' With deferral, saved rows are listed for SaveData, and every selected row is
                ' hidden and unchecked. Hidden new rows then disappear, because AddNewRecords
                ' drops them. Without deferral, each row is deleted at once and the table reloads
                ' in PreRender.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False
                
                    recCtl.SelectRow2.Checked = False
                
                Else
                
                    recCtl.Delete()
          
                    ' Setting the DataChanged to True results in the page being refreshed with the
                    ' most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next recCtl
        End Sub
  
        Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
  
            ' Finds every control with this ID below the table, in the order the recursive search
            ' returns them. The loop casts each one to the row type.
            Dim recControls() As System.Web.UI.Control = MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
            Dim list As New List(Of EmploymentHistoryTableControlRow)
            Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In recControls
                list.Add(recControl)
            Next recControl
            Return list.ToArray()
      
        End Function


        Shadows Public ReadOnly Property Page() As BaseApplicationPage
            Get
                ' A typed view of the page, giving access to ErrorOnPage, IsPageRefresh,
                ' GetResourceValue and EvaluateExpressions used above.
                Return DirectCast(MyBase.Page,BaseApplicationPage)
            End Get
        End Property
#End Region

#Region "Methods"
  
   
#End Region
   
End Class ' End of Class

End Namespace
' End of namespace
