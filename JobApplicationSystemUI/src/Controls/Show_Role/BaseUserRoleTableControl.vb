' Lists the user-role rows that belong to the role shown by a RoleRecordControl on the same page,
' with paging, a sort dropdown, and Excel, PDF and Word exports. Control_Init restores the sort
' order, page size and page index from session, and Control_Load wires the pagination, button and
' sort handlers on every request. Click handlers only change PageIndex, DisplayLastPage or
' CurrentSortOrder and set DataChanged. Control_PreRender then runs LoadData and DataBind inside
' one transaction. LoadData builds the RoleID filter, fetches one page and prepends unsaved new
' rows, and DataBind pushes each record into a repeater row. Sort order, page position and pending
' deletions survive postbacks through view state, and leaving the page hands them over through
' session.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Text.RegularExpressions
Imports JobApplicationSystem.Data.BaseDataAccess
Imports System.Math
Imports ReportTools.ReportCreator
Imports ReportTools.Shared
Imports BaseClasses.Web.UI
#End Region

  
Namespace Controls.Show_Role

''' <summary>
''' Base grid control for user-role records. Nearly every member is Overridable, so page-specific
''' behaviour is meant to go into a derived class rather than into this one.
''' </summary>
Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Runs before LoadViewState. On a postback, the sort order and page index restored from
        ''' view state therefore replace whatever this method reads from session.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
            ' Control Initializations.
            ' Initialize the table's current sort order.
            
            
            If Not Me.Page.IsPostBack Then
                
                ' On the first request only, restore the sort dropdown choice saved in session
                ' when the user last left the page.
                Dim strorderSort1OrderBy As String = ""
                If InSession(Me.OrderSort1) Then
                    strorderSort1OrderBy = Me.GetFromSession(Me.OrderSort1)
                End If
                ' The "Search for" prompt, in its literal or localized form, is treated as no
                ' value, so it never becomes a sort option.
                If BaseClasses.Utils.StringUtils.InvariantEquals(strorderSort1OrderBy, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(strorderSort1OrderBy, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    strorderSort1OrderBy = ""
                End If
                If strorderSort1OrderBy <> "" Then
                    ' The saved value is added as an item before it is selected, because ASP.NET
                    ' rejects a SelectedValue that matches no item. PopulateOrderSort1 rebuilds
                    ' the real list later during DataBind.
                    Me.OrderSort1.Items.Add(New ListItem(strorderSort1OrderBy, strorderSort1OrderBy))
                    Me.OrderSort1.SelectedValue = strorderSort1OrderBy
                End If
                
            End If
            ' Falls back to OrderBy(True, False) when nothing was saved, so CurrentSortOrder is
            ' never Nothing after Init.
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            
            
            ' Session values are stored as strings and parsed with CInt, with defaults of 10 rows
            ' and page 0. A non-numeric stored value would throw here.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        
        End Sub

        ''' <summary>
        ''' Handlers added with AddHandler do not persist between requests, so they are attached
        ''' again on every Load, before the postback events that need them are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Stores the sort selection and the page's virtual path in session early, so the
            ' search overload of CreateWhereClause can find them during this request.
            SaveControlsToSession_Ajax()
        
            ' Setup the pagination events.
            
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
              
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
              
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
              
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
              
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
              
        
            ' Show confirmation message on Click
            
            Dim buttonActionConfirmStr As String = ""
            
            buttonActionConfirmStr = ""
            
            ' Setup the button events.
            
            AddHandler ExcelButton.Click, AddressOf ExcelButton_Click
            
            AddHandler ImportButton.Click, AddressOf ImportButton_Click
            
            AddHandler NewButton.Click, AddressOf NewButton_Click
            
            AddHandler PDFButton.Click, AddressOf PDFButton_Click
            
            AddHandler WordButton.Click, AddressOf WordButton_Click
            
            AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click
            
            AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click
            
            AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
            
        End Sub

        ''' <summary>
        ''' Fills DataSource for the current page. An unsatisfiable filter yields an empty array
        ''' with zero totals. A request for blank rows reuses the rows already on screen instead of
        ''' querying. Otherwise one page is fetched with the current filter and sort. If that page
        ''' comes back empty, the method jumps to the last page and runs once more. Any unsaved new
        ''' rows end up in front of the fetched records.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The join filter is empty unless CreateCompoundJoinFilter is overridden.
                Dim joinFilter As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()
                
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery is False when there is no saved master Role record to filter on, so no
                ' query is sent at all.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    ' An empty typed array is used rather than Nothing, so DataBind still runs and
                    ' AddNewRecords can prepend new rows. Setting both totals to 0 disables the
                    ' Next and Last buttons in BindPaginationControls.
                    Me.DataSource = DirectCast(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    ' Set the TotalRecords to 0
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Exit Sub
                End If
                
                ' Call OrderBy to determine the order of the returned records.
                Dim orderByClause As BaseClasses.Data.OrderBy = CreateOrderBy()
                
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()
                
                ' Worked example for a Last click: 23 matching records with PageSize 10 give
                ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2. With 0 records the index becomes
                ' -1, which the next check clamps to 0.
                If (Me.DisplayLastPage) Then
                    ' Get the total number of records to be displayed
                    Dim iTotRecords As Integer = If(_TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
                    ' Get the total number of pages of data
                    Dim iTotPages As Integer = CInt(Math.Ceiling(CDbl(iTotRecords) / Me.PageSize))
                    Me.PageIndex = iTotPages - 1
                End If
                ' Guards against a negative index from the last-page arithmetic or from a page
                ' number the user typed.
                If (Me.PageIndex < 0) Then
                    Me.PageIndex = 0
                End If
                ' A page size below 1 would make the page arithmetic and the paged query
                ' meaningless, so 1 is the floor.
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
                End If
                ' AddNewRecord counts the blank rows the user asked for. When it is positive, the
                ' grid is rebuilt from the existing rows so that edits not yet saved are kept.
                If Me.AddNewRecord <= 0 Then
                    ' Populate the UI controls using the DataSource.
                    Me.DataSource = Me.GetRecords(joinFilter, wc, orderByClause, Me.PageIndex, Me.PageSize)
                Else
                    ' The DataSource will only consist of the new records which
                    ' haven't been written to the database.
                    Dim listDS As New ArrayList()
                    Dim rec As UserRoleTableControlRow
                    ' Only rows that already exist in the database are gathered here. New rows are
                    ' gathered again by AddNewRecords, which keeps them in front.
                    For Each rec In Me.GetRecordControls()
                        If (Not rec.IsNewRecord) Then
                            ' The row's record is loaded first, and GetUIData then overlays the
                            ' values currently typed into the row's controls.
                            rec.DataSource = rec.GetRecord()
                        
                            rec.GetUIData() ' Retrieve control value
                            ' The record and its preserved UI data are added at the same position,
                            ' so DataBind can pair DataSource(i) with UIData(i).
                            listDS.Add(rec.DataSource)
                            ' Save the uidata of this row so that it can be resynced
                            Me.UIData.Add(rec.PreservedUIData())
                        End If
                    Next
                    
                    ' The ArrayList is converted to a typed array because DataSource is declared
                    ' as UserRoleRecord().
                    Me.DataSource = DirectCast(listDS.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                End If
                ' Handles a page left empty, for example after deleting the only row on the last
                ' page or clicking Next past the end. The second LoadData call sees
                ' DisplayLastPage True and takes the Else branch, so the recursion stops after one
                ' level and AddNewRecords runs exactly once.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 _
                AndAlso Not DisplayLastPage Then
                    ' if there is no data shown and not already displaying last page
                    ' then go to last page
                    DisplayLastPage = True
                    LoadData()
                Else
                    ' Add the new records to the list if needed.
                    Me.AddNewRecords()
                End If
            Catch ex As Exception
                ' The rethrown exception keeps the original message plus the inner message and
                ' passes on the original inner exception. Control_PreRender catches it and shows
                ' the message as an alert.
                Dim exceptionMessage As String = ex.Message
                If Not ex.InnerException Is Nothing Then
                    exceptionMessage = exceptionMessage + " InnerException: " + ex.InnerException.Message
                End If
                Throw New Exception(exceptionMessage, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' With an empty column list, the call goes to BaseUserRoleTable.GetRecords using the
        ''' control's own PageIndex and PageSize properties. Otherwise a UserRoleTable limited to
        ''' those columns runs the paged query with the pageIndex and pageSize arguments.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

            Dim columns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

            If (columns.Count = 0) Then
                ' get all the columns
                Return BaseUserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
            
            Dim bt As UserRoleTable = New UserRoleTable()
            bt.SelectedColumns.Clear()
            bt.SelectedColumns.AddRange(columns)
            ' orderBy is the CurrentSortOrder object itself (see CreateOrderBy), so turning off
            ' foreign-key expansion here changes the stored sort order too.
            orderBy.ExpandForeignKeyColums = False
        
            ' where.GetFilter() requires a non-null WhereClause. Both CreateWhereClause overloads
            ' always return one.
            Dim recordList As ArrayList = bt.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return DirectCast(recordList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
      
        End Function

        ''' <summary>
        ''' Counts records under the same filters that GetRecords uses. It follows the same rule:
        ''' delegate to the table class when no columns are listed.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer
            
            Dim columns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()
            
            If (columns.Count = 0) Then
                ' get all the columns
                Return BaseUserRoleTable.GetRecordCount(join, where)
            End If
            
            Dim bt As UserRoleTable = New UserRoleTable()
            bt.SelectedColumns.Clear()
            bt.SelectedColumns.AddRange(columns)
            Return CInt(bt.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        ''' <summary>
        ''' Binds the repeater rows, the pagination and every panel control from DataSource.
        ''' Control_PreRender calls it straight after LoadData, and the rows depend on DataSource
        ''' and UIData being index-aligned.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls
            ' to the values from the record(s) fetched from the database.
            ' You can modify the code in your BaseTableControl as your
            ' requirements change. Since you generally do not want to
            ' override this method, you can put any changes you need
            ' in CustomTableControl.vb instead of here.
            
            ' Call the DataBind method in the base class.
            MyBase.DataBind()
            
            ' The session copies of the sort, paging and deletion state are removed once the grid
            ' is bound, so the values Control_Init restored from session apply to one display
            ' only.
            Me.ClearControlsFromSession()
            ' Check to see if the DataSource contains any records.
            If (Me.DataSource Is Nothing) Then
                ' No records matching query. Return without binding the data.
                Return
            End If
            
            ' One batched lookup of display values for UserId0 before the rows bind, so the rows
            ' do not each look up their own foreign key.
            Me.PreFetchForeignKeyValues() ' if the FK values are expanded, then find them in one call.
            Me.BindPaginationControls()
            
            ' Bind the repeater with the list of records to expand the UI.
            Dim index As Integer
            ' The repeater is found by ID anywhere below this control. If it is missing, the
            ' method returns and no rows, pagination-independent buttons or sort list are set.
            Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
            If rep Is Nothing Then Return
            ' Binding the repeater creates one item per record. The loop below then assigns each
            ' record to its row control by position.
            rep.DataSource = Me.DataSource
            rep.DataBind()
            
            index = 0
            For Each repItem As RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserRoleTableControlRow = CType(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                ' Repeater items are assumed to be in the same order and number as DataSource,
                ' which holds because the repeater was just bound to that array.
                recControl.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource, for instance when only new rows carry
                ' preserved values. Rows beyond it bind from the record alone.
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deferred deletion stay in the repeater but are hidden. SaveData
                ' can therefore still find and delete them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
            
            ' Call the SetOrderSort1 method to set the selected value.
            Me.SetOrderSort1()
            
            ' Call the SetSortByLabel1 method to set the label or column's text
            Me.SetSortByLabel1()
            
            ' Call the Set methods for each controls on the Panel
            Me.SetExcelButton()
            
            ' Wires the Import button's popup script. The Excel, PDF, Word and Actions setters are
            ' empty hooks for derived classes.
            Me.SetImportButton()
            
            ' Builds the client-side popup script for adding a user role to the current role.
            Me.SetNewButton()
            
            Me.SetPDFButton()
            
            Me.SetWordButton()
            
            Me.SetActions1Button()
            
            Me.SetFilters1Button()
            
            ' Derived classes can compute formula-driven labels here once all rows are bound.
            Me.SetFormulaControls()
            
            Me.SetFilters1Button()
            
        End Sub

        
        ''' <summary>
        ''' Empty hook for formula-based controls. It is called from DataBind after the rows and
        ''' buttons are set.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        
            ' Formula Controls
            
        End Sub
     
        
        ''' <summary>
        ''' Fetches the display-as values for UserId0 for all records in DataSource in one
        ''' page-level call. Nothing is done when DataSource is Nothing.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
                Return
            End If
            Page.PregetDfkaRecords(BaseUserRoleTable.UserId0, Me.DataSource)
        End Sub
      
        ''' <summary>
        ''' Called on every PreRender. The three export handlers write a file directly into the
        ''' Response, so their buttons are registered as full-postback triggers rather than
        ''' partial-page updates.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
            
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
            
            Me.Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
            
        End Sub
        
        ''' <summary>
        ''' Evaluates a formula against a record and returns text. A supplied evaluator has its
        ''' variables cleared and refilled from the variables argument, so nothing from an earlier
        ''' call leaks through. A Nothing result becomes "".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String _
            , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String _
            , ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()
            Dim evaluatedValue As Object
            ' A Nothing dictionary leaves the evaluator with no variables at all.
            If (variables IsNot Nothing) Then
                For Each k As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(k.Key, k.Value)
                Next
            End If
            e.DataSource = dataSourceForEvaluate
            ' CallingControl lets the formula reach this table control while it evaluates.
            e.CallingControl = Me
            
            evaluatedValue = e.Evaluate(formula)
            If evaluatedValue Is Nothing Then
                Return ""
            End If
            ' The format is applied only when the formula does not format its own output. With
            ' format "C", a formula such as "= Price" is formatted here, while "= Format(Price,
            ' ...)" is returned through ToString unchanged. The IsNullOrEmpty test keeps IndexOf
            ' from being called on Nothing.
            If Not String.IsNullOrEmpty(format) AndAlso ( _
            String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(evaluatedValue, format)
            End If
            Return evaluatedValue.ToString()
        End Function
        
        ''' <summary>
        ''' The shorter overloads all funnel into the full version. Each omitted argument defaults
        ''' to includeDS True and a fresh evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String _
            , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String _
            , ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String _
            , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String _
            , ByVal variables As IDictionary(Of String, Object)) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String _
            , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        ''' <summary>
        ''' Lets a caller reuse one evaluator across calls without a format string. Its variables
        ''' are still cleared on each call.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
            , ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        ''' <summary>
        ''' Evaluates without a record, so the formula can only use variables and control state.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        
        ''' <summary>
        ''' The simplest form, with no record, format or variables.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            ' Implement this function in CustomUserRoleTableControl to set variables and create new evaluator.
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        
        ''' <summary>
        ''' Clears the sort dropdown and puts the sort order back to the session copy, or to the
        ''' default OrderBy(True, False) when none exists. Paging returns to the first page.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            ' Reset runs on the current object before it is replaced, so any other holder of that
            ' same OrderBy reference also sees it cleared.
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            Me.PageIndex = 0
        
        End Sub
        
        ''' <summary>
        ''' Returns to the first page without touching the sort order.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        
        End Sub

        ''' <summary>
        ''' Sets the pagination text and enables each button from PageIndex and the cached
        ''' _TotalPages. _TotalPages is -1 until a count has been stored, for example by LoadData's
        ''' empty-query path or the TotalRecords setter. While it is -1, Next and Last stay enabled.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.
            
            ' Bind the buttons for Pagination.
            
            If DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
                ' The displayed page number is 1-based: PageIndex 0 shows "1". An empty page shows
                ' "0".
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If 
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()
            
            ' FirstButton, PreviousButton, LastButton, NextButton
            
            
            
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' Three states of the page count. A negative value means unknown, so Last stays
            ' enabled. Zero means there is nothing to page. Otherwise Last is disabled only on the
            ' final page, for example with 3 pages and PageIndex 2.
            If _TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else    
                ' When _TotalPages is positive, the TotalPages getter just returns it and no count
                ' query runs.
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If 
            ' Next Button
            If _TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else    
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If 
            ' First and Previous are disabled only on the first page and do not depend on the page
            ' count.
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0) 
            
        End Sub
        
        ''' <summary>
        ''' Rows marked for deferred deletion are deleted. Other visible rows are saved. Hidden rows
        ''' that are not marked, such as new rows removed before saving, are skipped.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the entire table by calling SaveData() on each row
            Dim rec As UserRoleTableControlRow
            ' GetRecordControls returns every row control in the repeater, hidden ones included,
            ' which is why visibility and the deletion list are checked here.
            For Each rec In Me.GetRecordControls()
                If (Me.InDeletedRecordIds(rec)) Then
                    rec.Delete()
                ElseIf (rec.Visible)
                  
                    rec.SaveData()
                
                End If
            Next
            
            ' To force reload
            Me.DataChanged = True
            ' ResetData makes the next AddNewRecords ignore the on-screen new rows, which are now
            ' saved, and, together with DataChanged, makes PreRender reload from the database.
            Me.ResetData = True
            
            ' Set IsNewRecord to False for all records
            Dim rc As UserRoleTableControlRow
            ' Every row is now in the database, so none may be treated as new on later postbacks.
            For Each rc in me.GetRecordControls()
                 rc.IsNewRecord = False
            Next
            ' Clearing the deletion list keeps already-deleted records from being deleted again on
            ' a later save.
            Me.DeletedRecordIds = Nothing
            
        End Sub
        
        ''' <summary>
        ''' Returns an empty compound filter. Derived classes can add join conditions, and every
        ''' query and export in this class picks them up.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
            ' Add filter to Filter property if needed.
            ' The filter could be set from state information saved from a previous page visit
            
            Dim jf As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
            
            ' Add more filters
            Return jf
        End Function

        ''' <summary>
        ''' Returns the live CurrentSortOrder object rather than a copy, so callers that change it
        ''' change the stored sort as well.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
            Return Me.CurrentSortOrder
        End Function
        
        ''' <summary>
        ''' Builds the filter that limits rows to the Role whose record is shown by
        ''' RoleRecordControl elsewhere on the page. It also stores that RoleID as key XML in
        ''' session for the other overload. With no usable master record, it returns a clause with
        ''' RunQuery False so that no rows are loaded.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' This CreateWhereClause is used for loading the data.
            UserRoleTable.Instance.InnerFilter = Nothing
            ' Before this, the shared UserRoleTable.Instance has its InnerFilter cleared, so a
            ' filter left by an earlier query cannot narrow this one.
            Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
            
            ' This where clause is used when updating a record list from the update multiple records page.
            ' The records houdl be updated only if they are in the record list according to the where clause.
            Dim alreadyHasUpdateWhereClause As Boolean = False
            
            Dim applyCurrentSelectionInUpdateMultiple As Boolean = False
            
            
            
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.
            
            Dim whereClauseSelectionOnMasterSlaveRelationship As BaseClasses.Data.KeyValue = new BaseClasses.Data.KeyValue()
            
            ' Searches the whole page, not just this control, because the master Role panel is a
            ' sibling of this table.
            Dim RoleRecordControlRecord As RoleRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "RoleRecordControl"),  RoleRecordControl)
            If Not IsNothing(RoleRecordControlRecord) AndAlso _
                        Not IsNothing(RoleRecordControlRecord.GetRecord()) AndAlso _
                        RoleRecordControlRecord.GetRecord().IsCreated Then 
                    ' A created master record without a RoleID still cannot select any rows.
                    If Not IsNothing(RoleRecordControlRecord.GetRecord.RoleID) Then
                        ' The RoleID is compared as its string form with EqualsTo, giving one
                        ' condition for the child rows.
                        wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, RoleRecordControlRecord.GetRecord.RoleID.ToString())
                
                        
                        ' The same RoleID is recorded as a key value under the column's internal
                        ' name. It is serialized to session below for the search overload.
                        whereClauseSelectionOnMasterSlaveRelationship.AddElement(UserRoleTable.RoleID.InternalName, RoleRecordControlRecord.GetRecord.RoleID.ToString())
                                
                    Else 
                        
                        ' This is a PotentialColumn of TableReference type.
                        ' We are unable to get an available record from the master table "Role"
                        ' so the query has to return 0 records.
                        wc.RunQuery = False
                    
                        Return wc
                    End If
                Else
                    
                        ' Reached when the master control is missing, has no record, or its record
                        ' has not been created yet. In that case there are no child rows to show.
                        wc.RunQuery = False
                    
                        Return wc
                    
                End If
            ' Save the where clause in web session in case it's needed
            HttpContext.Current.Session("UserRoleTableControlWhereClause") = whereClauseSelectionOnMasterSlaveRelationship.ToXmlString()
            
            ' Only this path refreshes the session key. The early returns leave the previous value
            ' in session unchanged.
            return wc
        End Function
        
        
        ''' <summary>
        ''' Rebuilds the RoleID condition from the key XML that the parameterless overload put in
        ''' session, not from RoleRecordControl. If that session entry is missing or is not key XML,
        ''' the returned clause has no conditions.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
            
            
            ' This CreateWhereClause is used for loading the data.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. Where clause set in the URL for this page.
            ' 3. User selected search criteria.
            ' 4. User selected filter criteria.
          
            Dim alreadyHasUpdateWhereClause As Boolean = false
            Dim applyCurrentSelectionInUpdateMultiple As Boolean = false
            
            ' Begin Unmatched Role
            
            
            Dim appPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            ' This session key is written only by the parameterless CreateWhereClause. This
            ' overload therefore depends on that one having run earlier in the same session.
            Dim masterSlaveWhereClause As String = DirectCast(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)
            If Not IsNothing(masterSlaveWhereClause) AndAlso KeyValue.IsXmlKey(masterSlaveWhereClause) Then
                Dim keyValueRoleRecordControlMasterSlav As KeyValue = BaseClasses.Data.KeyValue.XmlToKey(masterSlaveWhereClause)
                If Not IsNothing(keyValueRoleRecordControlMasterSlav) Then
                    
                    ' The filter is added only when the stored key actually carries a RoleID
                    ' column.
                    If keyValueRoleRecordControlMasterSlav.ContainsColumn(UserRoleTable.RoleID) Then
                    
                    wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, keyValueRoleRecordControlMasterSlav.GetColumnValue(UserRoleTable.RoleID).ToString())
                    
                    End If
                    
                End If
            End If
            
            ' End Unmatched Role
            
            
            Return wc
        End Function
        
        
        ''' <summary>
        ''' Convenience form that leaves HTML in the text as is.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String,ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String,ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem,columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
        
        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the chosen search mode. If so, it
        ''' cuts a display snippet of about columnLength characters and adds it to resultList when
        ''' not already present. It returns True only when something was added, and False for no
        ''' match, a snippet without the prefix, an empty snippet or a duplicate.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String,ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String,ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            
            If stripHTML Then

                ' Both strings are stripped the same way, so positions found in one can be used
                ' against the other.
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            
            End If
        
            ' Case-insensitive position of the prefix under the current culture. It is -1 when the
            ' prefix does not occur.
            Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim firstIndex As Integer
            Dim displayText As String = ""
            Dim wordsStartFilter As Boolean = False
            Dim resultAdded As Boolean = False
            ' In words-starting mode, a match not at position 0 counts only if it follows a word
            ' separator.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not matchIndex = 0 Then
               
               ' AutoTypeAheadWordSeparators goes into the pattern unescaped, so it must be a
               ' valid regular expression fragment, such as a character class, for example a class
               ' containing a space and a comma. Only the prefix is escaped.
               Dim regExpWordsStartFilter As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
               If regExpWordsStartFilter.IsMatch(resultItem) Then
                    ' The match begins at the separator, so matchIndex points one character before
                    ' the prefix itself.
                    matchIndex = regExpWordsStartFilter.Match(resultItem).Index
                    wordsStartFilter = True
               End If
            
               ' When that character is not a space, the index is moved back to the start of the
               ' whole token that contains the match. The matchIndex >= 0 test keeps Chars from
               ' being called with -1.
               If matchIndex >= 0 AndAlso Not resultItem.Chars(matchIndex).ToString() = " " Then
               
                     ' Need to go to start of each token
                     Dim regExpTokenStart As Regex = New Regex("\S*" + (AutoTypeAheadWordSeparators + Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
                    
                     If regExpTokenStart.IsMatch(resultItem) Then
                          matchIndex = regExpTokenStart.Match(resultItem).Index
                          wordsStartFilter = True
                     End If
               End If
        
            End If
            
            ' A candidate goes on if the prefix starts the string, starts a word in words-starting
            ' mode, or occurs anywhere in anywhere mode. Everything else falls through and returns
            ' False.
            If matchIndex = 0 Or wordsStartFilter Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' If match found set display result according to AutoTypeAheadDisplayFoundText property
                '   “atBeginningOfMatchedString” - Begin display at the beginning of string containing match.  
                '      Do not replace the beginning of string with an ellipsis.
                '   “inMiddleOfMatchedString” - Display on both sides of matched string.  
                '     Replace ends with an ellipsis.
                '   “atEndOfMatchedString (Default)” - End display at the end of string containing match.  
                '      Do not replace the end of string with an ellipsis.
                
                '  NOTE: in the first 2 cases replace the entire first word containing search match 
                '  with ellipsis if appropriate.
                 
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' atBeginningOfMatchedString
                    
                    Dim regExpMatchToEndOfString As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
               ' In anywhere mode, the start moves back to the beginning of the word containing
               ' the match. Example: "Sarasota Springs" with prefix "spr" gives matchIndex 9, the
               ' start of "Springs".
               If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                   
                    If regExpMatchToEndOfString.IsMatch(resultItem) Then
                    
                         matchIndex = regExpMatchToEndOfString.Match(resultItem).Index
                         wordsStartFilter = True
                    
                    End If
               End If
               
                    
                    
                    ' If the text from the match to the end fits, it is shown whole. Continuing
                    ' the example with columnLength 20, 16 - 9 = 7 ≤ 20, so the snippet is
                    ' "Springs". Longer tails are cut to whole words within columnLength.
                    If (Len(resultItem) - matchIndex <= columnLength) Then
                        'If length of result >= length of end of string starting with 
                        'first word containing match display and return result
                        If (matchIndex = 0) Then
                            displayText = resultItem
                        Else
                            displayText = resultItem.Substring(matchIndex)
                        End If
                    Else
                        ' Get whole words
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex, matchIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                        
                      ' inMiddleOfMatchedString
                    ' Put the searchText in the middle of the result if possible
                    Dim distanceToEndOfString As Integer = CInt(columnLength / 2)
                    ' Half the column width is the margin kept on each side of the match. With
                    ' columnLength 20 it is 10. Short items are shown whole.
                    If Len(resultItem) <= columnLength Then
                        displayText = resultItem
                    ElseIf (matchIndex + Len(prefixText) >= Len(resultItem) - 1) OrElse Len(resultItem) - matchIndex < distanceToEndOfString Then
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf matchIndex <= distanceToEndOfString Then
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - distanceToEndOfString, CInt(matchIndex - distanceToEndOfString + columnLength), StringUtils.Direction.Both)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' atEndOfMatchedString
                      
                    Dim regExprMatchFirstSpaceAfterMatch As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    
                    ' Looks for the prefix again from the match start. endOfMatch lands just past
                    ' it, and at least one character beyond matchIndex.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchIndex + 1) Else endOfMatch = matchIndex + 1
                    ' The snippet ends at the first whitespace after the match, or at the end of
                    ' the string. Example: "Sarasota Springs" with prefix "sar" gives endOfMatch
                    ' 3, then the space at 8, so the cut point is 8.
                    If regExprMatchFirstSpaceAfterMatch.IsMatch(resultItem, endOfMatch) Then
                         matchIndex = regExprMatchFirstSpaceAfterMatch.Match(resultItem, endOfMatch).Index
                    Else
                         matchIndex = resultItem.Length
                    End If
                    
                    If matchIndex > Len(resultItem) Then
                        matchIndex = Len(resultItem)
                    End If
    
                    ' A cut point within columnLength keeps everything from the start. In the
                    ' example, 8 ≤ 20 gives "Sarasota". Longer cases take whole words that end at
                    ' the cut point.
                    If matchIndex <= columnLength Then
                          ' If the startIndex <= length of substring then include everything 
                          ' from beginning of resultItem to get "sarasota sa"
                          displayText = resultItem.Substring(0, matchIndex)
                    Else
                         displayText = StringUtils.GetSubstringWithWholeWords(resultItem, (matchIndex - columnLength), matchIndex, StringUtils.Direction.Backward)
                    End If

                End If
                ' Check for match in first column length.
                firstIndex = displayText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                 ' firstIndex = -1 if no match
                If firstIndex < 0 Then
                    ' Whole-word trimming can drop the prefix from the snippet. An unrecognised
                    ' display mode leaves displayText empty. Either way nothing is added.
                    Return False
                End If
                ' search text matches start of a word.   
                ' Make sure returned result does not contain a CRLF
                Dim regExpCRLNFirst As Regex = New Regex("(" & Constants.vbCrLf & "|" & Constants.vbLf & ")", RegexOptions.IgnoreCase)
                Dim firstCRLFIndex As Integer = -1
                ' The snippet is cut at the first line break after the prefix, so a suggestion
                ' never spans lines.
                If regExpCRLNFirst.IsMatch(displayText, firstIndex) Then
                    firstCRLFIndex = CInt(regExpCRLNFirst.Match(displayText, firstIndex).Index)
                End If
                If firstCRLFIndex > -1 Then
                    displayText = displayText.Substring(0, firstCRLFIndex)
                End If
                ' Check if there is a line break in displayText before the prefixText. 
                ' Return only from that boundary.
                Dim regExpCRLNLast As Regex = New Regex("(" & Constants.vbCrLf & "|" & Constants.vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim lastCRLFIndex As Integer = -1
                ' A right-to-left regex started at the prefix position finds the nearest earlier
                ' line break. The snippet then starts just after it, and the match length covers
                ' both CRLF and a lone LF.
                If regExpCRLNLast.IsMatch(displayText, firstIndex) Then
                    lastCRLFIndex = CInt(regExpCRLNLast.Match(displayText, firstIndex).Index)
                End If
                If lastCRLFIndex > -1 Then
                    displayText = displayText.Substring(lastCRLFIndex + regExpCRLNLast.Match(displayText, firstIndex).Length)
                End If
                ' Add the extracted string to the array list if it is not empty
                ' and not already in the list
                If Not String.IsNullOrEmpty(displayText) AndAlso Not resultList.Contains(displayText) Then
                    ' resultList is shared across calls for many items, so the Contains check
                    ' keeps identical snippets from being listed twice.
                    resultList.Add(displayText)
                    resultAdded = True
                End If
            End If
            Return resultAdded
        End Function
    
        Protected Overridable Sub GetPageSize()
            ' Retrieve pagesize from the pagesize control.
            
            If Me.Pagination.PageSize.Text.Trim <> "" Then
                Try
                Catch ex As Exception ' Ignore if PageSize is not an integer
                End Try
            End If
            
        End Sub
    
        ''' <summary>
        ''' Puts unsaved rows in front of DataSource. Unless ResetData is set, visible new rows
        ''' already on screen are carried over first, with their typed UserId0 and their preserved
        ''' UI data. Then AddNewRecord blank records are put before them. UIData is prepended in the
        ''' same order, so indexes stay aligned for DataBind.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)
            
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim recCtl As UserRoleTableControlRow
                
                
                Dim parent As Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
                ' Without the repeater the method returns here, before AddNewRecord is reset, so
                ' any requested blank rows stay pending.
                If parent Is Nothing Then Return
                
                For Each repeaterItem As RepeaterItem In parent.Items
                
                    recCtl = CType(repeaterItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                
                
                    ' Hidden new rows are ones removed through deferred deletion, so they are not
                    ' carried over.
                    If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
                    
                        Dim rec As UserRoleRecord = New UserRoleRecord()
                        
                        ' Only a non-empty UserId0 text is parsed into the new record. An empty
                        ' field leaves the column unset.
                        If (recCtl.UserId0.Text <> "") Then
                            rec.Parse(recCtl.UserId0.Text, BaseUserRoleTable.UserId0)
                        End If
                        newUIDataList.Add(recCtl.PreservedUIData())
                        newRecordList.Add(rec)
                    
                    End If
                Next
                                
                                    
            End If
            
            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each blank record is inserted at position 0. Example: one carried-over row and
            ' AddNewRecord = 2 give [blank, blank, carried], ahead of the fetched records.
            For index = 1 To AddNewRecord
                
                newRecordList.Insert(0, New UserRoleRecord())
                newUIDataList.Insert(0, New Hashtable())
            
            Next
            ' The request is used up so that later reloads do not add the blank rows again.
            AddNewRecord = 0
            
            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' Relies on DataSource already being set, as LoadData does before every call here.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)
                
                Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                
            End If
            
            ' Add the existing UI data to this hash table
            If newUIDataList.Count > 0 Then
                UIData.InsertRange(0, newUIDataList)
            End If
            
        End Sub
        
        ''' <summary>
        ''' New rows have nothing in the database to delete, so they are never listed. Ids are kept
        ''' as "[id1],[id2]" in one string that travels through view state and session.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
            If (rec.IsNewRecord()) Then
                Return
            End If 
        
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If
            
            ' The brackets let InDeletedRecordIds match whole ids only. "[12]" is not found inside
            ' "[112]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub
        
        ''' <summary>
        ''' Returns False when the list is Nothing or blank. Otherwise it does a bracketed substring
        ''' search for the row's unique id.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
            Return DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function
        
        
        ''' <summary>
        ''' Pending deferred deletions, carried between postbacks by SaveViewState and
        ''' LoadViewState. They are applied by SaveData and cleared there.
        ''' </summary>
        Private _DeletedRecordIds As String
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        
        Public Overridable Sub SetSortByLabel1()
            ' Setup SortByLabel1.
            
        End Sub
        
        ''' <summary>
        ''' Keeps the dropdown's current choice if it has one, or else takes the choice saved in
        ''' session, and rebuilds the list around it.
        ''' </summary>
        Public Overridable Sub SetOrderSort1()
            ' Setup OrderSort1.
            
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        
        End Sub

        
        
        
        ''' <summary>
        ''' Rebuilds the fixed list on each bind: a placeholder plus ascending and descending
        ''' UserID. These "column direction" values are what OrderSort1_SelectedIndexChanged takes
        ''' apart.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Setup the dropdown items.
            Me.OrderSort1.Items.Clear()
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            ' Populate the control from the table/view.
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Ascending}"), "UserID Asc"))
                
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Descending}"), "UserID Desc"))
                
            ' Set the selectedValue.
            Try
                ' A selected value that cannot be set is ignored, and the list keeps its default
                ' selection.
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            
            Catch ex As Exception
            End Try
            
            ' Remove the previous selection if "Search for..."
            If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
                Me.OrderSort1.SelectedValue = Nothing
            End If    
                
        End Sub

        ''' <summary>
        ''' Reloads and rebinds only when the page is refreshed or a handler set DataChanged or
        ''' ResetData, and only when no handler flagged an error. The reload and the bind share one
        ''' transaction. A failure becomes a client alert instead of an error page, and
        ''' EndTransaction always runs.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            
            Try
                DbUtils.StartTransaction
                
                ' Done on every render, whether or not data is reloaded, so the export buttons
                ' always cause full postbacks.
                RegisterPostback()
                
                If (Not Me.Page.ErrorOnPage) AndAlso _
                    (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load Data from the database
                    Me.LoadData()
                    ' Data Bind will call the Set method for all the UI controls.
                    ' and populate data in those controls. This method also calls PreRender
                    ' event for all the child user controls in this panel.
                    Me.DataBind()
                End If    
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
        End Sub

        ''' <summary>
        ''' Saves the sort selection, sort order, page position and deletion list under this
        ''' control's keys. Control_Init reads them back when the user returns, and DataBind clears
        ''' them after the next bind.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            
            ' Save filter controls to values to session.
            
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
                
            
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
        End Sub
        
        ''' <summary>
        ''' Runs in Control_Load on every request. Besides the sort selection, it records the page's
        ''' virtual path in session for the search overload of CreateWhereClause.
        ''' </summary>
        protected sub SaveControlsToSession_Ajax()
            ' Save filter controls to values to session.
            
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
            
        End sub
        
        ''' <summary>
        ''' Removes each key that SaveControlsToSession writes, plus the base class's own keys.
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
        ''' Restores state saved by SaveViewState. An empty or missing sort falls back to
        ''' OrderBy(True, False). Page index, page size and the deletion list are restored only if
        ''' present, except that the infinite-scroll modes described below change how the page index
        ''' is handled.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)
            
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            
            Dim pageIndexValue As String
            ' Check whether there's a pagination control active on page
            Dim paginationControl As Control = Me.FindControl("Pagination")
            Dim activePaginationControl As String = ""
            If Not paginationControl Is Nothing Then
                ' The pagination control's hidden "_Summary" text box names its mode. This is the
                ' only way the code tells the infinite-scroll variants apart.
                Dim paginationControlSummary As Control = paginationControl.FindControl("_Summary")
                If Not paginationControlSummary Is Nothing Then

                    If CType(paginationControlSummary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                        activePaginationControl = "Infinite Pagination"
                    End If
                    If CType(paginationControlSummary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        activePaginationControl = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' In "Infinite Pagination" mode, the saved page index is not restored at all.
            If Not activePaginationControl.Equals("Infinite Pagination") Then
                If _
                     Not Page.ClientQueryString.Contains("InfiIframe") AndAlso activePaginationControl.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                
                ' SaveViewState stores the index as an Integer, and CType converts it back to a
                ' String here before CInt.
                pageIndexValue = CType(ViewState("Page_Index"), String)
                If pageIndexValue IsNot Nothing Then
                
                        
                    Me.PageIndex = CInt(pageIndexValue)
                
            End If
            End If
            Dim pageSizeValue As String
            pageSizeValue = CType(ViewState("Page_Size"), String)
            If pageSizeValue IsNot Nothing Then
            
                    
                Me.PageSize = CInt(pageSizeValue)
                
            
            End If
            
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
            
        End Sub

        ''' <summary>
        ''' Writes the sort, paging and deletion state before calling the base class, so these
        ''' entries are included in the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            
            ' View State for Filter Controls
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function
        
        Public Overridable Sub SetExcelButton()
            
        End Sub
        
        ''' <summary>
        ''' Gives the Import button a centred 700×500 popup for the import page, with the query
        ''' string encrypted. For example, an available height of 900 gives a top of 200. Returning
        ''' false stops the button from posting back.
        ''' </summary>
        Public Overridable Sub SetImportButton()
            
            Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=UserRole"
            Me.ImportButton.Attributes("onClick") = "window.open('" + Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) + "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
        End Sub
        
        ''' <summary>
        ''' Resolves the {RoleRecordControl:FV:RoleID} token through this control's and the page's
        ''' URL expansion, then adds the encrypted popup style and the tracker's client id. The
        ''' button then opens the add page in a popup without posting back.
        ''' </summary>
        Public Overridable Sub SetNewButton()
            Try
                
            Dim url As String = "../UserRole/Add-UserRole.aspx?RoleID={RoleRecordControl:FV:RoleID}&TabVisible=False&SaveAndNewVisible=False"
            url = ModifyRedirectUrl(url, "", True)
            url = Page.ModifyRedirectUrl(url,"",True)
            url = url & "&RedirectStyle=" & Me.Page.Encrypt("Popup",True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID,True)
            
            Dim javascriptClick As String = ""
            
            javascriptClick &= "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
            
            ' Any failure in building the URL skips this assignment, leaving the button without
            ' the popup script.
            Me.NewButton.Attributes("onClick") = javascriptClick & "return false;"
               
            Catch ex as Exception
                ' If the NEW Record button specifies a URL, then fail gracefully
            End Try
        End Sub
        
        Public Overridable Sub SetPDFButton()
            
        End Sub
        
        Public Overridable Sub SetWordButton()
            
        End Sub
        
        Public Overridable Sub SetActions1Button()
            
        End Sub
        
        ''' <summary>
        ''' Points the Filters button's arrow image at the expand icon. It is called during
        ''' DataBind.
        ''' </summary>
        Public Overridable Sub SetFilters1Button()
            
            Dim ctl As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            
            ctl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            
        End Sub
        
        ''' <summary>
        ''' Only moves to the first page and sets DataChanged. The reload itself happens in
        ''' Control_PreRender.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for FirstPage of Pagination.
            Try
                Me.PageIndex = 0
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' The last page index is not known yet. Setting DisplayLastPage lets LoadData compute it
        ''' from the record count.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for LastPage of Pagination.
            Try
                ' Set DisplayLastPage
                Me.DisplayLastPage = True
                
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' No upper bound is checked here. If the new index goes past the data, LoadData finds an
        ''' empty page and falls back to the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for NextPage of Pagination.
            Try
                Me.PageIndex += 1
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' Reads the new page size and the page number typed into the pager. The number is 1-based,
        ''' so "3" becomes PageIndex 2. A non-numeric entry throws. ErrorOnPage then stops the
        ''' PreRender reload, even though DataChanged was already set.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Update PageIndex to the highest coherent value
            Try
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' The first page has nothing before it, so the index only decreases and a reload is only
        ''' requested when above 0.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for PreviousPage of Pagination.
            Try
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' Exports every record that matches the current filter and sort, not just the visible
        ''' page. More than 10,000 records are streamed as CSV. Smaller sets go into an Excel
        ''' workbook. Both are fetched in batches and written directly to the Response inside a
        ''' transaction.
        ''' </summary>
        Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Excel of Image.
            Try
  
                DbUtils.StartTransaction
                
                Dim wc As WhereClause = CreateWhereClause()
                
                Dim orderByClause As OrderBy = Nothing
                
                    orderByClause = CreateOrderBy()
                    
                Dim loopComplete As Boolean = False
                Dim recordsPerIteration As Integer = 0
                Dim iterationRecordList As ArrayList
                Dim linkToRecordInExport As Object = ""
                Dim compoundWhere As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()
                
                ' Get the total number of records to be exported
                TotalRecords = BaseUserRoleTable.GetRecordCount(compoundWhere, wc)
                If (TotalRecords > 10000) Then
                    ' Use export to csv if number of records are more than 10,000
                    Dim colList() As BaseClasses.Data.BaseColumn = {BaseUserRoleTable.UserId0, Nothing}
                    Dim exportCSVObjectForLargeData As New ExportDataToCSV(UserRoleTable.Instance, wc, orderByClause, colList)
                    exportCSVObjectForLargeData.StartExport(Page.Response, True)
                    ' Get the structure of the export file
                    Dim dataToExport As DataForExport = New DataForExport(UserRoleTable.Instance, wc, orderByClause, colList, compoundWhere)
                    ' Batches are fetched until GetRows returns Nothing or a batch comes back
                    ' shorter than pageSize. If pageSize were 1000 with 2500 rows, the batches
                    ' would be 1000, 1000 and 500, and the third ends the loop.
                    Do Until loopComplete
                        ' Get records from database for each iteration
                        iterationRecordList = dataToExport.GetRows(exportCSVObjectForLargeData.pageSize)
                        If iterationRecordList Is Nothing Then
                            Exit Do
                        End If
                        ' Get the number of records that have been fetched from the database
                        recordsPerIteration = iterationRecordList.Count
                        ' Each record writes one CSV line, with one cell per column that is
                        ' included in the export.
                        For Each recordToExport As BaseRecord In iterationRecordList
                            For Each colToExport As BaseColumn In dataToExport.ColumnList
                                If colToExport Is Nothing Then
                                    Continue For
                                End If
                                ' Check if column should be included in export. Some columns are not included.
                                If Not dataToExport.IncludeInExport(colToExport) Then
                                    Continue For
                                End If
                                
                                linkToRecordInExport = recordToExport.GetValue(colToExport).ToString()
                                
                                exportCSVObjectForLargeData.WriteColumnData(linkToRecordInExport, dataToExport.IsString(colToExport))
                            Next
                            exportCSVObjectForLargeData.WriteNewRow()
                        Next
                        '  Check if all the records for this iteration have been written to the export file. If not processing is complete.
                        If recordsPerIteration < exportCSVObjectForLargeData.pageSize Then
                            loopComplete = True
                        End If
                    Loop
                    exportCSVObjectForLargeData.FinishExport(Page.Response)
                    Return
                End If
                
                ' The Excel path first defines the header columns, each with a width, data type
                ' and display format. It then adds one row per record.
                Dim export As New ExportDataToExcel(UserRoleTable.Instance, wc, orderByClause)
                If Not Page.Response Is Nothing Then
                    export.CreateExcelBook()
                    Dim cellWidthForColumn As Integer = 0
                    Dim counter As Integer = 0
                    Dim dataToExport As DataForExport = New DataForExport(UserRoleTable.Instance, wc, orderByClause, Nothing, compoundWhere)
                    dataToExport.ColumnList.Add(New ExcelColumn(BaseUserRoleTable.UserId0, "Default"))
                    For Each colToExport As ExcelColumn In dataToExport.ColumnList
                        cellWidthForColumn = export.GetExcelCellWidth(colToExport)
                        If dataToExport.IncludeInExport(colToExport) Then
                            ' counter numbers only the included columns. The row loop restarts it
                            ' for each record and skips the same columns, so cells line up with
                            ' the header.
                            export.AddColumnToExcelBook(counter, colToExport.ToString(), export.GetExcelDataType(colToExport), cellWidthForColumn, export.GetDisplayFormat(colToExport))
                            counter += 1
                        End If
                    Next
            
                    Do Until loopComplete
                        iterationRecordList = dataToExport.GetRows(export.pageSize)
                        If iterationRecordList Is Nothing Then
                            Exit Do
                        End If
                        ' Get the number of records that have been fetched from the database
                        recordsPerIteration = iterationRecordList.Count
            
                        For Each recordToExport As BaseRecord In iterationRecordList
                            export.AddRowToExcelBook()
                            counter = 0
                            For Each colToExport As ExcelColumn In dataToExport.ColumnList
                                If Not dataToExport.IncludeInExport(colToExport) Then
                                    Continue For
                                End If
                                ' Create a boolean value to check if foreign key value 
                                ' This condition will be checked only for foreign key values
                                Dim expandableFK As Boolean = colToExport.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(colToExport.DisplayColumn)
                        
                                'If the column is defined as a nonExpanded foreignKey column then get the 
                                ' value of column from Foreign key table otherwise leave as it is
                                If expandableFK AndAlso colToExport.DisplayColumn.IsApplyDisplayAs  Then
                                    linkToRecordInExport = BaseUserRoleTable.GetDFKA(recordToExport.GetValue(colToExport.DisplayColumn).ToString(), colToExport.DisplayColumn, Nothing)
                                         
                                    If linkToRecordInExport Is Nothing Then
                                        ' If there is no Display As defined, then use the format.
                                        linkToRecordInExport = recordToExport.Format(colToExport.DisplayColumn)
                                    End If
                                        
                                Else                          
                                    linkToRecordInExport = export.GetValueForExcelExport(colToExport, recordToExport)
                                End If
                                export.AddCellToExcelRow(counter, export.GetExcelDataType(colToExport), linkToRecordInExport, colToExport.DisplayFormat)
                                counter += 1
                            Next
                        Next
                        If recordsPerIteration < export.pageSize Then
                            loopComplete = True
                        End If
                    Loop
            
                    export.SaveExcelBook(Page.Response)
                End If
                
            Catch ex As Exception
                ' Rolls back, flags the page error so PreRender skips reloading, and shows the
                ' message as an alert.
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        ''' <summary>
        ''' The Import button's client script returns false, so in practice the import runs in the
        ''' popup page. Server-side, this handler only opens and closes a transaction.
        ''' </summary>
        Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Import of Image.
            Try
                DbUtils.StartTransaction
                
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        ''' <summary>
        ''' Server-side version of the New button. It passes any incoming RedirectStyle through,
        ''' resolves the RoleID token, and on success registers a startup script that opens the add
        ''' page in a popup. If resolving fails, no popup is opened and an alert is shown instead.
        ''' </summary>
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for NewButton of Image.
            Dim url As String = "../UserRole/Add-UserRole.aspx?RoleID={RoleRecordControl:FV:RoleID}&TabVisible=False&SaveAndNewVisible=False"
            If MyBase.Page.Request("RedirectStyle") <> "" Then
                      
                ' The incoming value is URL-encoded before it is added, so it cannot break the
                ' query string.
                url = url & "&RedirectStyle=" & HttpUtility.UrlEncode(MyBase.Page.Request("RedirectStyle"))
                
            End If
        
            Dim ShouldRedirect as Boolean = True
            Dim redirectUrl As String = ""
            Try
                DbUtils.StartTransaction
                url = ModifyRedirectUrl(url, "", True)
                url = Page.ModifyRedirectUrl(url,"",True)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                ShouldRedirect = False
                
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
            End Try
            If ShouldRedirect Then
                ' Makes the page save its controls to session, so this grid's sort and paging come
                ' back when the popup returns.
                Page.ShouldSaveControlsToSession = True
                
            url = url & "&RedirectStyle=" & Me.Page.Encrypt("Popup",True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID,True)
            
            Dim javascriptClick As String = ""
            
            ' The URL is JavaScript-string-encoded because it is embedded inside a quoted script
            ' argument.
            javascriptClick &= "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
                    
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", javascriptClick, True)
            End If
        End Sub
        ''' <summary>
        ''' Builds a one-column PDF of UserId0 for all matching records, fetched in pages of 5,000,
        ''' and sends it as "UserRole.pdf".
        ''' </summary>
        Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for PDF of Image.
            Try
                DbUtils.StartTransaction
                
                Dim userGeneratedReport As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
                userGeneratedReport.SpecificReportFileName = Page.Server.MapPath("Show-Role.PDFButton.report") 
                userGeneratedReport.Title = "UserRole"
                userGeneratedReport.AddColumn(UserRoleTable.UserId0.Name, ReportEnum.Align.LeftAlign, "${UserId0}", ReportEnum.Align.LeftAlign, 18)
                
                Dim maxRows As Integer = 5000
                Dim rowsFetched As Integer = 0
                userGeneratedReport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                userGeneratedReport.ApplicationPath = MyBase.Page.MapPath(MyBase.Page.Request.ApplicationPath)
                Dim wc As WhereClause = CreateWhereClause()
                                
                Dim orderByClause As OrderBy = CreateOrderBy()
                 
                Dim jf As BaseFilter = CreateCompoundJoinFilter()
                Dim pageNumber As Integer = 0
                Dim totalRecordCount As Integer
                totalRecordCount = BaseUserRoleTable.GetRecordCount(jf, wc)
                Dim columns As ColumnList = BaseUserRoleTable.GetColumnList()
                
                Dim arrList As UserRoleRecord() = Nothing

                
                ' Stops once rowsFetched reaches the count taken beforehand. For example, 12,000
                ' records take pages 0, 1 and 2 of 5,000, 5,000 and 2,000 rows. When RunQuery is
                ' False, no rows are written and the loop exits after the first fetch.
                Do
                    arrList = BaseUserRoleTable.GetRecords(jf, wc, orderByClause, pageNumber, maxRows)
                    If Not arrList Is Nothing AndAlso arrList.Length > 0 AndAlso wc.RunQuery Then
                        For Each rec As UserRoleRecord In arrList
                        
                            ' A null UserId0 writes an empty cell. Otherwise the display-as value
                            ' is used when the column is an expandable foreign key with display-as
                            ' enabled and a value is found, and the formatted raw value is used in
                            ' every other case.
                            If Utils.MiscUtils.IsNull(rec.UserId0) Then
                                userGeneratedReport.AddData("${UserId0}", "", ReportEnum.Align.LeftAlign, 300)
                            
                            Else
                                Dim FKValue As String = ""
                                Dim expandableFK As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                                FKValue = BaseUserRoleTable.GetDFKA(rec.UserId0.ToString(), BaseUserRoleTable.UserId0, Nothing)
                                If (expandableFK AndAlso FKValue IsNot Nothing AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs ) Then
                                    userGeneratedReport.AddData("${UserId0}", FKValue, ReportEnum.Align.LeftAlign, 300)
                                Else
                                        userGeneratedReport.AddData("${UserId0}", rec.Format(BaseUserRoleTable.UserId0), ReportEnum.Align.LeftAlign, 300)
                                End If
                            End If
                            userGeneratedReport.WriteRow()
                        Next
                        ' Get the next iteration of records
                        pageNumber += 1
                        
                        rowsFetched += arrList.Length
                    End If
                Loop While (Not arrList Is Nothing AndAlso rowsFetched < totalRecordCount AndAlso wc.RunQuery)
                userGeneratedReport.Close()
                
                ' The report title supplies the attachment file name.
                Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, userGeneratedReport.Title & ".pdf", userGeneratedReport.ReportInByteArray, 0, True)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        ''' <summary>
        ''' Same paging and cell rules as the PDF export, but the result is a Word document saved
        ''' with save() and sent as "UserRole.doc".
        ''' </summary>
        Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Word of Image.
            Try
                DbUtils.StartTransaction
                
                ' CreateWordReport
                
                Dim userGeneratedReport As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
                userGeneratedReport.SpecificReportFileName = Page.Server.MapPath("Show-Role.WordButton.word") 
                userGeneratedReport.Title = "UserRole"
                userGeneratedReport.AddColumn(UserRoleTable.UserId0.Name, ReportEnum.Align.LeftAlign, "${UserId0}", ReportEnum.Align.LeftAlign, 18)
                Dim wc As WhereClause = CreateWhereClause()
                
                Dim orderByClause As OrderBy = CreateOrderBy()
                 
                Dim jf As BaseFilter = CreateCompoundJoinFilter()
                Dim maxRows As Integer = 5000
                Dim pageNumber As Integer = 0
                Dim rowsFetched As Integer = 0
                Dim totalRecordCount As Integer = BaseUserRoleTable.GetRecordCount(jf, wc)
                userGeneratedReport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                userGeneratedReport.ApplicationPath = MyBase.Page.MapPath(MyBase.Page.Request.ApplicationPath)
                Dim columns As ColumnList = BaseUserRoleTable.GetColumnList()
                
                Dim arrList As UserRoleRecord() = Nothing
                Do
                    arrList = BaseUserRoleTable.GetRecords(jf, wc, orderByClause, pageNumber, maxRows)
                    If Not arrList Is Nothing AndAlso arrList.Length > 0 AndAlso wc.RunQuery Then
                        For Each rec As UserRoleRecord In arrList                         
                        
                            If Utils.MiscUtils.IsNull(rec.UserId0) Then
                                userGeneratedReport.AddData("${UserId0}", "", ReportEnum.Align.LeftAlign, 300)
                            
                            Else
                                Dim FKValue As String = ""
                                Dim expandableFK As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                                FKValue = BaseUserRoleTable.GetDFKA(rec.UserId0.ToString(), BaseUserRoleTable.UserId0, Nothing)
                                If (expandableFK AndAlso FKValue IsNot Nothing AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs ) Then
                                    userGeneratedReport.AddData("${UserId0}", FKValue, ReportEnum.Align.LeftAlign, 300)
                                Else
                                        userGeneratedReport.AddData("${UserId0}", rec.Format(BaseUserRoleTable.UserId0), ReportEnum.Align.LeftAlign, 300)
                                End If
                            End If
                            userGeneratedReport.WriteRow()
                        Next
                        pageNumber += 1
                        rowsFetched += arrList.Length
                    End If
                Loop While (Not arrList Is Nothing AndAlso rowsFetched < totalRecordCount AndAlso wc.RunQuery)
                        
                    userGeneratedReport.save()
                
                Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, userGeneratedReport.Title & ".doc", userGeneratedReport.ReportInByteArray, 0, True)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Click handler for Actions1 of ThemeButtonWihLinkList.
            Try
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Click handler for Filters1 of ThemeButtonWihLinkList.
            Try
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
        End Sub
        
        ''' <summary>
        ''' Turns a dropdown value such as "UserID Asc" into a sort. Uppercasing and splitting give
        ''' ["USERID", "ASC"]. Removing the last token leaves "USERID", which is swapped for the
        ''' matching column's internal name. The sort is reset and that column added in the chosen
        ''' direction.
        ''' </summary>
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

            Dim sortTokens As String() = Nothing
            Dim newString As String = Me.OrderSort1.SelectedValue.ToUpper()
            sortTokens = Split(newString, " ")
            If Not newString = "" Then
                ' The placeholder "--PLEASE_SELECT--" is a single token, so removing it leaves an
                ' empty name.
                newString = newString.Replace(sortTokens(sortTokens.Length - 1), "").TrimEnd()
                For Each column As BaseColumn In UserRoleTable.GetColumns()
                    If column.Name.ToUpper = newString Then
                        newString = column.InternalName.ToString
                    End If
                Next
            End If
            Dim ctl As OrderByItem = Me.CurrentSortOrder.Find(UserRoleTable.GetColumnByName(newString))
            ' Check the current state of the sort.
            If ctl Is Nothing Or Not (Me.CurrentSortOrder.Items Is Nothing) Then
                ' The sort is cleared only when the name resolves to a real column. A value that
                ' resolves to no column, such as the placeholder, leaves the existing sort
                ' unchanged.
                If Not UserRoleTable.GetColumnByName(newString) Is Nothing Then
                    Me.CurrentSortOrder.Reset()
                End If
                ' A geographic sort is swapped for a plain default before a column sort is added
                ' to it.
                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then Me.CurrentSortOrder = New OrderBy(True, False)
                If Not newString = "--PLEASE_SELECT--" Then
                    If Not UserRoleTable.GetColumnByName(newString) Is Nothing Then
                        ' The direction comes from the last token, checked for ASC before DESC.
                        If sortTokens(sortTokens.Length - 1).Contains("ASC") Then
                            Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(newString), OrderByItem.OrderDir.Asc)
                        ElseIf sortTokens(sortTokens.Length - 1).Contains("DESC") Then
                            Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(newString), OrderByItem.OrderDir.Desc)
                        End If
                    End If
                End If
            End If
            ' Always requests a reload, so PreRender re-queries with the new sort.
            Me.DataChanged = True
        
        End Sub
        
  
        ''' <summary>
        ''' Counted lazily with the current join and where filters, then cached. The setter also
        ''' derives TotalPages whenever PageSize is positive. For example, 23 records at 10 per page
        ''' give 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If _TotalRecords < 0 Then
                    _TotalRecords = BaseUserRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return _TotalRecords
            
            End Get
            Set(ByVal value As Integer)
                If PageSize > 0 Then
                    TotalPages = CInt(Math.Ceiling(CDbl(value) / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means not counted yet. The getter and LoadData test for a negative value before
        ''' querying.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' Derived from TotalRecords on first read, which may run the count query.
        ''' BindPaginationControls reads the field directly to avoid triggering that.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If _TotalPages < 0 Then
                    TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / Me.PageSize))
                End If
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means unknown. BindPaginationControls keeps Next and Last enabled in that state.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        ''' <summary>
        ''' Set by the Last button and by LoadData's empty-page fallback. It is not kept in view
        ''' state, so it lasts for one request only.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean
        
        ' Methods to get Sort Expression
        
        'CurrentSortOrder variable hold the sort order clause of the query 
        'generated based on user's selection in the sort dropdown. Current sort order is first 
        'sort order to be applied when user query the page (not click on search button).
        
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        ''' <summary>
        ''' Set from session in Control_Init and from view state in LoadViewState. It is replaced by
        ''' a default when neither holds a value.
        ''' </summary>
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        
        ''' <summary>
        ''' Data source object that will be used to populate the UI controls in this panel.
        ''' </summary>
        ''' 
        Public Property DataSource() As UserRoleRecord()
            Get
                Return CType(Me._DataSource, UserRoleRecord())
            End Get
            Set(ByVal value As UserRoleRecord())
                Me._DataSource = value
            End Set
        End Property
              
        ' Data members for each UI control.
        
        
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                
                ' Each of these properties searches the control tree by ID on every access. A
                ' missing or differently typed control gives Nothing, or a failed cast.
                Return CType(MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            
            End Get
        End Property
        
        Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            
            End Get
        End Property
        
        Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
            
            End Get
        End Property
        
        ''' <summary>
        ''' The pager is accessed through its interface, so any control with that ID implementing
        ''' IPaginationModern can be used.
        ''' </summary>
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            
            End Get
        End Property
        
        Public ReadOnly Property PDFButton() As System.Web.UI.WebControls.ImageButton
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
            
            End Get
        End Property
        
        Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton
            Get
                
                Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
            
            End Get
        End Property
        
        
        ''' <summary>
        ''' URL tokens are expanded by the page, with this control passed as the context for
        ''' expressions that refer to it.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        ''' <summary>
        ''' URLs with no parameters meant for this control are returned unchanged. Otherwise the
        ''' selected row's record supplies the values. GetSelectedRecordControl returns Nothing
        ''' here, so any URL containing "{" throws the localized no-record-selected error unless a
        ''' derived class returns a row.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg )
            If needToProcess then
            Dim recCtl As UserRoleTableControlRow = GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As UserRoleRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function
        
        ''' <summary>
        ''' Same as the three-argument form. The extra flag chooses whether the record-based
        ''' expansion also uses session values.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg )
            If needToProcess then
            
            Dim recCtl As UserRoleTableControlRow = GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As UserRoleRecord = Nothing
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
        ''' This grid has no row selection, so Nothing is returned. Derived classes that add
        ''' selection override it, and EvaluateExpressions depends on it.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
        
            Return Nothing
        
        End Function
  
        ''' <summary>
        ''' Returns an empty typed array rather than Nothing, so callers can check Length without a
        ''' null test.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()
        
            Return DirectCast(New ArrayList().ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
        
        End Function

  
        ''' <summary>
        ''' Removes the selected rows, either right away or at the next SaveData. With the base
        ''' GetSelectedRecordControls returning no rows, this throws the no-record-selected error
        ''' unless overridden.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As UserRoleTableControlRow
            For Each recCtl In recList
                ' Deferred mode queues the row's id and hides the row. New rows are only hidden,
                ' and SaveData then skips them because they are not visible.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                      
                    recCtl.Visible = False
                    
                Else
                    
                    ' Immediate mode deletes each row at once and forces a full reload, with
                    ' ResetData set so unsaved new rows are not carried over.
                    recCtl.Delete()
                    
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                    
                    
                End If
            Next
        End Sub
  
        ''' <summary>
        ''' Collects every row control below this control by ID, including hidden rows, in
        ''' control-tree order.
        ''' </summary>
        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
        
            Dim recList As ArrayList = New ArrayList()
            Dim recCtl As UserRoleTableControlRow
            For Each recCtl In MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
                recList.Add(recCtl)
            Next
            Return DirectCast(recList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
        End Function

    
        ''' <summary>
        ''' The Page that this control appears on.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Hides the base Page property with the application page type. CType throws if the
                ' control is placed on a page of any other type.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

       
        ''' <summary>
        ''' AddressOf binds to the EvaluateFormula overload whose signature matches the delegate
        ''' type, so data-source code can call back into this control's formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        
End Class

End Namespace
