' Shows a paged, sortable, filterable grid of UserRole records, each row a UserRoleTableControlRow
' inside the repeater "UserRoleTableControlRepeater". Init restores the sort choice, the RoleID
' and UserId0 quick-selector filters, the sort order and the page position from session, and Load
' writes the current filter selections back to session and attaches every button, pagination and
' filter handler. Those handlers only change state such as PageIndex, CurrentSortOrder or
' DataChanged; PreRender then runs LoadData followed by DataBind inside a transaction, so the
' query sees the final state of the request. LoadData turns the filter selections into a where
' clause, fetches one page and prepends any unsaved new rows, and DataBind hands each record to
' its row by position. Paging, sorting and deferred deletions survive postbacks through view state
' and session, and the export buttons stream every matching record into a CSV, spreadsheet, PDF or
' .doc download.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business

Imports JobApplicationSystem
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Show_UserRole_Table
#End Region


Namespace Controls.Show_UserRole_Table

#Region "Section 1: Do not modify this section."

  ''' <summary>
  ''' Table controller for UserRole records. All paging, filter, sort and pending-deletion state
  ''' lives in this class rather than in the rows, and is carried between requests through session
  ''' (SaveControlsToSession) and view state (SaveViewState/LoadViewState).
  ''' </summary>
  Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Exposes this control's EvaluateFormula as a DataSource.EvaluateFormulaDelegate, so code that
    ''' is handed the delegate evaluates formulas with this control as the calling control. The
    ''' overload bound is the one whose signature matches the delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ''' <summary>
    ''' Runs on Init. On postbacks ASP.NET loads view state after Init, so the CurrentSortOrder,
    ''' PageIndex and PageSize read here from session are then replaced by the copies LoadViewState
    ''' restores. On a first request the session copies are what LoadData uses. The filter and
    ''' sort-list blocks run only on the first request, because on postbacks the controls keep their
    ''' own posted selections.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
  
            
    ' Restores the previously chosen sort entry so SetOrderSort can re-select it when
    ' PopulateOrderSort rebuilds the list during DataBind.
    If (Not Me.Page.IsPostBack) Then

        Dim orderBy As String
        orderBy = ""
    
            If Me.InSession(Me.OrderSort) Then
                orderBy = Me.GetFromSession(Me.OrderSort) 
            End If
            ' "Search for" and the localized Txt:SearchForEllipsis text are placeholder captions,
            ' not values. The comparison ignores case (third argument True), and a match is
            ' treated as no selection.
            If StringUtils.InvariantEquals(orderBy, "Search for", True) Or StringUtils.InvariantEquals(orderBy, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                orderBy = ""
            End If
            If orderBy <> "" Then
                    ' The value is added as an item first because a DropDownList rejects a
                    ' SelectedValue that is not among its Items. PopulateOrderSort later clears
                    ' the list and adds the real options.
                    OrderSort.Items.Add(New ListItem(orderBy, orderBy))                       
                    OrderSort.SelectedValue = orderBy
            End If
  
        End If


    ' Restores the RoleID filter. Session holds the comma list written by SaveControlsToSession;
    ' when session has no entry, the formula URL("RoleID") is evaluated with no record as the
    ' fallback source.
    If (Not Me.Page.IsPostBack) Then

            Dim selectedValuesString As String = ""
            Dim selectedValues() As String
            Dim selectedValue As String
            Dim counter As Integer
            Dim quickSelectorItem As ListItem

            selectedValuesString = ""
    
                  If Me.InSession(Me.RoleIDFilter) Then
                      selectedValuesString = Me.GetFromSession(Me.RoleIDFilter)
                  Else
                        selectedValuesString = Me.EvaluateFormula("URL(""RoleID"")")
                  End If
    
            If StringUtils.InvariantEquals(selectedValuesString, "Search for", True) Or StringUtils.InvariantEquals(selectedValuesString, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                selectedValuesString = ""
            End If

            If (Not selectedValuesString = "") Then
                ' SaveControlsToSession writes each value with a leading comma, so ",3,7" splits
                ' into {"", "3", "7"}. The first empty element is skipped while counter is still
                ' 0; "3" and "7" are then added at indexes 0 and 1. An empty element that comes
                ' after a value (counter > 0) is not skipped and becomes an item.
                selectedValues = selectedValuesString.Split(","c) 
                counter = 0
                For Each selectedValue In selectedValues
                    If counter = 0 _
                            AndAlso selectedValue.ToString.Equals("") Then
                        
                        Continue For
                    End If
                    ' counter holds the index of the item just added, which matches only when the
                    ' list started empty. The loop below then selects every item anyway.
                    Me.RoleIDFilter.Items.Add(selectedValue)
                    Me.RoleIDFilter.Items(counter).Selected = True 
     
                    counter = counter + 1
                Next

                ' Every restored value ends up selected. CreateWhereClause later ORs all selected
                ' values together, so the filter matches any of them.
                For Each quickSelectorItem In Me.RoleIDFilter.Items
                    quickSelectorItem.Selected = True
                Next
            End If
    
        End If

    ' Same restoration for the UserId0 filter. The fallback formula reads "UserId", and the value
    ' format is the same comma list with a leading comma.
    If (Not Me.Page.IsPostBack) Then

            Dim selectedValuesString As String = ""
            Dim selectedValues() As String
            Dim selectedValue As String
            Dim counter As Integer
            Dim quickSelectorItem As ListItem

            selectedValuesString = ""
    
                  If Me.InSession(Me.UserIDFilter) Then
                      selectedValuesString = Me.GetFromSession(Me.UserIDFilter)
                  Else
                        selectedValuesString = Me.EvaluateFormula("URL(""UserId"")")
                  End If
    
            If StringUtils.InvariantEquals(selectedValuesString, "Search for", True) Or StringUtils.InvariantEquals(selectedValuesString, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                selectedValuesString = ""
            End If

            If (Not selectedValuesString = "") Then
                selectedValues = selectedValuesString.Split(","c) 
                counter = 0
                For Each selectedValue In selectedValues
                    If counter = 0 _
                            AndAlso selectedValue.ToString.Equals("") Then
                        
                        Continue For
                    End If
                    Me.UserIDFilter.Items.Add(selectedValue)
                    Me.UserIDFilter.Items(counter).Selected = True 
     
                    counter = counter + 1
                Next

                For Each quickSelectorItem In Me.UserIDFilter.Items
                    quickSelectorItem.Selected = True
                Next
            End If
    
        End If

    ' The sort order is kept in session as the XML form produced by OrderBy.ToXmlString. Without a
    ' stored copy, a new OrderBy(true, false) is used, the same default that ResetControl,
    ' ResetButton_Click and LoadViewState fall back to.
    If Me.InSession(Me, "Order_By") Then
      Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
    
      Me.CurrentSortOrder = New OrderBy(true, false)
    
    End If
    
    ' Session stores page size and page index as strings; "10" and "0" are used when nothing is
    ' stored. LoadData clamps both before querying.
    Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
    Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
  
    End Sub

    ''' <summary>
    ''' Runs on every request. Handlers added with AddHandler are not persisted between requests,
    ''' and postback events are raised after Load, so attaching them here lets this request's clicks
    ''' and selection changes reach their handlers.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        
    ' Runs before any handler fires, so the session copies hold the selections the browser just
    ' posted. The four-argument CreateWhereClause reads these "_Ajax" entries back.
    SaveControlsToSession_Ajax()

    ' Setup the filter and search events.
    AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
    AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
    AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
    AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
    AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

    
   Dim thisFilterPanelClientID As String = ""
  
    thisFilterPanelClientID = ""
   
    AddHandler Me.ExcelButton.Click, AddressOf ExcelButton_Click
    AddHandler Me.ImportButton.Click, AddressOf ImportButton_Click
    AddHandler Me.NewButton.Click, AddressOf NewButton_Click
    AddHandler Me.PDFButton.Click, AddressOf PDFButton_Click
    AddHandler Me.ResetButton.Click, AddressOf ResetButton_Click
    AddHandler Me.WordButton.Click, AddressOf WordButton_Click
  
    ' Setup the button events.
    AddHandler Me.ActionsButton.Button.Click, AddressOf ActionsButton_Click
    AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click
    AddHandler Me.FiltersButton.Button.Click, AddressOf FiltersButton_Click
    
    ' Setup the filter and search events.
    AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
    AddHandler Me.RoleIDFilter.SelectedIndexChanged, AddressOf RoleIDFilter_SelectedIndexChanged
    AddHandler Me.UserIDFilter.SelectedIndexChanged, AddressOf UserIDFilter_SelectedIndexChanged
    
    End Sub

''' <summary>
''' Fills DataSource with the records for the current page. The where-clause and sort come from
''' CreateWhereClause and CreateOrderBy, the page from PageIndex/PageSize, and unsaved new rows are
''' prepended by AddNewRecords. It is called from Control_PreRender before DataBind, and it calls
''' itself once more when the requested page comes back empty.
''' </summary>
Public Overridable Sub LoadData()
        
        Try
    
    ' Read data from database. Returns an array of records that can be assigned
      ' to the DataSource table control property.
        
          Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

          ' The WHERE clause will be empty when displaying all records in table.
          Dim wc As WhereClause
          wc = CreateWhereClause
          
    ' When the where clause reports RunQuery False, no query is made. The grid shows only blank
    ' new rows, if any, and both totals are forced to 0, which makes BindPaginationControls
    ' disable Next and Last.
    If wc IsNot Nothing AndAlso Not wc.RunQuery
      ' Initialize an empty array of records
      Dim alist As New ArrayList(0)
      Me.DataSource = DirectCast(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

      ' Add records to the list if needed.
    Me.AddNewRecords()
      
      ' Finally, we initialize the record count 

      ' If you'd like to get the actual number of records 
      ' in this case, call the appropriate GetRecordCount method.
      Me._TotalRecords = 0
      Me._TotalPages = 0
      Return
    End If

    ' Order By data.
    Dim orderBy As OrderBy = CreateOrderBy()


    ' Get the pagesize from the pagesize control.
    Me.GetPageSize()

    ' Get the total number of records to be displayed.
        
    If Me.DisplayLastPage Then

      ' _TotalRecords below 0 means the total has not been counted yet in this request, so it is
      ' counted now with fresh filters. Example: 23 matching records and PageSize 10 give
      ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2. With 0 records lastPageCount is 0,
      ' PageIndex becomes -1, and the check below raises it to 0.
      Dim totalTentativeRecords As Integer = (If(Me._TotalRecords < 0, 
      Me.GetRecordCount(Me.CreateCompoundJoinFilter(),Me.CreateWhereClause()), 
      Me._TotalRecords))

      Dim lastPageCount As Integer = CInt(Math.Ceiling(totalTentativeRecords / Me.PageSize))

      Me.PageIndex = lastPageCount - 1
    End If

    ' Make sure PageIndex (current page) is within bounds.
    If Me.PageIndex < 0 Then
      ' PageIndex can fall below zero after the last-page calculation on an empty result, or after
      ' Pagination_PageSizeButton_Click parses a CurrentPage text of "0".
      Me.PageIndex = 0
    End If

    ' Make sure PageSize is within bounds.
    If Me.PageSize < 1 Then
      Me.PageSize = 1
    End If

    ' Retrieve the records and set the table DataSource.
    ' Only PageSize records are fetched starting at PageIndex (zero based).
            
    If (Me.AddNewRecord > 0) Then
            Dim myList As New ArrayList
            Dim index As Integer
            For index = 0 To Me.GetRecordControls().Length - 1
                Dim r As UserRoleTableControlRow = Me.GetRecordControls()(index)
                If (Not r.IsNewRecord()) Then
                    r.DataSource = r.GetRecord()
                    r.GetUIData()
                    myList.Add(r.DataSource)
                    Me.UIData.Add(r.PreservedUIData())
                End If
            Next
            Me.DataSource = CType(myList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
    Else
            ' Fetches only PageSize records of page PageIndex (zero based), sorted by
            ' CurrentSortOrder.
            Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
            End If
     
    
        ' Compare the number of control record with datasource records.
        If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 And Not Me.DisplayLastPage Then
            Me.DisplayLastPage = true
            LoadData()
            Return
        End If

    ' Add records to the list if needed.
    Me.AddNewRecords()
      
        Catch ex As Exception
            ' The message is rebuilt with the inner exception's text appended. The new exception
            ' carries ex.InnerException, not ex, as its inner exception. Control_PreRender shows
            ' the message as a script alert.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg += " InnerException: " & ex.InnerException.Message
            End If

            Throw New Exception(msg,ex.InnerException)
        End Try
    
    End Sub

    ''' <summary>
    ''' sel is created empty, so the call goes straight to BaseUserRoleTable.GetRecords, passing the
    ''' control's own PageIndex and PageSize properties. The table-adapter path below runs only when
    ''' columns are placed in sel; it narrows the selected columns and turns off foreign-key column
    ''' expansion in the sort before fetching.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.UserRoleRecord()
  
        ' Build the list of columns to be queried.
        Dim sel As New ColumnList()
    
      If sel.Count = 0 Then
        Return BaseUserRoleTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
      End If

      ' Get the pre-configured tableAdapter
      Dim tableAdapter As UserRoleTable = New UserRoleTable()

      tableAdapter.SelectedColumns.Clear()
      tableAdapter.SelectedColumns.AddRange(sel)

      ' Get the data
      orderBy.ExpandForeignKeyColums = False
        
      Dim recordList As ArrayList = tableAdapter.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)

      ' Turn the list into an array and return.
      Return DirectCast(recordList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
  
    End Function

    ''' <summary>
    ''' Counts matching records for LoadData's last-page calculation. As in GetRecords, the empty
    ''' sel sends the call to BaseUserRoleTable.GetRecordCount.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer
  
      ' Build the list of columns to be queried.
      Dim sel As New ColumnList()
    
      If sel.Count = 0 Then
        Return BaseUserRoleTable.GetRecordCount(join, [where])
      End If

      ' Get the pre-configured tableAdapter
      Dim tableAdapter As UserRoleTable = New UserRoleTable()

      tableAdapter.SelectedColumns.Clear()
      tableAdapter.SelectedColumns.AddRange(sel)

      ' Get the data
      Return CInt(tableAdapter.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing))
  
    End Function

    ''' <summary>
    ''' Binds the page in a fixed order: base binding, pagination state, foreign-key pre-fetch, the
    ''' repeater, then each row with its record and preserved UI data, and finally the table-level
    ''' Set methods. It returns early when LoadData has not produced a DataSource.
    ''' </summary>
    Public Overrides Sub DataBind()
    
      
      MyBase.DataBind()
    
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Return
    End If

    ' Setup the pagination controls.
    Me.BindPaginationControls()
    
    ' Runs before the repeater binds, so the pre-fetch for the RoleID and UserId0 display values
    ' of the page's records is started before any row is bound.
    Me.PreFetchForeignKeyValues()
    
             
    Dim recCtl As UserRoleTableControlRow
    Dim count As Integer = 0
    
      ' Bind the repeater with the list of records to expand the UI.
      Dim rep As System.Web.UI.WebControls.Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If rep Is Nothing Then
        Return
      End If
      ' The repeater creates one item per DataSource element, so rep.Items and DataSource line up
      ' by index and count can address both.
      rep.DataSource = Me.DataSource
      rep.DataBind()

      
    For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
      ' Loop through all rows in the table, set its DataSource and call DataBind().
      recCtl = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
      ' Row i gets record i. The order of DataSource, with new records first as AddNewRecords
      ' built it, decides which record each row shows.
      recCtl.DataSource = Me.DataSource(count)
      ' The following code makes the assumption that the PreviousUIData in the recCtl has been set in georaphical order
      ' that is, the first row in the PreviousUIData was the first row display, the second was the second and so on

      If (Me.UIData.Count > count) Then
        recCtl.PreviousUIData = Me.UIData(count)
      End If
    
      recCtl.DataBind()
      ' Rows whose RecordUniqueId is listed in DeletedRecordIds are bound but hidden until
      ' SaveData deletes them.
      recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
      count += 1
    Next

    ' Load data for each record and table UI control.
    Me.SetOrderSort()
    Me.SetRoleIDFilter()
    Me.SetRoleIDLabel1()
    Me.SetSortByLabel()
    Me.SetUserIDFilter()
    Me.SetUserIDLabel1()
    Me.SetExcelButton()
    Me.SetImportButton()
    Me.SetNewButton()
    Me.SetPDFButton()
    Me.SetResetButton()
    Me.SetWordButton()
    Me.SetActionsButton()
    Me.SetFilterButton()
    Me.SetFiltersButton()
    ' Controls can't access actual total number of records. They have to rely on the 
    ' controller (this class) to provide the information. So, don't initialize until
    ' this information is available.
    
    Me.SetFormulaControls()
    ' Call the Set methods for each controls on the panel
    Me.SetFiltersButton()
    
    End Sub

    ''' <summary>
    ''' Empty hook, called near the end of DataBind, when record totals are available. Override it
    ''' to fill controls whose values are computed from formulas.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()
        ' Formula Controls
        ' These controls are calculated by evaluating a formula. The formula may refer to
        ' other columns in the current record, or to columns in other records.
        
    End Sub
    
    ''' <summary>
    ''' Starts the pre-fetch of foreign-key display records for the RoleID and UserId0 columns of
    ''' the current DataSource. Returns without doing anything when no data has been loaded.
    ''' </summary>
    Public Sub PreFetchForeignKeyValues()
        ' Initiate pre-fetch for the Foreign Key Display As columns of the 
        ' UserRole record and its related records
        If IsNothing(Me.DataSource) Then
            Return
        End If
    
        Me.Page.PregetDfkaRecords(JobApplicationSystem.Business.BaseUserRoleTable.RoleID, Me.DataSource)
        Me.Page.PregetDfkaRecords(JobApplicationSystem.Business.BaseUserRoleTable.UserId0, Me.DataSource)
        
    End Sub


    ''' <summary>
    ''' Called on every PreRender. It registers the three export buttons as postback triggers so
    ''' their clicks make a full postback; their handlers write a file straight into the Response.
    ''' </summary>
    Public Overridable Sub RegisterPostback() 

    Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"))
    Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"))
    Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"))
  
    End Sub
    
    ''' <summary>
    ''' Evaluates a formula against dataSourceForEvaluate and returns text. A caller-supplied
    ''' evaluator is reused, and its Variables are cleared first, so values left from an earlier
    ''' call do not leak in. A null result gives "". When format is given and the formula does not
    ''' already contain "Format(", the result is formatted; for example a formula giving 6 with
    ''' format "0.00" goes through BaseFormulaUtilsGEN.Format, while a formula that calls Format
    ''' itself is returned as o.ToString().
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      
      If (e Is Nothing) Then
        ' Create a new instance of FormulaEvaluator Class.
        ' FormulaEvaluator is a wrapper on top of Flee.FormulaEvaluator class.
        e = new FormulaEvaluator(Nothing)
      End If

      ' Remove previously set variables
      e.Variables.Clear()

      ' Add the variables to FormulaEvaluator.Variables list
      If Not variables Is Nothing Then
        Dim kvp As KeyValuePair(Of String, Object)
        For Each kvp In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If

      ' Configure FormulaEvaluator
      e.DataSource = dataSourceForEvaluate
      
      ' Gives formula functions access to this table control while the formula is evaluated.
      e.CallingControl = Me

      
      ' Evaluate the formula.
      Dim o As Object = e.Evaluate(formula)

      ' Return empty string if formula evaluates to null.
      If (o Is Nothing) Then
        Return ""
      End If
      
      ' If a format is specified explicitly, format the result of formula
      ' using that format. Otherwise convert the result to String and return.
      If String.IsNullOrEmpty(format) = false Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
        End If
      End If
      Return o.ToString()
      
    End Function

    ''' <summary>
    ''' The shorter overloads fill the missing arguments and end in the six-argument version:
    ''' includeDS defaults to True and the evaluator to Nothing, which creates a fresh
    ''' FormulaEvaluator for each call.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
      
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
      
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String

      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
      
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
      
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String

      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
      
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
      
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String

      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
      
    End Function

    

    ''' <summary>
    ''' Clears the filter and sort selections and returns to the first page. The sort is reset and
    ''' then replaced by the session copy when one exists, so the saved order comes back; only
    ''' without a session copy does the default OrderBy apply. DataChanged is not set here, so the
    ''' caller decides whether the grid reloads.
    ''' </summary>
    Public Overridable Overloads Sub ResetControl()
        
      Me.RoleIDFilter.ClearSelection()
      Me.UserIDFilter.ClearSelection()
      Me.OrderSort.ClearSelection()
      Me.CurrentSortOrder.Reset()
    

    If (Me.InSession(Me, "Order_By")) Then
      Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
    
      Me.CurrentSortOrder = New OrderBy(true, false)
    
    End If
    
      Me.PageIndex = 0
      
    End Sub

    

    ''' <summary>
    ''' Moves to the first page only, leaving filters and sort as they are.
    ''' </summary>
    Public Overridable Overloads Sub ResetPageControl()
    
      Me.PageIndex = 0
      
    End Sub

    

    ''' <summary>
    ''' Sets the pagination controls from PageIndex and the totals. CurrentPage shows the one-based
    ''' page number, or "0" when the page has no records.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()

        ' Setup the pagination controls.

        ' Bind the buttons for UserRoleTableControlPagination pagination.

        
    If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
      Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
    Else
      Me.Pagination.CurrentPage.Text = "0"
    End If
    


        ' Bind the pagesize
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        ' Bind the first, last, previous and next buttons.
                
      Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      ' _TotalPages below 0 means the total is unknown, so Last and Next stay enabled. 0 means no
      ' pages, so both are disabled. Otherwise both are disabled only on the last page; for
      ' example, with TotalPages 3 they are disabled at PageIndex 2.
      If Me._TotalPages <0 Then
        Me.Pagination.LastPage.Enabled = True
      ElseIf Me._TotalPages = 0 Then
        Me.Pagination.LastPage.Enabled = False
      Else        
      Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If
      If Me._TotalPages <0 Then
        Me.Pagination.NextPage.Enabled = True
      ElseIf Me._TotalPages = 0 Then
        Me.Pagination.NextPage.Enabled = False
      Else        
      Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If
      Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    ''' <summary>
    ''' Commits the grid. Rows marked for deferred deletion are deleted, visible rows are saved, and
    ''' hidden rows not in the deletion list are skipped.
    ''' </summary>
    Public Overridable Sub SaveData()
  
      Dim recCtl As UserRoleTableControlRow

    
    For Each recCtl In Me.GetRecordControls()
      If Me.InDeletedRecordIds(recCtl) Then
          ' Delete any pending deletes. Don't save them.
          recCtl.Delete()
      ElseIf recCtl.Visible 
          ' We save the record and the M:M relationships here. 
          ' But the order in which we save the records is important.
      recCtl.SaveData()
      End If
    Next

    ' Force a reload
    Me.DataChanged = true
    ' DataChanged and ResetData make Control_PreRender reload from the database. ResetData also
    ' stops AddNewRecords from carrying the just-saved new rows over as unsaved ones, and clearing
    ' IsNewRecord and DeletedRecordIds means the next reload starts with nothing pending.
    Me.ResetData = True
    For Each recCtl In Me.GetRecordControls()
        recCtl.IsNewRecord = False
    Next

    ' Reset the deleted records list.
    Me.DeletedRecordIds = Nothing

    End Sub
    
    ''' <summary>
    ''' No joins: the grid queries UserRole alone, and the filters apply only to its own columns.
    ''' </summary>
    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
    
        Dim filter as New BaseClasses.Data.CompoundFilter
        Return filter
    
    End Function

    ' Create Order By clause based on user selection.
    Public Overridable Overloads Function CreateOrderBy() As OrderBy
    
        Return Me.CurrentSortOrder
    
    End Function

    ' Create where clause for selecting against DB.
    Public Overridable Overloads Function CreateWhereClause() As BaseClasses.Data.WhereClause
        ' Builds the grid's filter from the two quick selectors, ANDing the RoleID group with the
        ' UserId0 group and ORing the values inside each group. The table instance's InnerFilter
        ' is cleared first so no earlier filter is combined into this query.
        JobApplicationSystem.Business.UserRoleTable.Instance.InnerFilter = Nothing
    
    Dim wc As New WhereClause()
    
    Dim somethingChecked As Boolean = false


	
        If MiscUtils.IsValueSelected(Me.RoleIDFilter) Then
            somethingChecked = True

    
      Dim wcT As WhereClause
      
        Dim iCount As Integer = 0
        Dim listItem As ListItem
    
        For Each listItem In Me.RoleIDFilter.Items
      If listItem.Selected Then iCount = iCount + 1
    Next
    
        wcT = New WhereClause()

        
    For Each listItem In Me.RoleIDFilter.Items
      If listItem.Selected Then
       ' Placeholders "--ANY--" and "--PLEASE_SELECT--" are deselected only when something else is
       ' selected too. For example, {"--ANY--", "3", "7"} gives iCount 3, so "--ANY--" is dropped
       ' and the group becomes RoleID = 3 OR RoleID = 7. The deselection changes the control
       ' itself, so the placeholder is also missing from what SaveControlsToSession stores later
       ' in the request. Whether a placeholder on its own counts as a selection is decided by
       ' MiscUtils.IsValueSelected.
       If listItem.Value = "--ANY--" OrElse listItem.Value = "--PLEASE_SELECT--" Then
          If iCount > 1 Then
              listItem.Selected = false
          End If
       End If
      End If
      If listItem.Selected Then

    
            wcT.iOr(JobApplicationSystem.Business.BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, listItem.Value, false, false)
          
      End If
    Next

    ' With UserIDFilter holding "12", the final clause is (RoleID = 3 OR RoleID = 7) AND UserId0 =
    ' 12. A selector with nothing selected adds no condition.
    wc.iAND(wcT)
          
        End If

	
        If MiscUtils.IsValueSelected(Me.UserIDFilter) Then
            somethingChecked = True

    
      Dim wcT As WhereClause
      
        Dim iCount As Integer = 0
        Dim listItem As ListItem
    
        For Each listItem In Me.UserIDFilter.Items
      If listItem.Selected Then iCount = iCount + 1
    Next
    
        wcT = New WhereClause()

        
    For Each listItem In Me.UserIDFilter.Items
      If listItem.Selected Then
       If listItem.Value = "--ANY--" OrElse listItem.Value = "--PLEASE_SELECT--" Then
          If iCount > 1 Then
              listItem.Selected = false
          End If
       End If
      End If
      If listItem.Selected Then

    
            wcT.iOr(JobApplicationSystem.Business.BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, listItem.Value, false, false)
          
      End If
    Next

    wc.iAND(wcT)
          
        End If

    Return wc
        
    End Function

	
    ''' <summary>
    ''' Builds the same RoleID and UserId0 filter from session instead of the controls, using the
    ''' "_Ajax" entries written by SaveControlsToSession_Ajax. The searchText and type-ahead
    ''' arguments do not affect the clause. Each entry is looked up under the session ID plus the
    ''' page path stored in "AppRelativeVirtualPath" plus a fixed suffix, so
    ''' HttpContext.Current.Session must be available.
    ''' </summary>
    Public Overridable Overloads Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As BaseClasses.Data.WhereClause
        JobApplicationSystem.Business.UserRoleTable.Instance.InnerFilter = Nothing
    
    Dim wc As New WhereClause()
    
    Dim fromAutoFilter As Boolean = False
    Dim filterName As String = ""
    Dim SessionID As String = HttpContext.Current.Session.SessionID
    Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            
          filterName = CType(HttpContext.Current.Session(SessionID & appRelativeVirtualPath & "RoleIDFilter_Ajax"), string)
    
        If MiscUtils.IsValueSelected(filterName) Then
          fromAutoFilter = True
    
      Dim wcT As WhereClause
      
          If Not IsNothing(filterName)
             ' The stored text carries a leading comma, so ",3,7" splits into {"", "3", "7"}. The
             ' first empty element is skipped while i is 0, and the rest give RoleID = 3 OR RoleID
             ' = 7.
             Dim aValues() As String = filterName.Split(","c)
                    
        Dim i As Integer = 0
          wcT = New WhereClause()
        For jj As Integer = 0 to aValues.Length-1
    If i = 0 AndAlso aValues(jj).ToString.Equals("")
     Continue For
    End If
    
             wcT.iOr(JobApplicationSystem.Business.BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, aValues(jj),false,false)
          

         i += 1
    Next

        wc.iAND(wcT)
          
      End If
        
          End If

    
            ' Same parsing for the UserId0 entry. Its group is ANDed with the RoleID group, and an
            ' absent or unselected entry adds no condition.
            filterName = CType(HttpContext.Current.Session(SessionID & appRelativeVirtualPath & "UserIDFilter_Ajax"), string)
    
        If MiscUtils.IsValueSelected(filterName) Then
          fromAutoFilter = True
    
      Dim wcT As WhereClause
      
          If Not IsNothing(filterName)
             Dim aValues() As String = filterName.Split(","c)
                    
        Dim i As Integer = 0
          wcT = New WhereClause()
        For jj As Integer = 0 to aValues.Length-1
    If i = 0 AndAlso aValues(jj).ToString.Equals("")
     Continue For
    End If
    
             wcT.iOr(JobApplicationSystem.Business.BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, aValues(jj),false,false)
          

         i += 1
    Next

        wc.iAND(wcT)
          
      End If
        
          End If

    Return wc
        
    End Function

    ' Format Auto Suggestions for Typeahead.
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String,ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function

    ''' <summary>
    ''' Decides whether resultItem matches prefixText for a type-ahead list and, if so, adds a
    ''' display snippet of at most about columnLength characters to resultList. The result is True
    ''' only when a new, non-duplicate snippet is added. Matching and window placement depend on the
    ''' mode strings autoTypeAheadSearch and AutoTypeAheadDisplayFoundText, compared
    ''' case-insensitively.
    ''' </summary>
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String,ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML AS Boolean) As Boolean
      Dim newResultItem As String = ""
      Dim isAdded As Boolean = false
      Dim matched As Boolean = false
      
      If (stripHTML) Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If
      ' j is the first case-insensitive position of the prefix, using the current culture, or -1.
      ' For "Senior Developer" with prefix "dev", j is 7.
      Dim j As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      
      ' In the words-starting mode, a match that is not at position 0 must follow one of the
      ' separators. AutoTypeAheadWordSeparators is used as a raw regex fragment. With separator
      ' "\s", "\sdev" matches " Dev" at 6, so j points at the separator and matched is True.
      If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And j<>0) Then
        Dim thisRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If (thisRegex.IsMatch(resultItem)) Then
          j = thisRegex.Match(resultItem).Index
          matched = True
        End If
        ' When j lands on a character other than a space, the second pattern with a leading "\S*"
        ' moves j back to the start of the non-space run before the separator. This lets a match
        ' inside the first word be found as well.
        If (j >= 0 AndAlso resultItem(j).ToString <> " ") Then
          ' Check again so that a match within the first word is found as well; otherwise
          ' the first instance of a match would not be found.
          ' Index starts at 0 in the string for matched.Index
          ' 
          ' Change this Regex for all applications (This Regex works for emails.)
          Dim thisRegexFirstChar As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If (thisRegexFirstChar.IsMatch(resultItem)) Then
            j = thisRegexFirstChar.Match(resultItem).Index
            matched = True
          End If
        End If
      End If
      
      ' The item is kept when the prefix starts the text, when a word-start match was found, or
      ' whenever the mode is "anywhereinstring". In every other case nothing is added and False is
      ' returned.
      If(j = 0 Or matched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
      ' Handle the 3 cases of what gets displayed in the typeahead
      If(StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(
                "atbeginningofmatchedstring")) Then
        ' If usetypeahead dropdown is Begins With and Display Found Text is "At beginning of matched string" then
        ' match from start of matched string with PrefixText to end of string.
        ' All searches start from the beginning of the matched string
       Dim thisRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      
       ' In anywhere mode, j moves back to the start of the word that contains the match. For
       ' "Senior Developer" and "dev", "\S*dev" matches at 7, so the snippet starts at
       ' "Developer".
       If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso thisRegex.IsMatch(resultItem)) Then
              j = thisRegex.Match(resultItem).Index
              matched = True
       End If
        ' When the rest of the text from j fits in columnLength it is taken whole; otherwise
        ' StringUtils.GetSubstringWithWholeWords cuts a forward window from j to j + columnLength.
        If (Len(resultItem) - j) <= columnLength
             If j=0
               newResultItem = resultItem
             Else
               newResultItem = resultItem.Substring(j)
             End If
           Else
             newResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, j, j + columnLength, StringUtils.Direction.Forward)
          End If
      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(
                "inmiddleofmatchedstring")) Then
        ' searchLength is half of columnLength, rounded by CType's banker's rounding (30 gives
        ' 15). Text that fits is kept whole. A match near the end gives a window ending at the
        ' last character. A match within searchLength of the start gives a window from 0.
        ' Otherwise the window starts searchLength characters before the match.
        Dim searchLength As Integer = CType(columnLength / 2, Integer)
        If Len(resultItem) <= columnLength Then
          newResultItem = resultItem
        ElseIf (j + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - j < searchLength) Then
          'end of matched string is close to end of resultItem
          newResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1,StringUtils.Direction.Backward)
        ElseIf (j <= searchLength) Then
          newResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
        Else
          newResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, j - searchLength, j - searchLength + columnLength, StringUtils.Direction.Both)
        End If
      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(
                "atendofmatchedstring")) Then
        'matching is done from beginning of resultItem
        Dim thisOtherRegex As New Regex("\s", RegexOptions.IgnoreCase)
        ' The window ends at the first whitespace after the matched text, or at the end of the
        ' text, and reaches back at most columnLength characters.
        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(j, 0), StringComparison.CurrentCultureIgnoreCase)
        ' endOfMatch is the first index after the prefix, found from j onward, and never less than
        ' j + 1. The window then ends at the next whitespace at or after that point, or at the end
        ' of the text.
        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), j + 1) Else endOfMatch = j + 1
        If (thisOtherRegex.IsMatch(resultItem, endOfMatch)) Then
          j = thisOtherRegex.Match(resultItem, endOfMatch).Index
        Else
          j = resultItem.Length
        End If
        If (j > Len(resultItem)) Then
          j = Len(resultItem)
        End If
        ' Example: "Project Manager Office" with prefix "man" gives j 8, endOfMatch 11, and the
        ' next whitespace at 15, so j becomes 15. Because 15 does not exceed columnLength, the
        ' snippet is the first 15 characters, "Project Manager". A longer j gives a backward
        ' window of columnLength characters ending at j.
        If j <= columnLength Then
          newResultItem = resultItem.Substring(0, j)
        Else
          newResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, j - columnLength, j, StringUtils.Direction.Backward)
        End If
      End If

       ' Do the search on resultItem again to remove any tags if necessary.
       Dim prefixIndex As Integer = newResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
       ' The snippet must still contain the prefix. If windowing cut it off, nothing is added.
       If prefixIndex < 0
         'no match was found  -- should not happen in reality.
         Return false
       End If
       ' Trims the snippet to the single line that holds the match. It is cut at the first line
       ' break after the prefix, then everything up to the last line break before the prefix is
       ' dropped. That second search is right-to-left from prefixIndex.
       Dim enterPosFromLeft As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
       Dim index1 As Integer = -1
       If (enterPosFromLeft.IsMatch(newResultItem, prefixIndex)) Then
         index1 = enterPosFromLeft.Match(newResultItem, prefixIndex).Index
       End If
       If (index1 > -1) Then
         newResultItem = newResultItem.Substring(0, index1)
       End If
       Dim enterPosFromRight As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
       Dim index2 As Integer = -1
       If (enterPosFromRight.IsMatch(newResultItem, prefixIndex)) Then
         index2 = enterPosFromRight.Match(newResultItem, prefixIndex).Index 
       End If
       If (index2 > -1) Then newResultItem = newResultItem.Substring(index2 + enterPosFromRight.Match(newResultItem, prefixIndex).Length)
          
        ' Empty snippets and exact duplicates already in resultList are not added, so the list
        ' holds each text once.
        If (Not String.IsNullOrEmpty(newResultItem) AndAlso Not resultList.Contains(newResultItem)) Then
          resultList.Add(newResultItem)
          isAdded = true
        End If
    End If
      Return isAdded
    End Function


    ' Get the pagesize from the pagesize control.
    Protected Overridable Sub GetPageSize()
    
          If Not Me.Pagination.PageSize.Text.Trim = "" Then
      Try
      Catch ex As Exception
      End Try
        
      End If
  
    End Sub

    ' Add new record if the AddNewRecord property is set to true by the user
    ' in an inherited class.
    Protected Overridable Sub AddNewRecords()
    
      Dim newRecordList As New ArrayList()
      Dim newUIDataList As New List(Of Hashtable)()
    
    ' Loop though all the record controls and if the record control
    ' does not have a unique record id set, then create a record
    ' and add to the list.
    If Not Me.ResetData Then
      ' Unless a save or delete has just reset the grid, each visible row still marked new is
      ' turned back into a UserRoleRecord. RoleID and UserId0 are parsed from the row's text only
      ' when the text is not empty. The row's PreservedUIData is kept with it, so typed input
      ' survives a reload.
      Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If rep Is Nothing Then
        Return
      End If
      Dim repItem As System.Web.UI.WebControls.RepeaterItem
      
      For Each repItem In rep.Items
        Dim recControl As UserRoleTableControlRow = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

        ' If it is not new, skip it.

        
        If (Not recControl.Visible OrElse Not recControl.IsNewRecord()) Then
          Continue For
        End If

        Dim rec As UserRoleRecord = New UserRoleRecord()


    If (recControl.RoleID.Text <> "") Then
        rec.Parse(recControl.RoleID.Text, BaseUserRoleTable.RoleID)
    End If
    If (recControl.UserId0.Text <> "") Then
        rec.Parse(recControl.UserId0.Text, BaseUserRoleTable.UserId0)
    End If
        newUIDataList.Add(recControl.PreservedUIData())
        newRecordList.Add(rec)
      Next
    End If

    ' Add any new record to the list.
    Dim index As Integer = 0

    ' Each requested blank row is inserted at position 0, so blanks come before carried-over new
    ' rows, which come before database records. For example, new rows A and B with AddNewRecord 1
    ' and records R1..R10 give [blank, A, B, R1..R10]. UIData becomes [{}, uiA, uiB, then the
    ' entries it already held].
    For index = 1 To Me.AddNewRecord
      newRecordList.Insert(0, New UserRoleRecord())
      newUIDataList.Insert(0, New Hashtable())
    Next
    ' Reset so that the next LoadData or recursive call does not add the same blank rows again.
    Me.AddNewRecord = 0

    ' Finally, add any new records to the DataSource.
    If newRecordList.Count > 0 Then
      Dim finalList As New ArrayList(Me.DataSource)
      finalList.InsertRange(0, newRecordList)

      Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
    End If

    ' Add the existing UI data to this hash table.
    If newUIDataList.Count > 0 Then
      Me.UIData.InsertRange(0, newUIDataList)
    End If
  
    End Sub

    ' This function is used to save the record id of the record that the user chooses to 
    ' delete from the UI. The actual delete does not happen until the Save button is clicked
    ' at which time the DeferredDeletion property is checked. If it is true, we actually
    ' delete the record.
    Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
    
    If rec.IsNewRecord() Then
      Return
    End If

    If Not Me.DeletedRecordIds Is Nothing _
        AndAlso Me.DeletedRecordIds.Trim <> "" Then
      Me.DeletedRecordIds &= ","
    End If

    ' Ids are stored in brackets and separated by commas, for example "[3],[9]". The brackets let
    ' InDeletedRecordIds match whole ids, so "[1]" is not found inside "[12]".
    Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
  
    End Sub

    ' Check if the selected row was deleted by the user
    
    Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean

    ' A null or blank list means nothing is pending deletion.
    If Me.DeletedRecordIds Is Nothing _
        OrElse Me.DeletedRecordIds.Trim = "" Then
      Return false
    End If

    Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0

    End Function

    ' This property stores the list of deleted record ids
    ' This list is passed between pages so that the
    ' deleted records can be actually deleted when the
    ' user confirms the save.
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
    ''' Empty hooks called from DataBind. Override them to set label text.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel1()
    
    End Sub
    Public Overridable Sub SetSortByLabel()
    
    End Sub
    Public Overridable Sub SetUserIDLabel1()
    
    End Sub

    ' Create the dropdown for OrderSort.
    Public Overridable Sub SetOrderSort()
    ' Selects the control's current value or, failing that, the session value. 500 is passed as
    ' the item limit.
    PopulateOrderSort(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
    
    End Sub
    ''' <summary>
    ''' Rebuilds the RoleID quick selector and wires its popup. The session list is merged with the
    ''' control's current selection by MiscUtils.GetSelectedValueList before PopulateRoleIDFilter
    ''' runs. PopulateRoleIDFilter builds its items from CreateWhereClause_RoleIDFilter, which reads
    ''' the same session and control values again.
    ''' </summary>
    Public Overridable Sub SetRoleIDFilter()

    Dim selectedValueStr As String
    Dim selectedValues As New ArrayList()
    
		' Initialize the select values including those passed from URL, session variable and default values from database
    selectedValueStr = Nothing
    
    If Me.InSession(Me.RoleIDFilter) Then
      selectedValueStr = Me.GetFromSession(Me.RoleIDFilter)
    End If
    
    If Not selectedValueStr Is Nothing Then
      ' Convert the string into array of values
      Dim valueList() As String = selectedValueStr.Split(","c)
      Dim item As String
      For Each item In valueList
        selectedValues.Add(item)
      Next
    End If
    
    ' Update the QuickSelector to the user query string and initialized values
    PopulateRoleIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.RoleIDFilter,selectedValues), 500)
    
    
    ' The popup address goes through this control's and then the page's ModifyRedirectUrl before
    ' the query parameters are appended.
    Dim imagetUrl As String = Me.ModifyRedirectUrl("../Role/Role-QuickSelector.aspx","",true)
    imagetUrl = Page.ModifyRedirectUrl(imagetUrl,"",true)
    ' Every parameter is encrypted with Page.Encrypt. EmptyValue "--ANY--" is the same placeholder
    ' CreateWhereClause drops when real values are also selected, and its display text is the
    ' localized Txt:All.
    imagetUrl = imagetUrl & "?Target=" + Me.RoleIDFilter.ClientID  + "&DFKA=" + Page.Encrypt("RoleName",true) + "&IndexField=" + Page.Encrypt("RoleID",true) + "&EmptyValue=" + page.Encrypt("--ANY--",true) + "&EmptyDisplayText=" + Page.Encrypt(Page.GetResourceValue("Txt:All"),true) + "&RedirectStyle=" + Page.Encrypt("Popup",true)
    ' Clicking the selector opens the popup through initializePopupPage. The filter's AutoPostBack
    ' flag is passed as lowercase "true" or "false", and "return false" cancels the control's own
    ' click behavior.
    Me.RoleIDFilter.Attributes("onClick") = "initializePopupPage(this, '" & imagetUrl & "', " + Convert.ToString(Me.RoleIDFilter.AutoPostBack).ToLower() & ", event); return false;"
    End Sub
    Public Overridable Sub SetUserIDFilter()

    Dim imagetUrl As String
    Dim selectedValueStr As String
    Dim selectedValues As New ArrayList()
    
		' Initialize the select values including those passed from URL, session variable and default values from database
    selectedValueStr = Nothing
    
    If Me.InSession(Me.UserIDFilter) Then
      selectedValueStr = Me.GetFromSession(Me.UserIDFilter)
    End If
    
    If Not selectedValueStr Is Nothing Then
      ' Convert the string into array of values
      Dim valueList() As String = selectedValueStr.Split(","c)
      Dim item As String
      For Each item In valueList
        selectedValues.Add(item)
      Next
    End If
    
    ' Update the QuickSelector to the user query string and initialized values
    PopulateUserIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.UserIDFilter,selectedValues), 500)
    
    
    imagetUrl = Me.ModifyRedirectUrl("../User/User-QuickSelector.aspx","",true)
    imagetUrl = Page.ModifyRedirectUrl(imagetUrl,"",true)
    ' Same wiring for the UserId0 selector. Instead of a display field, the popup gets a formula
    ' that shows users as "Lastname, Firstname".
    imagetUrl = imagetUrl & "?Target=" + Me.UserIDFilter.ClientID  + "&Formula=" + Page.Encrypt("= Lastname + "", "" + Firstname",true) + "&IndexField=" + Page.Encrypt("UserID",true) + "&EmptyValue=" + page.Encrypt("--ANY--",true) + "&EmptyDisplayText=" + Page.Encrypt(Page.GetResourceValue("Txt:All"),true) + "&RedirectStyle=" + Page.Encrypt("Popup",true)
    Me.UserIDFilter.Attributes("onClick") = "initializePopupPage(this, '" & imagetUrl & "', " + Convert.ToString(Me.UserIDFilter.AutoPostBack).ToLower() & ", event); return false;"
    End Sub
    
    ''' <summary>
    ''' Rebuilds the sort list on every bind: a placeholder followed by four fixed options. Their
    ''' values, "&lt;column&gt; Asc" or "&lt;column&gt; Desc", are what
    ''' OrderSort_SelectedIndexChanged splits into a column and a direction.
    ''' </summary>
    Protected Overridable Overloads Sub PopulateOrderSort(ByVal selectedValue As String,ByVal maxItems As Integer)
    
		Me.OrderSort.Items.Clear()
  
    ' Add an item to instruct the user to select an item.
    Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

    Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Role {Txt:Ascending}"), "RoleID Asc"))  
    Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("Role {Txt:Descending}"), "RoleID Desc"))  
    Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("User {Txt:Ascending}"), "UserID Asc"))  
    Me.OrderSort.Items.Add(new ListItem(Page.ExpandResourceValue("User {Txt:Descending}"), "UserID Desc"))  

    ' Select the current value.
		Try
      ' A failure to select is ignored, leaving the list with its default selection.
      MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
    Catch ex As Exception
    End Try
    
    ' see if need to add the "Other" item to the list (for value not in database).
    If (Not Me.OrderSort.SelectedValue Is Nothing) _
        AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
      ' A selected value that is not among the rebuilt items is cleared, so no stale entry is left
      ' selected.
      Me.OrderSort.SelectedValue = Nothing
    End If
    
    End Sub
    
    ''' <summary>
    ''' Fills the RoleID selector with only the Role records whose ids are currently selected, not
    ''' with every role. The where clause from CreateWhereClause_RoleIDFilter ORs those ids, and
    ''' with no selection RunQuery is False, so the list ends with a single "All" item valued
    ''' "--ANY--".
    ''' </summary>
    Protected Overridable Overloads Sub PopulateRoleIDFilter(ByVal selectedValue As ArrayList,ByVal maxItems As Integer)

    Dim wc As WhereClause = CreateWhereClause_RoleIDFilter()
    ' Set the Datasource on the RoleIDFilter control.

    Me.RoleIDFilter.Items.Clear()
    
    Dim orderBy As New OrderBy(False, False)
    Dim defaultValuesHash as IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
    Dim otherValue As String = Page.GetResourceValue("Txt:Other","JobApplicationSystem")
    Dim dvr() As RoleRecord = Nothing
    
    ' Check if there is any filter otherwise don't query the database
    If wc.RunQuery Then
      ' Populate the RoleIDFilter always using a separate query
      Dim fKeyValueCount As Integer = 0
      Dim offset As Integer = 0
      Dim evaluator As New FormulaEvaluator(Nothing)
      Dim filterValueAddedToText as new ArrayList()
    ' Fetches Role records in batches of maxItems. offset advances by one per batch, the same
    ' page-number convention LoadData uses with PageIndex. The loop stops on a short batch or once
    ' maxItems items have been added.
    While (True)
        dvr = BaseRoleTable.GetRecords(wc, orderBy, offset, maxItems)
        Dim dvrIdx As Integer
        For dvrIdx = 0 To dvr.Length - 1
          
    ' Get the formatted text.
    Dim formattedText, value As String
    formattedText = Nothing
    value = Nothing
    ' Records without a RoleID are skipped and do not count toward the limit.
    If (Not dvr(dvrIdx).RoleIDSpecified) Then
      ' Skip if this is a not specified value.
      Continue For
    Else
      value = dvr(dvrIdx).RoleID.ToString()
    End If

	' Make sure we have not exceeded the max items to display
	If fKeyValueCount >= maxItems Then
	  Exit While
	End If

	' Skip if this foreign key value is already in the list.
	If Me.RoleIDFilter.Items.FindByValue(value) IsNot Nothing Then
	  Continue For
	End If

   	' Display text, in order of preference: the foreign-key display value when the column supports
   	' it and IsApplyDisplayAs is set, then the record's formatted RoleName, then the raw id.
   	Dim hasDFKA as Boolean = _
		  UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
    If hasDFKA AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
      formattedText = BaseUserRoleTable.GetDFKA(dvr(dvrIdx), BaseUserRoleTable.RoleID)
    End If

	If Not hasDFKA OrElse String.IsNullOrEmpty(formattedText) Then
		   
        formattedText = dvr(dvrIdx).Format(JobApplicationSystem.Business.BaseRoleTable.RoleName)

	End If
    If (formattedText Is Nothing OrElse formattedText.Trim = "")
      formattedText = value
    End If

    ' Set the display text to be the text value of the column but the formattedText (which could be the 
    ' pre-defined formated text) or the text constant and value set to value.

    If (IsNothing(formattedText)) Then
       formattedText = ""
    End If
    formattedText = formattedText.Trim()

    ' Long names are cut to 50 characters plus "...", for example 60 characters become 53.
    If (formattedText.Length > 50) Then
      formattedText = (formattedText.Substring(0, 50) + "...")
    End If
    ' Equal display texts get the id appended. Two roles named "Admin" with ids 3 and 9 become
    ' "Admin (ID 3)" and "Admin (ID 9)". A third "Admin" with id 12 no longer finds an item with
    ' that exact text, but filterValueAddedToText still holds "Admin", so it becomes "Admin (ID
    ' 12)". Appended ids are cut to 38 characters.
    Dim mainVal As ListItem = Me.RoleIDFilter.Items.FindByText(formattedText)
    If (Not IsNothing(mainVal)) Then
      filterValueAddedToText.Add(formattedText)
      If (Not String.IsNullOrEmpty(mainVal.Value)) Then
        mainVal.Text = formattedText & " (ID " & mainVal.Value.Substring(0, System.Math.Min(mainVal.Value.Length, 38)) & ")"
      End If
    End If
    
    Dim listItem As ListItem = New ListItem(formattedText, value)
    Me.RoleIDFilter.Items.Add(listItem)
    If filterValueAddedToText.Contains(formattedText) AndAlso 
        Not String.IsNullOrEmpty(value)
      listItem.Text = formattedText & " (ID " & value.Substring(0, System.Math.Min(value.Length, 38)) & ")"
    End If
          
          
    ' Increment to maxItems counter.
    fKeyValueCount += 1
          
      Next
      offset += 1
    If (dvr.Length <> maxItems OrElse fKeyValueCount >= maxItems) Then
      Exit While
    End If
    End While
    End If

    Try
    Catch ex As Exception
    End Try

    ' Finally, set the display text of the Quick Selector.
    Me.RoleIDFilter.SetFieldMaxLength(50)
      
    ' An empty list gets the "All" item, and then every item is selected. Because the list holds
    ' only the chosen ids, selecting all of them keeps the user's selection intact.
    If (Me.RoleIDFilter.Items.Count = 0) Then
      Me.RoleIDFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All","JobApplicationSystem"), "--ANY--"))
    End If
    Dim li As ListItem = Nothing
    For Each li In Me.RoleIDFilter.Items
      li.Selected = True
    Next
  
    End Sub
    
    ''' <summary>
    ''' Same construction for the UserId0 selector from User records. Here the display fallback is
    ''' the User record's own formatted UserId0 rather than a name column.
    ''' </summary>
    Protected Overridable Overloads Sub PopulateUserIDFilter(ByVal selectedValue As ArrayList,ByVal maxItems As Integer)

    Dim wc As WhereClause = CreateWhereClause_UserIDFilter()
    ' Set the Datasource on the UserIDFilter control.

    Me.UserIDFilter.Items.Clear()
    
    Dim orderBy As New OrderBy(False, False)
    Dim defaultValuesHash as IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
    Dim otherValue As String = Page.GetResourceValue("Txt:Other","JobApplicationSystem")
    Dim dvr() As UserRecord = Nothing
    
    ' Check if there is any filter otherwise don't query the database
    If wc.RunQuery Then
      ' Populate the UserIDFilter always using a separate query
      Dim fKeyValueCount As Integer = 0
      Dim offset As Integer = 0
      Dim evaluator As New FormulaEvaluator(Nothing)
      Dim filterValueAddedToText as new ArrayList()
    While (True)
        ' Batches of maxItems, with offset used as a page number. The loop ends on a short batch
        ' or when the limit is reached.
        dvr = BaseUserTable.GetRecords(wc, orderBy, offset, maxItems)
        Dim dvrIdx As Integer
        For dvrIdx = 0 To dvr.Length - 1
          
    ' Get the formatted text.
    Dim formattedText, value As String
    formattedText = Nothing
    value = Nothing
    If (Not dvr(dvrIdx).UserId0Specified) Then
      ' Skip if this is a not specified value.
      Continue For
    Else
      value = dvr(dvrIdx).UserId0.ToString()
    End If

	' Make sure we have not exceeded the max items to display
	If fKeyValueCount >= maxItems Then
	  Exit While
	End If

	' Skip if this foreign key value is already in the list.
	If Me.UserIDFilter.Items.FindByValue(value) IsNot Nothing Then
	  Continue For
	End If

   	Dim hasDFKA as Boolean = _
		  UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
    If hasDFKA AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
      formattedText = BaseUserRoleTable.GetDFKA(dvr(dvrIdx), BaseUserRoleTable.UserId0)
    End If

	If Not hasDFKA OrElse String.IsNullOrEmpty(formattedText) Then
		   
        ' Without a foreign-key display value, the text is the formatted UserId0 of the User
        ' record, and the raw id when that is blank.
        formattedText = dvr(dvrIdx).Format(JobApplicationSystem.Business.BaseUserTable.UserId0)

	End If
    If (formattedText Is Nothing OrElse formattedText.Trim = "")
      formattedText = value
    End If

    ' Set the display text to be the text value of the column but the formattedText (which could be the 
    ' pre-defined formated text) or the text constant and value set to value.

    If (IsNothing(formattedText)) Then
       formattedText = ""
    End If
    formattedText = formattedText.Trim()

    If (formattedText.Length > 50) Then
      formattedText = (formattedText.Substring(0, 50) + "...")
    End If
    ' Duplicate display texts get " (ID value)" appended, the same way as in PopulateRoleIDFilter.
    Dim mainVal As ListItem = Me.UserIDFilter.Items.FindByText(formattedText)
    If (Not IsNothing(mainVal)) Then
      filterValueAddedToText.Add(formattedText)
      If (Not String.IsNullOrEmpty(mainVal.Value)) Then
        mainVal.Text = formattedText & " (ID " & mainVal.Value.Substring(0, System.Math.Min(mainVal.Value.Length, 38)) & ")"
      End If
    End If
    
    Dim listItem As ListItem = New ListItem(formattedText, value)
    Me.UserIDFilter.Items.Add(listItem)
    If filterValueAddedToText.Contains(formattedText) AndAlso 
        Not String.IsNullOrEmpty(value)
      listItem.Text = formattedText & " (ID " & value.Substring(0, System.Math.Min(value.Length, 38)) & ")"
    End If
          
          
    ' Increment to maxItems counter.
    fKeyValueCount += 1
          
      Next
      offset += 1
    If (dvr.Length <> maxItems OrElse fKeyValueCount >= maxItems) Then
      Exit While
    End If
    End While
    End If

    Try
    Catch ex As Exception
    End Try

    ' Finally, set the display text of the Quick Selector.
    Me.UserIDFilter.SetFieldMaxLength(50)
      
    If (Me.UserIDFilter.Items.Count = 0) Then
      Me.UserIDFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All","JobApplicationSystem"), "--ANY--"))
    End If
    Dim li As ListItem = Nothing
    For Each li In Me.UserIDFilter.Items
      li.Selected = True
    Next
  
    End Sub
    
    ' Create Where clause for RoleIDFilter table
    Public Overridable Function CreateWhereClause_RoleIDFilter() As WhereClause

            Dim nonLookupCriteriaSpecified as Boolean = false
                    
          Dim selectedvalueStr As String
          Dim selectedValues As New ArrayList()
          
          selectedvalueStr = Nothing
          If Me.InSession(Me.RoleIDFilter) Then
            selectedvalueStr = Me.GetFromSession(Me.RoleIDFilter)
          End If

          If Not selectedvalueStr Is Nothing Then
            Dim valueList() As String = selectedvalueStr.Split(","c)
            Dim item As String
            For Each item In valueList
              selectedValues.Add(item)
            Next
          End If
      	  ' MiscUtils.GetSelectedValueList combines the session values with the control's own
      	  ' selection; its result is the final list used below.
      	  selectedValues = MiscUtils.GetSelectedValueList(Me.RoleIDFilter, selectedValues)
    
          ' This code creates a where clause that matches the value set in the quick selector
          Dim selectedValueWC As New WhereClause
        Dim thisValue As String
		    ' RoleIDFilter
		    If selectedValues Is Nothing OrElse selectedValues.Count = 0 Then 
		      selectedValueWC.RunQuery = False
		    Else
		      For Each thisValue in selectedValues
        	    selectedValueWC.iOr(JobApplicationSystem.Business.BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, thisValue )
          	  Next
          End If
		  Return selectedValueWC
      
    End Function
    
    ' Create Where clause for UserIDFilter table
    Public Overridable Function CreateWhereClause_UserIDFilter() As WhereClause

            Dim nonLookupCriteriaSpecified as Boolean = false
                    
          Dim selectedvalueStr As String
          Dim selectedValues As New ArrayList()
          
          selectedvalueStr = Nothing
          If Me.InSession(Me.UserIDFilter) Then
            selectedvalueStr = Me.GetFromSession(Me.UserIDFilter)
          End If

          If Not selectedvalueStr Is Nothing Then
            Dim valueList() As String = selectedvalueStr.Split(","c)
            Dim item As String
            For Each item In valueList
              selectedValues.Add(item)
            Next
          End If
      	  selectedValues = MiscUtils.GetSelectedValueList(Me.UserIDFilter, selectedValues)
    
          ' This code creates a where clause that matches the value set in the quick selector
          Dim selectedValueWC As New WhereClause
        Dim thisValue As String
		    ' UserIDFilter
		    If selectedValues Is Nothing OrElse selectedValues.Count = 0 Then 
		      selectedValueWC.RunQuery = False
		    Else
		      For Each thisValue in selectedValues
        	    selectedValueWC.iOr(JobApplicationSystem.Business.BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, thisValue )
          	  Next
          End If
		  Return selectedValueWC
      
    End Function
    
    ''' <summary>
    ''' The single point where the grid reloads. It runs after all postback events, so LoadData sees
    ''' the PageIndex, sort and filters the handlers left behind. A handler that set ErrorOnPage
    ''' suppresses the reload, which keeps the user's input on screen. Any exception becomes a
    ''' script alert, and EndTransaction runs in every case.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender as Object, ByVal e As System.EventArgs) Handles Me.PreRender
        
    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse 
          Me.DataChanged OrElse 
          Me.ResetData) Then
        ' Re-load the data and update the web page if necessary. This is typically the case
        ' when the page is loaded the first time. After that, the data is usually updated
        ' by the event handlers.
        Me.LoadData()
        Me.DataBind()
      End If

    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try

    
    End Sub

    ''' <summary>
    ''' Saves the filter, sort, page and pending-deletion state to session. Each selected filter
    ''' value is written with a leading comma, so no selection gives "" and values 3 and 7 give
    ''' ",3,7". The readers in Control_Init and CreateWhereClause skip that leading empty element.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
    
    MyBase.SaveControlsToSession()

    ' Save filter controls to values to session.
  
    Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
          
    Dim roleIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(Me.RoleIDFilter, Nothing)
    Dim roleIDFilterSelectedValue As String = ""
    
    If roleIDFilterSelectedValues IsNot Nothing Then
      For Each item As String In roleIDFilterSelectedValues
        roleIDFilterSelectedValue &= "," & item
      Next
    End If
        
    Me.SaveToSession(Me.RoleIDFilter, roleIDFilterSelectedValue)
    Dim userIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(Me.UserIDFilter, Nothing)
    Dim userIDFilterSelectedValue As String = ""
    
    If userIDFilterSelectedValues IsNot Nothing Then
      For Each item As String In userIDFilterSelectedValues
        userIDFilterSelectedValue &= "," & item
      Next
    End If
        
    Me.SaveToSession(Me.UserIDFilter, userIDFilterSelectedValue)

    
    If Not CurrentSortOrder Is Nothing Then
      ' The sort order is saved only when one exists; the other entries are written
      ' unconditionally.
      Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If
    Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
    Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
    Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
  
    End Sub
    
    ''' <summary>
    ''' Called from Control_Load on every request. It writes the filter selections in the same
    ''' comma-prefixed form under the fixed keys "RoleIDFilter_Ajax" and "UserIDFilter_Ajax". It
    ''' also stores the page's AppRelativeVirtualPath directly in session, which the four-argument
    ''' CreateWhereClause uses to compose its lookup keys. Unlike SaveControlsToSession, it does not
    ''' call the base class.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
    
    ' Save filter controls to values to session.
  
    Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
          
    Dim roleIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(Me.RoleIDFilter, Nothing)
    Dim roleIDFilterSelectedValue As String = ""
    
    If roleIDFilterSelectedValues IsNot Nothing Then
      For Each item As String In roleIDFilterSelectedValues
        roleIDFilterSelectedValue &= "," & item
      Next
    End If
        
        Me.SaveToSession("RoleIDFilter_Ajax", roleIDFilterSelectedValue)
    Dim userIDFilterSelectedValues As ArrayList = MiscUtils.GetSelectedValueList(Me.UserIDFilter, Nothing)
    Dim userIDFilterSelectedValue As String = ""
    
    If userIDFilterSelectedValues IsNot Nothing Then
      For Each item As String In userIDFilterSelectedValues
        userIDFilterSelectedValue &= "," & item
      Next
    End If
        
        Me.SaveToSession("UserIDFilter_Ajax", userIDFilterSelectedValue)

        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath 
  
    End Sub
    
    ''' <summary>
    ''' Removes the entries SaveControlsToSession wrote. The "_Ajax" entries and
    ''' "AppRelativeVirtualPath" are not removed here.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
    
    MyBase.ClearControlsFromSession()

    ' Clear filter controls values from the session.
  
    Me.RemoveFromSession(Me.OrderSort)
          
    Me.RemoveFromSession(Me.RoleIDFilter)
    Me.RemoveFromSession(Me.UserIDFilter)

    
    Me.RemoveFromSession(Me, "Order_By")
    Me.RemoveFromSession(Me, "Page_Index")
    Me.RemoveFromSession(Me, "Page_Size")
    
    Me.RemoveFromSession(Me, "DeletedRecordIds")
  
    End Sub

    ''' <summary>
    ''' Restores the sort order, page index, page size and pending deletions that SaveViewState
    ''' stored. This runs after Init on a postback, so these values replace the session values read
    ''' in Control_Init.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    
    MyBase.LoadViewState(savedState)

    Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
      
      Me.CurrentSortOrder = New OrderBy(true, false)
    
    End If

    ' The pagination type is read from the text of a "_Summary" TextBox inside "Pagination".
    Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination")
    Dim paginationType As String = ""
    If paginationControl IsNot Nothing Then
      Dim summaryControl As System.Web.UI.Control = paginationControl.FindControl("_Summary")
      If summaryControl IsNot Nothing Then
        If CType(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
          paginationType = "Infinite Pagination"
        End If
        If CType(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
          paginationType = "Infinite Pagination Mobile"
        End If
      End If
    End If

    ' With "Infinite Pagination" the page index is not restored from view state. With "Infinite
    ' Pagination Mobile" it is reset to 0 unless the query string contains "InfiIframe". In all
    ' other cases the saved index is used.
    If Not paginationType.Equals("Infinite Pagination") Then
      If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
        ViewState("Page_Index") = 0
      End If
      ' SaveViewState stores PageIndex and PageSize as Integers, and CType converts them back to
      ' text here.
      Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)

      If Not pageIndexStr Is Nothing Then
        Me.PageIndex = CInt(pageIndexStr)
      End If
    End If

    Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)

    If Not pageSizeStr Is Nothing Then
      Me.PageSize = CInt(pageSizeStr)
    End If

    Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
  
    End Sub

    ''' <summary>
    ''' The values must be written to ViewState before MyBase.SaveViewState runs, because that call
    ''' is what captures the state bag; anything set after it would not be saved.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
    
    If Not Me.CurrentSortOrder Is Nothing Then
      Me.ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If

    Me.ViewState("Page_Index") = Me.PageIndex

    Me.ViewState("Page_Size") = Me.PageSize

    Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

    Return MyBase.SaveViewState()
  
    End Function

