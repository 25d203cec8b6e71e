' Drives a mobile list of employment-history records, with an applicant filter, a sort dropdown, a
' search box and page-by-page scrolling. On a first visit, Init restores the filter, sort, search
' and page-size state from session. Load wires the button and pagination handlers. Those handlers
' mostly set PageIndex or DataChanged, so the real work happens in PreRender: it calls LoadData to
' build the WHERE clause, fetch one page and merge unsaved rows, and then DataBind to place that
' page into its own slot of an outer repeater. A second WHERE-clause overload, fed by session
' values, serves the search autocomplete, and FormatSuggestions trims each matched employer name
' into a short suggestion.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Show_EmploymentHistory_Table_Mobile

#End Region

#Region "Base Control Class"

''' <summary>
''' Every Set*, hook and Populate* member is Overridable, so a page-specific subclass can change
''' single steps without replacing LoadData or DataBind.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' AddressOf resolves to whichever EvaluateFormula overload matches the delegate's
        ''' signature, so data-source code can evaluate formulas in this control's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

        ' Page_Init event
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
#Region "Restore control state - PLEASE DO NOT REMOVE"

            ' Restore the state of the OrderSort dropdown
            If Not Me.Page.IsPostBack Then
                ' Restoring happens only on the first request; on postbacks the dropdown keeps its
                ' posted and view-state value, which must not be overwritten from session.
                Dim restoredValue As String = ""
                
                If Me.InSession(Me.OrderSort)
                    restoredValue = Me.GetFromSession(Me.OrderSort)
                End If
                
                If restoredValue <> "" Then
                    ' A one-item list holding the restored value gives SelectedValue a matching
                    ' item. PopulateOrderSort later clears and rebuilds the items and re-selects
                    ' this value through GetFromSession.
                    Me.OrderSort.Items.Add(New ListItem(restoredValue, restoredValue))
                    Me.OrderSort.SelectedValue = restoredValue
                End If
            End If

            ' Restore the state of the ApplicantIDFilter dropdown
            If Not Me.Page.IsPostBack Then
                Dim restoredValue As String = ""
                
                If Me.InSession(Me.ApplicantIDFilter)
                    restoredValue = Me.GetFromSession(Me.ApplicantIDFilter)
                    
                Else
                    ' When session holds nothing, the ApplicantID query-string parameter is read
                    ' through a URL formula, so a link can open the list already filtered to one
                    ' applicant.
                    restoredValue = Me.EvaluateFormula("URL(""ApplicantID"")")
                End If
                
                If restoredValue <> "" Then
                    Me.ApplicantIDFilter.Items.Add(New ListItem(restoredValue, restoredValue))
                    Me.ApplicantIDFilter.SelectedValue = restoredValue
                End If
            End If


            ' Restore the state of the SearchText textbox
            If Not Me.Page.IsPostBack Then
                Dim restoredValue As String = ""
                
                If Me.InSession(Me.SearchText)
                    restoredValue = Me.GetFromSession(Me.SearchText)
                End If
                
                ' An empty restored value leaves the search box as rendered, so no search
                ' condition is applied on the first load.
                If restoredValue <> "" Then
                    Me.SearchText.Text = restoredValue
                End If
            End If


