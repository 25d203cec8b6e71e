' Shows a paged, sortable list of EducationRecord rows whose ApplicationID equals the ID0 of the
' enclosing ApplicationsTableControlRow, one EducationTableControlRow per repeater item.
' Control_Init restores sort and paging from session, LoadViewState then overrides them on
' postback, and Control_Load attaches the pagination button handlers. Those handlers only change
' PageIndex, PageSize or DisplayLastPage and raise DataChanged. Control_PreRender then runs
' LoadData and DataBind inside a DbUtils transaction. Sort order, page index, page size and the
' pending-deletion id list travel between requests through view state and session, and SaveData
' applies deferred deletions and saves the remaining visible rows.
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
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.web.UI
Imports System.web.SessionState
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Group_By_Applications_Table


''' <summary>
''' Members such as _DataSource, UIData, DataChanged, ResetData and AddNewRecord are used here
''' without being declared in this class, so they come through the BaseApplicationTableControl
''' inheritance chain; the state kept here adds the sort order, page totals, the last-page flag and
''' the deleted-id list.
''' </summary>
Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl


#Region " Event Handlers "
        
        ''' <summary>
        ''' Init runs before LoadViewState in the ASP.NET lifecycle, so these session-based values
        ''' are only the starting point; on a postback LoadViewState replaces the sort order, page
        ''' index and page size with the ones stored in view state.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
            ' Control Initializations.
        ' Initialize the table's current sort order.
        If InSession(Me, "Order_By") Then
            ' The sort order is kept in session as an XML string, the form written by
            ' SaveControlsToSession.
            Me.CurrentSortOrder = OrderBy.FromXmlString(CType(GetFromSession(Me, "Order_By", Nothing), String))
        Else
            ' With no saved order a fresh OrderBy is built; ResetControl and LoadViewState fall
            ' back to the same constructor arguments.
            Me.CurrentSortOrder = New OrderBy(true, false)
        End If
        
            ' Setup default pagination settings.
    
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            ' PageIndex is zero-based, so the default "0" is the first page.
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub
        
        ''' <summary>
        ''' The page path is stored in session under "AppRelativeVirtualPath", the key the search
        ''' overload of CreateWhereClause reads back.
        ''' </summary>
        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
            
    SaveControlsToSession_Ajax()
        
        ' Handlers added with AddHandler are not kept between requests, so they are attached on
        ' every Load; postback click events are raised after Load, which lets these handlers
        ' receive them.
        AddHandler Pagination1.FirstPage.Click, AddressOf Pagination1_FirstPage_Click
        AddHandler Pagination1.LastPage.Click, AddressOf Pagination1_LastPage_Click
        AddHandler Pagination1.NextPage.Click, AddressOf Pagination1_NextPage_Click
        AddHandler Pagination1.PageSizeButton.Click, AddressOf Pagination1_PageSizeButton_Click
        AddHandler Pagination1.PreviousPage.Click, AddressOf Pagination1_PreviousPage_Click
        Dim jScript As String = ""
        
        jScript = ""
            
        End Sub
#End Region