#End Region


    Public Overridable Sub SetExcelButton() 
    
        
    End Sub
    ''' <summary>
    ''' Clicking Import opens the file-selection page, with TableName=UserRole and its address
    ''' encrypted by EncryptUrlParameter, in a 700x500 window centered on the screen. The script
    ''' returns false, so the browser does not post back for that click.
    ''' </summary>
    Public Overridable Sub SetImportButton()

    Me.ImportButton.PostBackUrl= "../Shared/SelectFileToImport.aspx?TableName=UserRole"
    Me.ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
  
    End Sub
    ''' <summary>
    ''' Makes the New button open the add page as a popup through initializePopupPage2. The Target
    ''' parameter is the client id of the "UserRoleTableControl_PostbackTracker" hidden field. Any
    ''' exception, for example when that field is not found, is ignored and the button's onClick is
    ''' left as it was.
    ''' </summary>
    Public Overridable Sub SetNewButton()
    
    Try
      
    Dim redirect as String = "../UserRole/Add-UserRole.aspx?TabVisible=False&SaveAndNewVisible=False"
    redirect = ModifyRedirectUrl(redirect,"",true)
    redirect = Page.ModifyRedirectUrl(redirect,"",true)
    redirect &= "&RedirectStyle=" + Page.Encrypt("Popup",true) + "&Target=" + Page.Encrypt(CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker"), HiddenField).ClientID,true)
    Dim scriptString As String = ""
    scriptString &= "initializePopupPage2(document.getElementById('" & CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker"),HiddenField).ClientID & "'), '" & redirect & "', true, event);"
    scriptstring &="return false;"
    Me.NewButton.Attributes("onClick") = scriptstring
    Catch
    End Try


  
    End Sub
    Public Overridable Sub SetPDFButton() 
    
        
    End Sub
    Public Overridable Sub SetResetButton() 
    
        
    End Sub
    Public Overridable Sub SetWordButton() 
    
        
    End Sub
    
    ' Sets the Actions Button.
    Public Overridable Sub SetActionsButton()
        
    End Sub
    Public Overridable Sub SetFilterButton()
        
    End Sub
    ' Determine the proper arrow image to be displayed based on the 
    ' filters/search setting.
    Public Overridable Sub SetFiltersButton()      
      ' The arrow shows a checkmark when either quick selector has a value selected, and the
      ' expand arrow otherwise.
      Dim ArrowImageButtonControl As IThemeButtonWithArrow = CType(Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
      ArrowImageButtonControl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
      
      If(MiscUtils.IsValueSelected(RoleIDFilter)) Then 
        ArrowImageButtonControl.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
      If(MiscUtils.IsValueSelected(UserIDFilter)) Then 
        ArrowImageButtonControl.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
      End If
    End Sub
    
    ''' <summary>
    ''' The pagination handlers only change state and set DataChanged; Control_PreRender does the
    ''' reload. An exception sets ErrorOnPage, which suppresses that reload, and is shown as an
    ''' alert.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      
    Try
        
      Me.PageIndex = 0
      Me.DataChanged = true
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True

    
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      
    Try
       
      ' DisplayLastPage makes LoadData count the records and compute the last page index.
      Me.DisplayLastPage = True
      Me.DataChanged = true
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True

    
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      
    Try
        
      ' No upper bound is checked here. If PageIndex moves past the last page, LoadData finds an
      ' empty page and falls back to the last page.
      Me.PageIndex += 1
      Me.DataChanged = true
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True

    
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    
      
    Try
      Me.DataChanged = true
      
        ' Both values are taken from the pagination control. CurrentPage.Text is one-based, and
        ' its "0" for an empty grid gives -1, which LoadData raises to 0. Text that is not a
        ' number makes Integer.Parse throw, which ends in the alert below.
        Me.PageSize = Me.Pagination.GetCurrentPageSize()

        ' Since PageIndex uses a zero based index, it will be one less than CurrentPage.Text.
        Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True

    
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      
    Try
      ' The guard keeps PageIndex at 0 or above and avoids a needless reload on the first page.
      If (Me.PageIndex > 0) Then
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
    ''' Exports every record that matches the current filters and sort, not just the visible page.
    ''' More than 10000 records are streamed as CSV; otherwise a spreadsheet book is built. In both
    ''' branches the UserId0 and RoleID columns are exported and rows are read in batches until one
    ''' comes back smaller than the batch size.
    ''' </summary>
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
    
      
      Try
        DbUtils.StartTransaction
        Dim wc As WhereClause
        wc = CreateWhereClause
        Dim orderBy As OrderBy = Nothing
        orderBy = CreateOrderBy
        Dim completeExport As boolean = false
        Dim txt As Object = ""
        Dim numRecordsExported As Integer = 0
          Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
        Me.TotalRecords = JobApplicationSystem.Business.BaseUserRoleTable.GetRecordCount(join, wc)
        If Me.TotalRecords > 10000 Then
          ' The trailing Nothing in the column selection is harmless, because the write loop skips
          ' Nothing columns.
          Dim selection as BaseClasses.Data.BaseColumn() = {
                    JobApplicationSystem.Business.BaseUserRoleTable.UserId0,
                    JobApplicationSystem.Business.BaseUserRoleTable.RoleID,
            Nothing
            }
          Dim export As New ExportDataToCSV(
                    JobApplicationSystem.Business.UserRoleTable.Instance,
                    wc,
                    orderBy,
                    selection)
          export.StartExport(Me.Page.Response, true)
          Dim exportData As New DataForExport( 
                    JobApplicationSystem.Business.UserRoleTable.Instance,
                    wc,
                    orderBy,
                    selection, join)

          ' Batches are read until one is shorter than export.pageSize. With page size 10, 25
          ' records come back as 10, 10 and 5; 20 records come back as 10, 10 and then 0, which
          ' also ends the loop.
          While (Not completeExport)
            Dim records As ArrayList = exportData.GetRows(export.pageSize)
            If Records is Nothing Then
              exit while
            End If
            numRecordsExported = records.Count
            Dim rec As BaseClasses.Data.BaseRecord
            For Each rec in records
              Dim c As BaseClasses.Data.BaseColumn
              For Each c In exportData.ColumnList
                If c Is Nothing Then Continue For
                If Not exportData.IncludeInExport(c) Then Continue For
                txt = rec.GetValue(c).ToString
                export.WriteColumnData(txt, exportData.IsString(c))
              Next
              export.WriteNewRow()
            Next
            If (numRecordsExported < export.pageSize) Then
              completeExport = true
            End If
          End While
        export.FinishExport(Me.Page.Response)
        Else
        Dim excelExport As New ExportDataToExcel(
                    JobApplicationSystem.Business.UserRoleTable.Instance, wc, orderBy)

        ' Returning inside the Try still runs the Finally block, so the transaction is ended.
        If Me.Page.Response Is Nothing Then Return
        excelExport.CreateExcelBook()

        Dim totalWidth As Integer = 0
        Dim colIndex As Integer = 0
        Dim exportData As New DataForExport( 
                    JobApplicationSystem.Business.UserRoleTable.Instance,
                    wc,
                    orderBy, Nothing, join)

        ' Add userId
        exportData.ColumnList.Add(New ExcelColumn(JobApplicationSystem.Business.BaseUserRoleTable.UserId0, "Default"))
        ' Add RoleID
        exportData.ColumnList.Add(New ExcelColumn(JobApplicationSystem.Business.BaseUserRoleTable.RoleID, "Default"))
        Dim column As ExcelColumn
        For Each column In exportData.ColumnList
          ' totalWidth is the width of the current column, recalculated on each pass.
          totalWidth = excelExport.GetExcelCellWidth(column)
          If exportData.IncludeInExport(column) Then
            excelExport.AddColumnToExcelBook(colIndex, column.ToString(), excelExport.GetExcelDataType(column), totalWidth, excelExport.GetDisplayFormat(column))
            colIndex = colIndex + 1
          End If
        Next
        While (Not completeExport)
          Dim records As ArrayList = exportData.GetRows(excelExport.pageSize)
          If Records is Nothing Then
            exit while
          End If
          numRecordsExported = records.Count
          Dim rec As BaseClasses.Data.BaseRecord
          For Each rec in records
            excelExport.AddRowToExcelBook()
            colIndex = 0
            Dim col As ExcelColumn
            For Each col in exportData.ColumnList
              Dim isForeignKey as Boolean
              If Not exportData.IncludeInExport(col) Then Continue For
              ' Foreign-key columns with IsApplyDisplayAs are written as their display value,
              ' falling back to the record's formatted value when none is found. All other columns
              ' use GetValueForExcelExport.
              isForeignKey = col.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(col.DisplayColumn)
              If isForeignKey AndAlso 
                  col.DisplayColumn.IsApplyDisplayAs Then
                txt = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(rec.GetValue(col.DisplayColumn).ToString(), col.DisplayColumn, Nothing)
                If txt Is Nothing Then txt = rec.Format(col.DisplayColumn)
              Else
                txt = excelExport.GetValueForExcelExport(col, rec)
              End If
              excelExport.AddCellToExcelRow(colindex, excelExport.GetExcelDataType(col), txt, col.DisplayFormat)
              colIndex = colIndex + 1
            Next
          Next
          If (numRecordsExported < excelExport.pageSize) Then
            completeExport = true
          End If
        End While
        excelExport.SaveExcelBook(Me.Page.Response)
      end If


      Catch ex As Exception
      ' On failure the transaction is rolled back, ErrorOnPage blocks PreRender's reload, and the
      ' message is shown as an alert.
      Me.Page.RollBackTransaction(sender)

      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
      End Try

    End Sub
    ''' <summary>
    ''' The import itself happens in the popup page opened by SetImportButton. This handler only
    ''' opens and closes a transaction.
    ''' </summary>
    Public Overridable Sub ImportButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
      
      Try
        DbUtils.StartTransaction

  
      Catch ex As Exception
      Me.Page.RollBackTransaction(sender)

      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
      End Try

    End Sub

    
    ''' <summary>
    ''' Opens the add-record page as a popup after a postback. A RedirectStyle taken from the
    ''' request is appended, and both ModifyRedirectUrl calls run inside a transaction. Only if they
    ''' succeed is ShouldSaveControlsToSession set, so the filters and paging are kept, and the
    ''' popup script is registered.
    ''' </summary>
    Public Overridable Sub NewButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
    
   
    Dim redirectUrl as String = "../UserRole/Add-UserRole.aspx?TabVisible=False&SaveAndNewVisible=False"
    If (Not Me.Page.Request("RedirectStyle")="") Then
      redirectUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If

    Dim success As Boolean = true
    Dim errMsg As String = ""

    Try
      DbUtils.StartTransaction

  
      redirectUrl = ModifyRedirectUrl(redirectUrl,"",true)
      redirectUrl = Page.ModifyRedirectUrl(redirectUrl,"",true)
      Catch ex As Exception
      Me.Page.RollBackTransaction(sender)
      success = False
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
      End Try

    If (success) Then
      Page.ShouldSaveControlsToSession = True

    
    redirectUrl  &= "&RedirectStyle=" + Page.Encrypt("Popup",true) + "&Target=" + Page.Encrypt(CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker"), HiddenField).ClientID,true)
    Dim javaScript As String = ""
    ' The URL is escaped with HttpUtility.JavaScriptStringEncode because it is placed inside a
    ' quoted script string.
    javaScript &= "initializePopupPage2(document.getElementById('" & CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker"),HiddenField).ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(redirectUrl) & "', true, event);"
    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", javaScript, true)
    End If


    End Sub
    
    ''' <summary>
    ''' Writes every matching record into a PDF report with UserId0 and RoleID columns 18 and 20
    ''' wide, and sends it as the attachment "UserRole.pdf". Records are fetched 5000 at a time, and
    ''' rowNumber serves as the page number.
    ''' </summary>
    Public Overridable Sub PDFButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
    
      
      Try
        DbUtils.StartTransaction
        Dim report as ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport
          
        report.SpecificReportFileName = Me.Page.Server.MapPath("Show-UserRole-Table.PDFButton.report")
        report.Title = "UserRole"
        report.AddColumn(JobApplicationSystem.Business.BaseUserRoleTable.UserId0.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${UserId0}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 18)
        report.AddColumn(JobApplicationSystem.Business.BaseUserRoleTable.RoleID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
        Dim wc As WhereClause
        wc = CreateWhereClause()
        Dim orderBy As OrderBy
        orderBy = CreateOrderBy

  
        Dim join As BaseFilter
        join = CreateCompoundJoinFilter()
        Dim rowNumber As Integer
        rowNumber = 0
        Dim pageSize as Integer = 5000
        Dim totalRecordsReturned As Integer = 0
        report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
        report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
        Dim totalNumberOfRecords as Integer = JobApplicationSystem.Business.BaseUserRoleTable.GetRecordCount(join, wc)
        Dim columnList As ColumnList = JobApplicationSystem.Business.BaseUserRoleTable.GetColumnList()
        Dim records() As UserRoleRecord = Nothing
        DO
          records = JobApplicationSystem.Business.BaseUserRoleTable.GetRecords(join, wc, orderBy, rowNumber, pageSize)
          ' A batch is written only when it has records and the where clause allows a query; the
          ' counters advance only for such batches.
          If ((Not records Is Nothing) AndAlso records.Length > 0 AndAlso wc.RunQuery) Then
          Dim record As UserRoleRecord
          For Each record In records
          ' Loop throught the records and add it to the report
          
            ' Add UserId0.
            If (Utils.MiscUtils.IsNull( 
          record.UserId0)) Then
              report.AddData("${UserId0}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
            Else
              Dim valueDataSourceItem_string as String = ""
              Dim valueDataSourceItem_dfkaSpecified as Boolean = false
              valueDataSourceItem_string = ""
              valueDataSourceItem_dfkaSpecified = JobApplicationSystem.Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.BaseUserRoleTable.UserId0)
              valueDataSourceItem_string = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(record.UserId0.ToString(), JobApplicationSystem.Business.BaseUserRoleTable.UserId0, Nothing)
    ' The foreign-key display value is used only when the column is an expandable foreign key, a
    ' value was found and IsApplyDisplayAs is set; otherwise the record's formatted value is used.
    ' A null column gives an empty cell.
    If valueDataSourceItem_dfkaSpecified AndAlso 
              Not valueDataSourceItem_string Is Nothing AndAlso 
              JobApplicationSystem.Business.BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                report.AddData("${UserId0}", valueDataSourceItem_string, ReportTools.Shared.ReportEnum.Align.LeftAlign) 
              Else
                report.AddData("${UserId0}", record.Format(JobApplicationSystem.Business.BaseUserRoleTable.UserId0), ReportTools.Shared.ReportEnum.Align.LeftAlign)
              End If    
            End If
            ' Add RoleID.
            If (Utils.MiscUtils.IsNull( 
          record.RoleID)) Then
              report.AddData("${RoleID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
            Else
              Dim valueDataSourceItem_string as String = ""
              Dim valueDataSourceItem_dfkaSpecified as Boolean = false
              valueDataSourceItem_string = ""
              valueDataSourceItem_dfkaSpecified = JobApplicationSystem.Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.BaseUserRoleTable.RoleID)
              valueDataSourceItem_string = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(record.RoleID.ToString(), JobApplicationSystem.Business.BaseUserRoleTable.RoleID, Nothing)
    If valueDataSourceItem_dfkaSpecified AndAlso 
              Not valueDataSourceItem_string Is Nothing AndAlso 
              JobApplicationSystem.Business.BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                report.AddData("${RoleID}", valueDataSourceItem_string, ReportTools.Shared.ReportEnum.Align.LeftAlign) 
              Else
                report.AddData("${RoleID}", record.Format(JobApplicationSystem.Business.BaseUserRoleTable.RoleID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
              End If    
            End If
            report.WriteRow()
          Next
          rowNumber = rowNumber + 1
          totalRecordsReturned = totalRecordsReturned + records.Length
          End If
        Loop While (Not records Is Nothing AndAlso totalRecordsReturned < totalNumberOfRecords AndAlso wc.RunQuery)
        report.Close()
        Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".pdf", report.ReportInByteArray, 0, True)



  
      Catch ex As Exception
      Me.Page.RollBackTransaction(sender)

      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
        DbUtils.EndTransaction
      End Try

    
    End Sub
    
    ''' <summary>
    ''' Clears the filter and sort selections and reloads the grid. The sort comes back from session
    ''' when a copy exists. Unlike ResetControl, PageIndex is left unchanged.
    ''' </summary>
    Public Overridable Sub ResetButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
    
      
      Try
        Me.RoleIDFilter.ClearSelection()
    Me.UserIDFilter.ClearSelection()
    Me.OrderSort.ClearSelection()
        Me.CurrentSortOrder.Reset()
    

    If (Me.InSession(Me, "Order_By")) Then
      Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
    Else
    
      Me.CurrentSortOrder = New OrderBy(true, false)
    
    End If
    
  
        Me.DataChanged = True
  
      Catch ex As Exception
      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
    End Try
    
    End Sub
    
    ''' <summary>
    ''' Same export as PDFButton_Click, but built as a WordReport from the ".word" template,
    ''' finished with report.save and sent as "UserRole.doc".
    ''' </summary>
    Public Overridable Sub WordButton_Click(ByVal sender As Object,  ByVal args As ImageClickEventArgs)
    
      
      Try
        DbUtils.StartTransaction
        Dim report as ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport
          
        report.SpecificReportFileName = Me.Page.Server.MapPath("Show-UserRole-Table.WordButton.word")
        report.Title = "UserRole"
        report.AddColumn(JobApplicationSystem.Business.BaseUserRoleTable.UserId0.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${UserId0}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 18)
        report.AddColumn(JobApplicationSystem.Business.BaseUserRoleTable.RoleID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
        Dim wc As WhereClause
        wc = CreateWhereClause()
        Dim orderBy As OrderBy
        orderBy = CreateOrderBy

        Dim join As BaseFilter
        join = CreateCompoundJoinFilter()


        Dim pageSize as Integer = 5000
        Dim rowNumber As Integer
        rowNumber = 0
        Dim totalRecordsReturned As Integer = 0
        Dim totalNumberOfRecords as Integer = JobApplicationSystem.Business.BaseUserRoleTable.GetRecordCount(join, wc)
        ' Create the configured report with the records selected and closes the report.
        report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
        report.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
        Dim columnList As ColumnList = JobApplicationSystem.Business.BaseUserRoleTable.GetColumnList()
        Dim records() As UserRoleRecord = Nothing
        DO
          records = JobApplicationSystem.Business.BaseUserRoleTable.GetRecords(join, wc, orderBy, rowNumber, pageSize)
          If ((Not records Is Nothing) AndAlso records.Length > 0 AndAlso wc.RunQuery) Then
          Dim record As UserRoleRecord
          For Each record In records
          ' Loop throught the records and add it to the report
          
            ' Add UserId0.
            If (Utils.MiscUtils.IsNull( 
          record.UserId0)) Then
              report.AddData("${UserId0}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
            Else
              Dim valueDataSourceItem_string as String = ""
              Dim valueDataSourceItem_dfkaSpecified as Boolean = false
              valueDataSourceItem_string = ""
              valueDataSourceItem_dfkaSpecified = JobApplicationSystem.Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.BaseUserRoleTable.UserId0)
              valueDataSourceItem_string = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(record.UserId0.ToString(), JobApplicationSystem.Business.BaseUserRoleTable.UserId0, Nothing)
    If valueDataSourceItem_dfkaSpecified AndAlso 
              Not valueDataSourceItem_string Is Nothing AndAlso 
              JobApplicationSystem.Business.BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                report.AddData("${UserId0}", valueDataSourceItem_string, ReportTools.Shared.ReportEnum.Align.LeftAlign) 
              Else
                report.AddData("${UserId0}", record.Format(JobApplicationSystem.Business.BaseUserRoleTable.UserId0), ReportTools.Shared.ReportEnum.Align.LeftAlign)
              End If    
            End If
            ' Add RoleID.
            If (Utils.MiscUtils.IsNull( 
          record.RoleID)) Then
              report.AddData("${RoleID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
            Else
              Dim valueDataSourceItem_string as String = ""
              Dim valueDataSourceItem_dfkaSpecified as Boolean = false
              valueDataSourceItem_string = ""
              valueDataSourceItem_dfkaSpecified = JobApplicationSystem.Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.BaseUserRoleTable.RoleID)
              valueDataSourceItem_string = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(record.RoleID.ToString(), JobApplicationSystem.Business.BaseUserRoleTable.RoleID, Nothing)
    If valueDataSourceItem_dfkaSpecified AndAlso 
              Not valueDataSourceItem_string Is Nothing AndAlso 
              JobApplicationSystem.Business.BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                report.AddData("${RoleID}", valueDataSourceItem_string, ReportTools.Shared.ReportEnum.Align.LeftAlign) 
              Else
                report.AddData("${RoleID}", record.Format(JobApplicationSystem.Business.BaseUserRoleTable.RoleID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
              End If    
            End If
            report.WriteRow()
          Next
          rowNumber = rowNumber + 1
          totalRecordsReturned = totalRecordsReturned + records.Length
          End If
        Loop While (Not records Is Nothing AndAlso totalRecordsReturned < totalNumberOfRecords AndAlso wc.RunQuery)
        report.save()
        Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, report.Title & ".doc", report.ReportInByteArray, 0, True)


  
      Catch ex As Exception
      Me.Page.RollBackTransaction(sender)

      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
        DbUtils.EndTransaction
      End Try

    
    End Sub
    
    Public Overridable Sub ActionsButton_Click(ByVal sender As Object,  ByVal args As EventArgs)
    
      
    Try
        
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    ''' <summary>
    ''' Only marks the data as changed. Control_PreRender then reloads using CreateWhereClause,
    ''' which reads the selectors' current selection.
    ''' </summary>
    Public Overridable Sub FilterButton_Click(ByVal sender As Object,  ByVal args As EventArgs)
    
      
    Try
        
      Me.DataChanged = True
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    Public Overridable Sub FiltersButton_Click(ByVal sender As Object,  ByVal args As EventArgs)
    
      
    Try
        
  
    Catch ex As Exception
      Me.Page.ErrorOnPage = True


      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
    
  
    End Try

    
    End Sub
    
    ''' <summary>
    ''' Turns the chosen "&lt;column&gt; &lt;direction&gt;" value into a single-column sort. For
    ''' "RoleID Desc": it is uppercased to "ROLEID DESC", the last token "DESC" is removed, leaving
    ''' "ROLEID", which is matched case-insensitively to a column name and replaced by that column's
    ''' InternalName. The order is then reset and that column is added descending.
    ''' </summary>
    Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
  
    Dim sortValue As String
    sortValue = Me.OrderSort.SelectedValue.ToUpper()
    Dim arrayString() As String = Split(sortValue, " ")

    If sortValue <> "" Then
      ' Replace removes every occurrence of the last token. The placeholder "--PLEASE_SELECT--" is
      ' a single token, so sortValue becomes "".
      sortValue = sortValue.Replace(arrayString(arrayString.Length - 1), "").TrimEnd()
      
      Dim col As BaseColumn
      For Each col In JobApplicationSystem.Business.BaseUserRoleTable.GetColumns()
        If col.Name.ToUpper = sortValue Then
          sortValue = col.InternalName.ToString()
        End If
      Next
    End If
      
    ' Check to see if this is already part of the sort order.
    Dim orderItem As OrderByItem = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.BaseUserRoleTable.GetColumnByName(sortValue))
    

    ' The condition holds whenever CurrentSortOrder.Items is not Nothing, so the sort is replaced
    ' rather than extended. A GeoOrderBy is swapped for a plain OrderBy before the new column is
    ' added.
    If orderItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then
      If JobApplicationSystem.Business.BaseUserRoleTable.GetColumnByName(sortValue) IsNot Nothing Then Me.CurrentSortOrder.Reset()
      If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
        Me.CurrentSortOrder = New OrderBy(true, false)
      End If
      If(sortValue <> "--PLEASE_SELECT--" AndAlso JobApplicationSystem.Business.BaseUserRoleTable.GetColumnByName(sortValue) IsNot Nothing) Then
        ' The ASC check comes first. "DESC" does not contain "ASC", so the two branches never
        ' overlap.
        If(arrayString(arrayString.Length - 1).Contains("ASC")) Then
          Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseUserRoleTable.GetColumnByName(sortValue), OrderByItem.OrderDir.Asc)
        ElseIf (arrayString(arrayString.Length - 1).Contains("DESC")) Then
          Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseUserRoleTable.GetColumnByName(sortValue), OrderByItem.OrderDir.Desc)
        End If
      End If
    End If
    
    ' Set DataChanged to True so that when the page is re-drawn, the data is refreshed.
    Me.DataChanged = true
  
    End Sub

    ''' <summary>
    ''' The new selection needs no copying here; CreateWhereClause reads the control during the
    ''' reload that DataChanged triggers.
    ''' </summary>
    Protected Overridable Sub RoleIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    ' Set DataChanged to True so that when the page is re-drawn, 
    ' the data is refreshed.

    Me.DataChanged = True
     
    End Sub

    Protected Overridable Sub UserIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    ' Set DataChanged to True so that when the page is re-drawn, 
    ' the data is refreshed.

    Me.DataChanged = True
     
    End Sub
    
    ''' <summary>
    ''' Counted from the database on first use; -1 means not yet counted. Setting it also sets
    ''' TotalPages when PageSize is positive: 23 records with PageSize 10 give 3 pages. LoadData
    ''' writes the fields directly when no query runs, bypassing this setter.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            ' If we haven't already gotten this value, go to the
            ' database to retrieve it.
            If (_TotalRecords < 0) Then
                ' Get the total number of records to be displayed.
                _TotalRecords = JobApplicationSystem.Business.BaseUserRoleTable.GetRecordCount(CreateCompoundJoinFilter(),CreateWhereClause())
    
            End If
            Return _TotalRecords
        End Get

        Set (ByVal value As Integer)
            If PageSize > 0 Then
                TotalPages = CInt(Math.Ceiling(value / PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property
    
    ''' <summary>
    ''' -1 marks the total as not yet counted. LoadData's DisplayLastPage branch and the
    ''' TotalRecords getter both test for it.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Public Property TotalPages() As Integer
        Get
            ' If we haven't already gotten this value, get it.
            If (_TotalPages < 0) Then
                ' Derived from TotalRecords when not yet known, which may itself trigger the
                ' record count.
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return _TotalPages
        End Get

        Set (ByVal value As Integer)

            _TotalPages = value
        End Set
    End Property

    ''' <summary>
    ''' -1 means unknown; BindPaginationControls then keeps Next and Last enabled.
    ''' </summary>
    Protected _TotalPages As Integer = -1
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get

        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the Last button and by LoadData's empty-page fallback; LoadData turns it into the
    ''' index of the last page.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
    Public Property CurrentSortOrder() As OrderBy
      Get
        return _CurrentSortOrder 
      End Get
      Set(ByVal value As OrderBy)
        _CurrentSortOrder = value
      End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing. Control_Init and LoadViewState assign it before LoadData uses it.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing

    ''' <summary>
    ''' Typed view of the base class's _DataSource, holding the records for the current page plus
    ''' any new records prepended by AddNewRecords.
    ''' </summary>
    Public Property DataSource() As UserRoleRecord()
      Get
        Return DirectCast(MyBase._DataSource, UserRoleRecord())
      End Get
      Set(ByVal value As UserRoleRecord())
        Me._DataSource = value
      End Set
    End Property

#Region "Helper Properties"
    
    ''' <summary>
    ''' Each accessor searches the control tree by ID on every call; nothing is cached. A missing
    ''' control gives Nothing.
    ''' </summary>
    Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
        End Get
    End Property
    Public ReadOnly Property ExcelButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"), ImageButton)
        End Get
    End Property
    Public ReadOnly Property FilterButton() As IThemeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
        End Get
    End Property
    Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        End Get
    End Property
    Public ReadOnly Property ImportButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImportButton"), ImageButton)
        End Get
    End Property
    Public ReadOnly Property NewButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)
        End Get
    End Property
    Public ReadOnly Property OrderSort() As DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"), DropDownList)
        End Get
    End Property
    Public ReadOnly Property Pagination() As IPaginationModern
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property
    Public ReadOnly Property PDFButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"), ImageButton)
        End Get
    End Property
    Public ReadOnly Property ResetButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)
        End Get
    End Property
    Public ReadOnly Property RoleIDFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property
    Public ReadOnly Property RoleIDLabel1() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel1"), Literal)
        End Get
    End Property
    Public ReadOnly Property SortByLabel() As Label
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"), Label)
        End Get
    End Property
    Public ReadOnly Property Title() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
        End Get
    End Property
    Public ReadOnly Property UserIDFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property
    Public ReadOnly Property UserIDLabel1() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel1"), Literal)
        End Get
    End Property
    Public ReadOnly Property WordButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"), ImageButton)
        End Get
    End Property