#End Region

            ' The sort order is kept in session as XML. Without it, a fresh OrderBy is used, which
            ' LoadData passes as the ORDER BY.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If


            ' The page size comes from session with a default of "20". CInt throws if the stored
            ' text is not numeric.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))

        End Sub

        ' Page_Load event
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The applicant filter and search text are saved on every Load under fixed keys,
            ' together with the page path. This lets the autocomplete overload of
            ' CreateWhereClause, which gets no control tree, read the filter as of the last
            ' postback.
            SaveControlsToSession_Ajax()

            ' Handlers added with AddHandler are not kept between requests, so they are attached
            ' again on every Load, before the postback events fire.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click


            Dim cssclass As String = ""

            cssclass = ""

            ' The New and Menu buttons redirect; the Filter and Search buttons only set
            ' DataChanged, so the reload happens in PreRender.
            AddHandler Me.NewButton.Click, AddressOf NewButton_Click

            AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click

            AddHandler Me.MenuButton.Button.Click, AddressOf MenuButton_Click

            AddHandler Me.SearchButton.Button.Click, AddressOf SearchButton_Click


            ' A sort or filter change only marks the data as changed; LoadData then rebuilds the
            ' ORDER BY and WHERE clause from the controls' current values.
            AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

            AddHandler Me.ApplicantIDFilter.SelectedIndexChanged, AddressOf ApplicantIDFilter_SelectedIndexChanged


        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Builds DataSource for the current page. It checks the WHERE clause, resolves the page
        ''' index (including a jump to the last page), takes records either from the row controls or
        ''' from the database, and finally puts any pending new rows at the front.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' A clause whose RunQuery is False means no query should run. The table then shows
                ' only new rows, and zero totals make BindPaginationControls disable Next and
                ' Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                ' Call OrderBy to determine sort order defined by user clicking on Column headings.
                Dim orderBy As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' DisplayLastPage turns the record count into a zero-based index. For example, 45
                ' records with PageSize 20 give Ceiling(2.25) = 3 pages, so PageIndex becomes 2.
                ' Zero records give PageIndex -1, which the next step clamps to 0.
                If Me.DisplayLastPage Then
                    Dim totalCount As Integer
                    ' _TotalRecords starts at -1 and means "not counted yet"; a cached count
                    ' avoids a second COUNT query.
                    If _TotalRecords < 0 Then
                        ' Get the total number of records to be displayed.
                        totalCount = Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                    Else
                        totalCount = _TotalRecords
                    End If

                    Dim totalPageCount As Integer = CInt(System.Math.Ceiling(totalCount / Me.PageSize))
                    Me.PageIndex = totalPageCount - 1
                End If

                If (PageIndex < 0) Then
                    PageIndex = 0
                End If

                If (PageSize < 1) Then
                    PageSize = 1
                End If

                ' While new rows are being added, the table is rebuilt from its own row controls
                ' instead of the database, so values typed into existing rows survive the rebind.
                ' Rows already marked new are skipped here because AddNewRecords collects them.
                If (Me.AddNewRecord > 0) Then
                    ' Get the records entered by the user thus far.
                    Dim recordsToDisplay As New ArrayList()
                    For Each recTmp As EmploymentHistoryTableControlRow In Me.GetRecordControls()
                        If recTmp.IsNewRecord Then Continue For
                        ' GetRecord fetches the row's record, and GetUIData copies the posted
                        ' field values into it before it is displayed again.
                        recTmp.DataSource = recTmp.GetRecord()
                        recTmp.GetUIData()
                        recordsToDisplay.Add(recTmp.DataSource)
                        ' UIData is filled in the same order as recordsToDisplay; DataBind pairs
                        ' UIData(i) with record i.
                        Me.UIData.Add(recTmp.PreservedUIData())
                    Next
                    Me.DataSource = DirectCast(recordsToDisplay.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(join, wc, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' An empty page, for example after a narrower filter leaves PageIndex past the
                ' end, is retried once as the last page. On the second call DisplayLastPage is
                ' already True, which ends the recursion.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    ' The Return stops AddNewRecords from running a second time; the recursive
                    ' call already ran it.
                    LoadData()
                    Return
                End If

                ' Add records to the list if needed.
                Me.AddNewRecords()

            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The inner exception's message is added to the text. PreRender catches the
                ' exception and shows the text as a script alert.
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " + ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' The ColumnList is created empty here, so its Count is 0 and the query goes to the shared
        ''' EmploymentHistoryTable.GetRecords with the join, WHERE clause, sort and paging values.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()

            Dim selectList As ColumnList = New ColumnList()
            If selectList.Count = 0 Then
                ' Query the database (in the Application Tier) and return
                ' an array of record objects to be displayed on this page
                Return EmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            ' Otherwise, create a temporary table instance and configure the query based on the
            ' controls on the page.
            Dim tmpTable As New EmploymentHistoryTable
            tmpTable.SelectedColumns.Clear()
            tmpTable.SelectedColumns.AddRange(selectList)
            ' Expand the foreign key columns that are required in the query
            orderBy.ExpandForeignKeyColums = false

            Dim recordList As ArrayList = tmpTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

            ' Return the array of records

            Return DirectCast(recordList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
        End Function

        ''' <summary>
        ''' As in GetRecords, the newly created ColumnList is empty, so the count comes from
        ''' EmploymentHistoryTable.GetRecordCount with the same join and WHERE clause.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer

            Dim selectList As ColumnList = New ColumnList()
            If selectList.Count = 0 Then
                ' Query the database (in the Application Tier) and return
                ' the number of records within the database.
                Return EmploymentHistoryTable.GetRecordCount(join, where)
            End If

            ' Otherwise, create a temporary table instance and configure the query based on the
            ' controls on the page.
            Dim tmpTable As New EmploymentHistoryTable
            tmpTable.SelectedColumns.Clear()
            tmpTable.SelectedColumns.AddRange(selectList)
            ' Query the database (in the Application Tier) and return the number of records

            Return CInt(tmpTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        ' Populate the UI controls.
        Public Overrides Sub DataBind()
            ' Call the base class to ensure that the data is loaded in the recordcontrols
            If PageIndex = 0 Then
                MyBase.DataBind()
            End If

            ' The session copies of filter, sort and paging state were already read during Init.
            ' Removing them here stops a later first visit from restoring them again unless they
            ' are saved anew.
            Me.ClearControlsFromSession()

            ' When LoadData did not run or left no data, there is nothing to bind, and pagination
            ' and the filter dropdowns keep their current items.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Bind dropdown controls used for Foreign Key columns.
            Me.PreFetchForeignKeyValues()

            ' Pagination is bound before the rows because it only needs PageIndex, PageSize and
            ' the cached totals.
            Me.BindPaginationControls()

            Dim recCtl As EmploymentHistoryTableControlRow
            Dim rowIndex As Integer = 0

            Dim repeater As System.Web.UI.WebControls.Repeater = 
                CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"),System.Web.UI.WebControls.Repeater)
            If repeater Is Nothing Then
                Return
            End If
            
            ' The outer repeater is bound to placeholder items, at least 101 (0 To 100 inclusive),
            ' on the first page and for a page past its last item. Each outer item hosts one
            ' page's inner repeater, so continuous paging keeps earlier pages on screen.
            If Me.PageIndex = 0 OrElse Me.PageIndex >= repeater.Items.Count Then
                ' With PageIndex 0 the outer repeater gets 101 placeholders (0 To 100). With
                ' PageIndex 150 and only 101 items it is rebound with 151, so an item always
                ' exists at PageIndex.
                Dim dummyList As New List(Of Object)()
                For i As Integer = 0 To Math.Max(100, Me.PageIndex)
                    dummyList.Add(New Object())
                Next
                repeater.DataSource = dummyList
                repeater.DataBind()
            End If

            ' Each outer item holds its own inner repeater; only the one at PageIndex receives the
            ' current page's records.
            Dim repCtl As System.Web.UI.WebControls.Repeater = 
                CType(MiscUtils.FindControlRecursively(repeater.Items(Me.PageIndex),"EmploymentHistoryTableControlRepeater1"),System.Web.UI.WebControls.Repeater)
            repCtl.DataSource = Me.DataSource
            repCtl.DataBind()

            rowIndex = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In repCtl.Items

                ' Bind each record control to the corresponding record in the datasource.

                recCtl = CType(repItem.FindControl("EmploymentHistoryTableControlRow"),EmploymentHistoryTableControlRow)
                ' Rows are matched to records by position, which holds because the inner repeater
                ' was just bound to this same DataSource array.
                recCtl.DataSource = Me.DataSource(rowIndex)
                ' UIData may be shorter than DataSource, since only new or re-read rows have
                ' preserved UI values, so rows past its end bind from the record alone.
                If UIData.Count > rowIndex Then
                    recCtl.PreviousUIData = UIData(rowIndex)
                    End If
                recCtl.DataBind()
                ' Rows marked for deferred deletion stay in the tree but hidden, so SaveData can
                ' still find them and delete their records.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                rowIndex += 1
            Next


            ' The filter and sort dropdowns are rebuilt after the rows, and each keeps its
            ' selection from the posted value or session.
            Me.SetApplicantIDFilter()
            Me.SetApplicantIDLabel()
            Me.SetOrderSort()
            Me.SetSearchText()
            Me.SetSortByLabel()
            Me.SetNewButton()
            Me.SetFilterButton()
            Me.SetMenuButton()
            Me.SetSearchButton()

            ' setFormulaControls is in the custom page class.
            Me.SetFormulaControls()
        End Sub

        Public Overridable Sub SetFormulaControls()
            ' to be customized in the subclass
        End Sub
        
        ' Read Foreign Key columns from data source (beginning of page life cycle) and bind to the
        ' appropriate controls.
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(DataSource) Then
                Return
            End If

            ' The whole record array is handed over once, before any row binds, so the page has
            ' every ApplicantID in this page at hand.
            Me.Page.PregetDfkaRecords(EmploymentHistoryTable.ApplicantID, DataSource)
        End Sub

        ''' <summary>
        ''' This hook is empty here; PreRender calls it before any data is reloaded.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Sets up an evaluator and runs the formula. Variables are cleared first so a passed-in,
        ''' reused evaluator keeps no values from an earlier call. A Nothing result becomes "". A
        ''' non-empty format is applied only when the formula does not call Format( itself, so a
        ''' value is never formatted twice.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' Create a new evaluator if one is not passed in
            If e Is Nothing
                e = new FormulaEvaluator()
            End If

            ' setup the new evaluator
            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(kvp.Key, kvp.Value)
                Next
            End If

            e.DataSource = dataSourceForEvaluate

            e.CallingControl = Me


            Dim val As Object = e.Evaluate(formula)
            If val Is Nothing Then
                Return ""
            End If

            ' For example, a formula with no Format( call and a non-empty format string returns
            ' BaseFormulaUtilsGEN.Format of the value. A formula that already contains Format(
            ' returns val.ToString() unchanged.
            If Not System.String.IsNullOrEmpty(format) Then
                If System.String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If

            Return val.ToString()
        End Function

        ''' <summary>
        ''' Every shorter overload forwards to the six-argument version. When not given, includeDS
        ''' defaults to True and the evaluator to Nothing, which makes a new FormulaEvaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This overload evaluates without a data record; Control_Init uses it to read the
        ''' ApplicantID URL parameter.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Clears the filter, search and sort, then reloads the sort from session when one is
        ''' stored, so a session-held sort wins over the reset. It does not set DataChanged; the
        ''' caller decides whether to reload.
        ''' </summary>
        Public Overridable Sub ResetControl()
            
            Me.ApplicantIDFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            ' Reset empties the current OrderBy object itself. The branch below may then replace
            ' it with the session copy or a new default.
            Me.CurrentSortOrder.Reset()

            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Me.PageIndex = 0


        End Sub


        ''' <summary>
        ''' Only the page index is reset; filter, search and sort stay as they are.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Sets the page number and page size shown, and enables the arrows. CurrentPage shows a
        ''' 1-based number, or "0" when the page holds no stored records.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for EmploymentHistoryTableControlRepeater pagination.

            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If


            Me.Pagination.PageSize.Text = Me.PageSize.ToString()


            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' _TotalPages of -1 means not computed, so Last and Next stay enabled without a COUNT
            ' query. Zero disables them. Otherwise they turn off on the final page; for example,
            ' TotalPages 3 with PageIndex 2 disables both.
            If (_TotalPages<0) Then
                Me.Pagination.LastPage.Enabled = True
            Elseif (_TotalPages=0) Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            If (_TotalPages<0) Then
                Me.Pagination.NextPage.Enabled = True
            Elseif (_TotalPages=0) Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub

        ''' <summary>
        ''' Rows listed in DeletedRecordIds are deleted and visible rows are saved; hidden rows that
        ''' are not listed are skipped.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the UI to the DB
            For Each recCtl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
                If InDeletedRecordIds(recCtl)
                    recCtl.Delete()
                Else
                    If recCtl.Visible Then
                        recCtl.SaveData()
                    End If
                End If
            Next
            ' DataChanged and ResetData make PreRender reload from the database. ResetData also
            ' makes AddNewRecords skip collecting new rows from the controls.
            Me.DataChanged = True
            Me.ResetData = True

            For Each recCtl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
                ' After saving, no row counts as new, and the deletion list is emptied because
                ' those records are gone.
                recCtl.IsNewRecord = false
            Next
            Me.DeletedRecordIds = Nothing
        End Sub

        ''' <summary>
        ''' Returns an empty compound filter, so queries use no extra join; subclasses can override
        ''' this to add one.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            Dim join As New CompoundFilter
            
            Return join
        End Function

        ' ORDER BY Clause
        Public Overridable Function CreateOrderBy() As OrderBy
            ' Returns the same OrderBy object held in CurrentSortOrder, so changes made to the
            ' result by callers also change the control's sort.
            Return Me.CurrentSortOrder        
        End Function

        ' WHERE Clause
        Public Overridable Function CreateWhereClause() As WhereClause
			' The shared table Instance's InnerFilter is cleared before the clause is built, so no
			' inner filter set earlier on that instance applies to these queries.
			EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            Dim hasFilters As Boolean = False

            ' The applicant condition is an equality on ApplicantID. Its value comes from the
            ' dropdown, with the session copy as fallback.
            If MiscUtils.IsValueSelected(Me.ApplicantIDFilter) Then
                hasFilters = True
                wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.ApplicantIDFilter, Me.GetFromSession(Me.ApplicantIDFilter)), False, False)
            
            End If

            If MiscUtils.IsValueSelected(Me.SearchText) Then

                ' If the search box still holds the localized "search for…" prompt text, it is
                ' treated as empty. Clearing it makes the check at the inner IsValueSelected fail,
                ' so no search condition is added.
                If (Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                    Me.SearchText.Text = ""
                Else
                    ' A leading "..." left from a selected suggestion is removed, so "...Acme"
                    ' becomes "Acme".
                    If Me.SearchText.Text.StartsWith("...") Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                    End If

                    ' A trailing "..." is removed and then the partial last word is dropped. For
                    ' example, "Acme Widgets Inc..." becomes "Acme Widgets Inc"; scanning back
                    ' from index 15 stops at the space at 12, giving "Acme Widgets". If no
                    ' whitespace is found after index 0, the text is kept whole.
                    If Me.SearchText.Text.EndsWith("...") Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)

                        Dim searchLastIndex As Integer = Me.SearchText.Text.Length - 1
                        While searchLastIndex > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(searchLastIndex))
                            searchLastIndex -= 1
                        End While

                        If searchLastIndex > 0 Then
                            ' The text box itself is changed, so the user sees the trimmed search
                            ' text after the postback.
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, searchLastIndex)
                        End If

                    End If
                End If

                Dim searchVal As String = MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))
                ' The check is repeated because the trimming above may have emptied the box.
                If MiscUtils.IsValueSelected(Me.SearchText) Then

                    ' The searchable columns are combined with OR inside their own clause, which
                    ' is then ANDed with the applicant condition. For example, applicant 7 with
                    ' "Acme" gives ApplicantID = 7 AND (EmployerName contains "Acme").
                    Dim whereSearch As WhereClause = New WhereClause()
                    Dim colList As ColumnList = New ColumnList()
                    colList.Add(EmploymentHistoryTable.EmployerName, True)
                    For Each col As BaseColumn In colList
                        whereSearch.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)
                    Next
                    wc.iAND(whereSearch)

                End If

            End If


            Return wc


      End Function


      ''' <summary>
      ''' Builds the WHERE clause for autocomplete requests, which have no posted controls. The
      ''' applicant filter is read straight from session, and the search term is trimmed on a local
      ''' copy, so no control is changed.
      ''' </summary>
      Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
          EmploymentHistoryTable.Instance.InnerFilter = Nothing

          Dim wc As WhereClause = New WhereClause()
          '	Compose the WHERE clause consiting of:
          '	1. Static clause defined at design time.
          '	2. User selected search criteria.
          '	3. User selected filter criteria.
          Dim hasFilters As Boolean = False

          Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"),String)
          ' The session key joins the session id, the page path that SaveControlsToSession_Ajax
          ' stored, and the "ApplicantIDFilter_Ajax" suffix. The filter therefore follows the
          ' dropdown as of the last Load.
          Dim ApplicantIDFilterText As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & AppRelativeVirtualPath & "ApplicantIDFilter_Ajax"),String)

          If MiscUtils.IsValueSelected(ApplicantIDFilterText) Then
          hasFilters = True
          wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, ApplicantIDFilterText, False, False)
          End If

          ' A search condition is built only when the call names "SearchText" as its source
          ' control.
          If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
              Dim searchStr As String = searchText

              If searchText.StartsWith("...") Then
                  searchStr = searchText.Substring(3, searchText.Length - 3)
              End If
              ' The same ellipsis trimming as in the other overload: a trailing "..." and the
              ' partial word before it are removed, and then the term is trimmed of surrounding
              ' whitespace.
              If searchStr.EndsWith("...") Then
                  searchStr = searchStr.Substring(0, searchStr.Length - 3)

                  Dim searchLastIndex As Integer = searchStr.Length - 1
                  While searchLastIndex > 0 AndAlso Not Char.IsWhiteSpace(searchStr.Chars(searchLastIndex))
                      searchLastIndex -= 1
                  End While

                  If searchLastIndex > 0 Then
                      searchStr = searchStr.Substring(0, searchLastIndex)
                  End If
              End If

              searchStr = searchStr.Trim()

              If MiscUtils.IsValueSelected(searchStr) Then
                  Dim whereSearch As WhereClause = New WhereClause()

                  ' In words-starting mode each column matches when it starts with the term, or
                  ' when it contains the separator string followed by the term. With "ac", that is
                  ' EmployerName starts with "ac" OR contains "[^a-zA-Z0-9]ac".
                  If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                      'Removed the wordsstartingwithsearchstring search option from Like,Not Like,Contains,Not Contains. These filters slows the search.
                      Dim colList As ColumnList = New ColumnList()
                      colList.Add(EmploymentHistoryTable.EmployerName,True)
                      For Each col As BaseColumn In colList
                          whereSearch.iOR(col, BaseFilter.ComparisonOperator.Starts_With, searchStr, True, False)
                          whereSearch.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & searchStr, True, False)
                      Next
                  Else
                      Dim colList As ColumnList = New ColumnList()
                      colList.Add(EmploymentHistoryTable.EmployerName, True)
                      For Each col As BaseColumn In colList
                          whereSearch.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, searchStr, True, False)
                      Next
                  End If
                  ' The OR group is ANDed with the applicant condition, so suggestions respect the
                  ' current filter.
                  wc.iAND(whereSearch)
              End If
          End If

          Return wc
      End Function
      
      
      ''' <summary>
      ''' Collects up to count distinct employer-name suggestions for prefixText, with a count of 0
      ''' meaning 10. It fetches the first page of matching records and trims each name into a
      ''' snippet of about 20 characters around the match. The suggestions are returned sorted.
      ''' </summary>
      Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
          Dim itemlist As New ArrayList()
          Dim resultItems As New ArrayList()
          Dim join As CompoundFilter = CreateCompoundJoinFilter()
          If count = 0 Then
              count = 10
          End If

          Dim wcAutoComplete As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
          Dim recArr As EmploymentHistoryRecord() = EmploymentHistoryTable.GetRecords(join, wcAutoComplete, Nothing, 0, count, count)
          Dim rec As EmploymentHistoryRecord = Nothing
          Dim SelectedText As String = ""

          For Each rec In recArr
             ' The loop stops once count suggestions are collected; records whose snippet was a
             ' duplicate do not add to this count.
             If itemlist.Count >= count Then
                  Exit For
             End If
             SelectedText = rec.Format(EmploymentHistoryTable.EmployerName)
             If SelectedText Is Nothing = False Then
					' For a full-text searchable column, the first term not excluded by
					' FullTextExpression is matched instead of the raw prefix; an empty result
					' skips the record.
					Dim searchText As String = prefixText
					If EmploymentHistoryTable.EmployerName.IsFullTextSearchable Then
						Dim expression As BaseClasses.Data.FullTextExpression = new BaseClasses.Data.FullTextExpression()
						searchText = expression.GetFirstNonExcludedTerm(searchText)
					End If
					If Not(String.IsNullOrEmpty(searchText)) Then
						' Both strings are upper-cased with the current culture, giving a
						' case-insensitive substring test before the more costly
						' FormatSuggestions.
						If SelectedText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(searchText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture)) Then
							Dim result As Boolean = FormatSuggestions(searchText,SelectedText, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString","[^a-zA-Z0-9]",itemList, EmploymentHistoryTable.EmployerName.IsFullTextSearchable)
							If result Then
								Continue For
							End If
						End If
					End If
             End If
          Next
          itemlist.Sort()
          ' The upper bound is Count - 1, so an empty list gives items(-1), an empty array, and
          ' the Copy moves nothing.
          Dim items(itemlist.Count - 1) As String
          Array.Copy(itemlist.ToArray(), items, itemlist.Count)
          Return items
      End Function
      
    ' Return columnValue as part of Autocomplete dropdown if the text/word starts with or contains prefixText
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String,ByVal columnLength As Integer,ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String,ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As ArrayList) As Boolean
        ' Forwards with stripHTML False, so both strings are matched as given.
        Return FormatSuggestions(prefixText,resultItem,columnLength,AutoTypeAheadDisplayFoundText,autoTypeAheadSearch,AutoTypeAheadWordSeparators,resultList,false)
    End Function

    ''' <summary>
    ''' Finds prefixText in resultItem case-insensitively and cuts a display snippet around it
    ''' according to the display mode. It keeps only the line holding the match, and adds the
    ''' snippet to resultList unless it is empty or already there. It returns True only when a
    ''' snippet was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String,ByVal columnLength As Integer,ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String,ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If (stripHTML) Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        Dim index As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim MatchResult As String = ""
        Dim addSuggestion As Boolean
        Dim initialMatch As Boolean = False
        addSuggestion = False
        ' In words-starting mode, a match that is not at position 0 is moved to a word start. For
        ' example, with "Smith-Acme Corp" and "acme", the first pattern finds "-Acme" at 5. Since
        ' '-' is not a space, the \S* pattern widens the match to "Smith-Acme" at 0.
        If  StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
            Dim re As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If (re.IsMatch(resultItem)) Then
                index = re.Match(resultItem).Index
                initialMatch = True
            End If
            ' The index >= 0 check protects resultItem(index) when neither the plain search nor
            ' the regex found a match.
            If index >= 0 AndAlso Not resultItem(index).ToString() = " " Then
                Dim re1 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (re1.IsMatch(resultItem)) Then
                    index = re1.Match(resultItem).Index
                    initialMatch = True
                End If
            End If
        End If
        ' A snippet is built only for a match at the start, a word-start match, or
        ' anywhere-in-string mode; any other match returns False.
        If index = 0 Or initialMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' At-beginning display starts at the match, or with anywhere-in-string mode at the
            ' start of the word holding it. It takes up to columnLength characters, cut at whole
            ' words when longer.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim re1 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If (re1.IsMatch(resultItem)) Then
                        index = re1.Match(resultItem).Index
                        initialMatch = True
                    End If
                End If
                If (Len(resultItem) - index) <= columnLength Then
                    If index = 0 Then
                        MatchResult = resultItem
                    Else
                        MatchResult = resultItem.Substring(index)
                    End If
                Else
                    MatchResult = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.Forward)
                End If
            Else
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds half to even, so columnLength 20 gives halfLength 10, and 21
                    ' also gives 10.
                    Dim halfLength As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        MatchResult = resultItem
                        'Case 2
                    ElseIf (index + Len(prefixText)) >= Len(resultItem) - 1 OrElse (Len(resultItem) - index) < halfLength Then
                        MatchResult = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        'Case 3
                    ElseIf index <= halfLength Then
                        MatchResult = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        'Case 1
                    Else
                        MatchResult = StringUtils.GetSubstringWithWholeWords(resultItem, index - halfLength, index - halfLength + columnLength, StringUtils.Direction.Both)
                    End If
                Else
                    If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                        ' At-end display runs from the start of the text to the first whitespace
                        ' after the matched text, or to the end of the text. It keeps at most the
                        ' last columnLength characters before that point.
                        Dim re1 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        ' endOfMatch is at least one past index, so the search for whitespace
                        ' moves forward even when the prefix is not found again from index.
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                        If re1.IsMatch(resultItem, endOfMatch) Then
                            index = re1.Match(resultItem, endOfMatch).Index
                        Else
                            index = resultItem.Length
                        End If
                        If (index > Len(resultItem)) Then
                            index = Len(resultItem)
                        End If
                        If index <= columnLength Then
                            MatchResult = resultItem.Substring(0, index)
                        Else
                            MatchResult = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.Backward)
                        End If
                    End If
                End If
            End If

            ' Cutting to whole words can drop the matched text; such a snippet is rejected, so
            ' every suggestion contains the prefix.
            Dim resultIndex As Integer = MatchResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If resultIndex < 0 Then
                Return False
            End If
            Dim indexOfEndOfLine As Integer
            Dim indexOfEndOfLine_Right As Integer

            'Cut the result to the end of the first line.
            Dim re2 As New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            indexOfEndOfLine = -1
            If re2.IsMatch(MatchResult, resultIndex) Then
                indexOfEndOfLine = re2.Match(MatchResult, resultIndex).Index
            End If
            If (indexOfEndOfLine > -1) Then
                MatchResult = MatchResult.Substring(0, indexOfEndOfLine)
            End If

            'Cut the result so it begins with the first line that contains a match
            Dim reRgt As New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", CType(System.Text.RegularExpressions.RegexOptions.IgnoreCase + System.Text.RegularExpressions.RegexOptions.RightToLeft,System.Text.RegularExpressions.RegexOptions))
            indexOfEndOfLine_Right = -1
            If reRgt.IsMatch(MatchResult, resultIndex) Then
                indexOfEndOfLine_Right = reRgt.Match(MatchResult, resultIndex).Index
            End If
            If (indexOfEndOfLine_Right > -1) Then
                MatchResult = MatchResult.Substring(indexOfEndOfLine_Right + reRgt.Match(MatchResult, resultIndex).Length)
            End If

            ' Duplicate and empty snippets are not added, so two records with the same employer
            ' name give one suggestion.
            If Not String.IsNullOrEmpty(MatchResult) AndAlso Not resultList.Contains(MatchResult) Then
                resultList.Add(MatchResult)
                addSuggestion = True
            End If
        End If
        Return addSuggestion
    End Function

    Protected Overridable Sub GetPageSize()
        If Me.Pagination.PageSize.Text.Trim <> "" Then

            Try
            Catch ex As Exception
            End Try
        End If
    End Sub


    ' Add records to the data sources
    Protected Overridable Sub AddNewRecords()

      ' Collects rows that are visible and new, so values typed into unsaved rows survive a
      ' reload. After a save or immediate delete, ResetData is True and this step is skipped, so
      ' the table shows only database records.
      Dim newRecordList As ArrayList = New ArrayList()
      Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)

      ' Loop thru all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
    
        Dim tmpRepeater As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If tmpRepeater Is Nothing Then Exit Sub

        Dim recControl As EmploymentHistoryTableControlRow
        For Each recControl In Me.GetRecordControls()
        
            If recControl.Visible AndAlso recControl.IsNewRecord Then

                Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()
        
            
                ' A field is parsed only when its text is non-empty, so blank inputs leave the new
                ' record's default values.
                If recControl.ApplicantID.Text <> "" Then
                    rec.Parse(recControl.ApplicantID.Text, EmploymentHistoryTable.ApplicantID)
                End If
                If recControl.EmployerLocation.Text <> "" Then
                    rec.Parse(recControl.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
                End If
                If recControl.EmployerName.Text <> "" Then
                    rec.Parse(recControl.EmployerName.Text, EmploymentHistoryTable.EmployerName)
                End If
                newUIDataList.Add(recControl.PreservedUIData())
          
                newRecordList.Add(rec)
            End If
        Next
      End If

      ' Add any new record to the list.

      Dim index As Integer = 0
      ' Each requested blank row is inserted at index 0. AddNewRecord 2 puts two blank records
      ' ahead of the collected rows, with matching empty Hashtables ahead in the UI list.
      For index = 1 To Me.AddNewRecord
        newRecordList.Insert(0, New EmploymentHistoryRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      ' The counter goes back to 0 so the same blank rows are not added again on the next load.
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        ' New records go before the database records. UIData receives its entries at the same
        ' front positions, keeping the index pairing that DataBind relies on.
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)
        finalList.InsertRange(0, newRecordList)

        Me.DataSource = DirectCast(finalList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
      End If

      ' Add the existing UI data to this hash table
      If newUIDataList.Count > 0 Then 
        Me.UIData.InsertRange(0, newUIDataList)
      End If

    End Sub

    ''' <summary>
    ''' -1 means "not yet known"; the property getters compute the value on first read, while
    ''' LoadData sets 0 directly when no query runs.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    
    Protected _TotalPages As Integer = -1

    ''' <summary>
    ''' Set by the Last button. LoadData then works out the final page index, and also sets it
    ''' itself when a requested page comes back empty.
    ''' </summary>
    Protected _DisplayLastPage As boolean

    ' public properties to set/get these values.
    
    Public Property TotalRecords As Integer
        Get
            If (_TotalRecords < 0) Then
                ' The count is fetched lazily with a freshly built join and WHERE clause.
                ' CreateWhereClause may trim the search box text as a side effect.
                _TotalRecords = Business.EmploymentHistoryTable.GetRecordCount(Me.CreateCompoundJoinFilter(),Me.CreateWhereClause())
            End If
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' Setting the total also sets the page count; for example, 45 records with PageSize 20
            ' give Ceiling(2.25) = 3 pages. With PageSize 0 the page count is left unchanged.
            If (Me.PageSize > 0) Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property

    Public Property TotalPages As Integer
        Get
            If (_TotalPages < 0) Then
                ' The page count is derived from TotalRecords, which may run a COUNT query itself;
                ' 0 records give 0 pages.
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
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
        Set(value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

   ''' <summary>
   ''' Builds a comma-separated list of bracketed ids such as "[3],[12]". New records are left out
   ''' because they have no stored row to delete.
   ''' </summary>
   Public Sub AddToDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow)
     ' Do not add to the deletedRecord list if the record is a new record.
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

     ' The brackets make the match whole: "[1]" is not found inside "[12]".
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
    ''' Kept across postbacks in view state and across redirects in session, so deferred deletions
    ''' wait until SaveData runs.
    ''' </summary>
    Private _DeletedRecordIds As String

    Public Overridable Sub SetApplicantIDLabel()

    End Sub

    Public Overridable Sub SetSortByLabel()

    End Sub

    Public Overridable Sub SetOrderSort()
       
        ' The selection is taken from the posted dropdown value, with the session copy as
        ' fallback.
        PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
    End Sub

    Public Overridable Sub SetApplicantIDFilter()
      ' The dropdown is refilled on every bind, so its items follow the current parent records; at
      ' most 500 items are added.
      PopulateApplicantIDFilter(MiscUtils.GetSelectedValue(Me.ApplicantIDFilter, Me.GetFromSession(Me.ApplicantIDFilter)), 500)
    End Sub

    Public Overridable Sub SetSearchText()
    
    End Sub

    ''' <summary>
    ''' Item values take the form "ColumnName Asc" or "ColumnName Desc".
    ''' OrderSort_SelectedIndexChanged splits them on the space, so new items must keep that form.
    ''' Brace tokens in the text are expanded to localized words.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
      ' Setup the OrderSort control.
        
      Me.OrderSort.Items.Clear()
          
      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Applicant {Txt:Ascending}"), "ApplicantID Asc"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Applicant {Txt:Descending}"), "ApplicantID Desc"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Employer Location {Txt:Ascending}"), "EmployerLocation Asc"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Employer Location {Txt:Descending}"), "EmployerLocation Desc"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Employer Name {Txt:Ascending}"), "EmployerName Asc"))

      Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Employer Name {Txt:Descending}"), "EmployerName Desc"))

      ' A value missing from the list is ignored here; the check below then clears any selection
      ' that has no matching item.
      Try
          MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
      Catch
      End Try

      ' If the selected item is still not in the list then clear the selection.
      If Not Me.OrderSort.SelectedValue Is Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
        Me.OrderSort.SelectedValue = Nothing
      End If

    End Sub


    ''' <summary>
    ''' Fills the applicant dropdown from parent application records ordered by last then first
    ''' name. An "--ANY--" item labelled with the localized "All" text is always placed first. Items
    ''' are added in batches until maxItems items exist or a short batch shows there are no more
    ''' records.
    ''' </summary>
    Protected Overridable Sub PopulateApplicantIDFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
      ' Populate the values in Applicant dropdown.
      '   by querying the DB.
      ' Setup the ApplicantIDFilter control.

        Me.ApplicantIDFilter.Items.Clear()
        Dim wc as WhereClause = CreateWhereClause_ApplicantIDFilter()

        Me.ApplicantIDFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

        Dim orderBy As OrderBy
        orderBy = new OrderBy(False, False)
        
        orderBy.Add(ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
        orderBy.Add(ApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)
        

        Dim values As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
        

        Dim recs() As ApplicationsRecord
            Dim parentTableAlias As String = Page.GetResourceValue("Txt:Other", "JobApplicationSystem")
        recs = Nothing

        ' When the clause's RunQuery is False, the dropdown holds only the "All" item.
        If (wc.RunQuery) Then
        
            Dim itemCount As Integer = 0

            Dim recordOffset As Integer = 0
            Dim tempEvaluator As FormulaEvaluator = New FormulaEvaluator() 'Used by DFKA
            Dim itemsMadeFromForeignKey As New ArrayList()

            Do
                recs = ApplicationsTable.GetRecords(wc, orderBy, recordOffset, maxItems)
                Dim itemText As String = Nothing
                Dim itemValue As String = Nothing
                For Each rec As ApplicationsRecord In recs
                    itemText = Nothing
                    itemValue = Nothing

                    ' Only records with a specified ID0 give an item, and a value already in the
                    ' list is skipped, so every value appears at most once.
                    if (rec.ID0Specified) then
                        itemValue = rec.ID0.ToString()
                        If itemCount < maxItems AndAlso Me.ApplicantIDFilter.Items.FindByValue(itemValue) Is Nothing

                            Dim isExpandableNonCompositeForeignKey As Boolean
                            isExpandableNonCompositeForeignKey = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EmploymentHistoryTable.ApplicantID)
                            ' The item text is the display-as value when the foreign key supports
                            ' it, then the formatted ID0, then the raw value. Texts longer than 50
                            ' characters are cut to 50 and followed by "...".
                            If (isExpandableNonCompositeForeignKey AndAlso EmploymentHistoryTable.ApplicantID.IsApplyDisplayAs) Then 
                                itemText = EmploymentHistoryTable.GetDFKA(rec, EmploymentHistoryTable.ApplicantID)
                            End If

                            If (Not isExpandableNonCompositeForeignKey Or String.IsNullOrEmpty(itemText)) Then
                                itemText = rec.Format(ApplicationsTable.ID0)
                            End If

                            If itemText Is Nothing OrElse itemText.Trim() = "" Then
                                    itemText = itemValue
                                    End If
                            
                            If IsNothing(itemText) Then
                                itemText = ""
                            End If
                            itemText = itemText.Trim()

                                If (itemText.Length > 50) Then
                                    itemText = itemText.Substring(0, 50) + "..."
                                End If
                            

                                Dim itemFromFK As System.Web.UI.WebControls.ListItem                 
                                ' A text that is already in the list gets an id suffix on both
                                ' items. Two applicants shown as "Smith, Jo" with ids 12 and 40
                                ' become "Smith, Jo (ID 12)" and "Smith, Jo (ID 40)". A third is
                                ' still caught through itemsMadeFromForeignKey, even though
                                ' FindByText no longer matches the renamed items.
                                Itemfromfk = Me.ApplicantIDFilter.Items.FindByText(itemText)
                                If (Not IsNothing(Itemfromfk)) Then
                                    itemsMadeFromForeignKey.Add(itemText)
                                    If Not String.IsNullOrEmpty(itemfromfk.Value) Then
                                        itemfromfk.text = itemText & " (ID " & Itemfromfk.Value.Substring(0, Math.Min(itemfromfk.Value.Length,38)) & ")"
                                    End If
                                End If
                
                            
                            Dim listItem As New ListItem(itemText, itemValue)
                            Me.ApplicantIDFilter.Items.Add(listItem)
                            If (itemsMadeFromForeignKey.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue))
                                listItem.Text = itemText & " (ID " & itemValue.Substring(0, Math.Min(itemValue.Length,38)) & ")"
                            End If
                            itemCount += 1
                        End If

                        End If

                Next
                ' The batch counter goes up by one each pass. The loop repeats only while the last
                ' batch was full (maxItems records) and fewer than maxItems items were added, so
                ' skipped duplicates can trigger another fetch.
                recordOffset += 1
            Loop While ((recs.Length = maxItems) AndAlso (itemCount < maxItems))

                End If

        Try
            MiscUtils.SetSelectedValue(Me.ApplicantIDFilter, selectedValue)
        Catch
        End Try

        ' If the selected item is still not in the list then clear the selection.
        If Not Me.ApplicantIDFilter.SelectedValue Is Nothing AndAlso Me.ApplicantIDFilter.Items.FindByValue(Me.ApplicantIDFilter.SelectedValue) Is Nothing Then
            Me.ApplicantIDFilter.SelectedValue = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns an empty clause, so every parent record is a candidate; subclasses can override it
    ''' to narrow the applicant list.
    ''' </summary>
    Public Overridable Function CreateWhereClause_ApplicantIDFilter() As WhereClause


      Dim hasTextFilter As Boolean = False


      Dim wc As WhereClause = New WhereClause()

      Return wc
    End Function


    ' Reload and bind the data before the control is rendered.
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        ' Load and bind share one transaction, so the record and foreign-key lookups during
        ' binding use it too; EndTransaction in Finally runs even after an error.
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        ' Handlers have already run by PreRender, so flags set there take effect here. ErrorOnPage
        ' stops the reload, so the posted values and error state stay on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()

          Me.DataBind()
        End If
      Catch ex As Exception
        ' A load failure is shown as a script alert instead of an error page, and the table keeps
        ' whatever it already had.
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Exit Sub
      Finally
        DbUtils.EndTransaction()
      End Try
   End Sub

