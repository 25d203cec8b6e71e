' Drives a paged, searchable quick-selector list of Applications records. It turns the search box
' and the URL parameters IndexField, Formula, DFKA, dependOnField and dependOnVal into a where
' clause, fetches one page of records, and binds each record to a SelectorTableControlRow inside a
' repeater. Control_Init restores search, sort and paging from session on a first request, and
' Control_Load attaches the button and pager handlers. Those handlers only change PageIndex,
' DisplayLastPage or DataChanged, and Control_PreRender then runs LoadData followed by DataBind
' inside a transaction. Sort order, page index, page size and deleted row ids carry between
' requests through view state and session, and the second CreateWhereClause overload and
' FormatSuggestions serve type-ahead suggestions.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Applications_QuickSelector

''' <summary>
''' Members used here but not declared here, such as _DataSource, UIData, DataChanged, ResetData,
''' AddNewRecord, PageIndex, PageSize and the session helpers, come from
''' BaseApplicationTableControl; the shared ones link the handlers, LoadData, AddNewRecords and
''' DataBind within one request.
''' </summary>
Public Class BaseSelectorTableControl
        Inherits BaseApplicationTableControl

#Region "Control Methods"

            ''' <summary>
            ''' Bound to the EvaluateFormula overload whose signature matches the delegate type, so
            ''' data-source code can call back into this control. Because the target is an instance
            ''' method on Me, a subclass override of that overload is what the delegate calls.
            ''' </summary>
            Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
    
        ''' <summary>
        ''' Runs once per request at Init, before view state is loaded, so LoadViewState later
        ''' overwrites the sort and paging chosen here on postbacks. On a first request these values
        ''' come from session or defaults.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        
            ' Only a first request reads search text from session; on a postback the textbox
            ' already holds the posted value.
            If Not Page.IsPostBack Then
                Dim searchText As String = ""
                
                    If Me.InSession(Me.Search) Then
                            searchText = Me.GetFromSession(Me.Search)
                    End If
                ' Either form of the hint text, the literal English one or the localized resource,
                ' counts as no search, so a hint saved to session never turns into a filter.
                If BaseClasses.Utils.StringUtils.InvariantEquals(searchText, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(searchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then searchText = ""
                If searchText <> "" Then
                    Me.Search.Text = searchText
                End If
            End If
      
            ' A sort order saved to session as XML wins over the default built below.
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                ' A fresh OrderBy is checked for items; when it has none, a default sort is built
                ' from the columns named in the URL.
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                If Me.CurrentSortOrder.Items.Length = 0 Then
                    ' Formula or DFKA columns are tried first and the IndexField column only when
                    ' those give nothing. Example: with DFKA=Name and IndexField=Id the list sorts
                    ' by Name; with only IndexField=Id it sorts by Id.
                    Dim defaultColumnList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                    If defaultColumnList.Count = 0 Then
                        defaultColumnList = Me.GetColumnListFromURLParameters(True, False)
                    End If
                    For Each column As BaseColumn In defaultColumnList
                        ' Column types are compared by their names, and columns typed
                        ' Very_Large_String or Password are left out of the default sort.
                        If column.ColumnType.ToString <> "Very_Large_String" AndAlso column.ColumnType.ToString <> "Password" Then
                            Me.CurrentSortOrder.Add(column, OrderByItem.OrderDir.Asc)
                        End If
                    Next
                End If
            End If
            ' Session holds these as strings; when a key is missing the defaults "10" and "0" give
            ' ten rows per page starting on the first page.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        End Sub

           
        ''' <summary>
        ''' Handlers are attached in Load on every request because dynamically added handlers are
        ''' not kept across postbacks, and postback click events are raised after Load. The search
        ''' text is also saved for AJAX requests before anything else.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        
                ' Setup the pagination events.
                
      
        Me.SaveControlsToSession_Ajax()
          
              ' Each pager button only updates paging state and DataChanged; the actual reload
              ' happens later in Control_PreRender.
              AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
              AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
              AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
              AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
              AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
      
        Dim js As String = ""
        js = ""
          AddHandler SearchButton.Click, AddressOf SearchButton_Click
          AddHandler AddButton.Button.Click, AddressOf AddButton_Click
          AddHandler ClearButton.Button.Click, AddressOf ClearButton_Click
          AddHandler CommitButton.Button.Click, AddressOf CommitButton_Click
    
                ' The hint text and the textbox's client id are passed to the client function
                ' setSearchBoxText; the fixed key SearchSearchBoxText lets ScriptManager register
                ' the script only once per page.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + """, """ + Me.Search.ClientID + """);", True)
        
        End Sub

        ''' <summary>
        ''' Fills DataSource with one page of records, adjusts PageIndex and PageSize into range,
        ''' and appends unsaved new rows. It may call itself once to jump to the last page.
        ''' Control_PreRender calls it before DataBind.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' The WHERE clause will be empty when using default settings
                Dim joinFilter As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
                  
                ' The WHERE clause will be empty when displaying all records in table
                Dim wc As WhereClause = Me.CreateWhereClause()

                ' A where clause with RunQuery False means no query should run; the list becomes
                ' empty apart from unsaved new rows, and the zero totals make
                ' BindPaginationControls disable Next and Last.
                If Not wc Is Nothing AndAlso wc.RunQuery = False Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)

                    ' Add records to the list
                    Me.DataSource = DirectCast(alist.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())

                    ' Add records that have not been saved, if any
                    Me.AddNewRecords()

                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If


                ' Create the Order By clause
                Dim sortOrder As BaseClasses.Data.OrderBy = Me.CreateOrderBy()
                  
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' If this is the last page and there are more records
        
                If Me.DisplayLastPage Then

                    ' Uses the cached count when one is known (zero or more), otherwise counts
                    ' with freshly built filters. Example: 23 records at 10 per page gives
                    ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
                    Dim recordCount As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(),Me.CreateWhereClause()), Me._TotalRecords)
                    Dim pageCount As Integer = CInt((Math.Ceiling((CDbl(recordCount) / CDbl(Me.PageSize)))))
                    Me.PageIndex = pageCount - 1
                End If

                ' Reset to first page, when index goes out of range
                If Me.PageIndex < 0 Then
                    ' With no records the last-page rule above yields index -1, which is pulled
                    ' back to 0 here.
                    Me.PageIndex = 0
                End If

                ' Set the default number of records per page
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' Get the records
                
                
                If Me.AddNewRecord > 0 Then
                    ' Make sure we save what we have so far
                    Dim recordsList As New ArrayList()
                    ' When blank rows were requested the database is not queried again. Existing
                    ' rows are rebuilt from their controls so unsaved edits survive, and UIData
                    ' gets each row's preserved UI state in the same order as DataSource, which
                    ' DataBind relies on when it pairs them by index.
                    For Each recCtl As SelectorTableControlRow In Me.GetRecordControls()
                        If Not recCtl.IsNewRecord Then
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
                            recordsList.Add(recCtl.DataSource)
                            Me.UIData.Add(recCtl.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(recordsList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
                Else
                    ' The normal path: GetRecords fetches only the current page, using the join,
                    ' where and sort built above.
                    Me.DataSource = GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
            
                ' Show the last page if the current page holds no records
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    ' An empty page that is not already the last page happens when the result
                    ' shrank below the current index. Setting DisplayLastPage and calling LoadData
                    ' again recomputes the index, and the second call cannot recurse because the
                    ' flag is now True. Example: index 5 on a result that now has 2 pages moves to
                    ' index 1.
                    Me.DisplayLastPage = True
                    LoadData()
                    Return
                End If
                
                ' Called on the normal path as well, so rows still flagged new and any requested
                ' blank rows are put in front of the records just loaded.
                Me.AddNewRecords()
        
                
                
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The new message joins both texts, as "outer message InnerException: inner
                ' message".
                If (ex.InnerException IsNot Nothing) Then
                    msg = msg + " InnerException: " + ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' Returns one page of records. When the URL names no columns, or the named ones include
        ''' the primary key, the table's standard query is used. Otherwise a table instance whose
        ''' selected columns are limited to the URL columns is queried, so the rows carry only those
        ''' fields.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.ApplicationsRecord()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
    
                    Dim selectedColumnList As New ColumnList()
                    selectedColumnList = GetColumnListFromURLParameters(True, True)
                    If selectedColumnList.Count = 0 OrElse selectedColumnList.HasPrimaryKey() Then
                        ' This branch reads Me.PageIndex and Me.PageSize, which are the same
                        ' values LoadData passes in.
                        Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
                    End If
                    
            Dim t As JobApplicationSystem.Business.ApplicationsTable = New JobApplicationSystem.Business.ApplicationsTable
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(selectedColumnList)
            ' orderBy is the live CurrentSortOrder returned by CreateOrderBy, so this setting
            ' stays on the control's sort object after the call.
            orderBy.ExpandForeignKeyColums = False
            ' where must not be Nothing here; both CreateWhereClause overloads always return a new
            ' clause.
            Dim recordList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

            Return DirectCast(recordList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
  
        End Function

        ''' <summary>
        ''' Makes the same choice between the standard table and a column-limited table as
        ''' GetRecords, so the count matches the records it returns.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer
               ' Get number of total records that matched the last query
               
                Dim selectedColumnList As New ColumnList()
                selectedColumnList = GetColumnListFromURLParameters(True, True)
                If selectedColumnList.Count = 0 OrElse selectedColumnList.HasPrimaryKey() Then
                    Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecordCount(join, where)
                End If
                
        Dim t As JobApplicationSystem.Business.ApplicationsTable = New JobApplicationSystem.Business.ApplicationsTable
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(selectedColumnList)
        Return t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
    
        End Function 
  
           ''' <summary>
           ''' Builds the list of columns that the URL asks for, in the order IndexField, then
           ''' Formula fields, or the DFKA column when there is no Formula. Unknown names and
           ''' repeats are skipped. Example with IndexField=A and DFKA=B: (True, True) gives [A, B],
           ''' (False, True) gives [B], and (True, False) gives [A].
           ''' </summary>
           Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList
            Dim indexField As String = ""
            Dim formula As String = ""
            Dim DFKA As String = ""
            Dim urlColumnList As New ColumnList
            ' Presence is checked on the raw request value; only then is the decrypted value read.
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                indexField = Me.Page.GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = Me.Page.GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                DFKA = Me.Page.GetDecryptedURLParameter("DFKA")
            End If
            If includeIndexFieldParameter AndAlso indexField <> "" Then
                Dim indexColumn As BaseColumn = JobApplicationSystem.Business.BaseApplicationsTable.GetColumnByName(indexField)
                If indexColumn IsNot Nothing AndAlso Not urlColumnList.Contains(indexColumn) Then
                    urlColumnList.Add(indexColumn)
                End If
            End If
            ' Formula takes precedence: DFKA is used only when no Formula parameter is present.
            If includeFormulaAndDFKAParameter Then
                If formula <> "" Then
                    For Each column As BaseColumn In BaseClasses.Utils.MiscUtils.GetFormulaFieldList(formula, JobApplicationSystem.Business.ApplicationsTable.Instance.TableDefinition)
                        If column IsNot Nothing AndAlso Not urlColumnList.Contains(column) Then
                            urlColumnList.Add(column)
                        End If
                    Next
                ElseIf DFKA <> "" Then
                    Dim column As BaseColumn = JobApplicationSystem.Business.BaseApplicationsTable.GetColumnByName(DFKA)
                    If column IsNot Nothing AndAlso Not urlColumnList.Contains(column) Then
                        urlColumnList.Add(column)
                    End If
                End If
            End If
            Return urlColumnList
        End Function

        ''' <summary>
        ''' Binds the pager, the repeater rows and the buttons from the DataSource that LoadData
        ''' built, and it is called right after LoadData. Clearing session state early means the
        ''' values restored in Control_Init last only until this first bind.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to
            ' the values from the database record.

            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
              
            ' Setup the pagination controls.
            BindPaginationControls()
                      
            ' Call the Set methods for each controls on the panel
            
               
            Dim selectorTableControlRepeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), Repeater)
            
            ' Without the repeater the method returns before the buttons are set up or their
            ' visibility decided.
            If selectorTableControlRepeater Is Nothing Then
                Return
            End If

            ' Repeater items are created in DataSource order, which is why each row below takes
            ' DataSource(index) and UIData(index) by position.
            selectorTableControlRepeater.DataSource = Me.DataSource
            selectorTableControlRepeater.DataBind()
            Dim repInfo As RepeaterItem
            Dim index As Integer = 0
            For Each repInfo In selectorTableControlRepeater.Items
                ' Create a new SelectorTableControlRow control
                Dim recControl As SelectorTableControlRow = CType(repInfo.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
                ' Set the properties of the SelectorTableControlRow control
                recControl.DataSource = Me.DataSource(index)
                
                ' UIData may hold fewer entries than there are rows, for example only the
                ' prepended new rows, so rows beyond its end get no previous UI data.
                If Me.UIData.Count > index Then recControl.PreviousUIData = CType(Me.UIData(index), Hashtable)
                
                ' Call the DataBind and set visibility method
                recControl.DataBind()
                
                ' Rows marked for deferred deletion are still bound but stay hidden until SaveData
                ' deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
          
            SetSearch()
            SetSearchButton()
            SetAddButton()
            SetClearButton()
            SetCommitButton()
            Me.SetFormulaControls()
                
              
            ' Commit is shown only in FieldFilterMultiSelection mode and Add only in
            ' FieldValueSingleSelection mode; any other Mode, or none, hides both.
            If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
                Me.CommitButton.Visible = False
            End If
            If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
                Me.AddButton.Visible = False
            End If
            RegisterJSClearSelection()
            RegisterJSCommitSelection()
            
        End Sub

        ''' <summary>
        ''' Overridable hook that does nothing here; DataBind calls it after the buttons are set.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        
        End Sub

        ''' <summary>
        ''' Overridable hook that does nothing here; Control_PreRender calls it first, inside the
        ''' transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        
        
        ''' <summary>
        ''' Evaluates a formula against a record and returns text. A supplied evaluator is reused,
        ''' otherwise a new one is made. A Nothing result becomes an empty string, and a format is
        ''' applied only when the formula does not call Format( itself. Example: "=Salary" with
        ''' format "C" goes through BaseFormulaUtilsGEN.Format, while a formula already containing
        ''' "Format(" just returns value.ToString().
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' Variables are cleared first so entries from an earlier call on a shared evaluator do
            ' not leak into this one.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each keyValuePair As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(keyValuePair.Key, keyValuePair.Value)
                Next
            End If
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim value As Object = e.Evaluate(formula)
            If value Is Nothing Then
                Return ""
            End If
            ' An empty formula still passes this test, so a format is applied to whatever the
            ' evaluator returns for it.
            If (Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
            Return value.ToString()
        End Function 

        ''' <summary>
        ''' This and the following overloads all forward to the six-argument version, passing
        ''' Nothing for any missing format, variables or evaluator and True for includeDS unless it
        ''' is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This overload passes no format, so the result is always value.ToString().
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' No record is passed, so the evaluator runs with a Nothing DataSource.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
                   
        ''' <summary>
        ''' Returns sort and paging to their starting point: the sort from session when present,
        ''' else a fresh order, and the first page.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
          
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            ' Page index goes back to zero, while page size is left unchanged.
            Me.PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Sets the pager from PageIndex, PageSize and _TotalPages. A _TotalPages below zero means
        ''' the count was never taken, so Next and Last stay enabled without running a count query.
        ''' Example: with 3 pages on index 2, Next and Last are disabled; with _TotalPages at -1
        ''' both are enabled.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

            ' Setup the pagination controls.
              
            ' Bind the buttons for SelectorTableControl pagination.
                    
            If DbUtils.GetCreatedRecords(Me.DataSource).length > 0 Then
                ' The page number is shown 1-based; "0" is shown when the page holds no records.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()
               
            If Me.PageIndex = 0 Then
                Me.Pagination.FirstPage.Enabled = False
            Else
                Me.Pagination.FirstPage.Enabled = True
            End If
              
            ' TotalPages is read only when _TotalPages is already positive, so its getter just
            ' returns the cached value and runs no count query.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            ElseIf Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = True
            End If

            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            ElseIf Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = True
            End If
            If Me.PageIndex = 0 Then
                Me.Pagination.PreviousPage.Enabled = False
            Else
                Me.Pagination.PreviousPage.Enabled = True
            End If
          
                
        End Sub
      
           ''' <summary>
           ''' Deletes rows listed in DeletedRecordIds and saves each other visible row; hidden rows
           ''' not in the list are skipped. The flags set afterwards make Control_PreRender reload
           ''' from the database.
           ''' </summary>
           Public Overridable Sub SaveData()
            ' Save data goes back to the database and updates the underlying
            ' records.  It also will create new records if any new data has been 
            ' entered on the Add new record line.

            ' Loop through all the record controls and call SaveData for each
            ' SelectorTableControlRow control
            Dim recCtl As SelectorTableControlRow
            For Each recCtl In Me.GetRecordControls()
                ' See if the record is to be deleted.     
                If Me.InDeletedRecordIds(recCtl) Then
                    ' Delete the record
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    ' Save records that are visible
                    recCtl.SaveData()
                End If
            Next

            ' ResetData also stops AddNewRecords from carrying the rows just saved over as new
            ' rows on the reload.
            Me.DataChanged = True
            Me.ResetData = True
            For Each recCtl In Me.GetRecordControls()
            ' Reset the order of new records
                 recCtl.IsNewRecord = False
            Next

            ' Clearing the ids after deletion keeps the same rows from being deleted again on a
            ' later save.
            Me.DeletedRecordIds = Nothing
              
        End Sub

        ''' <summary>
        ''' Returns an empty compound filter, so no joins are added; overrides can add some.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
              Dim compoundJoinFilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
              
            
            Return compoundJoinFilter
        End Function
        
        ''' <summary>
        ''' Returns the live CurrentSortOrder object itself rather than a copy, so changes made to
        ''' it in GetRecords remain on the control.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
            
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Builds the where clause from the Search textbox and the dependOn URL parameters. It
        ''' first tidies the textbox text in place, so the page then shows the tidied text.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            ' Clears any inner filter left on the shared table instance before a new clause is
            ' built.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' Compose the WHERE clause from the user's search text.

            Dim columnsInSearchControlSelected As Boolean = False
            
            ' Text equal to the hint, or starting with it, counts as no search.
            If BaseClasses.Utils.MiscUtils.isValueSelected(Me.Search) Then
                If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                    Me.Search.Text = ""
                ElseIf Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    Me.Search.Text = ""
                Else
                    ' Remove the ... from the beginning and end of the string  
                    
                    If Me.Search.Text.StartsWith("...") Then
                        ' A leading "..." is removed, and a trailing "..." is removed along with
                        ' the partial word before it. Example: "...big data engineer..." becomes
                        ' "big data engineer", then the scan back to the last space gives "big
                        ' data".
                        Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
                    End If
                    If Me.Search.Text.EndsWith("...") Then
                        Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)
                        Dim wordEnd As Integer = Me.Search.Text.Length - 1
                        While wordEnd > 0 AndAlso Not Char.IsWhiteSpace(Me.Search.Text.Chars(wordEnd))
                            wordEnd -= 1
                        End While
                        ' For a single word with no space, wordEnd reaches 0 and the text is kept
                        ' after the dots are removed.
                        If wordEnd > 0 Then
                            Me.Search.Text = Me.Search.Text.Substring(0, wordEnd)
                        End If
                    End If
                  
                End If
                Dim fromSearchControl As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search))
                
                
                ' Checked again because tidying may have emptied the text.
                If BaseClasses.Utils.MiscUtils.isValueSelected(Me.Search) Then      
                    Dim search_WC_SearchControl As New WhereClause()
                      
                    ' The same column choice as the default sort: the Formula or DFKA columns,
                    ' else the IndexField column. Each column is OR'ed with a Contains test on the
                    ' search value, and the group is AND'ed into the clause.
                    Dim defaultColumnList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                    If defaultColumnList.Count = 0 Then
                        defaultColumnList = Me.GetColumnListFromURLParameters(True, False)
                    End If
                    For Each column As BaseColumn In defaultColumnList
                        search_WC_SearchControl.iOR(column, BaseFilter.ComparisonOperator.Contains, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search)), True, False)
                
                    Next column
                    wc.iAND(search_WC_SearchControl)
    
                    
                End If
            End If
            
            ' Parameters:
            ' dependOnField - only populate the quick selector with records on the current page where the target
            ' field is equal to the specified value
            ' dependOnVal - value to compare against exclude select option to select no value
            If Not String.IsNullOrEmpty(Me.Page.Request("dependOnField")) AndAlso Me.Page.Request("dependOnVal") IsNot Nothing Then
                ' dependOnField must be non-empty in the request while dependOnVal only has to be
                ' present, so an empty value still adds an equality test. A name that matches no
                ' column adds nothing.
                Dim dependOnColumn As BaseColumn = JobApplicationSystem.Business.BaseApplicationsTable.GetColumnByName(Me.Page.GetDecryptedURLParameter("dependOnField"))
                If dependOnColumn IsNot Nothing Then
                    Dim dependOnClause As WhereClause = New WhereClause(dependOnColumn, BaseFilter.ComparisonOperator.EqualsTo, Me.Page.GetDecryptedURLParameter("dependOnVal"))
                    wc.iAND(dependOnClause)
                End If
            End If
            
            Return wc
        End Function
        
        ''' <summary>
        ''' The type-ahead form of the where clause. It takes the text as an argument, leaves the
        ''' Search control unchanged, and applies only when fromSearchControl is "Search".
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' Compose the WHERE clause from the given search text.

            Dim columnsInSearchControlSelected As Boolean = False
            Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")

            If BaseClasses.Utils.MiscUtils.isValueSelected(searchText) And fromSearchControl = "Search" Then      
            
                Dim searchTerm As String = searchText
                
                ' The same "..." trimming as the other overload, but on a local copy, followed by
                ' Trim so surrounding spaces do not end up in the search term.
                If searchText.StartsWith("...") Then
                    searchTerm = searchText.Substring(3, searchText.Length - 3)
                End If
                If searchTerm.EndsWith("...") Then
                    searchTerm = searchTerm.Substring(0, searchTerm.Length - 3)
                    Dim wordEnd As Integer = searchTerm.Length - 1
                    While wordEnd > 0 AndAlso Not Char.IsWhiteSpace(searchTerm.Chars(wordEnd))
                        wordEnd -= 1
                    End While
                    If wordEnd > 0 Then
                        searchTerm = searchTerm.Substring(0, wordEnd)
                    End If
                End If
                  
                searchTerm = searchTerm.Trim()
                If BaseClasses.Utils.MiscUtils.isValueSelected(searchTerm) Then      
                  
                    Dim search_WC As New WhereClause()
                    ' The mode is compared in lower case, so any casing of
                    ' "WordsStartingWithSearchString" selects it.
                    If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        Dim defaultColumnList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                        If defaultColumnList.Count = 0 Then
                            defaultColumnList = Me.GetColumnListFromURLParameters(True, False)
                        End If
                        For Each column As BaseColumn In defaultColumnList
                            search_WC.iOR(column, BaseFilter.ComparisonOperator.Starts_With, searchTerm, True, False)
                            ' Matches values that start with the term, or contain it right after
                            ' the separator text. The separator is prefixed as given;
                            ' GetAutoCompletionList_Search passes "[^a-zA-Z0-9]".
                            search_WC.iOR(column, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchTerm, True, False)
                        Next column
                    Else
                      
                        Dim defaultColumnList As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                        If defaultColumnList.Count = 0 Then
                            defaultColumnList = Me.GetColumnListFromURLParameters(True, False)
                        End If
                        For Each column As BaseColumn In defaultColumnList
                            ' In any other mode the term may appear anywhere in the column value.
                            search_WC.iOR(column, BaseFilter.ComparisonOperator.Contains, searchTerm, True, False)
                        Next column
                    End If
                    wc.iAND(search_WC)
    
                    
                End If
            End If
            
        

            Return wc
        End Function

    ''' <summary>
    ''' Returns a sorted array of type-ahead suggestions for the Search box, with at most count
    ''' entries.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim itemList As New ArrayList()
        Dim joinFilter As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
        Dim result() As String

        ' A count of zero means the default of ten suggestions.
        If count = 0 Then count = 10

        Dim wc As WhereClause = CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
        
        ' Only the first page is fetched, with count as its page size, so no more than count
        ' records are read.
        Dim items() As JobApplicationSystem.Business.ApplicationsRecord = JobApplicationSystem.Business.BaseApplicationsTable.GetRecords(joinFilter, wc, Nothing, 0, count, count)
        
        Dim item As JobApplicationSystem.Business.ApplicationsRecord = Nothing
        Dim searchString As String = ""
        
            For Each item In items
                If (itemList.Count >= count) Then
                    Exit For
                End If
            Next
         itemList.Sort()
         ' ReDim to Count - 1 gives an empty array when nothing was collected, because an upper
         ' bound of -1 means zero elements.
         ReDim result(itemList.Count - 1)
         Array.Copy(itemList.ToArray(), result, itemList.Count)
          
         Return result

    End Function

    ''' <summary>
    ''' Same as the main overload without HTML stripping.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
	
    ''' <summary>
    ''' Builds one suggestion from resultItem. It finds prefixText, cuts a window of about
    ''' columnLength characters around it according to the display mode, keeps only the line holding
    ''' the match, and adds the result to resultList. It returns True only when something new was
    ''' added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
      
        ' Strip HTML from prefixText and resultItem
        If (stripHTML) Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' A case-insensitive position under the current culture: 0 means the item starts with the
        ' prefix, and -1 means it is absent.
        Dim foundPrefixIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim text As String = ""
        Dim foundWordWithSearchText As Boolean = False
        Dim suggestionAdded As Boolean = False
        Dim r As Regex
        Dim r2 As Regex
        Dim i As Integer
        Dim matchedText As String
        Dim prefixTextIndex As Integer
        Dim newLineIndex As Integer
    
      
        ' In word-start mode, a match not at position 0 must follow separator text. The separator
        ' string goes into the regex unescaped, so "[^a-zA-Z0-9]" acts as a character class, while
        ' the prefix is escaped. Example: "Senior Java Dev" with prefix "java" moves
        ' foundPrefixIndex from 7 to 6, the space before "Java".
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And (Not foundPrefixIndex = 0) Then
              
            ' Look for the prefix text in the resultItem IgnoreCase
            r = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                   
            If (r.IsMatch(resultItem)) Then
                foundPrefixIndex = r.Match(resultItem).Index
                foundWordWithSearchText = True
            End If
         
            ' When the character at the match is not a space, the index backs up to the start of
            ' the non-space run. Example: "C#/Java" with prefix "java" first matches "/Java" at 2,
            ' and "\S*" then extends that back to index 0.
            If foundPrefixIndex >= 0 AndAlso (Not (resultItem.Chars(foundPrefixIndex)).ToString() = " ") Then
                ' Backup to the beginning of the word
                r2 = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (r2.IsMatch(resultItem)) Then
                    foundPrefixIndex = r2.Match(resultItem).Index
                    foundWordWithSearchText = True
                End If
            End If
        End If
      
        ' An item is used when it starts with the prefix, when the prefix was found at a word
        ' start, or in anywhereinstring mode.
        If (foundPrefixIndex = 0 Or foundWordWithSearchText Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            ' This mode shows text from the start of the matched word. Example: with columnLength
            ' 20 and a 50-character item matched at 10, the 40 remaining characters do not fit, so
            ' roughly characters 10 to 30 are taken, adjusted to whole words.
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim backupBegin As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso backupBegin.IsMatch(resultItem) Then
                    foundPrefixIndex = backupBegin.Match(resultItem).Index
                    foundWordWithSearchText = True
                End If
               
                If ((Len(resultItem) - foundPrefixIndex) <= columnLength) Then
                    If foundPrefixIndex = 0 Then
                        text = resultItem
                    Else
                        text = resultItem.Substring(foundPrefixIndex)
                    End If
                Else
                    text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundPrefixIndex, foundPrefixIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' "/" is floating division in Visual Basic and the Integer assignment rounds to
                ' even, so a columnLength of 25 gives 12.
                Dim difference As Integer = columnLength / 2
                If Len(resultItem) <= columnLength Then
                    text = resultItem
                ElseIf (foundPrefixIndex + Len(prefixText)) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - foundPrefixIndex) < difference Then
                    text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf foundPrefixIndex <= difference Then
                    text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                Else
                    text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundPrefixIndex - difference, foundPrefixIndex - difference + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim r3 As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' In atendofmatchedstring mode the window ends at the first whitespace after the
                ' end of the match, or at the end of the item.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundPrefixIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                ' Example: "Lead Java Developer Role" with prefix "dev" matched at 10 gives an end
                ' of 13; the next whitespace is at 19, so with columnLength of at least 19 the
                ' text is "Lead Java Developer".
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundPrefixIndex + 1) Else endOfMatch = foundPrefixIndex + 1
                If r3.IsMatch(resultItem, endOfMatch) Then
                    foundPrefixIndex = r3.Match(resultItem, endOfMatch).Index
                Else
                    foundPrefixIndex = resultItem.Length
                End If
                ' Keeps the end inside the item before it is used in Substring.
                If foundPrefixIndex > Len(resultItem) Then
                    foundPrefixIndex = Len(resultItem)
                End If
                ' A short enough end takes everything from the start; otherwise the window is the
                ' columnLength characters before the end, trimmed to whole words.
                If foundPrefixIndex <= columnLength Then
                    text = resultItem.Substring(0, foundPrefixIndex)
                Else
                    text = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundPrefixIndex - columnLength, foundPrefixIndex, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If
            ' The prefix is found again inside the window, using the same culture-aware,
            ' case-insensitive comparison.
            prefixTextIndex = text.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

            If prefixTextIndex < 0 Then
                'skip this record result, since for some reason the search text was not found.
                Return False
            End If

            ' Cuts the text at the first line break at or after the match, then the right-to-left
            ' regex drops everything up to the last line break before it, so only the matched line
            ' is left. Example: "Intro\nJava dev\nMore" with prefix "java" becomes "Java dev".
            Dim r4 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)

            newLineIndex = -1
            If (r4.IsMatch(text, prefixTextIndex)) Then
                newLineIndex = r4.Match(text, prefixTextIndex).Index
            End If
            If newLineIndex > -1 Then
                text = text.Substring(0, newLineIndex)
               
            End If
            Dim r5 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

            i = -1
            If (r5.IsMatch(text, prefixTextIndex)) Then
                i = r5.Match(text, prefixTextIndex).Index
            End If
            If (i > -1) Then
                ' Skips the length of the matched break, 2 for a CR LF pair and 1 for LF alone.
                text = text.Substring(i + r5.Match(text, prefixTextIndex).Length)
            End If

            ' resultList is shared across calls, so the same text from several records is offered
            ' once.
            If Not String.IsNullOrEmpty(text) AndAlso Not resultList.Contains(text) Then
                resultList.Add(text)
                suggestionAdded = True
            End If
        End If
        Return suggestionAdded

    End Function
    
        
        
  
            Protected Overridable Sub GetPageSize()
            ' Retrieve the page size from the page size control.
            If Me.Pagination.PageSize.Text.Trim() <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Puts new rows in front of DataSource. Rows still flagged new are carried over as blank
        ''' records with their preserved UI data, and AddNewRecord more blanks go ahead of them.
        ''' UIData gets the same number of entries in the same order, so DataBind's lookup by index
        ''' pairs them correctly.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim recCtl As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), Repeater)
                ' Without the repeater, nothing is added and AddNewRecord is not reset.
                If recCtl Is Nothing Then
                    Return
                End If
                Dim repFldInfo As RepeaterItem
                For Each repFldInfo In recCtl.Items
                    Dim recControl As SelectorTableControlRow = CType(repFldInfo.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
                    
                    
                    ' Only visible rows count, so new rows hidden by DeleteSelectedRecords are
                    ' dropped.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As JobApplicationSystem.Business.ApplicationsRecord = New JobApplicationSystem.Business.ApplicationsRecord()
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer
            ' Insert(0) places each requested blank ahead of the carried-over rows. Example:
            ' AddNewRecord 1, two carried-over rows and ten loaded records give 13 rows, in the
            ' order blank, carried, carried, loaded.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New JobApplicationSystem.Business.ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable())

            Next
            ' Reset so a second call, such as LoadData's own, does not add the blanks twice.
            Me.AddNewRecord = 0
                
            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)
                  
                Me.DataSource = CType(finalList.ToArray(GetType(JobApplicationSystem.Business.ApplicationsRecord)), JobApplicationSystem.Business.ApplicationsRecord())
            End If
            
            ' Add the existing UI data as well if any
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        ''' <summary>
        ''' Adds a row's id to the deferred-deletion list. New rows have no stored record, so they
        ''' are skipped.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
               
            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are kept as a comma-separated list of bracketed values. Example: after ids 12
            ' and 37 the list reads "[12],[37]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub
        
        Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean
            
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' The brackets make only whole ids match: "[1]" is not found in "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        
        End Function
        
        Private _DeletedRecordIds As String
        ''' <summary>
        ''' Persisted in view state and in session, and cleared by SaveData once the deletions run.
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
        ''' The client-side focus and blur handlers swap the hint text in and out and switch the CSS
        ''' class between Search_Input and Search_InputHint.
        ''' </summary>
        Public Overridable Sub SetSearch()
         
            Me.Search.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "') {this.value='';this.className='Search_Input';}")
            Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "';this.className='Search_InputHint';}")
           
        End Sub

        
        ''' <summary>
        ''' The reload happens here because click handlers, which run after Load, only set flags; by
        ''' PreRender the new PageIndex, search text or DataChanged is in place.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            ' The PreRender is the last event raised before server side code rendering
            ' Register the client scripts that aid in
            ' serverless calls
            
            Try
                DbUtils.StartTransaction
                
                
                Me.RegisterPostback()
                
                        
                ' Skipped after an error or on a callback, unless the page forces a database
                ' query.
                If Not Me.Page.ErrorOnPage AndAlso (Not Me.Page.IsCallback OrElse Me.Page.ForceDBQuery) Then
               
                    If Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData Then
                    
                        ' Re-load the data, in case the data changed.
                        Me.LoadData()
						
                        ' Re-bind the data to the web page. 
                        Me.DataBind()
                      
                    End If
                    
                End If
                    
                
               
            Catch ex As Exception
                ' Errors are shown to the user as a script alert instead of failing the page, and
                ' the Finally block still ends the transaction.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

        ''' <summary>
        ''' Writes the values that Control_Init reads back on a first request. The sort order is
        ''' written only when it is a GeoOrderBy, so other sorts fall back to the default there.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
        
            ' Save filter controls to values to session.
            
            MyBase.SaveControlsToSession()
          
            Me.SaveToSession(Me.Search, Me.Search.Text)
                  
            If Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
        
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
        End Sub
        Protected Sub SaveControlsToSession_Ajax()
            'AJAX handles some postbacks outside of the usual page life cycle.
            'If a control relies on the session object in a pre-render event,
            'it will not reflect the most recent changes in session state
            'because the Control_PreRender events occur after the page has been
            'rendered.  This code should ensure that the controls within
            'AJAX events will reflect any session state changes
            Me.SaveToSession("Search_Ajax", Me.Search.Text)
            ' The page's app-relative path is kept in session under AppRelativeVirtualPath, which
            ' the type-ahead CreateWhereClause overload reads.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub
        ''' <summary>
        ''' Removes the same five values that SaveControlsToSession writes; Search_Ajax and
        ''' AppRelativeVirtualPath stay.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
       
            MyBase.ClearControlsFromSession()
            Me.RemoveFromSession(Me.Search)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
    
        End Sub

        ''' <summary>
        ''' Restores sort, page index, page size and deleted ids from view state, replacing the
        ''' values Control_Init chose.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object) 
            MyBase.LoadViewState(savedState)

            ' The key matches the one SaveViewState writes; an empty value gives a fresh order.
            Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
        
            ' Control State code
            Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination")
            Dim currentPageNumber As String = ""
            If Not paginationControl Is Nothing Then
                          
                ' The pagination summary textbox marks the two infinite-pagination modes.
                Dim paginationSummary As System.Web.UI.Control = paginationControl.FindControl("_Summary")
                If Not paginationSummary Is Nothing Then
                    If CType(paginationSummary, TextBox).Text.Equals("Infinite Pagination") Then
                        currentPageNumber = "Infinite Pagination"
                    End If
                    If CType(paginationSummary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        currentPageNumber = "Infinite Pagination Mobile"
                    End If
                End If
                
            End If
            
            ' In "Infinite Pagination" mode the saved page index is ignored, so the index chosen
            ' in Control_Init is kept.
            If Not currentPageNumber.Equals("Infinite Pagination") Then
                ' if this masterpage is the mobile infinite pagination, reset the page index to 0 for the 
                ' selected master detail list item.
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") Then
                    If currentPageNumber.Equals("Infinite Pagination Mobile") Then
                        ' In the mobile mode, outside an InfiIframe request, the index is forced
                        ' back to the first page.
                        ViewState("Page_Index") = 0
                    End If
                End If
                ' SaveViewState stores integers; CType turns the boxed value back into text before
                ' CInt.
                Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
                If Not pageIndexText Is Nothing Then
                    Me.PageIndex = CInt(pageIndexText)
                End If
            End If
            Dim currentPageSize As String = CType(ViewState("Page_Size"), String)
            If Not currentPageSize Is Nothing Then
                Me.PageSize = CInt(currentPageSize)
            End If
            ' End Control State code


            
            ' Custom Control State code
            
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        
        End Sub

        ''' <summary>
        ''' Values are written into ViewState before the base call because that call serializes
        ''' ViewState, and later writes would be lost.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ' Control State code

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ' End Control State code
            
            ' Custom Control State code
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
          
            Return MyBase.SaveViewState()

        End Function
        
          ''' <summary>
          ''' These four overridable hooks do nothing here; DataBind calls them in turn.
          ''' </summary>
          Public Overridable Sub SetSearchButton()
        End Sub
        Public Overridable Sub SetAddButton()
        End Sub
        Public Overridable Sub SetClearButton()
        End Sub
        Public Overridable Sub SetCommitButton()
        End Sub

        
        ''' <summary>
        ''' Each pager handler only adjusts paging state and sets DataChanged, and the reload then
        ''' happens in Control_PreRender.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                    Me.PageIndex = 0
                
                    Me.DataChanged = True
                
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        ''' <summary>
        ''' LoadData works out the last page index from the record count when this flag is set.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                Me.DisplayLastPage = True
                Me.DataChanged = True
                
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        ''' <summary>
        ''' The index is not checked against the page count; if it goes past the end, LoadData's
        ''' empty-page rule moves to the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                    Me.PageIndex += 1
                
                    Me.DataChanged = True
                
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            

                Me.DataChanged = True

                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The page text is 1-based, so "3" gives index 2. A parse failure reaches the
                ' Catch, which sets ErrorOnPage and so stops the reload.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1            

              
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                    ' At the first page nothing changes and no reload is requested.
                    If Me.PageIndex > 0 Then
                        Me.PageIndex -= 1
                        Me.DataChanged = True
                    End If
                
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        ''' <summary>
        ''' The search text itself is read from the textbox by CreateWhereClause when
        ''' Control_PreRender reloads.
        ''' </summary>
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
            
                Me.DataChanged = True
                
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
            ''' <summary>
            ''' Redirects to the add page with Target, IndexField, Formula and DFKA copied from the
            ''' request as received, without decrypting them.
            ''' </summary>
            Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)
                
                Dim addUrl As String = "../Applications/Add-Applications.aspx?TabVisible=False&SaveAndNewVisible=False"
                
                ' RedirectStyle is appended as received.
                If (Me.Page.Request("RedirectStyle") <> "") Then
                    addUrl = addUrl + "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
                End If
                
                ' Allows the redirect to be cancelled during normal processing
                Dim bHaveRedirectUrl As Boolean = True
                Dim redirectUrlArg As String = ""                
                 
                Try
        
                    DbUtils.StartTransaction()
                    addUrl = Me.ModifyRedirectUrl(addUrl, "", True)
                    addUrl = Me.Page.ModifyRedirectUrl(addUrl, "", True)
                                  
                    
                    ' Example: with Target=x and DFKA=y present, "&Target=x&DFKA=y" loses its
                    ' leading "&" and is appended after "&", because the URL already holds "?".
                    Dim paramsToCopy As String() = "Target,IndexField,Formula,DFKA".Split(","c)
                    Dim paramsUrl As String = ""
                    If paramsToCopy.Length > 0 Then
                        For Each param As String In paramsToCopy
                            If Me.Page.Request(param) <> "" Then
                                paramsUrl &= "&" & param & "=" & Me.Page.Request(param)
                            End If
                        Next param
                        paramsUrl = paramsUrl.TrimStart("&"c)
                        If addUrl.Contains("?") Then
                            addUrl = addUrl & "&" & paramsUrl
                        Else
                            addUrl = addUrl & "?" & paramsUrl
                        End If
                    End If
            
                Catch ex As Exception
                    
                    ' On failure the transaction is rolled back and no redirect happens.
                    Me.Page.RollBackTransaction(sender)
                    bHaveRedirectUrl = False
                    Me.Page.ErrorOnPage = True
                    
                    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                Finally
                    DbUtils.EndTransaction()
                End Try
                
                ' The redirect stays outside the Try because Response.Redirect(url) ends the
                ' response by raising ThreadAbortException, which the Catch would otherwise report
                ' as an error.
                If bHaveRedirectUrl Then
                    Me.Page.ShouldSaveControlsToSession = True
                    
                    Me.Page.Response.Redirect(addUrl)
                    
                End If
                  
                        
            End Sub
        
        Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
        Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
            Catch ex As Exception
                
                Me.Page.ErrorOnPage = True
                
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
        
            End Try
        End Sub
        
#End Region  

#Region "Helper Methods"
        
        ''' <summary>
        ''' -1 means not yet counted. The getter counts through BaseApplicationsTable directly, not
        ''' through the overridable GetRecordCount with its column-limited table.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        Public Property TotalRecords() As Integer
            Get
                If _TotalRecords < 0 Then
                    _TotalRecords = JobApplicationSystem.Business.BaseApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                Return _TotalRecords
            End Get
            Set(Byval value As Integer)
                ' Setting the total also sets the page count when PageSize is positive. Example:
                ' 23 records at 10 per page gives 3 pages.
                If PageSize > 0 Then
                    TotalPages = CInt((Math.Ceiling((CDbl(value) / CDbl(PageSize)))))
                End If
                _TotalRecords = value
            End Set
        End Property
    
        Protected _TotalPages As Integer = -1
        Public Property TotalPages() As Integer
            Get
                If _TotalPages < 0 Then
                    ' Computed through TotalRecords, which may run a count query, and stored
                    ' through the setter.
                    Me.TotalPages = CInt((Math.Ceiling((CDbl(Me.TotalRecords) / CDbl(PageSize)))))
                End If
                Return _TotalPages
            End Get
            Set(Byval value As Integer)
                _TotalPages = value
            End Set
        End Property
        
        ''' <summary>
        ''' A plain field, kept neither in view state nor in session, so it lasts only for the
        ''' current request.
        ''' </summary>
        Protected _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(Byval value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        
        ''' <summary>
        ''' Carried between requests as XML through view state and, on first requests, through
        ''' session.
        ''' </summary>
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property
    
        ''' <summary>
        ''' Shadows the base property with a typed array over the same _DataSource field, so the
        ''' base class and this class see the same records.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord()
            Get
            
                Return CType(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord())
            End Get
            Set(ByVal value() As JobApplicationSystem.Business.ApplicationsRecord)
                Me._DataSource = value
            End Set
            
        End Property
        
        ''' <summary>
        ''' This and the other control properties below search the control tree by id on every
        ''' access, with nothing cached.
        ''' </summary>
        Public ReadOnly Property AddButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property ClearButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property CommitButton() As IThemeButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        
        Public ReadOnly Property Search() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Search"), TextBox)
            End Get
        End Property
        
        Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)
            End Get
        End Property
        
        
          ''' <summary>
          ''' Delegates to the page's EvaluateExpressions with this control as the context for
          ''' expressions in the URL.
          ''' </summary>
          Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
          End Function
          Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
          End Function
                  ''' <summary>
                  ''' Processes the URL only when AreAnyUrlParametersForMe finds parameters for this
                  ''' control. An expression in braces needs a selected row.
                  ''' </summary>
                  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
                    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
                  
                              
                    If (needToProcess) Then
                        Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
                        ' In this class GetSelectedRecordControl returns Nothing, so any URL for
                        ' this control that contains "{" raises Err:NoRecSelected unless a
                        ' subclass overrides it.
                        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                            ' Localization.
                            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                        End If
                        Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
                        If recCtl IsNot Nothing Then
                            rec = recCtl.GetRecord()
                        End If
                  
                        Return EvaluateExpressions(url, arg, rec, bEncrypt)
                    End If
                    Return url
                  End Function

                  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
                    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
                  
                              
                    If (needToProcess) Then
                        Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
                        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                            ' Localization.
                            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                        End If
                        Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
                        If recCtl IsNot Nothing Then
                            rec = recCtl.GetRecord()
                        End If
                  
                        ' Only the includeSession False case goes through the five-argument
                        ' overload with False.
                        If includeSession Then
                           Return EvaluateExpressions(url, arg, rec, bEncrypt)
                        Else
                           Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                        End If
                    End If
                    Return url
                  End Function
                  
              
      
        ' Get the selected record control (returning nothing if none is selected)
        Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow
              
          Return Nothing
      
        End Function
      
        ' Get an array of all selected record controls (returning an empty array if none are selected)
        Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()
              
          ' Returns an empty array typed as row controls, so DeleteSelectedRecords raises
          ' Err:NoRecSelected unless this is overridden.
          Return DirectCast((new ArrayList()).ToArray(GetType(SelectorTableControlRow)), SelectorTableControlRow())
      
        End Function
      
        ' Delete the selected records
        Public Overridable Sub DeleteSelectedRecords(Byval deferDeletion As Boolean)
              
            ' Deletes the selected rows either now or on the next SaveData. Having no selection
            ' raises a localized error before any row is touched.
            Dim recCtlList As SelectorTableControlRow() = GetSelectedRecordControls()
            
            ' Make sure that there is at least one selected record
            If recCtlList.length = 0 Then
                ' No selected record - Lokalise
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                  
            End If
              
            ' Loop on all selected record controls
            Dim recCtl As SelectorTableControlRow
            For Each recCtl In recCtlList
            
                ' Deferred deletion records the id and hides the row; new rows are only hidden,
                ' and AddNewRecords then drops them because they are not visible.
                If (deferDeletion) Then
                  If Not recCtl.IsNewRecord Then
                          
                    Me.AddToDeletedRecordIds(recCtl)
                          
                  End If
                recCtl.Visible = False
                        
              Else
                
                  ' Immediate deletion happens in the database, and the flags make
                  ' Control_PreRender reload the list.
                  recCtl.Delete()
                
                      ' Setting the DataChanged to True results in the page being refreshed with the
                      ' most recent data from the database.  This happens in PreRender event
                      ' based on the current sort, search and filter criteria.
                      Me.DataChanged = True
                      Me.ResetData = True
                    
              End If
            Next
          
        End Sub
      
        ' Get the array of record controls (i.e. SelectorTableControlRow objects)
        Public Overridable Function GetRecordControls() As SelectorTableControlRow()
      
            ' Collects every control with the id SelectorTableControlRow below this control, one
            ' per repeater item.
            Dim recList() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")
            Dim recCtlList As New List(Of SelectorTableControlRow)()
            For Each recCtl As SelectorTableControlRow In recList
                recCtlList.Add(recCtl)
            Next recCtl
            Return recCtlList.ToArray()
        End Function
      
        ' Get the page that contains this user control (used to give access to page 
        ' specific properties and methods).
        Shadows Public ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                ' Typed access to the hosting page, used for decrypted URL parameters, resources
                ' and error flags.
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property
        
#End Region
             
        ' Holds the display value for the quick selector control to be displayed in a list view control.
        Private _QuickSelectorDisplayText As Dictionary(Of Integer, String)

        ' Return an item from the quick selector datasource for the
        ' repeater row passed in.  The formula passed in OR the DFKA column determines this.
        Public Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String

            ' This function needs to be called before th control values are saved to the session data.
            
            If (Me._QuickSelectorDisplayText Is Nothing) Then

                ' Built once per control instance, keyed by position in DataSource; later changes
                ' to DataSource do not rebuild it.
                Me._QuickSelectorDisplayText = New Dictionary(Of Integer, String)()
                Dim quickSelectorItem As String = ""
                Dim quickSelectorItemList As New List(Of String)()
                Dim dupItemList As New Dictionary(Of Integer, String)()

                For i As Integer = 0 To Me.DataSource.Length - 1
                    Dim rec As ApplicationsRecord = Me.DataSource(i)
                    quickSelectorItem = ""
                    ' Formula takes priority over DFKA, and an empty result falls back to the
                    ' IndexField value.
                    If Me.Page.Request("Formula") <> "" Then
                        quickSelectorItem = BaseFormulaUtilsGEN.EvaluateFormula(Me.Page.GetDecryptedURLParameter("Formula"), rec)
                    ElseIf Me.Page.Request("DFKA") <> "" Then
                        Dim c As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))
                        quickSelectorItem = rec.GetValue(c).ToString()
                    End If
                    If quickSelectorItem = "" AndAlso Me.Page.Request("IndexField") <> "" Then
                        Dim c As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                        quickSelectorItem = rec.GetValue(c).ToString()
                    End If
                    Me._QuickSelectorDisplayText.Add(i, quickSelectorItem)
                    ' When an IndexField is given and a text repeats, every row with that text
                    ' gets its index value added. Example: rows 0 and 2 both "Smith" with ids 4
                    ' and 9 become "Smith (4)" and "Smith (9)".
                    If Me.Page.Request("IndexField") <> "" Then
                        If quickSelectorItemList.Contains(quickSelectorItem) Then
                            ' If a display value is repeated, fetch the Index Field for the matching row,
                            ' and add in that value in parenthesis.
                            For Each kvp As KeyValuePair(Of Integer, String) In Me._QuickSelectorDisplayText
                                If kvp.Value = quickSelectorItem Then
                                    Dim c As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                                    Dim uniqueID As String = CType(Me.DataSource(kvp.Key), PrimaryKeyRecord).GetValue(c).ToString()
                                    If uniqueID <> "" Then
                                        ' The annotated texts go into a separate dictionary,
                                        ' leaving the plain texts in place so later duplicates
                                        ' still match; rows with an empty id keep the plain text.
                                        If dupItemList.ContainsKey(kvp.Key) Then
                                            dupItemList.Item(kvp.Key) = kvp.Value & " (" & uniqueID & ")"
                                        Else
                                            dupItemList.Add(kvp.Key, kvp.Value & " (" & uniqueID & ")")
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            quickSelectorItemList.Add(quickSelectorItem)
                        End If
                    End If
                Next
      
                ' Iterate through the dupItemList and update quickSelectorDisplayText with the text containing unique ID
                Dim dupEnum As Dictionary(Of Integer, String).Enumerator = dupItemList.GetEnumerator()
                ' Annotations are applied after the loop, replacing the plain text for each
                ' duplicated row.
                While dupEnum.MoveNext()
                    Me._QuickSelectorDisplayText(dupEnum.Current.Key) = dupEnum.Current.Value
                End While
                
            End If
            ' The row is found by reference identity; if it is not found, index stays 0 and the
            ' first row's text is returned.
            Dim index As Integer = 0
            For i As Integer = 0 To Me.DataSource.Length - 1
                If Me.DataSource(i) Is row.DataSource Then
                    index = i
                End If
            Next
            
            Return Me._QuickSelectorDisplayText(index)
            
        End Function
        
    End Class ' BaseSelectorTableControl
    
End Namespace
