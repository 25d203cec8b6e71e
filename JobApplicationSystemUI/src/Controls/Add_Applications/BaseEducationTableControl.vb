' Drives a paged, sortable, editable grid of education records that belong to the application
' shown by an ApplicationsRecordControl on the same page. Init restores sort, page size and page
' index from session. Load wires the pager, add, delete and sort-list handlers, and these handlers
' only change state and set DataChanged, AddNewRecord or DisplayLastPage. Control_PreRender then
' runs LoadData, which builds the ApplicationID filter, fetches one page and prepends blank rows,
' followed by DataBind, which fills the repeater rows and the sort list. Deletes are deferred:
' rows are hidden and their ids queued in DeletedRecordIds until SaveData removes them and saves
' the rest. State crosses postbacks through view state and a session copy that DataBind clears.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_Applications

''' <summary>
''' Base table control whose members are Overridable, so a derived class can replace single steps.
''' Each grid row is an EducationTableControlRow found inside the repeater
''' EducationTableControlRepeater.
''' </summary>
Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Delegate bound to this control's EvaluateFormula, using the overload that matches the
        ''' delegate's signature. Callers that hold only the delegate therefore evaluate formulas
        ''' with this control set as the calling control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Page_Events"

        ''' <summary>
        ''' Runs on every request before view state is loaded. Sort order, page size and page index
        ''' are taken from session here first, and on postbacks LoadViewState later replaces them
        ''' with any values view state holds.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.
            
            If (Not Me.Page.IsPostBack) Then
                
                ' On the first request only, the last saved selection of OrderSort1 is put back
                ' into the list as an item of its own, so that it shows as selected.
                Dim searchMesg As String = ""
                
                If Me.InSession(Me.OrderSort1) Then
                  searchMesg = Me.GetFromSession(Me.OrderSort1)
                End If
    
                ' The literal prompt text and its localized form both count as no selection, so a
                ' saved prompt never becomes a list item.
                If StringUtils.InvariantEquals(searchMesg, "Search for", True) Or StringUtils.InvariantEquals(searchMesg, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    searchMesg = ""
                End If
    
                If searchMesg <> "" Then
                    Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(searchMesg, searchMesg))
                    Me.OrderSort1.SelectedValue = searchMesg
                End If
            End If
            
            ' The sort order is kept in session as XML. When it is absent, a default OrderBy is
            ' built instead.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
  
            ' Missing session values fall back to 10 rows per page and page index 0. CInt throws
            ' if a stored value is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))        
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))        
        End Sub

        

        ''' <summary>
        ''' Handlers are attached again on every load, because AddHandler wiring is not kept between
        ''' requests. Postback events fire after Load, so these handlers only set state that
        ''' Control_PreRender acts on.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Show confirmation message on Click
            Me.SaveControlsToSession_Ajax()
            ' The browser asks for confirmation first. Returning false from confirm cancels the
            ' postback, so DeleteButton_Click does not run.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")
            
            ' Setup the event handlers
    		AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
    		AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
    		AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
    		AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
    		AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
			Dim eventArgSuffix As String = ""

			eventArgSuffix = ""
			
            AddHandler Me.AddButton.Click, AddressOf AddButton_Click
    		AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
    		AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
			AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
    		AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
        End Sub

    
        ''' <summary>
        ''' Fills DataSource with one page of records plus any rows being added. Control_PreRender
        ''' calls it just before DataBind, and it calls itself once more when the requested page
        ''' comes back empty.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery is False when no saved parent application is found. The table then
                ' holds no stored rows, only rows being added, and both totals become 0, which
                ' disables the Last and Next buttons.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(EducationRecord)), EducationRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                ' Call OrderBy to determine the order that records will be retrieved from the database.
                Dim sortOrder As OrderBy = CreateOrderBy()
                
                Me.GetPageSize()
                
                Dim totalCount As Integer = -1
                ' DisplayLastPage turns the page index into the last page. With 23 matching
                ' records and PageSize 10, Math.Ceiling(2.3) gives 3 pages, so PageIndex becomes
                ' 2. The count is fetched only while _TotalRecords is still -1.
                If Me.DisplayLastPage Then
                    totalCount = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    Dim pageCount As Integer = CType(Math.Ceiling(totalCount / Me.PageSize), Integer)
                    Me.PageIndex = pageCount - 1
                End If
                ' With no records the page count is 0 and the index -1, which is clamped back to 0
                ' here. PageSize is likewise kept at 1 or more.
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
                
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
                End If

                ' While a row is being added, stored rows are not fetched again. Each existing
                ' row's current screen values are read back into its record, and its preserved UI
                ' data is queued in UIData at the same position, so unsaved edits survive the
                ' added row.
                If Me.AddNewRecord > 0 Then
                    Dim recList As New ArrayList
                    For Each rc As EducationTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            recList.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next rc
                    Me.DataSource = CType(recList.ToArray(GetType(EducationRecord)), EducationRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
                ' A page with no created record, such as after Next goes past the end or after
                ' deletes, triggers one reload of the last page. The second call has
                ' DisplayLastPage True, so the recursion stops there, and AddNewRecords runs in
                ' that call.
                If DBUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Me.DisplayLastPage = False Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                Else
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                End If
            
            Catch ex As Exception
                ' Report the error message to the end user
                Dim errMsg = ex.Message
                ' The new exception keeps the inner exception and joins both messages, for example
                ' "Timeout InnerException: Login failed". Control_PreRender then shows this full
                ' text in its alert.
                If ex.InnerException IsNot Nothing Then
                    errMsg += " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(errMsg, ex.InnerException)
            End Try
            
        
        End Sub

        ''' <summary>
        ''' Fetches one page of education records for the given join, filter and sort order.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer ) As EducationRecord()
            ' This code gets invoked when we are binding to an actual table, not a 
            ' query.
            
            ' get the selected columns and the sort order from the search expression
            Dim selectList As New BaseClasses.Data.ColumnList

            ' With an empty column list, the page is read through EducationTable.GetRecords using
            ' the control's PageIndex and PageSize. The branch below selects only the listed
            ' columns and turns off foreign-key expansion in the sort.
            If selectList.Count = 0 Then
                Return EducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
            Dim dt As EducationTable = New EducationTable()
            dt.SelectedColumns.Clear()
            dt.SelectedColumns.AddRange(selectList)
            orderBy.ExpandForeignKeyColums = false
            
            Dim list As ArrayList = dt.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            return DirectCast(list.ToArray(GetType(EducationRecord)), EducationRecord())
        End Function
        
        ''' <summary>
        ''' Counts every record that matches the join and filter, regardless of paging. LoadData
        ''' uses it to find the last page.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            ' get the selected columns and the sort order from the search expression
            Dim selectList As New BaseClasses.Data.ColumnList

            ' This code gets invoked when we are binding to an actual table, not a 
            ' query.
             If selectList.Count = 0 Then
                Return EducationTable.GetRecordCount(join, where)
            End If
            Dim dt As EducationTable = New EducationTable()
            dt.SelectedColumns.Clear()
            dt.SelectedColumns.AddRange(selectList)
            
            Return CInt(dt.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from
            ' the database record.  In order for these values to be shown to the user,
            ' the DataBind method must be called before the page is displayed.  This
            ' TableControl class implements the DataBind method with a call to LoadData.
            ' Be sure to call DataBind on the derived table control when implementing a 
            ' derived class.
            
            MyBase.DataBind()
            
            ' The Clear/ResetData property must be set before LoadData is called.
            Me.ClearControlsFromSession()
      
      
            ' DataBind depends on LoadData having run first. A Nothing DataSource leaves the pager
            ' and rows unbound.
            If (Me.DataSource Is Nothing) Then
                Return
            End If

            ' The pager is bound from PageIndex and _TotalPages before the rows are bound.
            Me.BindPaginationControls()
            
            ' Call the Set methods for each controls on the panel
            Dim EducationTableControlRow__Index As Integer = 0
            ' The repeater is bound to the same array, so repeater item n and DataSource(n) are
            ' one record, and the row index below stays in step with it.
            Dim ctl As Control = Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater")
            Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(ctl, System.Web.UI.WebControls.Repeater)
            If Not rep Is Nothing Then
                rep.DataSource = Me.DataSource
                rep.DataBind()
                               
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    Dim EducationTableControlRow As EducationTableControlRow = CType(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                    EducationTableControlRow.DataSource = Me.DataSource(EducationTableControlRow__Index)
                    ' AddNewRecords prepends UIData in the same order as the new records, so an
                    ' entry at the same index restores what the user typed in that row. Rows past
                    ' the end of UIData get no previous data.
                    If Me.UIData.Count > EducationTableControlRow__Index Then
                        EducationTableControlRow.PreviousUIData = Me.UIData(EducationTableControlRow__Index)
                    End If
                    EducationTableControlRow.DataBind()
                    ' Rows whose ids are in DeletedRecordIds stay hidden after rebinding, so a
                    ' deferred delete stays out of sight until SaveData removes the record.
                    EducationTableControlRow.Visible = Not Me.InDeletedRecordIds(EducationTableControlRow)
                    EducationTableControlRow__Index += 1
                Next
                
            End If

            ' The sort list is rebuilt after the rows, taking its selection from the posted value
            ' or from session.
            Me.SetOrderSort1()
            Me.SetSortByLabel1()
            Me.SetAddButton()
            Me.SetDeleteButton()
            Me.SetActions1Button()
            Me.SetFilters1Button()
            Me.SetFormulaControls()
            Me.SetFilters1Button()

        End Sub
      
        ''' <summary>
        ''' Empty hook for derived classes. DeleteButton_Click also calls it after deleting rows.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        
            ' Call Set methods for any Formula fields on the panel
        End Sub
        ''' <summary>
        ''' Empty hook, called at the start of Control_PreRender inside its transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
        End Sub
        
        
        ''' <summary>
        ''' All overloads end here. The evaluator's variables are cleared before the passed ones are
        ''' copied in, so a reused evaluator keeps nothing from an earlier call. The record and this
        ''' control are then set as the context for evaluation.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' Call the default function with a null CallingControl so evaluating the {Me} or {Top} will work as expected
            If (e Is Nothing) Then
                e = New FormulaEvaluator(Nothing)
            End If
            
            ' Add any variables.
            e.Variables.Clear
            If variables IsNot Nothing Then
                For Each pair As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(pair.Key, pair.Value)
                Next
            End If
            
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            
            Dim o As Object = e.Evaluate(formula)
            ' A Nothing result becomes an empty string rather than an error.
            If o Is Nothing Then
                     Return ""
            End If
            ' A format is applied only when the formula does not call Format( itself, so the value
            ' is not formatted twice. A formula that already contains Format( returns its own
            ' result through ToString. An empty formula with a format still goes through
            ' BaseFormulaUtilsGEN.Format.
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
                End If
            End If
            Return o.ToString()
          
        End Function
        
        ''' <summary>
        ''' These overloads fill in defaults: includeDS is True unless it is given, and format,
        ''' variables and evaluator are Nothing. With a Nothing evaluator, a new FormulaEvaluator is
        ''' created for each call.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        ''' <summary>
        ''' With only a formula and includeDS, no record is set as the data source.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            ' Call the default function with a null DataGridRow so evaluating the {Me} or {Top} will work as expected
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
          

        ''' <summary>
        ''' Returns sort and paging to their starting state. The sort list selection is cleared, the
        ''' sort order is reloaded from session or replaced by a fresh default, and the first page
        ''' is shown.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
           
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            
            Me.PageIndex = 0
        End Sub
        
        ''' <summary>
        ''' Only moves to the first page. Sort order and page size are kept.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
        
            Me.PageIndex = 0
        
        End Sub
        
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.
            
            ' Bind the buttons for PaginationTableControl.
            If DBUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' CurrentPage is shown 1-based, and as 0 when the page holds no created record.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()
            
            Me.Pagination.FirstPage.Enabled = (Not (Me.PageIndex = 0))
            ' A _TotalPages below 0 means no count has been taken, so Last stays enabled. A value
            ' of 0 means there are no pages. Otherwise Last is disabled on the final page, for
            ' example at PageIndex 2 when there are 3 pages.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            
            ' Next follows the same three cases as Last. First and Previous depend only on whether
            ' PageIndex is 0.
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            
            Me.Pagination.PreviousPage.Enabled = (Not (Me.PageIndex = 0))
        
        End Sub
        
        ''' <summary>
        ''' Writes every row's changes to the database and then marks the grid for reload.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the user interface to the database.
            
            ' Before repeated control DataSources are discarded, the records
            ' must be saved.  (SaveData may obsolete the need for fetching
            ' the records again in LoadData.)

            ' This operation has no effect on the UI.
            Dim rc As EducationTableControlRow
            For Each rc In Me.GetRecordControls()
                ' Rows whose ids were queued by a deferred delete are deleted. Other rows are
                ' saved only while visible, so hidden rows that were never stored, such as new
                ' rows removed before saving, are skipped.
                If Me.InDeletedRecordIds(rc) Then
                    ' update database
                    rc.Delete()
                Else
                    If rc.Visible Then
                        ' update database
                        rc.SaveData()
                    End If
                End If
            Next rc
            
            
            ' Data is saved to database.
            Me.DataChanged = True
            ' DataChanged and ResetData make Control_PreRender reload from the database. ResetData
            ' also stops AddNewRecords from rebuilding the new rows that were just saved.
            Me.ResetData = True
            
            ' Once stored, no row counts as new, so a later delete on it queues its id in
            ' DeletedRecordIds.
            For Each rc In Me.GetRecordControls()
                rc.IsNewRecord = False
            Next rc
            
            ' The delete queue is emptied only after every queued delete has run.
            Me.DeletedRecordIds = Nothing
            
        End Sub
   
        ''' <summary>
        ''' Returns an empty compound filter, so no joined table narrows the query unless a derived
        ''' class adds one.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
            Dim join As New BaseClasses.Data.CompoundFilter
            
            Return join
        End Function
        
        ''' <summary>
        ''' Returns the live CurrentSortOrder object itself. A change GetRecords makes to its
        ''' ExpandForeignKeyColums setting therefore stays on the control's sort order.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
          
            Return Me.CurrentSortOrder
        End Function
        
        
        ''' <summary>
        ''' Limits the grid to the education rows of the application shown in
        ''' ApplicationsRecordControl on the same page.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        
            ' The table Instance's InnerFilter is cleared first, so a filter left by earlier use
            ' is not combined with this one.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
			
			Dim selectedRecordKey as BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue()
			Dim appRecordControl As ApplicationsRecordControl = Nothing
			appRecordControl = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ApplicationsRecordControl"), ApplicationsRecordControl)
			' The query is switched off (RunQuery False) when any of these holds: there is no such
			' control, it has no record, its record is not yet created in the database, or it has
			' no ID0. LoadData then shows only rows being added rather than every education row.
			If IsNothing(appRecordControl) OrElse IsNothing(appRecordControl.GetRecord) OrElse Not appRecordControl.GetRecord.IsCreated OrElse IsNothing(CType(appRecordControl.GetRecord, BaseApplicationsRecord).ID0) Then
					wc.RunQuery = False
					Return wc
			End If
		    ' ApplicationID is matched against the text form of ID0. For example, an ID0 of 42
		    ' gives ApplicationID = "42".
		    wc.iAND(BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, CType(appRecordControl.GetRecord, BaseApplicationsRecord).ID0.ToString)
			selectedRecordKey.AddElement(BaseEducationTable.ApplicationID.InternalName, CType(appRecordControl.GetRecord, BaseApplicationsRecord).ID0.ToString)
			
			' The parent key is kept in session as XML. The four-argument CreateWhereClause reads
			' no page control, so it rebuilds the same filter from this key.
			System.Web.HttpContext.Current.Session("EducationTableControlWhereClause") = selectedRecordKey.ToXmlString()
			Return wc
        End Function
        
        ''' <summary>
        ''' Rebuilds the ApplicationID filter from the key saved by the parameterless
        ''' CreateWhereClause. When that session value is missing, is not a key, or lacks
        ''' ApplicationID, the clause gets no condition at all.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
        
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
			
			Dim sessionWhereClause As String = DirectCast(System.Web.HttpContext.Current.Session("EducationTableControlWhereClause"), String)
			If (Not sessionWhereClause Is Nothing) AndAlso KeyValue.IsXmlKey(sessionWhereClause) Then
			    Dim kv As KeyValue = KeyValue.XmlToKey(sessionWhereClause)
			    If Not IsNothing(kv) AndAlso kv.ContainsColumn(BaseEducationTable.ApplicationID) Then
				    wc.iAND(BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValue(BaseEducationTable.ApplicationID).ToString)					
				End If
		    End If
			Return wc        
        End Function
        


        ''' <summary>
        ''' Same as the eight-argument form with stripHTML False, so markup in the texts is matched
        ''' as written.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' This function sets the user-controlled behavior for matching and displaying 
        ' the AutoType function. By default it is "anywhere in string" and "display
        ' all from the beginning of the matched text.
        
         Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        
         End Function
         
         ''' <summary>
         ''' Decides whether resultItem matches prefixText under the autoTypeAheadSearch mode. It
         ''' cuts a display text of about columnLength characters around the match, as chosen by
         ''' AutoTypeAheadDisplayFoundText, and adds that text to resultList. It returns True only
         ''' when a new, non-empty text was added.
         ''' </summary>
         Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' This function sets the user-controlled behavior for matching and displaying 
        ' the AutoType function. By default it is "anywhere in string" and "display
        ' all from the beginning of the matched text.
        
            If stripHTML Then
                ' Both sides are stripped so that match positions refer to the plain text the list
                ' will show.
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' Determine where the match occured, find() returns the position index of the matched text.
            Dim nIndexStartMatchedText As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            
            'Display no more than 20 character in the suggested string.
            Dim columnDisplayed As String = ""
            ' The match position above is culture-aware and case-insensitive, and is -1 when
            ' prefixText does not occur. foundRegExp records a word-level match found by the
            ' regular expressions below.
            Dim foundRegExp As Boolean = False

            Dim bFound As Boolean = False
            ' In word mode a match at position 0 is accepted as it is; otherwise the prefix must
            ' follow one of the separators. AutoTypeAheadWordSeparators goes into the pattern
            ' unescaped, so it must itself be valid regular-expression text.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And nIndexStartMatchedText <> 0 Then
                'check if the prefixText matches a word within the string.
                Dim regXPhrase As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regXPhrase.IsMatch(resultItem) Then
                    nIndexStartMatchedText = regXPhrase.Match(resultItem).Index
                    foundRegExp = True
                End If
                
                'Check if there's no space before the matched text
                If nIndexStartMatchedText >= 0 AndAlso resultItem(nIndexStartMatchedText).ToString() <> " " Then
                    ' When the character at the match is not a space, the position moves to where
                    ' a run of non-space characters, followed by a separator and prefixText,
                    ' begins.
                    Dim regXWordFound As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If regXWordFound.IsMatch(resultItem) Then
                        nIndexStartMatchedText = regXWordFound.Match(resultItem).Index
                        
                        foundRegExp = True
                    End If
                End If
                
            End If
        
            ' Only show entries that start with or contain text displayed in the search control
            If nIndexStartMatchedText = 0 Or foundRegExp Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                
                ' An item reaches display building when it starts with the prefix, when a word
                ' match was found, or when the mode is anywhereinstring.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim regXWordsStartingwithPhrase As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' In anywhereinstring mode, the start moves back to the beginning of the word
                    ' that holds the match. For example, "ter" in "Computer Science" moves from 5
                    ' to 0.
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regXWordsStartingwithPhrase.IsMatch(resultItem) Then
                        nIndexStartMatchedText = regXWordsStartingwithPhrase.Match(resultItem).Index
                        foundRegExp = True
                    End If
                    
                    'if it starts with the searchText and the length of resultItem is > columnLen then don't include...useful for short strings like "DR" where "DR" could be in the middle of the word.                    
                    If (Len(resultItem) - nIndexStartMatchedText) <= columnLength Then
                        ' When the rest of the text from the match fits in columnLength, it is
                        ' shown whole. For example, "Bachelor of Science" with "sci" at 12 and
                        ' columnLength 10 leaves 7 characters, giving "Science".
                        If nIndexStartMatchedText = 0 Then
                            columnDisplayed = resultItem
                        Else
                            columnDisplayed = resultItem.Substring(nIndexStartMatchedText)
                        End If
                    Else
                        ' Otherwise StringUtils.GetSubstringWithWholeWords is asked for a forward
                        ' span from the match to the match plus columnLength.
                        columnDisplayed = StringUtils.GetSubstringWithWholeWords(resultItem, nIndexStartMatchedText, nIndexStartMatchedText + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                    ' If the matched text is in the middle of the resultItem, get up to 1/2 
                    ' of the column length of preceding characters from resultItem.
                    
                    Dim halfColumnLength As Integer = CInt(columnLength / 2)
                    
                    ' If it can all fit within columnLength, then display it all
                    If Len(resultItem) <= columnLength Then
                        ' Items no longer than columnLength are shown whole. Otherwise the window
                        ' is placed at the end when the match reaches the last characters or less
                        ' than half a column remains after it. It is placed at the start when the
                        ' match begins within half a column, and centred in all other cases. With
                        ' length 40, columnLength 20 and a 3-character match at 18, the span is 8
                        ' to 28. CInt rounds halves to even, so columnLength 5 gives
                        ' halfColumnLength 2.
                        columnDisplayed = resultItem
                    ElseIf ((nIndexStartMatchedText + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - nIndexStartMatchedText < halfColumnLength)) Then
                        ' The matched text is at the end of the string
                        columnDisplayed = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf (nIndexStartMatchedText <= halfColumnLength) Then
                        ' The matched text is at the beginning of the string
                        columnDisplayed = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        ' Get half from either side
                        columnDisplayed = StringUtils.GetSubstringWithWholeWords(resultItem, nIndexStartMatchedText - halfColumnLength, nIndexStartMatchedText - halfColumnLength + columnLength, StringUtils.Direction.Both)
                    End If
                    
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' If the matched text is at the end of the resultItem, get up to 
                    ' columnLength preceding characters.
                    ' Get all the text to be displayed for the column, starting from the
                    ' found index (nIndexStartMatchedText) to the next space at the end of the found word.

                    Dim regXWordEnded = New System.Text.RegularExpressions.Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The end point moves to the first whitespace after the end of the match, or to the
                    ' end of the string. Example: "Computer Science" with a match at 0 ends at 8,
                    ' giving "Computer".
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(nIndexStartMatchedText, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' endOfMatch is set just past the prefix found at or after the match start,
                    ' and at least one past that start. The whitespace search below therefore
                    ' begins after the matched text.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), nIndexStartMatchedText + 1) Else endOfMatch = nIndexStartMatchedText + 1
                    ' The cut point is the first whitespace at or after endOfMatch, or the end of
                    ' the string when none follows. The clamp below keeps it within the string.
                    If regXWordEnded.IsMatch(resultItem, endOfMatch) Then
                        nIndexStartMatchedText = regXWordEnded.Match(resultItem, endOfMatch).Index
                    Else
                        nIndexStartMatchedText = resultItem.Length
                    End If
                    If nIndexStartMatchedText > Len(resultItem) Then
                        nIndexStartMatchedText = Len(resultItem)
                    End If

                    ' Truncate to at most columnLength characters
                    If nIndexStartMatchedText <= columnLength Then
                        ' A cut point within columnLength keeps the text from the start of the
                        ' item. A cut point beyond it takes a backward whole-word span of
                        ' columnLength characters that ends at the cut.
                        columnDisplayed = resultItem.Substring(0, nIndexStartMatchedText)
                    Else
                        columnDisplayed = StringUtils.GetSubstringWithWholeWords(resultItem, nIndexStartMatchedText - columnLength, nIndexStartMatchedText, StringUtils.Direction.Backward)
                    End If
                End If
                
                ' Find the index of the searchText within the columnDisplayed.
                Dim nIndexSearchtext As Integer = columnDisplayed.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' A display text that does not contain prefixText, in any letter case, is
                ' rejected, and nothing is added.
                If nIndexSearchtext < 0 Then
                    Return False
                End If
            
                'Find the possible End of Line Char to break the lines in the sugession list box
                Dim regXEndLineChar As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Multi-line items are cut down to the line that holds the match. First,
                ' everything from the first line break after the match onward is dropped.
                Dim idxEndLineChar As Integer = -1
                If regXEndLineChar.IsMatch(columnDisplayed, nIndexSearchtext) Then
                    idxEndLineChar = regXEndLineChar.Match(columnDisplayed, nIndexSearchtext).Index
                End If
            
                If idxEndLineChar > -1 Then
                    columnDisplayed = columnDisplayed.Substring(0, idxEndLineChar)
                End If
            
                'Find the possible Start of Line Char to start the line in the sugession list box
                Dim regXStartLineChar As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
                ' Next, a right-to-left search from the match finds the line break before it, and
                ' the text up to and including that break is dropped. For example, with a line
                ' break before "Major: Math" and prefix "Math", only "Major: Math" is kept.
                Dim idxStartLineChar As Integer = -1
                If regXStartLineChar.IsMatch(columnDisplayed, nIndexSearchtext) Then
                    idxStartLineChar = regXStartLineChar.Match(columnDisplayed, nIndexSearchtext).Index
                End If
            
                If idxStartLineChar > -1 Then
                    columnDisplayed = columnDisplayed.Substring(idxStartLineChar + regXStartLineChar.Match(columnDisplayed, nIndexSearchtext).Length)
                End If

                ' Empty texts and texts already in resultList are not added, and in that case the
                ' method returns False.
                If Not String.IsNullOrEmpty(columnDisplayed) AndAlso Not resultList.Contains(columnDisplayed) Then
                    resultList.Add(columnDisplayed)
                    bFound = True
                End If
            End If
            
            Return bFound
            
        End Function

        Protected Overridable Sub GetPageSize()
            ' Retrieve the page size from the user interface.
            If (Me.Pagination.PageSize.Text.Trim = "") Then
                ' A blank page-size box returns at once, leaving PageSize as restored from session
                ' or view state.
                Return
            End If
            
            Try
                
            Catch ex As Exception
            End Try
            
         End Sub
         
         ' Adds empty records to the list of records.
         Protected Overridable Sub AddNewRecords()
         
            ' New rows are always placed before the stored ones. UIData gets matching entries at
            ' its front, so indexes stay aligned for DataBind.
            Dim newRecordList As New ArrayList
            Dim newUIDataList As New System.Collections.Generic.List(Of Hashtable)
            
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                ' Unless data is being reset after a save, visible rows still marked new are
                ' rebuilt from their text boxes, because new records exist only on screen between
                ' postbacks. Rows hidden by a deferred delete are left out.
                Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then
                    ' Without the repeater there is nothing to rebuild, and the method ends before
                    ' any blank rows are added.
                    Return
                End If
                    
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    Dim rc As EducationTableControlRow = DirectCast(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)

                    If rc.Visible AndAlso rc.IsNewRecord Then
                        Dim rec As New EducationRecord()

                        ' Only non-empty boxes are parsed, so the other fields keep the new
                        ' record's defaults.
                        If rc.AttendedFrom.Text <> "" Then
                            rec.Parse(rc.AttendedFrom.Text, BaseEducationTable.AttendedFrom)
                        End If
                        If rc.AttendedTo.Text <> "" Then
                            rec.Parse(rc.AttendedTo.Text, BaseEducationTable.AttendedTo)
                        End If
                        If rc.CreditHoursCompleted.Text <> "" Then
                            rec.Parse(rc.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)
                        End If
                        If rc.Graduate.Text <> "" Then
                            rec.Parse(rc.Graduate.Text, BaseEducationTable.Graduate)
                        End If
                        If rc.Major.Text <> "" Then
                            rec.Parse(rc.Major.Text, BaseEducationTable.Major)
                        End If
                        If rc.Minor.Text <> "" Then
                            rec.Parse(rc.Minor.Text, BaseEducationTable.Minor)
                        End If
                        If rc.SchoolLocation.Text <> "" Then
                            rec.Parse(rc.SchoolLocation.Text, BaseEducationTable.SchoolLocation)
                        End If
                        If rc.SchoolName.Text <> "" Then
                            rec.Parse(rc.SchoolName.Text, BaseEducationTable.SchoolName)
                        End If
                        ' Preserved UI data is added in the same order as its record, so the two
                        ' lists line up.
                        newUIDataList.Add(rc.PreservedUIData())
                        
                        newRecordList.Add(rec)
                    End If
                Next

            End If
            
          
            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each requested blank record goes to the very front. With one pending new row, one
            ' requested row and stored rows r1 and r2, the result is blank, pending, r1, r2.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EducationRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Clearing AddNewRecord stops a later call in the same request from adding the blank
            ' rows again.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' LoadData assigns DataSource before it calls here, so there is always an array to
                ' copy.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
            End If
            
            ' Add to the UIData, too.
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
            
         End Sub
         
         ''' <summary>
         ''' Queues a stored row for deletion by SaveData. New rows have no database record, so they
         ''' are not queued. Ids are kept as a comma-joined list of bracketed ids, for example
         ''' "[7],[12]".
         ''' </summary>
         Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
            If rec.IsNewRecord Then
                Return
            End If
    
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If
    
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub
    
        ''' <summary>
        ''' The brackets make the lookup exact. With "[12]" queued, id 1 searches for "[1]" and is
        ''' not found.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
            
        
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        
        ''' <summary>
        ''' Carried between requests through view state and a session copy. Nothing or blank means
        ''' no deletes are pending.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set (ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        
        Private _DeletedRecordIds As String
        
        ''' <summary>
        ''' A value of -1 means not yet counted. LoadData, BindPaginationControls and the
        ''' TotalRecords and TotalPages getters all test for it.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1
        ''' <summary>
        ''' Set by Pagination_LastPage_Click and by the empty-page retry in LoadData.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
    
        Public Overridable Sub SetSortByLabel1()
           
        End Sub
        
        ''' <summary>
        ''' The list keeps the posted selection, or the one saved in session, across the rebuild.
        ''' </summary>
        Public Overridable Sub SetOrderSort1()
            PopulateOrderSort1(MiscUtils.GetSelectedValue(OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        End Sub
        
        
        ''' <summary>
        ''' Item values have the form "Column Asc" or "Column Desc", which
        ''' OrderSort1_SelectedIndexChanged splits on the space. Item texts are expanded through
        ''' resource tokens such as {Txt:Ascending}.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
        
            Me.OrderSort1.Items.Clear()
        
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Ascending}"), "AttendedFrom Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Descending}"), "AttendedFrom Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Ascending}"), "AttendedTo Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Descending}"), "AttendedTo Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Ascending}"), "CreditHoursCompleted Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Descending}"), "CreditHoursCompleted Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Ascending}"), "Graduate Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Descending}"), "Graduate Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Ascending}"), "Major Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Descending}"), "Major Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Ascending}"), "Minor Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Descending}"), "Minor Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Ascending}"), "SchoolLocation Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Descending}"), "SchoolLocation Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Ascending}"), "SchoolName Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Descending}"), "SchoolName Desc"))
        
            Try
                ' An unknown value is ignored rather than failing the bind. The check that follows
                ' also clears any selection that is not among the items.
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try
        
            If (Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing) Then
                Me.OrderSort1.SelectedValue = Nothing
            End If
        
        End Sub
        
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            
            ' Reloading happens here, after every click handler has run, inside one database
            ' transaction that is always ended in Finally. A page in error state is not reloaded,
            ' so the user's input stays on screen. Errors raised while loading appear as a browser
            ' alert.
            Try
                DBUtils.StartTransaction
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data because some event occured that
                    ' can change the underlying data.
                    
                    Dim selectFirstRow As Boolean = Me.AddNewRecord > 0
                    ' selectFirstRow is read before LoadData, because AddNewRecords sets
                    ' AddNewRecord back to 0.
                    Me.LoadData()
                    Me.DataBind()
                    
                    If selectFirstRow Then
                        Me.SetFocusToAddedRow()
                    End If
                    
                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DBUtils.EndTransaction
            End Try
        End Sub
        
        ''' <summary>
        ''' Puts focus on the first visible editable control in the first new row, and asks
        ''' UpdatePanel1, when present, to refresh.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            Dim rep As System.Web.UI.WebControls.Repeater = Nothing
            rep = DirectCast(Me.FindControl("EducationTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If
            If rep.Items.Count = 0 Then
                Return
            End If
            
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                Dim rc As EducationTableControlRow = DirectCast(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                If rc.IsNewRecord Then
                    For Each ctl As Control In rc.Controls
                        If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False) Then
                            ctl.Focus()
                            Dim up As System.Web.UI.UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), System.Web.UI.UpdatePanel)
                            If up IsNot Nothing Then
                                up.Update()
                            End If
                            Return
                        End If
                    Next
                    ' Stops after the first new row, even when none of its controls can take
                    ' focus.
                    Return
                End If
            Next
        
        End Sub
        
        
        ''' <summary>
        ''' Writes the state that Control_Init reads back: the sort list selection, the sort order
        ''' as XML, page index, page size and the delete queue.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        
            ' Save filter controls to values to session.
            
            
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            
            ' A Nothing sort order is not written, so Control_Init falls back to the default.
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
			Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
        End Sub
        
        ''' <summary>
        ''' Called from every Control_Load. Besides the sort selection, it stores the page's
        ''' app-relative path under the session key AppRelativeVirtualPath.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
		    Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
			System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath 
        End Sub
        ''' <summary>
        ''' Removes the same keys that SaveControlsToSession writes. DataBind calls it, so on later
        ''' postbacks these values come from view state rather than session.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        
            ' Clear filter controls values from the session.
            
            
            Me.RemoveFromSession(Me.OrderSort1)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
			Me.RemoveFromSession(Me, "DeletedRecordIds")
        
        End Sub
        
        ''' <summary>
        ''' Runs on postbacks after Init, so values found here replace the session values set there.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            ' An empty or missing saved sort gives a new default OrderBy.
            Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
                  
            Dim pageIndexText As String
            Dim paginationControl As Control
            Dim paginationType As String = ""        
            ' The pager's _Summary text box names the pagination type. For plain infinite
            ' pagination, the page index is not restored from view state at all.
            paginationControl = Me.FindControl("Pagination")
            If paginationControl IsNot Nothing Then
              Dim summaryCtrl As Control = paginationControl.FindControl("_Summary")
              If summaryCtrl IsNot Nothing Then
                If  DirectCast(summaryCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                   paginationType = "Infinite Pagination"
                End If            
                If DirectCast(summaryCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                  paginationType = "Infinite Pagination Mobile"
                End If                
              End If
            
            End If
            ' For the mobile infinite type, when the query string does not contain InfiIframe, the
            ' saved index is set to 0 before it is read, so paging starts again from the first
            ' page.
            If Not paginationType.Equals("Infinite Pagination") Then  
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") Then 
                    If paginationType.Equals("Infinite Pagination Mobile") Then
                      ViewState("Page_Index") = 0
                    End If
                End If
             pageIndexText = CType(Me.ViewState("Page_Index"), String)
                                        
            If Not pageIndexText Is Nothing Then
                Me.PageIndex = CInt(pageIndexText)
            End If
          End If
            Dim pageSizeText As String
            pageSizeText = CType(Me.ViewState("Page_Size"), String)
            
            ' Page size is restored whatever the pagination type.
            If Not pageSizeText Is Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If
	        ' The delete queue comes back from view state, so hidden rows stay hidden across
	        ' postbacks until SaveData runs.
	        Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
            
        End Sub
    
        ''' <summary>
        ''' These values are written before MyBase.SaveViewState, so they are part of the state it
        ''' returns. LoadViewState reads the same keys.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
          
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
    
            
            Me.ViewState("Page_Index") = Me.PageIndex
    
            Me.ViewState("Page_Size") = Me.PageSize
        
			Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function
        
        
        
        
        
        Public Overridable Sub SetAddButton()

        End Sub
        
        Public Overridable Sub SetDeleteButton()

        End Sub
        
        Public Overridable Sub SetActions1Button()

        End Sub
        
        Public Overridable Sub SetFilters1Button()
            Dim ThemeButton As IThemeButtonWithArrow = DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            ThemeButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
       End Sub
            
   
#End Region

#Region "Event Handlers"

        ' Handlers for container events.
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Paging handlers only change state and set DataChanged, and Control_PreRender does
            ' the reload. A failure marks the page in error, which blocks that reload, and shows
            ' an alert.
            Try
                Me.PageIndex = 0
                Me.DataChanged = True
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' The page number is left for LoadData to work out from the record count.
                Me.DisplayLastPage = True
                Me.DataChanged = True
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' No upper bound is checked here. Moving past the last page gives an empty page,
                ' and LoadData then loads the last page instead.
                Me.PageIndex = Me.PageIndex + 1
                Me.DataChanged = True
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                ' CurrentPage text is 1-based, hence the minus one. Text that is not a number
                ' makes Integer.Parse throw, and the alert shows.
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' On the first page nothing changes, and no reload is requested.
                If (Me.PageIndex > 0) Then
                
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                End If
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DBUtils.startTransaction()
                ' One blank row is requested. Control_PreRender's LoadData keeps the user's edits
                ' and prepends the row, and the new row then receives focus.
                Me.AddNewRecord = 1
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            DBUtils.EndTransaction()
            End Try
        End Sub
        
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DBUtils.startTransaction()
                ' Skipped on a page refresh, so a resent request does not queue the delete a
                ' second time.
                If Not Me.Page.IsPageRefresh Then
                
                    ' True defers the delete: rows are hidden and queued, and are removed only
                    ' when SaveData runs.
                    Me.DeleteSelectedRecords(True)
                                        Me.SetFormulaControls()
                End If
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            DBUtils.EndTransaction()
            End Try
        End Sub
        
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
       Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                
            Catch ex As Exception
                
                 Me.Page.ErrorOnPage = True
                    
                 Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub

        
        

        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Dim value As String = CType(Me.OrderSort1.SelectedValue, String).ToUpper
            ' The upper-cased value is split on spaces, and the last part is the direction. For
            ' example, "MAJOR ASC" gives "ASC".
            Dim orderDir() As String = Split(value, " ")
            
            If value <> "" Then
                ' Removing the direction leaves the column's display name. That name is then
                ' swapped for the column's internal name on a case-insensitive match, so "MAJOR"
                ' becomes the Major column's internal name.
                value = value.Replace(orderDir(orderDir.Length - 1), "").TrimEnd
                Dim col As BaseClasses.Data.BaseColumn
                For Each col In BaseEducationTable.GetColumns()
                    If col.Name.ToUpper = value Then
                        value = col.InternalName.ToString
                    End If
                Next
            End If
            Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(BaseEducationTable.GetColumnByName(value))
            If sortItem Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
                ' Choosing a known column replaces any earlier sort with that single column. A
                ' geographic sort order is first swapped for a plain one.
                If BaseEducationTable.GetColumnByName(value) IsNot Nothing Then
                    Me.CurrentSortOrder.Reset()
                End If
                If TypeOf (Me.CurrentSortOrder) Is GeoOrderBy Then
                    Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
                End If                
                ' A column is added only when GetColumnByName finds one for the stripped name.
                ' DataChanged below requests a reload in every case.
                If value <> "--PLEASE_SELECT--" AndAlso BaseEducationTable.GetColumnByName(value) IsNot Nothing Then
                    ' The direction part decides the order: text containing "ASC" sorts ascending,
                    ' and "DESC" sorts descending.
                    If (orderDir(orderDir.Length - 1).Contains("ASC")) Then
                        Me.CurrentSortOrder.Add(BaseEducationTable.GetColumnByName(value), OrderByItem.OrderDir.Asc)
                    ElseIf orderDir(orderDir.Length - 1).Contains("DESC") Then
                        Me.CurrentSortOrder.Add(BaseEducationTable.GetColumnByName(value), OrderByItem.OrderDir.Desc)
                    End IF
                End If
            End If
            Me.DataChanged = True
            
        End Sub

        

#End Region

  
   
#Region "Helper Properties"

        ''' <summary>
        ''' Counted lazily from BaseEducationTable with the same join and filter as LoadData.
        ''' Setting it also sets TotalPages; for example, 23 records at PageSize 10 give 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = BaseEducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        ''' <summary>
        ''' When not yet known, the page count is derived from TotalRecords and PageSize by rounding
        ''' up.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(TotalRecords / Me.PageSize))
                End If
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
    
        ''' <summary>
        ''' Shadows the base Page with the application's page type, so helpers such as
        ''' GetResourceValue and ErrorOnPage can be reached. CType throws if the hosting page is of
        ''' another type.
        ''' </summary>
        Public ReadOnly Property [Page]() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page,JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property
		
		' NOTE: Overriding these functions in the EducationTableControl.vb would allow us to 
		' create user-defined links between the tables
		
		
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			' The page evaluates the URL's expressions with this control passed in as the context.
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
    
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt AS Boolean, includeSession As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function	
		''' <summary>
		''' The URL is evaluated only when AreAnyUrlParametersForMe reports parameters for this
		''' control, and then against the first selected row's record. A URL containing { with no
		''' row selected raises the localized no-record-selected error.
		''' </summary>
		Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
			Dim needToProcess AS Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
				End If
				Dim rec As EducationRecord = Nothing
				If recCtl IsNot Nothing Then
						rec = recCtl.GetRecord()
				End If
				Return EvaluateExpressions(url, arg, rec, bEncrypt)
			End If
			Return url
		End Function
        ''' <summary>
        ''' Same as the three-argument form, except that includeSession False is passed on as an
        ''' extra False argument.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url AS String, arg AS String, bEncrypt AS Boolean, includeSession As Boolean) As String
			Dim needToProcess AS Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
				End If
				Dim rec AS EducationRecord = Nothing
				If recCtl IsNot Nothing Then
						rec = recCtl.GetRecord()
				End If
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
			End If
			Return url
		End Function
    
        ''' <summary>
        ''' Returns the position of the first checked row in GetRecordControls order, or -1 when no
        ''' row is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim rc As EducationTableControlRow
            For Each rc In Me.GetRecordControls()
                If rc.SelectRow1.Checked Then
                    Return counter
                End If
                counter += 1
            Next rc
            Return -1
        End Function
        ''' <summary>
        ''' Only the first checked row is returned. When several rows are checked, the others are
        ''' ignored.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
        
            Dim selectedList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
        
            Return selectedList(0)
          
        End Function
    
        ''' <summary>
        ''' Returns the checked rows in GetRecordControls order. Rows without a SelectRow1 checkbox
        ''' are passed over.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim rc As EducationTableControlRow
            For Each rc In Me.GetRecordControls()
                If rc.SelectRow1 IsNot Nothing AndAlso rc.SelectRow1.Checked Then
                    selectedList.Add(rc)
                End If
            Next rc
            Return CType(selectedList.ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())
          
        End Function
        
        ''' <summary>
        ''' Throws the localized no-record-selected error when nothing is checked, and the delete
        ''' button shows it as an alert. Deferred mode hides and unchecks the rows and queues the
        ''' stored ones. Immediate mode deletes each row at once and marks the data for reload.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim rc As EducationTableControlRow
            For Each rc In recList
            
                If deferDeletion Then
                    If Not rc.IsNewRecord Then
        
                        Me.AddToDeletedRecordIds(rc)
                    End If
                    
                    rc.Visible = False
                    
                    ' Unchecking keeps a hidden row from being picked up by a later selection or
                    ' delete.
                    rc.SelectRow1.Checked = False
                Else
                    
                    rc.Delete()
                    
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
                
            Next rc
        End Sub
        
        ' Create Set, Get Methods
        
        Public Overridable Function GetRecordControls() As EducationTableControlRow()
            Dim recList As New System.Collections.Generic.List(Of EducationTableControlRow)()
            ' Every descendant with this id is returned, hidden rows included, in the order
            ' FindControlsRecursively yields them.
            Dim recControls() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
            Dim recControl As EducationTableControlRow
            For Each recControl In recControls
                recList.Add(recControl)
            Next
            
            Return recList.ToArray
        End Function
        
        ''' <summary>
        ''' Stored in the base field _DataSource and cast back to EducationRecord(). After LoadData
        ''' it holds the current page plus any rows being added.
        ''' </summary>
        Public Property DataSource() As EducationRecord()
            Get
                Return CType(Me._DataSource,EducationRecord())
            End Get
            Set(ByVal value() As EducationRecord)
                Me._DataSource = value
            End Set
        End Property
        
        ''' <summary>
        ''' These getters search the control tree on every access, so each use within a method
        ''' repeats the search.
        ''' </summary>
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        
        End Property   
	
        
        Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        
        End Property    
          
    
        
        Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        
        End Property    
          
    
        
        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        
        End Property   
	
        
        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
            End Get
        
        End Property
    
        
        ''' <summary>
        ''' Gives access to the pager's buttons and text boxes, which BindPaginationControls and the
        ''' paging handlers read and set.
        ''' </summary>
        Public ReadOnly Property Pagination() As IPaginationModern
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        
        End Property   
	
        
        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
            End Get
        
        End Property    
          
    
        
        Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
            
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get
        
        End Property    
          
	
#End Region

End Class

End Namespace
