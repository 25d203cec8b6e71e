' Drives a paged, sortable and filterable list of user records on a web page. On a first request,
' Control_Init restores the sort list, last-name filter, search text, sort order and paging from
' session, and Control_Load wires up the button, pagination and list events on every request.
' Click and change handlers only adjust state such as PageIndex, CurrentSortOrder, DisplayLastPage
' or DataChanged. Control_PreRender then runs LoadData and DataBind inside a transaction, so each
' request reloads at most once with all of those changes applied. The export handlers reuse the
' same CreateWhereClause and CreateOrderBy to write Excel, CSV, PDF or Word output of every
' matching row, not only the current page.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports JobApplicationSystem.Business
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls


#End Region

  
Namespace Controls.Show_User_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' Table control for user records. Row controls of type UserTableControlRow are found by ID under
''' it. Page, sort, filter and pending-delete state live in the members below and are carried
''' between requests by SaveViewState/LoadViewState and by the session methods.
''' </summary>
Public Class BaseUserTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Delegate bound to the EvaluateFormula overload of this instance whose signature matches
        ''' DataSource.EvaluateFormulaDelegate, so data-source code can evaluate formulas in the
        ''' context of this control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ''' <summary>
        ''' Runs on Init, which comes before LoadViewState on a postback. The three first-request
        ''' blocks seed OrderSort, LastnameFilter and SearchText from values saved to session. The
        ''' sort order and paging are read on every request and then overwritten by LoadViewState on
        ''' postbacks.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

      ' Control Initializations.
      ' Initialize the table's current sort order.

      ' Setup default sort
        If Not Me.Page.IsPostBack Then
                  
        Dim initialVal As String = ""
        If Me.InSession(Me.OrderSort) Then initialVal = Me.GetFromSession(Me.OrderSort)
        ' A stored value equal to the literal "Search for" or to the localized
        ' Txt:SearchForEllipsis watermark counts as nothing saved, so watermark text is never
        ' restored as a selection. The same check guards the last-name and search restores below.
        If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then initialVal = ""
        If initialVal <> "" then
            ' The saved value is added as an item before it is selected, because setting
            ' SelectedValue on a DropDownList throws when no item has that value.
            ' PopulateOrderSort later rebuilds the full list during DataBind and reselects the
            ' value.
            Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
            Me.OrderSort.SelectedValue = initialVal
        End If
    
        End If

        If Not Me.Page.IsPostBack Then

        Dim initialVal As String = ""
        If Me.InSession(Me.LastnameFilter) Then
            initialVal = Me.GetFromSession(Me.LastnameFilter)
        Else
            ' With nothing in session, the initial last-name filter comes from the Lastname URL
            ' parameter, read through the formula evaluator.
            initialVal = EvaluateFormula("URL(""Lastname"")")
        End If
        If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then initialVal = ""
        If initialVal <> "" then
            ' The stored string begins with a comma (see SaveControlsToSession), so Split yields
            ' an empty first element. For example, ",Smith,Jones" splits into "", "Smith" and
            ' "Jones".
            Dim lastnameFilterItemListFromSession() As String = initialVal.Split(","c)
            Dim index As Integer = 0
            For Each item As String In lastnameFilterItemListFromSession
                If index = 0 AndAlso item.ToString().Equals("") Then
                Else
                    Me.LastnameFilter.Items.Add(item)
                    ' index counts only the items actually added, so it points at the item just
                    ' added. Because the test also requires index = 0, only a leading empty entry
                    ' is skipped; an empty entry later in the list would still be added.
                    Me.LastnameFilter.Items.Item(index).Selected = True
                    index += 1
                End If
            Next
            ' Every restored item ends up selected, because at this point the list holds only the
            ' restored values.
            For Each listItem As ListItem In Me.LastnameFilter.Items
                listItem.Selected = True
            Next
        End If

        End If

        If Not Me.Page.IsPostBack Then

        Dim initialVal As String = ""
        If Me.InSession(Me.SearchText) Then initialVal = Me.GetFromSession(Me.SearchText)
        If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then initialVal = ""
        If initialVal <> "" then
            Me.SearchText.Text = initialVal
        End If

        End If

        ' Without a saved sort order, a new OrderBy(True, False) is used, the same default that
        ' ResetControl, ResetButton_Click and LoadViewState fall back to.
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        
      ' Setup default pagination settings.
      
        Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
        ' Paging is restored on every Init, not only on the first request. The defaults 10 and 0
        ' apply when nothing is stored, and CInt throws if the stored text is not numeric.
        Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
    End Sub

    ''' <summary>
    ''' Runs on every request. SaveControlsToSession_Ajax first copies the current filter and search
    ''' values into the Ajax session keys that CreateWhereClause(searchText, ...) reads. Event
    ''' handlers are attached again on every request because AddHandler registrations do not survive
    ''' between requests.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
		SaveControlsToSession_Ajax()
    
      ' Setup the pagination events.
      AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

      AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

      AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

      AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

      AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

    
        ' Setup the button events.
        AddHandler ExcelButton.Click, AddressOf ExcelButton_Click

    
        AddHandler ImportButton.Click, AddressOf ImportButton_Click

    
        AddHandler NewButton.Click, AddressOf NewButton_Click

    
        AddHandler PDFButton.Click, AddressOf PDFButton_Click

    
        AddHandler ResetButton.Click, AddressOf ResetButton_Click

    
        AddHandler SearchButton.Click, AddressOf SearchButton_Click

    
        AddHandler WordButton.Click, AddressOf WordButton_Click

    
        ' These three theme buttons expose an inner Button, so the click handler is attached to
        ' that inner control.
        AddHandler ActionsButton.Button.Click, AddressOf ActionsButton_Click

    
        AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click

    
        AddHandler FiltersButton.Button.Click, AddressOf FiltersButton_Click

    
        ' Changing the sort list or the last-name filter only sets DataChanged or
        ' CurrentSortOrder; the data reload itself happens later, in Control_PreRender.
        AddHandler OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

    
        AddHandler LastnameFilter.SelectedIndexChanged, AddressOf LastnameFilter_SelectedIndexChanged

    
    ' Setup the ajax client-side methods for AutoTypeAhead 
    Dim clientFun = "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & SearchText.ClientID & """);"
            ' Passes the localized watermark text and the SearchText client ID to the client
            ' function setSearchBoxText. The fixed key and type stop ScriptManager from emitting
            ' the same script twice in one response.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", clientFun, True)
          
End Sub

        ''' <summary>
        ''' Fills DataSource with the current page. It builds the join and the WHERE clause, and
        ''' shows an empty table when the WHERE disables the query. Otherwise it resolves the page,
        ''' jumping to the last page when DisplayLastPage is set, and clamps PageIndex and PageSize.
        ''' It then either rebuilds rows from the repeater in add-new mode or queries the database,
        ''' and finally prepends new rows through AddNewRecords. Any exception is rethrown with the
        ''' inner message appended.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery False means the filter asks for no rows. The table then shows only the
                ' new rows, and both page counters are set to zero.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                
                    Dim alist As New ArrayList(0)
      
                    ' An empty UserRecord array, rather than Nothing, keeps DataBind going, so
                    ' pagination and any new rows are still bound.
                    DataSource = CType(alist.ToArray(GetType(UserRecord)), UserRecord())
                    
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    
                    ' Setting the backing fields directly to 0 makes TotalPages report 0 without a
                    ' count query, and BindPaginationControls then disables the Last and Next
                    ' buttons.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If
        
                Dim sortOrder As OrderBy = CreateOrderBy()

                
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()
              
                ' Get the total number of records to be displayed.
                If (Me.DisplayLastPage)
                ' Reuses _TotalRecords when it has already been counted (0 or more); otherwise it
                ' counts the matching rows. For example, 23 records with PageSize 10 gives
                ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
                Dim iTotalRecords As Integer = If(_TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
                Dim iTotalPages As Integer = CInt(Math.Ceiling(CDbl(iTotalRecords) / CDbl(Me.PageSize)))
                Me.PageIndex = iTotalPages - 1
                End If
                
                ' The clamp comes after the last-page jump. With zero records the jump computes 0
                ' pages and sets PageIndex to -1, which becomes 0 here. PageSize is kept at 1 or
                ' more for the query below.
                If Me.PageIndex < 0 Then Me.PageIndex = 0
                If Me.PageSize < 1 Then Me.PageSize = 1
            
                ' Check the AddNewRecord property to see if we are in "AddNewRecord" mode.
                ' If so, we will create a new blank record and not retrieve one from the
                ' database. 
                If Me.AddNewRecord > 0 Then
                    ' Create an array list from the contents of the repeater control.
                    ' Add a blank record to this list and set this as the DataSource for the
                    ' ControlRepeater.
                    Dim recList As New ArrayList()
                    ' Only existing rows are rebuilt here. Each row refetches its record, overlays
                    ' the values typed into the UI, and appends its preserved UI state to UIData
                    ' in the same order, so DataBind can restore the state by index. New rows are
                    ' skipped because AddNewRecords adds them back at the front.
                    For Each rc As UserTableControlRow In GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            recList.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    
                    DataSource = CType(recList.ToArray(GetType(UserRecord)), UserRecord())
                Else
                    ' Get the records from the database
                    DataSource = GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
                
                ' When the requested page comes back with no records (for example, PageIndex
                ' points past the end after deletes or a narrower filter), LoadData runs once more
                ' with DisplayLastPage set and lands on the final page. The flag stops a second
                ' retry.
                If (DbUtils.GetCreatedRecords(DataSource).Length = 0) AndAlso Not DisplayLastPage Then
                    DisplayLastPage = True
                    LoadData()
                    Exit Sub
                End If
            
                ' Add records to the list if needed. This is provided to allow an easy
                ' way to handle the NewRecord event raised by the last row control.
                Me.AddNewRecords()
	
            Catch ex As Exception
                ' Report the error
                Dim msg As String = ex.Message
                ' The rethrown exception carries the outer and inner messages, and passes
                ' ex.InnerException as its own inner exception.
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ' Modify this routine to get the records. This routine is used instead of directly
        ' accessing the data source because the ORDER BY clause may be modified after the 
        ' database queries are executed. 
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRecord()
            
            ' When selCols holds no columns, the query goes to BaseUserTable.GetRecords with the
            ' control's PageIndex and PageSize. Otherwise a UserTable instance queries only the
            ' listed columns, with foreign-key expansion turned off on the sort object passed in.
            Dim selCols As New ColumnList()
            If selCols.Count = 0 Then 
            
            Return BaseUserTable.GetRecords(join, where , orderBy, Me.PageIndex, Me.PageSize)
            End If

            ' Create the UserTable instance, apply selected columns, run query
            Dim table as New UserTable()
            table.SelectedColumns.Clear()
            table.SelectedColumns.AddRange(selCols)
            orderBy.ExpandForeignKeyColums = False
            
            Dim recList As ArrayList = table.GetRecordList(join,where.GetFilter(),Nothing,orderBy,pageIndex, pageSize)
            
            Return CType(recList.ToArray(GetType(UserRecord)), UserRecord())
            
        End Function

        ' Modify this routine to get the total number of records.
        ' This routine is used instead of directly accessing the data source
        ' because additional filters may have been set after the query was 
        ' first executed (things like user entered filters).
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

            ' Mirrors GetRecords: with no selected columns it returns BaseUserTable.GetRecordCount
            ' for the same join and WHERE. Otherwise it counts through a UserTable limited to
            ' selCols.
            Dim selCols As New ColumnList()
            If selCols.Count = 0 Then 
            
            Return BaseUserTable.GetRecordCount(join, where)
            End If

            ' Create the UserTable instance, apply selected columns, and run query
            Dim table as New UserTable()
            table.SelectedColumns.Clear()
            table.SelectedColumns.AddRange(selCols)
            
            Return CType(table.GetRecordListCount(join, where.GetFilter(), Nothing,  Nothing), Integer)

        End Function

        ''' <summary>
        ''' Runs after LoadData. It binds pagination, then binds the repeater to DataSource so that
        ''' one row item exists per record. Each row gets the record at the same position, plus any
        ''' preserved UI data at that index. Rows listed in DeletedRecordIds stay hidden, and the
        ''' filter, sort and button setters run last.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from
            ' the database record. To do this it calls the DataBind for each of 
            ' the rows in the table. It also is responsible for showing and hiding
            ' rows based on the DeletedRecordsIDs property which is maintained in view state.
            
            MyBase.DataBind()
            ' Removes the session copies of filter, sort, page and delete state once the values
            ' are in the controls, so a later first request does not restore stale values unless
            ' SaveControlsToSession writes them again.
            ClearControlsFromSession()
            ' Exit if no records are being displayed.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            ' Without the repeater nothing else is bound, including the rows and the filter and
            ' button setters below.
            If rep Is Nothing Then Return
            rep.DataSource = DataSource()
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserTableControlRow = DirectCast(repItem.FindControl("UserTableControlRow"), UserTableControlRow)
                ' Pairing by index relies on the repeater creating its items in DataSource order.
                recControl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource; rows beyond its end get no preserved UI
                ' values.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' A row whose RecordUniqueId is pending deletion stays bound but hidden, and
                ' SaveData later deletes it instead of saving it.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
            
            ' Call the Set methods for each controls on the panel
            Me.SetLastnameFilter()
            Me.SetLastnameLabel1()
          Me.SetOrderSort()
          Me.SetSearchText()
          Me.SetSortByLabel()
          Me.SetExcelButton()
          Me.SetImportButton()
          Me.SetNewButton()
          Me.SetPDFButton()
          Me.SetResetButton()
          Me.SetSearchButton()
          Me.SetWordButton()
          Me.SetActionsButton()
          Me.SetFilterButton()
          Me.SetFiltersButton()
        Me.SetFormulaControls()
        Me.CreateWhereClause_LastnameFilter()
        Me.SetFiltersButton()
        End Sub

    ''' <summary>
    ''' Overridable hook called near the end of DataBind; it does nothing in this class.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
    
    End Sub

          ''' <summary>
          ''' Called from Control_PreRender on every request. It registers the Excel, PDF and Word
          ''' buttons with the page as full postback triggers, so the exported files their click
          ''' handlers write to Response reach the browser.
          ''' </summary>
          Public Overridable Sub RegisterPostback()
        
        ' Register for postback so that we always export.
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
        Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
    
    End Sub

    ''' <summary>
    ''' All the other overloads funnel into this one. It reuses the given evaluator or creates one,
    ''' replaces its variables with the supplied dictionary, and sets the record and this control as
    ''' context before evaluating. A Nothing result becomes an empty string.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(formula As String, _
                                              dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                              format As String, _
                                              variables As IDictionary(Of String, Object), _
                                              includeDS As Boolean,
                                              e As FormulaEvaluator) As String
        ' EvaluateFormula: Returns string value of formatted field or parameter value.
        ' If dataSourceForEvaluate is not specified, then it uses the DataSource record.
        ' If format is not specified, the format method is chosen for the destination type.

        ' Create the formula evaluator
        If e Is Nothing Then
          e = New FormulaEvaluator()
        End If

        ' Setup formula variables
        e.Variables.Clear()
        ' Variables were cleared just above, even for an evaluator the caller passed in, so values
        ' left from an earlier evaluation do not carry into this one.
        If Not variables Is Nothing Then
          Dim entry As KeyValuePair(Of String, Object)
          For Each entry In variables
            e.Variables.Add(entry.Key, entry.Value)
          Next
        End If

        ' Include the datasource and calling control as application variables in the formula.
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        ' Evaluate the formula
        Dim o As Object = e.Evaluate(formula)
        If o Is Nothing
          Return ""
        Else
          If Not String.IsNullOrEmpty(format) Then
            ' A format is applied only when the formula does not already contain "Format(", so the
            ' value is not formatted twice. The check is case-sensitive: a formula containing
            ' "=Format(x, ...)" returns o.ToString() as is, while a plain formula with a format
            ' goes through BaseFormulaUtilsGEN.Format.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0
              Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
            End If
          End If
          Return o.ToString()
        End If
    End Function
         
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                     ByVal format As String, _
                                                     ByVal variables As IDictionary(Of String, Object), _
                                                     ByVal includeDS As Boolean) As String
            ' Passes Nothing as the evaluator, so the main overload creates a fresh one.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                     ByVal format As String, _
                                                     ByVal variables As IDictionary(Of String, Object)) As String
            ' Defaults includeDS to True and leaves the evaluator to the main overload.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                     ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                     ByVal variables As IDictionary(Of String, Object), _
                                                     ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                     ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Control_Init uses this overload to read URL("Lastname"). With no record and no
        ''' variables, the formula sees only this control as CallingControl.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
    ''' <summary>
    ''' Clears the filter, the sort list and the search box, restores the sort order from the
    ''' session XML or the default OrderBy, and returns to page 0. It does not set DataChanged, so
    ''' calling it alone does not cause the PreRender reload.
    ''' </summary>
    Public Overridable Sub ResetControl()
        Me.LastnameFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = ""
        Me.CurrentSortOrder.Reset()
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        Me.PageIndex = 0
    End Sub
     
    ''' <summary>
    ''' Changes only PageIndex; whether the data reloads depends on DataChanged or ResetData being
    ''' set.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
    Me.PageIndex = 0
    End Sub

        ' Add pagination capability
        ' Helper to manage pagination settings.
        Protected Overridable Sub BindPaginationControls()
            ' Shows a 1-based page number, or 0 when the page holds no records. _TotalPages is -1
            ' when not yet counted, 0 after LoadData found the query disabled, and the real count
            ' otherwise. Unknown (-1) leaves Last and Next enabled without forcing a count query;
            ' 0 disables them. With a known count they are disabled on the last page, so
            ' TotalPages 3 with PageIndex 2 disables both.
            If (DbUtils.GetCreatedRecords(DataSource).Length > 0) Then
                Me.Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If
            
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()
            
            ' Setup the pagination buttons.
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            If _TotalPages < 0 Then 
            Me.Pagination.LastPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If
            If _TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
            Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If
            
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

  ' Button Save row for each row with changes.
        Public Overridable Sub SaveData()
            ' Save the records to the database.
            
            ' Loop through all rows in the table and save or delete each one.
            For Each recCtl As UserTableControlRow In GetRecordControls()
                ' Rows marked for deferred deletion are deleted. Other rows are saved only while
                ' visible, because a hidden row has been removed from view by a delete. The next
                ' steps force a reload, mark every row as no longer new, and clear the
                ' pending-delete list so the same IDs are not deleted again.
                If InDeletedRecordIds(recCtl) Then
                    ' Delete any pending deletes.
                    recCtl.Delete()
                Else   
                    ' Save the row if it is visible (the visible property is used
                    ' by the delete action and the last filled row logic to suppress
                    ' this row). 
                    If recCtl.Visible
                        recCtl.SaveData()
                    End If
                End If
            Next
            ' ResetData also makes AddNewRecords skip reading new rows back from the repeater, so
            ' saved rows return from the database rather than appearing twice.
            Me.DataChanged = True
            Me.ResetData = True

            For Each recCtl As UserTableControlRow In GetRecordControls()
            recCtl.IsNewRecord = False
            Next

            Me.DeletedRecordIds = Nothing
        End Sub
    
        ''' <summary>
        ''' Returns an empty CompoundFilter. LoadData, TotalRecords, the exports and auto-completion
        ''' all take their join from here, so a join added here applies to each of them.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
	       ' Create a compound join filter join filters.
	       Dim newFilter As CompoundFilter = New CompoundFilter() 
        
        Return newFilter
		End Function
        
        ''' <summary>
        ''' Returns the live CurrentSortOrder object, so a change that a caller such as GetRecords
        ''' makes to the returned OrderBy also affects CurrentSortOrder.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy

	       ' Order the query. The user can click on the column headings and change the CurrentSortOrder
	       ' property. Modify this routine if you need to change how the query is ordered. If you
	       ' wish to unconditionally specify the ordering, return the OrderBy object instead.
			
           Return Me.CurrentSortOrder

        End Function

        
    ''' <summary>
    ''' Builds the WHERE clause used by LoadData, TotalRecords and the exports from the posted
    ''' controls. The selected last names are ORed together, and a Contains search on Lastname is
    ''' ANDed with them. The shared UserTable.Instance.InnerFilter is cleared first so an earlier
    ''' filter does not combine with this one. SearchText.Text is rewritten in place, so the box
    ''' shows the cleaned value afterwards.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
    ' This CreateWhereClause is used for loading the data.
    UserTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()

    Dim filterCommented As Boolean = False
    
    ' Compose the WHERE clause consiting of:
    ' 1. Static clause defined at design time.
    ' 2. User selected search criteria.
    ' 3. User selected filter criteria.

    If MiscUtils.IsValueSelected(LastnameFilter) Then
                filterCommented = True
        
        ' Get the selected values and set the appropriate filter.
        Dim iLastnameSelectedCount As Integer = 0          
        ' Selections are counted first, so the --ANY-- and --PLEASE_SELECT-- entries are
        ' deselected only when more than one item is selected. For example, selecting --ANY--
        ' together with Smith leaves only Smith in the filter.
        For Each item As ListItem In LastnameFilter.Items
            If item.Selected Then iLastnameSelectedCount += 1
        Next              
        Dim subCriteria = New WhereClause()
        For Each item As ListItem In LastnameFilter.Items
            If item.Selected Then
                If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
                    If iLastnameSelectedCount > 1 Then
                        item.Selected = False
                    End If
                End If
            End If            
            If item.Selected Then
                
                ' Each remaining selection adds an OR'd equality test on Lastname. Smith and Jones
                ' give Lastname = Smith OR Lastname = Jones, which is then ANDed into wc.
                subCriteria.iOR(BaseUserTable.Lastname, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
            End If
        Next
        wc.iAND(subCriteria)
    End If

    ' Search text
	
    If MiscUtils.IsValueSelected(SearchText) Then
        
        ' If the text is set to the watermark value then we clear it out since we don't
        ' want the watermark text ("Search for" or whatever you've set it to) to be
        ' the search string.
        If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
            ' Text equal to the watermark, or beginning with it, is cleared, so the watermark is
            ' never searched for.
            SearchText.Text = ""
        ElseIf SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
        
            SearchText.Text = ""
        
        Else
            ' When searching for multiple words, the auto type ahead control
            ' automatically inserts "..." in the front and end of the selected 
            ' value. So remove it when you create search SQL.
            If SearchText.Text.StartsWith("...") Then
            ' Type-ahead suggestions can arrive wrapped in "...", so the leading three dots are
            ' removed.
            SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
            End If
            If SearchText.Text.EndsWith("...") Then
                ' For a trailing "...", the dots are removed and the text is cut at the last
                ' whitespace, dropping the partial word. For example, "quick brown fo..." becomes
                ' "quick brown fo", and the backward scan stops at index 11, leaving "quick
                ' brown". With no whitespace after index 0, the text is kept whole.
                SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
                Dim intBlank As Integer = SearchText.Text.Length - 1
                Do While (intBlank > 0) AndAlso Not (Char.IsWhiteSpace(SearchText.Text(intBlank)))
                    intBlank -= 1
                Loop
                If intBlank > 0 Then
                    SearchText.Text = SearchText.Text.Substring(0, intBlank)
                End If
            End If
        End If
        Dim searchColumnValue As String = MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText))

        ' Checked again because the cleanup above may have emptied the text, for example when it
        ' was the watermark.
        If MiscUtils.IsValueSelected(SearchText) Then
            Dim subCriteria As New WhereClause()
            
    Dim cols As ColumnList = New ColumnList()
    
            cols.Add(BaseUserTable.Lastname, True)
    
            For Each col As BaseColumn In cols
                
                ' The value is read again through MiscUtils.GetSelectedValue, so it reflects the
                ' cleaned text. Contains gives a substring match on each listed column, and only
                ' Lastname is listed.
                subCriteria.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText)), True, False)
            Next
            wc.iAND(subCriteria)
        End If
    End If

    
        Return wc
    End Function
    
    
    ''' <summary>
    ''' Variant for Ajax requests, where the posted controls are not available. The last-name
    ''' selection is read from the session key built from the session ID, the page path stored under
    ''' AppRelativeVirtualPath, and LastnameFilter_Ajax. The search text is applied only when
    ''' fromSearchControl is "SearchText". In WordsStartingWithSearchString mode a value matches if
    ''' it starts with the text or contains a separator followed by the text; otherwise a plain
    ''' Contains is used.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
     ' This function builds the where clause when the criteria is changed through ajax  call.    
     UserTable.Instance.InnerFilter = Nothing
     Dim wc As WhereClause = New WhereClause()
     
     Dim filterCommented As Boolean = False

     ' AppRelativeVirtualPath is written to session by SaveControlsToSession_Ajax on every Load of
     ' this control.
     Dim qsOriginatingURL As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
 
    ' Restore selected values from session
	
    Dim selectedLastnameFilterValue As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + qsOriginatingURL + "LastnameFilter_Ajax"))
    ' Set arraylist to for selected value(s).
    If MiscUtils.IsValueSelected(selectedLastnameFilterValue) Then
                filterCommented = True
        
        ' Get the selected values and set the appropriate filter.
        If Not IsNothing(selectedLastnameFilterValue) Then  
            ' As in Control_Init, the stored string begins with a comma, so Split returns an empty
            ' first element.
            Dim arSelectedLastnameFilter() As String = selectedLastnameFilterValue.Split(","c)
            Dim iLastnameSelectedCount As Integer = 0         
            Dim subCriteria As WhereClause = New WhereClause()
            For Each selectedLastname As String In arSelectedLastnameFilter
                ' Only a leading empty entry is skipped. iLastnameSelectedCount becomes non-zero
                ' after the first value is taken, so later empty entries are kept.
                If iLastnameSelectedCount = 0 AndAlso selectedLastname.ToString().Equals("")
                
                Else
                    subCriteria.iOR(BaseUserTable.Lastname, BaseFilter.ComparisonOperator.EqualsTo, selectedLastname, False, False)
                
                    iLastnameSelectedCount += 1        
                End If
            Next
            wc.iAND(subCriteria)
        End If 
        
    End If

    ' Search text
    
    If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
        ' Stripping works on a copy, so the caller's searchText is left untouched. The trimming
        ' rules match the parameterless overload, plus a final Trim.
        Dim searchTextStripped As String = searchText
        If searchText.StartsWith("...") Then
            searchTextStripped = searchText.Substring(3, searchText.Length - 3)
        End If
        If searchTextStripped.EndsWith("...") Then
            searchTextStripped = searchTextStripped.Substring(0, searchTextStripped.Length - 3)
            Dim intBlank As Integer = searchTextStripped.Length - 1
            Do While (intBlank > 0) AndAlso Not (Char.IsWhiteSpace(searchTextStripped(intBlank)))
                intBlank -= 1
            Loop
            If intBlank > 0 Then
                searchTextStripped = searchTextStripped.Substring(0, intBlank)
            End If
        End If
        
        ' The Trim can leave nothing (for example, input of only dots and spaces); the check below
        ' then adds no search condition.
        searchTextStripped = searchTextStripped.Trim()
        If MiscUtils.IsValueSelected(searchTextStripped) Then
            Dim subCriteria As WhereClause = New WhereClause()
                    ' The mode name is compared in lower case, so any casing of
                    ' WordsStartingWithSearchString selects this branch.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                dim cols As ColumnList = New ColumnList()
        
          cols.Add(BaseUserTable.Lastname, True)
        
                For Each col As BaseColumn In cols
                    subCriteria.iOR(col, BaseFilter.ComparisonOperator.Starts_With, searchTextStripped, True, False)
                    ' The separator string is placed in front of the search text as given, so with
                    ' "[^a-zA-Z0-9]" and "smi" the Contains value is "[^a-zA-Z0-9]smi".
                    subCriteria.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchTextStripped, True, False)
                Next
                    Else
                dim cols As ColumnList = New ColumnList()
        
          cols.Add(BaseUserTable.Lastname, True)
        
                    For Each col As BaseColumn In cols
                        subCriteria.iOR(col, BaseFilter.ComparisonOperator.Contains, searchTextStripped, True, False)
                    Next
                    End If

            wc.iAND(subCriteria)
        End If
    End If

    Return wc
