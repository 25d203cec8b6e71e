' Drives a paged, searchable quick-selector grid over Education records inside an ASP.NET page.
' Init restores search text, sort order and paging from session, and Load wires the pagination and
' button handlers. PreRender, inside a database transaction, calls LoadData and then DataBind
' whenever a refresh, a data change or a reset calls for it. LoadData builds the join filter,
' where clause and sort order, fetches one page and prepends blank rows for unsaved new records,
' and DataBind hands each record and its preserved UI values to a repeater row. The IndexField,
' Formula, DFKA, Mode, dependOnField and dependOnVal URL parameters choose the searched and
' displayed columns, the extra filter and which buttons show, while paging, sort and pending
' deletions travel between requests through both session and view state.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses.Resources

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Education_QuickSelector

''' <summary>
''' Base for the quick selector grid: its rows are SelectorTableControlRow controls inside the
''' repeater named SelectorTableControlRepeater, and most members are Overridable so a subclass can
''' change the queries, the selection and the button setup.
''' </summary>
Public Class BaseSelectorTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Bound to EvaluateFormula, so code that takes a DataSource.EvaluateFormulaDelegate
        ''' evaluates formulas with this control set as the calling control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' Backing store for DeletedRecordIds: a comma-separated list of bracketed row ids such as
        ''' [12],[40], or Nothing when no deletion is pending.
        ''' </summary>
        Private _DeletedRecordIds As String

        #Region "Section for Search functionality."

    ''' <summary>
    ''' Init runs before view state and posted values are applied, so the values set here are
    ''' defaults that LoadViewState and the posted data can replace. The search text is restored
    ''' only on a first request; on a postback the text box keeps what the browser sent.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    ' Setup the filter and search events.
    

        If Not Me.Page.IsPostBack Then
          
          Dim searchText As String = ""
          ' Session holds the search text from an earlier request of this control; the placeholder
          ' hint is treated as empty below, so it never becomes a real filter.
          If Me.InSession(Me.Search) Then
            searchText = Me.GetFromSession(Me.Search)
          End If
          
          ' Both the literal hint and the localized Txt:SearchForEllipsis resource are compared
          ' case-insensitively, so either placeholder value is cleared instead of being searched
          ' for.
          If StringUtils.InvariantEquals(searchText, "Search for", true) Or StringUtils.InvariantEquals(searchText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), true) Then
            searchText = ""
          End If
          
          If searchText <> "" Then
            Me.Search.Text = searchText
          End If

        End If
        
        ' A sort order saved in session as XML wins; otherwise a fresh default order is built and,
        ' if it has no items, filled from the URL.
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(true, false)
            'Check if it is a report and try to apply the sort order
            If Me.CurrentSortOrder.Items.Length = 0 Then
                ' With no saved sort, the grid sorts by the Formula or DFKA columns from the URL,
                ' or, failing those, by the IndexField column. Example: DFKA naming a column C and
                ' no Formula sorts by C ascending; with neither parameter but IndexField naming K,
                ' it sorts by K.
                Dim columns As ColumnList = Me.GetColumnListFromURLParameters(false, true)
                If columns.Count = 0 Then
                    columns = Me.GetColumnListFromURLParameters(true, false)
                End If
                
                ' Column types are compared by their ToString names. Every other column is added
                ' ascending, in list order.
                For Each col As BaseColumn In columns
                    'if the column is a large string then sorting might not be supported by the provider
                    If col.ColumnType.ToString() <> "Very_Large_String" AndAlso col.ColumnType.ToString() <> "Password" Then
                        Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
                    End If
                Next
            
            End If
            
        End If
            
        ' Setup default pagination settings.
        
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' Page size and page index default to 10 and 0 when session holds nothing; CInt throws if
        ' a stored value is not numeric.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

    End Sub

    ''' <summary>
    ''' Load runs after view state and posted values are restored, so the search text saved to
    ''' session here is what the user last typed. Handlers are attached on every request because
    ''' AddHandler wiring does not survive between requests, and the click events themselves fire
    ''' after Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Setup the pagination events.
        SaveControlsToSession_Ajax()
          
           
          ' Each pagination handler only changes PageIndex, PageSize or DisplayLastPage and sets
          ' DataChanged; the actual reload happens later in Control_PreRender.
          AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
          
           
           
           
          AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
          
           
           
           
          AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
          
           
           
           
          AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
          
           
           
           
          AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
          
           
           
        

        Dim initialScript As String = ""
                
                  initialScript = ""

        ' Setup the event handlers.
        
                  AddHandler Me.SearchButton.Click, AddressOf SearchButton_Click 
                
                  ' AddButton, ClearButton and CommitButton are theme buttons, so the click event
                  ' is taken from the Button each one wraps.
                  AddHandler Me.AddButton.Button.Click, AddressOf AddButton_Click
                
                  AddHandler Me.ClearButton.Button.Click, AddressOf ClearButton_Click
                
                  AddHandler Me.CommitButton.Button.Click, AddressOf CommitButton_Click
                

        ' Passes the localized placeholder and the search box's client id to the client function
        ' setSearchBoxText; the fixed key SearchSearchBoxText keeps the script to a single
        ' registration per response.
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & Search.ClientID & """);", True)
        
    End Sub
            
    ''' <summary>
    ''' Loads the data source.
    ''' </summary>
    Public Overridable Sub LoadData()

        ' Read data from database. Returns an array of records that can be assigned
        Dim recList() As EducationRecord
        ' Builds the filters, fetches one page and adds blank rows for records being created. Any
        ' failure is rethrown as a new Exception whose message joins the original message and its
        ' inner exception's message, with the original's inner exception as inner.
        Try
      
            ' If we are not loading the data source, then create a new DatabaseAccess.JoinFilter object.
            Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
  
            ' If we are not loading the data source, then create a new DatabaseAccess.WhereClause object.
            Dim where As WhereClause = Me.CreateWhereClause()
    
            
    If where IsNot Nothing Then
        ' A where clause with RunQuery set to False asks for no query: the grid shows only pending
        ' new rows, and both totals become 0, which BindPaginationControls turns into disabled
        ' Next and Last buttons.
        If where.RunQuery = false Then
            Dim records As New ArrayList(0)
            Me.DataSource = CType(records.ToArray(GetType(EducationRecord)), EducationRecord())
            Me.AddNewRecords()
            Me._TotalRecords = 0
            Me._TotalPages = 0
            Return
        End If
    End If
        
                
                   ' CreateOrderBy returns the CurrentSortOrder object itself, so any change made
                   ' to orderBy further down also changes the control's sort order.
                   Dim orderBy As BaseClasses.Data.OrderBy = Me.CreateOrderBy()
        
            ' Set any page size and page index before querying the data.
            
            Me.GetPageSize()
                    
            ' DisplayLastPage, set by the Last button or by the empty-page retry below, replaces
            ' PageIndex with the last page. Example: 25 matching records at PageSize 10 give
            ' Ceiling(2.5) = 3 pages, so PageIndex becomes 2. With no records, Ceiling(0) = 0
            ' gives PageIndex -1, which the range check below raises to 0.
            If Me.DisplayLastPage = true Then
                   
                ' Determine the total number of pages
                Dim listCount As Integer
                ' A negative _TotalRecords means no count is known for this request, so a fresh
                ' count runs with newly built filters; otherwise the known total is reused.
                If ( Me._TotalRecords < 0 ) Then
                    listCount = Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                Else
                    listCount = Me._TotalRecords
                End If
                Dim totalPages As Integer = CType(Math.Ceiling(CType(listCount, Double) / Me.PageSize), Integer)
                Me.PageIndex = totalPages - 1
            End If
            
            ' Ensure the current page is within the allowable range.
            If (Me.PageIndex < 0) Then           
                Me.PageIndex = 0
            End If
            
            ' A page size under 1 is raised to 1 before any records are fetched.
            If (Me.PageSize < 1) Then
                Me.PageSize = 1
            End If
        
            ' Add any new records.
            If Me.AddNewRecord > 0 Then
              ' While rows are being added, the database is not queried: the saved rows already on
              ' screen are rebuilt from their controls with their current records and preserved UI
              ' values, and AddNewRecords then prepends the blank rows.
              Dim recs As New ArrayList
              
                ' Add previously added records that are not yet saved.
              For Each row As SelectorTableControlRow In Me.GetRecordControls()
                                  
                ' Unsaved new rows are skipped here because AddNewRecords recreates them as blank
                ' records together with their preserved UI values.
                If Not row.IsNewRecord Then
                    row.DataSource = row.GetRecord()
                    row.GetUIData()
                    recs.Add(row.DataSource)
                    
                    ' UIData stays aligned with DataSource by index; DataBind later hands
                    ' UIData(i) to row i as PreviousUIData.
                    Me.UIData.Add(row.PreservedUIData())    
                    
                End If
                  
              Next
                  
              Me.DataSource = CType(recs.ToArray(GetType(EducationRecord)), EducationRecord())
            Else
                ' Load the data source.
                    
                recList = Me.GetRecords(joinFilter, where, orderBy, Me.PageIndex, Me.PageSize)
                Me.DataSource = recList
            End If
            
            ' An empty page, for example after a deletion or a Next click past the end, triggers
            ' one retry with DisplayLastPage set, which jumps to the last page. Because the flag
            ' is then True, the retry cannot recurse again, and it calls AddNewRecords itself,
            ' which is why this call exits at once.
            If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then

                ' No newly created records.
                
                Me.DisplayLastPage = True                    
                Me.LoadData()
                Exit Sub
                
            Else
                ' Add any new created records.
                Me.AddNewRecords()
            End If
            
      
        
        Catch ex As Exception
            ' The combined text carries the underlying cause into the alert that Control_PreRender
            ' shows.
            Dim errMsg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                errMsg &= " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(errMsg, ex.InnerException)
        
        End Try
  
    End Sub
    
        ' Get the records, using the following method. 
        '    Override this method in EducationRecordControl
        '    if the DataSource needs to be set to a specific set of records.

    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()
    
        ' The URL-derived column list (IndexField, Formula and DFKA columns) decides the query
        ' shape. If the list is empty or holds the primary key, a normal full-record fetch runs
        ' using the control's own PageIndex and PageSize; otherwise only those columns are
        ' selected from a new EducationTable, and the pageIndex and pageSize arguments are used.
        Dim dfkaColumnList As ColumnList = New ColumnList()            
        dfkaColumnList = GetColumnListFromURLParameters(True, True)
        If dfkaColumnList.Count = 0 OrElse dfkaColumnList.HasPrimaryKey Then
            Return BaseEducationTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
        Else
            Dim selTable As EducationTable = New EducationTable()
            selTable.SelectedColumns.Clear()
            selTable.SelectedColumns.AddRange(dfkaColumnList)
            ' Foreign key expansion is switched off for this column-restricted query; when orderBy
            ' is the control's CurrentSortOrder, the setting stays on it afterwards.
            orderBy.ExpandForeignKeyColums = false
            Dim list As ArrayList = selTable.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(list.ToArray(GetType(EducationRecord)), EducationRecord())
        End If
    End Function

    ''' <summary>
    ''' Counts with the same branching as GetRecords, so the total matches what that query returns
    ''' across all pages.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer
        Dim dfkaColumnList As ColumnList = New ColumnList()            
        dfkaColumnList = GetColumnListFromURLParameters(True, True)
        If dfkaColumnList.Count = 0 OrElse dfkaColumnList.HasPrimaryKey Then
            Return BaseEducationTable.GetRecordCount(join, [where])
        Else
            Dim selTable As EducationTable = New EducationTable()
            selTable.SelectedColumns.Clear()
            selTable.SelectedColumns.AddRange(dfkaColumnList)
            Return CInt(selTable.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing))
        End If
    End Function
    
     ' Get the columns list from the DisplayFieldWhereField and DisplayFieldFormatString URL Parameters
    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList
        ' Returns Education columns named by URL parameters, without duplicates and in the order
        ' found. The first flag adds the IndexField column; the second adds the columns a Formula
        ' refers to, or the DFKA column only when Formula is absent. Names that match no column
        ' are skipped. Example: IndexField naming A and a Formula using A and B, with both flags
        ' True, give [A, B].
        Dim retColumnList As ColumnList
        Dim indexFieldQueryStringValue As String = ""
        Dim formulaQueryStringValue As String = ""
        Dim DFKAQueryStringValue As String = ""
        retColumnList = New ColumnList()

        ' A parameter is decrypted only when it is present and non-empty in the request; otherwise
        ' its value stays empty and adds no column.
        If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
            indexFieldQueryStringValue = Me.Page.GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
            formulaQueryStringValue = Me.Page.GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
            DFKAQueryStringValue = Me.Page.GetDecryptedURLParameter("DFKA")
        End If

        If includeIndexFieldParameter = True AndAlso indexFieldQueryStringValue <> "" Then
            Dim col As BaseColumn = BaseEducationTable.GetColumnByName(indexFieldQueryStringValue)
            If col IsNot Nothing AndAlso retColumnList.Contains(col) = False Then
                retColumnList.Add(col)
            End If
        End If
        If includeFormulaAndDFKAParameter Then
            If formulaQueryStringValue <> "" Then
                For Each col As BaseColumn In Utils.MiscUtils.GetFormulaFieldList(formulaQueryStringValue, EducationTable.Instance.TableDefinition)
                    If col IsNot Nothing AndAlso retColumnList.Contains(col) = False Then
                        retColumnList.Add(col)
                    End If
                Next
            ElseIf DFKAQueryStringValue <> "" Then
                Dim col As BaseColumn = BaseEducationTable.GetColumnByName(DFKAQueryStringValue)
                If col IsNot Nothing AndAlso retColumnList.Contains(col) = False Then
                    retColumnList.Add(col)
                End If
            End If
        End If
        Return retColumnList
    End Function
    
    Public Overrides Sub DataBind()

    
        ' The DataBind method binds the user interface controls to the values from the data source record.
        ' This method calls the Set methods for each column in the table.

        MyBase.DataBind()

        ' Session copies of the search, sort, paging and deletions are removed once the control
        ' binds, so they carry state across one round trip and do not linger.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
                     
            Return
        End If

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel
        Dim recCtl As SelectorTableControlRow
        Dim rep As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), Repeater)
        if rep Is Nothing then return
        rep.DataSource = Me.DataSource
        rep.DataBind()
        
        
        ' Rows are bound by position: repeater item i receives DataSource(i) and, when present,
        ' UIData(i).
        Dim index As Integer = 0
        For Each repItem As RepeaterItem In rep.Items
          
          ' Loop through all rows in the table, set its DataSource and call DataBind().
          recCtl = CType(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow) 
          recCtl.DataSource = Me.DataSource(index)
          If Me.UIData.Count > index Then
            recCtl.PreviousUIData = Me.UIData(index)
          End If
          recCtl.DataBind()
          
                  
          ' Rows whose ids are in DeletedRecordIds stay bound but hidden until SaveData deletes
          ' them.
          recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
          index += 1
          
        Next

        ' setup the prefix, postfix text for the search button
        
        Me.SetSearch()
        
        ' add the ajax handler (if necessary)
        
        Me.SetSearchButton()
        ' SetSearchButton through SetCommitButton are empty in this class; subclasses can override
        ' them to configure the buttons after binding.
        Me.SetAddButton()
        Me.SetClearButton()
        Me.SetCommitButton()

   
        Me.SetFormulaControls()

' The Mode URL parameter picks the buttons: Commit shows only in FieldFilterMultiSelection mode
' and Add only in FieldValueSingleSelection mode, so any other or missing mode hides both.
If Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
    Me.CommitButton.Visible =  False
    
End If

If Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
    Me.AddButton.Visible =  False
    
End If
        ' Register the javascript functions which clear (ClearSelection jsMethod) and commit (CommitSelection jsMethod) 
        ' the line selected for the quick selector grid
        RegisterJSClearSelection()
        RegisterJSCommitSelection()
    
    End Sub
    
    Public Overridable Sub SetFormulaControls()
           
        
    End Sub
    
    Public Overridable Sub RegisterPostback()
    End Sub
        
    
    ''' <summary>
    ''' Evaluates the formula.
    ''' </summary>
  ''' <param name="formula">The formula.</param>
  ''' <param name="dataSourceForEvaluate">The data source to Evaluate</param>
  ''' <param name="variables">The variables needed within the formula(optional).</param>
    ''' <returns>The value of the formula.</returns>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

      ' A FormulaEvaluator is created when none is passed; a passed one has its variables cleared
      ' first, so values from an earlier evaluation do not carry into this one.
      If(e is Nothing) Then
                e = New FormulaEvaluator(Nothing)
        End If

        e.Variables.Clear()

        
        If Not variables Is Nothing Then
            For Each kvp As KeyValuePair(Of String,Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If        
        ' The evaluator sees the given record, which the shorter overloads pass as Nothing, and
        ' this control as its caller.
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
  
        Dim objVal As Object = e.Evaluate(formula)
        
        ' A Nothing result becomes an empty string. A format is applied only when the formula is
        ' empty or does not call Format( itself. Example: with a format and a formula without
        ' Format(, the result is BaseFormulaUtilsGEN.Format(value, format); otherwise it is
        ' ToString().
        If objVal Is Nothing Then
            Return ""
        Else

            If Not String.IsNullOrEmpty(format) Then 
                If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then                
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(objVal, format)
                End If
            End If
            
            Return objVal.ToString()
            
        End If
       End Function

    ''' <summary>
    ''' Each shorter overload fills its missing arguments with Nothing, and includeDS with True
    ''' where it is absent, then calls the six-argument version.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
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
    ''' Empties the current order, then replaces it with the session copy or a fresh default, and
    ''' returns to page 0. Unlike Init, it adds no sort columns taken from the URL.
    ''' </summary>
    Public Overridable Sub ResetControl()
        
        ' Reset the sorting state.
        Me.CurrentSortOrder.Reset()

        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(true, false)
        End If
        
    
        
        ' Reset the Pagination controls to display the first page results.
        Me.PageIndex = 0
        
            End Sub

    ''' <summary>
    ''' Resets the pagination control.
    ''' </summary>
    Public Overridable Sub ResetPageControl()        
        
        ' Reset the Pagination controls to display the first page results.
        Me.PageIndex = 0
            End Sub

    ''' <summary>
    ''' Page numbers show 1-based, and the current page reads 0 when the page holds no records.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()
        
        ' Setup the pagination controls.

        ' Bind the buttons for Pagination.

        If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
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

        ' A negative _TotalPages means the count is not known, so Last and Next stay enabled; 0
        ' means no results, so both are disabled; otherwise both are disabled on the final page.
        ' Example: 3 pages and PageIndex 2 disable Next and Last. First and Previous depend only
        ' on whether PageIndex is 0.
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            If Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = True
            End If
        End If
        
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            If Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = True
            End If
        End If
       
        If Me.PageIndex = 0 Then
            Me.Pagination.PreviousPage.Enabled = False
        Else
            Me.Pagination.PreviousPage.Enabled = True
        End If
               
    End Sub
    
         ' Save all records.
         ' Actions performed by this method are:
         ' 1.  Deletes records scheduled for deletion and subtables to be deleted (optional).
         ' 2.  Validates data
         ' 3.  Saves data to the database
         ' 4.  Refreshes the data in the controls.

    Public Overridable Sub SaveData()
    
        ' Validate the data.  This calls the Validate event handler each control.
    
        For Each recControl As SelectorTableControlRow in Me.GetRecordControls
              ' Rows listed for deletion are deleted instead of saved, and hidden rows that are
              ' not listed are skipped.
              If Me.InDeletedRecordIds(recControl) Then
                  recControl.Delete()
              Else
                  If recControl.Visible Then
                      recControl.SaveData()
                  End If
              End If
        Next
  
        ' DataChanged and ResetData make Control_PreRender reload from the database; ResetData
        ' also stops AddNewRecords from recreating blank rows on that reload.
        Me.DataChanged = True
        Me.ResetData = True
       
        ' After saving, every row counts as existing and the pending-deletion list is emptied, so
        ' the same rows are not inserted or deleted a second time.
        For Each recControl As SelectorTableControlRow In GetRecordControls()        
              recControl.IsNewRecord = false
        Next
        Me.DeletedRecordIds = Nothing
    End Sub

            ' Create a filter which will join all the tables in the database for this page
    '
    ' This Function is called from the LoadData Function 
    ' to load the DataSource of the data control 
    ' It is called to get the definition of the filter to join all the tables
    ' Override this Function to set the filter definition yourself
    ' The auto-generated code in this file calls the generated method to build a filter
    ' which joins all tables as defined in the database
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        ' An empty compound filter, so queries join no other tables unless a subclass overrides
        ' this.
        Dim retFilter As CompoundFilter = new CompoundFilter()
    
         


        Return retFilter
    End Function

    ' Create the OrderBy object
    Public Overridable Function CreateOrderBy() As OrderBy
        ' The same object as CurrentSortOrder is returned, not a copy.
        Return  Me.CurrentSortOrder
    End Function
        
    ' Create a where clause for the primary database table, Education
    ' This Function is called from the LoadData Function to load the 
    ' DataSource of the data control. Returns a sub-class of the DatabaseAccess.WhereClause class
    ' Override this Function to define the where clause; the auto-generated code
    ' in this file calls the generated methods to construct a default where clause
    ' for the current database table.
    ' If you would like the data control to load an empty DataSource, just define 
    ' the function to return Nothing; that is, Return Nothing.
    ' If you want to specify a join filter for your database, you must 
    ' override/define the CreateCompoundJoinFilter() method/function.
    Public Overridable Function CreateWhereClause() As WhereClause
        ' InnerFilter on the shared EducationTable instance is cleared first, so a filter set
        ' earlier does not carry into this clause.
        EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
    
        Dim foundPrimaryKey As Boolean = False
        ' Compose the WHERE clause consiting of:
        
        ' Form-Based Search Filter.
        
                If Utils.MiscUtils.IsValueSelected(Me.Search) Then
                  
                    ' The search text is cleaned before use: the placeholder, or text that starts
                    ' with it, becomes empty; a leading ... is removed; a trailing ... is removed
                    ' along with the partial word before it. Example: ...quick brown fo... becomes
                    ' quick brown fo and then quick brown. Text whose only whitespace, if any, is
                    ' at position 0 keeps its last word.
                    If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                  
                      Me.Search.Text = ""
              
                    ElseIf Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                  
                      Me.Search.Text = ""
              
                    Else
                        If Me.Search.Text.StartsWith("...") Then
                            Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
                        End If
                       
                        If Me.Search.Text.EndsWith("...") Then
                      
                            Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)
                            Dim lastSpace As Integer = Me.Search.Text.Length - 1
                            While lastSpace > 0 AndAlso Not Char.IsWhiteSpace(Me.Search.Text.Chars(lastSpace))
                                lastSpace -= 1
                            End While
                            If lastSpace > 0 Then
                                Me.Search.Text = Me.Search.Text.Substring(0, lastSpace)
                            End If
                        End If                                         
                    End If
              
                    Dim formCtlValue As String = Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search))
                 
                    ' The value is checked again because the cleanup above may have emptied it.
                    If Utils.MiscUtils.IsValueSelected(Me.Search) Then
                
                        Dim formSearchWC As WhereClause = New WhereClause()
            
                        ' Search runs over the Formula or DFKA columns, else the IndexField
                        ' column; each column adds a case-insensitive Contains test joined by OR,
                        ' and the whole group is ANDed into the clause.
                        Dim searchColumns As ColumnList = Me.GetColumnListFromURLParameters(False, True)
                        If searchColumns.Count = 0 Then
                            searchColumns = Me.GetColumnListFromURLParameters(True, False)
                        End If
                        For Each col as BaseColumn In searchColumns
                                formSearchWC.iOR(col, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.Search, Me.GetFromSession(Me.Search)), True, False)
                        Next

                        wc.iAND(formSearchWC)
                
                    End If
                End If
        'Add additional where clause if dependOnField is defined in the query string
        '
        'e.g. If dependOnField=Country and dependOnVal=USA in query string, we add  " AND Country = 'USA' " to the where clause
        '
            If Not String.IsNullOrEmpty(Me.Page.Request("dependOnField")) Then
                ' Both values are decrypted before use, and a column name that matches nothing
                ' adds no filter.
                If Me.Page.Request("dependOnVal") IsNot Nothing Then
                    Dim col As BaseColumn = BaseEducationTable.GetColumnByName(Me.Page.GetDecryptedURLParameter("dependOnField"))                    
                    If col IsNot Nothing Then
                        Dim dependOnWC As WhereClause = New WhereClause(col, BaseFilter.ComparisonOperator.EqualsTo, Me.Page.GetDecryptedURLParameter("dependOnVal"))
                        wc.iAND(dependOnWC)
                    End If
                End If
            End If
        Return wc
    End Function
    
    ' Create a where clause for the primary database table, Education
    ' This Function is called from the auto completion list
    ' to build the filter for the typed search text. Returns a sub-class of the DatabaseAccess.WhereClause class
    ' Override this Function to define the where clause; the auto-generated code
    ' in this file calls the generated methods to construct a default where clause
    ' for the current database table.
    ' If you want to specify a join filter for your database, you must 
    ' override/define the CreateCompoundJoinFilter() method/function.
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' Builds the type-ahead filter from the given text instead of the search box, and filters
        ' only when fromSearchControl is exactly Search.
        EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim foundPrimaryKey As Boolean = False
        
        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        
        
        ' Compose the WHERE clause consiting of:
        
       
        
        If Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search" Then
        
            Dim formSearchText As String = searchText
        
            ' The same trimming of ... as in the form search applies, followed by Trim. Example:
            ' abc de... becomes abc de and then abc.
            If searchText.StartsWith("...") Then
                formSearchText = searchText.Substring(3, searchText.Length - 3)
            End If
            
            If formSearchText.EndsWith("...") Then
                formSearchText = formSearchText.Substring(0, formSearchText.Length - 3)
             
                Dim lastSpace As Integer = formSearchText.Length - 1
                
                While lastSpace > 0 AndAlso Not Char.IsWhiteSpace(formSearchText.Chars(lastSpace))
                    lastSpace -= 1
                End While
              
                If (lastSpace > 0) Then
                    formSearchText = formSearchText.Substring(0, lastSpace)
                End If
                
            End If
            
            formSearchText = formSearchText.Trim()
                        
            ' Check If this control is set to 
            ' Return all records when search is blank.
            If Utils.MiscUtils.IsValueSelected(formSearchText) Then
                Dim formSearchWC As WhereClause = New WhereClause()
                
                ' In wordsstartingwithsearchstring mode, compared in lower case, a column matches
                ' when it starts with the text or contains the separator string followed by it;
                ' other modes use a plain Contains. Example from GetAutoCompletionList_Search:
                ' text Sci gives, for each column, Starts_With Sci OR Contains [^a-zA-Z0-9]Sci.
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
            
                    Dim displaySavingColumns As ColumnList = Me.GetColumnListFromURLParameters(False, True)
        
                    If displaySavingColumns.Count = 0 Then
                        displaySavingColumns = Me.GetColumnListFromURLParameters(True, False)
                    End If
                    For Each displaySavingColumn As BaseColumn In displaySavingColumns
                           formSearchWC.iOR(displaySavingColumn, BaseFilter.ComparisonOperator.Starts_With, formSearchText, True, False)
                          formSearchWC.iOR(displaySavingColumn, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formSearchText, True, False)
                  
                    Next
              
                Else
                    Dim searchColumns As ColumnList = Me.GetColumnListFromURLParameters(False, True)
        
                    If searchColumns.Count = 0 Then
                        searchColumns = Me.GetColumnListFromURLParameters(True, False)
                    End If
                    For Each searchColumn As BaseColumn In searchColumns
                        formSearchWC.iOR(searchColumn, BaseFilter.ComparisonOperator.Contains, formSearchText, True, False)
                    Next
                    
                End If

                wc.iAND(formSearchWC)
      
            End If
            
                    
        End If
        Return wc
    End Function
    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()
        
        Dim resultList As ArrayList = New ArrayList()
        Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
           Dim wc As WhereClause = New WhereClause()
        
        Dim retArray As String()
        ' A count of 0 means 10; the fetch asks for page 0 with count rows and no sort order.
        If count = 0 Then
            count = 10 'Set default records count
        End If

           wc = Me.CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

           Dim recList() As EducationRecord = BaseEducationTable.GetRecords(joinFilter, wc, Nothing, 0, count, count)
        
           Dim rec As EducationRecord = Nothing
        Dim textValue As String = ""
        For Each rec In recList            
            If resultList.Count >= count Then
                Exit For
            End If
            
        Next              

        ' The list is sorted and copied into a string array; an empty list yields a zero-length
        ' array, since New String(-1) {} has no elements.
        resultList.Sort()
        
         retArray = New String(resultList.Count - 1) {}
             Array.Copy(resultList.ToArray(), retArray, resultList.Count)
             Return retArray
    End Function


    
    
    ' This format is suitable for AJAX search suggestions
    '
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' Same as the eight-argument overload with stripHTML False.
        Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function

    ' Overloaded function which allows stripping of HTML from the results
    ' This format is suitable for AJAX search suggestions
    '
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' Strip HTML tags if requested
        If stripHTML Then
            ' HTML is turned into plain text before matching, so tags do not count toward
            ' positions or lengths.
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        Dim matchIndex As Integer
        ' matchIndex is where the prefix first occurs in the item, compared in upper case in the
        ' current culture, or -1 when it does not occur.
        matchIndex = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim suggestion As String = ""
        Dim wordsSearch As Boolean = False
        Dim retVal As Boolean = False

        ' In word-start mode, an item not beginning with the prefix is searched with a regex made
        ' of the separator string, used as a pattern, plus the escaped prefix; a hit marks a word
        ' match. If the character at matchIndex is not a space, a second pattern with \S* in front
        ' moves matchIndex back to the start of the non-space run holding the separator.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not matchIndex = 0 Then

            Dim objRegex As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If objRegex.IsMatch(resultItem) Then
                matchIndex = objRegex.Match(resultItem).Index
                wordsSearch = True
            End If

            If matchIndex >= 0 AndAlso resultItem.Chars(matchIndex).ToString() <> " " Then
                
                 Dim objRegex1 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If objRegex1.IsMatch(resultItem) Then
                matchIndex = objRegex1.Match(resultItem).Index
                wordsSearch = True
            End If
            
            
            End If
            
            
           

        End If

        ' Only items matching at the start, matching as a word, or any item in anywhereinstring
        ' mode give a suggestion; the display mode then picks which part of the item to show.
        If matchIndex = 0 Or wordsSearch = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                
                ' Beginning mode starts the suggestion at matchIndex, cut to whole words when
                ' longer than columnLength. Example in word-start mode: B.Sc Computer-Science with
                ' prefix Sci finds -Sci at 13, then \S* moves matchIndex to 5; with columnLength
                ' 20 the 16 characters left give Computer-Science.
                Dim objRegex As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    
                    
                If objRegex.IsMatch(resultItem) Then
                    matchIndex = objRegex.Match(resultItem).Index
                    wordsSearch = True
                End If
                
                End If
                
                             
                                        
             
                If Len(resultItem) - matchIndex <= columnLength Then
                    If matchIndex = 0 Then
                        suggestion = resultItem
                    Else
                        suggestion = resultItem.Substring(matchIndex)
                    End If
                Else
                    suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex, matchIndex + columnLength, StringUtils.Direction.Forward)
                End If

            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Middle mode: beforeAfterCharCount is columnLength / 2 rounded with Math.Round,
                ' so 30 gives 15. Short items show whole; matches near the end show the last
                ' columnLength characters; matches in the first half window show the start; others
                ' show a window from 15 before the match, e.g. 35 to 65 for a match at 50.
                Dim beforeAfterCharCount As Integer = CType(Math.Round(columnLength / 2), Integer)

                If Len(resultItem) <= columnLength Then
                    suggestion = resultItem
                ElseIf matchIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - matchIndex < beforeAfterCharCount Then
                    suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf matchIndex <= beforeAfterCharCount Then
                    suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - beforeAfterCharCount, matchIndex - beforeAfterCharCount + columnLength, StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' End mode moves matchIndex to the first whitespace after the end of the match, or to
                ' the end of the item. Up to columnLength characters ending there are shown.
                Dim objRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' endOfMatch is at least one past matchIndex, so the whitespace search always
                ' moves forward. Example: Bachelor of Science with prefix of and matchIndex 9: the
                ' match ends at 11, a space sits there, and with columnLength 20 the suggestion is
                ' Bachelor of.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchIndex + 1) Else endOfMatch = matchIndex + 1
                If objRegex.IsMatch(resultItem, endOfMatch) Then
                    matchIndex = objRegex.Match(resultItem, endOfMatch).Index
                Else
                    matchIndex = resultItem.Length
                End If

                If matchIndex > Len(resultItem) Then
                    matchIndex = Len(resultItem)
                End If

                If matchIndex <= columnLength Then
                    suggestion = resultItem.Substring(0, matchIndex)
                Else
                    suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - columnLength, matchIndex, StringUtils.Direction.Backward)
                End If
            End If

            ' Handle the case of different casing in the cut string.
            Dim indexInSuggestion As Integer = suggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            
            ' Cutting to whole words can drop the typed prefix; such suggestions are rejected with
            ' False instead of being shown without it.
            If indexInSuggestion < 0 Then
                Return False
            End If

            ' Handle multi-line text (TextArea)
            
            ' find the first CR or LF that appears after the match.
            
            Dim newLinePos1 As Integer = -1
                
            ' For multi-line values, the suggestion is narrowed to the line holding the match:
            ' first everything from the first CR LF or LF after the match is dropped.
            Dim stringRegex1 As System.Text.RegularExpressions.Regex = new System.Text.RegularExpressions.Regex("(" & Microsoft.VisualBasic.Constants.vbCrLf & "|" & Constants.vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                      
            If stringRegex1.IsMatch(suggestion, indexInSuggestion) Then
                newLinePos1 = stringRegex1.Match(suggestion, indexInSuggestion).Index
            End If
                
            If (newLinePos1 > -1) Then
                suggestion = suggestion.Substring(0, newLinePos1)
            End If
            
            
            ' find the first CR or LF that appears before the match.
            
            Dim newLinePos2 As Integer = -1
                
            ' RightToLeft makes the search run backwards from the match position, so it finds the
            ' nearest line break before the match.
            Dim stringRegex As System.Text.RegularExpressions.Regex = new System.Text.RegularExpressions.Regex("(" & Microsoft.VisualBasic.Constants.vbCrLf & "|" & Constants.vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                      
            If stringRegex.IsMatch(suggestion, indexInSuggestion) Then
                newLinePos2 = stringRegex.Match(suggestion, indexInSuggestion).Index
            End If
                
            If (newLinePos2 > -1) Then
                ' The match is taken again to skip its length, 2 for CR LF and 1 for LF, leaving
                ' the text after the break.
                suggestion = suggestion.Substring(newLinePos2 + stringRegex.Match(suggestion, indexInSuggestion).Length)
            End If

            ' Empty and duplicate suggestions are not added; True is returned only when a new
            ' entry went into resultList.
            If Not String.IsNullOrEmpty(suggestion) AndAlso Not resultList.Contains(suggestion) Then
                resultList.Add(suggestion)
                retVal = True
            End If
        End If
        Return retVal
    End Function
       
    Protected Overridable Sub GetPageSize()
        
        If Not Me.Pagination.PageSize.Text.Trim() = "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    
    End Sub
    ''' <summary>
    ''' Rebuilds the blank rows shown at the top of the grid. Unless ResetData is set, each visible
    ''' row still marked new is kept as a fresh blank EducationRecord with its preserved UI values.
    ''' Then AddNewRecord more blank records with empty UI data go in front. Example: AddNewRecord 2
    ''' and one unsaved row give three blank records with UI data {}, {} and the preserved values.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
        
        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()
  
        ' Loop though all the record control and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim rep As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), Repeater)
            if rep Is Nothing then return
            
            Dim recCtl As SelectorTableControlRow
            For Each repItem As RepeaterItem In rep.Items
            
                recCtl = CType(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
    
                ' Only add the record if this record is not deleted earlier.
                If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                    Dim rec As EducationRecord = New EducationRecord()
              
                   
                    
                    newUIDataList.Add(recCtl.PreservedUIData())    
                   
                    newRecordList.Add(rec)
                End If
            Next
        End If
    
        Dim index As Integer = 0
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New EducationRecord())
            
            newUIDataList.Insert(0, New Hashtable())
        Next
            
        ' Reset the AddNewRecord = 0 since have added all the new records in the list.      
        Me.AddNewRecord = 0
        
        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' New records go before the fetched ones, and UIData gets its matching entries at the
            ' front, keeping both lists aligned by index.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)
            
            Me.DataSource = CType(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
        End If
            
        If newUIDataList.Count > 0 Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If
    End Sub
               
    
        ''' <summary>
        ''' New rows are never listed. Others append their RecordUniqueId in brackets,
        ''' comma-separated. Example: ids 12 then 40 give [12],[40].
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
        
            If rec.IsNewRecord() Then
                Return
            End If
    
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If
        
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    
        End Sub
    
         ''' <summary>
         ''' Membership is a substring search for the bracketed id, so the brackets keep id 1 from
         ''' matching [12].
         ''' </summary>
         Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean
                
    
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    
        End Function
        
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        

  ''' <summary>
  ''' Client-side hint: focusing a box that shows the placeholder empties it and sets class
  ''' Search_Input; leaving it empty restores the placeholder with class Search_InputHint.
  ''' </summary>
  Public Overridable Sub SetSearch()
           

            
                   Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "') {this.value='';this.className='Search_Input';}")
          Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "';this.className='Search_InputHint';}")
             
                   
   End Sub


    ''' <summary>
    ''' This event handler is invoked after all the event handlers and before prerendering of the page.
    ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    
        ' PreRender runs after the click handlers, so the flags they set decide here whether to
        ' reload. LoadData and DataBind run inside a transaction only when the page has no error
        ' and it is a refresh or DataChanged or ResetData is set; an exception becomes a client
        ' alert, and EndTransaction always runs.
        Try
            DbUtils.StartTransaction

        
            Me.RegisterPostback

            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse 
                    Me.DataChanged OrElse 
                    Me.ResetData) Then
                        
                ' Reload the data from the database and update the UI.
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
    ''' Saves the filter controls and table control properties to the session.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        ' Writes the search text, paging and pending deletions to session for the next request,
        ' where Init reads them and DataBind clears them. The sort order is written only when it
        ' is a GeoOrderBy.
        MyBase.SaveControlsToSession()

              
        ' Save filter controls to values to session.        
          
        Me.SaveToSession(Me.Search, Me.Search.Text)
                
        ' Save table control properties to the session.
        If Not Me.CurrentSortOrder Is Nothing Then
        If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
          
        End If
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub
    
        ''' <summary>
        ''' On every Load, stores the search text under Search_Ajax and the page's app-relative path
        ''' under AppRelativeVirtualPath in session.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession("Search_Ajax", Me.Search.Text)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub
            
    ''' <summary>
    ''' Clears the session state associated with this web control.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        ' Removes the keys SaveControlsToSession writes, after the base class clears its own.
        MyBase.ClearControlsFromSession()

        
        ' Clear filter controls values from the state
        
        Me.RemoveFromSession(Me.Search)          
                    
        ' Clear table properties from the state.
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub
    
    ''' <summary>
    ''' Called when the view state needs to be loaded.
    ''' </summary>
    ''' <param name="savedState">The saved view state object which is using to load state.</param>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' On postback, replaces the defaults set in Init: the sort order is read from its XML, or
        ' a fresh default is used when none was saved.
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If

			
        Dim pageNumber As String
        Dim moreResult As String
        ' The pagination mode is read from the Text of a TextBox with id _Summary inside the
        ' Pagination control; the comparison is exact and case-sensitive.
        Dim infiScrollParentControl As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim ipageType As String = ""
        If Not infiScrollParentControl Is Nothing Then
            Dim paginationType As System.Web.UI.Control = infiScrollParentControl.FindControl("_Summary")
        
            If  Not paginationType Is Nothing Then
                if CType(paginationType, TextBox).Text.Equals("Infinite Pagination") Then
                    ipageType = "Infinite Pagination"                
                End If
                if CType(paginationType, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    ipageType = "Infinite Pagination Mobile"                
                End If
            End If
            
        End If

        ' In Infinite Pagination mode the page index is not restored; in the mobile infinite mode
        ' it restarts at 0 unless the query string contains InfiIframe. Page size and deletions
        ' are restored in every mode.
        If Not ipageType.Equals("Infinite Pagination") Then
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso ipageType.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0             
            End If
            
            pageNumber = CType(ViewState("Page_Index"), String)
            If pageNumber IsNot Nothing Then
                Me.PageIndex = CInt(pageNumber)
            End If
        End If
               
        moreResult = CType(ViewState("Page_Size"), String)
        If moreResult IsNot Nothing Then
            Me.PageSize = CInt(moreResult)
        End If
        
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
                
    End Sub

    ''' <summary>
    ''' This method is called by ASP.NET when the page state needs to be saved, just before page unload.
    ''' </summary>
    ''' <returns>The saved state that is assigned to the ViewState property of ASP.NET server control.</returns>
    Protected Overrides Function SaveViewState() As Object
        
        
        ' Save table control properties to the ViewState.
        If Not Me.CurrentSortOrder Is Nothing Then
            ' Sort, paging and deletions are written before the base saves, so they are part of
            ' the returned state that LoadViewState reads on the next postback.
            ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        
        Return MyBase.SaveViewState
    End Function
    Public Overridable Sub SetSearchButton() 
        
    End Sub
    
    Public Overridable Sub SetAddButton() 
        
    End Sub
    
    Public Overridable Sub SetClearButton() 
        
    End Sub
    
    Public Overridable Sub SetCommitButton() 
        
    End Sub
    
    ''' <summary>
    ''' Pagination handlers only change state and set DataChanged, and Control_PreRender then
    ''' reloads. A failure sets ErrorOnPage, which stops that reload, and shows the message as an
    ''' alert.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
        
        
            Me.PageIndex =  0
            
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
        
        
            ' LoadData turns DisplayLastPage into the last page index using the record count.
            Me.DisplayLastPage = true    
            Me.DataChanged = True
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
        
        
            ' Next has no upper bound here; a page past the end comes back empty, and LoadData
            ' then switches to the last page.
            Me.PageIndex =  Me.PageIndex + 1
            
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
        Me.PageSize = Pagination.GetCurrentPageSize()
        ' The page box is 1-based, so 3 becomes PageIndex 2; non-numeric text throws and is shown
        ' as an alert.
        Me.PageIndex = Integer.Parse(Pagination.CurrentPage.Text) - 1

        
        Catch ex As Exception
           Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub
    
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
        
            
            
        ' Set the PageIndex to the PageIndex - 1
        If Me.PageIndex > 0 Then
            ' On the first page, Previous changes nothing and sets no DataChanged, so no reload
            ' follows.
            Me.PageIndex = Me.PageIndex - 1
            Me.DataChanged = True
        End If
      
            
        Catch ex As Exception
           Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub
    
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          
        
            ' Searching only flags a reload; CreateWhereClause reads the search box when LoadData
            ' runs in Control_PreRender.
            Me.DataChanged = True
    
          
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub
    
    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
    
        ' Builds the URL of the Education add page, forwarding RedirectStyle and then Target,
        ' IndexField, Formula and DFKA as they appear in the request; tokens are evaluated first
        ' by this control and then by the page, before those parameters are appended.
        Dim addPageUrl As String = "../Education/Add-Education.aspx?TabVisible=False&SaveAndNewVisible=False"
        
        If Me.Page.Request("RedirectStyle") <> "" Then         
            addPageUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        
        Dim shouldRedirect As Boolean = True

        Dim changeLanguageTo As String = ""   

        Try
            DbUtils.StartTransaction
        
        
          addPageUrl = Me.ModifyRedirectUrl(addPageUrl, "",True)
          addPageUrl = Me.Page.ModifyRedirectUrl(addPageUrl, "",True)
'adding url parameters to add page url   
Dim paramList as string = "Target,IndexField,Formula,DFKA"
Dim paramSplit() as String = paramList.Split(","c)                
Dim parameters as string = ""
if paramSplit.length > 0 Then
    
    For Each param As String In paramSplit
      
        If Me.Page.Request(param)<>"" Then
            parameters &= "&" & param & "=" & Me.Page.Request(param)
        End If
    Next
    ' Example: Target=t and DFKA=d give &Target=t&DFKA=d, trimmed to Target=t&DFKA=d and joined
    ' with & because the URL already holds a ?.
    parameters = parameters.TrimStart("&"C)
 
    If addPageUrl.Contains("?") Then
        addPageUrl &= "&" & parameters
    Else
        addPageUrl &= "?" & parameters
    End If
                  
End If
        
        Catch ex As Exception
            
            ' On error the transaction is rolled back, no redirect happens and the message is
            ' shown as an alert.
            Me.Page.RollBackTransaction(sender)   
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
             
        Finally
            DbUtils.EndTransaction
        End Try
        
        ' The redirect happens only after EndTransaction, and ShouldSaveControlsToSession is set
        ' first so the page is told to save control state.
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(addPageUrl)
        End If        
        
    End Sub

    Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
          
        
          
           
         
        
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub

    Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
        
        
              
              
    
          
           
            
        Catch ex As Exception
            Me.Page.ErrorOnPage = True
    
           Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
           
        Finally
        End Try
    
    End Sub

      
                ''' <summary>
                ''' -1 means not yet counted; LoadData sets 0 when no query runs.
                ''' </summary>
                Protected _TotalRecords As Integer = -1
                ''' <summary>
                ''' Gets or sets the total number of records.
                ''' </summary>
                ''' <value>The total records.</value>
                Public Property TotalRecords() As Integer
                    Get
                        ' The getter counts once per instance, with fresh filters. The setter also
                        ' sets TotalPages when PageSize is positive: 25 records at PageSize 10
                        ' give Ceiling(2.5) = 3.
                        If Me._TotalRecords < 0 Then                          
                            Me._TotalRecords = BaseEducationTable.GetRecordCount(
                                Me.CreateCompoundJoinFilter(),
                                Me.CreateWhereClause())
                            
                         End If
                        Return Me._TotalRecords
                    End Get
                    Set(ByVal value As Integer)            
                        If Me.PageSize > 0 Then
                            Me.TotalPages = 
                                CInt(Math.Ceiling(value / Me.PageSize))
                        End If
                        Me._TotalRecords = value
                    End Set
                End Property
        
      
                Protected _TotalPages As Integer = -1
                ''' <summary>
                ''' Gets or sets the total number of pages.
                ''' </summary>
                ''' <value>The total pages.</value>
                Public Property TotalPages() As Integer
                    Get
                        If Me._TotalPages < 0 Then                          
                            ' Derived on first read from TotalRecords, which may itself run the
                            ' count.
                            Me.TotalPages = 
                                CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
                        End If
                        Return Me._TotalPages
                    End Get
                    Set(ByVal value As Integer)              
                        Me._TotalPages = value
                    End Set
                End Property
      
            
      
                Protected _DisplayLastPage As Boolean
                Public Property DisplayLastPage() As Boolean
                    Get
                        Return Me._DisplayLastPage
                    End Get
                    Set(ByVal value As Boolean)
                        Me._DisplayLastPage = value
                    End Set
                End Property
     
        
        Private _CurrentSortOrder As OrderBy = Nothing

        ''' <summary>
        ''' Gets or sets the CurrentSortOrder
        ''' </summary>
        ''' <value>The CurrentSortOrder.</value>
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the data source.
        ''' </summary>
        ''' <value>The data source.</value>
        Public Property DataSource() As EducationRecord()
            Get
                ' Typed view of the base control's _DataSource field, which LoadData and
                ' AddNewRecords replace as whole arrays.
                Return CType(Me._DataSource, EducationRecord())
            End Get
            Set(ByVal value() As EducationRecord)
                Me._DataSource = value
            End Set
        End Property
        
        ''' <summary>
        ''' Get AddButton recursively
        ''' </summary>
        Public ReadOnly Property AddButton as IThemeButton
            Get
                ' The buttons, pagination and search box are looked up by id on every access, not
                ' cached.
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
            End Get
        End Property
        
        ''' <summary>
        ''' Get ClearButton recursively
        ''' </summary>
        Public ReadOnly Property ClearButton as IThemeButton
            Get
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
            End Get
        End Property
        
        ''' <summary>
        ''' Get CommitButton recursively
        ''' </summary>
        Public ReadOnly Property CommitButton as IThemeButton
            Get
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
            End Get
        End Property
        
        ''' <summary>
        ''' Get Pagination recursively
        ''' </summary>
        Public ReadOnly Property Pagination as IPaginationModern
            Get
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        
        ''' <summary>
        ''' Get Search recursively
        ''' </summary>
        Public ReadOnly Property Search as System.Web.UI.WebControls.TextBox
            Get
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "Search"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        ''' <summary>
        ''' Get SearchButton recursively
        ''' </summary>
        Public ReadOnly Property SearchButton as System.Web.UI.WebControls.ImageButton
            Get
                return CType( Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        ''' <summary>
        ''' Token replacement is handed to the page's EvaluateExpressions, passing this control so
        ''' URL expressions can draw on it.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ''This function takes in a url string and replaces tokens
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        ' Work is done only when AreAnyUrlParametersForMe finds parameters for this control. Since
        ' GetSelectedRecordControl returns Nothing in this class, a URL containing { then raises
        ' the localized no-record-selected error unless a subclass supplies a selection.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As EducationRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If            
            Return EvaluateExpressions(url, arg, rec , bEncrypt)
        End If
        Return url
    End Function

   
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess = True) Then
            Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As EducationRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If    
            ' includeSession False is passed on to the five-argument overload; True uses the
            ' four-argument one.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec , bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End If
        Return url
    End Function
    
    
    Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow 
        
        Return Nothing
    
    End Function

    Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()
        
        ' An empty array of rows, so DeleteSelectedRecords raises its no-selection error unless
        ' this is overridden.
        Return CType(New ArrayList().ToArray(GetType(SelectorTableControlRow)), SelectorTableControlRow())

  
    End Function

    ''' <summary>
    ''' Deferred deletion lists the saved rows in DeletedRecordIds and hides every selected row,
    ''' leaving the database work to SaveData; immediate deletion deletes each row and flags a
    ''' reload.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As SelectorTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        For Each recCtl As SelectorTableControlRow In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                    
                    Me.AddToDeletedRecordIds(recCtl)
                    
                End If
                recCtl.Visible = false
            Else
                
                recCtl.Delete()
                
                ' Setting the DataChanged to True results in the page being refreshed with 
                ' the most recent data from the database.  This happens in PreRender event 
                ' based on the current sort, search and filter criteria.
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    ' Returns an array of all the SelectorTableControlRow found within the page on which this control appears.
    Public Overridable Function GetRecordControls() As SelectorTableControlRow()
    
        Dim recList As List(Of SelectorTableControlRow) = New List(Of SelectorTableControlRow)()
        ' Every control with id SelectorTableControlRow under this control is collected; the typed
        ' loop variable casts each one, so a control of another type with that id would throw.
        Dim recControls() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")

        For Each recControl As SelectorTableControlRow In recControls
                
            recList.Add(recControl)
                                
        Next

        Return recList.ToArray()
    End Function

    ''' <summary>
    '''  Gets a reference to the Page that this control is embedded within.
    ''' </summary>
    ''' <returns>Reference to the Page that embeds this control.</returns>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Returns the page as BaseApplicationPage, which supplies the decrypted URL
            ' parameters, expression evaluation and error flags used throughout.
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    
    ''' <summary>
    ''' Maps a DataSource index to its display text; built on the first GetQuickSelectorDisplayText
    ''' call and kept for the life of this instance.
    ''' </summary>
    Private _QuickSelectorDisplayText As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Gets the quick selector display text if the formula or DFKA are set for the UIControlIterator
    ''' and the index field is set also
    ''' </summary>
    Public Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String
        If Me._QuickSelectorDisplayText Is Nothing Then
            Me._QuickSelectorDisplayText = New Dictionary(Of Integer, String)()
            Dim DFKAStr As String = ""
            Dim DisplayFieldList As List(Of String) = New List(Of String)()
            Dim tempDict As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)()
            For i As Integer = 0 To DataSource.Length - 1
                DFKAStr = ""
                ' For each record the text comes from the Formula, else from the DFKA column, and
                ' falls back to the IndexField value when empty.
                If Me.Page.Request("Formula") <> "" Then
                    DFKAStr = JobApplicationSystem.Data.BaseFormulaUtilsGEN.EvaluateFormula(Me.Page.GetDecryptedURLParameter("Formula"), Me.DataSource(i))
                ElseIf Me.Page.Request("DFKA") <> "" Then
                    Dim col As BaseColumn = Me.DataSource(i).TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("DFKA"))
                    DFKAStr = Me.DataSource(i).GetValue(col).ToString()
                End If
                
                If DFKAStr = "" Then
                    If Me.Page.Request("IndexField") <> "" Then
                        Dim foreignCol As BaseColumn = Me.DataSource(i).TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))                    
                        DFKAStr = Me.DataSource(i).GetValue(foreignCol).ToString()
                    End If
                End If
                Me._QuickSelectorDisplayText.Add(i, DFKAStr)
                
                ' With IndexField set, repeated texts are told apart: when a text is seen again,
                ' every entry with that text, the current one included, gets its IndexField value
                ' in parentheses. Example: two rows reading Science with index values 4 and 9
                ' become Science (4) and Science (9). Suffixes wait in tempDict until after the
                ' loop, so comparisons use the plain text.
                If Me.Page.Request("IndexField") <> "" Then
                    If DisplayFieldList.Contains(DFKAStr) Then
                        For Each entry As KeyValuePair(Of Integer, String) In Me._QuickSelectorDisplayText
                            If entry.Value = DFKAStr Then
                                Dim col As BaseColumn = Me.DataSource(i).TableAccess.TableDefinition.ColumnList.GetByAnyName(Me.Page.GetDecryptedURLParameter("IndexField"))
                                                                
                                Dim indexValue As String = DirectCast(Me.DataSource(entry.Key), PrimaryKeyRecord).GetValue(col).ToString()
                                If indexValue <> "" Then
                                    If tempDict.ContainsKey(entry.Key) Then
                                        tempDict(entry.Key) = entry.Value & " (" & indexValue & ")"
                                    Else
                                        tempDict.Add(entry.Key, entry.Value & " (" & indexValue & ")")
                                    End If
                                End If
                            End If
                        Next
                    Else
                        DisplayFieldList.Add(DFKAStr)
                    End If
                End If

                
            Next
            
            For Each entry As KeyValuePair(Of Integer, String) In tempDict
                Me._QuickSelectorDisplayText(entry.Key) = entry.Value
            Next
        End If
        ' The row is found by reference equality with its DataSource record; if none matches, the
        ' text at index 0 is returned.
        Dim radioButtonIterator As Integer = 0
        For i As Integer = 0 To DataSource.Length - 1
            If DataSource(i) Is row.DataSource Then
                radioButtonIterator = i
            End If
        Next
        Return Me._QuickSelectorDisplayText(radioButtonIterator)
    End Function

        #End Region
    
End Class
    
    
End Namespace
