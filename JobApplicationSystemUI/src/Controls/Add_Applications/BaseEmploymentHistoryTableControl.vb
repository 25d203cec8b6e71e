' Lists, pages, sorts, adds and deletes the employment-history rows that belong to the application
' held by the page's ApplicationsRecordControl, and formats type-ahead suggestions for that list.
' Click and dropdown handlers only change state (page index, sort order, rows to add, queued
' deletions) and set DataChanged. Control_PreRender then runs LoadData and DataBind inside a
' transaction to rebuild the rows. Table state is carried across requests both in view state and
' under session keys, and the session also holds the applicant key used by the type-ahead where
' clause. The delete button only hides and queues rows; SaveData later deletes the queued rows and
' saves the visible ones.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Add_Applications


'
' Base class for the EmploymentHistoryTableControl control on the Add_Applications page.
' Do not modify this class. Instead override any method in EmploymentHistoryTableControl.
'
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl
        
        ''' <summary>
        ''' Bound through AddressOf to the EvaluateFormula overload whose parameters fit the
        ''' delegate type, so code that holds only the delegate evaluates formulas with this control
        ''' as the caller.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
        
#Region "Event Handlers"
                
            ' Event Handler, invoked by the Control_Init method, which can be overriden to provide custom processing.
            ' Override this to add event handlers to any objects raising events on this page.
    
  
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init

            ' Runs only on the first request. On postbacks the dropdown keeps its posted
            ' selection, which a session value restored here would override.
            If Not Me.Page.IsPostBack Then
                ' Performing processing on First Load.
                Dim recSetSort As String = ""
                If InSession(Me.OrderSort2) Then
                    recSetSort = GetFromSession(Me.OrderSort2)
                End If
                ' The search-box placeholder text, plain or localized, counts as no saved value,
                ' so it never becomes a sort choice.
                If StringUtils.InvariantEquals(recSetSort, "Search for", True) _
                    Or StringUtils.InvariantEquals(recSetSort, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    recSetSort = ""
                End If
                If recSetSort <> "" Then
                    ' The saved value is added as an item before it is selected, because
                    ' SelectedValue only accepts a value already in Items; PopulateOrderSort2
                    ' rebuilds the list later during DataBind.
                    Me.OrderSort2.Items.Add(New ListItem(recSetSort, recSetSort))
                    Me.OrderSort2.SelectedValue = recSetSort
                End If
            End If
            ' Control Initializations.
    ' Initialize the table's current sort order.
    
  
            If InSession(Me, "Order_By") Then
                ' This runs on every request, but on postbacks LoadViewState comes after Init, so
                ' the sort order, page index and page size read here from session are replaced by
                ' the view-state values.
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Setup default pagination settings.

            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' Together with the page size read above, these session strings default to 10 rows per
            ' page and the first page (index 0); CInt throws if a stored value is not numeric.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        End Sub
        
                        
            ' Event Handler, invoked by the Control_Load method, which can be overriden to provide custom processing.
            ' Override this to add event handlers to any objects raising events on this page.
    
  
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      
        ' Stores the sort dropdown value and the page's relative path in session on every load,
        ' before any click handler runs.
        Me.SaveControlsToSession_Ajax()
        ' Show confirmation message on Click
        Me.DeleteButton1.Attributes.Add("onClick", "return (confirm(""" + Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") + """));")
        ' Setup the pagination events.
        AddHandler Me.Pagination1.FirstPage.Click, AddressOf Pagination1_FirstPage_Click
        ' Handlers attached with AddHandler are not kept between requests, so all of them are
        ' attached again on each load. Load runs before postback events are raised, so the click
        ' that caused this postback still reaches its handler.
        AddHandler Me.Pagination1.LastPage.Click, AddressOf Pagination1_LastPage_Click
        AddHandler Me.Pagination1.NextPage.Click, AddressOf Pagination1_NextPage_Click
        AddHandler Me.Pagination1.PageSizeButton.Click, AddressOf Pagination1_PageSizeButton_Click
        AddHandler Me.Pagination1.PreviousPage.Click, AddressOf Pagination1_PreviousPage_Click
      AddHandler Me.AddButton1.Click, AddressOf AddButton1_Click
      AddHandler Me.DeleteButton1.Click, AddressOf DeleteButton1_Click
      AddHandler Me.Actions2Button.Button.Click, AddressOf Actions2Button_Click
      AddHandler Me.Filters2Button.Button.Click, AddressOf Filters2Button_Click
      ' A change in the sort dropdown is parsed into CurrentSortOrder and flags a reload for
      ' PreRender.
      AddHandler Me.OrderSort2.SelectedIndexChanged, AddressOf OrderSort2_SelectedIndexChanged
        
        End Sub
        
        ' Load the data for the table.
        Public Overridable Sub LoadData()
            ' Builds DataSource for the current page from the applicant where clause, the current
            ' sort order and the page window, then prepends pending new rows through
            ' AddNewRecords. Control_PreRender runs it, and it calls itself once more when the
            ' requested page comes back empty.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                Dim wc As WhereClause = CreateWhereClause()

                ' When no saved application is available, CreateWhereClause turns RunQuery off.
                ' The grid then shows only rows being added, and the totals are set to 0 so
                ' BindPaginationControls disables Next and Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                Dim orderByClause As BaseClasses.Data.OrderBy = CreateOrderBy()

                Me.GetPageSize()
                If Me.DisplayLastPage Then
                    ' Uses the cached count when it is known and otherwise queries it. The /
                    ' operator gives a Double, so Ceiling rounds a partial page up: 23 records at
                    ' 10 per page gives 3 pages and PageIndex 2. With 0 records the index becomes
                    ' -1 and is clamped to 0 below.
                    Dim recordCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                    Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
                    Me.PageIndex = pageCount - 1
                End If

                ' These clamps keep GetRecords from being asked for a negative page or a page size
                ' below 1, whatever came from session, view state or the pager.
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' While a row is being added, the grid is rebuilt from the rows already on screen
                ' instead of being queried again, so unsaved edits in existing rows survive. Their
                ' UI state goes into UIData in the same order as DataSource.
                If Me.AddNewRecord > 0 Then
                    ' Keep the existing records and their UI data when adding new rows.
                    Dim postdata As New ArrayList
                    Dim rc As EmploymentHistoryTableControlRow
                    For Each rc In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            ' Each row reloads its record and then lays the posted field values
                            ' over it, so the record carries the user's edits rather than the
                            ' stored values.
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            postdata.Add(rc.DataSource)
                            UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(postdata.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                Else
                    ' Otherwise one page of stored records is fetched with the join, the where
                    ' clause and the sort order built above.
                    Me.DataSource = GetRecords(joinFilter, wc, orderByClause, Me.PageIndex, Me.PageSize)
                End If

                ' An empty page, for instance after Next past the end or after deleting the last
                ' rows of a page, switches to the last page and reloads once. The second pass
                ' finds DisplayLastPage already set and goes straight to AddNewRecords, so the
                ' recursion stops there.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    LoadData()
                Else
                    Me.AddNewRecords()
                End If

            Catch ex As Exception
                ' The exception that is rethrown joins this exception's message with its inner
                ' exception's message, and passes on that inner exception as its own inner one.
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' With an empty column list, the shared EmploymentHistoryTable.GetRecords fetches the
        ''' page. Otherwise a table instance limited to those columns fetches it, with foreign-key
        ''' expansion of the sort turned off.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord()
            Dim selCols As New ColumnList

            If selCols.Count = 0 Then
                Return EmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            Dim databaseTable As New EmploymentHistoryTable
            databaseTable.SelectedColumns.Clear()
            databaseTable.SelectedColumns.AddRange(selCols)

            orderBy.ExpandForeignKeyColums = False
            Dim recList As ArrayList = databaseTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
        End Function

        ''' <summary>
        ''' Counts matching rows the same way GetRecords fetches them: through the shared table call
        ''' when no columns are chosen, or through a column-restricted table instance.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            Dim selCols As New ColumnList

            If selCols.Count = 0 Then
                Return EmploymentHistoryTable.GetRecordCount(join, where)
            End If

            Dim databaseTable As New EmploymentHistoryTable
            databaseTable.SelectedColumns.Clear()
            databaseTable.SelectedColumns.AddRange(selCols)

            Return CInt(databaseTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        ' Populate the UI controls.
        Public Overrides Sub DataBind()
            ' After the base binding, the session copies of the table state are removed. A later
            ' Control_Init then falls back to defaults unless SaveControlsToSession writes them
            ' again.
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' With no data source, only the base binding and the session clearing take place.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Bind the pagination controls.
            BindPaginationControls()

            Dim index As Integer
            ' The repeater is found by ID anywhere under this control; if it is missing, nothing
            ' else is bound.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then Return
            rep.DataSource = Me.DataSource
            rep.DataBind()

            index = 0
            Dim recControl As EmploymentHistoryTableControlRow
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            ' Rows are matched to records by position: repeater item i gets DataSource(i) and,
            ' when present, UIData(i). AddNewRecords inserts new records and their UI data at the
            ' front of both lists together, so the positions line up.
            For Each repItem In rep.Items
                recControl = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deletion are bound but hidden, so they stay out of view until
                ' SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' These setters run after the rows are bound, so the sort list is rebuilt around the
            ' selection currently held by the dropdown or the session.
            SetOrderSort2()
            SetSortByLabel2()
            SetAddButton1()
            SetDeleteButton1()
            SetActions2Button()
            SetFilters2Button()

            SetFormulaControls()

            SetFilters2Button()
        End Sub

        ''' <summary>
        ''' Empty hooks for subclasses. DataBind and DeleteButton1_Click call SetFormulaControls,
        ''' and Control_PreRender calls RegisterPostback before any reload.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Reuses the evaluator passed in or creates a new one. Its variables are replaced by the
        ''' given dictionary, its data source is set to the record and its caller to this control,
        ''' and then the formula is evaluated. A Nothing result gives an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()

            Dim resultObj As Object
            If variables IsNot Nothing Then
                Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

            e.DataSource = dataSourceForEvaluate

            ' Define the calling control.
            e.CallingControl = Me

            resultObj = e.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If

            ' A format is applied only when one is given and the formula does not call Format(
            ' itself. A formula containing Format( returns the evaluator's result through ToString
            ' unchanged, even when a format string is passed.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            Else
                Return resultObj.ToString()
            End If
        End Function

        ''' <summary>
        ''' Each shorter overload forwards to the six-parameter version. Missing arguments are
        ''' filled with Nothing, and includeDS with True unless it is given.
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

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Clears the sort dropdown and the current sort, restores the sort from session or a new
        ''' default, and returns to the first page. Page size and queued deletions are left as they
        ''' are.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrderSort2.ClearSelection()
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Only moves back to the first page; the sort order and the where clause stay unchanged.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' The current-page label is 1-based and shows 0 when the page holds no saved records.
        ''' First and Previous are disabled at page index 0.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the pagination labels.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination1.CurrentPage.Text = "0"
            End If
            Me.Pagination1.PageSize.Text = Me.PageSize.ToString()

            ' Bind the buttons for EmploymentHistoryTableControl pagination.
            Me.Pagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' _TotalPages stays -1 until TotalRecords or TotalPages is set, and an unknown total
            ' keeps Last enabled. A total of 0 disables it; otherwise it is disabled on the final
            ' page, e.g. PageIndex 2 of 3 pages. The field is tested instead of the property so
            ' that an unknown total does not start a count query here.
            If Me._TotalPages < 0 Then
                Me.Pagination1.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination1.LastPage.Enabled = False
            Else
                Me.Pagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            ' Next follows the same three cases as Last.
            If Me._TotalPages < 0 Then
                Me.Pagination1.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination1.NextPage.Enabled = False
            Else
                Me.Pagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            Me.Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

        ''' <summary>
        ''' Queued deletions run first, row by row, and each remaining visible row then saves
        ''' itself. Rows that were hidden without being queued, such as unsaved rows removed with
        ''' the delete button, are skipped and so never written.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the entire table.
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In Me.GetRecordControls()
                If Me.InDeletedRecordIds(recCtl) Then
                    ' Delete any pending deletes.
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' Setting the DataChanged to True results in the page being refreshed with the 
            ' most recent data from the database.  This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True
            ' ResetData also makes AddNewRecords skip carrying over unsaved new rows, since they
            ' have just been saved and come back from the query.
            Me.ResetData = True

            ' Set IsNewRecord to False for all records - since everything has been saved and is no longer "new"
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next

            ' Set DeletedRecordsIds to Nothing since we have deleted all pending deletes.
            Me.DeletedRecordIds = Nothing
        End Sub

        ''' <summary>
        ''' No joins are added; this empty compound filter is the join that LoadData, GetRecordCount
        ''' and TotalRecords pass along.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            Dim jFilter As CompoundFilter = New CompoundFilter()

            Return jFilter
        End Function

        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
            ' The CurrentSortOrder is initialized to the sort order on the
            ' Query Wizard.  It may be modified by the user by clicking on a column header
            ' or selecting the sort order from the sort dropdown.
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Limits rows to the applicant whose record the page's ApplicationsRecordControl holds. If
        ''' the filter cannot be built, RunQuery is turned off and LoadData shows no stored rows. On
        ''' success, the applicant key is saved to session as XML for the type-ahead overload.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' This CreateWhereClause is used for loading the data.
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim applicationsRecordControlObj As ApplicationsRecordControl
            Dim wc As WhereClause = New WhereClause()

            Dim selectedRecordKeyValue As KeyValue = New KeyValue()
            applicationsRecordControlObj = DirectCast(MiscUtils.FindControlRecursively(Me.Page, "ApplicationsRecordControl"), ApplicationsRecordControl)

            ' ID0 is read only after every check passes. A missing control, a missing record, a
            ' record that is not yet created, or a missing ID0 each lead to the else branch.
            If (Not IsNothing(applicationsRecordControlObj)) AndAlso (Not IsNothing(applicationsRecordControlObj.GetRecord())) AndAlso applicationsRecordControlObj.GetRecord().IsCreated AndAlso (Not IsNothing(applicationsRecordControlObj.GetRecord().ID0)) Then
                wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, applicationsRecordControlObj.GetRecord().ID0.ToString())
                selectedRecordKeyValue.AddElement(EmploymentHistoryTable.ApplicantID.InternalName, applicationsRecordControlObj.GetRecord().ID0.ToString())
            Else
                wc.RunQuery = False
                Return wc
            End If

            ' The key is written only when the filter was applied, so the session keeps the last
            ' applicant that this table filtered on.
            HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause") = selectedRecordKeyValue.ToXmlString()

            Return wc
        End Function

        ''' <summary>
        ''' Rebuilds the applicant filter from the session key written by the other overload,
        ''' without looking up any page control. If the key is missing, is not key XML, or lacks
        ''' ApplicantID, the clause is empty and places no restriction.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' This CreateWhereClause is used for loading list of suggestions for Auto Type-Ahead feature.
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            Dim selectedRecordInApplicationsRecordControl As String = DirectCast(HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause"), String)

            If selectedRecordInApplicationsRecordControl IsNot Nothing AndAlso KeyValue.IsXmlKey(selectedRecordInApplicationsRecordControl) Then
                Dim selectedRecordKeyValue As KeyValue = KeyValue.XmlToKey(selectedRecordInApplicationsRecordControl)

                If Not IsNothing(selectedRecordKeyValue) AndAlso selectedRecordKeyValue.ContainsColumn(EmploymentHistoryTable.ApplicantID) Then
                    wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, selectedRecordKeyValue.GetColumnValue(EmploymentHistoryTable.ApplicantID).ToString())
                End If
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Forwards with stripHTML set to False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Adds one display string for resultItem to resultList when prefixText matches it under
        ''' the chosen search mode, and returns True only if a new entry was added. The match
        ''' position is found case-insensitively in the current culture. A window of about
        ''' columnLength characters is then cut around it according to AutoTypeAheadDisplayFoundText
        ''' and trimmed to the line that holds the prefix.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            ' Converting both strings to plain text first keeps markup from shifting the match
            ' position or filling the window.
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Formats the result Item and adds it to the list of suggestions.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim isAdded As Boolean
            Dim isFound As Boolean
            Dim itemToAdd As String = ""
            isFound = False
            isAdded = False
            ' Get the index where prefix was found.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
                ' Look for the word which starts with the prefix text.
                Dim regex1 As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' In word-start mode, a match that is not at position 0 must follow a separator.
                ' The separator text is used as a regex fragment in front of the escaped prefix,
                ' and the index becomes the position where the separator match begins.
                If regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    isFound = True
                End If
                ' If the character at index is not a space, look for the beginning of the word.
                If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                    ' When that position is not a space, the leading \S* moves the index back to
                    ' the start of the non-space run in front of the separator, so the display
                    ' begins at a word start.
                    Dim regex2 As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regex2.IsMatch(resultItem) Then
                        index = regex2.Match(resultItem).Index
                        isFound = True
                    End If
                End If
            End If

            ' If the prefix was found, format the item to show in the list of suggestions.
            If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' The item qualifies when the prefix starts it, a word-start match was found, or
                ' the mode is anywhereinstring.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' Expression to find the beginning of the word containing the prefix.
                    Dim wordStartRegex As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    ' Example in anywhereinstring mode: for the item "Senior Developer" and the
                    ' prefix "dev", \S*dev matches at 7. Since 16 − 7 = 9 fits a columnLength of
                    ' 20, the suggestion becomes "Developer".
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordStartRegex.IsMatch(resultItem) Then
                        index = wordStartRegex.Match(resultItem).Index
                        isFound = True
                    End If
                    ' Display the string from the beginning of the matched word.
                    If Len(resultItem) - index <= columnLength Then
                        If index = 0 Then
                            itemToAdd = resultItem
                        Else
                            itemToAdd = resultItem.Substring(index)
                        End If
                    Else
                        ' A longer tail is cut by GetSubstringWithWholeWords over the range from
                        ' the match start to columnLength characters later, moving forward.
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Half the column length, rounded by CInt with banker's rounding (15 gives 8,
                    ' 5 gives 2), is how far before the match the window starts when the match is
                    ' centred.
                    Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                    ' The cases are tested in order: the whole item if it fits; the tail when the
                    ' match ends at or near the end or less than half a column follows it; the
                    ' head when the match starts within the first half column; otherwise the
                    ' centred window. Example: length 100, columnLength 20 and a 3-letter match at
                    ' 50 give the range 40 to 60.
                    If Len(resultItem) <= columnLength Then
                        itemToAdd = resultItem
                    ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                        ' Show the last part of the string.
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                    ElseIf index <= subStringBeginIndex Then
                        ' Show the first part of the string.
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                    Else
                        ' Show the matched text in the middle.
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Expression to find the end of the word containing the prefix.
                    Dim spaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The window ends at the first whitespace after the end of the match, or at the end
                    ' of the item if there is none.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' endOfMatch is the position just past the prefix occurrence found from index
                    ' onward, and never less than index + 1. If the prefix is not found, it falls
                    ' back to index + 1.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                    ' The index then moves to the first whitespace at or after that point, or to
                    ' the item's length. Example: in "Senior Developer Lead" with prefix "dev" at
                    ' 7, the prefix ends at 10 and the next space is at 16. With columnLength 20
                    ' the suggestion is "Senior Developer".
                    If spaceRegex.IsMatch(resultItem, endOfMatch) Then
                        index = spaceRegex.Match(resultItem, endOfMatch).Index
                    Else
                        index = resultItem.Length
                    End If

                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If
                    ' Display the string up to the end of the matched word.
                    If index <= columnLength Then
                        itemToAdd = resultItem.Substring(0, index)
                    Else
                        ' When the text up to the word end is longer than columnLength, the range
                        ' of columnLength characters ending there is taken, working backward.
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                    End If
                End If

                ' Remove the text after and before a new line around the prefix.
                Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' If the cut window no longer contains the prefix, the item is rejected and
                ' nothing is added.
                If prefixTextIndex < 0 Then
                    Return False
                End If

                ' Cuts at the first CRLF or LF at or after the prefix, so on the right only the
                ' prefix's own line remains.
                Dim regex3 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim nextNewLineIndex As Integer = -1
                If regex3.IsMatch(itemToAdd, prefixTextIndex) Then
                    nextNewLineIndex = regex3.Match(itemToAdd, prefixTextIndex).Index
                End If
                If nextNewLineIndex > -1 Then
                    itemToAdd = itemToAdd.Substring(0, nextNewLineIndex)
                End If

                ' A right-to-left scan from prefixTextIndex finds the nearest line break before
                ' the prefix, and everything up to and including it is dropped. The earlier cut
                ' lies after the prefix, so prefixTextIndex still points at it here.
                Dim regex4 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim previousNewLineIndex As Integer = -1
                If regex4.IsMatch(itemToAdd, prefixTextIndex) Then
                    previousNewLineIndex = regex4.Match(itemToAdd, prefixTextIndex).Index
                End If
                If previousNewLineIndex > -1 Then
                    itemToAdd = itemToAdd.Substring(previousNewLineIndex + regex4.Match(itemToAdd, prefixTextIndex).Length)
                End If

                ' Empty strings and duplicates are not added, so several records with the same
                ' text give one suggestion.
                If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    isAdded = True
                End If
            End If
            Return isAdded
        End Function

        Protected Overridable Sub GetPageSize()
            If Me.Pagination1.PageSize.Text.Trim() <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Prepends rows that are not yet saved to DataSource, and their UI state to UIData. Unless
        ''' ResetData is set, the visible new rows from the current repeater are rebuilt as records
        ''' from their typed text. AddNewRecord blank records then go in front of those.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            Dim newRecordList As ArrayList = New ArrayList()

            Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then Return

                Dim repItem As System.Web.UI.WebControls.RepeaterItem
                For Each repItem In rep.Items
                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)

                    ' Only visible new rows are carried over. Hidden ones, removed with the delete
                    ' button before saving, are dropped here, and that is how deleting an unsaved
                    ' row takes effect.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()

                        ' Only non-empty fields are passed to Parse with their column, so a blank
                        ' input leaves that field of the new record untouched.
                        If recControl.DateLeft.Text <> "" Then
                            rec.Parse(recControl.DateLeft.Text, EmploymentHistoryTable.DateLeft)
                        End If
                        If recControl.DateStarted.Text <> "" Then
                            rec.Parse(recControl.DateStarted.Text, EmploymentHistoryTable.DateStarted)
                        End If
                        If recControl.EmployerLocation.Text <> "" Then
                            rec.Parse(recControl.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
                        End If
                        If recControl.EmployerName.Text <> "" Then
                            rec.Parse(recControl.EmployerName.Text, EmploymentHistoryTable.EmployerName)
                        End If
                        If recControl.JobTitle.Text <> "" Then
                            rec.Parse(recControl.JobTitle.Text, EmploymentHistoryTable.JobTitle)
                        End If
                        ' The UI state is added at the same position as its record, so DataBind
                        ' pairs them by index.
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer
            ' Each blank record is inserted at index 0, ahead of the carried rows, and
            ' AddNewRecord is then reset so the next reload adds none. Example: AddNewRecord 1,
            ' one carried row and a DataSource of 10 give 12 records, with the blank one first.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EmploymentHistoryRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' The existing records are copied into a list so the new ones can be inserted in
                ' front before the list is turned back into the typed array.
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
        ''' Only saved rows are queued, since hiding an unsaved row already drops it. Ids are joined
        ''' as "[id1],[id2]".
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow)
            If rec.IsNewRecord Then
                Return
            End If

            If Me.DeletedRecordIds IsNot Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If

            ' The brackets make the match exact, so "[1]" is not found in "[11],[21]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        Public Overridable Sub SetSortByLabel2()
        End Sub

        ''' <summary>
        ''' Rebuilds the sort list, passing GetSelectedValue's result for the dropdown and its
        ''' session value so the selection can be restored.
        ''' </summary>
        Public Overridable Sub SetOrderSort2()
            Me.PopulateOrderSort2(MiscUtils.GetSelectedValue(Me.OrderSort2, Me.GetFromSession(Me.OrderSort2)), 500)
        End Sub

        ' Fill the OrderSort2 list.
        Protected Overridable Sub PopulateOrderSort2(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Items are rebuilt from scratch on each bind. Each value has the form "ColumnName
            ' Asc" or "ColumnName Desc", which OrderSort2_SelectedIndexChanged splits at its last
            ' space.
            Me.OrderSort2.Items.Clear()

            ' 1. Setup the static list items.
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Left {Txt:Ascending}"), "DateLeft Asc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Left {Txt:Descending}"), "DateLeft Desc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Started {Txt:Ascending}"), "DateStarted Asc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Started {Txt:Descending}"), "DateStarted Desc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Location {Txt:Ascending}"), "EmployerLocation Asc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Location {Txt:Descending}"), "EmployerLocation Desc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Name {Txt:Ascending}"), "EmployerName Asc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Name {Txt:Descending}"), "EmployerName Desc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Title {Txt:Ascending}"), "JobTitle Asc"))
            Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Title {Txt:Descending}"), "JobTitle Desc"))

            ' A value that cannot be selected is ignored; the check below then clears any selected
            ' value that is missing from the list.
            Try
                ' Set the selected value.
                MiscUtils.SetSelectedValue(Me.OrderSort2, selectedValue)
            Catch
            End Try

            If Me.OrderSort2.SelectedValue IsNot Nothing AndAlso Me.OrderSort2.Items.FindByValue(Me.OrderSort2.SelectedValue) Is Nothing Then
                Me.OrderSort2.SelectedValue = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Reloading and binding happen here, after every click handler has run, so a single reload
        ''' reflects all state changes made during the postback.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' PreRender event is raised just before page is being displayed.
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' Reloads only when no handler flagged an error and something asked for it: a page
                ' refresh, DataChanged from a handler, or ResetData after a save.
                ' shouldResetControl is read first because LoadData, through AddNewRecords, sets
                ' AddNewRecord back to 0.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Dim shouldResetControl As Boolean = Me.AddNewRecord > 0
                    ' Re-load the data and update the web page if necessary.
                    ' This is typically done during a postback (filter, search button, sort, pagination button).
                    ' In each of the other click handlers, simply set DataChanged to True to reload the data.
                    Me.LoadData()
                    Me.DataBind()
                    If shouldResetControl Then
                        SetFocusToAddedRow()
                    End If
                End If
            Catch ex As Exception
                ' Errors become a script alert, and the transaction is ended in Finally either
                ' way.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' <summary>
        ''' Gives focus to the first visible, editable child control of the first new row, which is
        ''' the row just added because blank rows are placed first. UpdatePanel1 is refreshed so the
        ''' focus applies on a partial postback. Only the row's direct children are checked, and the
        ''' loop stops at the first new row.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("EmploymentHistoryTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing OrElse rep.Items.Count = 0 Then Return
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem In rep.Items
                Dim recControl As EmploymentHistoryTableControlRow = DirectCast(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
                If recControl.IsNewRecord Then
                    For Each field As Control In recControl.Controls
                        If field.Visible AndAlso Me.Page.IsControlEditable(field, False) Then
                            field.Focus()
                            Dim updPan As UpdatePanel = DirectCast(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                            If updPan IsNot Nothing Then updPan.Update()
                            Return
                        End If
                    Next
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes the table state to session under the keys that Control_Init reads and
        ''' ClearControlsFromSession removes; the three places must stay in step when state is
        ''' added.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort2, Me.OrderSort2.SelectedValue)

            ' Save table control properties to the session.
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        Protected Sub SaveControlsToSession_Ajax()
            ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort2, Me.OrderSort2.SelectedValue)

            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes the same keys that SaveControlsToSession writes; DataBind calls this after
        ''' binding the rows.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            Me.RemoveFromSession(Me.OrderSort2)

            ' Clear table properties from the session.
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")

            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Runs after Control_Init on postbacks, so the values restored here replace those that
        ''' Init read from session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim() <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Dim pageSizeStr As String
            ' The pagination mode is read from the pager's "_Summary" text box. In "Infinite
            ' Pagination" the page index is never restored from view state. In "Infinite
            ' Pagination Mobile" it is reset to 0 unless the query string contains "InfiIframe".
            Dim paginationCtl As Control = Me.FindControl("Pagination1")
            Dim paginationType As String = ""
            If paginationCtl IsNot Nothing Then
                Dim summaryCtl As Control = paginationCtl.FindControl("_Summary")
                If summaryCtl IsNot Nothing Then
                    If DirectCast(summaryCtl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                        paginationType = "Infinite Pagination"
                    End If
                    If DirectCast(summaryCtl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationType = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            If Not paginationType.Equals("Infinite Pagination") Then
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If pageIndexStr IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndexStr)
                End If
            End If

            ' Page size and queued deletions are restored in every pagination mode.
            pageSizeStr = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If

            ' Load view state for pagination control.

            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' Values are written to ViewState before MyBase.SaveViewState runs, so they are included
        ''' in the saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize

            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetAddButton1()
        End Sub

        Public Overridable Sub SetDeleteButton1()
        End Sub

        Public Overridable Sub SetActions2Button()
        End Sub

        Public Overridable Sub SetFilters2Button()
            Dim themeButtonFilters2Button As IThemeButtonWithArrow = DirectCast(MiscUtils.FindControlRecursively(Me, "Filters2Button"), IThemeButtonWithArrow)
            themeButtonFilters2Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        End Sub
        
#End Region

  
#Region "Helper Properties"
            
        ''' <summary>
        ''' Each helper property searches the control tree by ID on every access, with no caching,
        ''' and yields Nothing when no control has that ID.
        ''' </summary>
        Public ReadOnly Property Actions2Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Actions2Button"), IThemeButtonWithArrow)
            End Get
        End Property
        
        Public ReadOnly Property AddButton1() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AddButton1"), ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property DeleteButton1() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton1"), ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property Filters2Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Filters2Button"), IThemeButtonWithArrow)
            End Get
        End Property
        
        Public ReadOnly Property OrderSort2() As DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort2"), DropDownList)
            End Get
        End Property
        
        Public ReadOnly Property Pagination1() As IPaginationModern
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
            End Get
        End Property
        
        Public ReadOnly Property SortByLabel2() As Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel2"), Label)
            End Get
        End Property
        
        Public ReadOnly Property ToggleAll2() As CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ToggleAll2"), CheckBox)
            End Get
        End Property
        
#End Region

  
#Region "Helper Functions"
        
        ''' <summary>
        ''' URL expressions are evaluated by the page, with this table as the context control.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        ''' <summary>
        ''' Only URLs with parameters meant for this table are processed. A URL containing "{" then
        ''' needs a checked row, and the first checked row's record supplies the values; any other
        ''' URL is returned unchanged.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl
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
        
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As EmploymentHistoryRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' With includeSession False, an extra False argument is forwarded; True uses the
                ' four-argument overload.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function
        
        
        ''' <summary>
        ''' The position counts every row that GetRecordControls finds, hidden ones included; -1
        ''' means no row is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
        
            Dim counter As Integer = 0
            Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow2.Checked Then
                    Return counter
                End If
                counter += 1
            Next recControl
            Return -1
        
        End Function
        
    
        
        ''' <summary>
        ''' Returns the first checked row in control-tree order, or Nothing when none is checked.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EmploymentHistoryTableControlRow
        
            Dim selectedList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
                    
        End Function
        
    
        
        ''' <summary>
        ''' Rows without a SelectRow2 checkbox are skipped; 25 is only the list's initial capacity.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EmploymentHistoryTableControlRow()
        
            Dim recControl As EmploymentHistoryTableControlRow
            Dim list As New ArrayList(25)
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow2 IsNot Nothing AndAlso recControl.SelectRow2.Checked Then
                    list.Add(recControl)
                End If
            Next recControl
            Return CType(list.ToArray(GetType(EmploymentHistoryTableControlRow)), EmploymentHistoryTableControlRow())
            
        End Function
        
    
        
        ''' <summary>
        ''' Throws the localized no-selection error when nothing is checked. With deferral, saved
        ''' rows are queued in DeletedRecordIds, and every selected row is hidden and unchecked,
        ''' leaving the database change to SaveData. Without deferral, each row is deleted at once
        ''' and a full reload is requested.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        
            Dim recList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    ' Unchecking keeps the hidden row out of later GetSelectedRecordControls
                    ' results, which URL expressions and further deletes rely on.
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
    
#End Region

  
    ''' <summary>
    ''' Collects every row control with this ID anywhere below the table, in control-tree order;
    ''' SaveData, selection and deletion all walk rows in this order.
    ''' </summary>
    Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
        Dim recList As New List(Of EmploymentHistoryTableControlRow)()
        Dim recControl As EmploymentHistoryTableControlRow
        For Each recControl In MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
            recList.Add(recControl)
        Next
        Return recList.ToArray()
  End Function
  
    
    ''' <summary>
    ''' Replaces Page with the typed application page; DirectCast throws InvalidCastException if the
    ''' control sits on any other page type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    
#Region "Page State"

     
    ''' <summary>
    ''' -1 means not counted yet. TotalRecords and TotalPages fill these in lazily, and LoadData
    ''' sets both to 0 when no query runs.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1
    ''' <summary>
    ''' Set by the Last button and by LoadData when a page comes back empty; it makes LoadData
    ''' compute the last page index from the record count.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
      
    ''' <summary>
    ''' Holds the bracketed ids of queued rows and travels between requests through view state and
    ''' session.
    ''' </summary>
    Private _DeletedRecordIds As String
    '
    ' The unique identifiers of the deleted records.
    ' Deleting a record just pushes its Key with the DeletedRecordIds, which
    ' are submitted to the database in SaveData Event Handler.
    '
  Public Property DeletedRecordIds() As String
    Get
      Return Me._DeletedRecordIds
    End Get
    Set(ByVal value As String)
      Me._DeletedRecordIds = value
    End Set
  End Property

  ''' <summary>
  ''' The getter counts matching rows on first use through the join and the where clause. The setter
  ''' also sets TotalPages when PageSize is positive: 23 records at 10 per page give 3 pages.
  ''' </summary>
  Public Property TotalRecords() As Integer
    Get
      If Me._TotalRecords < 0 Then
        Me._TotalRecords = EmploymentHistoryTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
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

  Public Property TotalPages() As Integer
    Get
      If Me._TotalPages < 0 Then
        ' When the page count is unknown, it is derived from TotalRecords, which may run the count
        ' query first.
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
      
    Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
    
  ''' <summary>
  ''' Holds the OrderBy that CreateOrderBy returns. It is set from session in Control_Init and from
  ''' view state on postback, and changed by the sort dropdown.
  ''' </summary>
  Public Overloads Property CurrentSortOrder() As OrderBy
    Get
      Return Me._CurrentSortOrder
    End Get
    Set(ByVal value As OrderBy)
      Me._CurrentSortOrder = value
    End Set
  End Property
  
    ''' <summary>
    ''' Stores records in the base _DataSource field and reads them back as an
    ''' EmploymentHistoryRecord array.
    ''' </summary>
    Public Shadows Property DataSource() As EmploymentHistoryRecord()
      Get
        Return DirectCast(Me._DataSource, EmploymentHistoryRecord())
      End Get
      Set(ByVal value As EmploymentHistoryRecord())
        Me._DataSource = value
      End Set
    End Property
            
  ' Generate the event handling functions for pagination events.
  
  ' event handler for ButtonControl
  Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Try
      
        Me.PageIndex = 0
  
      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      
    Catch ex As Exception
      ' ErrorOnPage keeps Control_PreRender from reloading on this request, so the page shows its
      ' current rows along with the alert.
      Me.Page.ErrorOnPage = True
    
      ' Report the error message to the end user
      
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
    End Try
  End Sub
  
  ' event handler for ButtonControl
  Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Try
      
        ' No index is computed here; LoadData derives the last page index from the record count.
        Me.DisplayLastPage = True
  
      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
    
      ' Report the error message to the end user
      
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
    End Try
  End Sub
  
  ' event handler for ButtonControl
  Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Try
      
        ' The index is not checked against the total; if the page comes back empty, LoadData falls
        ' back to the last page.
        Me.PageIndex += 1
  
      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
    
      ' Report the error message to the end user
      
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
    End Try
  End Sub
  
  ' event handler for ButtonControl
  Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    Try
  
      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      
          ' The page size comes from the pager, and the typed page number is 1-based, so "3" gives
          ' PageIndex 2. A non-numeric entry makes Integer.Parse throw, which is reported as an
          ' alert with ErrorOnPage set, so the reload is skipped.
          Me.PageSize = Me.Pagination1.GetCurrentPageSize()
          Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1
    
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
    
      ' Report the error message to the end user
      
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
    End Try
  End Sub
  
  ' event handler for ButtonControl
  Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Try
      
        ' DataChanged is set only when a previous page exists, so at page 0 no reload is
        ' requested.
        If (Me.PageIndex > 0) Then
          Me.PageIndex -= 1
        
      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      End If
      
    Catch ex As Exception
      Me.Page.ErrorOnPage = True
    
      ' Report the error message to the end user
      
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
    End Try
  End Sub
  
    ' Generate the event handling functions for button events.
    
    ' event handler for Button with Layout
    Public Overridable Sub AddButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
        
      DbUtils.StartTransaction()
  
            ' Requests one blank row. LoadData then rebuilds from the rows on screen,
            ' AddNewRecords prepends the blank row, and PreRender moves focus to it.
            Me.AddNewRecord = 1

      ' Setting the DataChanged to True results in the page being refreshed with the 
      ' most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True
      
        Catch ex As Exception
          ' Rolls back through the page and flags the error, so PreRender skips the reload.
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
        
      ' Report the error message to the end user
      
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub
          
    ' event handler for Button with Layout
    Public Overridable Sub DeleteButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
        
      DbUtils.StartTransaction()
  
            ' Nothing is deleted when the page reports a refresh. Deletion is deferred, so rows
            ' are only hidden and queued, and DataChanged is not set, so no reload brings them
            ' back before SaveData.
            If Not Me.Page.IsPageRefresh Then
                
        Me.DeleteSelectedRecords(True)
            
        
          SetFormulaControls()
            End If
            
      
        Catch ex As Exception
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
        
      ' Report the error message to the end user
      
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub
          
    ' event handler for Button with Layout
    Public Overridable Sub Actions2Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        
        Catch ex As Exception
      Me.Page.ErrorOnPage = True

      ' Report the error message to the end user
      
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
        Finally
        End Try
    End Sub
          
    ' event handler for Button with Layout
    Public Overridable Sub Filters2Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        
        Catch ex As Exception
      Me.Page.ErrorOnPage = True

      ' Report the error message to the end user
      
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
        Finally
        End Try
    End Sub
  
' Generate the event handling functions for filter and search events.
  
    ' event handler for DropDownList
    Protected Overridable Sub OrderSort2_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
          
          ' Example: "EmployerName Desc" becomes "EMPLOYERNAME DESC" and splits into
          ' "EMPLOYERNAME" and "DESC". Removing the last token and trimming leaves "EMPLOYERNAME",
          ' which is then replaced by the InternalName of any column whose upper-cased Name equals
          ' it.
          Dim formattedOrderValue As String = OrderSort2.SelectedValue.ToUpper
          Dim formattedOrderValueArr() As String = Split(formattedOrderValue, " ")
      
          If formattedOrderValue <> "" Then 
              formattedOrderValue = formattedOrderValue.Replace(formattedOrderValueArr(formattedOrderValueArr.Length - 1), "").TrimEnd()
              For Each column As BaseColumn In EmploymentHistoryTable.GetColumns()
                  If column.Name.ToUpper = formattedOrderValue Then 
                      formattedOrderValue = column.InternalName.ToString()
                      
                  End If
              Next column
          End If
          
          
          Dim sortOrderItem As OrderByItem = Me.CurrentSortOrder.Find(EmploymentHistoryTable.GetColumnByName(formattedOrderValue))
          If (sortOrderItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing) Then
            ' If this table is sorted by this column, then reverse the direction; otherwise, sort ascending.
            
            If EmploymentHistoryTable.GetColumnByName(formattedOrderValue) IsNot Nothing Then
            ' The existing order is cleared only when the parsed value names a real column, so the
            ' chosen column replaces the old sort instead of being added to it.
            Me.CurrentSortOrder.Reset()
            End If
            ' A GeoOrderBy is replaced by a plain OrderBy before the column is added.
            If (TypeOf (Me.CurrentSortOrder) Is GeoOrderBy) Then
              Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            
            If formattedOrderValue <> "--PLEASE_SELECT--" AndAlso EmploymentHistoryTable.GetColumnByName(formattedOrderValue) IsNot Nothing Then
              ' The direction is taken from the last token of the upper-cased value; a token
              ' containing ASC gives ascending and one containing DESC gives descending.
              If formattedOrderValueArr(formattedOrderValueArr.Length - 1).Contains("ASC") Then
                Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(formattedOrderValue), OrderByItem.OrderDir.Asc)
              ElseIf formattedOrderValueArr(formattedOrderValueArr.Length - 1).Contains("DESC") Then
                Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(formattedOrderValue), OrderByItem.OrderDir.Desc)
              End If
            End If
            
          End If
          ' Setting the DataChanged to True results in the page being refreshed with the 
          ' most recent data from the database.  This happens in PreRender event
          ' based on the current sort, search and filter criteria.
          Me.DataChanged = True
          
        End Sub
  
#End Region


End Class

End Namespace