End Function

        
        ''' <summary>
        ''' Returns up to count sorted suggestions, or 10 when count is 0. It builds the WHERE
        ''' through the Ajax overload in words-starting mode and fetches at most count records. For
        ''' each record it formats Lastname and skips values that do not contain the prefix
        ''' (case-insensitive in the current culture). FormatSuggestions then cuts a 50-character
        ''' window around the match and adds it if it is not already present.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
            ' This function returns an array of possible auto completion values for the SearchText.   
            Dim resultList As New ArrayList()
            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
            If count = 0
            count = 10
            End If
            ' The separator pattern passed here is the same one FormatSuggestions uses below, so
            ' the database filter and the display matching agree on what starts a word.
            Dim wc As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
            Dim recs() As UserRecord = BaseUserTable.GetRecords(joinFilter, wc, Nothing, 0, count, count)
            Dim rec As UserRecord = Nothing
            Dim item As String = ""
            Dim ftePrefixText As String
            Dim fte As FullTextExpression
            Dim atLeastOneMatchExists As Boolean
            For Each rec In recs
                If resultList.Count >= count
                    Exit For
                End If
        
                item = rec.Format(BaseUserTable.Lastname)
                If item Is Nothing
                    Continue For
                End If
                ftePrefixText = prefixText
                ' For full-text searchable columns, the prefix is reduced to its first
                ' non-excluded term before it is matched against the value.
                If BaseUserTable.Lastname.IsFullTextSearchable
                    fte = New FullTextExpression()
                    ftePrefixText = fte.GetFirstNonExcludedTerm(ftePrefixText)
                End If
                ' A record whose formatted value does not contain the prefix, or whose prefix
                ' reduces to nothing, adds no suggestion.
                If String.IsNullOrEmpty(ftePrefixText) OrElse Not item.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(ftePrefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
                    Continue For
                End If
                atLeastOneMatchExists = Me.FormatSuggestions(ftePrefixText, item, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList, BaseUserTable.Lastname.IsFullTextSearchable)
            Next
          
            ' Sort the resultList List
            resultList.Sort()
            ' Copy the sorted values to result
            Dim result(resultList.Count - 1) As String 
            ' result is declared with upper bound resultList.Count - 1, so an empty list gives a
            ' zero-length array rather than Nothing.
            Array.Copy(resultList.ToArray(), result, resultList.Count)
            Return result
        End Function

        ''' <summary>
        ''' Same as the full overload with stripHTML False, so the prefix and the value are compared
        ''' as given.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
    
        ''' <summary>
        ''' Finds the prefix in resultItem and decides whether that position counts as a match for
        ''' the search mode. It then cuts a display window of about columnLength characters
        ''' according to AutoTypeAheadDisplayFoundText, trims the window to the line holding the
        ''' match, and adds it to resultList if it is non-empty and new. It returns True only when
        ''' something was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' This function formats the reults obtained from getautocompletion list. 
        ' It also validates whether the string obtained is a match or not
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' The first case-insensitive position of the prefix in the current culture, or -1 when it
        ' is absent.
        Dim firstMatchLocation As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim indexLastNameMatch As Integer        
        Dim matchedString As String = ""
        Dim matchFound As Boolean = False
        Dim atLeastOneMatchExists As Boolean = False
        Dim rgEx As Regex
        ' In words-starting mode, a match that is not at position 0 must follow a word separator.
        ' For "Mary-Smith" with prefix "smi", the first regex finds "-Smi" at index 4 and sets
        ' matchFound.
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") _
               And Not (firstMatchLocation = 0)) Then
            rgEx = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If rgEx.IsMatch(resultItem) Then
                firstMatchLocation = rgEx.Match(resultItem).Index
                matchFound = True
            End If
            ' The >= 0 test keeps the index check from reading at -1. When the separator found is
            ' not a space, the second regex widens back over the non-space characters: for
            ' "Mary-Smith", \S* reaches the word start and firstMatchLocation becomes 0.
            If (firstMatchLocation >= 0 AndAlso resultItem(firstMatchLocation).ToString() <> " ") Then
                rgEx = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If rgEx.IsMatch(resultItem) Then
                    firstMatchLocation = rgEx.Match(resultItem).Index
                    matchFound = True
                End If
            End If
        End If

        ' The match is kept when the prefix starts the value, when a word-start match was found,
        ' or when the mode is AnywhereInString.
        If ((firstMatchLocation = 0) Or matchFound Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then 
            If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                ' AtBeginningOfMatchedString: in AnywhereInString mode the start moves back to the
                ' beginning of the word holding the match. The rest of the value is then taken if
                ' it fits in columnLength; otherwise a whole-word substring of columnLength
                ' characters is taken from that start.
                Dim rgEx2 As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") _
                   AndAlso rgEx2.IsMatch(resultItem) Then
                    firstMatchLocation = rgEx2.Match(resultItem).Index
                    matchFound = True
                End If
                If ((Len(resultItem) - firstMatchLocation) <= columnLength) Then
                    If (firstMatchLocation = 0) Then
                        matchedString = resultItem
                    Else
                        matchedString = resultItem.Substring(firstMatchLocation)
                    End If

                Else
                    matchedString = StringUtils.GetSubstringWithWholeWords(resultItem, firstMatchLocation, firstMatchLocation + columnLength, StringUtils.Direction.Forward)
                End If
            Else

                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then

                    ' InMiddleOfMatchedString centers a columnLength window on the match. With 50
                    ' (halfLen 25) and a 120-character value, a match at 10 shows 0 to 50, a match
                    ' at 60 shows 35 to 85, and a match at 110 shows the last 50 characters,
                    ' before whole-word adjustment. CInt rounds halves to even, so 51 gives a
                    ' halfLen of 26.
                    Dim halfLen As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        matchedString = resultItem
                    Else
                        If ((firstMatchLocation + Len(prefixText) >= (Len(resultItem) - 1)) OrElse
                            ((Len(resultItem) - firstMatchLocation) < halfLen)) Then
                            matchedString = StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) - columnLength), (Len(resultItem) - 1), StringUtils.Direction.Backward)
                        Else
                            If (firstMatchLocation <= halfLen) Then
                                matchedString = StringUtils.GetSubstringWithWholeWords(resultItem, 0 _
                                        , columnLength, StringUtils.Direction.Forward)
                            Else
                                matchedString = StringUtils.GetSubstringWithWholeWords(resultItem, firstMatchLocation - halfLen, (firstMatchLocation - halfLen) + columnLength, StringUtils.Direction.Both)
                            End If
                        End If
                    End If

                Else
                    If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                        ' AtEndOfMatchedString extends the end to the next whitespace after the
                        ' matched text, or to the end of the value. For "Anna Smithson Lee" with
                        ' "smi", the match is at 5 and the search starts at 8. The next space is
                        ' at 13, so the result is "Anna Smithson".
                        Dim rgEx2 As New Regex("\s", RegexOptions.IgnoreCase)
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(firstMatchLocation, 0), StringComparison.CurrentCultureIgnoreCase)
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), firstMatchLocation + 1) Else endOfMatch = firstMatchLocation + 1
                        If (rgEx2.IsMatch(resultItem, endOfMatch)) Then
                            firstMatchLocation = rgEx2.Match(resultItem, endOfMatch).Index
                        Else
                            firstMatchLocation = resultItem.Length
                        End If
                        If (firstMatchLocation > Len(resultItem)) Then
                            firstMatchLocation = Len(resultItem)
                        End If
                        If (firstMatchLocation <= columnLength) Then
                            matchedString = resultItem.Substring(0, firstMatchLocation)
                        Else
                            matchedString = StringUtils.GetSubstringWithWholeWords(resultItem, firstMatchLocation - columnLength, firstMatchLocation, StringUtils.Direction.Backward)
                        End If
                    End If

                End If
            End If

            ' The prefix must still appear in the window, because whole-word trimming can cut it
            ' off; if it does not, nothing is added.
            indexLastNameMatch = matchedString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If (indexLastNameMatch < 0) Then
                Return False
            End If
            ' Cuts the window at the first line break after the match.
            Dim rgExNewLine As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
            Dim forwardNewLineLocation As Integer = -1
            If (rgExNewLine.IsMatch(matchedString, indexLastNameMatch)) Then
                forwardNewLineLocation = rgExNewLine.Match(matchedString, indexLastNameMatch).Index
            End If
            If (forwardNewLineLocation > -1) Then
                matchedString = matchedString.Substring(0, forwardNewLineLocation)
            End If
            Dim backwardNewLineLocation As Integer = -1
            ' A right-to-left search from the match position finds the last line break before it,
            ' and everything up to and including that break is dropped. For "Dept\nSmith\nNotes"
            ' with "smi", the forward cut gives "Dept\nSmith" and this cut gives "Smith".
            Dim rgExNewLineBackward As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            If (rgExNewLineBackward.IsMatch(matchedString, indexLastNameMatch)) Then
                backwardNewLineLocation = rgExNewLineBackward.Match(matchedString, indexLastNameMatch).Index
            End If
            If (backwardNewLineLocation > -1) Then
                matchedString = matchedString.Substring(backwardNewLineLocation + rgExNewLineBackward.Match(matchedString, indexLastNameMatch).Length)
            End If
            ' Duplicate windows from different records are added once, so resultList holds
            ' distinct suggestions.
            If Not String.IsNullOrEmpty(matchedString) AndAlso Not resultList.Contains(matchedString)
                resultList.Add(matchedString)
                atLeastOneMatchExists = True
            End If              
        End If
        
        Return atLeastOneMatchExists

    End Function
    
        Protected Overridable Sub GetPageSize()
            
            If Me.Pagination.PageSize.Text.Trim() <> "" Then
                Try
                
                Catch ex As Exception
                End Try
            End If
            
        End Sub

        ''' <summary>
        ''' Puts unsaved new rows at the front of DataSource. Unless ResetData is set, it rebuilds a
        ''' UserRecord for each visible new row from its text boxes and keeps that row's UI state.
        ''' It then prepends AddNewRecord blank records and inserts everything ahead of the fetched
        ''' records. With two rows being added and AddNewRecord = 1, the order is blank, new1, new2,
        ''' then the database page.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            ' Get the new records from the repeater
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)
        If Not Me.ResetData
            ' Loop thru all the records in the Repeater
            Dim myRepeater As Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserTableControlRepeater"), Repeater)
            ' Without the repeater the method returns before the blank records are added or the
            ' AddNewRecord counter is reset.
            If myRepeater Is Nothing Then Return
            For Each repItem As RepeaterItem In myRepeater.Items

                ' Read the next record from the repeater control
                Dim recControl As UserTableControlRow = CType(repItem.FindControl("UserTableControlRow"), UserTableControlRow)

                If recControl.Visible AndAlso recControl.IsNewRecord() Then
                    Dim rec As New UserRecord()

                    ' Loop thru all columns in the record and for the columns 
                    ' that were posted on the webpage, set the column values 
                    ' into the record.
            
            If recControl.Email.Text <> "" Then
                ' Only non-empty text boxes are parsed, so blank fields keep the defaults of the
                ' new record.
                rec.Parse(recControl.Email.Text, BaseUserTable.Email)
            End If
            
            If recControl.Firstname.Text <> "" Then
                rec.Parse(recControl.Firstname.Text, BaseUserTable.Firstname)
            End If
            
            If recControl.Lastname.Text <> "" Then
                rec.Parse(recControl.Lastname.Text, BaseUserTable.Lastname)
            End If
            
            If recControl.Phone.Text <> "" Then
                rec.Parse(recControl.Phone.Text, BaseUserTable.Phone)
            End If
            
            If recControl.UserName0.Text <> "" Then
                rec.Parse(recControl.UserName0.Text, BaseUserTable.UserName0)
            End If
            
                    ' Collect the records for newly entered records into this array
                    ' list. This can then be added to the other records later.
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If

            Next
        End If

            ' Add on any new records requested by user.
            Dim recNum As Integer
            ' With AddNewRecord = 0 the loop runs zero times; each pass inserts at index 0,
            ' keeping the blanks ahead of the rows read above.
            For recNum = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New UserRecord())
                newUIDataList.Insert(0, New Hashtable)
            Next
            ' Reset so the same blank rows are not added again on the next LoadData.
            Me.AddNewRecord = 0
      
            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' LoadData assigns DataSource before calling this method, which the ArrayList
                ' constructor needs because it rejects Nothing.
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)
                
                Me.DataSource = CType(finalList.ToArray(GetType(UserRecord)), UserRecord())
            End If
            If newUIDataList.Count > 0
                ' UIData receives its new entries in the same order as the records above, so index
                ' i in UIData still matches DataSource(i) in DataBind.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub
   

        ' This method adds a record to DeletedRecordsIDs list. This is called in HandleDelete.
        Public Sub AddToDeletedRecordIds(ByVal rec As UserTableControlRow)
            ' A new row has no database record yet, so it is never listed for deletion.
            If rec.IsNewRecord() Then
                Return
            End If
            
            ' IDs are kept as a comma-separated list of bracketed values, such as "[12],[15]".
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds &= ","
            End If
            
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub
        
        ' Determines if a given record is marked for deletion.
        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserTableControlRow) as Boolean
            ' An empty or missing list means no row is pending deletion.
            If (Me.DeletedRecordIds Is Nothing) OrElse (Me.DeletedRecordIds.Trim() = "") Then
                Return False
            End If
            
            ' Searching for the bracketed form matches whole IDs only, so ID 1 is not found inside
            ' "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function
        
        ''' <summary>
        ''' Overridable hook called from DataBind; it does nothing in this class.
        ''' </summary>
        Public Overridable Sub SetLastnameLabel1()
          
    End Sub
  
        ''' <summary>
        ''' Overridable hook called from DataBind; it does nothing in this class.
        ''' </summary>
        Public Overridable Sub SetSortByLabel()
          
    End Sub
  
  
        ''' <summary>
        ''' Rebuilds the sort list and reselects the posted value, falling back to the value saved
        ''' in session.
        ''' </summary>
        Public Overridable Sub SetOrderSort()
            PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 500)
        End Sub

        ''' <summary>
        ''' Rebuilds the last-name list, selecting values from the posted control or, failing that,
        ''' from session. A click on the control then opens the User quick-selector page in a popup.
        ''' The URL names this control as the target, Lastname as the index field, --ANY-- as the
        ''' empty value and the localized All text as its label, each passed through Page.Encrypt.
        ''' </summary>
        Public Overridable Sub SetLastnameFilter()
            
    Dim selectedList As New ArrayList()
    Dim lastnameFilterDataValue As String = Nothing
    If Me.InSession(Me.LastnameFilter) Then
        lastnameFilterDataValue = Me.GetFromSession(Me.LastnameFilter)
    End If
    If lastnameFilterDataValue IsNot Nothing Then
        Dim lastnameFilterArr() As String = lastnameFilterDataValue.Split(","c)
        For Each selectedItem As String In lastnameFilterArr
            selectedList.Add(selectedItem)
            
        Next
    End If
    
    PopulateLastnameFilter(MiscUtils.GetSelectedValueList(Me.LastnameFilter, selectedList), 500)
    
      Dim finalUrl = ModifyRedirectUrl("../User/User-QuickSelector.aspx", "", True)
        
    ' The URL passes through both the control's and the page's ModifyRedirectUrl to expand any
    ' expressions before the query string is appended.
    finalUrl = Page.ModifyRedirectUrl(finalUrl, "", True)        
    
        finalUrl &= "?Target=" & LastnameFilter.ClientID & "&IndexField=" & Page.Encrypt("Lastname", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)       
      
    ' The handler returns false so the click does not submit the form. AutoPostBack is passed as
    ' lowercase true or false to the script.
    LastnameFilter.Attributes("onClick") = "initializePopupPage(this, '" & finalUrl & "', " & System.Convert.ToString(LastnameFilter.AutoPostBack).ToLower() & ", event); return false;"
  
        End Sub

    ''' <summary>
    ''' Watermark behavior on the client: focusing a box that shows the watermark clears it and sets
    ''' the Search_Input class, and leaving it empty restores the watermark with the
    ''' Search_InputHint class.
    ''' </summary>
    Public Overridable Sub SetSearchText()
            SearchText.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "') {this.value='';this.className='Search_Input';}")
            SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + "';this.className='Search_InputHint';}")
        End Sub

    ''' <summary>
    ''' A fixed list: a Please Select entry, then ascending and descending entries for Email, First
    ''' Name, Last Name, Phone and Username. Each value is a column name followed by Asc or Desc,
    ''' which OrderSort_SelectedIndexChanged splits apart.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort(ByVal  selectedValue As String, ByVal maxItems As Integer)

        ' Setup the dropdown list values
        Me.OrderSort.Items.Clear()

        ' Add an empty first item to allow for clearing the selection
        Me.OrderSort.Items.Add(New ListItem(   Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        
        ' Add in the static list items
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Email {Txt:Ascending}"), "Email Asc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Email {Txt:Descending}"), "Email Desc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Ascending}"), "Firstname Asc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Descending}"), "Firstname Desc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "Lastname Asc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "Lastname Desc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Phone {Txt:Ascending}"), "Phone Asc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Phone {Txt:Descending}"), "Phone Desc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Username {Txt:Ascending}"), "Username Asc"))
        
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Username {Txt:Descending}"), "Username Desc"))
        
        Try
            ' Errors raised while setting the value are swallowed, leaving the list's default
            ' selection in place.
            MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
        Catch
        End Try
        ' A selected value that matches no item is cleared, so the list never reports a value it
        ' does not contain.
        If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
            Me.OrderSort.SelectedValue = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Lists Lastname values from the database in ascending order, limited by
    ''' CreateWhereClause_LastnameFilter to the selected values, up to maxItems, and only when that
    ''' WHERE allows a query. With no values a single All item with value --ANY-- is added, and
    ''' every item is selected at the end.
    ''' </summary>
    Protected Overridable Sub PopulateLastnameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
        
    Dim wc As WhereClause = CreateWhereClause_LastnameFilter()
    ' Setup the static list values
    
    Me.LastnameFilter.Items.Clear()
          ' The value query has its own sort on Lastname ascending, independent of
          ' CurrentSortOrder.
          Dim sortOrder As OrderBy = New OrderBy(False, False)
    
    sortOrder.Add(BaseUserTable.Lastname, OrderByItem.OrderDir.Asc)
    
    
    Dim values() As String = New String(-1) {}
    Dim dataValue As String
    If wc.RunQuery Then
        ' Use incrementally more expensive means to get the list of values
    
        values = BaseUserTable.GetValues(BaseUserTable.Lastname, wc, sortOrder, maxItems)
        
    End If

    Dim itemCreated As ArrayList = New ArrayList
    Dim itm As ListItem
    Dim fvalue As String
    ' Now add items for all values in the database
    Dim newItem As ListItem
    For Each dataValue In values
        If BaseUserTable.Lastname.IsColumnValueTypeBoolean() Then
            fvalue = dataValue
        Else
            fvalue = BaseUserTable.Lastname.Format(dataValue)
        End If
                
        If IsNothing(fvalue)
          fvalue = ""
        End If
        
        fvalue = fvalue.Trim()
        ' A name longer than 50 characters shows its first 50 characters plus "...", so different
        ' long names can share a display text.
        If fvalue.Length > 50 Then
            fvalue = fvalue.Substring(0, 50) & "..."
        End If
        
        ' Check if we already have similar item existing in the list. We can have more
        ' than one identical values in the database as the value can be trimmed or truncated.
        itm = LastnameFilter.Items.FindByText(fvalue)
        ' When the display text already exists, both the old item (unless its value is empty) and
        ' the new one get " (ID ...)" with up to 38 characters of their value, so the duplicates
        ' can be told apart. itemCreated remembers the text, so later duplicates are suffixed as
        ' well.
        If Not IsNothing(itm)
            itemCreated.Add(fvalue)
            ' If the item's value is empty, the item is the --ANY-- item, do not redo its text.
            ' If the value is not empty, add the record ID to the end of the displayed value to differentiate
            ' it from other items with potentially the same display text.
            If Not String.IsNullOrEmpty(itm.Value)
                itm.Text = fvalue & " (ID " & itm.Value.Substring(0, Math.Min(itm.Value.Length, 38)) & ")"
            End If
        End If
        newItem = New ListItem(fvalue, dataValue)
        Me.LastnameFilter.Items.Add(newItem)
        If itemCreated.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(dataValue)
            newItem.Text = fvalue & " (ID " & dataValue.Substring(0, Math.Min(dataValue.Length, 38)) & ")"
        End If
      Next

    Me.LastnameFilter.SetFieldMaxLength(50)

    ' Reached when the query was skipped or returned nothing.
    If Me.LastnameFilter.Items.Count = 0 Then
    ' This is an ANY table control, because it is otherwise impossible to get a list of Values for this control
        Me.LastnameFilter.Items.Add(New ListItem(  Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))     
    End If
    
      Dim item As ListItem
    
    ' Every item ends up selected, so the list keeps its current selection.
    For Each item In Me.LastnameFilter.Items
    
        item.Selected = True
    
    Next
  
    End Sub
        
    ' Create the filter WhereClause for the LastnameFilter DropDownList
    ' based on the search and filter criteria already selected.
    Public Overridable Function CreateWhereClause_LastnameFilter() As WhereClause
        Dim filterCommented As Boolean = False
    
    ' Combines the session values with the posted selection through GetSelectedValueList, then ORs
    ' equality tests on Lastname. An empty selection sets RunQuery False, so
    ' PopulateLastnameFilter skips the database and shows only the All item.
    Dim selectedList As New ArrayList
    ' Restore selected values from session
	
    Dim selectedLastnameFilterValue As String = Nothing
    If Me.InSession(Me.LastnameFilter) Then
        selectedLastnameFilterValue = Me.GetFromSession(Me.LastnameFilter)
    End If

    ' Set arraylist to for selected value(s).
    
    If selectedLastnameFilterValue IsNot Nothing Then
        Dim arSelectedLastnameFilter() As String = selectedLastnameFilterValue.Split(","c)
        For Each selectedLastname As String In arSelectedLastnameFilter
            selectedList.Add(selectedLastname)
        Next
    End If

    selectedList = MiscUtils.GetSelectedValueList(Me.LastnameFilter, selectedList)

    Dim wc As New WhereClause

    If selectedList Is Nothing OrElse selectedList.Count = 0 Then
        wc.RunQuery = False
    Else
        ' Get the selected values and set the appropriate filter.
        For Each selectedValue As String In selectedList
            wc.iOR(BaseUserTable.Lastname, BaseFilter.ComparisonOperator.EqualsTo, selectedValue)
        Next
    End If
    Return wc
    End Function
        ' This is called whenever a control is clicked to cause postback.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
            ' PreRender runs after every click and change handler, so the control reloads once per
            ' request with all their changes. It reloads on a page refresh or when DataChanged or
            ' ResetData is set, but never when ErrorOnPage is set, which keeps the user's input on
            ' screen. EndTransaction runs in every case, and errors appear as a JavaScript alert.
            Try 
                DbUtils.StartTransaction
                RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and bind the controls
                    LoadData()
                    DataBind()
                End If
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        
        ''' <summary>
        ''' Writes the filter, sort, paging and pending-delete state to session, so Control_Init can
        ''' restore it on a later first request of this page.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
    
        SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            
    ' Each selection is prefixed with a comma, so Smith and Jones are stored as ",Smith,Jones";
    ' this is why every reader skips an empty first element.
    Dim lastnameFilterSelections As ArrayList = MiscUtils.GetSelectedValueList(Me.LastnameFilter, Nothing)
    Dim lastnameFilterSelectionStr As String = ""
    If lastnameFilterSelections IsNot Nothing Then
        For Each item As String In lastnameFilterSelections
            lastnameFilterSelectionStr &= "," & item
        Next
    End If
    SaveToSession(Me.LastnameFilter, lastnameFilterSelectionStr)

          
    SaveToSession(Me.SearchText, Me.SearchText.Text)
    
    
            ' Save table control properties to the session.
            If Not Me.CurrentSortOrder Is Nothing
                ' The sort order is stored as XML, which Control_Init, ResetControl and
                ' ResetButton_Click read back with OrderBy.FromXmlString.
                SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
            
        End Sub
    
      ' Save values to Session so that it can be used in Ajax functions. 
      Protected Sub SaveControlsToSession_Ajax()
           
    
        ' Runs on every Load. It stores the current filter and search values under the Ajax keys,
        ' together with the app-relative path of the page, which the Ajax overload of
        ' CreateWhereClause uses to build its session key.
        SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            
    Dim lastnameFilterSelections As ArrayList = MiscUtils.GetSelectedValueList(Me.LastnameFilter, Nothing)
    Dim lastnameFilterSelectionStr As String = ""
    If lastnameFilterSelections IsNot Nothing Then
        For Each item As String In lastnameFilterSelections
            lastnameFilterSelectionStr &= "," & item
        Next
    End If
    SaveToSession("LastnameFilter_Ajax", lastnameFilterSelectionStr)

          
    SaveToSession("SearchText_Ajax", Me.SearchText.Text)
    
    
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub
        
        Protected Overrides Sub ClearControlsFromSession()
            ' Removes the keys that SaveControlsToSession writes. The Ajax keys are not removed
            ' here; SaveControlsToSession_Ajax writes them again on every Load.
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
        
        RemoveFromSession(Me.OrderSort)
            
        RemoveFromSession(Me.LastnameFilter)
            
          
        RemoveFromSession(Me.SearchText)
            
            ' Clear table properties from the session.
            RemoveFromSession(Me, "Order_By")

            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")
        
            RemoveFromSession(Me, "DeletedRecordIds")

        End Sub

        ' This is where the values are loaded from the ViewState, which is basically an
        ' HTML Form Hidden Field that is base64 encoded and contains the serialization of 
        ' the current viewstate of every item being sent to the web browser.
        Protected Overrides Sub LoadViewState(savedState As Object)
            ' Runs after Init on postbacks and overrides what Control_Init restored from session
            ' with this control's own view state: sort order, page index, page size and pending
            ' deletes.
            MyBase.LoadViewState(savedState)
            Dim orderByStr As String = CType(ViewState("UserTableControl_OrderBy"), String)

            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim() <> "" Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
        Dim qsPaginationType As String = ""
        ' The pagination control's _Summary text box names the pagination style. Under "Infinite
        ' Pagination" the saved page index is not restored. Under "Infinite Pagination Mobile" it
        ' is reset to 0 unless the query string contains InfiIframe.
        Dim paginationControl As Control = Me.FindControl("Pagination")
        If Not paginationControl Is Nothing Then
        Dim pageSummary As Control = paginationControl.FindControl("_Summary")
        If Not pageSummary Is Nothing Then
            If CType(pageSummary, TextBox).Text.Equals("Infinite Pagination") Then
                qsPaginationType = "Infinite Pagination"
            End If
            If CType(pageSummary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                qsPaginationType = "Infinite Pagination Mobile"
            End If
            
        End If
        End If
        
        If Not qsPaginationType.Equals("Infinite Pagination") Then
        
        If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso qsPaginationType.Equals("Infinite Pagination Mobile") Then
        ViewState("Page_Index") = 0
        End If
            
        ' SaveViewState stores these values as Integer; CStr and CType turn them back into text
        ' before CInt parses them.
        Dim pageIndexStr As String = CStr(ViewState("Page_Index"))
        If pageIndexStr IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexStr)
        End If
        End If
            
        
            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If
            
            ' Pending deletes survive postbacks only through view state until SaveData clears
            ' them.
            Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Values go into ViewState before the base call, because MyBase.SaveViewState
            ' serializes ViewState at that moment and later writes would not be saved.
            If Not Me.CurrentSortOrder Is Nothing
                ViewState("UserTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
        
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function


        Public Overridable Sub SetExcelButton()
          
      End Sub
  
        Public Overridable Sub SetImportButton()
            
        ' The import page URL with TableName=User is set as PostBackUrl and also opened by the
        ' onClick script, encrypted, in a 700x500 window centered on the screen. Returning false
        ' keeps the click from posting the form.
        ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=User"
        ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
        End Sub
  
        ''' <summary>
        ''' Builds the Add-User URL with the Popup redirect style and the encrypted client ID of
        ''' UserTableControl_PostbackTracker as the target. The click then opens the URL through
        ''' initializePopupPage2 instead of posting back. Any exception, such as a missing tracker
        ''' control, is swallowed and the button keeps its default behavior.
        ''' </summary>
        Public Overridable Sub SetNewButton()
                Try
                Dim onclick As String = "../User/Add-User.aspx?TabVisible=False&SaveAndNewVisible=False"
            
            onclick = ModifyRedirectUrl(onclick, "", True)
            onclick = Page.ModifyRedirectUrl(onclick, "", True)        
            
        onclick &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(CType(MiscUtils.FindControlRecursively(Me, "UserTableControl_PostbackTracker"), System.Web.UI.Control).ClientID, True)
        Dim javascript As String = ""
        javascript = "initializePopupPage2(document.getElementById('" & CType(MiscUtils.FindControlRecursively(Me, "UserTableControl_PostbackTracker"), System.Web.UI.Control).ClientID & "'), '" & onclick & "', true, event);"
        NewButton.Attributes("onClick") = javascript & "return false;"
            Catch
        End Try
  
        End Sub
  
        Public Overridable Sub SetPDFButton()
          
      End Sub
  
        Public Overridable Sub SetResetButton()
          
      End Sub
  
        Public Overridable Sub SetSearchButton()
          
      End Sub
  
        Public Overridable Sub SetWordButton()
          
      End Sub
  
        Public Overridable Sub SetActionsButton()
          
      End Sub
  
        Public Overridable Sub SetFilterButton()
          
      End Sub
  
        Public Overridable Sub SetFiltersButton()
      ' Shows a checkmark image when a last-name filter value is selected, and the expand arrow
      ' otherwise.
      Dim themeButton As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
      themeButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
      If MiscUtils.IsValueSelected(LastnameFilter) Then
        themeButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
  
        End Sub
  
  
      ''' <summary>
      ''' Each pagination handler only changes page state and sets DataChanged, and
      ''' Control_PreRender does the reload. Errors flag ErrorOnPage, which also cancels that
      ''' reload, and are shown as an alert.
      ''' </summary>
      Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
          Me.PageIndex = 0
            Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
      Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
          ' The last page is not known here; LoadData computes it from the record count when
          ' DisplayLastPage is set.
          Me.DisplayLastPage = True
            Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
      Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
           ' No upper bound is checked here. An index past the end gives an empty page, and
           ' LoadData then retries with DisplayLastPage.
           Me.PageIndex = Me.PageIndex + 1
            Me.DataChanged = True  
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
      Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
                ' DataChanged is set first, but if parsing fails, ErrorOnPage blocks the reload.
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The page number typed into the pager is 1-based, so 3 becomes PageIndex 2. A
                ' non-numeric entry throws in Integer.Parse, and LoadData clamps negative values
                ' to 0.
                Me.PageIndex = (Integer.Parse(Me.Pagination.CurrentPage.Text)) - 1
        
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
      Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' On the first page the click changes nothing and does not request a reload.
                If Me.PageIndex > 0 Then
          Me.PageIndex = Me.PageIndex - 1
            Me.DataChanged = True
            End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
        ''' <summary>
        ''' Exports every row that matches the current filter and sort, not only the visible page.
        ''' Above 10,000 matching records it streams CSV; otherwise it builds an Excel workbook with
        ''' the five user columns. Both paths fetch pages of the writer's pageSize. Errors roll
        ''' back, flag the page and show an alert.
        ''' </summary>
        Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
      
        Dim selectedWhereClause As WhereClause = CreateWhereClause()
        Dim sortOrder As OrderBy = Nothing
        sortOrder = CreateOrderBy()

        Dim done As Boolean = False  
        Dim data As Object = ""
        Dim pageLength As Integer = 0
              Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
          
        ' Assigning TotalRecords also recomputes TotalPages from PageSize in the property setter.
        TotalRecords = BaseUserTable.GetRecordCount(joinFilter, selectedWhereClause)
        If TotalRecords > 10000 Then
            ' The trailing Nothing entry is passed over by the column loop below, which writes
            ' only columns that are not Nothing and that IncludeInExport accepts.
            Dim columns As BaseColumn()  =  {BaseUserTable.UserName0, BaseUserTable.Firstname, BaseUserTable.Lastname, BaseUserTable.Email, BaseUserTable.Phone, Nothing}
            Dim twriter As ExportDataToCSV = New ExportDataToCSV(UserTable.Instance, selectedWhereClause, sortOrder, columns)
            twriter.StartExport(Me.Page.Response, True)

            Dim rdata As DataForExport = New DataForExport(UserTable.Instance, selectedWhereClause, sortOrder, columns, joinFilter)


            While Not done
            Dim records As ArrayList = rdata.GetRows(twriter.pageSize)
            If records Is Nothing Then
                Exit While
            End If

              pageLength = records.Count
            For Each rec As BaseRecord In records
          
              For Each col As BaseColumn In rdata.ColumnList
                If col Is Nothing Then
                      
                Else
                    If Not rdata.IncludeInExport(col) Then
                        Continue For
                    End If
                      data = rec.GetValue(col).ToString()
                    twriter.WriteColumnData(data, rdata.IsString(col))
                End If
      
              Next
              twriter.WriteNewRow()
            Next
            ' A short page ends the loop. With a pageSize of 1000 and 2,500 records, the fetches
            ' return 1000, 1000 and 500 rows; with exactly 2,000 records the third fetch returns 0
            ' rows, which ends it.
            If pageLength < twriter.pageSize Then
                done = True
            End If
            End While
            twriter.FinishExport(Me.Page.Response)
        Else
        Dim writer As ExportDataToExcel = New ExportDataToExcel(UserTable.Instance, selectedWhereClause, sortOrder)

          ' Without a response there is nowhere to send the workbook, so nothing is built.
          If (Me.Page.Response Is Nothing) Then
            Return
          End If
      
        writer.CreateExcelBook()

        Dim colWidth As Integer = 0
        Dim colIndex As Integer = 0

      
            Dim exportData As DataForExport = New DataForExport(UserTable.Instance, selectedWhereClause, sortOrder, Nothing, joinFilter)
            exportData.ColumnList.Add(New ExcelColumn(BaseUserTable.UserName0, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseUserTable.Firstname, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseUserTable.Lastname, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseUserTable.Email, "Default"))
            exportData.ColumnList.Add(New ExcelColumn(BaseUserTable.Phone, "Default"))
            ' colIndex counts only included columns, so header and data cells use the same contiguous
            ' column positions.
            For Each icol As ExcelColumn In exportData.ColumnList
                colWidth = writer.GetExcelCellWidth(icol)
                If exportData.IncludeInExport(icol) Then
                    writer.AddColumnToExcelBook(colIndex, icol.ToString(), writer.GetExcelDataType(icol), colWidth, writer.GetDisplayFormat(icol))
                    colIndex += 1
                End If
            Next
            While Not done
            Dim records As ArrayList = exportData.GetRows(writer.pageSize)
            If records Is Nothing Then
                Exit While
            End If
            pageLength = records.Count
            For Each rec As BaseRecord In records
                writer.AddRowToExcelBook()
                colIndex = 0
                For Each col2 As ExcelColumn In exportData.ColumnList
                    If Not exportData.IncludeInExport(col2) Then
                        Continue For
                    End If

                    ' For an expandable foreign-key column set to display as another value, the
                    ' exported text is the display value from GetDFKA. When that lookup returns
                    ' Nothing, the record's formatted value is used instead. Other columns use the
                    ' writer's own conversion.
                    Dim valueIsDFKA As Boolean = col2.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(col2.DisplayColumn)
                    If valueIsDFKA AndAlso col2.DisplayColumn.IsApplyDisplayAs Then
                        data = BaseUserTable.GetDFKA(rec.GetValue(col2.DisplayColumn).ToString(), col2.DisplayColumn, Nothing)
                        if data is Nothing then 
                        data = rec.Format(col2.DisplayColumn)
                        end if
                    Else
                        data = writer.GetValueForExcelExport(col2, rec)         
                    End If

                    writer.AddCellToExcelRow(colIndex, writer.GetExcelDataType(col2), data, col2.DisplayFormat)
                    colIndex += 1
                Next
            Next

            If pageLength < writer.pageSize Then
                done = True
            End If
            End While

            writer.SaveExcelBook(Me.Page.Response)        
            End If
        
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)                
            Finally
                DbUtils.EndTransaction    
            End Try
        End Sub
  
        Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
         
        Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)                
            Finally
                DbUtils.EndTransaction    
            End Try
        End Sub
  
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Runs when the button does post back. It builds the Add-User URL, carrying any
            ' RedirectStyle from the current request as an escaped value, and expands expressions
            ' inside a transaction. On success it asks the page to save control state to session
            ' and registers a startup script that opens the popup aimed at the postback tracker.
            Dim stayOnThisPage As Boolean = False
        Dim onclick As String = "../User/Add-User.aspx?TabVisible=False&SaveAndNewVisible=False"
        
         if Page.Request("RedirectStyle") <> "" Then
                    onclick &= "&RedirectStyle=" & Uri.EscapeDataString(Page.Request("RedirectStyle"))
                End If 
            ' stayOnThisPage is cleared only if URL expansion throws, in which case no popup
            ' script is registered.
            stayOnThisPage = True
            Try
                DbUtils.StartTransaction
        onclick = ModifyRedirectUrl(onclick, "", True)
        
            onclick = Page.ModifyRedirectUrl(onclick, "", True)        
        Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                stayOnThisPage = False
                Me.Page.ErrorOnPage = True
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)                
            Finally
                DbUtils.EndTransaction    
            End Try
            
                If (stayOnThisPage) Then
                    
                Me.Page.ShouldSaveControlsToSession = True
                
        onclick &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(CType(MiscUtils.FindControlRecursively(Me, "UserTableControl_PostbackTracker"), System.Web.UI.Control).ClientID, True)
        Dim javascript As String = ""
        javascript = "initializePopupPage2(document.getElementById('" & CType(MiscUtils.FindControlRecursively(Me, "UserTableControl_PostbackTracker"), System.Web.UI.Control).ClientID & "'), '" & onclick & "', true, event);"

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", javascript, True)
            End If
      End Sub
  
        Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
      
        Dim pdfdata As ReportTools.ReportCreator.PDFReport =  New ReportTools.ReportCreator.PDFReport()
        ' The report layout comes from a file next to this page, resolved with Server.MapPath.
        pdfdata.SpecificReportFileName = Page.Server.MapPath("Show-User-Table.PDFButton.report")
        pdfdata.Title = "User"
                pdfdata.AddColumn(BaseUserTable.UserName0.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${UserName0}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                pdfdata.AddColumn(BaseUserTable.Firstname.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Firstname}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                pdfdata.AddColumn(BaseUserTable.Lastname.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Lastname}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                pdfdata.AddColumn(BaseUserTable.Email.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Email}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28F)
        
                pdfdata.AddColumn(BaseUserTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Phone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
        ' Records are read in blocks of 5,000, with i as the block index passed to GetRecords.
        Dim blockSize As Integer = 5000
        Dim totalRows As Integer = 0
        pdfdata.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
        pdfdata.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
        
        Dim wc As WhereClause = CreateWhereClause()

          Dim sortOrder As OrderBy = Nothing
        sortOrder = CreateOrderBy()

              Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
          
        Dim i As Integer = 0
        ' The total is taken once at the start. For 12,000 records, blocks 0, 1 and 2 return
        ' 5,000, 5,000 and 2,000 rows, after which totalRows equals the total and the loop stops.
        Dim totalRecordCount As Integer = BaseUserTable.GetRecordCount(joinFilter, wc)
        
        ' submit query and retreive data
        Dim columns As ColumnList = BaseUserTable.GetColumnList()
          dim _recordList As UserRecord() = Nothing
        
          Do
          ' get data
          _recordList = BaseUserTable.GetRecords(joinFilter, wc, sortOrder, i, blockSize)
          
          ' Rows are written only when RunQuery is True, and the loop condition stops after the
          ' first block otherwise, so a disabled query yields an empty report.
          If _recordList IsNot Nothing AndAlso _recordList.Length > 0 Then
          ' if wc.RunQuery Then...this logic is added if user didnt selected any checkboxcell in ANY table.
            If wc.RunQuery Then
                For Each rec As UserRecord In _recordList
                    ' Each AddData fills the ${...} placeholder declared by AddColumn with the
                    ' formatted value, and WriteRow then emits the row.
                    pdfdata.AddData("${UserName0}", rec.Format(BaseUserTable.UserName0), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    pdfdata.AddData("${Firstname}", rec.Format(BaseUserTable.Firstname), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    pdfdata.AddData("${Lastname}", rec.Format(BaseUserTable.Lastname), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    pdfdata.AddData("${Email}", rec.Format(BaseUserTable.Email), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    pdfdata.AddData("${Phone}", rec.Format(BaseUserTable.Phone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    pdfdata.WriteRow()
                Next
            
            End If
            i = i + 1
            totalRows = totalRows + _recordList.Length
          End If
      
          Loop While (_recordList IsNot Nothing) AndAlso (totalRows < totalRecordCount) AndAlso (wc.RunQuery)

        
        pdfdata.Close()
        ' The report bytes are sent as a binary attachment whose name is the title plus ".pdf".
        NetUtils.WriteResponseBinaryAttachment(Page.Response, pdfdata.Title & ".pdf", pdfdata.ReportInByteArray, 0, True)
        
        Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)                
            Finally
                DbUtils.EndTransaction    
            End Try
      End Sub
  
        ''' <summary>
        ''' Clears the filter, the sort list and the search box, restores the sort order from
        ''' session or the default, and sets DataChanged so PreRender reloads. Unlike ResetControl
        ''' it leaves PageIndex unchanged, and LoadData's empty-page retry covers an index that is
        ''' now past the end.
        ''' </summary>
        Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
              
          Me.LastnameFilter.ClearSelection()
      
          Me.OrderSort.ClearSelection()
    Me.SearchText.Text = ""
        Me.CurrentSortOrder.Reset()
        If (InSession(Me, "Order_By")) Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = new OrderBy(True, False)
        End If
    
            Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
        ''' <summary>
        ''' The search text is read from the control by CreateWhereClause during the PreRender
        ''' reload; the click only requests that reload.
        ''' </summary>
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
      End Sub
    
        ''' <summary>
        ''' Same block-wise export as PDFButton_Click, using incr as the block index. The output is
        ''' saved as a Word report and sent as an attachment named from the title plus ".doc".
        ''' </summary>
        Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
      
        Dim worddata As ReportTools.ReportCreator.WordReport =  New ReportTools.ReportCreator.WordReport()
        worddata.SpecificReportFileName = Page.Server.MapPath("Show-User-Table.WordButton.word")
        worddata.Title = "User"
                worddata.AddColumn(BaseUserTable.UserName0.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${UserName0}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                worddata.AddColumn(BaseUserTable.Firstname.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Firstname}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                worddata.AddColumn(BaseUserTable.Lastname.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Lastname}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
                worddata.AddColumn(BaseUserTable.Email.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Email}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28F)
        
                worddata.AddColumn(BaseUserTable.Phone.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Phone}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20F)
        
        
        Dim wc As WhereClause = CreateWhereClause()

          Dim sortOrder As OrderBy = Nothing
        sortOrder = CreateOrderBy()

              Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
          
        Dim blockSize As Integer = 5000
        Dim incr As Integer = 0
        Dim totalRows As Integer = 0
        Dim totalRecordCount As Integer = BaseUserTable.GetRecordCount(joinFilter, wc)
        worddata.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
        worddata.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
        
        ' submit query and retreive data
        Dim columns As ColumnList = BaseUserTable.GetColumnList()
          dim _recordList As UserRecord() = Nothing
        
          Do
          ' get data
          _recordList = BaseUserTable.GetRecords(joinFilter, wc, sortOrder, incr, blockSize)
          If _recordList IsNot Nothing AndAlso _recordList.Length > 0 Then
            If wc.RunQuery Then
                For Each rec As UserRecord In _recordList
                    worddata.AddData("${UserName0}", rec.Format(BaseUserTable.UserName0), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    worddata.AddData("${Firstname}", rec.Format(BaseUserTable.Firstname), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    worddata.AddData("${Lastname}", rec.Format(BaseUserTable.Lastname), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    worddata.AddData("${Email}", rec.Format(BaseUserTable.Email), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    worddata.AddData("${Phone}", rec.Format(BaseUserTable.Phone), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
            
                    worddata.WriteRow()
                Next
            
            End If
            incr = incr + 1
            totalRows = totalRows + _recordList.Length
          End If
      
          Loop While (_recordList IsNot Nothing) AndAlso (totalRows < totalRecordCount) AndAlso (wc.RunQuery)

        
        worddata.save()
        NetUtils.WriteResponseBinaryAttachment(Page.Response, worddata.Title & ".doc", worddata.ReportInByteArray, 0, True)
        
        Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)                
            Finally
                DbUtils.EndTransaction    
            End Try
        End Sub
  
        Public Overridable Sub ActionsButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
    End Sub      
    
    ''' <summary>
    ''' Applying the filter needs only a reload, because CreateWhereClause reads the selection from
    ''' LastnameFilter.
    ''' </summary>
    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
    End Sub      
    
        Public Overridable Sub FiltersButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
    End Sub      
    
        ''' <summary>
        ''' Turns a value such as "Lastname Desc" into a sort. The value is upper-cased and split on
        ''' spaces, and the last word (the direction) is removed, leaving "LASTNAME". A column whose
        ''' upper-cased name matches is mapped to its internal name. If that column exists,
        ''' CurrentSortOrder is reset and the column is added in the chosen direction.
        ''' </summary>
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

      ' Sort on the column selected in the list
      Dim orderSortItem As String = Me.OrderSort.SelectedValue.ToUpper()
        Dim arr() As String = Split(orderSortItem, " ")
        If orderSortItem <> "" then 
            orderSortItem =  orderSortItem.Replace (arr(arr.Length -1),"").TrimEnd()
        For Each col As BaseColumn In BaseUserTable.GetColumns()
            If col.Name.ToUpper = orderSortItem Then
              orderSortItem = col.InternalName.ToString()
            End If
        Next
        End If
    Dim sortByItem As OrderByItem = Me.CurrentSortOrder.Find(BaseUserTable.GetColumnByName(orderSortItem))  
        If (sortByItem Is Nothing) Or (Not Me.CurrentSortOrder.Items Is Nothing) Then
          If BaseUserTable.GetColumnByName(orderSortItem) IsNot Nothing Then
            Me.CurrentSortOrder.Reset() 
          End If
    
          ' A GeoOrderBy is replaced by a plain OrderBy before a column is added.
          If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.CurrentSortOrder = New OrderBy(True, False)
          End If
          If orderSortItem <> "--PLEASE_SELECT--" Then
          If BaseUserTable.GetColumnByName(orderSortItem) IsNot Nothing Then
            ' The test is on the last word only. "DESC" does not contain "ASC", so a descending
            ' choice cannot fall into the Asc branch.
            If arr(arr.Length-1).Contains("ASC") Then
              Me.CurrentSortOrder.Add(BaseUserTable.GetColumnByName(orderSortItem), OrderByItem.OrderDir.Asc)
            Elseif arr(arr.Length-1).Contains("DESC") Then
              Me.CurrentSortOrder.Add(BaseUserTable.GetColumnByName(orderSortItem), OrderByItem.OrderDir.Desc)
            End If
          End If
          End If
          
        End If
            Me.DataChanged = True
    
        
            End Sub
    
            ''' <summary>
            ''' Only requests a reload; CreateWhereClause reads the new selection from the control.
            ''' </summary>
            Protected Overridable Sub LastnameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Me.DataChanged = True
        End Sub
        
        ''' <summary>
        ''' -1 means not yet counted. The TotalRecords getter counts on demand, and LoadData sets 0
        ''' when the query is disabled.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' -1 means unknown, which BindPaginationControls treats as leaving Last and Next enabled.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        
        ''' <summary>
        ''' The getter counts once and caches the result in _TotalRecords.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                ' Get the total number of records to be displayed.
                If _TotalRecords < 0 Then
                    ' The WHERE clause will be empty when displaying all records in table.
                    _TotalRecords = BaseUserTable.GetRecordCount(CreateCompoundJoinFilter(),CreateWhereClause())
                End If
        
                Return _TotalRecords
            End Get
            Set(value As Integer)
          ' The setter also derives TotalPages. For example, 23 records with PageSize 10 gives
          ' Ceiling(2.3) = 3. With PageSize 0, TotalPages is left unchanged.
          If Me.PageSize > 0 Then
            Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
        End If
        _TotalRecords = value
            End Set
        End Property
        
        ''' <summary>
        ''' Computed lazily from TotalRecords, which may itself run a count query the first time it
        ''' is read.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If _TotalPages < 0 Then
                    Me.TotalPages = CType(Math.Ceiling(Me.TotalRecords / Me.PageSize), Integer)
                End If
                
                Return _TotalPages
            End Get
            Set(value As Integer)
                _TotalPages = value
            End Set
        End Property
        
            ''' <summary>
            ''' Set by the Last button and by LoadData's empty-page retry, and makes LoadData jump
            ''' to the final page. It is not saved to view state, so it lasts only for the current
            ''' request.
            ''' </summary>
            Protected _DisplayLastPage As Boolean = False
            Public Property DisplayLastPage() As Boolean  
                Get
                    Return Me._DisplayLastPage
                End Get 
                Set(value As Boolean)
                    Me._DisplayLastPage = value
                End Set
            End Property 
            
            ''' <summary>
            ''' Bracketed, comma-separated IDs of rows that are deleted but not yet saved. It is
            ''' kept across postbacks in view state and cleared by SaveData.
            ''' </summary>
            Private _DeletedRecordIds As String
            Public Property DeletedRecordIds() As String
                Get
                    Return Me._DeletedRecordIds
                End Get 
                Set(Value as String)
                    Me._DeletedRecordIds = Value
                End Set
            End Property
            
            ''' <summary>
            ''' Nothing until Init or LoadViewState assigns it; it is persisted as XML in view state
            ''' and in session.
            ''' </summary>
            Private _CurrentSortOrder As OrderBy = Nothing
            Public Property CurrentSortOrder() As OrderBy
                Get
                    Return Me._CurrentSortOrder
                End Get
                Set(Value as OrderBy)
                    Me._CurrentSortOrder = Value
                End Set
            End Property
        
        ' Return data-source as type of underlying data-source.
          
        Public Property DataSource() As UserRecord()
            Get
                ' A typed view of the base _DataSource; DirectCast throws if the stored array is
                ' of another type.
                Return DirectCast(Me._DataSource, UserRecord())
            End Get
            Set(Value As UserRecord())
                Me._DataSource = value
        
            End Set
        End Property
             
        ' ------------- Section 3 ------------------
        ' Strongly typed properties for the controls
        ' of this table.
        ' ------------------------------------------
    
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
              Get
                    ' Each of these properties searches the control tree by ID on every access
                    ' rather than caching the result. A control that is not found comes back as
                    ' Nothing.
                    Return CType(MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property ExcelButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property FilterButton() As IThemeButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property ImportButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property LastnameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
              Get
                    ' The last-name filter is a QuickSelector. Its selection is read with
                    ' MiscUtils.GetSelectedValueList, and its click is redirected to a popup by
                    ' SetLastnameFilter.
                    Return CType(MiscUtils.FindControlRecursively(Me, "LastnameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property LastnameLabel1() As Literal
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "LastnameLabel1"), Literal)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property NewButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property OrderSort() As DropDownList
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), DropDownList)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property Pagination() As IPaginationModern
              Get
                    ' The pager exposes the First, Last, Next, Previous and page-size buttons plus
                    ' the CurrentPage and PageSize text fields used by the pagination handlers and
                    ' BindPaginationControls.
                    Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property PDFButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property ResetButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property SearchButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property SearchText() As TextBox
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), TextBox)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property SortByLabel() As Label
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"), Label)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property Title() As Literal
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "Title"), Literal)

              End Get
          End Property  
        
          ' Use individual components on a page as shared fields.
          Public ReadOnly Property WordButton() As ImageButton
              Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), ImageButton)

              End Get
          End Property  
        
        ' ------------ Section 4 -----------------------
        ' Only make changes to the following methods if
        ' necessary.
        ' ----------------------------------------------

          ' Deprecated
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            ' Delegates to the page's EvaluateExpressions and passes this control as the source of
            ' row-level expressions.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ' Check if the row expressions are present in the URL. If so, validate that a
        ' row is selected, and expand the record expressions
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function      
        
        ' Check if the row expressions are present in the URL. If so, validate that a
        ' row is selected, and expand the record expressions
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            ' Processes only URLs whose parameters belong to this control. A URL containing "{"
            ' needs a selected row, and when GetSelectedRecordControl returns Nothing such a URL
            ' throws the localized Err:NoRecSelected message. Otherwise expressions are evaluated
            ' with the selected record, or with Nothing.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As UserTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As UserRecord = Nothing
                If recCtl IsNot Nothing
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function            

        ' Check if the row expressions are present in the URL. If so, validate that a
        ' row is selected, and expand the record expressions
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As UserTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As UserRecord = Nothing
                If recCtl IsNot Nothing
                    rec = recCtl.GetRecord()
                End If
                ' When includeSession is False, the record-level evaluation is called with False
                ' as its last argument; otherwise the call matches the three-argument overload.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function    

        ''' <summary>
        ''' Returns Nothing in this class; a subclass can override it to supply the selected row.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As UserTableControlRow
        
            Return Nothing
          
        End Function

        ''' <summary>
        ''' Returns an empty array in this class, so DeleteSelectedRecords throws its
        ''' no-record-selected error unless this method is overridden.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As UserTableControlRow()
        
            Dim selectedList As ArrayList  = New ArrayList()
            Return DirectCast(selectedList.ToArray(GetType(UserTableControlRow)), UserTableControlRow())
          
        End Function

        ' Delete selected records.
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            ' With deferDeletion, rows are only hidden and existing ones are recorded in
            ' DeletedRecordIds, and SaveData deletes them later. Otherwise each row is deleted
            ' immediately, and DataChanged and ResetData force a fresh reload in PreRender.
            Dim recList() As UserTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            
            Dim recCtl As UserTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                
                    End If
                    recCtl.Visible = False
            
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

        Public Overridable Function GetRecordControls() As UserTableControlRow()

            ' Finds every control with the row ID anywhere under this table, in tree order. The
            ' For Each conversion throws if one of them is not a UserTableControlRow.
            Dim recControlsList As System.Web.UI.Control() = MiscUtils.FindControlsRecursively(Me, "UserTableControlRow")
            Dim recList As New List(Of UserTableControlRow)()
            Dim recControl As UserTableControlRow
            For Each recControl In recControlsList
                recList.Add(recControl)        
            Next
            return recList.ToArray()
        End Function
        
        ' Return the page.
        Public ReadOnly Property Page() As BaseApplicationPage
        Get
           ' Hides the base Page property with the application page type; DirectCast throws if the
           ' control is placed on a page of another type.
           Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
        End Property
    
End Class
    
#End Region

  
End Namespace