#Region "Helper Functions"

        
        ''' <summary>
        ''' Fills DataSource with one page of records for the current filter, sort and page, or with
        ''' an empty array when there is no parent record, then prepends rows that are being added.
        ''' Any exception is rethrown with the inner exception's message appended, and
        ''' Control_PreRender turns it into a script alert.
        ''' </summary>
        Public Overridable Sub LoadData()
            
    Try
            ' The data loading is performed within a Transaction (in the PreRender event below).

            ' If this is a Master/Detail relationship and there is no Master record, then simply
            ' create an empty list.
            
            Dim join As CompoundFilter = CreateCompoundJoinFilter()
            ' CreateWhereClause sets RunQuery to False when no parent application record is
            ' available, which is the signal for the empty-list branch below.
            Dim where As WhereClause = CreateWhereClause()
            If Not where Is Nothing Then
                If Not where.RunQuery Then
                    Dim emptyList As New ArrayList(0)
                    ' An empty typed array, not Nothing, is assigned so that DataBind still binds
                    ' the repeater and pagination, and AddNewRecords can still prepend blank rows.
                    Me.DataSource = CType(emptyList.ToArray(GetType(EducationRecord)),EducationRecord())
                    
                    ' Add records to the list if needed.
                    AddNewRecords()

                    ' Set the TotalRecords to 0.
                    _TotalRecords = 0
                    ' Zero totals make BindPaginationControls take its zero branch and disable the
                    ' Last and Next buttons.
                    _TotalPages = 0
                    Return
                End If
            End If

            ' CreateOrderBy hands back the CurrentSortOrder object itself.
            Dim orderBy As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

    
            Dim recordCount As Integer
            ' Example: 23 matching records with PageSize 10 give Ceiling(2.3) = 3 pages, so
            ' PageIndex becomes 2; zero records give 0 pages and PageIndex -1, which the check
            ' below lifts to 0.
            If Me.DisplayLastPage Then
                ' A count already held in _TotalRecords (0 or more) is reused; -1 means unknown,
                ' so the database is asked with freshly built filters.
                recordCount = If(Me._TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                Dim pages As Integer = CInt(Math.Ceiling(CDbl(recordCount) / CDbl(Me.PageSize)))
                Me.PageIndex = pages - 1
            End If

            ' Make sure PageIndex, which is 0-based, is not a negative number.
            If Me.PageIndex < 0 Then
                ' Negative indexes can come from the last-page computation on an empty result or
                ' from a page number typed into the pagination control.
                Me.PageIndex = 0
            End If
    
            If Me.PageSize < 1 Then
                ' A page size below 1 is raised to 1 so the record query always asks for at least
                ' one row.
                Me.PageSize = 1
            End If

    
            ' Load the data from the database into the data source objecst for the page.
            ' Employ the datasource that was passed in, or load from the database.
            If AddNewRecord > 0 Then
                
                ' While rows are being added, existing rows are rebuilt from their own records
                ' plus the values currently on screen instead of being queried again, so unsaved
                ' edits survive; each row's PreservedUIData goes to UIData in the same order as
                ' the records, keeping the two lists aligned for DataBind.
                Dim newRecordList As ArrayList = New ArrayList()
                For Each rc As EducationTableControlRow In Me.GetRecordControls()
                    If rc.IsNewRecord = False Then
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        newRecordList.Add(rc.DataSource)
                        Me.UIData.Add(rc.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(newRecordList.ToArray(GetType(EducationRecord)), EducationRecord())
            Else
                ' Normal path: fetch only the requested page from the database.
                Me.DataSource = Me.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

    
            ' When the requested page comes back with no created records (for example PageIndex 3
            ' after the last page was emptied) the method retries once in last-page mode; the
            ' recursion stops because DisplayLastPage is already True on the second call.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                Me.DisplayLastPage = True
                LoadData()
                Return
            End If

    
            ' New rows are prepended only after the page is settled, so they never count toward
            ' the empty-page test above.
            AddNewRecords()
        Catch e As Exception
            ' Report the error message to the end user
            Dim message As String = e.Message
            ' Example: an outer message "Query failed" with inner message "Timeout" becomes "Query
            ' failed InnerException: Timeout".
            If (e.InnerException IsNot Nothing) Then
                message += " InnerException: " & e.InnerException.Message
            End If
            Throw New Exception(message, e.InnerException)
        End Try
        
        End Sub
        
        ''' <summary>
        ''' Returns one page of records for the given join filter, where clause and sort order, as a
        ''' typed EducationRecord array.
        ''' </summary>
        Public Overridable Function GetRecords(join As BaseFilter, where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As EducationRecord()
            
            Dim selectedColumns As ColumnList = New ColumnList()
            If selectedColumns.Count = 0 Then
                Return BaseEducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                Dim t As EducationTable = New EducationTable()
                t.SelectedColumns.Clear()
                t.SelectedColumns.AddRange(selectedColumns)
                orderBy.ExpandForeignKeyColums = False
                Dim list As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                Return CType(list.ToArray(GetType(EducationRecord)),EducationRecord())
            End If
        End Function
        

        ''' <summary>
        ''' Counts all records matching the join filter and where clause, ignoring paging; LoadData
        ''' uses it to locate the last page.
        ''' </summary>
        Public Overridable Function GetRecordCount(join As BaseFilter, where As WhereClause) As Integer
            
            Dim selectedColumns As ColumnList = New ColumnList()
            If selectedColumns.Count = 0 Then
                Return BaseEducationTable.GetRecordCount(join, where)
            Else
                Dim t As EducationTable = New EducationTable()
                t.SelectedColumns.Clear()
                t.SelectedColumns.AddRange(selectedColumns)
                Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
            End If
        End Function
        
    
        ' Databinding
        Public Overrides Sub DataBind()
    
            ' The base binding runs first; the session values saved for this control are then
            ' cleared, so they only carry state from one bind to the next.
            MyBase.DataBind()

            ' The DataBind method binds your control object(s) to the Data Source object(s)
            ' and performs any other needed initialization of your ASP.NET page that requires
            ' that the databinding be completed.
    
            Me.ClearControlsFromSession()

    
            ' Pagination is bound only when DataSource is set; with Nothing the repeater is left
            ' unbound as well.
            If Not Me.DataSource Is Nothing Then
                Me.BindPaginationControls()
            Else   
                Return
            End If

            ' The repeater is looked up by id anywhere below this control; if the markup lacks it,
            ' nothing more is bound.
            Dim EducationTableControlRepeater As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
            If EducationTableControlRepeater Is Nothing Then
                Return
            End If
            EducationTableControlRepeater.DataSource = Me.DataSource
            EducationTableControlRepeater.DataBind()
                    
            ' The repeater was bound to the same array, so the running index pairs each repeater
            ' item with the record at the same position in DataSource.
            Dim index As Integer = 0
            For Each repItem As RepeaterItem In EducationTableControlRepeater.Items
                Dim EducationTableControl As EducationTableControlRow = CType(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)

                ' Loop through all rows in the table, set its DataSource and call DataBind().
                EducationTableControl.DataSource = Me.DataSource(index)
                ' UIData holds preserved on-screen values in DataSource order; rows beyond its
                ' length simply bind from their record without earlier UI values.
                If Me.UIData.Count > index Then
                  EducationTableControl.PreviousUIData = Me.UIData(index)
                End If
                EducationTableControl.DataBind()
                ' Rows marked for deferred deletion are still bound but hidden until SaveData
                ' deletes them.
                EducationTableControl.Visible = Not Me.InDeletedRecordIds(EducationTableControl)
                index += 1
            Next

            Me.SetFormulaControls()
        End Sub
                                         
        ''' <summary>
        ''' Empty overridable step, called as the last action of DataBind.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()
        End Sub
        
        
        ' Code for the Delegate
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' Empty overridable step, called at the start of Control_PreRender before any data is
        ''' loaded.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub


        ''' <summary>
        ''' Evaluates a formula against an optional record and returns its text: a missing evaluator
        ''' is created, its variables are replaced by the given ones, this control is set as the
        ''' caller, and a Nothing result becomes "". A format string is applied only when the
        ''' formula does not already contain "Format(", so with format "N2" a plain formula is
        ''' passed to BaseFormulaUtilsGEN.Format while a formula that formats itself is returned
        ''' through ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String

          If e Is Nothing Then
              e = New FormulaEvaluator(Nothing)
          End If

          ' Clearing first means a reused evaluator does not carry variables from an earlier call.
          e.Variables.Clear()
          If variables IsNot Nothing Then
              Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
              While enumerator.MoveNext()
                  e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
              End While
          End If

          e.DataSource = dataSourceForEvaluate
          e.CallingControl = Me

          Dim value As Object = e.Evaluate(formula)
          If value Is Nothing Then
              Return ""
          End If

          If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
              Return BaseFormulaUtilsGEN.Format(value, format)
          End If

          Return value.ToString()
        End Function
        
        ''' <summary>
        ''' This and the shorter overloads below all forward to the six-argument version, filling
        ''' the omitted arguments with Nothing and includeDS with True unless it is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' No format string is passed here, so the result is the evaluated value's ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' No record is supplied, so the formula is evaluated with a Nothing data source.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
          Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String) As String
          Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        
        
        
        ''' <summary>
        ''' Resets the sort order and then replaces it with the session copy or the default, and
        ''' returns to the first page; CurrentSortOrder must not be Nothing on entry because Reset
        ''' is called on it first.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.CurrentSortOrder.Reset()
    
            ' Setup the sort order.
        ' Initialize the table's current sort order.
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(CType(GetFromSession(Me, "Order_By", Nothing), String))
        Else
            Me.CurrentSortOrder = New OrderBy(true, false)
        End If
        Me.PageIndex = 0
            
        End Sub

        
         ''' <summary>
         ''' Moves back to the first page without touching the sort order.
         ''' </summary>
         Public Overridable Sub ResetPageControl()
            
            Me.PageIndex = 0
            
        End Sub

        ''' <summary>
        ''' Sets the pagination display and enables each navigation button according to PageIndex
        ''' and the page totals.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls

            ' Bind the buttons for EducationTableControl pagination.

  
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' The display is one-based, so PageIndex 0 shows "1".
                Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                ' "0" is shown when the page holds no records.
                Pagination1.CurrentPage.Text = "0"
            End If
        Pagination1.PageSize.Text = Me.PageSize.ToString()
                    If (Me.PageIndex = 0) Then
          Pagination1.FirstPage.Enabled = false
        Else
          Pagination1.FirstPage.Enabled = true
        End If


                    ' _TotalPages below 0 means the total was never computed, so Last stays
                    ' enabled; 0 means nothing to page through. Example: with 3 pages, Last is
                    ' disabled only when PageIndex is 2.
                    If (Me._TotalPages < 0) Then
          Pagination1.LastPage.Enabled = true
        ElseIf (Me._TotalPages = 0) Then
          Pagination1.LastPage.Enabled = false
        Else
          Pagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If


                    ' Next follows the same three cases as Last.
                    If (Me._TotalPages < 0) Then
          Pagination1.NextPage.Enabled = true
        ElseIf (Me._TotalPages = 0) Then
          Pagination1.NextPage.Enabled = false
        Else
          Pagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If


                ' Previous is disabled only on the first page.
                Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub

        ' Saves the data of the record controls and deletes the records marked for deletion.
        
        Public Overridable Sub SaveData()
            
            ' Rows marked for deferred deletion are deleted, other visible rows save their own
            ' data, and hidden rows that were never marked, such as new rows removed before
            ' saving, are skipped.
            Dim recCtl As EducationTableControlRow
        For Each recCtl In Me.GetRecordControls()
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next


            ' These flags make Control_PreRender reload and rebind; ResetData also keeps
            ' AddNewRecords from collecting new rows from the repeater again.
            DataChanged = True
            ResetData = True

            ' After saving, every row counts as an existing record, so later deletions go through
            ' the deleted-id list.
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            
            ' Pending deletions have been applied, so the list is emptied.
            Me.DeletedRecordIds = Nothing
            
        End Sub
            
        ' Create the Compound Join Filters
        
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            
        ' No join conditions are needed; an empty compound filter is returned.
        Dim filter As New CompoundFilter()
        
        Return filter
        
        End Function
        
        ' Code for the Orderby
        
        Public Overridable Function CreateOrderBy() As OrderBy
            
            ' The CurrentSortOrder is created from the view state. 
            Return Me.CurrentSortOrder
            
        End Function
        
        ' Code For WhereClause.
        
        Public Overridable Function CreateWhereClause() As WhereClause
            ' The inner filter on the shared EducationTable instance is cleared before the clause
            ' is built.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            Dim isFiltered As Boolean = false
            Dim isFilteredByOthers As Boolean = false
            Dim joinFromDropdown As Boolean = false
            
            ' This KeyValue is written to session as XML at the end and is read back by the search
            ' overload of CreateWhereClause.
            Dim allSearchKeys As New KeyValue()
            Dim selectedRecordKeyValue As KeyValue = Nothing
            
            ' The enclosing applications row is found by walking up the control tree.
            Dim parentControlObject As ApplicationsTableControlRow = _
                 CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControlRow"), ApplicationsTableControlRow)
                
            ' The parent row, its record and its ID0 must all exist; otherwise no query should
            ' run.
            If Not IsNothing(parentControlObject) AndAlso Not IsNothing(parentControlObject.GetRecord()) AndAlso Not IsNothing(CType(parentControlObject.GetRecord(),JobApplicationSystem.Business.BaseApplicationsRecord).ID0) Then

                ' Example: a parent record whose ID0 is 42 limits the list to records whose
                ' ApplicationID equals "42".
                wc.iAND(EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, CType(parentControlObject.GetRecord(), JobApplicationSystem.Business.BaseApplicationsRecord).ID0.ToString())
            Else
                ' RunQuery False tells LoadData to show an empty list instead of querying.
                wc.RunQuery = False
                Return wc

            End If
                    
            HttpContext.Current.Session("EducationTableControlWhereClause") = allSearchKeys.ToXmlString()
            Return wc
        End Function

               
        ''' <summary>
        ''' Builds a where clause from the key XML that the parameterless CreateWhereClause stored
        ''' in session; an ApplicationID condition is added only when that key contains the column,
        ''' otherwise the clause is returned empty.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            Dim isFiltered As Boolean = false
            Dim isFilteredByOthers As Boolean = false
            Dim joinFromDropdown As Boolean = false
            
            Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath")) 
        ' DirectCast yields Nothing when the session entry is missing.
        Dim allSearchKeys As String = DirectCast(HttpContext.Current.Session("EducationTableControlWhereClause"), String)

        ' The stored text is used only when KeyValue recognises it as an XML key.
        If Not allSearchKeys Is Nothing AndAlso KeyValue.IsXmlKey(allSearchKeys) Then
            Dim key As KeyValue = KeyValue.XmlToKey(allSearchKeys)

            If Not IsNothing(key) AndAlso key.ContainsColumn(BaseEducationTable.ApplicationID) Then
                wc.iAND(BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValue(BaseEducationTable.ApplicationID).ToString())
            End If
        End If

        Return wc
        End Function
                
        ''' <summary>
        ''' Same as the full overload with stripHTML False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the chosen search mode and, if so,
        ''' cuts a display snippet of about columnLength characters positioned by the display mode,
        ''' then adds it to resultList. Returns True only when a new, non-empty snippet was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
                ' HTML is reduced to plain text on both strings first so positions are measured on
                ' visible text.
                If stripHTML Then
                    prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                    resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
                End If

                ' Case-insensitive position of the prefix under the current culture, or -1 when
                ' absent.
                Dim firstIndexOf As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
                Dim suggestion As String = ""
                Dim hasWordsStartingWith As Boolean = False
                Dim contraintRecordCheckBoxList As Boolean = False

                ' In word-start mode with no match at index 0, the separators string is placed raw
                ' in front of the escaped prefix, so it must be a valid regex. Example: separators
                ' "[ ]", prefix "ma", item "Data mapping": the pattern matches at 4, the space
                ' before "mapping".
                If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And firstIndexOf <> 0 Then
                    Dim wordsStartingWithinString As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordsStartingWithinString.IsMatch(resultItem) Then
                        firstIndexOf = wordsStartingWithinString.Match(resultItem).Index()
                        hasWordsStartingWith = True
                    End If
                    ' When the separator matched is not a space, the start moves back to the
                    ' beginning of the non-space run. Example: separators "[-]", item "pre-math":
                    ' the first pattern matches at 3 and this one at 0.
                    If firstIndexOf >= 0 AndAlso Not resultItem(firstIndexOf).ToString() = " " Then
                        Dim wordStartingWithinStringForVietnam As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                        If wordStartingWithinStringForVietnam.IsMatch(resultItem) Then
                            firstIndexOf = wordStartingWithinStringForVietnam.Match(resultItem).Index()
                            hasWordsStartingWith = True
                        End If
                    End If
                End If

                ' A snippet is built for a match at the start, a word-start match, or any item in
                ' anywhere-in-string mode.
                If firstIndexOf = 0 Or hasWordsStartingWith Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                        ' Moves the start back to the beginning of the word that contains the
                        ' prefix.
                        Dim wordStartWithinString As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                        If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                            If wordStartWithinString.IsMatch(resultItem) Then
                                firstIndexOf = wordStartWithinString.Match(resultItem).Index()
                                hasWordsStartingWith = True
                            End If
                        End If
                        ' Example: columnLength 20, a 30-character item and start 15 leave 15
                        ' characters, so the snippet runs from 15 to the end.
                        If (Len(resultItem) - firstIndexOf) <= columnLength Then 'if it fits

                            If firstIndexOf = 0 Then 'start from beginning

                                suggestion = resultItem
                            Else
                                suggestion = resultItem.Substring(firstIndexOf) 'start from word

                            End If
                        Else
                            ' Too long: a window of columnLength characters from the start,
                            ' trimmed to whole words.
                            suggestion = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, firstIndexOf, firstIndexOf + columnLength, Utils.StringUtils.Direction.Forward) 'text does not fit column

                        End If
                    ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                        ' Half the column width, used to centre the match. Example: columnLength
                        ' 20 gives 10.
                        Dim MaxChars As Integer = CType(columnLength / 2, Integer)
                        ' An item that fits the column is shown whole.
                        If Len(resultItem) <= columnLength Then 'if it fits
                            suggestion = resultItem
                        ElseIf firstIndexOf + Len(prefixText) >= Len(resultItem) - 1 OrElse Not Len(resultItem) - firstIndexOf >= MaxChars Then
                            ' A match at or near the end shows the last columnLength characters,
                            ' trimmed backward to whole words.
                            suggestion = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                        ElseIf firstIndexOf <= MaxChars Then
                            ' A match within the first MaxChars characters shows the first
                            ' columnLength characters.
                            suggestion = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                        Else
                            ' Otherwise the window starts MaxChars before the match. Example: a
                            ' 60-character item, columnLength 20 and start 30 give the range 20 to
                            ' 40.
                            suggestion = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, firstIndexOf - MaxChars, firstIndexOf - MaxChars + columnLength, Utils.StringUtils.Direction.Both) 'text does not fit column

                        End If
                    ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                        ' Used to find where the word holding the match ends.
                        Dim spaceMatch As New Regex("\s", RegexOptions.IgnoreCase)
                        ' Searching from firstIndexOf, or 0 when it is -1, finds the occurrence at
                        ' or after the chosen start.
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(firstIndexOf, 0), System.StringComparison.CurrentCultureIgnoreCase)
                        ' endOfMatch moves just past the prefix, but never to a position before
                        ' firstIndexOf + 1.
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), firstIndexOf + 1) Else endOfMatch = firstIndexOf + 1
                        ' Example: item "Data mapping tools", prefix "ma", start 4: endOfMatch is
                        ' 7 and the next space is at 12, so the snippet becomes "Data mapping".
                        If spaceMatch.IsMatch(resultItem, endOfMatch) Then
                            firstIndexOf = spaceMatch.Match(resultItem, endOfMatch).Index()
                        Else
                            firstIndexOf = resultItem.Length()
                        End If
                        ' Keeps the cut position inside the string for Substring.
                        If firstIndexOf > Len(resultItem) Then
                            firstIndexOf = Len(resultItem)
                        End If
                        If firstIndexOf <= columnLength Then 'if it fits or prefixText is at end of resultItem
                            suggestion = resultItem.Substring(0, firstIndexOf)
                        Else 'text does not fit column
                            ' Too long: the columnLength characters ending at the cut, trimmed
                            ' backward to whole words.
                            suggestion = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, firstIndexOf - columnLength, firstIndexOf, Utils.StringUtils.Direction.Backward)
                        End If
                    End If

                    ' remove the newline characters at the start and end of the substring
                    Dim startSubstringFirstIndexOf As Integer = suggestion.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                    If startSubstringFirstIndexOf < 0 Then Return False 'It is possible because the word separators can have more characters than stated elsewhere.

                    ' remove the start newline characters if any
                    Dim firstCRLF As New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", RegexOptions.IgnoreCase)
                    ' The first line break at or after the prefix marks where the snippet must
                    ' end.
                    Dim firstFoundCRLF As Integer = -1
                    If firstCRLF.IsMatch(suggestion, startSubstringFirstIndexOf) Then
                        firstFoundCRLF = firstCRLF.Match(suggestion, startSubstringFirstIndexOf).Index()
                    End If

                    If firstFoundCRLF > -1 Then
                        ' Everything from that line break on is dropped.
                        suggestion = suggestion.Substring(0, firstFoundCRLF)
                    End If

                    ' remove the end newline characters if any
                    Dim lastCRLF As New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                    ' With RightToLeft, searching from the prefix position finds the last line
                    ' break before the prefix.
                    Dim lastFoundCRLF As Integer = -1
                    If lastCRLF.IsMatch(suggestion, startSubstringFirstIndexOf) Then
                        lastFoundCRLF = lastCRLF.Match(suggestion, startSubstringFirstIndexOf).Index()
                    End If

                    If lastFoundCRLF > -1 Then
                        ' The drop also skips the break itself, 2 characters for CrLf or 1 for Lf,
                        ' so the snippet is the single line holding the match.
                        suggestion = suggestion.Substring(lastFoundCRLF + lastCRLF.Match(suggestion, startSubstringFirstIndexOf).Length)
                    End If

                    ' Empty snippets and duplicates are not added.
                    If Not String.IsNullOrEmpty(suggestion) AndAlso Not resultList.Contains(suggestion) Then
                        resultList.Add(suggestion)
                        contraintRecordCheckBoxList = True
                    End If
                End If

                Return contraintRecordCheckBoxList
        End Function
        
        
        Protected Overridable Sub GetPageSize()
        
            If Not Me.Pagination1.PageSize.Text.Trim() = "" Then
                Try
                Catch ex As Exception
                End Try
            End If
            
        End Sub
                
        
        ''' <summary>
        ''' Collects rows that are still new from the repeater (unless ResetData is set), prepends
        ''' AddNewRecord blank rows, then inserts all of them at the top of DataSource and UIData.
        ''' DataSource must already be set, as LoadData ensures, because the ArrayList copy
        ''' constructor rejects Nothing.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()
            
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()
    
            ' Loop though all the record controls on the record to find the ones that are new
            ' If this is not a Postback, then do NOT add the default rows as they will be added back in to the Viewstate automatically
            If (Not Me.ResetData) Then
                ' Without the repeater there are no row controls to collect from, so the method
                ' ends before the blank rows and DataSource are touched.
                Dim EducationTableControlRepeater As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
                If EducationTableControlRepeater Is Nothing Then
                    Return
                End If

                For Each repItem As RepeaterItem In EducationTableControlRepeater.Items
                    Dim rc As EducationTableControlRow = CType(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                    
                    ' Hidden new rows, such as those removed with deferred deletion, are left out.
                    If rc.Visible AndAlso rc.IsNewRecord() Then
                        Dim rec As New EducationRecord()
                        ' Only non-empty fields are parsed, leaving the other columns of the new
                        ' record unset.
                        If rc.AttendedFrom.Text <> "" Then
                            rec.Parse(rc.AttendedFrom.Text, BaseEducationTable.AttendedFrom)
                        End If
                        If rc.AttendedTo.Text <> "" Then
                            rec.Parse(rc.AttendedTo.Text, BaseEducationTable.AttendedTo)
                        End If
                        If rc.CreditHoursCompleted.Text <> "" Then
                            rec.Parse(rc.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)
                        End If
                        If rc.Graduate.Text <> "" Then
                            rec.Parse(rc.Graduate.Text, BaseEducationTable.Graduate)
                        End If
                        If rc.Major.Text <> "" Then
                            rec.Parse(rc.Major.Text, BaseEducationTable.Major)
                        End If
                        If rc.Minor.Text <> "" Then
                            rec.Parse(rc.Minor.Text, BaseEducationTable.Minor)
                        End If
                        If rc.SchoolLocation.Text <> "" Then
                            rec.Parse(rc.SchoolLocation.Text, BaseEducationTable.SchoolLocation)
                        End If
                        If rc.SchoolName.Text <> "" Then
                            rec.Parse(rc.SchoolName.Text, BaseEducationTable.SchoolName)
                        End If
                        ' The preserved values are added in the same order as the records so
                        ' UIData stays aligned with DataSource.
                        newUIDataList.Add(rc.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new rows desired by the user.
            Dim index As Integer = 0
            ' Each blank row goes to position 0. Example: AddNewRecord 2 with one collected row
            ' gives blank, blank, collected.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EducationRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next index
            ' The request is consumed so the next load does not add the rows again.
            Me.AddNewRecord = 0

    
            ' Finally, add any new rows needed by the magic "AddRow" button.
            If newRecordList.Count > 0 Then
                ' Add the existing rows to the new rows.
                Dim finalList As New ArrayList(Me.DataSource)
                ' Example: a 3-record page plus 2 new rows gives 5 records, with the new ones at
                ' positions 0 and 1.
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
            End If

            If newUIDataList.Count > 0 Then
                ' UIData gets the same prepends as DataSource, keeping positions matched for
                ' DataBind.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub
        
        ''' <summary>
        ''' Queues a row for deferred deletion; new rows are ignored because they have no stored
        ''' record. Ids are bracketed and comma-separated, e.g. "[7]" then "[7],[12]".
        ''' </summary>
        Public Sub AddToDeletedRecordIds(rec As EducationTableControlRow)

            If rec.IsNewRecord() Then
                Return
            End If


            ' A comma is added only when the list already has content.
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Checks the deleted-id list for this row's bracketed id; the brackets stop "[1]" from
        ''' matching inside "[12]".
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(rec As EducationTableControlRow) As Boolean

            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Comma-separated bracketed ids of rows awaiting deletion, carried in view state and
        ''' session and emptied by SaveData.
        ''' </summary>
        Private _DeletedRecordIds As String
        Public Property DeletedRecordIds() As String

            Get
                Return Me._DeletedRecordIds
            End Get
            Set
                Me._DeletedRecordIds = Value
            End Set

        End Property

#End Region

        
#Region "State Management"

        ''' <summary>
        ''' Load and bind run inside a DbUtils transaction that the Finally block always ends, even
        ''' when loading fails.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
            ' PRE-RENDER LOGIC GOES HERE

            Try
                DbUtils.StartTransaction

                Me.RegisterPostback()
                ' Data is reloaded only when no error was flagged and a refresh, change or reset
                ' was requested; otherwise the rows keep their state from view state.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load the data and databind for the records in update mode

                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Errors become a client alert instead of an exception, so the page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Adds this control's sort order, page index, page size and deleted ids to the base
        ''' session state; these keys are removed again by ClearControlsFromSession during DataBind.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
          
            ' The sort order is written only when it is a GeoOrderBy, so other orders are not
            ' carried through session.
            If Not Me.CurrentSortOrder is Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub
        
        ' Saving Controls to Session for Ajax
        Protected Sub SaveControlsToSession_Ajax()
            ' The stored path is what the search overload of CreateWhereClause reads from session.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath 
    
        End Sub
        

        ''' <summary>
        ''' Removes exactly the keys that SaveControlsToSession writes for this control.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
    
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Restores the sort order, page index, page size and deleted ids that SaveViewState
        ''' stored; on postback this runs after Control_Init and overrides its session values.
        ''' </summary>
        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)
    
            ' The sort order is stored under a control-specific key as XML.
            Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)
            
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, false)      
      End If
    
            Dim pageIndex As String
            
    ' The pagination control's "_Summary" text box tells which pagination mode is active.
    Dim paginationControl As Control = Me.FindControl("Pagination1")
  Dim isInfiniteScroll As String = ""
    
    If(Not paginationControl Is Nothing) Then
        Dim summaryControl As Control = paginationControl.FindControl("_Summary")
        If(Not summaryControl Is Nothing) Then
            If(CType(summaryControl, TextBox).Text.Equals("Infinite Pagination"))
                isInfiniteScroll = "Infinite Pagination"            
            End If
            
            If(CType(summaryControl, TextBox).Text.Equals("Infinite Pagination Mobile"))
                isInfiniteScroll = "Infinite Pagination Mobile"            
            End If
        End If 
    End If
    
    
    ' In "Infinite Pagination" mode the page index is not restored from view state and keeps the
    ' value set in Control_Init.
    If (Not isInfiniteScroll.Equals("Infinite Pagination")) Then       
        ' In mobile infinite mode outside the "InfiIframe" request the stored index is forced to 0
        ' so the list restarts at the first page.
        If(Not Page.ClientQueryString.Contains("InfiIframe") AndAlso isInfiniteScroll.Equals("Infinite Pagination Mobile"))  
            ViewState("Page_Index") = 0
        End If
        ' SaveViewState stores an Integer; the CType converts it to text before CInt.
        pageIndex = CType(ViewState("Page_Index"), String)
        
        If Not pageIndex Is Nothing Then
            Me.PageIndex = CInt(pageIndex)
        End If
    End If 
    
            
      Dim pageSize As String
      ' Page size is restored only when view state holds one.
      pageSize = CType(Me.ViewState("Page_Size"), String)
      
      If Not pageSize Is Nothing Then
        Me.PageSize = CInt(pageSize)
      End If
            
            ' Restores the pending deletions so hidden rows stay hidden across postbacks.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' The values are written to ViewState before the base call so they are part of the state
        ''' it saves.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If Not Me.CurrentSortOrder Is Nothing
                Me.ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Going to the first page only sets PageIndex to 0; the reload happens in
        ''' Control_PreRender because DataChanged is set.
        ''' </summary>
        Public Overridable Sub Pagination1_FirstPage_Click(sender As Object, args As ImageClickEventArgs)
            Try 
            
            ' Set the PageIndex property to display that page when the DataBind is called.
            Me.PageIndex = 0

            ' Reload the page's data.
            Me.DataChanged = True

            Catch ex As Exception
                ' ErrorOnPage stops Control_PreRender from reloading after a failed click.
                Me.Page.ErrorOnPage = true
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' The last page index is not known here, so LoadData computes it from the record count.
        ''' </summary>
        Public Overridable Sub Pagination1_LastPage_Click(sender As Object, args As ImageClickEventArgs)
            Try 
            
            ' Set the PageIndex property to display that page when the DataBind is called.
            Me.DisplayLastPage = True

            ' Reload the page's data.
            Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = true
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' No upper bound is checked here. Example: with 3 pages at PageIndex 2, Next gives 3,
        ''' LoadData finds that page empty and falls back to the last page, 2.
        ''' </summary>
        Public Overridable Sub Pagination1_NextPage_Click(sender As Object, args As ImageClickEventArgs)
            Try 
            
            ' Set the PageIndex property to display that page when the DataBind is called.
            Me.PageIndex += 1

            ' Reload the page's data.
            Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = true
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' DataChanged is set before parsing, but a page number that is not an integer throws, the
        ''' catch sets ErrorOnPage and Control_PreRender then skips the reload.
        ''' </summary>
        Public Overridable Sub Pagination1_PageSizeButton_Click(sender As Object, args As System.EventArgs)
            Try 
            
            
            ' Reload the page's data.
            Me.DataChanged = True

            Me.PageSize = Me.Pagination1.GetCurrentPageSize()
            ' The typed page is one-based, so "3" becomes PageIndex 2.
            Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1

            Catch ex As Exception
                Me.Page.ErrorOnPage = true
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' On the first page nothing changes and no reload is requested.
        ''' </summary>
        Public Overridable Sub Pagination1_PreviousPage_Click(sender As Object, args As ImageClickEventArgs)
            Try 
            
            ' Set the PageIndex property to display that page when the DataBind is called.
            If (Me.PageIndex > 0) Then
                Me.PageIndex -= 1

                ' Reload the page's data.
                Me.DataChanged = True
            End If

            Catch ex As Exception
                Me.Page.ErrorOnPage = true
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

#End Region

#Region "Properties"
            
        ''' <summary>
        ''' -1 marks the totals as not yet known; LoadData sets both to 0 when there is no parent
        ''' record.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1
        Protected _DisplayLastPage As Boolean
        
        
        ''' <summary>
        ''' The getter counts matching records on first use and caches the result; the setter also
        ''' derives TotalPages when PageSize is positive.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If (Me._TotalRecords < 0) Then
                    Me._TotalRecords = BaseEducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set
                If (Me.PageSize > 0) Then
                    ' Example: 23 records with PageSize 10 give 3 pages.
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
                End If
                Me._TotalRecords = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter derives the page count from TotalRecords on first use, which may itself query
        ''' the count.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If (Me._TotalPages < 0) Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
                End If
                Return Me._TotalPages
            End Get
            Set
                Me._TotalPages = Value
            End Set
        End Property

        ''' <summary>
        ''' Read by LoadData: when True, PageIndex is replaced with the index of the last page.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set
                Me._DisplayLastPage = Value
            End Set
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set
                Me._CurrentSortOrder = value
            End Set
        End Property
        
        ''' <summary>
        ''' Typed view over the inherited _DataSource; the getter's CType fails if that field holds
        ''' another kind of array.
        ''' </summary>
        Public Shadows Property DataSource() As EducationRecord()
            Get
                Return CType(Me._DataSource,EducationRecord())
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property

              
        ''' <summary>
        ''' Each access searches the control tree for "Pagination1" and casts it to
        ''' IPaginationModern.
        ''' </summary>
        Public ReadOnly Property Pagination1() As IPaginationModern
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination1"),IPaginationModern)
            End Get
        End Property      


#End Region


#Region "URL Modification"

        ''' <summary>
        ''' URL expressions are evaluated by the page with this control passed as the source.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' URLs are processed only when AreAnyUrlParametersForMe reports parameters for this
        ''' control. With GetSelectedRecordControl returning Nothing as written, a URL containing
        ''' "{" raises the no-record error and other URLs are evaluated with a Nothing record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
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
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        ''' <summary>
        ''' Same as the three-argument version; when includeSession is False, False is passed on to
        ''' EvaluateExpressions.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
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
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function

#End Region

#Region "Selection Groups"



        ''' <summary>
        ''' Returns Nothing as written, so URL evaluation never receives a selected row from this
        ''' table.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
    
            Return Nothing
    
        End Function

        ''' <summary>
        ''' Returns an empty array as written, so DeleteSelectedRecords always raises the no-record
        ''' error.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()
    
            Dim recList As New ArrayList()
            Return CType(recList.ToArray(GetType(EducationTableControlRow)),EducationTableControlRow())
    
        End Function

        
        ''' <summary>
        ''' With deferDeletion the rows are hidden and existing ones are queued for SaveData;
        ''' otherwise each row is deleted at once and a reload is requested. An empty selection
        ''' raises the localised no-record error.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            For Each recCtl As EducationTableControlRow In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                        
                    End If
                    ' New rows are only hidden; AddNewRecords leaves hidden rows out, so they
                    ' disappear on the next load.
                    recCtl.Visible = False

                    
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

#End Region

#Region "Get Controls"
     
        ''' <summary>
        ''' Collects every row control found below this table under the "EducationTableControlRow"
        ''' id, casting each to the row type.
        ''' </summary>
        Public Overridable Function GetRecordControls() As EducationTableControlRow()
            Dim recList() As Control = _
                 Utils.MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
            Dim recCtlList As New List(Of EducationTableControlRow)()
            For Each recCtl As EducationTableControlRow In recList
                recCtlList.Add(recCtl)
            Next
            Return recCtlList.ToArray()
        End Function

         
        ''' <summary>
        ''' Gives typed access to the hosting page, which must be a BaseApplicationPage or the cast
        ''' fails.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property
#End Region

End Class

End Namespace