#Region "State Management"

    ''' <summary>
    ''' Persists filter, sort, paging and deletion state for a redirect. Control_Init reads the
    ''' filter, search, sort and page size back on the next first visit.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

      ' Save filter controls to values to session.
      
      MyBase.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
          
      MyBase.SaveToSession(Me.ApplicantIDFilter, Me.ApplicantIDFilter.SelectedValue)
          
      MyBase.SaveToSession(Me.SearchText, Me.SearchText.Text)
          

      If Me.CurrentSortOrder IsNot Nothing Then
        ' The sort is stored as XML, which Control_Init and ResetControl turn back into an OrderBy
        ' with FromXmlString.
        Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
      End If
          
      Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        
      Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
      Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
      
    End Sub

    ''' <summary>
    ''' Runs on every Load. It stores the filter and search values under fixed "_Ajax" names and
    ''' puts the page path straight into the session, for the autocomplete overload of
    ''' CreateWhereClause.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        ' Save filter controls to values to session.

        MyBase.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

        MyBase.SaveToSession("ApplicantIDFilter_Ajax", Me.ApplicantIDFilter.SelectedValue)
          
        MyBase.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
         
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub
    
    ''' <summary>
    ''' Removes the same keys that SaveControlsToSession writes, so their values are used for only
    ''' one return visit.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

      ' Clear filter controls values from the session.
      
      MyBase.RemoveFromSession(Me.OrderSort)
          
      MyBase.RemoveFromSession(Me.ApplicantIDFilter)
          
      MyBase.RemoveFromSession(Me.SearchText)
          
      Me.RemoveFromSession(Me, "Order_By")
      Me.RemoveFromSession(Me, "Page_Index")
      Me.RemoveFromSession(Me, "Page_Size")

      Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      ' The sort is restored from view state XML; without it a fresh default OrderBy is used.
      Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)
      
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New OrderBy(True, False)
      End If
      

      ' The paging style is read from the text of a "_Summary" text box inside the pagination
      ' control; only the two infinite styles are recognized.
      Dim pagination As System.Web.UI.Control = Me.FindControl("Pagination")
      Dim style As String = ""
      Dim labelStyle As String = ""
      If Not pagination Is Nothing Then
        Dim summary As System.Web.UI.Control = pagination.FindControl("_Summary")
        If Not summary Is Nothing Then
          If CType(summary, TextBox).Text.Equals("Infinite Pagination") Then
            style = "Infinite Pagination"
          End If
          If CType(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
            style = "Infinite Pagination Mobile"
          End If
        End If
      End If
      ' Under "Infinite Pagination" the page index is not restored from view state. Under the
      ' mobile infinite style it is reset to 0 unless the query string contains "InfiIframe". For
      ' all other styles the saved index is restored.
      If Not style.Equals("Infinite Pagination") Then
        If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso style.Equals("Infinite Pagination Mobile")
          ViewState("Page_Index") = 0
        End If
        Dim index As String = CType(ViewState("Page_Index"), String)
        If index IsNot Nothing Then 
            Me.PageIndex = CInt(index)
        End If
      End If
      
      Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
      If pageSizeStr IsNot Nothing Then
        Me.PageSize = CInt(pageSizeStr)
      End If
    
      ' Pending deferred deletions carry over across postbacks until SaveData deletes them and
      ' clears the list.
      Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
      
    End Sub
  
    Protected Overrides Function SaveViewState() As Object
    
      If Me.CurrentSortOrder IsNot Nothing Then
        ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      End If
      
      ' The values are written before MyBase.SaveViewState so they are included in the state it
      ' returns.
      ViewState("Page_Index") = Me.PageIndex
      ViewState("Page_Size") = Me.PageSize
        
      ViewState("DeletedRecordIds") = Me.DeletedRecordIds

      Return MyBase.SaveViewState()
    End Function


#End Region

#Region "Control Methods"

    ''' <summary>
    ''' These Set* hooks are empty here and are called at the end of DataBind; subclasses can
    ''' override them to adjust the buttons.
    ''' </summary>
    Public Overridable Sub SetNewButton()

    End Sub

    Public Overridable Sub SetFilterButton()

    End Sub

    Public Overridable Sub SetMenuButton()

    End Sub

    Public Overridable Sub SetSearchButton()

    End Sub

    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' Go to the top of the page, i.e. PageIndex = 0.
      Try
        ' Only the flags change here; PreRender reloads the first page because DataChanged is
        ' True. A failure sets ErrorOnPage, which stops that reload.
        Me.PageIndex = 0
        Me.DataChanged = True
      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    ' Get Last Page of Web Table
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' LoadData turns this flag into the final page index, counting records only when no total
        ' is cached.
        Me.DisplayLastPage = True
        Me.DataChanged = True
      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    ' Get the next page of the Web Table.
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        ' There is no upper limit here; if the next page comes back empty, LoadData falls back to
        ' the last page.
        Me.PageIndex = Me.PageIndex + 1
        Me.DataChanged = True
      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub


    ' Get the new page size from the page size control.
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
       
        Me.DataChanged = True
        ' Both the new size and the typed page number come from the pagination control. The
        ' 1-based number becomes a 0-based index, and non-numeric text makes Parse throw, which is
        ' shown as an alert.
        Me.PageSize = Me.Pagination.GetCurrentPageSize()
        Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1

      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    ' Get the previous page of the Web Table.
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
     Try
      ' On the first page nothing changes and DataChanged stays False, so no reload is triggered.
      If Me.PageIndex > 0 Then
        Me.PageIndex = Me.PageIndex - 1
        Me.DataChanged = True
      End If
     Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
     Finally
     End Try
    End Sub

    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' The relative target page. A RedirectStyle request value is passed on as a query parameter.
      Dim navigateUrl As String = "../EmploymentHistory/Add-EmploymentHistory-Mobile.aspx"
      
      
      If Me.Page.Request("RedirectStyle") <> "" Then
        navigateUrl += "?RedirectStyle=" + Me.Page.Request("RedirectStyle")
      End If

      Dim shouldRedirect As Boolean = true
      Dim errorMessage As String = ""
      Try

        DbUtils.StartTransaction()
        
        ' The URL is processed first by this control, which fills record expressions from the
        ' selected row, and then by the page.
        navigateUrl = ModifyRedirectUrl(navigateUrl, "",True)
        navigateUrl = Me.Page.ModifyRedirectUrl(navigateUrl, "",True)
        

      Catch ex As Exception
      
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = false
        Me.Page.ErrorOnPage = true

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        DbUtils.EndTransaction()
      End Try

      ' The redirect happens after the Finally, so the transaction has ended first.
      ' ShouldSaveControlsToSession asks the page to save control state to session, which
      ' Control_Init reads back when the user returns.
      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(navigateUrl)
      Else
      
      End If
      
    End Sub

    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        ' The filter values are read from the controls when LoadData builds the WHERE clause in
        ' PreRender; this handler only triggers that reload.
        Me.DataChanged = True
      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      ' Same flow as NewButton_Click: the URL is built, processed inside a transaction, and the
      ' redirect happens only when no error occurred.
      Dim navigateUrl As String = "../Menu Panels/StartMobile.aspx"
      
      
      If Me.Page.Request("RedirectStyle") <> "" Then
        navigateUrl += "?RedirectStyle=" + Me.Page.Request("RedirectStyle")
      End If

      Dim shouldRedirect As Boolean = true
      Dim errorMessage As String = ""
      Try

        DbUtils.StartTransaction()
        
        navigateUrl = ModifyRedirectUrl(navigateUrl, "",True)
        navigateUrl = Me.Page.ModifyRedirectUrl(navigateUrl, "",True)
        

      Catch ex As Exception
      
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = false
        Me.Page.ErrorOnPage = true

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        DbUtils.EndTransaction()
      End Try

      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(navigateUrl)
      Else
      
      End If
      
    End Sub

    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        ' Same as the filter button: the search text is read and trimmed by CreateWhereClause
        ' during the PreRender reload.
        Me.DataChanged = True
      Catch ex As Exception
        Me.Page.ErrorOnPage = true
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    ''' <summary>
    ''' Turns a dropdown value such as "EmployerName Asc" into the sort. The value is upper-cased to
    ''' "EMPLOYERNAME ASC", the last token "ASC" is taken as the direction, and the rest is matched
    ''' against each column's upper-cased Name to get its InternalName. The OrderBy is then reset
    ''' and that single column is added in the chosen direction.
    ''' </summary>
    Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      
      Dim orderByItem As OrderByItem = Nothing

      ' Since the EmploymentHistoryTableControl OrderSort control contains concatenated results,
      ' we need to do extra processing to handle this case.
      Dim colNameAndDir As String = Me.OrderSort.SelectedValue.ToUpper()
      Dim colNameAndDirArr() As String = Split(colNameAndDir, " ")
      If colNameAndDir <> ""
    
        
        colNameAndDir = colNameAndDir.Replace(colNameAndDirArr(colNameAndDirArr.Length - 1), "").TrimEnd
        For Each column As BaseColumn In EmploymentHistoryTable.GetColumns()
          If column.Name.ToUpper() = colNameAndDir Then
            colNameAndDir = column.InternalName.ToString()
          End If
        Next
      End If

      orderByItem = Me.CurrentSortOrder.Find(EmploymentHistoryTable.GetColumnByName(colNameAndDir))
      If orderByItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then
        If EmploymentHistoryTable.GetColumnByName(colNameAndDir) IsNot Nothing Then
          Me.CurrentSortOrder.Reset()
        End If

        ' A geographic sort is replaced by a plain OrderBy before a column sort is added.
        If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
          Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        If (colNameAndDir <> "--PLEASE_SELECT--") AndAlso (EmploymentHistoryTable.GetColumnByName(colNameAndDir) IsNot Nothing) Then
          If colNameAndDirArr(colNameAndDirArr.Length - 1).Contains("ASC") Then
            Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(colNameAndDir), OrderByItem.OrderDir.Asc)
          Else
            If colNameAndDirArr(colNameAndDirArr.Length - 1).Contains("DESC") Then
              Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(colNameAndDir), OrderByItem.OrderDir.Desc)
            End If
          End If
        End If
      End If
      
      Me.DataChanged = True

    End Sub
    

    Protected Overridable Sub ApplicantIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      
      ' The new filter value is applied when PreRender reloads through CreateWhereClause.
      Me.DataChanged = True

    End Sub


