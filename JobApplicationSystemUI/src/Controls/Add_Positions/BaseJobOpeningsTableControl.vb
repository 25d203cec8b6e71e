#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Collections.Generic

#End Region

  
Namespace Controls.Add_Positions

#Region "BaseJobOpeningsTableControl Class"


''' <summary>
''' The BaseJobOpeningsTableControl implements the UI Table Control for the JobOpenings table
''' It includes functionality to order and filter records, and is connected to
''' a database control that is used to retrieve records 
''' </summary>
Public Class BaseJobOpeningsTableControl
        Inherits BaseApplicationTableControl

#Region "Event Handlers"
        
        ''' <summary>
        ''' Restores the sort dropdown, sort order and paging from session. On a first request only,
        ''' the dropdown is seeded with the stored sort value.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            If Not Page.IsPostBack Then
                Dim sortSearchStr As String = ""
                If InSession(Me.OrderSort1) Then
                    sortSearchStr = GetFromSession(Me.OrderSort1)
                End If
                
                ' A stored search prompt, in literal or localized form, counts as no value and is
                ' never offered as a sort option.
                If (StringUtils.InvariantEquals(sortSearchStr, "Search for", True) Or StringUtils.InvariantEquals(sortSearchStr, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                    sortSearchStr = ""
                End If
                If sortSearchStr <> "" Then
                    ' The stored value is added as an item first because a value that is not in
                    ' the list cannot be selected.
                    Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(sortSearchStr, sortSearchStr))
                    Me.OrderSort1.SelectedValue = sortSearchStr
                End If
            End If
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' The session holds these as strings, with defaults of 10 rows and page 0. Stored text
            ' that is not numeric makes CInt throw.
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Runs on every load. It stores the sort selection and the page path under
            ' "AppRelativeVirtualPath", which the search overload of CreateWhereClause reads from
            ' session.
            Me.SaveControlsToSession_Ajax()

            ' Show confirmation message on Click
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")
            ' Setup the event handlers
        
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

            ' Handlers attached with AddHandler are not kept between requests. Load therefore
            ' attaches all of them on every request, before postback events are raised.
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            AddHandler AddButton.Click, AddressOf AddButton_Click

            AddHandler DeleteButton.Click, AddressOf DeleteButton_Click

            AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click

            AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click
        
            AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
        
        End Sub

#End Region

#Region "Helper Properties"
        
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Loads the current page of job openings for the selected position into DataSource, then
        ''' appends any new rows.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.

            Try

                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table
                ' Use WHERE clause to constrain the search (Refer to LoadData documentation)
                Dim wc As WhereClause = CreateWhereClause()

                ' RunQuery is false when no saved Positions record is on the page. The table is
                ' then shown empty, and both totals are set to 0 so pagination disables Next and
                ' Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = CType(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                    ' Add records to the list if needed.
                    AddNewRecords()
                    _TotalRecords = 0
                    _TotalPages = 0
                    Return
                End If

                ' Call OrderBy to determine the order - either use the ordering
                ' defined on the Query Wizard, or specified by user (by clicking on column heading)
                Dim sortOrder As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Get the total number of records to be displayed
                If Me.DisplayLastPage Then
                    ' The cached _TotalRecords is reused when it is 0 or more. Example: 23 records
                    ' with a page size of 10 gives Ceiling(2.3) = 3 pages, so PageIndex becomes 2.
                    ' With 0 records PageIndex becomes -1, which the clamp below turns into 0.
                    Dim recordCount As Integer = If(_TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
                    Dim totalPages As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
                    Me.PageIndex = totalPages - 1
                    
                End If

                ' This clamp also catches the -1 produced for an empty table on the last-page
                ' path.
                If PageIndex < 0 Then
                    PageIndex = 0
                End If

                If PageSize < 1 Then
                    PageSize = 1
                End If

                ' When an add is pending, the page is not re-queried. Rows already saved are
                ' rebuilt from their records plus the values typed into them, so unsaved edits
                ' survive the reload. New rows are skipped here because AddNewRecords adds them
                ' back to the front.
                If Me.AddNewRecord > 0 Then
                    ' Get the currently entered data on the page.
                    Dim recList As New ArrayList()
                    For Each controlRecord As Add_Positions.JobOpeningsTableControlRow In Me.GetRecordControls()
                        If Not controlRecord.IsNewRecord Then
                            controlRecord.DataSource = controlRecord.GetRecord()
                            controlRecord.GetUIData()
                            recList.Add(controlRecord.DataSource)
                            Me.UIData.Add(controlRecord.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(recList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                Else
                    Me.DataSource = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
                
                ' An empty page, such as an index past the end after rows were removed, is retried
                ' once on the last page. Setting DisplayLastPage before the call means the
                ' recursion runs at most once.
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If
                

                ' Add any new records in datasource.
                AddNewRecords()


            Catch ex As Exception
                ' Report the error message to the end user
                Dim errorMessage As String = ex.Message
                If (ex.InnerException IsNot Nothing) Then
                    errorMessage &= " InnerException: " & ex.InnerException.Message
                End If
                ' The new message joins both messages, e.g. "Timeout. InnerException: Network
                ' error". The exception passed on is ex.InnerException, not ex.
                Throw New Exception(errorMessage, ex.InnerException)
            End Try

        End Sub

        ' Get records for JobOpenings_Table
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobOpeningsRecord()

            ' The listing page uses a subset of the table's columns - only read the columns included in the grid
            Dim selectColumns As New ColumnList()
            
            ' Optimization: only Join to other tables if there are columns from them displayed on the page
            If selectColumns.Count = 0 Then
                Return JobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
            
            Dim t As New JobOpeningsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(selectColumns)
            orderBy.ExpandForeignKeyColums = False
            Dim recList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(recList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End Function

        ' Gets the total number of records to be displayed
        Public Overridable Overloads Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

            ' The listing page uses a subset of the table's columns - only read the columns included in the grid
            Dim selectColumns As New ColumnList()
            
            ' Optimization: only Join to other tables if there are columns from them displayed on the page
            If selectColumns.Count = 0 Then
                Return JobOpeningsTable.GetRecordCount(join, where)
            End If
            
            Dim t As New JobOpeningsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(selectColumns)
            Dim cnt As Integer = CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
            Return cnt
        End Function


        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record for each row 
            ' in the table.  To do this it calls the DataBind for each of the rows in the
            ' table.

            ' Call the base class's method first.  
            MyBase.DataBind()

            ' Clear controls from Session. This needs to be done before any further processing is done so as not to offset the saving and restoration of controls.
            Me.ClearControlsFromSession()

            ' Without data, pagination and buttons keep their previous state.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Runs for the DepartmentID column over all rows before any row binds.
            Me.PreFetchForeignKeyValues()
                    
            Me.BindPaginationControls()

            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then 
                Return 
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As Add_Positions.JobOpeningsTableControlRow = CType(repItem.FindControl("JobOpeningsTableControlRow"), Add_Positions.JobOpeningsTableControlRow)
                ' Repeater items follow DataSource order, and UIData is kept in the same order.
                ' Row n therefore gets DataSource(n) and, when present, UIData(n).
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows queued for deferred deletion stay bound but hidden until SaveData deletes
                ' them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' setting the state of OrderSort1
            Me.SetOrderSort1()
            Me.SetSortByLabel1()

            ' setting the state of AddButton            
            Me.SetAddButton()

            ' setting the state of DeleteButton            
            Me.SetDeleteButton()

            Me.SetActions1Button()

            Me.SetFilters1Button()

            Me.SetFormulaControls()

            ' Call the Set methods for each controls on the panel
            Me.SetFilters1Button()
        End Sub

        Public Overridable Sub SetFormulaControls() 
        End Sub


        Public Sub PreFetchForeignKeyValues()
            If Not IsNothing(Me.DataSource) Then
            Me.Page.PregetDfkaRecords(JobOpeningsTable.DepartmentID, Me.DataSource)
            
            End If
        End Sub


        
        Public Overridable Sub RegisterPostback() 
        
        End Sub
        
        ''' <summary>
        ''' The evaluator's Variables are cleared on every call, so a passed-in evaluator loses
        ''' earlier variables. A null result gives "".
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' Pass variables if any
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each pair As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(pair.Key, pair.Value)
                Next
            End If

            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            Dim result As Object = e.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            ' The format is applied only when the formula has no "Format(" call of its own, so the
            ' value is not formatted twice.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If

            Return result.ToString()

        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' AddressOf binds the delegate to the overload whose signature matches it.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Public Overridable Sub ResetControl()

            Me.OrderSort1.ClearSelection()

            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Me.PageIndex = 0

        End Sub

        Public Overridable Sub ResetPageControl()
            ' Reset the page control, if the "Last" page was selected.
            Me.PageIndex = 0
        End Sub
        
        Protected Overridable Sub BindPaginationControls()
        
            ' Setup the pagination controls.

            ' Bind the buttons for JobOpeningsTableControl pagination.
            
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then 
                ' The displayed page is 1-based. An empty page shows "0".
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' JobOpeningsTableControl pagination buttons.
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' The _TotalPages field is read, not the property, so an uncounted total (-1) does not
            ' start a count query. Next and Last stay enabled until the count is known. Example:
            ' with 3 pages and PageIndex 2, both are disabled.
            If _TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            If _TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            
        End Sub

        ''' <summary>
        ''' Queued rows are deleted and visible rows are saved. Rows that are hidden but not queued
        ''' are skipped.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' This method enumerates through all the records in a table
            ' and calls the Save method for the UI row.
            For Each recCtl As JobOpeningsTableControlRow In Me.GetRecordControls()
                If InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' These flags make PreRender reload from the database and drop unsaved new rows.
            Me.DataChanged = True
            Me.ResetData = True

            ' Set IsCreatedRecord to False for all records after saving.
            For Each recCtl As JobOpeningsTableControlRow In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next

            ' Cleared so the reloaded rows are neither hidden nor deleted again.
            Me.DeletedRecordIds = Nothing

        End Sub

        
        ' Create a where clause for those records that join back to the parent table, in a 1-n relationship
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            ' Create a filter for a JOIN (only where conditions).
            Dim filter As New CompoundFilter()

            Return filter
        End Function

        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        Public Overridable Overloads Function CreateWhereClause() As WhereClause
            ' InnerFilter is cleared on the shared JobOpeningsTable.Instance, so a filter from an
            ' earlier call does not carry over.
            JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            
            ' Initialize clause for keeping track of search data values to be filtered by column
            Dim hasSearchWhereClauseColumns As Boolean = False
            Dim hasSearchSpecialWhereClauseColumns As Boolean = False
            Dim searchWhereClauseKeyValue As New KeyValue()

            Dim jobPositionRSC As PositionsRecordControl
            jobPositionRSC = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "PositionsRecordControl"), PositionsRecordControl)
            ' Rows are filtered only when a Positions record control exists and its record is
            ' created with an ID0 value. An unsaved parent has no ID to filter by.
            If Not IsNothing(jobPositionRSC) AndAlso Not IsNothing(jobPositionRSC.GetRecord()) AndAlso jobPositionRSC.GetRecord().IsCreated AndAlso Not IsNothing((CType(jobPositionRSC.GetRecord(), PositionsRecord)).ID0) Then
                wc.iAND(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, (CType(jobPositionRSC.GetRecord(), PositionsRecord)).ID0.ToString())
                ' The same value is kept in a KeyValue and written to session as XML below. The
                ' search overload of CreateWhereClause reads it back from there.
                searchWhereClauseKeyValue.AddElement(JobOpeningsTable.JobPosition.InternalName, (CType(jobPositionRSC.GetRecord(), PositionsRecord)).ID0.ToString())
            Else
                ' Can't load without  a value for a required parameter.
                wc.RunQuery = False
                Return wc
            End If

            ' Then add this where clause as a super filter
            System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause") = searchWhereClauseKeyValue.ToXmlString()
            Return wc
        End Function

        Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            
            ' CreateWhereClause() Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            
            ' Initialize clause for keeping track of search data values to be filtered by column
            Dim hasSearchWhereClauseColumns As Boolean = False
            Dim hasSearchSpecialWhereClauseColumns As Boolean = False
            
            Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            Dim searchWhereClauseString As String = DirectCast(System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause"), String)
            ' Without a session value in XML key form, the clause has no conditions.
            If Not (searchWhereClauseString Is Nothing) AndAlso KeyValue.IsXmlKey(searchWhereClauseString) Then
                
                Dim searchWhereClauseKeyValue As KeyValue = KeyValue.XmlToKey(searchWhereClauseString)
           
                If (Not (searchWhereClauseKeyValue Is Nothing)) AndAlso searchWhereClauseKeyValue.ContainsColumn(JobOpeningsTable.JobPosition) Then
                    wc.iAND(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, searchWhereClauseKeyValue.GetColumnValue(JobOpeningsTable.JobPosition).ToString)
                End If
            End If

            Return wc
        End Function
        
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' To show remaing matched characters on target box
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            ' Slices the result around the matched text as per the specified
            ' parameters to yield the relevant portion of the result to show to the user
            ' Adds the relevant portion to the result list if not already present
            ' Returns True if the relevant text could be added
            ' Returns False if no match is found for the relevant portion - due to
            '       change in returned result by web service if different WhereClause,
            '       Or due to stripHTML being true and HTML tags splitting the text to match at server end


            ' To strip HTML markup for matching and displaying results
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Culture-aware upper-casing makes the match ignore case. IndexOf gives -1 when there
            ' is no match.
            Dim MatchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim result As String = ""
            Dim stringFound As Boolean = False

            ' Matching the prefixText with words in result starting with the prefixText
            Dim Match_Found As Boolean = False
            ' Word-start matching runs only when the prefix does not already start the item.
            ' AutoTypeAheadWordSeparators goes into the pattern as regex text; prefixText is
            ' escaped, so characters such as "(" or "*" in it are matched literally.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And MatchIndex <> 0 Then
                Dim regexWholeWord As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regexWholeWord.IsMatch(resultItem) Then
                    MatchIndex = regexWholeWord.Match(resultItem).Index
                    Match_Found = True
                End If
                If MatchIndex >= 0 AndAlso Not (resultItem(MatchIndex).ToString() = " ") Then
                    Dim regexSubWord As New System.Text.RegularExpressions.Regex(("\S*" & (AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText))), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If regexSubWord.IsMatch(resultItem) Then
                        MatchIndex = regexSubWord.Match(resultItem).Index
                        Match_Found = True
                    End If
                End If
            End If


            ' If the autoTypeAneadSearch is set to match the searching string 
            ' only at the beginning of the resultItem or in case prefixText
            ' starts resultItem then the portion of the resultItem with a 
            ' trailing or leading whitespace is extracted and its equivalent
            ' relevant portion is added to resultList
            If (MatchIndex = 0 Or Match_Found Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

                ' Displaying text occurring after the matched prefixText
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                    ' If "AnyWhereInString" is selected and the string is embedded
                    ' in the middle of a word then the MatchIndex of the beginning 
                    ' of that word is calculated to show remaining matched characters on target box


                    Dim subWordRegex As New System.Text.RegularExpressions.Regex(("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If subWordRegex.IsMatch(resultItem) Then
                            MatchIndex = subWordRegex.Match(resultItem).Index
                            Match_Found = True
                        End If
                    End If

                    ' This block allows the prefixText and result to have a length 
                    ' less than the control's ListItemLength
                    If (Len(resultItem) - MatchIndex) <= columnLength Then
                        If MatchIndex = 0 Then
                            result = resultItem
                        Else
                            result = resultItem.Substring(MatchIndex)
                        End If
                    Else
                        result = StringUtils.GetSubstringWithWholeWords(resultItem, MatchIndex, MatchIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                    
                Else
                    If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                        ' CInt rounds halves to even, e.g. columnLength 15 gives 8 and 13 gives 6.
                        Dim DisplayCharactersLength As Integer = CInt(columnLength / 2)
                        ' Matched controls' ListItemLength are less than the length of string
                        If Len(resultItem) <= columnLength Then
                            result = resultItem
                        ElseIf (((MatchIndex + Len(prefixText)) >= (Len(resultItem) - 1)) OrElse ((Len(resultItem) - MatchIndex) < DisplayCharactersLength)) Then
                            ' The match is near the end, so the last columnLength characters are
                            ' shown.
                            result = StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) - columnLength), (Len(resultItem) - 1), StringUtils.Direction.Backward) ' to the end
                        ElseIf ((MatchIndex) <= DisplayCharactersLength) Then
                            result = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward) ' from the start
                        Else
                            result = StringUtils.GetSubstringWithWholeWords(resultItem, (MatchIndex - DisplayCharactersLength), (MatchIndex - DisplayCharactersLength) + columnLength, StringUtils.Direction.Both) ' some in the middle
                        End If


                    Else

                        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                            ' Displaying text occurring before the matched prefixText
                            ' If text after prefixText contains whitespaces then the Index
                            ' of the first whitespace character is calculated to show remaining
                            ' matched characters on the UITextbox 
                            Dim wordRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            ' The window is extended to the first whitespace after the end of
                            ' the match. Example: "Senior Java Developer" with the match at 7 finds
                            ' the space at 11. Since 11 <= 20, the result is "Senior Java".
                            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(MatchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), MatchIndex + 1) Else endOfMatch = MatchIndex + 1
                            If wordRegex.IsMatch(resultItem, endOfMatch) Then
                                MatchIndex = wordRegex.Match(resultItem, endOfMatch).Index
                            Else
                                ' If space not found, show till end
                                MatchIndex = resultItem.Length
                            End If
                            If MatchIndex > Len(resultItem) Then
                                MatchIndex = Len(resultItem)
                            End If

                            ' If found string is at the end of the match then the 
                            ' last ListItemLength characters are displayed in the Dropdown
                            If MatchIndex <= columnLength Then
                                result = resultItem.Substring(0, MatchIndex)
                            Else
                                result = StringUtils.GetSubstringWithWholeWords(resultItem, (MatchIndex - columnLength), MatchIndex, StringUtils.Direction.Backward)
                            End If
                        End If
                    End If
                End If


                ' The relevant portion of the resultItem is again searched
                ' to avoid any IndexOutOfRange type error
                Dim tempMatchIndex As Integer = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

                ' Returns False if prefixText is not found in the relevant portion
                If tempMatchIndex < 0 Then
                    ' The trimmed window can lose the prefix, e.g. when whole-word cutting or HTML
                    ' stripping moves it. Nothing is added then.
                    Return False
                End If

                ' Create regular expression to find carriage return
                Dim newlineReg As New System.Text.RegularExpressions.Regex(("(" & (ControlChars.CrLf & "|" & ControlChars.Lf) & ")"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Ensure result does not contain carriage return before
                ' matched text. If it does then trim everything before the
                ' carriage return.
                Dim newlineIndex As Integer = -1
                ' Text from the first line break after the match onward is dropped.
                If newlineReg.IsMatch(result, tempMatchIndex) Then
                    newlineIndex = newlineReg.Match(result, tempMatchIndex).Index
                End If
                If newlineIndex > -1 Then
                    result = result.Substring(0, newlineIndex)
                End If

                ' Create right to left regular expression to find
                ' last carriage return before matched text. If found 
                ' then trim everything including and before the
                ' last carriage return.
                Dim newlineRegRTL As New System.Text.RegularExpressions.Regex(("(" & (ControlChars.CrLf & "|" & ControlChars.Lf) & ")"), System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim newlineIndexRTL As Integer = -1
                ' The right-to-left search finds the last line break before the match, and
                ' everything up to and including it is dropped. Example: "Team A\r\nJava Dev" with
                ' the match at 8 finds "\r\n" at 6 (length 2), leaving "Java Dev".
                If newlineRegRTL.IsMatch(result, tempMatchIndex) Then
                    newlineIndexRTL = newlineRegRTL.Match(result, tempMatchIndex).Index
                End If
                If newlineIndexRTL > -1 Then
                    result = result.Substring((newlineIndexRTL + newlineRegRTL.Match(result, tempMatchIndex).Length))
                End If


                ' Adding the relevant portion to the ArrayList
                If Not String.IsNullOrEmpty(result) AndAlso Not resultList.Contains(result) Then
                    resultList.Add(result)
                    ' If Match_Found True then a string is generated for column data
                    stringFound = True
                End If
            End If
            Return stringFound
        End Function

    Protected Overridable Sub GetPageSize()
        If Me.Pagination.PageSize.Text.Trim <> "" Then
            Try

            Catch ex As Exception
            End Try
        End If

    End Sub
        
        ' Add records to the list if needed, before binding to the datasource control 
        Protected Overridable Sub AddNewRecords()
            ' New-row records and their preserved UI data are built in matching order and both are
            ' inserted at the front. This keeps UIData(n) paired with DataSource(n), which
            ' DataBind relies on.
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not ResetData Then
                ' When ResetData is set, after a save or an immediate delete, unsaved new rows are
                ' dropped and not rebuilt. When it is not set, each visible unsaved row is rebuilt
                ' from its inputs, and a blank input leaves its field unparsed.
                Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then 
                    Return 
                End If
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    Dim recControl As Add_Positions.JobOpeningsTableControlRow = CType(repItem.FindControl("JobOpeningsTableControlRow"), Add_Positions.JobOpeningsTableControlRow)

                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As New JobOpeningsRecord()

                        If BaseClasses.Utils.MiscUtils.IsValueSelected(recControl.DepartmentID) Then
                            rec.Parse(recControl.DepartmentID.SelectedItem.Value, JobOpeningsTable.DepartmentID)
                        End If
                        If recControl.Description.Text <> "" Then
                            rec.Parse(recControl.Description.Text, JobOpeningsTable.Description)
                        End If
                        If recControl.ExpirationDate.Text <> "" Then
                            rec.Parse(recControl.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
                        End If
                        If recControl.OpenDate.Text <> "" Then
                            rec.Parse(recControl.OpenDate.Text, JobOpeningsTable.OpenDate)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0

            ' Example: with AddNewRecord = 1 and two unsaved rows on the page, the order becomes
            ' blank, row 1, row 2, followed by the fetched records.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New JobOpeningsRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            
            ' Reset so the next load does not add the blank rows again.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
            End If

            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub


      
        Public Sub AddToDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow)
            ' A new row has no stored record, so there is nothing to delete later.
            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are stored as "[id]" joined by commas, e.g. "[3],[12]". The brackets make the
            ' IndexOf test in InDeletedRecordIds match whole ids only, so "[1]" is not found
            ' inside "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow) As Boolean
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
        Private _DeletedRecordIds As String

        Public Overridable Sub SetSortByLabel1()
        
        End Sub

      
        Public Overridable Sub SetOrderSort1() 
               
            Me.PopulateOrderSort1(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
            
        End Sub

        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            ' Fill the OrderSort1 list.
            Me.OrderSort1.Items.Clear()

            ' Each value is "ColumnName Direction", which OrderSort1_SelectedIndexChanged splits
            ' on the last space. The placeholder value has no space.
            Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Department {Txt:Ascending}"), "DepartmentID Asc"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Department {Txt:Descending}"), "DepartmentID Desc"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Expiration Date {Txt:Ascending}"), "ExpirationDate Asc"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Expiration Date {Txt:Descending}"), "ExpirationDate Desc"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Ascending}"), "OpenDate Asc"))
            Me.OrderSort1.Items.Add(new System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Descending}"), "OpenDate Desc"))
                
            Try
                ' Clear the selection before setting the given selection
                BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try

            ' A value that is not in the rebuilt list is cleared, so no stale selection remains.
            If OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
                Me.OrderSort1.SelectedValue = Nothing
            End If
            
        End Sub

        ''' <summary>
        ''' Data is reloaded only when there is no page error and a refresh, change or reset was
        ''' requested. All work runs in one transaction that Finally always ends, and errors are
        ''' shown as an alert, not thrown.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
            ' PreRender event is raised just prior to page being rendered to the browser.
            ' Do any populations and setting of visibilities just prior to
            ' page being rendered to the browser.
            Try
                
                DbUtils.StartTransaction
                
                Me.RegisterPostback()

                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data from the database and update the page only if
                    ' refreshing the page or if data has changed.
                    ' Populate the data from the datasource into the user interface controls.
                    
                    Dim added As Boolean = Me.AddNewRecord > 0
                    ' added was read before this call because AddNewRecords sets AddNewRecord back
                    ' to 0.
                    Me.LoadData()
                    Me.DataBind()
                    If added Then
                        Me.SetFocusToAddedRow()
                    End If
                
                End If
                                
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Focus goes to the first visible editable child of the first new row only. UpdatePanel1
        ''' is updated so the focus takes effect on a partial postback.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
             Dim rep As System.Web.UI.WebControls.Repeater = CType(Me.FindControl("JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
             If rep IsNot Nothing Then
             
                If rep.Items.Count = 0 Then
                   Return ' nothing to set focus to
                End If
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                   Dim rec As Add_Positions.JobOpeningsTableControlRow = CType(repItem.FindControl("JobOpeningsTableControlRow"), Add_Positions.JobOpeningsTableControlRow)
                   If rec.IsNewRecord Then
                       Dim ctl As Control
                       For Each ctl In rec.Controls
                           If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False) Then 
                               ctl.Focus()
                               Dim panel As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                               If panel IsNot Nothing Then
                                   panel.Update()
                               End If
                               Return
                           End If
                       Next
                       Return
                   End If
                Next
             End If

        End Sub
        
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
                
                If (Not Me.CurrentSortOrder Is Nothing) Then
                    Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
                End If
                
                Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
                Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
                    
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)            
        End Sub
        
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            ' Save filter controls to values to session.
            
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Called from DataBind after the base bind, before rows are processed, so saved state is
        ''' not restored twice.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            RemoveFromSession(Me.OrderSort1)

            RemoveFromSession(Me, "Order_By")                
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")
            
            RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        
        ''' <summary>
        ''' View state is loaded after Init, so on postback the sort order, page index and page size
        ''' read here replace the session values Control_Init set.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("JobOpeningsTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Dim currTableObj As String
            Dim paginationCtl As Control = Me.FindControl("Pagination")
            Dim paginationUIType As String = ""
            If Not paginationCtl Is Nothing Then 
                Dim summaryCtl As Control = paginationCtl.FindControl("_Summary")
                If Not summaryCtl Is Nothing Then 
                    Dim PaginationModernTextBox As System.Web.UI.WebControls.TextBox = 
                        CType(summaryCtl, System.Web.UI.WebControls.TextBox)
                    If PaginationModernTextBox.Text.Equals("Infinite Pagination") Then
                        paginationUIType = "Infinite Pagination"
                    End If
                    If PaginationModernTextBox.Text.Equals("Infinite Pagination Mobile") Then
                        paginationUIType = "Infinite Pagination Mobile"
                    End If
                End If
            End If
            ' Under "Infinite Pagination" the page index is not restored from view state. Under
            ' "Infinite Pagination Mobile" it is reset to 0 unless the query string contains
            ' InfiIframe.
            If Not paginationUIType.Equals("Infinite Pagination") Then
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") Then
                    If paginationUIType.Equals("Infinite Pagination Mobile") Then
                        ViewState("Page_Index") = 0
                    End If
                End If
                currTableObj = CType(ViewState("Page_Index"), String)
                If currTableObj IsNot Nothing Then
                    Me.PageIndex = CInt(currTableObj)
                End If
            End If
            currTableObj = CType(ViewState("Page_Size"), String)
            If currTableObj IsNot Nothing Then
                Me.PageSize = CInt(currTableObj)
            End If
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        
        ''' <summary>
        ''' The values go into ViewState before MyBase.SaveViewState runs, so they are part of the
        ''' state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
        
            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
       End Function

#End Region

#Region "Methods for Setting Button Properties for Controls on the Panel"
  
        Public Overridable Sub SetAddButton() 
        End Sub


        Public Overridable Sub SetDeleteButton() 
        End Sub

        Public Overridable Sub SetActions1Button() 
        End Sub


        Public Overridable Sub SetFilters1Button()   
   
            Dim themeButtonControl As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)

            ' The relative path resolves against the current page's location.
            themeButtonControl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
      
        End Sub
#End Region

#Region "Button Click Handlers"

  
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        
            Try
           
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
           
                ' LoadData works out the last page index from the record count.
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
           
                ' There is no upper bound here. If the index runs past the end, LoadData finds an
                ' empty page and moves to the last page.
                Me.PageIndex += 1
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
         
            End Try
        End Sub

        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
           
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The page box shows a 1-based number, hence the subtraction. A page showing "0"
                ' yields -1, which LoadData clamps to 0. Text that is not a number makes
                ' Integer.Parse throw, and the error is shown as an alert.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub
        
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
           
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
           
            End Try
        End Sub

      
        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
                
            Try
                DbUtils.StartTransaction
              
                ' One blank row per click. It is added during PreRender's reload.
                Me.AddNewRecord = 1
                Me.DataChanged = True

            Catch ex as Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub
        
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        
            Try
                DbUtils.StartTransaction
                ' Skipped when Page.IsPageRefresh is true, so the same delete is not applied
                ' again. With deferral the rows are only hidden and their ids queued until
                ' SaveData.
                If Not Page.IsPageRefresh Then
                    Me.DeleteSelectedRecords(True)
                
                    Me.SetFormulaControls()
                End If
            Catch ex as Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub


        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
           
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub

        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
           
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
            End Try
        End Sub


        
        ''' <summary>
        ''' Example: the value "DepartmentID Asc" becomes "DEPARTMENTID ASC". The last word, "ASC",
        ''' is the direction. Removing it and trimming leaves "DEPARTMENTID", which is matched to a
        ''' column name without regard to case and replaced by its internal name.
        ''' </summary>
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            Dim sortLCase As String = Me.OrderSort1.SelectedValue.ToUpper
            Dim strName() As String = Split(sortLCase, " ")
            Dim columnObj As BaseColumn
            If sortLCase <> "" Then
                sortLCase = sortLCase.Replace(strName(strName.Length - 1), "").TrimEnd
                For Each columnObj In JobOpeningsTable.GetColumns()
                    If columnObj.Name.ToUpper() = sortLCase Then
                        sortLCase = columnObj.InternalName.ToString
                    End If
                Next
            End If
            
            Dim sortByItem As OrderByItem = Me.CurrentSortOrder.Find(JobOpeningsTable.GetColumnByName(sortLCase))
            If sortByItem Is Nothing Or (Not Me.CurrentSortOrder.Items Is Nothing) Then
                Dim column As BaseColumn = JobOpeningsTable.GetColumnByName(sortLCase)
                If Not column Is Nothing Then
                    ' The order is reset only when a column matched, so a valid choice replaces
                    ' the whole sort with that single column.
                    Me.CurrentSortOrder.Reset()
                End If
                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If
                If (sortLCase <> "--PLEASE_SELECT--") AndAlso (Not column Is Nothing) Then
                If strName(strName.Length - 1).Contains("ASC") Then
                    Me.CurrentSortOrder.Add(column, OrderByItem.OrderDir.Asc)
                ElseIf strName(strName.Length - 1).Contains("DESC") Then
                    Me.CurrentSortOrder.Add(column, OrderByItem.OrderDir.Desc)
                End If
                End If
            End If


            Me.DataChanged = True
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' -1 means not yet counted. The getter counts on first use. The setter also sets
        ''' TotalPages when PageSize &gt; 0, e.g. 23 records at 10 per page gives 3.
        ''' </summary>
        Public Property TotalRecords As Integer
            Get
                If _TotalRecords < 0 then
                    _TotalRecords = JobOpeningsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If PageSize > 0 Then
                    TotalPages = CInt(Math.Ceiling(value / PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        Protected _TotalRecords As Integer = -1
          
        Public Property TotalPages As Integer
            Get
                If _TotalPages < 0 Then
                    TotalPages = CInt(Math.Ceiling(TotalRecords / PageSize))
                End If
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        Protected _TotalPages As Integer = -1

        Public Property DisplayLastPage As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean


        
        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property

        ' Create Getters and Setters
                
        Public Shadows Property DataSource() As JobOpeningsRecord()
            Get
                Return CType(Me._DataSource, JobOpeningsRecord())
            End Get
            Set(ByVal value() As JobOpeningsRecord)
                Me._DataSource = value
            End Set
        End Property
          
        
        ''' <summary>
        ''' This and the following control properties search the control tree on every access and do
        ''' not cache the result.
        ''' </summary>
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property
        
        Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

          
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        
        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
            End Get
        End Property
        
                        
        Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
          

#End Region

#Region "Helper Functions for Query String and Redirection"

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
    
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            ' A URL containing "{" needs a selected row, and without one a localized error is
            ' thrown. Only the first checked row is used.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        
            If (needToProcess) Then
                Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As JobOpeningsRecord = Nothing
                if recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        
            If (needToProcess) Then
                Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As JobOpeningsRecord = Nothing
                if recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
                End If
            End If
            Return url
        End Function

#End Region

#Region "Helper Functions"

        ' Get the index of the selected record.  This only works when deferred deletion is used for the control
        Public Overridable Function GetSelectedRecordIndex() As Integer
            ' The index follows GetRecordControls order and counts hidden rows. It is -1 when
            ' nothing is checked.
            Dim count As Integer = 0
            Dim recControl As  JobOpeningsTableControlRow 
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    return count
                End If
                count = count + 1
            Next
            return -1
        End Function

        ' Get the selected record control.  
        Public Overridable Function GetSelectedRecordControl() As JobOpeningsTableControlRow
            Dim selectedList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If

            ' Only the first checked row is returned, even when several are checked.
            Return selectedList(0)

        End Function

        ' Get the selected record list.  
        Public Overridable Function GetSelectedRecordControls() As JobOpeningsTableControlRow()

            Dim recList As New ArrayList(25)
            For Each recControl As  JobOpeningsTableControlRow In Me.GetRecordControls()
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    recList.add(recControl)
                End If
            Next
            Return CType(recList.ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())
        End Function

        ''' <summary>
        ''' Throws a localized error when nothing is checked. With deferral, rows are hidden and
        ''' queued. Otherwise each is deleted at once and a full reload is requested.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            
            For Each recCtl As JobOpeningsTableControlRow In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                
                        Me.AddToDeletedRecordIds(recCtl)
                
                    End If
                    recCtl.Visible = False
                
                    ' Unchecking matters because GetSelectedRecordControls does not test Visible,
                    ' so a hidden row that stayed checked would be selected again.
                    recCtl.SelectRow1.Checked = False
                
                Else
                
                    recCtl.Delete()
                
                    ' Setting the DataChanged to True results in the page being refreshed with the 
                    ' most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub

        ' Get all the records on the table - filtered versions of this table should override this method
        Public Overridable Function GetRecordControls() As JobOpeningsTableControlRow()
            ' Rows come back in control-tree order.
            Dim recList() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
            Dim recControlList As New List(Of JobOpeningsTableControlRow)
            For Each recCtl As Control In recList
                recControlList.Add(CType(recCtl, JobOpeningsTableControlRow))
            Next

            return recControlList.ToArray()        
        End Function

        ''' <summary>
        ''' The cast throws when the hosting page is not a BaseApplicationPage.
        ''' </summary>
        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region


End Class

#End Region

    
End Namespace
