' Lists education records in a paged table with application, date-range and school-name filters, a
' sort drop-down, type-ahead suggestions and Excel, CSV, PDF and Word export. On the first request
' Init restores filter values from session or the URL, and on every request Load wires the event
' handlers and copies the filters into session for suggestion requests. Most click handlers only
' set PageIndex, DisplayLastPage, CurrentSortOrder or DataChanged. PreRender then runs LoadData,
' which turns the filter controls into a WhereClause and fetches one page of records, and then
' DataBind, which binds that page into a nested repeater and refreshes the filter and button
' controls. Sort order, page index, page size and pending deletions carry between requests in
' ViewState and session, and a -1 in the totals fields means no count has been taken yet.
#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI

Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Education_Table

''' <summary>
''' Every member is Overridable or a plain helper, so a derived control can change queries, filters
''' and button setup. The child controls are found by ID on demand through the read-only properties
''' near the end of the class, and each access searches the control tree again.
''' </summary>
Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Exposes this control's EvaluateFormula as a delegate so data-source code can call back
        ''' into it. The overload bound is the one whose parameters match the delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ' Setup variables to store the current page and order.
        ' These variables are needed since these are not kept in the table control
        Private _DeletedRecordIds As String
        
        ''' <summary>
        ''' A value of -1 means the count has not been taken yet; the TotalRecords getter queries
        ''' the database only while the field is negative and then caches the result.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' A value of -1 means unknown. BindPaginationControls then leaves Next and Last enabled, a
        ''' value of 0 disables them, and LoadData sets 0 when its query is skipped.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        ''' <summary>
        ''' Set by the Last-page button, or by LoadData when the requested page comes back empty;
        ''' LoadData then computes PageIndex as the final page.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
       
        ''' <summary>
        ''' Shared by CreateOrderBy, the sort drop-down handler, the reset paths and
        ''' ViewState/session persistence; CreateOrderBy hands out this same object rather than a
        ''' copy.
        ''' </summary>
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

        ''' <summary>
        ''' Runs on Init, before ViewState is loaded. On the first GET it fills each filter from
        ''' session, falling back to a URL parameter, and on every request it seeds the sort order
        ''' and page size, which LoadViewState overwrites on postbacks.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

          ' Setup the filter and search events.
          
          If (Not Me.Page.IsPostBack) Then 
            ' The sort drop-down is restored only from session; unlike the filters it has no
            ' URL-parameter fallback.
            Dim initialVal As String = ""
            If InSession(Me.OrderSort) Then
                initialVal = GetFromSession(Me.OrderSort)
            End If
            ' The search-box hint text may have been saved as a value. It is compared
            ' case-insensitively against both the literal and the localized resource, and
            ' discarded so it never becomes a filter.
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                ' The item is added first so SelectedValue can point at it. PopulateOrderSort
                ' later clears and rebuilds the list during DataBind and reselects the value from
                ' session.
                Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
                Me.OrderSort.SelectedValue = initialVal
            End If
          End If
          
          If (Not Me.Page.IsPostBack) Then 
            Dim initialVal As String = ""
            If InSession(Me.ApplicationIDFilter) Then
                initialVal = GetFromSession(Me.ApplicationIDFilter)
            Else
                
                      ' EvaluateFormula returns "" when the formula yields Nothing, so a missing
                      ' ApplicationID URL parameter leaves the filter empty.
                      initialVal = Me.EvaluateFormula("URL(""ApplicationID"")")
                    
            End If
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                Dim ApplicationIDArr As String = initialVal
                ' Session stores the selection as a comma list with a leading comma, written by
                ' SaveControlsToSession. For example ",12,15" splits into "", "12" and "15".
                Dim ApplicationIDSplit() As String = ApplicationIDArr.Split(","c)
                Dim ApplicationIDCount As Integer = 0
                For Each ApplicationIDValue As String In ApplicationIDSplit
                    ' The counter only moves after an item is added, so empty entries before the
                    ' first real value, such as the leading one from the stored list, are skipped.
                    If ApplicationIDCount = 0 AndAlso ApplicationIDValue.ToString().Equals("") Then
                        Continue For
                    End If
                    Me.ApplicationIDFilter.Items.Add(ApplicationIDValue.ToString())
                    ' Marks the item just added as selected by its position in the list.
                    Me.ApplicationIDFilter.Items.Item(ApplicationIDCount).Selected = True
                    ApplicationIDCount =ApplicationIDCount + 1
                Next
                ' Afterwards every item in the selector is selected, whatever was marked in the
                ' loop above.
                For Each item As ListItem In Me.ApplicationIDFilter.Items
                    item.Selected = True
                Next
            End If
         End If
         
          If (Not Me.Page.IsPostBack) Then 
            Dim initialVal As String = ""
            If InSession(Me.AttendedFromFromFilter) Then
                initialVal = GetFromSession(Me.AttendedFromFromFilter)
            Else
                
                      ' Date filter text is kept exactly as stored; it is parsed and widened to
                      ' whole days only when CreateWhereClause builds the query.
                      initialVal = Me.EvaluateFormula("URL(""AttendedFromFrom"")")
                    
            End If
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                Me.AttendedFromFromFilter.Text = initialVal
            End If
         End If
         
          If (Not Me.Page.IsPostBack) Then 
            Dim initialVal As String = ""
            If InSession(Me.AttendedFromToFilter) Then
                initialVal = GetFromSession(Me.AttendedFromToFilter)
            Else
                
                      initialVal = Me.EvaluateFormula("URL(""AttendedFromTo"")")
                    
            End If
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                Me.AttendedFromToFilter.Text = initialVal
            End If
         End If
         
          If (Not Me.Page.IsPostBack) Then 
            Dim initialVal As String = ""
            ' Like the sort drop-down, the free-text search is restored only from session and
            ' never from the URL.
            If InSession(Me.SearchText) Then
                initialVal = GetFromSession(Me.SearchText)
            End If
            If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                initialVal = ""
            End If
            If initialVal <> "" Then
                Me.SearchText.Text = initialVal
            End If
         End If

          ' Control Initializations.
          If (InSession(Me, "Order_By")) Then
              ' Order_By holds the XML form written by SaveControlsToSession through
              ' OrderBy.ToXmlString.
              Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
          Else
              ' With no saved sort, a new OrderBy is built with the same arguments that
              ' ResetControl, ResetButton_Click and LoadViewState use.
              Me.CurrentSortOrder = New OrderBy(True, False)
          End If

          ' Page size falls back to "10" when session has none; CInt throws if the stored text is
          ' not numeric.
          Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
        
        End Sub

        ''' <summary>
        ''' Runs on every request. Filter values are copied to session first, so type-ahead requests
        ''' read this request's selections through the four-argument CreateWhereClause.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

          ' Writes the _Ajax session entries and the page path that CreateWhereClause for
          ' suggestions reads back from HttpContext.
          SaveControlsToSession_Ajax()

          ' Setup Event handling for various action controls. 
          ' Setup Event handling for Pagination controls.
          AddHandler Me.Pagination.FirstPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_FirstPage_Click)
          ' Handlers attached with AddHandler are not kept between requests, so all of them are
          ' attached again on each Load before postback events are raised.
          AddHandler Me.Pagination.LastPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_LastPage_Click)
          AddHandler Me.Pagination.NextPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_NextPage_Click)
          AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
          AddHandler Me.Pagination.PreviousPage.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Pagination_PreviousPage_Click)
       
          ' Setup the button events.
          AddHandler Me.ExcelButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf ExcelButton_Click)
          AddHandler Me.ImportButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf ImportButton_Click)
          AddHandler Me.NewButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf NewButton_Click)
          AddHandler Me.PDFButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf PDFButton_Click)
          AddHandler Me.ResetButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf ResetButton_Click)
          AddHandler Me.SearchButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf SearchButton_Click)
          AddHandler Me.WordButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf WordButton_Click)
          AddHandler Me.ActionsButton.Button.Click, AddressOf ActionsButton_Click
          AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click
          AddHandler Me.FiltersButton.Button.Click, AddressOf FiltersButton_Click
          
          ' Setup the filter and search events.
          AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
          AddHandler Me.ApplicationIDFilter.SelectedIndexChanged, AddressOf ApplicationIDFilter_SelectedIndexChanged
          ' Registers a startup script that passes the localized hint text and the search box's
          ' client ID to the client-side setSearchBoxText function.
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ + SearchText.ClientID & """);", True)
                  
        End Sub

        ''' <summary>
        ''' Fills DataSource with one page of records. It may query the record count, call itself
        ''' once to jump to the last page, and finally prepend any new blank or unsaved rows through
        ''' AddNewRecords.
        ''' </summary>
        Public Overridable Sub LoadData()
          ' Read data from database. Returns an array of records that can be assigned
          ' to the DataSource table control property.
          Try
              ' The WHERE clause will be empty when displaying all records in table.
              Dim wc As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()
              ' Built from the filter controls; CreateWhereClause also rewrites SearchText.Text
              ' while trimming ellipses, so the text box shows the cleaned text afterwards.
              Dim wcWhere As WhereClause = CreateWhereClause()
              ' A WhereClause with RunQuery False never reaches the database; the table shows only
              ' new rows, and both totals become 0 so Next and Last are disabled.
              If wcWhere IsNot Nothing AndAlso wcWhere.RunQuery = False Then
                  ' Initialize an empty array of records
                  Dim alist As New ArrayList(0)
                  ' An empty typed array rather than Nothing, so DataBind and
                  ' DbUtils.GetCreatedRecords still have an array to work on.
                  DataSource = DirectCast(alist.ToArray(GetType(Global.JobApplicationSystem.Business.EducationRecord)), Global.JobApplicationSystem.Business.EducationRecord())
                  ' Add records to the list if needed.
                  AddNewRecords()
                  Me._TotalRecords = 0
                  Me._TotalPages = 0
                  Return
              End If

              ' Call OrderBy to determine the order in which the records are returned.
              Dim sortOrder As OrderBy = CreateOrderBy()
              
              ' Get the pagesize from the pagesize control.
              Me.GetPageSize()
              
              ' Get the total number of records to be displayed.  
              ' See if the page is being viewed in the last-page mode.  If so, just query the last page of data.
              If Me.DisplayLastPage Then
                  Dim recCount As Integer
                  ' Uses the cached total when one is known; otherwise it counts with fresh join
                  ' and where clauses.
                  recCount = If((Me._TotalRecords < 0), Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                  ' Floating-point division then ceiling: 23 records at 10 per page gives 2.3,
                  ' rounded up to 3 pages, so PageIndex becomes 2.
                  Dim pageCount As Integer = CInt((Math.Ceiling(CDbl(recCount) / Me.PageSize)))
                  ' With zero records pageCount is 0 and PageIndex becomes -1, which the clamp
                  ' below turns into 0.
                  Me.PageIndex = pageCount - 1
              End If
              
              ' The clamps keep the record fetch within range: a negative index becomes the first
              ' page and the page size is at least 1.
              If Me.PageIndex < 0 Then Me.PageIndex = 0
              If Me.PageSize < 1 Then Me.PageSize = 1

              ' Get the records from the database.
              If Me.AddNewRecord > 0 Then
                  ' When new rows were requested the database is not queried. The existing rows on
                  ' screen are reused, so values the user typed into them survive the added rows.
                  Dim alist As New ArrayList()
                  For Each rc As EducationTableControlRow In Me.GetRecordControls()
                      If (Not rc.IsNewRecord) Then
                          ' GetRecord reloads the row's record and GetUIData copies the on-screen
                          ' values onto it before it is collected.
                          rc.DataSource = rc.GetRecord()
                          rc.GetUIData()
                          alist.Add(rc.DataSource)
                          ' UIData stays in step with alist, index for index, so DataBind can give
                          ' each row its preserved values back.
                          Me.UIData.Add(rc.PreservedUIData())
                      End If
                  Next
                  Me.DataSource = DirectCast(alist.ToArray(GetType(Global.JobApplicationSystem.Business.EducationRecord)), Global.JobApplicationSystem.Business.EducationRecord())
              Else
                  ' Only this page is fetched, using the clamped PageIndex and PageSize.
                  Me.DataSource = GetRecords(wc, wcWhere, sortOrder, Me.PageIndex, Me.PageSize)
              End If
              
              
              ' An empty page, for example PageIndex 5 after a filter leaves 23 records, switches
              ' to last-page mode and reloads once. The second pass has DisplayLastPage True, so
              ' it cannot recurse again and shows page index 2.
              If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Me.DisplayLastPage = False Then
                  Me.DisplayLastPage = True
                  ' This is a problem we have to call LoadData again because we cannot modify Pagesize within LoadData.
                  ' Otherwise, Pagination.PageSize.Text gets reset to blank.
                  ' Here we are displaying the last page.
                  ' The problem is that PageSize control is not read in when LoadData in invoked at preRender, 
                  ' So we read it here to get the right PageSize.
                  Me.LoadData() ' We need to get the last page
                  ' The nested LoadData has already called AddNewRecords, so returning here avoids
                  ' adding the new rows twice.
                  Return
              End If
              
              
              ' Add records to the list if needed.
              AddNewRecords()
          Catch ex As Exception
              ' The inner message is appended so the alert shown by Control_PreRender carries both
              ' texts, and the inner exception is kept as InnerException of the new one.
              Dim msg As String = ex.Message
              If (ex.InnerException IsNot Nothing) Then
                  msg = msg + " InnerException: " + ex.InnerException.Message
              End If
              Throw New Exception(msg, ex.InnerException)
          End Try
        End Sub

        
        ''' <summary>
        ''' As built here the ColumnList has no columns, so the first branch runs and the
        ''' table-level GetRecords is called with the control's PageIndex and PageSize; in LoadData
        ''' these equal the arguments.
        ''' </summary>
        Public Overridable Function GetRecords(join As BaseClasses.Data.BaseFilter, where as BaseClasses.Data.WhereClause, orderBy As BaseClasses.Data.OrderBy, pageIndex As Integer, pageSize As Integer) As Global.JobApplicationSystem.Business.EducationRecord()
              Dim alist As ArrayList = Nothing
              Dim columns As ColumnList = New ColumnList()
              
              
              If columns.Count = 0 Then
                  ' This branch reads Me.PageIndex and Me.PageSize instead of the pageIndex and
                  ' pageSize parameters.
                  Return BaseEducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
              End If

              ' Reached only if columns were added to the list; then only those columns are
              ' selected from a fresh table instance.
              Dim thetable As EducationTable = New EducationTable()
              thetable.SelectedColumns.Clear()
              thetable.SelectedColumns.AddRange(columns)
              ' When the GeoOrderBy column is joined with other fields
              ' we need to substitute these references with their corresponding ForeignKay column values
              orderBy.ExpandForeignKeyColums = False
              ' Foreign-key expansion is switched off on the passed OrderBy before the query, and
              ' that object is usually CurrentSortOrder itself.
              alist = thetable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
              
              Return DirectCast(alist.ToArray(GetType(Global.JobApplicationSystem.Business.EducationRecord)), Global.JobApplicationSystem.Business.EducationRecord())
        End Function

        ''' <summary>
        ''' Mirrors GetRecords: with the empty column list it returns the table-level count for the
        ''' same join and where clauses.
        ''' </summary>
        Public Overridable Function GetRecordCount(join As BaseClasses.Data.BaseFilter, where as BaseClasses.Data.WhereClause) As Integer
              Dim columns As ColumnList = New ColumnList()
              
              
              If columns.Count = 0 Then
                  Return BaseEducationTable.GetRecordCount(join, where)
              End If

              Dim thetable As EducationTable = New EducationTable()
              thetable.SelectedColumns.Clear()
              thetable.SelectedColumns.AddRange(columns)
              ' The count query gets no order clause.
              Return CInt(thetable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))

        End Function

        ''' <summary>
        ''' Binds the current page into a two-level repeater: each outer item is a page slot and the
        ''' inner repeater holds that page's rows. After the rows are bound it refreshes the
        ''' filters, sort list and buttons.
        ''' </summary>
        Public Overrides Sub DataBind()
          ' The DataBind method binds the user interface controls to the values
          ' from the database record for each row in the table.  To do so, it calls the 
          ' DataBind for each of the rows.
          ' The DataSource must be assigned to the array of database records before this
          ' method is called.

          ' First, call DataBind on the base class to setup any additional binding.
          If Me.PageIndex = 0 Then
            ' The base class binds only on the first page.
            MyBase.DataBind()
          End If
          ' Now, clear the controls from session, if any.
          Me.ClearControlsFromSession()
          
          ' Session copies of the filters are cleared even when there is nothing to bind.
          If Me.DataSource Is Nothing Then Return
          ' Populate DFKA_ columns with the right names for the records in DS
          Me.PreFetchForeignKeyValues()
          
          ' Set the data for the repeater and pagination controls.
          Me.BindPaginationControls()
          
          ' If this table is in a repeater, bind it to the repeater control.  Otherwise, there should be
          ' a named control in the page called "EducationTableControlRepeater" that we
          ' will use as a Repeater.

          
          Dim mainRepeater As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), System.Web.UI.WebControls.Repeater)
          ' Without the outer repeater the filter and button setup below is skipped too.
          If mainRepeater Is Nothing  then 
            Return
          End If

          ' The outer repeater is bound only on the first page, or for a page past its last item.
          ' x runs from 0 through 100, or through PageIndex when that is higher, so at least 101
          ' empty placeholder items are added, one slot per page index. Binding it again on a
          ' later page would recreate the items and replace the slots that hold earlier pages.
          If (Me.PageIndex = 0 OrElse Me.PageIndex >= mainRepeater.Items.Count) Then
               Dim records as System.Collections.Generic.List(Of Object) = New System.Collections.Generic.List(Of Object)()
               Dim x As Integer = 0
               ' Placeholder objects only count items; each outer item's content comes from the
               ' template, and records are bound into the inner repeater.
               While x <= Math.Max(100, Me.PageIndex)
                    records.Add(New Object())
                    x = x + 1
               End While
               mainRepeater.DataSource = records
               mainRepeater.DataBind()
          End If

          ' Each page index owns one item of the outer repeater, and this page's records are bound
          ' into the inner repeater inside that item.
          Dim infiRepeater As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(mainRepeater.Items(Me.PageIndex), "EducationTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
          ' DataSource here already includes any new rows that AddNewRecords put at the front.
          infiRepeater.DataSource = Me.DataSource
          infiRepeater.DataBind()
          Dim index As Integer = 0
          
          ' Inner repeater items are created in DataSource order, so the running index pairs each
          ' row control with its record.
          For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem in infiRepeater.Items
              ' Loop through all rows in the table, set its DataSource and call DataBind().
              Dim recControl As EducationTableControlRow = DirectCast(repeaterItem.FindControl("EducationTableControlRow"), EducationTableControlRow) 
              recControl.DataSource = Me.DataSource(index)
              ' UIData can be shorter than DataSource, so only rows with preserved input receive
              ' PreviousUIData.
              If (Me.UIData.Count > index) Then
                  recControl.PreviousUIData = Me.UIData(index)
              End If
              ' PreviousUIData is assigned before DataBind, so the row can bind with the user's
              ' earlier input.
              recControl.DataBind()
              ' Rows whose IDs are pending deletion stay in the tree but are hidden until SaveData
              ' deletes them.
              recControl.Visible = Not Me.InDeletedRecordIds(recControl)
              index += 1
          Next
              
          ' setup the filter and search events.
          
          Me.SetApplicationIDFilter()
          
          ' The Set... calls that follow run after every bind; most are empty hooks that a derived
          ' control can fill.
          Me.SetApplicationIDLabel1()
          
          Me.SetAttendedFromLabel1()
          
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
          ' SetFormulaControls is an empty hook run after all standard controls are set.
          Me.SetFormulaControls()
          Me.SetFiltersButton()
        End Sub
        
        ''' <summary>
        ''' Empty hook called at the end of DataBind for formula-driven controls.
        ''' </summary>
        Public Overridable Sub SetFormulaControls() 
        End Sub
          
        ''' <summary>
        ''' Loads the display values for the ApplicationID foreign key in one call for all records
        ''' on the page, before the per-row binding in DataBind uses them.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
          If IsNothing(Me.DataSource) Then Return
          
          Me.Page.PregetDfkaRecords(BaseEducationTable.ApplicationID, 
            DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord()))
           
        End Sub

        ''' <summary>
        ''' Export buttons are registered for full postbacks so their handlers can write a file into
        ''' the page Response.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
          ' Register the controls which trigger a post back.

          Me.Page.RegisterPostBackTrigger(Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"))
          Me.Page.RegisterPostBackTrigger(Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"))
          Me.Page.RegisterPostBackTrigger(Utils.MiscUtils.FindControlRecursively(Me, "WordButton"))
        End Sub

        ''' <summary>
        ''' Every overload funnels into this one. A caller's FormulaEvaluator can be reused because
        ''' its variables are cleared first, so values from an earlier call do not carry over.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then
              e = New FormulaEvaluator(Nothing)
            End If
            ' Clearing the variables before adding the new ones means a passed-in evaluator starts
            ' with exactly the supplied variables.
            e.Variables.Clear()
            If (variables IsNot Nothing) Then
              For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
              Next
            End If

            ' The record and this control are what the formula can see as its data source and
            ' calling control.
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim val As Object = e.Evaluate(formula)
            ' A formula that yields Nothing returns "" rather than Nothing, which callers such as
            ' Control_Init test against.
            If  (val Is Nothing) Then
              Return ""
            End If

            ' The explicit format is applied only when the formula has no Format( call of its own.
            ' For example "=Format(x, ...)" with a format given returns val.ToString() to avoid
            ' formatting twice.
            If  (Not String.IsNullOrEmpty(format)) Then
              ' if an explicit format string is passed
              If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)   Then
                ' the formula does not contain "Format()" function internally, so we can safely call the
                ' Format() function of BaseFormulaUtils
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
              End If
            End If
            Return val.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads fill the missing arguments: no format or variables, includeDS True
        ''' and a new evaluator, unless a caller passes its own.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Puts the filters, sort order and page back to their starting state without requesting a
        ''' reload; ResetButton_Click does much the same but also sets DataChanged.
        ''' </summary>
        Public Overridable Sub ResetControl()

            ' Clearing the selection keeps the selector's items; only their selected flags change.
            Me.ApplicationIDFilter.ClearSelection()
            
            Me.OrderSort.ClearSelection()
            
            Me.AttendedFromFromFilter.Text = ""
            
            Me.AttendedFromToFilter.Text = ""
            
            Me.SearchText.Text = ""
            
            ' Reset empties the current object before it may be replaced below.
            Me.CurrentSortOrder.Reset()
            ' If session still holds a saved Order_By, the reset sort becomes that saved order
            ' rather than the plain default.
            If (InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                
                    Me.CurrentSortOrder = New OrderBy(True, False)
                
            End If
                
            ' PageIndex is 0-based and PageNumber and TotalPages are 1-based
            Me.PageIndex = 0
            
        End Sub

      ''' <summary>
      ''' Used when the filters change and the table has to restart from its first page.
      ''' </summary>
      Public Overridable Sub ResetPageControl()
          Me.PageIndex = 0
      End Sub

        ''' <summary>
        ''' Sets the page labels and enables each navigation button from PageIndex and the cached
        ''' _TotalPages.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
          ' Setup the pagination controls.

          ' Bind the buttons for EducationTableControlPagination.
          
          
          If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
              ' CurrentPage is shown 1-based: PageIndex 2 displays "3".
              Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
          Else
              ' With no created records the page label reads "0" instead of "1".
              Me.Pagination.CurrentPage.Text = "0"
          End If
          ' Writing the size back keeps the pager in step with the value used by LoadData.
          Me.Pagination.PageSize.Text = Me.PageSize.ToString()

          ' PageIndex is 0-based and PageNumber and TotalPages are 1-based
          Me.Pagination.FirstPage.Enabled = (Me.PageIndex <> 0)
          ' _TotalPages is set only in LoadData's no-query branch or through the TotalRecords and
          ' TotalPages properties; while it is -1 Last stays enabled.
          If _TotalPages < 0 Then
              Me.Pagination.LastPage.Enabled = True
          Else
              If (_TotalPages = 0) Then
                  Me.Pagination.LastPage.Enabled = False
              Else
                  ' With 3 pages, PageIndex 2 is the last page, so Last is disabled there and
                  ' enabled on indexes 0 and 1.
                  Me.Pagination.LastPage.Enabled = (Me.PageIndex <> (Me.TotalPages - 1))
              End If
          End If
          
          ' Next follows the same three cases as Last: unknown count enabled, zero pages disabled,
          ' otherwise disabled only on the final index.
          If _TotalPages < 0 Then
              Me.Pagination.NextPage.Enabled = True
          Else
              If (_TotalPages = 0) Then
                  Me.Pagination.NextPage.Enabled = False
              Else
                  Me.Pagination.NextPage.Enabled = (Me.PageIndex <> (Me.TotalPages - 1))
              End If
          End If
          ' First and Previous depend only on PageIndex, so no count is needed for them.
          Me.Pagination.PreviousPage.Enabled = (Me.PageIndex <> 0)
      End Sub

        ''' <summary>
        ''' Deletes rows queued in DeletedRecordIds and saves the visible rows. A hidden row not in
        ''' that list is neither saved nor deleted, for example a new row hidden by a deferred
        ''' delete.
        ''' </summary>
        Public Overridable Sub SaveData()
          ' Save the data from each of the rows in the table.
          ' Before saving the records, set their value from the user-interface counterparts (textboxes, radio buttons, ....)
          For Each rc As EducationTableControlRow In Me.GetRecordControls()
              
              ' Membership is checked before visibility, so a queued row is deleted even though
              ' DataBind hid it.
              If InDeletedRecordIds(rc) Then
                  rc.Delete()
              Else

                  If rc.Visible Then
                      rc.SaveData()
                  End If
              
              End If
                      
          Next
          ' DataChanged and ResetData make PreRender reload from the database, and ResetData also
          ' makes AddNewRecords drop unsaved new rows.
          Me.DataChanged = True
          Me.ResetData = True
                  
          ' After saving, no row counts as new, so a later AddNewRecords pass will not rebuild
          ' them as blank records.
          For Each rc As EducationTableControlRow In Me.GetRecordControls()
              rc.IsNewRecord = False
          Next
              
          ' The queue is cleared only after the deletes above have run.
          Me.DeletedRecordIds = Nothing
        End Sub
      
        
        ''' <summary>
        ''' Supplies the join part of every query this control runs; the empty CompoundFilter adds
        ''' no join.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
          ' Populate the JOIN clause of the SQL WHERE clause.
          ' By default, no JOIN clause is needed.
          ' You may override this function in EducationTableControl to define a 
          ' necessary join.  See the Formatting Wizard topic in the documentation for an
          ' example using CreateCompoundJoinFilter.

          Dim joinFilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
          ' A new filter on each call, so callers can change it without affecting one another.
          Return joinFilter
        End Function

        ''' <summary>
        ''' Returns the live CurrentSortOrder object, so changes a caller makes to it, such as
        ''' GetRecords switching off foreign-key expansion, stay on the control's sort.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
          ' Create an OrderBy object that defines how the records will be sorted
          ' in the queries that populate this table.
          
          ' Return the CurrentSortOrder object which is used by the column sorting feature
          Return Me.CurrentSortOrder
        
        End Function

        ''' <summary>
        ''' ANDs together up to four conditions: selected application IDs ORed, a from-date bound, a
        ''' to-date bound, and a school-name search. With no filter set it returns an empty
        ''' WhereClause that matches everything.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
          ' This CreateWhereClause is used for loading the data.
          EducationTable.Instance.InnerFilter = Nothing
          ' The returned WhereClause keeps the default RunQuery, so LoadData's early exit never
          ' comes from this method.
          Dim wc As WhereClause = New WhereClause()

          ' Compose the WHERE clause from the user selected filter and search criteria.
          Dim hasFilters As Boolean = False

          ' Selected IDs are ORed in their own clause and the group is ANDed in, so selecting 4
          ' and 9 matches either.
          If MiscUtils.IsValueSelected(Me.ApplicationIDFilter) Then
              hasFilters = True

              ' Counted first so the placeholder check below knows whether another value is also
              ' selected.
              Dim itemListCount As Integer = 0
              For Each item As ListItem In Me.ApplicationIDFilter.Items
                  If item.Selected Then
                      itemListCount += 1
                  End If
              Next

              ' A new clause for the ID group keeps the ORs from mixing with the AND conditions on
              ' wc.
              Dim filter As WhereClause = New WhereClause()
              For Each item As ListItem In Me.ApplicationIDFilter.Items
                  If item.Selected Then
                      ' A placeholder is dropped when other items are also selected: "--ANY--"
                      ' plus 7 filters on 7 alone. A lone placeholder stays selected and is passed
                      ' on as a value.
                      If item.Value = "--ANY--" OrElse item.Value = "--PLEASE_SELECT--" Then
                          If itemListCount > 1 Then
                              item.Selected = False
                          End If
                      End If
                  End If
                  If item.Selected Then
                      ' Items deselected by the check above are skipped here, because the Selected
                      ' flag is read again after it.
                      filter.iOR(BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, item.Value, False, False)
                  End If
              Next
              ' With nothing selected this ANDs an empty clause.
              wc.iAND(filter)
          End If

          ' Both date bounds test AttendedFrom, so the range limits the start date of attendance.
          If MiscUtils.IsValueSelected(Me.AttendedFromFromFilter) Then
              hasFilters = True
              Dim fromValue As String = MiscUtils.GetSelectedValue(Me.AttendedFromFromFilter, "")
              ' The text is parsed through DateParser.ParseDate with the "O" argument; a value it
              ' cannot read makes the query fail, and PreRender shows the message.
              Dim fromDate As DateTime = DateParser.ParseDate(fromValue, "O")
              ' The from-date becomes its short-date text plus 00:00:00, so records on that day
              ' are included from its first second.
              fromValue = fromDate.ToShortDateString() & " 00:00:00"
              ' Greater-than-or-equal on the day's start keeps the lower bound inclusive.
              wc.iAND(BaseEducationTable.AttendedFrom, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, fromValue, False, False)
          End If

          If MiscUtils.IsValueSelected(Me.AttendedFromToFilter) Then
              hasFilters = True
              Dim toValue As String = MiscUtils.GetSelectedValue(Me.AttendedFromToFilter, "")
              Dim toDate As DateTime = DateParser.ParseDate(toValue, "O")
              ' The to-date gets 23:59:59 so records at any time on that day are still included.
              toValue = toDate.ToShortDateString() & " 23:59:59"
              ' Less-than-or-equal on the last second makes the upper bound inclusive for the
              ' whole day.
              wc.iAND(BaseEducationTable.AttendedFrom, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, toValue, False, False)
          End If

          ' Removes hint text and suggestion ellipses from the box itself before searching, so the
          ' box shows the cleaned text afterwards.
          If MiscUtils.IsValueSelected(Me.SearchText) Then
              ' The hint text itself, or text that begins with it, is never searched for; the box
              ' is emptied instead.
              If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                  Me.SearchText.Text = ""
              ElseIf Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                  ' Text starting with the hint, such as hint text followed by typed characters,
                  ' is emptied as well.
                  Me.SearchText.Text = ""
              Else
                  ' Strip "..." from the beginning and the end of the search text.
                  If Me.SearchText.Text.StartsWith("...") Then
                      ' A leading "..." comes from a suggestion that was cut at its start; the
                      ' three characters are removed.
                      Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                  End If
                  If Me.SearchText.Text.EndsWith("...") Then
                      ' A trailing "..." marks a suggestion cut at its end, so those three
                      ' characters go first.
                      Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                      ' Remove the last word as it may not be complete.
                      Dim index As Integer = Me.SearchText.Text.Length - 1
                      ' Walks back from the end to the last whitespace. For "Univ of Cal" it stops
                      ' at the space before "Cal", and the text becomes "Univ of".
                      While index > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text(index))
                          index -= 1
                      End While
                      ' When no whitespace is found after the first character, as in "Harvard",
                      ' the text is kept whole.
                      If index > 0 Then
                          Me.SearchText.Text = Me.SearchText.Text.Substring(0, index)
                      End If
                  End If
              End If

              ' Takes the control value, with the session copy as the fallback.
              Dim formatedSearchText As String = MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))

              ' After the ellipsis is processed, check again whether there is anything to search for.
              If MiscUtils.IsValueSelected(Me.SearchText) Then
                  Dim search As WhereClause = New WhereClause()
                  Dim cols As New ColumnList()
                  ' SchoolName is the only column searched.
                  cols.Add(BaseEducationTable.SchoolName, True)
                  For Each col As BaseColumn In cols
                      ' Contains makes this a substring match, so "cal" finds "Univ of
                      ' California".
                      search.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)
                  Next
                  ' The search group is ANDed with the ID and date filters above.
                  wc.iAND(search)
              End If
          End If

          ' The caller gets the combined clause; its filters are ANDed groups, with ORs only
          ' inside the ID and search groups.
          Return wc
        End Function

        ''' <summary>
        ''' Builds the same kind of filter for suggestion requests, but reads the ID and date
        ''' filters from HTTP session, where SaveControlsToSession_Ajax stored them under the _Ajax
        ''' names, because these requests have no bound filter controls.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
          ' This CreateWhereClause is used for loading the list of suggestions for the type-ahead search.
          EducationTable.Instance.InnerFilter = Nothing
          Dim wc As WhereClause = New WhereClause()

          Dim hasFilters As Boolean = False

          ' The page path was stored in session by SaveControlsToSession_Ajax and becomes part of
          ' each lookup key below.
          Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

          ' The key joins the session ID, the page path and the filter name.
          Dim ApplicationIDFilterSelectedValue As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "ApplicationIDFilter_Ajax"))
          If MiscUtils.IsValueSelected(ApplicationIDFilterSelectedValue) Then
              hasFilters = True
              If Not IsNothing(ApplicationIDFilterSelectedValue) Then
                  ' The stored list has a leading comma, so ",4,9" yields "", "4" and "9"; the
                  ' first empty entry is skipped below.
                  Dim ApplicationIDFilterItemList() As String = ApplicationIDFilterSelectedValue.Split(","c)
                  Dim index As Integer = 0
                  Dim filter As WhereClause = New WhereClause()
                  For Each item As String In ApplicationIDFilterItemList
                      ' Like Control_Init, only empty entries before the first added value are
                      ' skipped, since the index moves only after an add.
                      If index = 0 AndAlso item.ToString().Equals("") Then
                          Continue For
                      End If
                      ' Each ID is ORed into one group, which is then ANDed into wc.
                      filter.iOR(BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
                      index += 1
                  Next
                  wc.iAND(filter)
              End If
          End If

          ' From-date handling matches the other overload: parse, start of day, inclusive lower
          ' bound on AttendedFrom.
          Dim AttendedFromFromFilterSelectedValue As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "AttendedFromFromFilter_Ajax"))
          If MiscUtils.IsValueSelected(AttendedFromFromFilterSelectedValue) Then
              hasFilters = True
              ' A stored value that ParseDate cannot read raises an exception here, with no
              ' fallback.
              Dim fromDate As DateTime = DateParser.ParseDate(AttendedFromFromFilterSelectedValue, "O")
              ' The from bound starts at 00:00:00 of the chosen day.
              AttendedFromFromFilterSelectedValue = fromDate.ToShortDateString() & " 00:00:00"
              wc.iAND(BaseEducationTable.AttendedFrom, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, AttendedFromFromFilterSelectedValue, False, False)
          End If

          ' The to-date gets 23:59:59 for an inclusive upper bound on the same column.
          Dim AttendedFromToFilterSelectedValue As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "AttendedFromToFilter_Ajax"))
          If MiscUtils.IsValueSelected(AttendedFromToFilterSelectedValue) Then
              hasFilters = True
              Dim toDate As DateTime = DateParser.ParseDate(AttendedFromToFilterSelectedValue, "O")
              AttendedFromToFilterSelectedValue = toDate.ToShortDateString() & " 23:59:59"
              wc.iAND(BaseEducationTable.AttendedFrom, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, AttendedFromToFilterSelectedValue, False, False)
          End If

          ' Search text is applied only when the request comes from the SearchText box; other
          ' callers get just the ID and date filters.
          If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
              Dim formatedSearchText As String = searchText
              ' Strip "..." from the beginning and the end of the search text, as it is not stored in the database.
              If searchText.StartsWith("...") Then
                  ' A leading "..." is dropped so the query uses only real characters.
                  formatedSearchText = searchText.Substring(3, searchText.Length - 3)
              End If
              ' A trailing "..." also drops the last partial word, as in the other overload: "Univ
              ' of Cal..." becomes "Univ of".
              If formatedSearchText.EndsWith("...") Then
                  formatedSearchText = formatedSearchText.Substring(0, formatedSearchText.Length - 3)
                  ' Scanning stops at index 1 at the latest, so a single word with no whitespace
                  ' is kept whole.
                  Dim index As Integer = formatedSearchText.Length - 1
                  While index > 0 AndAlso Not Char.IsWhiteSpace(formatedSearchText(index))
                      index -= 1
                  End While
                  If index > 0 Then
                      formatedSearchText = formatedSearchText.Substring(0, index)
                  End If
              End If
              ' Trimming removes the space left after a dropped word.
              formatedSearchText = formatedSearchText.Trim()

              ' If nothing is left after trimming, no search condition is added.
              If MiscUtils.IsValueSelected(formatedSearchText) Then
                  Dim search As WhereClause = New WhereClause()
                  ' Word-start mode matches values that begin with the text, or contain
                  ' AutoTypeAheadWordSeparators immediately followed by it.
                  If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                      Dim cols As New ColumnList()
                      cols.Add(BaseEducationTable.SchoolName, True)
                      For Each col As BaseColumn In cols
                          ' Starts_With catches a match at the very beginning, where no separator
                          ' comes before it.
                          search.iOR(col, BaseFilter.ComparisonOperator.Starts_With, formatedSearchText, True, False)
                          ' The separator text is prepended to the search value itself, and the
                          ' combined value is searched with Contains.
                          search.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formatedSearchText, True, False)
                      Next
                  Else
                      Dim cols As New ColumnList()
                      cols.Add(BaseEducationTable.SchoolName, True)
                      For Each col As BaseColumn In cols
                          ' Any other mode matches the text anywhere in SchoolName.
                          search.iOR(col, BaseFilter.ComparisonOperator.Contains, formatedSearchText, True, False)
                      Next
                  End If
                  wc.iAND(search)
              End If
          End If

          Return wc
        End Function

        ''' <summary>
        ''' Returns up to count sorted, distinct SchoolName snippets that contain prefixText, each
        ''' cut to at most about 50 characters around the match.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
          Dim resultList As ArrayList = New ArrayList()

          Dim filterJoin As CompoundFilter = CreateCompoundJoinFilter()
          ' A count of 0 means the default of 10 suggestions.
          If count = 0 Then
              count = 10
          End If
          ' Uses word-start matching with non-alphanumeric characters as separators, so "cal" can
          ' match the start of any word.
          Dim wc As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
          ' Asks the table for at most count records with the suggestion filter.
          Dim recordList() As Global.JobApplicationSystem.Business.EducationRecord = BaseEducationTable.GetRecords(filterJoin, wc, Nothing, 0, count, count)
          Dim rec As Global.JobApplicationSystem.Business.EducationRecord = Nothing
          Dim resultItem As String = ""

          ' The list is capped at count, counting only snippets actually added.
          For Each rec In recordList
              ' Stop once the list holds the requested number of suggestions.
              If resultList.Count >= count Then
                  Exit For
              End If

              ' The formatted school name is what the user sees, so matching uses it rather than
              ' the raw stored value.
              resultItem = rec.Format(BaseEducationTable.SchoolName)
              If resultItem IsNot Nothing Then
                  Dim prText As String = prefixText
                  ' For full-text columns only the first term not excluded by FullTextExpression
                  ' is matched and highlighted.
                  If BaseEducationTable.SchoolName.IsFullTextSearchable Then
                      Dim ft As FullTextExpression = New FullTextExpression()
                      ' GetFirstNonExcludedTerm may return an empty string, and the check below
                      ' then skips the record.
                      prText = ft.GetFirstNonExcludedTerm(prText)
                  End If
                  ' Compared upper-cased in the current culture, so the match is case-insensitive.
                  If Not String.IsNullOrEmpty(prText) AndAlso resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                      ' Snippets are centred on the match; the last argument strips HTML when the
                      ' column is full-text searchable.
                      FormatSuggestions(prText, resultItem, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList, BaseEducationTable.SchoolName.IsFullTextSearchable)
                  End If
              End If
          Next

          ' Sorted with the ArrayList default comparer, so suggestions appear alphabetically, not
          ' in database order.
          resultList.Sort()
          ' An empty list gives New String(-1) {}, a zero-length array, so the caller always
          ' receives an array.
          Dim result() As String = New String(resultList.Count - 1) {}
          Array.Copy(resultList.ToArray(), result, resultList.Count)
          ' The returned array holds copies of the list entries in sorted order.
          Return result
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
          Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Cuts resultItem to a snippet of about columnLength characters that shows prefixText. The
        ''' match is first moved to a word start if needed, the snippet is cut to the single line
        ''' holding the match, and it is added to resultList only if new. Returns whether it was
        ''' added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
          ' With stripHTML both strings become plain text before any index is computed, so
          ' positions refer to the visible text.
          If stripHTML Then
              prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
              resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
          End If

          ' Formats the result item and adds it to the list of suggestions.
          Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
          ' Stays "" if no display mode matches, and the prefix check further down then returns
          ' False.
          Dim itemToAdd As String = ""
          Dim isFound As Boolean = False
          Dim isAdded As Boolean = False

          ' Find the beginning of the word that starts with the search text.
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
              ' Looks for the separator pattern directly before prefixText. For "Univ of
              ' California" and "cal" it matches " Cal" at index 7, the space.
              Dim separatorRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
              ' When no separator precedes the text, index keeps its first value, which may be a
              ' mid-word position or -1.
              If separatorRegex.IsMatch(resultItem) Then
                  ' The index now points at the separator character, not at the first letter of
                  ' the word.
                  index = separatorRegex.Match(resultItem).Index
                  isFound = True
              End If
              ' If the search text follows a blank, the word begins here already.
              If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                  ' \S* takes the run of non-blank characters before the separator, so the snippet
                  ' starts on a whole word.
                  Dim wordRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If wordRegex.IsMatch(resultItem) Then
                      index = wordRegex.Match(resultItem).Index
                      isFound = True
                  End If
              End If
          End If

          ' In word-start mode a mid-word hit with no separator is dropped: "Decalogue" with "cal"
          ' has index 2, isFound False, and nothing is added.
          If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
              ' Start mode: the snippet begins at the match and runs forward.
              If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                  ' The regex \S* followed by the escaped prefix finds the word that contains the
                  ' text anywhere.
                  Dim beginRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginRegex.IsMatch(resultItem) Then
                      index = beginRegex.Match(resultItem).Index
                      isFound = True
                  End If
                  ' A short tail is taken as is; a longer one is cut on whole words within
                  ' columnLength characters forward.
                  If Len(resultItem) - index <= columnLength Then
                      If index = 0 Then
                          itemToAdd = resultItem
                      Else
                          itemToAdd = resultItem.Substring(index)
                      End If
                  Else
                      itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                  End If
              ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                  ' Half the length centres the match; for columnLength 50 this gives 25, and CInt
                  ' rounds 25.5 to 26.
                  Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                  ' Short values are shown whole with no cutting.
                  If Len(resultItem) <= columnLength Then
                      itemToAdd = resultItem
                  ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                      ' A match near the end, or closer to the end than half the width, shows the
                      ' last columnLength characters cut backward on whole words.
                      itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                  ElseIf index <= subStringBeginIndex Then
                      ' A match within the first half-width keeps the opening columnLength
                      ' characters.
                      itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                  Else
                      ' Otherwise a window starts half a width before the match. In a
                      ' 120-character name with a match at 70 the window runs from 45 to 95.
                      itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                  End If
              ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                  ' End mode: the snippet ends at the first blank after the matched text.
                  Dim blankRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  ' The search starts at the current index, or at 0 when index is -1, so it finds
                  ' the same occurrence the earlier steps chose.
                  Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                  ' endOfMatch is just past the matched text and never before index + 1.
                  If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                  ' The snippet ends at the next blank; when there is none it runs to the end of
                  ' the text.
                  If blankRegex.IsMatch(resultItem, endOfMatch) Then
                      index = blankRegex.Match(resultItem, endOfMatch).Index
                  Else
                      index = resultItem.Length
                  End If
                  If index > Len(resultItem) Then
                      index = Len(resultItem)
                  End If
                  ' When the end lies within columnLength, the snippet is simply the text from the
                  ' start up to it.
                  If index <= columnLength Then
                      itemToAdd = resultItem.Substring(0, index)
                  Else
                      itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                  End If
              End If

              ' Keep only the line that holds the search text.
              Dim prefixIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
              ' Cutting on whole words can lose the match; such a snippet is rejected and the
              ' method returns False.
              If prefixIndex < 0 Then
                  Return False
              End If

              ' Matches a CRLF or a lone LF, so both Windows and Unix line endings count.
              Dim nextLineRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
              Dim nextLineIndex As Integer = -1
              ' Only breaks after the match are considered, so the text from the match to the line
              ' end is kept.
              If nextLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                  nextLineIndex = nextLineRegex.Match(itemToAdd, prefixIndex).Index
              End If
              If nextLineIndex > -1 Then
                  itemToAdd = itemToAdd.Substring(0, nextLineIndex)
              End If

              ' RightToLeft from prefixIndex finds the last line break before the match. In "Main
              ' Campus", CRLF, "Cal State" with "cal" the break sits at 11, so the snippet becomes
              ' "Cal State".
              Dim previousLineRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
              Dim previousLineIndex As Integer = -1
              If previousLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                  previousLineIndex = previousLineRegex.Match(itemToAdd, prefixIndex).Index
              End If
              If previousLineIndex > -1 Then
                  ' The break's own length, 1 or 2 characters, is skipped so the snippet does not
                  ' start with a line ending.
                  itemToAdd = itemToAdd.Substring(previousLineIndex + previousLineRegex.Match(itemToAdd, prefixIndex).Length)
              End If

              ' Duplicates are compared by exact text, so two records with the same school name
              ' add one suggestion.
              If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                  resultList.Add(itemToAdd)
                  isAdded = True
              End If
          End If

          ' True only when a new snippet was added to resultList.
          Return isAdded
        End Function

        
        ''' <summary>
        ''' Only the trimmed-text check runs; the Try block holds no statements, so PageSize stays
        ''' as set by Control_Init, LoadViewState or Pagination_PageSizeButton_Click.
        ''' </summary>
        Protected Overridable Sub GetPageSize()
             
          ' Retrieve the page size from the pagesize control.

          If Me.Pagination.PageSize.Text.Trim() <> "" Then
            ' Any parse of the pager text would go inside this block, where errors are caught.
            Try
            Catch ex As Exception
            End Try
          End If
        End Sub
        
        ''' <summary>
        ''' Puts new rows at the front of DataSource and UIData, keeping both lists index-aligned.
        ''' Unsaved new rows on screen are rebuilt unless ResetData is set, and AddNewRecord blank
        ''' records are added ahead of them.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
          
          ' Records built here go in front of the fetched page, so new rows show at the top.
          Dim newRecordList As ArrayList = New ArrayList()
          Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()
          
          ' Loop though all the record controls, and create an empty record for
          ' each one and set its UI data.
          If Not Me.ResetData Then
              ' Without the repeater the method returns early, so AddNewRecord keeps its value and
              ' no blanks are added.
              Dim table As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), System.Web.UI.WebControls.Repeater)
              If table Is Nothing Then
                  Return 
              End If
              
              ' Only visible new rows are carried over; a new row hidden by DeleteSelectedRecords
              ' is dropped here.
              For Each recControl As EducationTableControlRow in Me.GetRecordControls()
                   ' Saved rows are skipped because LoadData has already put their records in
                   ' DataSource.
                   If recControl.Visible AndAlso recControl.IsNewRecord Then

                          ' Built from the row's text rather than fetched, because the record does
                          ' not exist in the database yet.
                          Dim rec As EducationRecord = New EducationRecord()


                          ' Empty text fields are not parsed, so those fields stay unset instead
                          ' of being read from an empty string.
                          If (recControl.ApplicationID.Text <> "") Then
                              rec.Parse(recControl.ApplicationID.Text, BaseEducationTable.ApplicationID)
                          End If
                          If (recControl.AttendedFrom.Text <> "") Then
                              rec.Parse(recControl.AttendedFrom.Text, BaseEducationTable.AttendedFrom)
                          End If
                          If (recControl.AttendedTo.Text <> "") Then
                              rec.Parse(recControl.AttendedTo.Text, BaseEducationTable.AttendedTo)
                          End If
                          If (recControl.CreditHoursCompleted.Text <> "") Then
                              rec.Parse(recControl.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)
                          End If
                          If (recControl.Graduate.Text <> "") Then
                              rec.Parse(recControl.Graduate.Text, BaseEducationTable.Graduate)
                          End If
                          If (recControl.Major.Text <> "") Then
                              rec.Parse(recControl.Major.Text, BaseEducationTable.Major)
                          End If
                          If (recControl.Minor.Text <> "") Then
                              rec.Parse(recControl.Minor.Text, BaseEducationTable.Minor)
                          End If
                          If (recControl.SchoolLocation.Text <> "") Then
                              rec.Parse(recControl.SchoolLocation.Text, BaseEducationTable.SchoolLocation)
                          End If
                          If (recControl.SchoolName.Text <> "") Then
                              rec.Parse(recControl.SchoolName.Text, BaseEducationTable.SchoolName)
                          End If
                          ' UI data is added in the same order as the records, so index n of each
                          ' list describes the same row.
                          newUIDataList.Add(recControl.PreservedUIData())
                          newRecordList.Add(rec)
                      End If
              Next
          End If
          
          ' Add any new record to the list.
          For rowIndex As Integer = 1 To Me.AddNewRecord
          
              ' Each blank goes to position 0. With one unsaved row and AddNewRecord 1 the list
              ' becomes blank, unsaved row, and both sit before the fetched records.
              newRecordList.Insert(0, New EducationRecord())
              newUIDataList.Insert(0, New Hashtable())

          Next
          ' The counter is cleared so the same rows are not added again on a later LoadData.
          Me.AddNewRecord = 0

          ' When there is nothing to add, DataSource stays the same array.
          If (newRecordList.Count > 0) Then
              ' Copies the current page into an ArrayList so the new records can be inserted at
              ' its front.
              Dim finalList As ArrayList = New ArrayList(Me.DataSource)
              finalList.InsertRange(0, newRecordList)

              Me.DataSource = DirectCast(finalList.ToArray(GetType(Global.JobApplicationSystem.Business.EducationRecord)), Global.JobApplicationSystem.Business.EducationRecord())
          End If
            
            
          If (newUIDataList.Count > 0) Then
              ' The UI data goes to the front of UIData in the same way, so DataBind's index-based
              ' pairing still lines up.
              Me.UIData.InsertRange(0, newUIDataList)
          End If

        End Sub
        
        ''' <summary>
        ''' Queues a saved row for deletion by adding "[id]" to a comma list, for example
        ''' "[5],[12]". New rows are ignored, since they have no database record to delete.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
            If (rec.IsNewRecord) Then
                Return
            End If

            ' A comma is added only when the list already has an entry, so the first ID starts the
            ' list.
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' The ID goes in brackets so InDeletedRecordIds can match whole entries.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Tests whether a row's "[id]" is in the pending-delete list; the brackets keep "[1]" from
        ''' matching inside "[12]".
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
            ' Nothing or blank means no deletes are pending.
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                return False
            End If

            ' A plain substring search on the bracketed ID.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Carried between requests through ViewState and session, so deferred deletes are
        ''' remembered until SaveData runs them.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property

            
        ''' <summary>
        ''' The label hooks are empty; DataBind calls them on every bind so a derived control can
        ''' set the text.
        ''' </summary>
        Public Overridable Sub SetApplicationIDLabel1()
               
        End Sub
               
        Public Overridable Sub SetAttendedFromLabel1()
               
        End Sub
               
        Public Overridable Sub SetSortByLabel()
               
        End Sub
               
        ''' <summary>
        ''' Rebuilds the sort list and keeps the current choice, taken from the control or from
        ''' session.
        ''' </summary>
        Public Overridable Sub SetOrderSort()
          
          ' The choice in the control comes first; session is used when nothing is selected.
          PopulateOrderSort(Utils.MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 
          500 
          )   
        End Sub
        
        ''' <summary>
        ''' Refills the application selector from the selected IDs and sets its click to open the
        ''' popup chooser instead of posting back.
        ''' </summary>
        Public Overridable Sub SetApplicationIDFilter()
          
          Dim values As ArrayList = New ArrayList()
          
          Dim sVals As String = Nothing
          ' The session list is split on commas, including the empty entry made by its leading
          ' comma, and GetSelectedValueList below then takes the control's own selection when it
          ' has one.
          If InSession(Me.ApplicationIDFilter) Then
              sVals = GetFromSession(Me.ApplicationIDFilter)
          End If

          ' With no session entry the list stays empty.
          If sVals IsNot Nothing Then
                For Each v As String In sVals.Split(","c)
                    values.Add(v)
                Next
          End If

          ' Passing 500 caps the number of items PopulateApplicationIDFilter adds.
          PopulateApplicationIDFilter(Utils.MiscUtils.GetSelectedValueList(Me.ApplicationIDFilter, values), 
          500 
          )
        

          
          ' The popup URL is expanded twice, first by this control and then by the page, so both
          ' can fill in expressions.
          Dim popupWindowUrl As String = ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "", True)
          
          ' The page-level pass may encrypt values, as bEncrypt is True.
          popupWindowUrl = Page.ModifyRedirectUrl(popupWindowUrl, "", True)
          ' Target tells the popup which selector on this page receives the chosen IDs.
          popupWindowUrl = popupWindowUrl & "?Target=" & Me.ApplicationIDFilter.ClientID
          ' Parameters are encrypted before they go on the URL; Formula sets the display text the
          ' popup builds from the Applications fields.
          popupWindowUrl = popupWindowUrl & "&Formula=" & Page.Encrypt("= LastName + "", "" + FirstName", True)
          popupWindowUrl = popupWindowUrl & "&IndexField=" & Page.Encrypt("ID", True)
          popupWindowUrl = popupWindowUrl & "&EmptyValue=" & Page.Encrypt("--ANY--", True)
          popupWindowUrl = popupWindowUrl & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True)
          popupWindowUrl = popupWindowUrl & "&RedirectStyle=" & Page.Encrypt("Popup", True)
          ' The click opens the popup and returns false to cancel the default action. AutoPostBack
          ' is passed as a lowercase JavaScript boolean so the script can post back after a
          ' choice.
          Me.ApplicationIDFilter.Attributes("onClick") = "initializePopupPage(this, '" & popupWindowUrl & "', " + Convert.ToString(Me.ApplicationIDFilter.AutoPostBack).ToLower()+ ", event); return false;"
        
        End Sub
        
        Public Overridable Sub SetSearchText()
          ' This is the method that sets the display text for an empty search.
          ' The Search Textbox should initially show "Search for".  See the formatting wizard
          ' topic in the documentation for a description of the initial search settings.
          ' Set the empty and hint text for the SearchText.
          
              Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "') {this.value='';this.className='Search_Input';}")
              ' Blur restores the hint text and hint style when the box is left empty, pairing
              ' with the focus handler that clears it.
              Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "';this.className='Search_InputHint';}")
        
        End Sub

        ''' <summary>
        ''' Fills the sort list with one Asc and one Desc entry per column. Each value is
        ''' "ColumnName Asc" or "ColumnName Desc", which OrderSort_SelectedIndexChanged splits on
        ''' the space. maxItems is not read here.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
          ' Setup the OrderSort.
          ' Populate the control with table's column names.

          Dim item As ListItem

          ' The list is rebuilt from scratch each time, replacing the single item Control_Init may
          ' have added.
          Me.OrderSort.Items.Clear()
          
          ' add the default item
                  
          item= New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--")
          ' The first entry is the placeholder, with value "--PLEASE_SELECT--".
          Me.OrderSort.Items.Add(item)
      
          item= New ListItem(Me.Page.ExpandResourceValue("Application {Txt:Ascending}"), "ApplicationID Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Application {Txt:Descending}"), "ApplicationID Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Ascending}"), "AttendedFrom Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Descending}"), "AttendedFrom Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Ascending}"), "AttendedTo Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Descending}"), "AttendedTo Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Ascending}"), "CreditHoursCompleted Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Descending}"), "CreditHoursCompleted Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Ascending}"), "Graduate Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Descending}"), "Graduate Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Ascending}"), "Major Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Descending}"), "Major Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Ascending}"), "Minor Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Descending}"), "Minor Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Ascending}"), "SchoolLocation Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Descending}"), "SchoolLocation Desc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Ascending}"), "SchoolName Asc")
          Me.OrderSort.Items.Add(item)

          item= New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Descending}"), "SchoolName Desc")
          Me.OrderSort.Items.Add(item)

          ' Set the selected value.
          Try
              ' A value not in the list raises an exception, which is swallowed so binding
              ' continues.
              BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
          Catch __exception as Exception
          End Try
          
          ' Remove invalid values.
          If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
              ' A selected value missing from the rebuilt list is cleared.
              Me.OrderSort.SelectedValue = Nothing
          End If
        End Sub

        ''' <summary>
        ''' Rebuilds the selector from only the currently selected application IDs, fetched in pages
        ''' of maxItems and labelled with their display text. Duplicate labels get an ID suffix, and
        ''' when no IDs are selected the selector shows a single "All" item.
        ''' </summary>
        Protected Overridable Sub PopulateApplicationIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
          ' Setup the ApplicationIDFilter control.
          ' Set its Text property to the value from the database.
          
          Dim where As BaseClasses.Data.WhereClause = CreateWhereClause_ApplicationIDFilter()
          ' The items are cleared before the query, so the selection must already be in session or
          ' in the caller's list.
          Me.ApplicationIDFilter.Items.Clear()

          ' The sort order for the Applications query is built with OrderBy(False, False).
          Dim sortOrder As BaseClasses.Data.OrderBy = New OrderBy(False, False)
          
          Dim keyValues As IDictionary(Of String, Object) = new Dictionary(Of String, Object)()
           
          Dim others As String = Page.GetResourceValue("Txt:Other", "JobApplicationSystem")

          Dim foreignRecords() As Global.JobApplicationSystem.Business.ApplicationsRecord = Nothing
          
          ' When CreateWhereClause_ApplicationIDFilter found no selected IDs, RunQuery is False
          ' and nothing is fetched.
          If where.RunQuery = True Then
            Dim numValues As Integer = 0
            
            Dim pageNum As Integer = 0
            Dim itemValue As String = Nothing
            Dim itemText As String = Nothing
            Dim rec As Global.JobApplicationSystem.Business.ApplicationsRecord

            Dim evaluator As FormulaEvaluator = new FormulaEvaluator(Nothing)
            Dim listOfItems As ArrayList = New ArrayList()
            ' Fetches page after page until a page comes back short or maxItems values are held.
            Do
              ' Records come from the Applications table through the where clause of selected IDs.
              foreignRecords = Global.JobApplicationSystem.Business.BaseApplicationsTable.GetRecords(where, sortOrder, pageNum, maxItems)
              For Each rec in foreignRecords
                  itemValue = Nothing
                  itemText = Nothing
                  ' Records without an ID are skipped, since they have no item value.
                  If (rec.ID0Specified) Then
                  
                      itemValue = rec.ID0.ToString()
                  
                      ' Items are deduplicated by value, and no more than maxItems are added.
                      If numValues < maxItems AndAlso ApplicationIDFilter.Items.FindByValue(itemValue) Is Nothing Then
                          ' When the foreign key is expandable and set to display-as, the label
                          ' comes from GetDFKA; otherwise, or when that is empty, the formatted ID
                          ' is used.
                          Dim isExpandableFK As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
                          If isExpandableFK AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
                            itemText = BaseEducationTable.GetDFKA(rec, BaseEducationTable.ApplicationID)
                          End If
                          ' Or is not short-circuit here, but both parts are plain reads, so only
                          ' the result matters.
                          If Not isExpandableFK Or String.IsNullOrEmpty(itemText) Then
                              itemText = rec.Format(Global.JobApplicationSystem.Business.BaseApplicationsTable.ID0)
                          End If
                          ' If the label is still blank, the raw ID is shown.
                          If itemText Is Nothing OrElse itemText.Trim() = "" Then
                              itemText = itemValue
                          End If

                          If IsNothing(itemText) Then
                              itemText = ""
                          End If
                          
                          itemText = itemText.Trim()
                          
                          ' Labels over 50 characters become the first 50 plus "...", matching the
                          ' 50-character field limit set below.
                          If itemText.Length > 50 Then
                              itemText= itemText.Substring(0, 50) + "..."
                          End If

                          ' A label already in use marks a duplicate. With two items labelled "X"
                          ' for IDs 4 and 9, both become "X (ID 4)" and "X (ID 9)".
                          Dim li As ListItem = ApplicationIDFilter.Items.FindByText(itemText)
                          If (Not IsNothing(li)) Then
                              listOfItems.Add(itemText)
                              If Not String.IsNullOrEmpty(li.Value) Then
                                  ' The earlier item is renamed; the ID part is cut to 38
                                  ' characters.
                                  li.Text = itemText + " (ID " + li.Value.Substring(0, Math.Min(li.Value.Length, 38)) + ")"
                              End If
                          End If

                          ' The new item keeps the plain label and gets the ID suffix below when
                          ' that label was seen before.
                          Dim newLI As ListItem = New ListItem(itemText, itemValue)
                          ApplicationIDFilter.Items.Add(newLI)
                          If (listOfItems.Contains(itemText)) Then
                              If Not String.IsNullOrEmpty(itemValue) Then
                                  ' Once a label is in listOfItems, every later item with it gets
                                  ' the suffix, even after the first item was renamed.
                                  newLI.Text = itemText + " (ID " + itemValue.Substring(0, Math.Min(itemValue.Length, 38)) + ")"
                              End If
                          End If

                          ' Only items actually added count toward maxItems.
                          numValues += 1
                      End If    
                  
                  End If
              Next
              ' The loop stops on a page shorter than maxItems, or once maxItems values are held:
              ' with 500 per page, 500 items from the first page end it.
              pageNum += 1
            Loop While (foreignRecords.Length = maxItems AndAlso numValues < maxItems)
          End If
          
          Try
          Catch __exception as Exception
          End Try
          ' Caps the selector's text at 50 characters, matching the label truncation above.
          Me.ApplicationIDFilter.SetFieldMaxLength(50)

          
          ' Add an ANY item if nothing is selected.
          If Me.ApplicationIDFilter.Items.Count = 0 Then
              ' An empty selector gets a single "All" item with value "--ANY--", which
              ' CreateWhereClause drops whenever another value is also selected.
              Me.ApplicationIDFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
          End If
                  
          ' Every item is selected because the list holds only the chosen IDs, or the single "All"
          ' item.
          For Each li As ListItem In Me.ApplicationIDFilter.Items
              li.Selected = True
          Next
        
        End Sub

        ''' <summary>
        ''' Builds the query for the selector's own items: the chosen IDs ORed on the Applications
        ''' ID column. With none chosen, RunQuery is False so no query is sent.
        ''' </summary>
        Public Overridable Function CreateWhereClause_ApplicationIDFilter() As BaseClasses.Data.WhereClause

          Dim hasValue As Boolean = False
          Dim values As ArrayList = New ArrayList()
          
          Dim sVals As String = Nothing
          If InSession(Me.ApplicationIDFilter) Then
              sVals = GetFromSession(Me.ApplicationIDFilter)
          End If

          If sVals IsNot Nothing Then
                For Each v As String In sVals.Split(","c)
                    values.Add(v)
                Next
          End If

          ' GetSelectedValueList combines the control's selection with the session list, as in
          ' SetApplicationIDFilter.
          values = Utils.MiscUtils.GetSelectedValueList(Me.ApplicationIDFilter, values)
              
          
          Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()

          ' A list that is Nothing or empty both mean no query at all.
          If (values Is Nothing OrElse values.Count = 0) Then
              ' Setting RunQuery to false makes the query categorically return no results without it even being sent to the database
              ' This is a small optimization, since we know we won't get any results
              wc.RunQuery = False
          Else
              ' Each value is ORed, so the result matches any chosen ID.
              For Each val As String In values
                  wc.iOR(BaseApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, val)
              Next
          End If
          
          Return wc

        End Function


        ''' <summary>
        ''' Reloads and rebinds only when the page was refreshed, data changed or a reset was
        ''' requested, and never after a handler set ErrorOnPage. This keeps the user's input on
        ''' screen after a failed action.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
          ' PreRender event is raised just before page is being displayed.
          ' The LoadData() is called on this event to prepare the data to be displayed.

          Try
              ' LoadData and DataBind share one transaction, which EndTransaction closes in
              ' Finally even after an error.
              DbUtils.StartTransaction
              Me.RegisterPostback()
              ' ErrorOnPage is checked first, so a failed button handler stops the reload.
              If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                  Me.LoadData()
                  Me.DataBind()
              End If
          Catch ex As Exception
              ' Errors from loading or binding are shown as a script alert instead of failing the
              ' page.
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              ' Runs on every path, so a transaction opened above is always ended.
              DbUtils.EndTransaction
          End Try

        End Sub

        ''' <summary>
        ''' Saves filters, sort, page index, page size and pending deletes into session, in the
        ''' formats Control_Init and the other readers expect.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
          ' Save filter controls to values to session.

          MyBase.SaveControlsToSession()
          
          ' The sort drop-down is saved by its value, such as "Major Desc".
          Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
          
          Dim values As ArrayList = Nothing
          ' Passing Nothing means only the control's current selection is collected.
          values = Utils.MiscUtils.GetSelectedValueList(Me.ApplicationIDFilter, values)
          Dim ApplicationIDFilterValues As String = ""
          If values IsNot Nothing Then
              For Each val As String In values
                  ' Each value is written with a leading comma, so IDs 4 and 9 become ",4,9";
                  ' readers skip the first empty entry.
                  ApplicationIDFilterValues += "," & val
              Next
          End If
          
          ' An empty string is saved when nothing is selected.
          Me.SaveToSession(Me.ApplicationIDFilter, ApplicationIDFilterValues)
          
          Me.SaveToSession(Me.AttendedFromFromFilter, Me.AttendedFromFromFilter.Text)
          
          Me.SaveToSession(Me.AttendedFromToFilter, Me.AttendedFromToFilter.Text)
          
          Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
          
          ' Save table control properties to the session.
          If Not Me.CurrentSortOrder Is Nothing Then  
              ' The sort is saved as XML, which OrderBy.FromXmlString reads back in Control_Init
              ' and on reset; nothing is saved when it is Nothing.
              Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          End If
              
          ' PageIndex and PageSize are saved as text, and Control_Init reads the size back with
          ' CInt.
          Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
          Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
          
          ' Pending deletes are saved too, so they survive a popup round trip.
          Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub
        
        ''' <summary>
        ''' Runs on every Load. It saves the filters under _Ajax names plus the page path, which the
        ''' suggestion version of CreateWhereClause reads back.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
          ' Save filter controls to values to session.

          Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
          
          Dim values As ArrayList = Nothing
          ' The same leading-comma list format as SaveControlsToSession.
          values = Utils.MiscUtils.GetSelectedValueList(Me.ApplicationIDFilter, values)
          Dim ApplicationIDFilterValues As String = ""
          If values IsNot Nothing Then
              For Each val As String In values
                  ApplicationIDFilterValues += "," & val
              Next
          End If
          ' The _Ajax names keep these entries apart from the per-control entries that
          ' ClearControlsFromSession removes.
          Me.SaveToSession("ApplicationIDFilter_Ajax", ApplicationIDFilterValues)
          
          Me.SaveToSession("AttendedFromFromFilter_Ajax", Me.AttendedFromFromFilter.Text)
          
          Me.SaveToSession("AttendedFromToFilter_Ajax", Me.AttendedFromToFilter.Text)
          
          Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
          
          ' The page path stored here is part of the session keys the suggestion query builds.
          System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' DataBind calls this on every bind, so the session copies of the filters and table
        ''' settings live only until they are written again.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
          MyBase.ClearControlsFromSession()

          ' Clear filter controls values from the session.
          
          Me.RemoveFromSession(Me.OrderSort)
          
          ' The _Ajax entries are not removed, so type-ahead keeps the most recent filters.
          Me.RemoveFromSession(Me.ApplicationIDFilter)
          
          Me.RemoveFromSession(Me.AttendedFromFromFilter)
          
          Me.RemoveFromSession(Me.AttendedFromToFilter)
          
          Me.RemoveFromSession(Me.SearchText)
          
          
          ' Remove table control properties from the session.

          Me.RemoveFromSession(Me, "Order_By")
          ' Page index and size are removed with the rest; ViewState still holds them for the next
          ' postback.
          Me.RemoveFromSession(Me, "Page_Index")
          Me.RemoveFromSession(Me, "Page_Size")
          
          Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Restores sort, page index, page size and pending deletes after postback. The page index
        ''' is handled according to the pager mode shown in its _Summary text box.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
          MyBase.LoadViewState(savedState)

          ' The sort was saved as XML by SaveViewState under this key.
          Dim orderByXml As String = CType(ViewState("EducationTableControl_OrderBy"), String)

          ' A missing or blank value falls back to the same default OrderBy as Control_Init.
          If orderByXml IsNot Nothing AndAlso orderByXml.Trim <> "" Then
              Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByXml)
          Else
              
                  Me.CurrentSortOrder = new OrderBy(True, False)
          End If
          
          ' needed for the planned Infinite Pagination
          Dim paginationControl As Control = FindControl("Pagination")
          ' Stays Nothing unless the pager has a _Summary child.
          Dim summaryControl As Control = Nothing 
          Dim sourceTextBox As String = ""
          ' Needed to differentiate between infinite pagination and default pagination while viewing the page
          If (paginationControl IsNot Nothing) Then
              ' The pager mode comes from the _Summary text box's text.
              summaryControl = paginationControl.FindControl("_Summary") 
              If (summaryControl isnot nothing) Then
                ' Both texts are compared exactly, so case or spacing differences count as default
                ' paging.
                If DirectCast(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")
                    sourceTextBox = "Infinite Pagination"
                End If
                If DirectCast(summaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")
                    sourceTextBox = "Infinite Pagination Mobile"
                End If
              End If
          End If				  
          ' In "Infinite Pagination" mode the saved page index is not restored, so PageIndex keeps
          ' the value set earlier in the request.
          If Not sourceTextBox.Equals("Infinite Pagination") Then
              ' The mobile reset applies only when the query string lacks "InfiIframe"; inside
              ' that frame the saved index is kept.
              If Not Me.Page.ClientQueryString.Contains("InfiIframe") Then
                  If sourceTextBox.Equals("Infinite Pagination Mobile") Then
                    ' Mobile infinite paging outside the frame starts again at the first page.
                    ViewState("Page_Index") = 0
                  End If
              End if  
              ' SaveViewState stores an Integer, and CType turns it into text for the CInt below.
              Dim pageIndexValue As String = CType(ViewState("Page_Index"), String)
              If pageIndexValue IsNot Nothing Then
                  Me.PageIndex = CInt(pageIndexValue)
              End If
          End If
              
          ' Page size is restored in every mode, including infinite paging.
          Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)

          If pageSizeValue IsNot Nothing Then
              Me.PageSize = CInt(pageSizeValue)
          End If
          
          ' Pending deletes come back from ViewState, so hidden rows stay hidden until SaveData.
          Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
          
        End Sub

        ''' <summary>
        ''' Writes the values before calling the base method, so they are part of the state it
        ''' returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
          
              ' The sort is saved as XML only when one exists; LoadViewState then uses the
              ' default.
              If Me.CurrentSortOrder IsNot Nothing Then
                  ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
              End If
          
          ' Saved as Integer; LoadViewState reads it back as text.
          ViewState("Page_Index") = Me.PageIndex
          ViewState("Page_Size") = Me.PageSize
          
          ViewState("DeletedRecordIds") = Me.DeletedRecordIds
          
          ' The base method serializes the ViewState bag filled above.
          Return MyBase.SaveViewState()
        End Function

        
        Public Overridable Sub SetExcelButton()
          
        End Sub
        
        ''' <summary>
        ''' Opens the import page in a centred popup instead of posting back. A 900-pixel-high
        ''' screen gives top (900 − 500) / 2 = 200.
        ''' </summary>
        Public Overridable Sub SetImportButton()

          ' PostBackUrl is only read back as the popup address; the click handler's return false
          ' cancels the postback.
          Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Education"
          ' The URL is encrypted with EncryptUrlParameter before it is placed in the script.
          Me.ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
          
        End Sub
        
        ''' <summary>
        ''' Sets the New button to open the add page in a popup tied to the postback tracker. An
        ''' exception, such as a missing tracker control, is swallowed, and the onClick attribute is
        ''' then not set.
        ''' </summary>
        Public Overridable Sub SetNewButton()
          Try
          
          ' Tab and Save-and-New are turned off on the add page through its query string.
          Dim url as String = "../Education/Add-Education.aspx?TabVisible=False&SaveAndNewVisible=False"
          url = ModifyRedirectUrl(url, "", True)
          
          url = Page.ModifyRedirectUrl(url, "", True)
          url = url & "&RedirectStyle=" & Page.Encrypt("Popup", True)
          ' Target carries the tracker's client ID, encrypted, to the popup page.
          url = url & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID, True)
          Dim jsCode As String = ""
          ' The tracker element is passed to initializePopupPage2 with the popup URL.
          jsCode = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID  & "'), '" & url & "', true, event);"
          ' Returning false stops the image button from posting back, so the popup replaces the
          ' server click.
          Me.NewButton.Attributes("onClick") = jsCode + "return false;"
          Catch ex As Exception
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
        
        ''' <summary>
        ''' Shows a checkmark on the filters button while an application filter is selected, and the
        ''' expand arrow otherwise. The date and search filters do not affect it.
        ''' </summary>
        Public Overridable Sub SetFiltersButton()
          
          ' The button is looked up again by ID instead of through the FiltersButton property.
          Dim theButton As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
          
          theButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
          
          ' Only the application selector is checked here.
          If Utils.MiscUtils.IsValueSelected(Me.ApplicationIDFilter) Then
              
              theButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
              
          End If
                    
        End Sub

        ''' <summary>
        ''' Pager handlers only change state and set DataChanged; the reload itself happens in
        ''' Control_PreRender.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
              ' Page 0 is always valid, so no count is needed.
              Me.PageIndex = 0
              Me.DataChanged = True

          Catch ex As Exception
              Me.Page.ErrorOnPage = True

              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
                
        End Sub

        ''' <summary>
        ''' No count is taken here; LoadData works out the last index from DisplayLastPage.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
                  ' DisplayLastPage makes LoadData count records and move to the final page.
                  Me.DisplayLastPage = True
                  Me.DataChanged = True

          Catch ex As Exception
              Me.Page.ErrorOnPage = True

              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
                
        End Sub

        ''' <summary>
        ''' There is no upper bound check here; if the next page is empty, LoadData falls back to
        ''' the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
              ' The index is 0-based, so the page label shows one more.
              Me.PageIndex = Me.PageIndex + 1
              Me.DataChanged = True

          Catch ex As Exception
              Me.Page.ErrorOnPage = True

              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
                
        End Sub

        ''' <summary>
        ''' Applies the size and page typed into the pager. The page text is 1-based, so "3" gives
        ''' PageIndex 2, and non-numeric text raises an error that becomes an alert.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
          Try
              Me.DataChanged = True
              ' The new size comes from the pager's GetCurrentPageSize.
              Me.PageSize = Me.Pagination.GetCurrentPageSize()                    
              ' Integer.Parse throws on empty or non-numeric text, and the Catch below turns that
              ' into ErrorOnPage and an alert.
              Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
              
          Catch ex As Exception
              Me.Page.ErrorOnPage = True

              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
                
        End Sub

        ''' <summary>
        ''' Moves back only from index 1 or higher; on the first page nothing changes and no reload
        ''' is flagged.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          Try
              ' With PageIndex already 0, DataChanged stays unset, so PreRender does not reload.
              If Me.PageIndex > 0 Then
                  Me.PageIndex = Me.PageIndex - 1
                  Me.DataChanged = True
              End If
          Catch ex As Exception
              Me.Page.ErrorOnPage = True

              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
                
        End Sub
        
        
        ''' <summary>
        ''' Exports every record matching the current filters and sort. Over 10000 records it
        ''' streams CSV page by page; otherwise it builds an Excel book with typed columns. Both are
        ''' written to the Response.
        ''' </summary>
        Public Overridable Sub ExcelButton_Click(sender As Object, args As ImageClickEventArgs)
          Dim i As Integer
          Try
              DbUtils.StartTransaction
              Dim wc As WhereClause = CreateWhereClause()
              Dim sortOrder As OrderBy = Nothing
              
              sortOrder = Me.CreateOrderBy()
                
                
              Dim val As Object = ""
              Dim totalCount As Integer = 0

              Dim exportComplete As Boolean = False

              Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
              ' Setting TotalRecords also sets TotalPages through the property setter.
              Me.TotalRecords = BaseEducationTable.GetRecordCount(joinFilter, wc)
              ' Above 10000 records the streaming CSV path is used.
              If Me.TotalRecords > 10000 Then
                  ' The trailing Nothing entry is passed along and skipped by the null check when
                  ' rows are written.
                  Dim columns() AS BaseClasses.Data.BaseColumn = new BaseClasses.Data.BaseColumn() {BaseEducationTable.ApplicationID, 
                      BaseEducationTable.SchoolName, 
                      BaseEducationTable.SchoolLocation, 
                      BaseEducationTable.AttendedFrom, 
                      BaseEducationTable.AttendedTo, 
                      BaseEducationTable.CreditHoursCompleted, 
                      BaseEducationTable.Graduate, 
                      BaseEducationTable.Major, 
                      BaseEducationTable.Minor, 
                      Nothing}

                  ' StartExport writes to the Response; FinishExport completes the file after the
                  ' loop.
                  Dim excelExporter As New ExportDataToCSV(EducationTable.Instance, wc, sortOrder, columns) 
                  excelExporter.StartExport(Me.Page.Response, True)

                  ' DataForExport gets the same where, sort and join as the table view.
                  Dim data As DataForExport = New DataForExport(EducationTable.Instance, wc, sortOrder, columns, joinFilter)

                  While exportComplete = False
                    ' Rows are read in chunks of the exporter's pageSize; Nothing ends the loop.
                    Dim rows As ArrayList = data.GetRows(excelExporter.pageSize)
                    If rows Is Nothing Then
                        Exit While
                    End If
                    ' Holds the size of the latest chunk, which is compared with pageSize to
                    ' detect the last one.
                    totalCount = rows.Count

                  
                    For Each row As BaseClasses.Data.BaseRecord In rows
                      For Each column AS BaseClasses.Data.BaseColumn In data.ColumnList
                          ' Skips the Nothing entry at the end of the column array.
                          If column is Nothing Then
                              Continue For
                          End If
                          ' Columns that DataForExport excludes are left out of every row.
                          If (Not data.IncludeInExport(column)) Then
                              Continue For
                          End If

                          val = row.GetValue(column).ToString()
                          excelExporter.WriteColumnData( val, data.IsString(column) )
                      
                      Next
                      ' Ends the CSV line after all included columns of one record.
                      excelExporter.WriteNewRow()

                    Next
                  ' If returned number of records are less than specified -
                  ' assume that all data is exported.
                    If totalCount < excelExporter.pageSize Then
                        exportComplete = True
                    End If
                    End While                   

                  ' Completes the CSV output in the Response once the loop ends.
                  excelExporter.FinishExport(Me.Page.Response)

              Else

                  ' The smaller export builds an Excel workbook in memory.
                  Dim excelData As New ExportDataToExcel(EducationTable.Instance, wc, sortOrder)
                  ' Nothing can be written without a Response, so the method returns before
                  ' building the book.
                  If (Me.Page.Response Is Nothing) Then
                      Return
                  End If
                
                  excelData.CreateExcelBook()

                  Dim cellWidth As Integer = 0
                  Dim j As Integer = 0
                  Dim toExport As DataForExport 
            
                  ' Passing Nothing for columns and adding ExcelColumn entries below lets each
                  ' column carry its Excel display format.
                  toExport = New DataForExport(EducationTable.Instance, wc, sortOrder, Nothing, joinFilter)
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.ApplicationID, "Default"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.SchoolName, "Default"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.SchoolLocation, "Default"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.AttendedFrom, "Short Date"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.AttendedTo, "Short Date"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.CreditHoursCompleted, "Standard"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.Graduate, "Default"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.Major, "Default"))
                  toExport.ColumnList.Add(New ExcelColumn(BaseEducationTable.Minor, "Default"))
                  ' j counts only included columns, so header positions stay consecutive when a
                  ' column is skipped.
                  For Each column As ExcelColumn In toExport.ColumnList
                      cellWidth = excelData.GetExcelCellWidth(column)
                      ' The same inclusion test is repeated for each row, so cells line up with
                      ' their headers.
                      If toExport.IncludeInExport(column) Then
                          excelData.AddColumnToExcelBook(j, column.ToString(), excelData.GetExcelDataType(column), cellWidth, excelData.GetDisplayFormat(column))
                          j += 1
                      End If
                  Next
                  
                  Dim rows As ArrayList
                  Dim displayResult As Boolean
                  While exportComplete = False
                      ' Rows come in chunks of the book's pageSize; Nothing ends the loop.
                      rows = toExport.GetRows(excelData.pageSize)
                      If rows Is Nothing Then
                          Exit While
                      End If
                      totalCount = rows.Count

                      For Each row As BaseClasses.Data.BaseRecord In rows
                          excelData.AddRowToExcelBook()
                          ' i restarts for each row and, like j, counts only included columns.
                          i = 0
                          For Each column As ExcelColumn In toExport.ColumnList
                              If Not toExport.IncludeInExport(column) Then
                                  Continue For
                              End If

                              ' For an expandable foreign key with display-as, the display text is
                              ' exported instead of the stored key.
                              displayResult = column.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(column.DisplayColumn)
                              If displayResult AndAlso column.DisplayColumn.IsApplyDisplayAs Then
                                  ' GetDFKA may return Nothing, and the formatted stored value is
                                  ' used then.
                                  val = EducationTable.GetDFKA(row.GetValue(column.DisplayColumn).ToString(), column.DisplayColumn, Nothing)
                                  
                                  If val Is Nothing Then
                                      val = row.Format(column.DisplayColumn)
                                  End If
                              Else
                                  ' Other columns use the exporter's own value conversion.
                                  val = excelData.GetValueForExcelExport(column, row)
                              End If

                              
                              excelData.AddCellToExcelRow(i, excelData.GetExcelDataType(column), val, column.DisplayFormat)
                              i += 1
                          Next
                      Next
                  ' If returned number of records are less than specified -
                  ' assume that all data is exported.
                      If totalCount < excelData.pageSize Then
                          exportComplete = true
                      End If
                  End While
                  ' Writes the finished workbook to the Response.
                  excelData.SaveExcelBook(Me.Page.Response)
              End If
          Catch ex As Exception
              ' On failure the transaction is rolled back before the alert is shown.
              Me.Page.RollBackTransaction(sender)
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True

              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Opens and ends a transaction with nothing between. The import itself is started by the
        ''' popup that SetImportButton attaches, whose return false cancels this postback.
        ''' </summary>
        Public Overridable Sub ImportButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Try
              ' No database work follows inside this transaction.
              DbUtils.StartTransaction
              
          Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True

              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Builds the add-record URL and registers a startup script that opens it as a popup tied
        ''' to the postback tracker, so a postback click does the same as the client-side click set
        ''' in SetNewButton.
        ''' </summary>
        Public Overridable Sub NewButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Dim Redirect As String = "../Education/Add-Education.aspx?TabVisible=False&SaveAndNewVisible=False"
          
          ' A RedirectStyle from the current request is carried onto the URL, URL-encoded.
          If Me.Page.Request("RedirectStyle") <> "" Then
          Redirect = Redirect + "&RedirectStyle=" + HttpUtility.UrlEncode(Me.Page.Request("RedirectStyle"))
          End If

          Dim success As Boolean = true
          Dim errorMessage As String = ""
          Try
              DbUtils.StartTransaction
              

                  ' The URL is expanded first by this control and then by the page, as in
                  ' SetNewButton.
                  Redirect = ModifyRedirectUrl(Redirect, "", True)
                  Redirect = Page.ModifyRedirectUrl(Redirect, "", True)
          
          Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              success = False
              Me.Page.ErrorOnPage = True

              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
                
          
          If (success) Then
            ' Requests that filters be saved to session, so they are still there after the popup
            ' round trip.
            Page.ShouldSaveControlsToSession = True
            ' The Popup style and the tracker target are added encrypted after the expansion
            ' above.
            Redirect = Redirect & "&RedirectStyle=" & Page.Encrypt("Popup", True)
            Redirect = Redirect & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID, True)
            Dim jsCode as String = ""
            jsCode = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "EducationTableControl_PostbackTracker").ClientID  & "'), '" & Redirect & "', true, event);"
            ' Registered as a startup script, so the popup opens when the response loads in the
            ' browser.
            ScriptManager.RegisterStartUpScript(Me, Me.GetType(), "NewButton_Click", jsCode, True)
          End If
        End Sub
        
        
        ''' <summary>
        ''' Builds a PDF of all matching records using the layout in the .report file and sends it
        ''' as an attachment.
        ''' </summary>
        Public Overridable Sub PDFButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Try
              DbUtils.StartTransaction
              ' Columns and data use the same nine fields as the Excel export.
              Dim toExport As Global.ReportTools.ReportCreator.PDFReport = New Global.ReportTools.ReportCreator.PDFReport()
              ' The layout file is found next to the page through Server.MapPath.
              toExport.SpecificReportFileName = Page.Server.MapPath("Show-Education-Table.PDFButton.report")
              toExport.Title = "Education"
              
              toExport.AddColumn(BaseEducationTable.ApplicationID.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ApplicationID}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 18)
              toExport.AddColumn(BaseEducationTable.SchoolName.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolName}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.SchoolLocation.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolLocation}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.AttendedFrom.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedFrom}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
              toExport.AddColumn(BaseEducationTable.AttendedTo.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedTo}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
              toExport.AddColumn(BaseEducationTable.CreditHoursCompleted.Name, Global.ReportTools.Shared.ReportEnum.Align.RightAlign, "${CreditHoursCompleted}", Global.ReportTools.Shared.ReportEnum.Align.RightAlign, 20)
              toExport.AddColumn(BaseEducationTable.Graduate.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Graduate}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
              toExport.AddColumn(BaseEducationTable.Major.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Major}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.Minor.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Minor}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              
              ' Show a maximum of 5000 records
              Dim maxRecords As Integer = 5000
              Dim rowNum As Integer = 0
            
              toExport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
              toExport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
        
              Dim wc As WhereClause = CreateWhereClause()
              Dim sortOrder As OrderBy = CreateOrderBy()
              Dim joinFilter As BaseFilter = CreateCompoundJoinFilter()
                  
              Dim pageNumber As Integer = 0 
          
              ' The total is counted first so the loop knows when every record has been written.
              Dim totalCount As Integer = BaseEducationTable.GetRecordCount(joinFilter, wc)
              Dim allColumns as ColumnList = BaseEducationTable.GetColumnList()
              Dim data() As Global.JobApplicationSystem.Business.EducationRecord = Nothing
          
              ' Each pass fetches up to 5000 records. For 12000 matches it reads pages 0, 1 and 2,
              ' with 5000, 5000 and 2000 records.
              Do
                  data = BaseEducationTable.GetRecords(joinFilter, wc, sortOrder, pageNumber, maxRecords) 
                  ' Rows are written only for a non-empty page from a query that runs.
                  If Not data Is Nothing AndAlso data.Length > 0 AndAlso wc.RunQuery = True Then
                      
                      For Each record As Global.JobApplicationSystem.Business.EducationRecord in data
                      
                          ' A null application ID gives an empty cell rather than formatted text.
                          If (MiscUtils.IsNull(record.ApplicationID)) Then
                              toExport.AddData("${ApplicationID}", "", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)
                          Else
                              Dim dFKAapplicationIDVal As String = ""
                              Dim isExpandableFKapplicationID As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
                              dFKAapplicationIDVal = BaseEducationTable.GetDFKA(record.ApplicationID.ToString(), BaseEducationTable.ApplicationID, Nothing)
                              ' Display text is used only when the key is expandable, GetDFKA
                              ' returned a value and display-as is on; otherwise the formatted ID
                              ' is used.
                              If isExpandableFKapplicationID AndAlso dFKAapplicationIDVal IsNot Nothing AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs
                                  toExport.AddData("${ApplicationID}", dFKAapplicationIDVal, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)    
                              Else    
                                  toExport.AddData("${ApplicationID}", record.Format(BaseEducationTable.ApplicationID), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)
                              End If
                          End If
                      
                          toExport.AddData("${SchoolName}", record.Format(BaseEducationTable.SchoolName), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${SchoolLocation}", record.Format(BaseEducationTable.SchoolLocation), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${AttendedFrom}", record.Format(BaseEducationTable.AttendedFrom), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${AttendedTo}", record.Format(BaseEducationTable.AttendedTo), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${CreditHoursCompleted}", record.Format(BaseEducationTable.CreditHoursCompleted), Global.ReportTools.Shared.ReportEnum.Align.RightAlign, 300)
                          toExport.AddData("${Graduate}", record.Format(BaseEducationTable.Graduate), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${Major}", record.Format(BaseEducationTable.Major), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${Minor}", record.Format(BaseEducationTable.Minor), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          
                          toExport.WriteRow()
                      
                      Next
                  ' The page number and the row total advance only inside this branch, after a
                  ' page has been written.
                  pageNumber += 1

                  ' rowNum is compared with totalCount in the loop condition below.
                  rowNum = rowNum + data.Length
                  End If
              Loop While (data IsNot Nothing AndAlso rowNum < totalCount AndAlso wc.RunQuery = True)

              ' Close finishes the report before its bytes are read.
              toExport.Close() 
                
              ' The file name is the Title plus ".pdf".
              NetUtils.WriteResponseBinaryAttachment(Page.Response, toExport.Title + ".pdf", toExport.ReportInByteArray, 0, true) 
              
          Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True

              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Clears the filters and the sort choice and restores the sort from session or the
        ''' default, then flags a reload. Unlike ResetControl it leaves PageIndex unchanged.
        ''' </summary>
        Public Overridable Sub ResetButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Try
              
              Me.ApplicationIDFilter.ClearSelection()
              
              Me.OrderSort.ClearSelection()
              
              Me.AttendedFromFromFilter.Text = ""
              
              Me.AttendedFromToFilter.Text = ""
              
              Me.SearchText.Text = ""
              
        
              ' Reset empties the current sort before it may be replaced by the session copy.
              Me.CurrentSortOrder.Reset()
                  If (InSession(Me, "Order_By")) Then
                      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
                  Else
                  
                      Me.CurrentSortOrder = New OrderBy(True, False)
                  End if
              
              ' DataChanged makes Control_PreRender reload with the cleared filters.
              Me.DataChanged = True
              
          Catch ex As Exception
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Only flags a reload; Control_PreRender then builds the query from the current filter and
        ''' search values.
        ''' </summary>
        Public Overridable Sub SearchButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Try
              
              ' No additional processing needed here since the record(s) are retrieved automatically.
          
              Me.DataChanged = True
              
          Catch ex As Exception
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Same flow as PDFButton_Click, but with the Word layout file, save instead of Close, and
        ''' a .doc attachment.
        ''' </summary>
        Public Overridable Sub WordButton_Click(sender As Object, args As ImageClickEventArgs)
          
          Try
              DbUtils.StartTransaction
              Dim toExport As Global.ReportTools.ReportCreator.WordReport = New Global.ReportTools.ReportCreator.WordReport()
              toExport.SpecificReportFileName = Page.Server.MapPath("Show-Education-Table.WordButton.word")
              toExport.Title = "Education"
              toExport.AddColumn(BaseEducationTable.ApplicationID.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ApplicationID}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 18)
              toExport.AddColumn(BaseEducationTable.SchoolName.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolName}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.SchoolLocation.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${SchoolLocation}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.AttendedFrom.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedFrom}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
              toExport.AddColumn(BaseEducationTable.AttendedTo.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${AttendedTo}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
              toExport.AddColumn(BaseEducationTable.CreditHoursCompleted.Name, Global.ReportTools.Shared.ReportEnum.Align.RightAlign, "${CreditHoursCompleted}", Global.ReportTools.Shared.ReportEnum.Align.RightAlign, 20)
              toExport.AddColumn(BaseEducationTable.Graduate.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Graduate}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 15)
              toExport.AddColumn(BaseEducationTable.Major.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Major}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              toExport.AddColumn(BaseEducationTable.Minor.Name, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Minor}", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
              
              Dim wc As WhereClause = CreateWhereClause()
              Dim sortOrder As OrderBy = CreateOrderBy()
              Dim joinFilter As BaseFilter = CreateCompoundJoinFilter()

              ' Show a maximum of 5000 records
              Dim maxRecords As Integer = 5000
              Dim pageNumber As Integer = 0 
          
              Dim rowNum As Integer = 0
              Dim totalCount As Integer = BaseEducationTable.GetRecordCount(joinFilter, wc)
              toExport.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
              toExport.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
              Dim allColumns as ColumnList = BaseEducationTable.GetColumnList()
              Dim data() As Global.JobApplicationSystem.Business.EducationRecord = Nothing
              
              Do
                  ' Pages of up to 5000 records, fetched until rowNum reaches the total counted
                  ' above.
                  data = BaseEducationTable.GetRecords(joinFilter, wc, sortOrder, pageNumber, maxRecords) 
                  If (Not data Is Nothing) AndAlso data.Length > 0 AndAlso wc.RunQuery = True Then
                          
                      For Each record As Global.JobApplicationSystem.Business.EducationRecord in data
                      
                          If (MiscUtils.IsNull(record.ApplicationID)) Then
                              toExport.AddData("${ApplicationID}", "", Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)
                          Else
                              Dim dFKAapplicationIDVal As String = ""
                              Dim isExpandableFKapplicationID As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
                              dFKAapplicationIDVal = BaseEducationTable.GetDFKA(record.ApplicationID.ToString(), BaseEducationTable.ApplicationID, Nothing)
                              If isExpandableFKapplicationID AndAlso dFKAapplicationIDVal IsNot Nothing AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs
                                  toExport.AddData("${ApplicationID}", dFKAapplicationIDVal, Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)    
                              Else    
                                  toExport.AddData("${ApplicationID}", record.Format(BaseEducationTable.ApplicationID), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign)
                              End If
                          End If
                      
                          toExport.AddData("${SchoolName}", record.Format(BaseEducationTable.SchoolName), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${SchoolLocation}", record.Format(BaseEducationTable.SchoolLocation), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${AttendedFrom}", record.Format(BaseEducationTable.AttendedFrom), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${AttendedTo}", record.Format(BaseEducationTable.AttendedTo), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${CreditHoursCompleted}", record.Format(BaseEducationTable.CreditHoursCompleted), Global.ReportTools.Shared.ReportEnum.Align.RightAlign, 300)
                          toExport.AddData("${Graduate}", record.Format(BaseEducationTable.Graduate), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${Major}", record.Format(BaseEducationTable.Major), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          toExport.AddData("${Minor}", record.Format(BaseEducationTable.Minor), Global.ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                          
                          toExport.WriteRow()
                      
                      Next
                  pageNumber += 1

              rowNum = rowNum + data.Length

              End If
              Loop While (data IsNot Nothing AndAlso rowNum < totalCount AndAlso wc.RunQuery = True)
              ' save finishes the document before its bytes are sent.
              toExport.save() 
                
              ' The file name is the Title plus ".doc".
              NetUtils.WriteResponseBinaryAttachment(Page.Response, toExport.Title + ".doc", toExport.ReportInByteArray, 0, true) 
              
          Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True

              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Empty handler; its Catch only shows any error as an alert.
        ''' </summary>
        Public Overridable Sub ActionsButton_Click(sender As Object, args As EventArgs)
          
          Try
              
          Catch ex As Exception
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Applying filters only needs a reload; CreateWhereClause reads the controls in PreRender.
        ''' </summary>
        Public Overridable Sub FilterButton_Click(sender As Object, args As EventArgs)
          
          Try
              
              Me.DataChanged = True
              
          Catch ex As Exception
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
        End Sub
        
        
        ''' <summary>
        ''' Empty handler kept for the FiltersButton click wiring.
        ''' </summary>
        Public Overridable Sub FiltersButton_Click(sender As Object, args As EventArgs)
          
          Try
              
          Catch ex As Exception
              ' Setting the ErrorOnPage to True so that the page refresh does not occur.
              Me.Page.ErrorOnPage = True
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
          End Try
        End Sub
        
        ''' <summary>
        ''' Turns a value such as "AttendedFrom Asc" into a single-column sort: the column name is
        ''' matched case-insensitively, and the last word picks the direction.
        ''' </summary>
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
          ' Apply the sort order chosen in the drop-down list.

          Dim orderClause As String = Me.OrderSort.SelectedValue.ToUpper()
          ' Split on the space: "ATTENDEDFROM ASC" gives "ATTENDEDFROM" and "ASC".
          Dim orderClauseArr() As String = Split(orderClause, " ")
          ' An empty selection skips the parsing, and the checks below then find no column.
          If orderClause <> "" Then
              ' Removes the direction word and trims, leaving "ATTENDEDFROM".
              orderClause = orderClause.Replace(orderClauseArr(orderClauseArr.Length -1), "").TrimEnd()
              ' The upper-cased name is matched against each column's Name and replaced with its
              ' InternalName, which GetColumnByName takes.
              For Each column As BaseClasses.Data.BaseColumn In BaseEducationTable.GetColumns()
                  If column.Name.ToUpper() = orderClause Then
                      orderClause = column.InternalName.ToString()
                  End If
              Next
          End If

          ' Looks up the chosen column in the current sort.
          Dim currentOrder As BaseClasses.Data.OrderByItem = Me.CurrentSortOrder.Find(BaseEducationTable.GetColumnByName(orderClause))
          ' Both sides of Or are evaluated; the block runs whenever the current sort has an Items
          ' list or the column is not in it.
          If currentOrder Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
              ' Reset clears earlier columns only when the choice names a real column, so the new
              ' sort has a single column.
              If BaseEducationTable.GetColumnByName(orderClause) IsNot Nothing Then 
                  Me.CurrentSortOrder.Reset()
              End If
              
              ' A geographic sort is replaced by a new plain OrderBy.
              If (TypeOf(Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy) Then
                  Me.CurrentSortOrder = New OrderBy(True, False) ' Add sort by Primary key
              End If
              
              ' The placeholder and unknown names add nothing, leaving the sort empty after the
              ' reset.
              If orderClause <> "--PLEASE_SELECT--" AndAlso BaseEducationTable.GetColumnByName(orderClause) IsNot Nothing Then
                  ' The upper-cased last word is tested for "ASC" first; "DESC" does not contain
                  ' "ASC", so Desc choices fall through to the second test.
                  If orderClauseArr(orderClauseArr.Length - 1).Contains("ASC") Then
                      Me.CurrentSortOrder.Add(BaseEducationTable.GetColumnByName(orderClause), OrderByItem.OrderDir.Asc)
                  ElseIf orderClauseArr(orderClauseArr.Length - 1).Contains("DESC") Then
                      Me.CurrentSortOrder.Add(BaseEducationTable.GetColumnByName(orderClause), OrderByItem.OrderDir.Desc)
                  End If
              End If
          End If
          Me.DataChanged = True

        End Sub
          
        ''' <summary>
        ''' Only flags a reload; PreRender then reads the new selection through CreateWhereClause.
        ''' </summary>
        Protected Overridable Sub ApplicationIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
          ' Tell the script that started LoadData to look for the data in the session

          Me.DataChanged = True

        End Sub
        
        
        ''' <summary>
        ''' Counts matching records on first read and caches the result until it is set again;
        ''' setting it also sets TotalPages.
        ''' </summary>
        Public Property TotalRecords As Integer
            Get
              ' A negative value means no count yet, so the getter queries with fresh join and
              ' where clauses.
              If (Me._TotalRecords < 0) Then
                  Me._TotalRecords = BaseEducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
              End If
              Return Me._TotalRecords
            End Get
            Set (value As Integer)
              ' Pages are derived from the new total: 23 records at 10 per page gives 3. With
              ' PageSize 0 TotalPages is left unchanged.
              If (Me.PageSize > 0) Then
                  Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
              End If
              Me._TotalRecords = value
            End Set
        End Property

        ''' <summary>
        ''' Computed from TotalRecords on first read, which may run the count query.
        ''' </summary>
        Public Property TotalPages As Integer
            Get
              ' Division before Ceiling: 23 records at 10 per page gives 2.3, so 3 pages.
              If (Me._TotalPages < 0) Then
                  Me.TotalPages = CInt(Math.Ceiling(TotalRecords / Me.PageSize))
              End If
              Return Me._TotalPages
            End Get
            Set (value As Integer)
              Me._TotalPages = value
            End Set
        End Property
        
        Public Property DisplayLastPage As Boolean
            Get
              Return Me._DisplayLastPage
            End Get
            Set (value As Boolean)
              Me._DisplayLastPage = value
            End Set
        End Property
        
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
          Get
            Return Me._CurrentSortOrder
          End Get
          
          Set (ByVal value As BaseClasses.Data.OrderBy)
          Me._CurrentSortOrder = value
          End Set
          
        End Property

        ''' <summary>
        ''' Typed view of the base _DataSource field; it holds EducationRecord arrays, as every
        ''' assignment in this control stores one.
        ''' </summary>
        Public Property DataSource() As Global.JobApplicationSystem.Business.EducationRecord()
          Get
            Return DirectCast(Me._DataSource, Global.JobApplicationSystem.Business.EducationRecord())
          End Get
          
          Set (ByVal value() As Global.JobApplicationSystem.Business.EducationRecord)
          Me._DataSource = value 
          End Set
          
        End Property
        
        ''' <summary>
        ''' Each control property searches the tree by ID on every access and returns Nothing when
        ''' no control has that ID.
        ''' </summary>
        Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
          End Get
        End Property
        
        Public ReadOnly Property ApplicationIDFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationIDFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
          End Get
        End Property
        
        Public ReadOnly Property ApplicationIDLabel1() As System.Web.UI.WebControls.Literal
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel1"), System.Web.UI.WebControls.Literal)
          End Get
        End Property
        
        Public ReadOnly Property AttendedFromFromFilter() As System.Web.UI.WebControls.TextBox
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromFromFilter"), System.Web.UI.WebControls.TextBox)
          End Get
        End Property
        
        Public ReadOnly Property AttendedFromLabel1() As System.Web.UI.WebControls.Literal
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel1"), System.Web.UI.WebControls.Literal)
          End Get
        End Property
        
        Public ReadOnly Property AttendedFromToFilter() As System.Web.UI.WebControls.TextBox
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromToFilter"), System.Web.UI.WebControls.TextBox)
          End Get
        End Property
        
        Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property FilterButton() As IThemeButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
          End Get
        End Property
        
        Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
          End Get
        End Property
        
        Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList)
          End Get
        End Property
        
        ''' <summary>
        ''' The pager is used through IInfinitePagination, which supplies the page buttons, text
        ''' boxes and GetCurrentPageSize read above.
        ''' </summary>
        Public ReadOnly Property Pagination() As IInfinitePagination
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IInfinitePagination)
          End Get
        End Property
        
        Public ReadOnly Property PDFButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
        
        Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
          End Get
        End Property
        
        Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label)
          End Get
        End Property
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
          End Get
        End Property
        
        Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton
          Get
            Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property
      

#Region "Helper Properties"
        
        ''' <summary>
        ''' URL expressions are evaluated by the page with this control as context, so its record
        ''' can fill row placeholders.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        ''' <summary>
        ''' Evaluates URL expressions for this control. GetSelectedRecordControl returns Nothing
        ''' here, so a URL with "{" placeholders that need processing throws the no-record-selected
        ''' message.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
          Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
          
        If (needToProcess) Then
          ' The selected row supplies the record that URL expressions are evaluated against.
          Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
          ' Braces mark placeholders that need a record, so with no row selected they cannot be
          ' filled.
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
        ''' Same as the three-argument version; includeSession is passed on only when it is False.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
          Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
          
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
          ' When includeSession is True, the overload without that parameter is called.
          If includeSession
              Return EvaluateExpressions(url, arg, rec, bEncrypt)
          Else
              Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
          End If
          
        End If
        
          Return url
        End Function
        
        ''' <summary>
        ''' No row counts as selected here, so expression evaluation has no record to use.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
        
          Return Nothing
          
        End Function

        ''' <summary>
        ''' An empty array means DeleteSelectedRecords always finds no selection.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()
        
          Return DirectCast((New ArrayList()).ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())
          
        End Function

        ''' <summary>
        ''' With deferDeletion, saved rows are queued and all selected rows hidden until SaveData.
        ''' Otherwise each row is deleted at once and a reload from the database is flagged.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
          Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
          If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
          End If
          
          For Each recCtl As EducationTableControlRow In recList
            ' Deferred mode only changes state; the actual deletes happen in SaveData.
            If deferDeletion Then
              If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                
              End If
              ' New rows are hidden as well, and AddNewRecords then drops them, so they are never
              ' saved.
              recCtl.Visible = False
              
            Else
              
                ' Immediate delete through the row, followed by flags that make PreRender reload.
                recCtl.Delete()
                
                ' Setting the DataChanged to True results in the page being refreshed with
                ' the most recent data from the database.  This happens in PreRender event
                ' based on the current sort, search and filter criteria.
                Me.DataChanged = True
                Me.ResetData = True
              
            End If
                        
          Next
        End Sub

        
        ''' <summary>
        ''' Collects every control with the row ID beneath this control as a typed array;
        ''' GetRecordControls is used by SaveData, AddNewRecords and LoadData.
        ''' </summary>
        Public Overridable Function GetRecordControls() As EducationTableControlRow()
          Dim recControls() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
          Dim recList As New System.Collections.Generic.List(Of EducationTableControlRow)()
          For Each recControl As EducationTableControlRow In recControls
             recList.Add(recControl)
          Next
          Return recList.ToArray()
        End Function

        ''' <summary>
        ''' Shadows Page with the application's page type, so members such as Encrypt and
        ''' ErrorOnPage are available without casting.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
          Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
          End Get
        End Property

#End Region

  End Class
        
End Namespace