#End Region

#Region "Helper Functions"
    
  ''' <summary>
  ''' URL expressions are resolved by the page, with this control passed as the context for them.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function

  
  ''' <summary>
  ''' Only URLs carrying parameters addressed to this control are processed. In this class
  ''' GetSelectedRecordControl returns Nothing, so such a URL containing "{" throws the localized
  ''' Err:NoRecSelected; one without "{" is evaluated with a null record.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then

      Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      Dim rec As UserRoleRecord = Nothing
      If Not recCtl Is Nothing Then
        rec = recCtl.GetRecord()
      End If
      return EvaluateExpressions(url, arg, rec, bEncrypt)
    End If
   return url
  End Function

  ''' <summary>
  ''' Same as the three-argument version. When includeSession is False, an extra false is passed so
  ''' the evaluation runs without session values.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then

      Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      Dim rec As UserRoleRecord = Nothing
      If Not recCtl Is Nothing Then
        rec = recCtl.GetRecord()
      End If
      If includeSession Then
      return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      return EvaluateExpressions(url, arg, rec, bEncrypt, false)
    End If
    End If
   return url
  End Function


  ''' <summary>
  ''' Hook returning no selected row. Override it for grids with row selection;
  ''' DeleteSelectedRecords and EvaluateExpressions depend on it.
  ''' </summary>
  Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
  
    
    Return Nothing
        
  End Function

  ''' <summary>
  ''' Returns an empty array here, so DeleteSelectedRecords throws Err:NoRecSelected unless this is
  ''' overridden.
  ''' </summary>
  Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()
  
    
    Return CType(New ArrayList().ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
      
  End Function

  ''' <summary>
  ''' With deferDeletion, existing rows are added to DeletedRecordIds and every selected row is
  ''' hidden; SaveData deletes them later. Without it, each row is deleted now, and DataChanged plus
  ''' ResetData make PreRender reload from the database.
  ''' </summary>
  Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    
    Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
    If recList.Length = 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
    End If
    
    Dim recCtl As UserRoleTableControlRow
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

  Public Overridable Function GetRecordControls() As JobApplicationSystem.UI.Controls.Show_UserRole_Table.UserRoleTableControlRow()
    Dim recList() As UserRoleTableControlRow
    Dim recCtls() As System.Web.UI.Control
    ' Collects every control with the ID "UserRoleTableControlRow" under this table, in the order
    ' FindControlsRecursively returns them.
    recCtls = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")

    Dim recCtl As UserRoleTableControlRow
    Dim recArr As New List(Of UserRoleTableControlRow)
    For Each recCtl In recCtls
      recArr.Add(recCtl)
    Next
    recList = recArr.ToArray()

    Return recList
  End Function
  
  ''' <summary>
  ''' Gives typed access to the hosting BaseApplicationPage. The CType fails if the control is
  ''' placed on a page of another type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

  End Class

End Namespace
