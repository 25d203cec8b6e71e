' Lists position records under the department record shown on the same page, with a search box, a
' multi-value title filter, a sort dropdown, a show-included filter and paging, and lets the user
' tick positions to link them to that department. On first load Control_Init restores filter, sort
' and paging state from session. Control_Load wires the event handlers, and the click handlers
' mostly just raise DataChanged or ResetData. Control_PreRender then calls LoadData and DataBind
' inside a transaction. Ticked and unticked positions wait as JSON lists in two hidden fields
' until SaveData turns them into inserted or deleted JobOpenings records. Sort order, page index,
' page size and deleted-row ids persist in both session and view state.
#Region "Imports statements"

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

Imports System.Security.Cryptography

Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions


#End Region

  
Namespace Controls.Show_Departments
    
Public Class BasePositionsTableControl
        Inherits BaseApplicationTableControl
        ''' <summary>
        ''' Delegate bound to whichever EvaluateFormula overload matches
        ''' DataSource.EvaluateFormulaDelegate's signature, so data-layer code can evaluate formulas
        ''' with this control as the calling context.
        ''' </summary>
        Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        
        ''' <summary>
        ''' Queue of rows marked for deferred deletion, held as bracketed unique ids joined by
        ''' commas, for example "[7],[9]". AddToDeletedRecordIds builds it, InDeletedRecordIds reads
        ''' it, and SaveData clears it after deleting those rows.
        ''' </summary>
        Private _DeletedRecordIds As String
        ''' <summary>
        ''' A negative value means "not yet counted". The TotalRecords getter runs a count query
        ''' only while it is negative, and LoadData sets it to 0 when the where clause disables
        ''' querying.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
      
        ''' <summary>
        ''' Page count cache. BindPaginationControls reads a negative value as unknown and keeps
        ''' Last and Next enabled, reads 0 as "no pages" and disables both, and otherwise disables
        ''' them on the final page.
        ''' </summary>
        Protected _TotalPages As Integer = -1
      
        ''' <summary>
        ''' When True, LoadData moves PageIndex to the last page before fetching. The LastPage
        ''' button sets it, and LoadData sets it itself when the requested page comes back empty.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
      
        ''' <summary>
        ''' The sort applied by LoadData through CreateOrderBy. It is restored from session in
        ''' Control_Init, from view state in LoadViewState, and rebuilt by
        ''' OrderSort1_SelectedIndexChanged and the reset methods.
        ''' </summary>
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
    
#Region "Event Handlers"

    
        ''' <summary>
        ''' Init runs before view state is loaded, so on postbacks the sort order and paging
        ''' restored here from session are then overwritten by LoadViewState. The filter controls
        ''' are seeded from session only on the first request.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
      
            ' Setup the filter and search events.
      
            If Not (Page.IsPostBack) Then
        
                Dim OrderSort1Filter As String = ""
          
                ' InSession and GetFromSession key the stored value by the control itself,
                ' matching what SaveControlsToSession wrote for the same control.
                If InSession(Me.OrderSort1) Then
                    OrderSort1Filter = GetFromSession(Me.OrderSort1)
                End If
                ' The search box can hold a hint instead of real input. A stored value equal to
                ' either the literal "Search for" or the localized hint resource is treated as
                ' empty, so the hint never becomes a filter.
                If StringUtils.InvariantEquals(OrderSort1Filter, "Search for", True) _
                  Or StringUtils.InvariantEquals(OrderSort1Filter, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then
                    OrderSort1Filter = ""
                End If
                If OrderSort1Filter = "" Then
                    ' Do Nothing
                Else
                    With Me.OrderSort1
                        ' The remembered value is added as a temporary item so it can be selected.
                        ' PopulateOrderSort1 clears and rebuilds the real list during DataBind and
                        ' reselects from session.
                        .Items.Add(New ListItem(OrderSort1Filter, OrderSort1Filter))
                        .SelectedValue = OrderSort1Filter
                    End With
                End If
            End If

            If Not (Page.IsPostBack) Then
        
                Dim SearchTextFilter As String = ""
          
                If InSession(Me.SearchText) Then
                    SearchTextFilter = GetFromSession(Me.SearchText)
                End If
                If StringUtils.InvariantEquals(SearchTextFilter, "Search for", True) _
                  Or StringUtils.InvariantEquals(SearchTextFilter, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then
                    SearchTextFilter = ""
                End If
                If SearchTextFilter = "" Then
                    ' Do Nothing
                Else
                    ' Only a non-empty, non-hint value is copied back into the search box.
                    ' Otherwise the box is left for the client hint script registered in
                    ' Control_Load.
                    Me.SearchText.Text = SearchTextFilter
                End If
            End If

            If Not (Page.IsPostBack) Then
        
                Dim value As String = ""
                If InSession(Me.TitleFilter) Then
                    value = GetFromSession(Me.TitleFilter)
                Else
      
                    ' With nothing in session, the title filter takes whatever the formula
                    ' URL("Title") evaluates to, which lets a request arriving at this page
                    ' preselect a title.
                    value = Me.EvaluateFormula("URL(""Title"")")
                End If
                If StringUtils.InvariantEquals(value, "Search for", True) _
                  Or StringUtils.InvariantEquals(value, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then
                    value = ""
                End If
                If value = "" Then
                    ' Do Nothing
                Else
                    ' Title lists are saved with a leading comma (see SaveControlsToSession), so
                    ' ",Clerk,Driver" splits into "", "Clerk", "Driver". The empty first piece is
                    ' skipped while indx is still 0, and Clerk and Driver become items 0 and 1.
                    Dim values() As String = value.Split(",")
                    Dim indx As Integer = 0
                    For Each val As String In values
                        If indx = 0 AndAlso val.ToString.Equals("") Then
                            Continue For
                        End If
                        Me.TitleFilter.Items.Add(val)
                        Me.TitleFilter.Items(indx).Selected = True
                        indx = indx + 1
                    Next
                    ' Every item in the list is then selected, because for this quick selector the
                    ' list content itself is the set of chosen titles.
                    For Each li As ListItem In Me.TitleFilter.Items
                        li.Selected = True
                    Next
                End If
            End If

            If Not (Page.IsPostBack) Then
        
                Dim value As String = ""
                If InSession(Me.ShowSelectedFilter) Then
                    value = GetFromSession(Me.ShowSelectedFilter)
                Else
      
                    ' Without a session value this filter defaults to "--Included--". A first
                    ' visit therefore starts out showing only the positions already linked to the
                    ' department through JobOpenings.
                    value = Me.EvaluateFormula("""--Included--""")
                End If
                If value = "" Then
                    ' Do Nothing
                Else
                    ' Added only so the value can be selected now. PopulateShowSelectedFilter
                    ' replaces the items with the two real choices during DataBind.
                    ShowSelectedFilter.Items.Add(New ListItem(value, value))
                    ShowSelectedFilter.SelectedValue = value
                End If
            End If


            ' If the current session contains a value for the Order_By.
      
            If InSession(Me, "Order_By") Then
                ' The sort order is stored in session as XML produced by OrderBy.ToXmlString in
                ' SaveControlsToSession.
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
      
            ' A missing session value gives page size 10 and page index 0. CInt throws if the
            ' stored text is not numeric.
            PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
      
            PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))

        End Sub
    
        ''' <summary>
        ''' Load runs on every request, before ASP.NET raises postback events. Handlers attached
        ''' with AddHandler do not survive between requests, so they must be re-attached here for
        ''' the clicks of this request to reach them.
        ''' </summary>
        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
      
            ' Stores the current search text, title selection and page path under the _Ajax keys
            ' first. The autocomplete path, through the four-argument CreateWhereClause, reads
            ' these instead of the controls.
            Me.SaveControlsToSession_Ajax()
            Dim insertOptions As String = ""

            ' Setup the pagination events.
      
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
      
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
      
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
      
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
      
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            insertOptions = ""

      
            AddHandler Me.NewButton.Click, AddressOf NewButton_Click
      
            AddHandler Me.RefreshButton.Click, AddressOf RefreshButton_Click
      
            AddHandler Me.ResetButton.Click, AddressOf ResetButton_Click
      
            AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click
      
            AddHandler Me.SearchButton.Click, AddressOf SearchButton_Click
      
            AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
      
            AddHandler Me.FilterButton1.Button.Click, AddressOf FilterButton1_Click
      
            AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
      
            AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
      
            AddHandler Me.TitleFilter.SelectedIndexChanged, AddressOf TitleFilter_SelectedIndexChanged
      
            AddHandler Me.ShowSelectedFilter.SelectedIndexChanged, AddressOf ShowSelectedFilter_SelectedIndexChanged


      
            ' Registers a startup call to the client function setSearchBoxText, passing the
            ' localized hint and the search box's client id.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & Me.SearchText.ClientID & """);", True)
        End Sub
    
#End Region

#Region "Helper Functions"

    
        ''' <summary>
        ''' Fills DataSource with one page of positions that match the filters, or with only the
        ''' current rows when blank rows are being added. It then prepends any new rows.
        ''' Control_PreRender calls it just before DataBind.
        ''' </summary>
        Public Overridable Sub LoadData()
      
            Try
                ' The join is needed whenever CreateWhereClause adds its JobOpenings.DepartmentID
                ' condition, because that condition refers to a column of the joined table.
                Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
        
                Dim wc As WhereClause = Me.CreateWhereClause()

                ' A where clause with RunQuery off means no query should be made. The table then
                ' shows only new rows, and both totals are forced to 0 so BindPaginationControls
                ' disables Last and Next.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
          
                    Dim alist As New ArrayList(0)
          
                    ' An empty typed array rather than Nothing, so AddNewRecords can copy it and
                    ' DataBind still binds rows.
                    Me.DataSource = DirectCast(alist.ToArray(GetType(PositionsRecord)), PositionsRecord())
          
                    ' Add records to the list if needed.
          
                    Me.AddNewRecords()

                    ' Set the TotalRecords to 0 
          
                    Me._TotalRecords = 0
          
                    Me._TotalPages = 0
                    Exit Sub
                End If

                '  Compose the orderby 
        
                Dim sortOrder As OrderBy = CreateOrderBy()
    
                ' Get the pagesize from the pagesize control.
      
                Me.GetPageSize()

                              
                ' Get the total number of records to be displayed.
      
                If Me.DisplayLastPage Then
                    Dim totalRecordCount As Integer
                    ' A cached total is reused, and only a negative cache triggers a count with
                    ' fresh join and where clauses built from the same filters.
                    totalRecordCount = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    ' Last page index is the page count minus one. For example, 23 records at 10
                    ' per page give ceil(2.3) = 3, so index 2. With 0 records the result is -1,
                    ' which the next check raises to 0.
                    Me.PageIndex = CInt(Math.Ceiling(CDbl(totalRecordCount) / Me.PageSize)) - 1
                End If

                ' Make sure PageIndex - the index of the page to be displayed - is within bounds.
      
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
      
                ' Make sure PageSize is a positive number.
      
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' We may have to combine the records from the database with new records of this
        
                ' record type that have not been saved to the database yet.
        
                Dim newRecordList As ArrayList
        
                ' While blank rows are being added, the rows already on screen are kept as they
                ' are instead of re-queried, so values typed into them survive the extra postback.
                If Me.AddNewRecord > 0 Then

                    ' First extract any changed records from the current page.
          
                    newRecordList = New ArrayList()
          
                    Dim recCtl As PositionsTableControlRow
          
                    For Each recCtl In Me.GetRecordControls()
            
                        ' Only existing rows are collected here. Rows for new records are rebuilt
                        ' afterwards by AddNewRecords from the repeater.
                        If Not recCtl.IsNewRecord Then
              
                            ' GetRecord loads the row's record, and GetUIData copies the edited
                            ' control values into it before it is kept.
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
              
                            newRecordList.Add(recCtl.DataSource)
                            ' UIData runs parallel to DataSource by index. DataBind passes
                            ' UIData(rowIndex) to each row as PreviousUIData, so the order of the
                            ' two Add calls must match.
                            Me.UIData.Add(recCtl.PreservedUIData())
            
                        End If
          
                    Next
                End If

                ' Fetch all the records that fit the current filter criteria.
        
                If Me.AddNewRecord > 0 Then
          
                    Me.DataSource = DirectCast(newRecordList.ToArray(GetType(PositionsRecord)), PositionsRecord())
        
                Else
                    ' Normal path: fetch only the requested page with the current join, filters
                    ' and sort order.
                    Me.DataSource = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
        
                End If

                ' If the page is empty, show the last page instead.
        
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
          
                    Me.DisplayLastPage = True
          
                    Me.LoadData()
          
                    Exit Sub
        
                End If

                ' Add any new records.
        
                Me.AddNewRecords()

            Catch ex As Exception
        
                ' The rethrown exception carries the inner exception's message as well.
                ' Control_PreRender catches it and shows it as an alert.
                Dim msg As String = ex.Message
        
                If Not ex.InnerException Is Nothing Then
          
                    msg += " InnerException: " + ex.InnerException.Message
        
                End If
        
                Throw New Exception(msg, ex.InnerException)
      
            End Try
    
        End Sub
    
        ' Get the filters' data for the table.
        Public Overridable Function GetRecords(ByVal join As BaseFilter, _
                                    ByVal where As WhereClause, _
                                    ByVal orderBy As OrderBy, _
                                    ByVal pageIndex As Integer, _
                                    ByVal pageSize As Integer) As PositionsRecord()
            ' Get the columns to be selected for this join
            Dim _selectedColumns As ColumnList = New ColumnList
            If _selectedColumns.Count = 0 Then
                ' Fetches one page through the table class using the join, where clause and sort
                ' built by LoadData.
                Return BasePositionsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                Dim tbl As PositionsTable = New PositionsTable
                tbl.SelectedColumns.Clear()
                tbl.SelectedColumns.AddRange(_selectedColumns)

                orderBy.ExpandForeignKeyColums = False

                Dim list As ArrayList = tbl.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
                Return CType(list.ToArray(GetType(PositionsRecord)), PositionsRecord())
            End If
        End Function
    
        ' Count the filters' data for the table.
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, _
                                        ByVal where As WhereClause) As Integer
            ' Get the columns to be selected for this join.
            Dim _selectedColumns As ColumnList = New ColumnList
            If _selectedColumns.Count = 0 Then
                ' Counts all matching positions with the same join and where clause. LoadData uses
                ' this to locate the last page.
                Return BasePositionsTable.GetRecordCount(join, where)
            Else
                Dim tbl As PositionsTable = New PositionsTable
                tbl.SelectedColumns.Clear()
                tbl.SelectedColumns.AddRange(_selectedColumns)
                Return CInt(tbl.GetRecordListCount(join, where.GetFilter, Nothing, Nothing))
            End If
        End Function

    
        ''' <summary>
        ''' Binds every row and then sets each row's tick box from the pending hidden-field lists or
        ''' the database. It also refreshes the pagination, filter and button controls, so it must
        ''' run after LoadData has set DataSource.
        ''' </summary>
        Public Overrides Sub DataBind()
      
            ' The DataBind method binds each of the row instances.
            ' It also disables and enables the paging and sort controls.

      
            MyBase.DataBind()

            ' Drops this control's filter, sort, paging and deleted-id entries from session once
            ' binding starts.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
      
            If Me.DataSource Is Nothing Then
                ' With no data source, neither the rows nor any of the Set methods below are
                ' bound.
                Return
            End If
        
            ' Setup the pagination controls.

            Me.BindPaginationControls()

            ' If a server side table exists
            Dim rep As System.Web.UI.WebControls.Repeater = _
                     CType( _
                           BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater") _
                       , System.Web.UI.WebControls.Repeater _
                    )
            ' Without the repeater nothing is bound, and the Set methods for the filters and
            ' buttons are skipped too.
            If rep Is Nothing Then
                Exit Sub
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' Prepare javascript array of select status to optimize client state 
            Dim strDepartmentsTableControlRowID As String = GetParentControlPrimaryKey()
           
            Dim MaintainValuesAddValues As New ListItemCollection()
            Dim MaintainValuesRemoveValues As New ListItemCollection()
            ' The two lists hold position/department pairs the user has ticked (add) or unticked
            ' (remove) but not yet saved.
            GetValuesFromHiddenVariable(MaintainValuesAddValues, MaintainValuesRemoveValues)

            Dim rowIndex As Integer = 0

            Dim elem As RepeaterItem
            For Each elem In rep.Items
                Dim TableRow As PositionsTableControlRow = CType(elem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
          
                ' Rows are matched to records purely by position. Repeater item n shows
                ' DataSource(n), which is why UIData must be kept in the same order.
                TableRow.DataSource = Me.DataSource(rowIndex)
                If Me.UIData.Count > rowIndex Then
                    TableRow.PreviousUIData = Me.UIData(rowIndex)
                End If
          
                TableRow.DataBind()
                        
                Dim strTableRowID As String = TableRow.GetRecord().ID0.ToString()
           
                Dim SelectRow1AlreadyContained As Boolean = False
                If Not (IsNothing(MaintainValuesAddValues)) Then
                    For Each item As ListItem In MaintainValuesAddValues
                        Dim XmlRecordKey As String = item.ToString()
                        ' Each pending entry reads "positionKeyXml;departmentKeyXml". Both ID
                        ' values must match this row and this department. The remove list is
                        ' checked after the add list, so a pair found in both ends up unticked.
                        Dim ArrayRecordKey() As String = XmlRecordKey.Split(New Char() {";"c})
                        If strTableRowID = KeyValue.XmlToKey(ArrayRecordKey(0)).ColumnValueByName("ID") AndAlso strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID") Then
                            TableRow.SelectRow1.Checked = True
                            SelectRow1AlreadyContained = True
                        End If
                    Next
                End If
                If Not (IsNothing(MaintainValuesRemoveValues)) Then
                    For Each item As ListItem In MaintainValuesRemoveValues
                        Dim XmlRecordKey As String = item.ToString()
                        Dim ArrayRecordKey() As String = XmlRecordKey.Split(New Char() {";"c})
                        If strTableRowID = KeyValue.XmlToKey(ArrayRecordKey(0)).ColumnValueByName("ID") AndAlso strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID") Then
                            TableRow.SelectRow1.Checked = False
                            SelectRow1AlreadyContained = True
                        End If
                    Next
                End If
                ' With no pending change for this row, the tick reflects the database: ticked when
                ' at least one JobOpenings row links this department and position. This costs one
                ' count query per displayed row.
                If Not (SelectRow1AlreadyContained) Then
                    Dim existsInDatabaseWhere As New WhereClause()
                    Dim existsInDatabaseJoinFilter As New CompoundFilter()
                    existsInDatabaseWhere.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, strDepartmentsTableControlRowID)
                    existsInDatabaseWhere.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, strTableRowID)
                    If (BaseJobOpeningsTable.GetRecordCount(existsInDatabaseJoinFilter, existsInDatabaseWhere) > 0) Then
                        TableRow.SelectRow1.Checked = True
                    Else
                        TableRow.SelectRow1.Checked = False
                    End If
                End If
                       
                ' Rows queued for deferred deletion stay in the repeater but are hidden until
                ' SaveData deletes them.
                TableRow.Visible = Not (Me.InDeletedRecordIds(TableRow))
          
                rowIndex += 1
            Next
      
            ' Only the first repeater item is examined (Exit For). Its Photo1 and Title1 IDs are
            ' the same in every item, so one row is enough to tell InitializeDuplicateItems which
            ' controls repeat.
            Dim duplicateIds As New ArrayList()
      
            For Each elem In rep.Items
                Dim TableRow As PositionsTableControlRow = CType(elem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
          
                duplicateIds.Add(TableRow.Photo1.ID)
          
                duplicateIds.Add(TableRow.Title1.ID)
          
                Exit For
            Next
              
            MyBase.InitializeDuplicateItems(duplicateIds)

            ' Call the Set methods for each controls on the panel
            Me.SetOrderSort1()
            Me.SetSearchText()
            Me.SetShowSelectedFilterLabel()
            Me.SetSortByLabel1()
            Me.SetTitleFilter()
            Me.SetTitleLabel1()
            Me.SetNewButton()
            Me.SetRefreshButton()
            Me.SetResetButton()
            Me.SetSaveButton()
            Me.SetSearchButton()
            Me.SetActions1Button()
            Me.SetFilterButton1()
            Me.SetFilters1Button()
            Me.SetShowSelectedFilter()
            ' SetFormulaControls is an empty hook here, so a subclass can set formula-driven
            ' controls after the standard ones are bound.
            Me.SetFormulaControls()
            Me.SetFilters1Button()

        End Sub

        Public Overridable Sub SetFormulaControls()
        End Sub
    
        ''' <summary>
        ''' This makes sure that the button that initiates the data save
        '''   is is recognized as a postback control.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
      
            ' Called on every PreRender, so the SaveButton is registered as a postback trigger on
            ' each request.
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"))
        End Sub

        ''' <summary>
        ''' Evaluates a formula in the context of a record and this control, then optionally formats
        ''' the result. Every shorter overload funnels into this one.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                       ByVal format As String, _
                                       ByVal variables As IDictionary(Of String, Object), _
                                       ByVal includeDS As Boolean, _
                                       ByVal e As FormulaEvaluator) As String

            If (e Is Nothing) Then
                ' No evaluator supplied means a new one for this call, with no data source passed
                ' to its constructor.
                e = New FormulaEvaluator(Nothing)
            End If
            ' Clearing first matters when a caller passes in an evaluator it reuses, so variables
            ' from an earlier formula do not carry over.
            e.Variables.Clear()
      
            If (Not variables Is Nothing) Then
                Dim varEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While (varEnum.MoveNext())
                    e.Variables.Add(varEnum.Current.Key, varEnum.Current.Value)
                End While
            End If
            ' The record the formula reads its fields from. It may be Nothing, as with the
            ' one-argument overload used in Control_Init.
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
      
            Dim value As Object = e.Evaluate(formula)
    
            ' A null result becomes an empty string, which the callers in Control_Init treat as
            ' "no value".
            If (value Is Nothing) Then
                Return ""
            ElseIf ((Not String.IsNullOrEmpty(format))) Then
                ' Formatting is applied only if the formula does not already contain a Format(
                ' call. When it does, the value falls through to plain ToString.
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If

            Return value.ToString()
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                       ByVal format As String, _
                                       ByVal variables As IDictionary(Of String, Object), _
                                       ByVal includeDS As Boolean) As String
            ' Forwards with no evaluator, so the main overload creates one for this call.
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                       ByVal format As String, _
                                       ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                       ByVal format As String) As String
            ' Formats with the given format string but passes no variables.
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                       ByVal variables As IDictionary(Of String, Object), _
                                       ByVal e As FormulaEvaluator) As String
            ' Passes format as Nothing, so the result is returned with ToString and never
            ' formatted.
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            ' Used by Control_Init for the URL("Title") and "--Included--" formulas, evaluated
            ' without a record.
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        

        ''' <summary>
        ''' Removes all filtering and resets the sort order to it's default order.
        ''' </summary>
    
        Public Overridable Sub ResetControl()
      
            ' Clears the three dropdown selections and the search text. The session copies are
            ' left alone; DataBind's ClearControlsFromSession removes those.
            Me.TitleFilter.ClearSelection()
      
            Me.OrderSort1.ClearSelection()
      
            Me.ShowSelectedFilter.ClearSelection()
      
            Me.SearchText.Text = ""
      
            ' The sort then reverts to the one stored in session if there is one, otherwise to a
            ' fresh OrderBy.
            Me.CurrentSortOrder.Reset()
            If (InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
                  
            ' Filtering changes the result set, so paging restarts at the first page.
            Me.PageIndex = 0
      
        End Sub

        Public Overridable Sub ResetPageControl()
      
            ' Used when only the paging position must restart and the filters stay.
            Me.PageIndex = 0
      
        End Sub
    
        Protected Overridable Sub BindPaginationControls()
        
            ' Setup the pagination controls.

            ' Bind the buttons for PositionsTableControl pagination.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = 0.ToString()
            End If

            Me.Pagination.PageSize.Text = PageSize.ToString()
      
            ' First and Previous are disabled on page index 0.
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      
            ' A negative total means the count was never taken, and Last stays enabled without
            ' running a count. Otherwise Last is disabled on the final index; with 3 pages that is
            ' index 2.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
      
            ' Next follows the same three cases as Last.
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
      
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
      
        End Sub

        ''' <summary>
        ''' Looks for DepartmentsRecordControl anywhere on the page and returns its record's ID0 as
        ''' text. The result is "" when the control or record is missing or the record is not
        ''' created yet. The filter, join, DataBind and SaveData all compare against this value.
        ''' </summary>
        Public Overridable Function GetParentControlPrimaryKey() As String

            Dim parentControl As DepartmentsRecordControl = CType( _
                    BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "DepartmentsRecordControl"), DepartmentsRecordControl)
            Dim parentTableControlRecordId As String = ""
            If Not (IsNothing(parentControl)) AndAlso Not (IsNothing(parentControl.GetRecord())) AndAlso parentControl.GetRecord().IsCreated Then
                parentTableControlRecordId = parentControl.GetRecord().ID0.ToString()
            End If

            Return parentTableControlRecordId

        End Function

        ''' <summary>
        ''' Throws away this department's pending tick and untick entries in both hidden fields and
        ''' keeps entries for other departments. Search, filter, reset and refresh call it, so
        ''' unsaved tick changes are discarded when the view changes.
        ''' </summary>
        Public Overridable Sub DeleteValuesFromHiddenVariable()
            Dim strDepartmentsTableControlRowID As String = GetParentControlPrimaryKey()
           
            Dim MaintainValuesAddValues As New ListItemCollection()
            Dim MaintainValuesRemoveValues As New ListItemCollection()
            ' These lookups search from the page, whereas GetValuesFromHiddenVariable finds the
            ' same fields as direct children of this control.
            Dim MaintainValuesAdd As HtmlInputHidden = CType(Page.FindControlRecursively("_AddValuesPositionsTableControl"), HtmlInputHidden)
            Dim MaintainValuesRemove As HtmlInputHidden = CType(Page.FindControlRecursively("_RemoveValuesPositionsTableControl"), HtmlInputHidden)

            Dim objSerializerAdd As New System.Web.Script.Serialization.JavaScriptSerializer()
            ' The converter registered here lets the JSON in the hidden fields be read and written
            ' as a ListItemCollection.
            objSerializerAdd.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})

            If Not (IsNothing(MaintainValuesAdd)) Then
                MaintainValuesAddValues = objSerializerAdd.Deserialize(Of ListItemCollection)(MaintainValuesAdd.Value)
            End If

            If Not (IsNothing(MaintainValuesRemove)) Then
                MaintainValuesRemoveValues = objSerializerAdd.Deserialize(Of ListItemCollection)(MaintainValuesRemove.Value)
            End If

            Dim MaintainValuesNewAddValues As New ListItemCollection()
            Dim MaintainValuesNewRemoveValues As New ListItemCollection()

            If Not (IsNothing(MaintainValuesAddValues)) Then
                For Each item As ListItem In MaintainValuesAddValues
                    Dim XmlRecordKey As String = item.ToString()
                    Dim ArrayRecordKey() As String = XmlRecordKey.Split(New Char() {";"c})
                    ' The second part of an entry is the department key. An entry is kept only
                    ' when that department differs from the one shown now.
                    If Not (strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID")) Then
                        MaintainValuesNewAddValues.Add(item)
                    End If
                Next
            End If

            If Not (IsNothing(MaintainValuesRemoveValues)) Then
                For Each item As ListItem In MaintainValuesRemoveValues
                    Dim XmlRecordKey As String = item.ToString()
                    Dim ArrayRecordKey() As String = XmlRecordKey.Split(New Char() {";"c})
                    If Not (strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID")) Then
                        MaintainValuesNewRemoveValues.Add(item)
                    End If
                Next
            End If

            ' An emptied list is written as "" rather than as serialized empty JSON.
            If MaintainValuesNewRemoveValues.Count > 0 Then
                MaintainValuesRemove.Value = objSerializerAdd.Serialize(MaintainValuesNewRemoveValues)
            Else
                MaintainValuesRemove.Value = ""
            End If
            If MaintainValuesNewAddValues.Count > 0 Then
                MaintainValuesAdd.Value = objSerializerAdd.Serialize(MaintainValuesNewAddValues)
            Else
                MaintainValuesAdd.Value = ""
            End If
            ' Forces Control_PreRender to reload, so the ticks are recomputed from the database
            ' without the discarded entries.
            DataChanged = True

        End Sub

        ''' <summary>
        ''' Both arguments are ByRef and are replaced by what the hidden fields deserialize to.
        ''' Callers therefore check them for Nothing before looping over them.
        ''' </summary>
        Public Overridable Sub GetValuesFromHiddenVariable(ByRef addVar As ListItemCollection, ByRef removeVar As ListItemCollection)
            
            Dim objSerializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            objSerializer.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})

            ' FindControl here searches only this control's naming container, not the whole page.
            Dim MaintainValuesAdd As HtmlInputHidden = CType(FindControl("_AddValuesPositionsTableControl"), HtmlInputHidden)
            addVar = objSerializer.Deserialize(Of ListItemCollection)(MaintainValuesAdd.Value)

            Dim MaintainValuesRemove As HtmlInputHidden = CType(FindControl("_RemoveValuesPositionsTableControl"), HtmlInputHidden)
            removeVar = objSerializer.Deserialize(Of ListItemCollection)(MaintainValuesRemove.Value)
        
        End Sub
    
        ''' <summary>
        ''' Writes pending tick changes for the current department as JobOpenings inserts and
        ''' deletes. It then deletes queued rows, saves visible rows, and marks the control for
        ''' reload. SaveButton_Click calls it inside a transaction and rolls back if it throws.
        ''' </summary>
        Public Overridable Sub SaveData()
        'save added and removed items to table DataBase
            Dim valueAdd As New ListItemCollection()
            Dim valueRemove As New ListItemCollection()
            GetValuesFromHiddenVariable(valueAdd, valueRemove)
            Dim dataChangedVar As String = CType(HttpContext.Current.Session("SelectRow1DataChanged"), String)
            Dim strDepartmentsTableControlRowID As String = ""
            Dim strPositionsTableControlRowID As String = ""
            Dim ArrayRecordKey() As String
            Dim addValue As ListItem
            Dim whereExistsInDatabase As WhereClause
            Dim existsInDatabaseJoinFilter As CompoundFilter
            Dim TheJobOpeningsRecord As JobOpeningsRecord
            Dim removeValue As ListItem
            ' The JobOpenings writes happen only when the session value SelectRow1DataChanged is
            ' present and equals the string "True".
            If Not (String.IsNullOrEmpty(dataChangedVar)) Then
                If dataChangedVar.Equals("True") Then
                    strDepartmentsTableControlRowID = GetParentControlPrimaryKey()
                    'ADD RELATED RECORD
                    Try
                        If Not (IsNothing(valueAdd)) Then
                            For Each addValue In valueAdd
                                Dim XmlRecordKey As String = addValue.ToString()
                                ArrayRecordKey = XmlRecordKey.Split(New Char() {";"c})
                                ' The first part of the entry is the position key. Its ID becomes
                                ' the JobPosition value of the JobOpenings record.
                                strPositionsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(0).ToString()).ColumnValueByName("ID")
                                ' Entries for other departments are left for when that department
                                ' is shown.
                                If (strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID")) Then
                                    ' Get existing records from JobOpenings table if exists
                                    whereExistsInDatabase = New WhereClause()
                                    existsInDatabaseJoinFilter = New CompoundFilter()
                                    whereExistsInDatabase.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, strDepartmentsTableControlRowID)
                                    whereExistsInDatabase.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, strPositionsTableControlRowID)
                                    ' A record is inserted only if no JobOpenings row already
                                    ' links this department and position. Repeated ticks of the
                                    ' same pair therefore never produce a second link.
                                    If (BaseJobOpeningsTable.GetRecordCount(existsInDatabaseJoinFilter, whereExistsInDatabase) = 0) Then
                                        TheJobOpeningsRecord = New JobOpeningsRecord()
                                        ' Columns are looked up by name, and Parse assigns the ID
                                        ' text to JobPosition and DepartmentID before the new
                                        ' record is saved.
                                        TheJobOpeningsRecord.Parse(strPositionsTableControlRowID, TheJobOpeningsRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition"))
                                        TheJobOpeningsRecord.Parse(strDepartmentsTableControlRowID, TheJobOpeningsRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID"))
                                        TheJobOpeningsRecord.Save()
                                    End If
                                End If
                            Next
                        End If

                        'REMOVE RELATED RECORD
                        If Not (IsNothing(valueRemove)) Then
                            For Each removeValue In valueRemove
                                Dim XmlRecordKey As String = removeValue.ToString()
                                ArrayRecordKey = XmlRecordKey.Split(New Char() {";"c})
                                strPositionsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(0).ToString()).ColumnValueByName("ID")
                                If (strDepartmentsTableControlRowID = KeyValue.XmlToKey(ArrayRecordKey(1)).ColumnValueByName("ID")) Then
                                    ' Build the key of the record to delete
                                    Dim theRecordId As New KeyValue()
                                    theRecordId.AddElement(JobOpeningsTable.Instance.DepartmentIDColumn.InternalName, strDepartmentsTableControlRowID)
                                    theRecordId.AddElement(JobOpeningsTable.Instance.JobPositionColumn.InternalName, strPositionsTableControlRowID)
                                    ' Get existing records from JobOpenings table if exists
                                    whereExistsInDatabase = New WhereClause()
                                    existsInDatabaseJoinFilter = New CompoundFilter()
                                    whereExistsInDatabase.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, strDepartmentsTableControlRowID)
                                    whereExistsInDatabase.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, strPositionsTableControlRowID)
                                    ' Only one ID0 is fetched (limit 1). When several rows link
                                    ' the same pair, each remove entry deletes just the first of
                                    ' them.
                                    Dim existsInDatabaseArray() As String = BaseJobOpeningsTable.GetValues(JobOpeningsTable.Instance.ID0Column, whereExistsInDatabase, Nothing, 1)
                                    ' The array is indexed only after the count shows at least one
                                    ' matching row, so an untick with no stored link does nothing.
                                    If (BaseJobOpeningsTable.GetRecordCount(existsInDatabaseJoinFilter, whereExistsInDatabase) > 0) Then
                                        theRecordId.AddElement(JobOpeningsTable.Instance.ID0Column.InternalName, existsInDatabaseArray(0))
                                        BaseJobOpeningsTable.DeleteRecord(theRecordId)
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' Failures are shown as an alert and rethrown, so a caller such as
                        ' SaveButton_Click rolls back instead of committing what was written
                        ' before the failure.
                        Page.ErrorOnPage = True
                        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                        Throw
                    Finally
                    End Try
                End If
                ' The flag is reset, and this department's pending entries are cleared, whenever
                ' the flag was present and no write failed.
                HttpContext.Current.Session.Remove("SelectRow1DataChanged")
                HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
                ' Once the entries are written, removing them from the hidden fields makes
                ' DataBind read the ticks from JobOpenings again.
                Me.DeleteValuesFromHiddenVariable()
            End If

        ' Save the data for each of the row instances.
        '   NOTE 1: The order of the SaveData call matters.
        '     If a row instance deletes the record used by another row instance
        '     then SaveData must be called first for the row that uses the 
        '     record before it is used by another row.

        ' NOTE 2: The order of the SaveData calls matters.
        ' 1. Call SaveData for all row instances that Delete the related record.
        ' 2. Call SaveData for all row instances that Update the related record.
        ' 3. Call SaveData for all row instances that Insert the related record.
        ' The row instances that delete records will be processed before those that 
        '   change or add values to existing records.

            ' 1. Call SaveData for all row instances that Delete the related record.
            Dim recCtl As PositionsTableControlRow
            ' Rows queued for deletion are deleted, visible rows are saved, and rows that are
            ' hidden but not queued are skipped.
            For Each recCtl In Me.GetRecordControls()
            
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
            
                ElseIf recCtl.Visible Then
            
                    ' 2. Call SaveData for all row instances that Update and 3. ...Insert the related record.
                    recCtl.SaveData()
            
                End If
            
            Next
                
            ' DataChanged and ResetData make Control_PreRender reload. ResetData also stops
            ' AddNewRecords from re-collecting rows typed before the save.
            Me.DataChanged = True
            Me.ResetData = True


            For Each recCtl In Me.GetRecordControls()
            
                ' After saving, no row counts as new, so a second save does not insert them again.
                recCtl.IsNewRecord = False
            
            Next
                
            ' The deletions are done, so the queue is emptied and the hidden rows are not deleted
            ' twice.
            Me.DeletedRecordIds = Nothing
                
        End Sub
          
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter

            ' Starts as an empty compound filter, which adds no join.
            Dim join As New CompoundFilter()

            If Page IsNot Nothing Then
                Dim parentRecordId As String = GetParentControlPrimaryKey()
                ' The join from position ID0 to JobOpenings.JobPosition is added under the same
                ' two conditions that make CreateWhereClause filter on JobOpenings.DepartmentID: a
                ' selected ShowSelectedFilter value and a known department.
                If (Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter)) AndAlso Not (String.IsNullOrEmpty(parentRecordId)) Then
                    join.AddJoin(BasePositionsTable.ID0, Nothing, BaseJobOpeningsTable.JobPosition, Nothing)
                End If
            End If

            Return join

        End Function

        Public Overridable Function CreateOrderBy() As OrderBy

            ' The sort order is not built here. It is the CurrentSortOrder kept by the sort
            ' dropdown handler and restored from session or view state.
            Return CurrentSortOrder

        End Function

        Public Overridable Function CreateWhereClause() As WhereClause

            ' Clears the table's InnerFilter before a new where clause is built for this request.
            PositionsTable.Instance.InnerFilter = Nothing
            Dim where As New WhereClause()

        ' Compute the mainSearchClause
        ' Create a search group for main search
        
        
            Dim searchPerformed As Boolean = False
            Dim searchNotPerformed As Boolean = False
            '-	-	BEGIN  Search text -	-	
            If Utils.MiscUtils.IsValueSelected(Me.SearchText) Then
            ' If searchText has hint text, set it to an empty string 
                If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                    Me.SearchText.Text = ""
                Else
                    If Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                        Me.SearchText.Text = ""
                    Else
                        ' A suggestion picked from autocomplete may carry "..." at either end. The
                        ' leading dots are cut off.
                        If Me.SearchText.Text.StartsWith("...") Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                        End If
                        ' For trailing dots the possibly cut last word is dropped too. "Senior
                        ' Sales Man..." becomes "Senior Sales Man", the scan back stops at the
                        ' space at index 12, and the search uses "Senior Sales".
                        If Me.SearchText.Text.EndsWith("...") Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                            Dim truncPos As Integer = Me.SearchText.Text.Length - 1
                            Do While truncPos > 0 AndAlso Not (Char.IsWhiteSpace(Me.SearchText.Text.Chars(truncPos)))
                                truncPos = truncPos - 1
                            Loop
                            ' When no space is found after the first character, the text keeps its
                            ' last word.
                            If truncPos > 0 Then
                                Me.SearchText.Text = Me.SearchText.Text.Substring(0, truncPos)
                            End If
                        End If
                    End If
                End If
                Dim paramSearchText As String = Utils.MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText))
                If Utils.MiscUtils.IsValueSelected(Me.SearchText) Then
                    Dim whereSearchText As New WhereClause()
                    Dim columns As New ColumnList()
                    ' The search term must be contained in Title or Image. The two tests are ORed
                    ' together and the group is ANDed with the other filters.
                    columns.Add(PositionsTable.Title0, True)
                    columns.Add(PositionsTable.Image, True)
                  
                    For Each col As BaseColumn In columns
                        whereSearchText.iOR(col, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText)), True, False)
                    Next
                    where.iAND(whereSearchText)
                End If
            End If
        
            '-	-	END  Search text -	-	
            '-	-	BEGIN  Title -	-	
            If Utils.MiscUtils.IsValueSelected(Me.TitleFilter) Then
                searchPerformed = True
            
                ' First counts how many titles are selected.
                Dim count As Integer = 0
                Dim li As ListItem
                For Each li In Me.TitleFilter.Items
                    If li.Selected Then
                        count = count + 1
                    End If
                Next
                Dim whereTitle As New WhereClause()
                For Each li In Me.TitleFilter.Items
                    If li.Selected Then
                        ' When more than one item is selected, the "--ANY--" and
                        ' "--PLEASE_SELECT--" placeholders are deselected so they are not matched
                        ' as titles. With {"--ANY--", "Clerk"} selected, count is 2 and only Clerk
                        ' is used.
                        If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
                            If count > 1 Then
                                li.Selected = False
                            End If
                        End If
                    End If
                    If li.Selected Then
                        ' Each remaining selected title adds an exact-match test, and the tests
                        ' are ORed together.
                        whereTitle.iOR(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                    End If
                Next
                where.iAND(whereTitle)
            End If
        
            '-	-	END  Title -	-	
        
            If Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter) Then
                Dim parentTableControlRecordId As String = Me.GetParentControlPrimaryKey()
                ' The department condition is skipped when the department record is not created.
                ' CreateCompoundJoinFilter then adds no join either.
                If Not (String.IsNullOrEmpty(parentTableControlRecordId)) Then
                    where.iAND(BaseJobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, parentTableControlRecordId, False, False)
                End If
            End If


            Return where
        
        End Function

        ''' <summary>
        ''' Builds the where clause for autocomplete requests from the passed text and the session
        ''' copies of the filters, not from the controls. Unlike the parameterless overload, it adds
        ''' no department condition.
        ''' </summary>
        Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
            PositionsTable.Instance.InnerFilter = Nothing
            Dim where As New WhereClause()
            'Create a search group for main search
            Dim searchPerformed As Boolean = False
            Dim searchNotPerformed As Boolean = False
            ' The page path stored by SaveControlsToSession_Ajax becomes part of the session key
            ' used to read the title selection.
            Dim url As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
            '-	-	BEGIN  Search text -	-	
            If Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
                ' Auto type logic 
                Dim search As String = searchText
                If searchText.StartsWith("...") Then
                    search = searchText.Substring(3, searchText.Length - 3)
                End If
                ' Same trailing "..." handling as the parameterless overload: the possibly cut
                ' last word is dropped when a space exists after the first character.
                If search.EndsWith("...") Then
                    search = search.Substring(0, search.Length - 3)
                    Dim truncPos As Integer = search.Length - 1
                    Do While truncPos > 0 AndAlso Not (Char.IsWhiteSpace(search.Chars(truncPos)))
                        truncPos = truncPos - 1
                    Loop
                    If truncPos > 0 Then
                        search = search.Substring(0, truncPos)
                    End If
                End If
                search = search.Trim()
                If Utils.MiscUtils.IsValueSelected(search) Then
                    'Compute the mainSearchClause
                    ' Create a search group for main search
                    Dim whereSearchText As New WhereClause()
                    ' In this mode a column matches if it starts with the term, or contains
                    ' AutoTypeAheadWordSeparators followed by the term. Both tests run for Title
                    ' and Image, all ORed together.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
              
                        Dim columnsStart As New ColumnList()
                        columnsStart.Add(PositionsTable.Title0, True)
                        columnsStart.Add(PositionsTable.Image, True)
                        For Each col As BaseColumn In columnsStart
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.Starts_With, search, True, False)
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & search, True, False)
                        Next
                    Else
                        Dim columns As New ColumnList()
                        columns.Add(PositionsTable.Title0, True)
                        columns.Add(PositionsTable.Image, True)
                        For Each col As BaseColumn In columns
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.Contains, search, True, False)
                        Next
                    End If
                    where.iAND(whereSearchText)
                End If
            End If
            '-	-	END  Search text -	-	
            '-	-	BEGIN  Title -	-	
            Dim selectedTitle As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + url + "TitleFilter_Ajax"), String)
            If Utils.MiscUtils.IsValueSelected(selectedTitle) Then
                searchPerformed = True
                If Not IsNothing(selectedTitle) Then
                    ' As in Control_Init, the empty piece before the first comma is skipped, and
                    ' each remaining title adds an exact-match test ORed into whereTitle.
                    Dim values() As String = selectedTitle.Split(",")
                    Dim indx As Integer = 0
                    Dim whereTitle As New WhereClause()
                    Dim val As String
                    For Each val In values
                        If indx = 0 AndAlso val.ToString.Equals("") Then
                            Continue For
                        End If
                        whereTitle.iOR(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, val, False, False)
                        indx = indx + 1
                    Next
                    where.iAND(whereTitle)
                End If
            End If
            '-	-	END  Title -	-	        
            Return where
        End Function


        ''' <summary>
        ''' Returns up to count sorted suggestion strings for the search box. Each fetched position
        ''' is tried on Title first and then Image, and FormatSuggestions turns the matched text
        ''' into a short snippet. A record yields at most one suggestion.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(prefixText As String, count As Integer) As String()
            Dim formatedSuggestionsList As New ArrayList()
            Dim where As WhereClause
            Dim selectedRecord As PositionsRecord
            Dim recordList As PositionsRecord()
            Dim retArr() As String
            Dim fKey As String
            Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()

            Dim result As New ArrayList()

            ' A count of 0 is treated as a request for 10 suggestions.
            If count = 0 Then
                count = 10
            End If

            ' Get the where clause for auto type search
            where = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

            ' Fetches the first page of matches with no sort order.
            recordList = PositionsTable.GetRecords(joinFilter, where, Nothing, 0, count, count)
            selectedRecord = Nothing
      
            fKey = ""
            For Each selectedRecord In recordList
                ' Stops once enough distinct suggestions are collected. Duplicate snippets are not
                ' added, so more records may be read than suggestions returned.
                If formatedSuggestionsList.Count >= count Then
                    Exit For
                End If
                ' Null checking for the column is done in the Format function itself.
                fKey = selectedRecord.Format(PositionsTable.Title0)
                If Not fKey Is Nothing Then
                    Dim textToFormat As String = prefixText
                    ' For full-text searchable columns only the first non-excluded term of the
                    ' typed text is used for matching and highlighting.
                    If (PositionsTable.Title0.IsFullTextSearchable) Then
                        Dim fullTextExpr As New BaseClasses.Data.FullTextExpression()
                        textToFormat = fullTextExpr.GetFirstNonExcludedTerm(textToFormat)
                    End If

                    ' A case-insensitive containment test under the current culture. The Image
                    ' column is tried only when Title gives no suggestion.
                    If Not String.IsNullOrEmpty(textToFormat) AndAlso fKey.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(textToFormat.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        Dim formated As Boolean
                        formated = FormatSuggestions(textToFormat, fKey, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", formatedSuggestionsList, PositionsTable.Title0.IsFullTextSearchable)
                        If (formated) Then
                            Continue For
                        End If
                    End If

                End If

                ' Null checking for the column is done in the Format function itself.
                fKey = selectedRecord.Format(PositionsTable.Image)
                If Not fKey Is Nothing Then
                    Dim textToFormat As String = prefixText
                    If (PositionsTable.Image.IsFullTextSearchable) Then
                        Dim fullTextExpr As New BaseClasses.Data.FullTextExpression()
                        textToFormat = fullTextExpr.GetFirstNonExcludedTerm(textToFormat)
                    End If

                    If Not String.IsNullOrEmpty(textToFormat) AndAlso fKey.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(textToFormat.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                        Dim formated As Boolean
                        formated = FormatSuggestions(textToFormat, fKey, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", formatedSuggestionsList, PositionsTable.Image.IsFullTextSearchable)
                        If (formated) Then
                            Continue For
                        End If
                    End If

                End If

            Next
            formatedSuggestionsList.Sort()
            ' With no suggestions ReDim creates a zero-length array, so callers get an empty array
            ' rather than Nothing.
            ReDim retArr(formatedSuggestionsList.Count - 1)
            Array.Copy(formatedSuggestionsList.ToArray(), retArr, formatedSuggestionsList.Count)
            Return retArr
        End Function

        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, _
                                                        autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            ' Same as the full overload with HTML stripping turned off.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Adds a snippet of resultItem around prefixText to resultList and returns True only when
        ''' a new, non-empty snippet was added. AutoTypeAheadDisplayFoundText chooses where the
        ''' window sits, and columnLength caps its size.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, _
                          autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Starting point: the case-insensitive position of the prefix, or -1 when it is
            ' absent.
            Dim searchBegin As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim txtResultText As String = ""
            Dim matched As Boolean = False
            Dim found As Boolean = False
            ' In word-start mode a match not at position 0 must follow a separator. For "Assistant
            ' Store Manager" with "man", IndexOf finds 16, the separator regex matches " Man" at
            ' 15, and matched becomes True.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchBegin <> 0 Then
                Dim regExList As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (regExList.IsMatch(resultItem)) Then
                    searchBegin = regExList.Match(resultItem).Index
                    matched = True
                End If
                ' When the match does not begin on a space, the start moves back to the beginning
                ' of the non-space run that holds the separator and the prefix.
                If searchBegin >= 0 AndAlso resultItem(searchBegin).ToString() <> " " Then
                    Dim regEx As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regEx.IsMatch(resultItem) Then
                        searchBegin = regEx.Match(resultItem).Index
                        matched = True
                    End If
                End If
            End If

            Dim endOfTempResultItem As Integer
            ' Without a match at 0, a word-start match, or anywhere mode, nothing is added. For
            ' example, "ore" inside "Store" starts no word, so the method returns False.
            If searchBegin = 0 Or matched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim regExList As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If regExList.IsMatch(resultItem) Then
                            searchBegin = regExList.Match(resultItem).Index
                            matched = True
                        End If
                    End If
                    ' At-beginning mode shows text from the match onward, whole when it fits in
                    ' columnLength, otherwise cut on word boundaries going forward.
                    If Len(resultItem) - searchBegin <= columnLength Then
                        If searchBegin = 0 Then
                            txtResultText = resultItem
                        Else
                            txtResultText = resultItem.Substring(searchBegin)
                        End If
                    Else
                        txtResultText = StringUtils.GetSubstringWithWholeWords(resultItem, searchBegin, searchBegin + columnLength, StringUtils.Direction.forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' pos is half the window. For columnLength 50, pos is 25.
                    Dim pos As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        ' record text to be displayed is shorter than given length, display the whole row
                        txtResultText = resultItem
                    Else
                        ' A match near the end of the text shows the last columnLength characters,
                        ' cut on word boundaries backward.
                        If (searchBegin + Len(prefixText) >= Len(resultItem) - 1) OrElse Len(resultItem) - searchBegin < pos Then
                            ' if matched string is at the end of the record text, use the end of the record for displaying
                            txtResultText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                        Else
                            ' A match within the first pos characters shows the start of the text.
                            ' Any other match is centred with pos characters before it.
                            If searchBegin <= pos Then
                                ' matched string is at the beginning of the record text
                                txtResultText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                            Else
                                txtResultText = StringUtils.GetSubstringWithWholeWords(resultItem, searchBegin - pos, searchBegin - pos + columnLength, StringUtils.Direction.both)
                            End If
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim regEx As New Regex("\s", RegexOptions.IgnoreCase)
                    ' At-end mode ends the window at the first whitespace after the matched
                    ' prefix, or at the end of the text when there is none.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchBegin, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchBegin + 1) Else endOfMatch = searchBegin + 1
                    If (regEx.IsMatch(resultItem, endOfMatch)) Then
                        searchBegin = regEx.Match(resultItem, endOfMatch).Index
                    Else
                        searchBegin = resultItem.Length
                    End If
                    If searchBegin > Len(resultItem) Then
                        searchBegin = Len(resultItem)
                    End If
                    ' When that end lies within columnLength, the text from the start is shown.
                    ' Otherwise the columnLength characters before it are shown, cut backward on
                    ' word boundaries.
                    If searchBegin <= columnLength Then
                        ' record text to be displayed is shorter than given length, display the whole row
                        txtResultText = resultItem.Substring(0, searchBegin)
                    Else
                        txtResultText = StringUtils.GetSubstringWithWholeWords(resultItem, searchBegin - columnLength, searchBegin, StringUtils.Direction.backward)
                    End If
                End If

                ' The chosen window must still contain the prefix. If trimming cut it off, the
                ' method returns False without adding anything.
                endOfTempResultItem = txtResultText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

                If endOfTempResultItem < 0 Then
                    Return False
                End If

                Dim regExLineBreakEnd As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase)
                Dim eol As Integer = -1

                ' Cuts the snippet at the first line break after the match, so only the matched
                ' line is shown.
                If (regExLineBreakEnd.IsMatch(txtResultText, endOfTempResultItem)) Then
                    eol = regExLineBreakEnd.Match(txtResultText, endOfTempResultItem).Index
                End If
                If eol > -1 Then
                    txtResultText = txtResultText.Substring(0, eol)
                End If
                Dim regExLineBreakStart As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim sol As Integer = -1
                ' Searches right to left for the last line break before the match and keeps only
                ' the text after it.
                If (regExLineBreakStart.IsMatch(txtResultText, endOfTempResultItem)) Then
                    sol = regExLineBreakStart.Match(txtResultText, endOfTempResultItem).Index
                End If
                If sol > -1 Then
                    txtResultText = txtResultText.Substring(sol + regExLineBreakStart.Match(txtResultText, endOfTempResultItem).Length)

                End If

                If Not String.IsNullOrEmpty(txtResultText) Then
                    ' Identical snippets from different records are added once. A duplicate
                    ' returns False, and the caller then tries the record's next column.
                    If Not (resultList.Contains(txtResultText)) Then
                        resultList.Add(txtResultText)
                        found = True
                    End If
                End If

            End If
            Return found
        End Function

        Protected Overridable Sub GetPageSize()

            If Not (Me.Pagination.PageSize.Text.Trim() = "") Then
                Try
          
                Catch ex As Exception
          
                    ' The user has entered an invalid page size. So current page size is not changed.
          
                End Try
              
            End If
              
        End Sub
    
        ''' <summary>
        ''' Prepends rows for records not yet saved to DataSource and their preserved UI data to
        ''' UIData, keeping the two lists aligned. It expects DataSource to be an array, which
        ''' LoadData assigns before each call, and it resets AddNewRecord to 0.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
      
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New Generic.List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
      
            If Not ResetData Then
                Dim editControls As Repeater = CType( _
                            MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), _
                            Repeater)
                ' Without the repeater it returns before adding blank rows, and AddNewRecord keeps
                ' its value.
                If editControls Is Nothing Then
                    Exit Sub
                End If
                Dim recCtl As RepeaterItem
                For Each recCtl In editControls.Items
                    Dim recControl As PositionsTableControlRow = _
                      CType(recCtl.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
                    ' Only visible rows that are still new are rebuilt. Their Title1 text is the
                    ' only field parsed into the new record.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As PositionsRecord = New PositionsRecord()
              
                        If recControl.Title1.Text <> "" Then
                            rec.Parse(recControl.Title1.Text, PositionsTable.Title0)
                        End If
          
                        newUIDataList.Add(recControl.PreservedUIData())
              
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.

            Dim index As Integer = 0
            Dim count As Integer = AddNewRecord
      
            While (index < count)
                ' Each blank record is inserted at index 0. With AddNewRecord = 2 and one typed
                ' row, the list becomes blank, blank, typed, and these rows sit above the database
                ' rows.
                newRecordList.Insert(0, New PositionsRecord())
                newUIDataList.Insert(0, New Hashtable())
                index = index + 1
            End While
            AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
      
            If newRecordList.Count > 0 Then
                ' The combined list is copied into a new typed array so DataBind can index it next
                ' to UIData.
                Dim finalList As New ArrayList(Me.DataSource)
        
                finalList.InsertRange(0, newRecordList)
        
                Me.DataSource = DirectCast(finalList.ToArray(GetType(PositionsRecord)), PositionsRecord())
            End If
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
      
        End Sub
    
        ''' <summary>
        ''' New rows have no stored record, so they are never queued. Other rows are appended as
        ''' "[id]", for example turning "[7]" into "[7],[9]".
        ''' </summary>
        Public Overloads Sub AddToDeletedRecordIds(ByVal rec As PositionsTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If
      
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds += ","
            End If
      
            Me.DeletedRecordIds = Me.DeletedRecordIds + "[" & rec.RecordUniqueId & "]"

        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As PositionsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
      
            ' The brackets keep ids from matching inside longer ones, so "[1]" is not found in
            ' "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
      
        End Function

        ''' <summary>
        '''  Property for maintaining the list of deleted records.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return _DeletedRecordIds
            End Get
            Set(ByVal value As String)
                _DeletedRecordIds = value
            End Set
        End Property
    
        Public Overridable Sub SetShowSelectedFilterLabel()
      
        End Sub
    
        Public Overridable Sub SetSortByLabel1()
      
        End Sub
    
        Public Overridable Sub SetTitleLabel1()
      
        End Sub
    
        Public Overridable Sub SetOrderSort1()
      
            ' Selects the control's own value, or the session value when it has none, and rebuilds
            ' the list.
            Me.PopulateOrderSort1(Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, GetFromSession(Me.OrderSort1)), 500)
      
        End Sub
    
        Public Overridable Sub SetSearchText()
        
            ' The client handlers swap the hint text with the Search_Input and Search_InputHint
            ' CSS classes as the box gains and loses focus.
            Me.SearchText.Attributes.Add("onfocus", _
                  "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "') " & _
                  "{this.value='';this.className='Search_Input';}")

            Me.SearchText.Attributes.Add("onblur", _
                  "if(this.value=='') " & _
                  "{this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "';this.className='Search_InputHint';}")
        
        End Sub
    
        Public Overridable Sub SetTitleFilter()
      
            Dim selectedValue As String = Nothing


            If InSession(Me.TitleFilter) Then
                selectedValue = GetFromSession(Me.TitleFilter)
            End If

            ' create a ArrayList and add value 

            Dim tokenList As New ArrayList()
            ' The session copy of the title selection is comma-joined. It is split into tokens,
            ' and GetSelectedValueList combines them with the control's own selection.
            If selectedValue IsNot Nothing Then
                Dim values() As String = selectedValue.Split(",")
                For Each val As String In values
                    tokenList.Add(val)
                Next
            End If

            PopulateTitleFilter(Utils.MiscUtils.GetSelectedValueList(Me.TitleFilter, tokenList), 500)
      
            ' Builds the quick-selector popup URL through this control's and the page's URL
            ' expression handling before the encrypted query arguments are added.
            Dim reldest As String = ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
            reldest = Page.ModifyRedirectUrl(reldest, "", True)
                  
            ' Passes the target control's client id, plus encrypted values for the index field,
            ' the empty value "--ANY--", its display text and the popup redirect style.
            reldest += "?Target=" & Me.TitleFilter.ClientID & "&IndexField=" & Page.Encrypt("Title", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
            ' Clicking opens the popup and returns false so no postback happens on the click
            ' itself. The AutoPostBack flag, lower-cased, is handed to the client script.
            Me.TitleFilter.Attributes("onClick") = "initializePopupPage(this, '" & reldest & "', " & Me.TitleFilter.AutoPostBack.ToString().ToLower() & ", event); return false;"

        End Sub
    
        Public Overridable Sub SetShowSelectedFilter()
      
            ' Rebuilds the two choices and reselects the control's value or the session value.
            Me.PopulateShowSelectedFilter(Utils.MiscUtils.GetSelectedValue(Me.ShowSelectedFilter, GetFromSession(Me.ShowSelectedFilter)))
      
        End Sub
   
        

        ''' <summary>
        ''' Fills the OrderSort1 list.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Item values take the form "Column Direction", for example "Title Desc", which
            ' OrderSort1_SelectedIndexChanged splits back into a column and a direction.
            Me.OrderSort1.Items.Clear()
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
      
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
      
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
      
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Title {Txt:Ascending}"), "Title Asc"))
      
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Title {Txt:Descending}"), "Title Desc"))
            ' Selecting a value that is not in the list fails quietly, and any leftover selected
            ' value not found among the items is cleared.
            Try
                Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try
            If (Not Me.OrderSort1.SelectedValue Is Nothing) AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
                Me.OrderSort1.SelectedValue = Nothing
            End If
        End Sub
    
        ''' <summary>
        ''' Fills the TitleFilter list.
        ''' </summary>
        Protected Overridable Sub PopulateTitleFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
        
            ' Setup the WHERE clause and associated search text.
      
            Dim titleWhereClause As BaseClasses.Data.WhereClause = CreateWhereClause_TitleFilter()

            Me.TitleFilter.Items.Clear()
      
            Dim orderBy As OrderBy = New OrderBy(False, False)
                
            orderBy.Add(PositionsTable.Title0, OrderByItem.OrderDir.Asc)
                
            Dim values As String() = New String() {}
                
            ' CreateWhereClause_TitleFilter turns RunQuery off when nothing is selected, and
            ' values then stays empty.
            If titleWhereClause.RunQuery Then
            
                values = PositionsTable.GetValues(PositionsTable.Title0, titleWhereClause, orderBy, maxItems)
      
            End If

            Dim selectedValueFoundInList As ArrayList = New ArrayList()
                
            For Each value As String In values
        
                Dim lvalue As ListItem = Nothing
      
                Dim valueFormatted As String
      
                ' Boolean title values are shown as they are, and all others go through the
                ' column's Format.
                If PositionsTable.Title0.IsColumnValueTypeBoolean() Then
                    valueFormatted = value
                Else
                    valueFormatted = PositionsTable.Title0.Format(value)
                End If

                ' Make sure format returns some non-null value.
                If IsNothing(valueFormatted) Then
                    valueFormatted = ""
                End If

                ' Truncate very long items so that they don't affect 
                ' rendering of the drop-downs
                
                valueFormatted = valueFormatted.Trim()
                ' Long texts are trimmed to 50 characters plus "...". A 60-character title shows
                ' as 53 characters.
                If valueFormatted.Length > 50 Then
                    valueFormatted = valueFormatted.Substring(0, 50)
                    valueFormatted = valueFormatted + "..."
                End If

                ' If an item with the same text is already listed, show its ID in its text.
                
                lvalue = Me.TitleFilter.Items.FindByText(valueFormatted)
                ' When the display text is already listed, both the earlier and the new item get
                ' an "(ID value)" suffix, with the value cut to 38 characters.
                If Not IsNothing(lvalue) Then
                    selectedValueFoundInList.Add(valueFormatted)
                    If Not String.IsNullOrEmpty(lvalue.Value) Then
                        lvalue.Text = valueFormatted & " (ID " & lvalue.Value.Substring(0, Math.Min(lvalue.Value.Length, 38)) & ")"
                    End If
                End If

                Dim newItem As ListItem = New ListItem(valueFormatted, value)
      
                Me.TitleFilter.Items.Add(newItem)
      
                ' For duplicate display texts, make sure the display text shows the ID of the item.
                If selectedValueFoundInList _
                    .Contains(valueFormatted) AndAlso Not String.IsNullOrEmpty(value) Then
                    newItem.Text = valueFormatted & " (ID " & value.Substring(0, Math.Min(value.Length, 38)) & ")"
                End If
            Next
                
            Try
            
            Catch ex As Exception
            End Try

            Me.TitleFilter.SetFieldMaxLength(50)
                
            If Me.TitleFilter.Items.Count = 0 Then
                Me.TitleFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            End If

            ' Every listed item is selected, since the list holds exactly the chosen titles.
            For Each li As ListItem In Me.TitleFilter.Items
                li.Selected = True
            Next


        End Sub
    
        ''' <summary>
        ''' Fills the ShowSelectedFilter list.
        ''' </summary>
        Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String)
            Me.ShowSelectedFilter.Items.Clear()
            ' Two fixed choices: "--ANY--" shows all positions, and "--Included--" limits the list
            ' through the join and department condition.
            Me.ShowSelectedFilter.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:ShowAll}"), "--ANY--"))
            Me.ShowSelectedFilter.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:ShowIncluded}"), "--Included--"))
            Utils.MiscUtils.SetSelectedValue(Me.ShowSelectedFilter, selectedValue)
        End Sub
    
        ''' <summary>
        ''' Builds the query that fills the title list. It matches positions whose title equals any
        ''' value already chosen in the control or in session.
        ''' </summary>
        Public Overridable Function CreateWhereClause_TitleFilter() As WhereClause

            ' Create a where clause for the filter TitleFilter.
            ' This function is called by the PopulateTitleFilter to load the items
            ' in the TitleFilter dropdown.

            ' This function creates a where clause based on the values
            ' previously selected (saved in the session) in the TitleFilter.

            Dim whereClause As New WhereClause()

            Dim wcolumn As BaseColumn
      
            Dim isFirstTime As Boolean = False
            Dim findNulls As Boolean = False

            Dim selectedValue As String = Nothing
                        
            Dim selectedValueList As ArrayList = New ArrayList()

            If InSession(Me.TitleFilter) Then
                selectedValue = GetFromSession(Me.TitleFilter)
            End If

            ' create a ArrayList and add value 
            If selectedValue IsNot Nothing Then
                Dim values() As String = selectedValue.Split(",")
                For Each val As String In values
                    selectedValueList.Add(val)
                Next
            End If

            ' Merges the session tokens with the values selected in the control.
            selectedValueList = Utils.MiscUtils.GetSelectedValueList(Me.TitleFilter, selectedValueList)

      
            If selectedValueList Is Nothing OrElse selectedValueList.Count = 0 Then
                ' Nothing selected means no query should run, and PopulateTitleFilter falls back
                ' to the "All" item.
                whereClause.RunQuery = False
            Else
        
                For Each selectedValueItem As String In selectedValueList
                    wcolumn = PositionsTable.Title0
                    ' Each chosen value adds an exact-match Title test, and the tests are ORed
                    ' together.
                    whereClause.iOR(wcolumn, BaseFilter.ComparisonOperator.EqualsTo, selectedValueItem)
                Next
            End If
      
            Return whereClause

        End Function

    
    
        ''' <summary>
        ''' Handles the PreRender event
        ''' </summary>
    
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal param As EventArgs) Handles MyBase.PreRender
            Try
                ' Loading and binding run inside one transaction that is always ended in Finally.
                ' Errors are shown as an alert and not rethrown.
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' The table reloads only on a page refresh or after a handler set DataChanged or
                ' ResetData. When a handler failed and set ErrorOnPage, the posted values stay on
                ' screen instead.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            ' Save filter controls to values to session.
      
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
      
            Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
      
            ' Title selections are saved joined with a leading comma. "Clerk" and "Driver" become
            ' ",Clerk,Driver", which is why readers skip the empty first piece.
            Dim SelectedValues As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
            Dim selectOneValue As String = ""
            If Not SelectedValues Is Nothing Then
                For Each TitleFilter As String In SelectedValues
                    selectOneValue = selectOneValue + "," + TitleFilter
                Next
            End If
            Me.SaveToSession(Me.TitleFilter, selectOneValue)
            Me.SaveToSession(Me.ShowSelectedFilter, Me.ShowSelectedFilter.SelectedValue)
      
            If Not Me.CurrentSortOrder Is Nothing Then
                ' The sort order goes to session as XML and is read back by Control_Init,
                ' ResetControl and ResetButton_Click.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
      
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
      
            ' Deferred deletions are kept in session as well as in view state.
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
      
        End Sub

        ' Save filter controls to values to session.
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            ' The _Ajax keys are read back by the four-argument CreateWhereClause during
            ' autocomplete requests.
            Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)

            Dim SelectedValues As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
            Dim selectOneValue As String = ""
            If Not SelectedValues Is Nothing Then
                For Each TitleFilter As String In SelectedValues
                    selectOneValue = selectOneValue + "," + TitleFilter
                Next
            End If

            Me.SaveToSession("TitleFilter_Ajax", selectOneValue)
            ' Stores the page path that the four-argument CreateWhereClause uses to build its
            ' session key.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub
    
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Removes every entry SaveControlsToSession writes for this control. The _Ajax entries
            ' are not touched.
            Me.RemoveFromSession(Me.OrderSort1)
      
            Me.RemoveFromSession(Me.SearchText)
      
            Me.RemoveFromSession(Me.TitleFilter)
      
            Me.RemoveFromSession(Me.ShowSelectedFilter)
      
            Me.RemoveFromSession(Me, "Order_By")
      
            Me.RemoveFromSession(Me, "Page_Index")
      
            Me.RemoveFromSession(Me, "Page_Size")

            Me.RemoveFromSession(Me, "DeletedRecordIds")
      
        End Sub
    
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
      
            Dim orderByStr As String = CType(ViewState("PositionsTableControl_OrderBy"), String)
      
            ' An empty or missing view-state sort becomes a fresh OrderBy.
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
      
            Dim pagination As Control = Me.FindControl("Pagination")
            Dim paginationMode = ""

            ' The pagination's _Summary text box names an infinite-scrolling mode. That mode
            ' decides whether the saved page index is restored.
            If pagination IsNot Nothing Then
                Dim summary As Control = pagination.FindControl("_Summary")
                If summary IsNot Nothing Then
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationMode = "Infinite Pagination"
                    End If
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationMode = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' In "Infinite Pagination" mode the saved index is ignored. In the mobile mode a
            ' request whose query string lacks InfiIframe starts again at page 0.
            If Not paginationMode.Equals("Infinite Pagination") Then
                If (Not(CType(Page, BaseApplicationPage)).ClientQueryString.Contains("InfiIframe") AndAlso paginationMode.Equals("Infinite Pagination Mobile")) Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndexValue As String = CType(ViewState("Page_Index"), String)
                If pageIndexValue IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndexValue)
                End If
            End If

            Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)
    
            If pageSizeValue IsNot Nothing Then
                Me.PageSize = CInt(pageSizeValue)
            End If
      
            ' Restores the deferred-deletion queue, so hidden rows stay hidden and queued across
            ' postbacks.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
      
        End Sub
    
        Protected Overrides Function SaveViewState() As Object
      
            If Me.CurrentSortOrder IsNot Nothing Then
                ' Saves the sort as XML, and the paging and deletion state, before the base view
                ' state is produced. LoadViewState reads them back under the same keys.
                Me.ViewState("PositionsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            Me.ViewState("Page_Index") = Me.PageIndex
      
            Me.ViewState("Page_Size") = Me.PageSize
            ' Add items to view state.
      
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
      
            Return MyBase.SaveViewState()
      
        End Function
    
        Public Overridable Sub SetNewButton()
            Try
                Dim redirUrl As String = ""
                ' The Add Positions page opens in a popup aimed at the
                ' PositionsTableControl_PostbackTracker control.
                redirUrl = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
                redirUrl = ModifyRedirectUrl(redirUrl, "", True)
                redirUrl = Page.ModifyRedirectUrl(redirUrl, "", True)
                redirUrl += "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID, True)
                Dim targetWindow As String = ""
                targetWindow = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & redirUrl & "', true, event);"
                ' The client opens the popup and returns false, so clicking does not post back.
                ' Any failure while building the script leaves the button without it.
                Me.NewButton.Attributes("onClick") = targetWindow & "return false;"
            Catch
            End Try
        End Sub
    
        Public Overridable Sub SetRefreshButton()
            
        End Sub
   
        Public Overridable Sub SetResetButton()
            
        End Sub
    
        Public Overridable Sub SetSaveButton()
            ' Wires the client function SubmitHRefOnce to the save button, passing the localized
            ' save text.
            Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
        End Sub
    
        Public Overridable Sub SetSearchButton()
            
        End Sub
    
        Public Overridable Sub SetActions1Button()
            
        End Sub
    
        Public Overridable Sub SetFilterButton1()
            
        End Sub
    
        Public Overridable Sub SetFilters1Button()
            Dim btnFilters1Button As JobApplicationSystem.UI.IThemeButtonWithArrow = CType(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), JobApplicationSystem.UI.IThemeButtonWithArrow)
            ' The arrow image becomes a checkmark when either the title filter or the
            ' show-selected filter has a value.
            btnFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            If (Utils.MiscUtils.IsValueSelected(Me.TitleFilter)) Then
                btnFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
            If (Utils.MiscUtils.IsValueSelected(Me.ShowSelectedFilter)) Then
                btnFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
        End Sub
   
        ''' <summary>
        ''' Event handler for FirstPageImageButton.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Paging handlers only change the paging state and set DataChanged. The actual
                ' reload happens in Control_PreRender.
                Me.PageIndex = 0
                ' Show The Changes Done on Pagination Properly
                Me.DataChanged = True
            Catch ex As Exception
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        ''' <summary>
        ''' Event handler for LastPageImageButton.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' LoadData computes the last page index from the record count once this flag is
                ' set.
                Me.DisplayLastPage = True
                ' Show The Changes Done on Pagination Properly
                Me.DataChanged = True
            Catch ex As Exception
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        ''' <summary>
        ''' Event handler for NextPageImageButton.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' No upper bound is checked here. If the index passes the last page, the fetched
                ' page is empty and LoadData falls back to the last page.
                Me.PageIndex += 1
                ' Show The Changes Done on Pagination Properly
                Me.DataChanged = True
            Catch ex As Exception
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        ''' <summary>
        ''' Event handler for PageSizeButton.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                ' Show The Changes Done on Pagination Properly
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The page box is 1-based, so "3" becomes index 2. Non-numeric text throws, an
                ' alert is shown, and ErrorOnPage stops the reload.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        ''' <summary>
        ''' Event handler for PreviousPageImageButton.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' On the first page the click does nothing and sets no reload.
                If (Me.PageIndex > 0) Then
                    Me.PageIndex -= 1
                    ' Show The Changes Done on Pagination Properly
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim redirUrl As String = ""
            redirUrl = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
            ' Passes the current request's RedirectStyle on to the Add Positions page.
            If Page.Request("RedirectStyle") <> "" Then
                redirUrl += "&RedirectStyle=" & Page.Request("RedirectStyle")
            End If
            Dim okPressed As Boolean = True
            Dim targetWindow As String = ""
            ' URL expression evaluation runs inside a transaction. If it fails, the popup is not
            ' opened and an alert is shown.
            Try
                DbUtils.StartTransaction()
                redirUrl = ModifyRedirectUrl(redirUrl, "", True)
                redirUrl = Page.ModifyRedirectUrl(redirUrl, "", True)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                okPressed = False
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
            If okPressed Then
                ' Code to execute if Ok was pressed
                ' Should redirect page to popuppage or to some other page
                Page.ShouldSaveControlsToSession = True
                redirUrl += "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID, True)
                ' The URL is encoded for JavaScript because it is embedded in a quoted string of
                ' the startup script.
                targetWindow = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(redirUrl) & "', true, event);"
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", targetWindow, True)
            End If
        End Sub
    
        Public Overridable Sub RefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                ' Refresh discards this department's pending ticks, reloads the department control
                ' and the page's PositionsTableControl, and clears their deletion queue in session
                ' and in the property.
                Me.DeleteValuesFromHiddenVariable()
                Dim depCtl As JobApplicationSystem.UI.Controls.Show_Departments.DepartmentsRecordControl = CType(Page.FindControlRecursively("DepartmentsRecordControl"), JobApplicationSystem.UI.Controls.Show_Departments.DepartmentsRecordControl)
                depCtl.ResetData = True
                Dim parCtl As JobApplicationSystem.UI.Controls.Show_Departments.PositionsTableControl = CType(Page.FindControlRecursively("PositionsTableControl"), JobApplicationSystem.UI.Controls.Show_Departments.PositionsTableControl)
                parCtl.ResetData = True
                parCtl.RemoveFromSession(parCtl, "DeletedRecordIds")
                parCtl.DeletedRecordIds = Nothing
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
    
        Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()

                ' Reset clears the filters, pending ticks and sort, and sets DataChanged so
                ' Control_PreRender reloads with the defaults.
                Me.TitleFilter.ClearSelection()
        
                Me.OrderSort1.ClearSelection()
        
                Me.SearchText.Text = ""
        
                Me.ShowSelectedFilter.ClearSelection()
        
                Me.DeleteValuesFromHiddenVariable()
        
                Me.CurrentSortOrder.Reset()
        
                If (InSession(Me, "Order_By")) Then
                    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                End If
        
                Me.DataChanged = True
        
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
    
        Public Overridable Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                Try
                    DbUtils.StartTransaction()

                    ' A page refresh skips SaveData, so resubmitting the same post writes nothing
                    ' a second time. The commit still runs.
                    If Not (Me.Page.IsPageRefresh) Then
            
                        Me.SaveData()
            
                    End If
                    ' Rows are marked not new and the deletion queue is emptied only after a
                    ' successful commit.
                    Me.Page.CommitTransaction(sender)

                    ' Reset the modified information
                    For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
            
                        recCtl.IsNewRecord = False
            
                    Next
            
                    Me.DeletedRecordIds = Nothing
            
                Catch ex As Exception
                    ' Any failure in SaveData, including the exception rethrown by its JobOpenings
                    ' writes, rolls back everything written in this transaction.
                    Me.Page.RollBackTransaction(sender)
                    Me.Page.ErrorOnPage = True

                    ' Report the error message to the end user
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
                End Try
              
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
    
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                ' Searching reloads the table and discards this department's unsaved ticks.
                Me.DataChanged = True

                Me.DeleteValuesFromHiddenVariable()
              
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
    
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' No Action Assigned To This Button
            Catch ex As Exception
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                DbUtils.StartTransaction()
                ' Filtering discards unsaved ticks for this department the same way Search does.
                Me.DataChanged = True
                Me.DeleteValuesFromHiddenVariable()
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub
    
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' No Action Assigned To This Button
            Catch ex As Exception
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
        ''' <summary>
        ''' Called from OrderSort1's onChange event
        ''' </summary>
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Turns the dropdown value into a single-column sort. "Title Desc" is upper-cased to
            ' "TITLE DESC", and the last word is removed to leave "TITLE". The column whose
            ' upper-cased Name matches is mapped to its InternalName, and DESC in the last word
            ' picks descending order.
            Dim oldItem As BaseClasses.Data.OrderByItem
            Dim s As String = OrderSort1.SelectedValue.ToUpper()
            Dim s1() As String = Split(s, " ")
            Dim column As BaseColumn
            If s <> "" Then
                ' The name of the column to be sorted is extracted from the dropdown item value. 
                ' The ascending/descending sort order is extracted from the last word of the value.
                s = s.Replace(s1(s1.Length - 1), "").TrimEnd()
                ' Display names are mapped to internal names because GetColumnByName is then
                ' called with the internal name.
                For Each column In PositionsTable.GetColumns()
                    If column.Name.ToUpper() = s Then
                        s = column.InternalName.ToString()
                    End If
                Next
            End If
            ' Get the column that needs to be sorted.
            oldItem = CurrentSortOrder.Find(PositionsTable.GetColumnByName(s))
            If oldItem Is Nothing Or (Not (CurrentSortOrder.Items Is Nothing)) Then
                If PositionsTable.GetColumnByName(s) IsNot Nothing Then
                    ' A known column replaces any earlier sort instead of adding a secondary key.
                    CurrentSortOrder.Reset()
                End If
                ' A geographic sort order is swapped for a plain OrderBy before the column is
                ' added.
                If TypeOf CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                    CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                End If
                ' When the user selects "--PLEASE_SELECT--" no column is added to the sort order.
                If s <> "--PLEASE_SELECT--" AndAlso PositionsTable.GetColumnByName(s) IsNot Nothing Then
                    ' The direction is read from the last word of the value: ASC for ascending,
                    ' DESC for descending.
                    If s1(s1.Length - 1).Contains("ASC") Then
                        CurrentSortOrder.Add(PositionsTable.GetColumnByName(s), OrderByItem.OrderDir.Asc)

                    ElseIf s1(s1.Length - 1).Contains("DESC") Then
                        CurrentSortOrder.Add(PositionsTable.GetColumnByName(s), OrderByItem.OrderDir.Desc)
                    End If
                End If
            End If
            Me.DataChanged = True

        End Sub


        ''' <summary>
        ''' Called from TitleFilter's onChange event
        ''' </summary>

        Protected Overridable Sub TitleFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Only sets DataChanged. The new selection is read by CreateWhereClause during the
            ' reload.
            Me.DataChanged = True
            Return
        End Sub
   
        ''' <summary>
        ''' Called from ShowSelectedFilter's onChange event
        ''' </summary>
        Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Try
                DbUtils.StartTransaction()
                ' Switching between all and included positions discards this department's pending
                ' ticks, committed in its own transaction.
                Me.DeleteValuesFromHiddenVariable()
                DbUtils.CommitTransaction()
            Catch ex As Exception
                DbUtils.RollBackTransaction()
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
            Me.DataChanged = True
            Return
        End Sub


    
#End Region  'Event Handlers
   
#Region "Properties"

        ''' <summary>
        ''' Lazily counts the matching positions with the current join and filters, and caches the
        ''' result in _TotalRecords.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If (Me._TotalRecords < 0) Then
                    Me._TotalRecords = PositionsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
            Return Me._TotalRecords
            End Get
            Set(value As Integer)
                ' Setting the total also sets TotalPages when PageSize is positive. 23 records at
                ' 10 per page give 3 pages.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        Public Property TotalPages() As Integer
            Get
                If (Me._TotalPages < 0) Then
                    ' An unknown page count is derived from TotalRecords, which may run a count
                    ' query first.
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / Me.PageSize))
                End If
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
      
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        ''' <summary>
        ''' Gives the base class's untyped _DataSource a typed view as a PositionsRecord array.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.PositionsRecord()
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.PositionsRecord())
            End Get
            Set(value As JobApplicationSystem.Business.PositionsRecord())
                Me._DataSource = value
            End Set
        End Property


        Public ReadOnly Property Actions1Button() As JobApplicationSystem.UI.IThemeButtonWithArrow
            Get
                ' Each button and filter property searches the control tree by ID on every access
                ' rather than caching the control.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), JobApplicationSystem.UI.IThemeButtonWithArrow)
            End Get
        End Property


        Public ReadOnly Property FilterButton1() As JobApplicationSystem.UI.IThemeButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FilterButton1"), JobApplicationSystem.UI.IThemeButton)
            End Get
        End Property


        Public ReadOnly Property Filters1Button() As JobApplicationSystem.UI.IThemeButtonWithArrow
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), JobApplicationSystem.UI.IThemeButtonWithArrow)
            End Get
        End Property


        Public ReadOnly Property NewButton() As ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)
            End Get
        End Property


        Public ReadOnly Property OrderSort1() As DropDownList
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As JobApplicationSystem.UI.IPaginationModern
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), JobApplicationSystem.UI.IPaginationModern)
            End Get
        End Property


        Public ReadOnly Property RefreshButton() As ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RefreshButton"), ImageButton)
            End Get
        End Property


        Public ReadOnly Property ResetButton() As ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)
            End Get
        End Property


        Public ReadOnly Property SaveButton() As ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SaveButton"), ImageButton)
            End Get
        End Property


        Public ReadOnly Property SearchButton() As ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)
            End Get
        End Property


        Public ReadOnly Property SearchText() As TextBox
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), TextBox)
            End Get
        End Property

        Public ReadOnly Property ShowSelectedFilter() As DropDownList
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilter"), DropDownList)
            End Get
        End Property


        Public ReadOnly Property ShowSelectedFilterLabel() As Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilterLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property SortByLabel1() As Label
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Label)
            End Get
        End Property


        Public ReadOnly Property TitleFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "TitleFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property


        Public ReadOnly Property TitleLabel1() As Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel1"), Literal)
            End Get
        End Property
      

#End Region  'Properties
   
#Region "Helper Properties"
        
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' A typed view of the base Page, needed for members such as ErrorOnPage, Encrypt
                ' and EvaluateExpressions.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#Region "Helper Functions"
    
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            ' URL expressions are evaluated by the page with this control as the context.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
      
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            ' A URL is processed only when AreAnyUrlParametersForMe finds parameters aimed at this
            ' control. Otherwise it is returned unchanged.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                ' Uses the first ticked row. Because DataBind ticks rows already linked in
                ' JobOpenings, this can be an included position the user did not click.
                Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
                ' A URL holding "{" placeholders with no ticked row raises the localized "no
                ' record selected" error.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As PositionsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As PositionsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If

                ' Passes False for session values only when the caller asked to exclude them.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function
    
        ''' <summary>
        ''' Returns the zero-based index of the first ticked row among GetRecordControls, or -1 when
        ''' none is ticked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
      
            Dim counter As Integer = 0
            Dim recControl As PositionsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return counter
                End If
            
                counter += 1
            Next
                
            Return - 1
              
        End Function


        Public Overridable Function GetSelectedRecordControl() As PositionsTableControlRow
        
            Dim selectedList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
      
            ' With no ticked rows it returns Nothing, which the EvaluateExpressions overloads
            ' treat as "no record".
            If selectedList.Length = 0 Then
                Return Nothing
            End If
                             
            Return selectedList(0)
                          
        End Function
        
        Public Overridable Function GetSelectedRecordControls() As PositionsTableControlRow()
            
            Dim selectedList As New ArrayList(25)
            Dim recControl As PositionsTableControlRow
            For Each recControl In Me.GetRecordControls()
                ' Rows without a SelectRow1 control are skipped.
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(PositionsTableControlRow)), PositionsTableControlRow())
        End Function
    
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      
            Dim recList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
            ' Throws the localized "no record selected" error when nothing is ticked.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
                        
            Dim recCtl As PositionsTableControlRow
            For Each recCtl In recList
                ' Deferred mode hides and unticks the rows and queues stored ones for SaveData to
                ' delete. Immediate mode deletes each row at once and marks the table for a full
                ' reload.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                
                        Me.AddToDeletedRecordIds(recCtl)
                
                    End If
                    recCtl.Visible = False
                
                    recCtl.SelectRow1.Checked = False
                
                Else
                
                    recCtl.Delete()
                
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                
                End If
            Next
                
        End Sub
     
        Public Overridable Function GetRecordControls() As PositionsTableControlRow()

            Dim recList As New Generic.List(Of PositionsTableControlRow)()
            ' Collects every control with ID PositionsTableControlRow below this one. The For Each
            ' casts each of them to the row type.
            Dim recListArray() As System.Web.UI.Control = Utils.MiscUtils.FindControlsRecursively(Me, "PositionsTableControlRow")
            Dim recCtl As PositionsTableControlRow
            For Each recCtl In recListArray
                recList.Add(recCtl)
            Next
      
            Return recList.ToArray()
        
        End Function

#End Region

#End Region
  
    End Class
  
End Namespace