#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Persisted as XML both in view state (through SaveViewState) and in session (through
    ''' SaveControlsToSession).
    ''' </summary>
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal value As OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property

    ''' <summary>
    ''' The stored value is cast back to the typed record array; LoadData and AddNewRecords replace
    ''' the whole array instead of changing it in place.
    ''' </summary>
    public Property DataSource() As EmploymentHistoryRecord()
        Get
            Return CType(Me._DataSource, EmploymentHistoryRecord())
        End Get
        Set(ByVal value() As EmploymentHistoryRecord)
            Me._DataSource = value
        End Set
    End Property

    Private _CurrentSortOrder As OrderBy = Nothing
   
    ''' <summary>
    ''' Each of these control properties searches the control tree again on every access, so a
    ''' method that uses one many times repeats the search.
    ''' </summary>
    Public ReadOnly Property ApplicantIDFilter() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ApplicantIDFilter"),System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    Public ReadOnly Property ApplicantIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"),System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property FilterButton() As IThemeButtonMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"),IThemeButtonMobile)
        End Get
    End Property

    Public ReadOnly Property MenuButton() As IThemeButtonMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "MenuButton"),IThemeButtonMobile)
        End Get
    End Property

    Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"),System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"),System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    ''' <summary>
    ''' The pagination control is found by its id, and its buttons and text boxes are reached
    ''' through the IInfinitePaginationMobile interface.
    ''' </summary>
    Public ReadOnly Property Pagination() As IInfinitePaginationMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"),IInfinitePaginationMobile)
        End Get
    End Property

    Public ReadOnly Property SearchButton() As IThemeButtonMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"),IThemeButtonMobile)
        End Get
    End Property

    Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"),System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"),System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Title"),System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Both overloads hand the URL to the page's EvaluateExpressions, passing this control so its
    ''' own record expressions can be resolved.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' Only URLs with parameters for this control are processed. A "{" expression then needs a
        ' selected row; without one, a localized error is thrown, which the button handlers show
        ' as an alert.
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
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

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If needToProcess Then
            Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As EmploymentHistoryRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' With includeSession False, the overload that takes False as its last argument is
            ' used; otherwise the four-argument form is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
        Return url
    End Function

    ''' <summary>
    ''' The index counts all row controls in tree order, hidden rows included; -1 means no row is
    ''' checked.
    ''' </summary>
    Public Overridable Function GetSelectedRecordIndex() As Integer
        Dim counter As Integer = 0
        For Each recControl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            If recControl.SelectRow.Checked Then
                Return counter
            End If
            counter += 1
        Next
        Return -1
    End Function

    Public Overridable Function GetSelectedRecordControl() As EmploymentHistoryTableControlRow
        Dim selectedList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        ' When several rows are checked, the first in tree order is used.
        Return selectedList(0)
    End Function

    Public Overridable Function GetSelectedRecordControls() As EmploymentHistoryTableControlRow()
        Dim selectedList As New ArrayList(25)
        For Each recControl As EmploymentHistoryTableControlRow In Me.GetRecordControls()
            ' Rows without a SelectRow checkbox are skipped, not treated as selected.
            If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
                selectedList.Add(recControl)
            End If
        Next
        Return DirectCast(selectedList.ToArray(GetType(EmploymentHistoryTableControlRow)), EmploymentHistoryTableControlRow())
    End Function

    ''' <summary>
    ''' Deferred deletion hides the selected rows and records their ids for SaveData. Immediate
    ''' deletion deletes each row and forces a reload from the database. Having no selection throws
    ''' a localized error.
    ''' </summary>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If

        For Each recCtl As EmploymentHistoryTableControlRow In recList
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then
                    Me.AddToDeletedRecordIds(recCtl)
                End If
                ' The checkbox is cleared so a hidden row is not picked up again by a later
                ' selection-based action.
                recCtl.Visible = False
                recCtl.SelectRow.Checked = False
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

    Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
        ' Every control with this id is collected from the whole tree, including the rows in every
        ' page slot of the outer repeater, in tree order.
        Dim recCtrls() As System.Web.UI.Control = MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
        Dim list As New List(Of EmploymentHistoryTableControlRow)
        For Each recCtrl As System.Web.UI.Control In recCtrls
            Dim recControl As EmploymentHistoryTableControlRow = DirectCast(recCtrl, EmploymentHistoryTableControlRow)
            list.Add(recControl)
        Next
        Return list.ToArray()
    End Function

#End Region
    
#Region "Helper Properties"

    ''' <summary>
    ''' Shadows the base Page with the application page type, so page members such as ErrorOnPage
    ''' and EvaluateExpressions can be called without a cast.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page,BaseApplicationPage)
      End Get
    End Property

#End Region
    
End Class

#End Region
    
End Namespace
