#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Text
Imports System.Text.RegularExpressions

#End Region


Namespace Controls.Show_JobOpenings_Mobile

''' <summary>
''' Table control for the applications sent in for the job opening shown on the page. Sort order,
''' page index, page size and pending deletions are carried across requests in view state and
''' session.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Delegate for the EvaluateFormula Event
        ''' </summary>
        ''' <param name="formula">The formula to evaluate</param>
        ''' <param name="dataSourceForEvaluate">The datasource to evaluate against</param>
        ''' <param name="format">The format of the results</param>
        ''' <param name="variables">Any variables related to the formula</param>
        ''' <returns></returns>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ' Constructor
        Public Sub New()
        End Sub

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

            ' Setup the sorting events.

			If (Me.InSession(Me, "Order_By")) Then
                ' A sort order kept in session takes precedence over the default. LoadViewState
                ' runs after Init and replaces it on postback.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If

            ' The defaults apply when nothing is in session: 20 rows on the first page.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))



        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) _
                Handles Me.Load

            ' The virtual path is stored for the type-ahead CreateWhereClause, which reads it back
            ' from session.
            Me.SaveControlsToSession_Ajax()

            ' Setup the pagination events.

            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

			'anmiation 
            Dim parentFiremsg As String = ""
            parentFiremsg = ""
        End Sub

        Public Overridable Sub LoadData()
            ' Load Data from the database.

            ' Build the where clause based upon the current where properties.
            ' Get the WhereClause object to use in the query
            Try
                Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
                Dim orderBy As OrderBy
                Dim wc As WhereClause = Me.CreateWhereClause()

                ' With no job opening to filter by, no query is run. AddNewRecords is still called
                ' so that requested blank rows appear, and the totals are set to 0 so the
                ' pagination shows an empty table.
                If (wc IsNot Nothing) AndAlso Not wc.RunQuery Then
                    Dim EmptyList As ArrayList = New ArrayList(0)
                    Me.DataSource = CType(EmptyList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Exit Sub
                End If

                orderBy = Me.CreateOrderBy()

                ' This is an empty hook that derived classes can use to set PageSize before it is
                ' used below.
                Me.GetPageSize()

                ' Last-page requests reuse a known total and count only when none is cached.
                If Me.DisplayLastPage Then

                    Dim totalRecordCount As Integer
                    If Me._TotalRecords < 0 Then
                        ' Get the record count using the join and where filters
                        totalRecordCount = Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                    Else
                        totalRecordCount = Me._TotalRecords
                    End If

                    ' Pages are rounded up so a partial last page counts. Example: 45 records with
                    ' a page size of 20 give Ceiling(2.25) = 3 pages, so PageIndex becomes 2. With
                    ' 0 records this gives -1, which the check below raises to 0.
                    Dim totalPageCount As Integer = CInt((Math.Ceiling((CDbl(totalRecordCount) / CDbl(Me.PageSize)))))
                    Me.PageIndex = totalPageCount - 1
                End If

                ' The page index and page size are kept at 0 or more and 1 or more before the
                ' records are queried.
                If PageIndex < 0 Then
                    PageIndex = 0
                End If

                If PageSize < 1 Then
                    PageSize = 1
                End If
                ' While blank rows are being added, the list is rebuilt from the rows already on
                ' screen rather than re-queried. This keeps the user's unsaved edits and their UI
                ' data in the same order as the rows.
                If Me.AddNewRecord > 0 Then
                    ' Get the posted records
                    Dim postdata As ArrayList = New ArrayList
                    For Each rc As ApplicationsTableControlRow In Me.GetRecordControls()
                        If (Not rc.IsNewRecord) Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            postdata.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(postdata.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                Else
                    Me.DataSource = Me.GetRecords(join, wc, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' Fix the issue where the records could be deleted in the background
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Exit Sub
                End If

                Me.AddNewRecords()

            Catch ex As Exception
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If

                ' The message carries the inner exception's text as well, so the single alert
                ' shown in PreRender reports both.
                Throw New Exception(msg, ex.InnerException)
            End Try

        End Sub

        ''' <summary>
        ''' Returns one zero-based page of records for the given join, where clause and order.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()

            Dim selectedList As ColumnList = New ColumnList

            If selectedList.Count = 0 Then
                ' There are no lookup fields to fetch.
                Return BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                ' FETCH lookup fields to minimize the class initialization db trips.

                ' Using the selectedList instead of the SelectedColumns to minimize
                ' the query size
                Dim databaseTable As ApplicationsTable = New ApplicationsTable

                ' Add all the selected columns
                databaseTable.SelectedColumns.Clear()
                databaseTable.SelectedColumns.AddRange(selectedList)

                ' make sure we don't use join with order by foreign key
                orderBy.ExpandForeignKeyColums = False

                Dim recList As ArrayList = databaseTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                Return CType(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            End If

        End Function

        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

            Dim selectedList As ColumnList = New ColumnList

            If selectedList.Count = 0 Then
                ' There are no lookup fields to fetch.
                Return BaseApplicationsTable.GetRecordCount(join, where)
            Else
                ' FETCH lookup fields to minimize the class initialization db trips.

                ' Using the selectedList instead of the SelectedColumns to minimize
                ' the query size
                Dim databaseTable As ApplicationsTable = New ApplicationsTable

                ' Add all the selected columns
                databaseTable.SelectedColumns.Clear()
                databaseTable.SelectedColumns.AddRange(selectedList)


                Return CInt((databaseTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)))
            End If
        End Function

        ''' <summary>
        ''' Binds the controls on the row controls and Iterates through all rows and calls on each row to databind.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Sub DataBind()

            ' The DataBind method binds the userInterface to the data we got
            ' from the database.

            MyBase.DataBind()

            ' Clear the controls from the session
            Me.ClearControlsFromSession()

            ' Ensure that there is a Datasource to bind to.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If

            ' Bind all the pagination controls.

            Me.BindPaginationControls()

            ' Each data-bound control that this UserControl wraps must
            ' be explicitly bound to its data source and have its DataBind 
            ' method called. The following code does this by first finding the 
            ' control and then checking to ensure that the control was found 
            ' and that the DataSource property has been set.
            '
            Dim ApplicationsTableControlRepeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), System.Web.UI.WebControls.Repeater)

            ' Without the repeater there are no rows to bind, and formula controls are not set
            ' either.
            If ApplicationsTableControlRepeater Is Nothing Then
                Exit Sub
            End If

            ApplicationsTableControlRepeater.DataSource = Me.DataSource
            ApplicationsTableControlRepeater.DataBind()

            Dim index As Integer = 0
            Dim item As RepeaterItem
            For Each item In ApplicationsTableControlRepeater.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim ApplicationsTableControlRow As ApplicationsTableControlRow = CType(item.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                ApplicationsTableControlRow.DataSource = Me.DataSource(index)
                ' UIData can be shorter than DataSource. Rows beyond it have no previous UI data
                ' to restore.
                If Me.UIData.Count > index Then
                    ApplicationsTableControlRow.PreviousUIData = Me.UIData(index)
                End If
                ApplicationsTableControlRow.DataBind()
                ' Rows marked for deferred deletion are bound but hidden. They stay in the
                ' repeater until SaveData deletes them.
                ApplicationsTableControlRow.Visible = Not Me.InDeletedRecordIds(ApplicationsTableControlRow)
                index += 1

            Next


            Me.SetFormulaControls()

        End Sub

        Public Overridable Sub SetFormulaControls()
        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' With no evaluator given, a new one is created for this call.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' An evaluator passed in may be reused, so variables from an earlier call are cleared
            ' first.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(kvp.Key, kvp.Value)
                Next
            End If

            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)

            ' A null result is returned as an empty string.
            If result Is Nothing Then
                Return ""
            End If
            ' The format is applied only when the formula does not call Format( itself, so the
            ' result is not formatted twice.
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If

            Return result.ToString

        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub ResetControl()
            ' The sort order is restored from session if one is there, otherwise it reverts to the
            ' default. Paging restarts at the first page.
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If
            Me.PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Bind the buttons for ApplicationsTableControl pagination.

            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' Pages are shown 1-based. "0" is shown when the page has no created records.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

            ' A negative total means the pages have not been counted yet. Next and Last stay
            ' enabled, and the field is read directly so that no count query is triggered.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If

            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If

            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

        Public Overridable Sub SaveData()
            ' Save Data to the database

            Dim recCtl As ApplicationsTableControlRow

            For Each recCtl In Me.GetRecordControls()

                ' Deletion is checked first, because deferred-deleted rows are also invisible.
                ' Other hidden rows are neither saved nor deleted.
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' These flags make PreRender reload the saved data from the database.
            Me.DataChanged = True
            Me.ResetData = True

            ' After saving, every row is treated as existing, so AddNewRecords no longer rebuilds
            ' any of them as new.
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            ' The list is cleared so that rows already deleted are not deleted again on a later
            ' save.
            Me.DeletedRecordIds = Nothing
        End Sub

        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter

            ' Create the join filter
            Dim joinFilter As New CompoundFilter

            Return joinFilter
        End Function

        ''' <summary>
        ''' Creates the OrderBy Clause.
        ''' </summary>
        ''' <remarks>
        ''' 
        ''' Add code to create custom Order By clause
        ''' </remarks>
        Public Overridable Function CreateOrderBy() As OrderBy

            ' Add code to create custom Order By clause

            Return Me.CurrentSortOrder

        End Function

     
        ''' <summary>
        ''' Creates the Where Clause.
        ''' </summary>
        ''' <remarks>
        ''' 
        ''' This CreateWhereClause_JobOpeningsRecordControlField 
        ''' creates the CustomExpression column clause for JobOpeningsRecordControl.
        ''' </remarks>
        Public Overridable Function CreateWhereClause() As WhereClause

            ' The shared table's inner filter is cleared so that a filter left over from an
            ' earlier query does not narrow this one.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause

            ' CreateWhereClause_JobOpeningsRecordControlField
            Dim whereClauseFound As Boolean = False
            Dim AccessCriteriaIsNothing As Boolean = False
            Dim where As KeyValue = New KeyValue

            ' JobOpeningsRecordControl
            Dim jobOpeningsPageRec As JobOpeningsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsRecordControl"), JobOpeningsRecordControl)


            ' Applications are filtered to the job opening shown by JobOpeningsRecordControl on
            ' the same page. The filter is applied only when that record exists and has an ID0.
            If Not IsNothing(jobOpeningsPageRec) AndAlso Not IsNothing(jobOpeningsPageRec.GetRecord) AndAlso jobOpeningsPageRec.GetRecord.IsCreated _
                 AndAlso Not IsNothing(jobOpeningsPageRec.GetRecord.ID0) Then
                wc.iAND(JobApplicationSystem.Business.BaseApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, jobOpeningsPageRec.GetRecord.ID0.ToString())
                where.AddElement(JobApplicationSystem.Business.BaseApplicationsTable.JobOpeningID.InternalName, jobOpeningsPageRec.GetRecord.ID0.ToString())
            Else
                ' With no opening, RunQuery is turned off and LoadData shows an empty table
                ' instead of every application. On this early return the session entry below is
                ' left unchanged.
                wc.RunQuery = False
                Return wc
            End If

            'CreateWhereClause_JobOpeningsRecordControlFieldAdd
            ' Save where clause to session so it will be used by custom query pages
            System.Web.HttpContext.Current.Session("ApplicationsTableControlWhereClause") = where.ToXmlString()
            Return wc

        End Function

        ''' <summary>
        ''' Creates the Where Clause Based on Search Text. This Where Clause will be used to compute 
        ''' autocompletetextbox list of suggestions.
        ''' </summary>
        ''' <param name="searchParam">seach text</param>
        ''' <param name="fromSearchControl">Source search control</param>
        ''' <remarks>
        ''' Add code to create a custom Where Clause based on search text
        ''' </remarks>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, _
                                                      ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause
            Dim whereClauseFound As Boolean = False
            Dim AccessCriteriaIsNothing As Boolean = False
            Dim AppRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
            ' The type-ahead request has no page controls to read, so the job opening filter is
            ' rebuilt from the XML key that the other CreateWhereClause saved in session. If that
            ' entry is missing or is not an XML key, the clause returned has no JobOpeningID
            ' condition.
            Dim where As String = DirectCast(HttpContext.Current.Session("ApplicationsTableControlWhereClause"), String)

            ' CreateWhereClauseMethodFieldJobOpeningsRecordControl
            If where IsNot Nothing AndAlso KeyValue.IsXmlKey(where) Then
                Dim whereCondition As KeyValue = KeyValue.XmlToKey(where)
                If Not (IsNothing(whereCondition)) Then
                    If whereCondition.ContainsColumn(JobApplicationSystem.Business.BaseApplicationsTable.JobOpeningID) Then
                        wc.iAND(JobApplicationSystem.Business.BaseApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, whereCondition.GetColumnValue(JobApplicationSystem.Business.BaseApplicationsTable.JobOpeningID).ToString())
                    End If
                End If
            End If
            ' CreateWhereClauseMethodFieldAdd

            Return wc
        End Function

        ''' <summary>
        ''' Format the suggestion list
        ''' </summary>
        ''' <param name="prefixText">autocomplete prefix text</param>
        ''' <param name="resultItem">current iteration resultItem</param>
        ''' <param name="columnLength">resultItem column display width</param>
        ''' <param name="AutoTypeAheadDisplayFoundText">This is the SearchPanel display properties should have the same value</param>
        ''' <param name="autoTypeAheadSearch">This is the SearchPanel property, whether to searchbeginningofstring, wordsstartingwithsearchstring
        ''' or anywhereinstring</param>
        ''' <param name="autoTypeAheadWordSeparators">This is the SearchPanel AutoTypeAheadWordSeparators property. 
        ''' Must see if it is properly escaped for regex, if not escaped for regex, escape</param>
        ''' <param name="resultList">suggestion list collector</param>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Format the suggestion list
        ''' </summary>
        ''' <param name="prefixText">autocomplete prefix text</param>
        ''' <param name="resultItem">current iteration resultItem</param>
        ''' <param name="columnLength">resultItem column display width</param>
        ''' <param name="AutoTypeAheadDisplayFoundText">This is the SearchPanel display properties should have the same value</param>
        ''' <param name="autoTypeAheadSearch">This is the SearchPanel property, whether to searchbeginningofstring, wordsstartingwithsearchstring
        ''' or anywhereinstring</param>
        ''' <param name="autoTypeAheadWordSeparators">This is the SearchPanel AutoTypeAheadWordSeparators property. 
        ''' Must see if it is properly escaped for regex, if not escaped for regex, escape</param>
        ''' <param name="resultList">suggestion list collector</param>
        ''' <param name="stripHTML">The flag indicating whether to strip the HTML - safeguard to assure if the fields are HTML encoded 
        ''' fields in the database, the HTML is properly stripped before adding to the suggestion list.</param>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                ' Remove any HTML  in the prefix
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)

                ' Remove any HTML  in the resultItem
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' This is the culture-aware position of the prefix in the item, or -1 when it is
            ' absent. Position 0 means the item begins with the prefix.
            Dim prefixLoc As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim noFormatResult As String = ""
            Dim isWordToDisplayDifferent As Boolean = False
            Dim resultItemAdded As Boolean = False

            ' Check if SearchBeginningofString property is false but 
            ' WordsStartingWithSearchString property is true. If so deal accordingly. 

            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And prefixLoc <> 0 Then
                Dim wordMatched1 As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordMatched1.IsMatch(resultItem) Then
                    prefixLoc = wordMatched1.Match(resultItem).Index
                    isWordToDisplayDifferent = True
                End If
                If prefixLoc >= 0 AndAlso resultItem.Chars(prefixLoc).ToString() <> " " Then
                    Dim wordMatched2 As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordMatched2.IsMatch(resultItem) Then
                        prefixLoc = wordMatched2.Match(resultItem).Index
                        isWordToDisplayDifferent = True
                    End If
                End If
            End If

            ' Items are formatted only when they start with the prefix, when a word match was
            ' found above, or when anywhere-in-string matching is set. Every other item is skipped
            ' and False is returned.
            If prefixLoc = 0 Or isWordToDisplayDifferent = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim wordMatched1 As Regex = New Regex("\S*" + Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordMatched1.IsMatch(resultItem) Then
                        prefixLoc = wordMatched1.Match(resultItem).Index
                        isWordToDisplayDifferent = True
                    End If
                    ' If the text from the match to the end fits in columnLength, all of it is
                    ' shown. Otherwise the text is cut at whole words going right. Example: 50
                    ' characters with a match at 10 and columnLength 30 give the range 10 to 40.
                    If Len(resultItem) - prefixLoc <= columnLength Then
                        If prefixLoc = 0 Then
                            noFormatResult = resultItem
                        Else
                            noFormatResult = resultItem.Substring(prefixLoc)
                        End If
                    Else
                        noFormatResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixLoc, prefixLoc + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' The half-width is used to centre the window on the match. CInt rounds halves
                    ' to even, so a columnLength of 25 gives 12 and 30 gives 15.
                    Dim stringCenteredOnPrefixStartLocationColumnLength As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        noFormatResult = resultItem
                    Else
                        ' If the match sits near the end, the window is the last columnLength
                        ' characters. If it sits within half a width of the start, the window is
                        ' the first columnLength characters. Otherwise the window starts half a
                        ' width before the match. Example: 100 characters, columnLength 30 and a
                        ' match at 50 give the range 35 to 65.
                        If prefixLoc + Len(prefixText) >= (Len(resultItem) - 1) OrElse Len(resultItem) - prefixLoc < stringCenteredOnPrefixStartLocationColumnLength Then
                            noFormatResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                        ElseIf prefixLoc <= stringCenteredOnPrefixStartLocationColumnLength Then
                            noFormatResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                        Else
                            noFormatResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixLoc - stringCenteredOnPrefixStartLocationColumnLength, prefixLoc - stringCenteredOnPrefixStartLocationColumnLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim wordMatched1 As Regex = New Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The displayed text ends at the first whitespace after the matched text, or at
                    ' the end of the item, and extends back at most columnLength characters.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(prefixLoc, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), prefixLoc + 1) Else endOfMatch = prefixLoc + 1
                    If wordMatched1.IsMatch(resultItem, endOfMatch) Then
                        prefixLoc = wordMatched1.Match(resultItem, endOfMatch).Index
                    Else
                        prefixLoc = resultItem.Length
                    End If
                    If prefixLoc > Len(resultItem) Then
                        prefixLoc = Len(resultItem)
                    End If
                    If prefixLoc <= columnLength Then
                        noFormatResult = resultItem.Substring(0, prefixLoc)
                    Else
                        noFormatResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, prefixLoc - columnLength, prefixLoc, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If
                End If

                ' Trimming to whole words can drop the typed text. Such an item is rejected so
                ' that no suggestion appears without the prefix.
                Dim resultItemMatchLocation As Integer = noFormatResult.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If resultItemMatchLocation < 0 Then
                    Return False

                End If

                ' This cuts the suggestion at the first line break after the match. The cut lies
                ' after the match, so resultItemMatchLocation stays valid for the backward search
                ' below.
                Dim newLocation1 As Regex = New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim leftLineBreakLocation As Integer = -1
                If newLocation1.IsMatch(noFormatResult, resultItemMatchLocation) Then
                    leftLineBreakLocation = newLocation1.Match(noFormatResult, resultItemMatchLocation).Index
                End If
                If leftLineBreakLocation > -1 Then
                    noFormatResult = noFormatResult.Substring(0, leftLineBreakLocation)
                End If

                ' Searching right to left from the match finds the last line break before it.
                ' Everything up to and including that break is dropped, so each suggestion is a
                ' single line.
                Dim newLocation2 As Regex = New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim rightLineBreakLocation As Integer = -1
                If newLocation2.IsMatch(noFormatResult, resultItemMatchLocation) Then
                    rightLineBreakLocation = newLocation2.Match(noFormatResult, resultItemMatchLocation).Index
                End If
                If rightLineBreakLocation > -1 Then
                    noFormatResult = noFormatResult.Substring(rightLineBreakLocation + newLocation2.Match(noFormatResult, resultItemMatchLocation).Length)
                End If

                ' Add the resulting string to the ArrayList only if its not a duplicate of 
                ' something that's already present.

                If Not String.IsNullOrEmpty(noFormatResult) AndAlso Not resultList.Contains(noFormatResult) Then
                    resultList.Add(noFormatResult)
                    resultItemAdded = True
                End If
            End If
            ' True only when a new, non-empty, non-duplicate entry was added to resultList.
            Return resultItemAdded
        End Function

        Protected Overridable Sub GetPageSize()
            ' Retrieve the page size from the user.

        End Sub


        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim newCtl As RepeaterItem
                Dim newRecControl As ApplicationsTableControlRow
                Dim newRec As ApplicationsRecord
                Dim rep As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then
                    Exit Sub
                End If

                For Each newCtl In rep.Items

                    newRecControl = CType(newCtl.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)

                    If newRecControl.Visible AndAlso newRecControl.IsNewRecord() Then

                        newRec = New ApplicationsRecord()
                        If newRecControl.FirstName.Text <> "" Then
                            newRec.Parse(newRecControl.FirstName.Text, JobApplicationSystem.Business.BaseApplicationsTable.FirstName)
                        End If
                        If newRecControl.LastName.Text <> "" Then
                            newRec.Parse(newRecControl.LastName.Text, JobApplicationSystem.Business.BaseApplicationsTable.LastName)
                        End If

                        newUIDataList.Add(newRecControl.PreservedUIData())
                        newRecordList.Add(newRec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Blank records requested through AddNewRecord go in front of the rebuilt new rows.
            ' Example: two unsaved new rows posted with AddNewRecord = 1 give [blank, new1, new2,
            ' database rows...].
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' The counter is reset so that each requested blank row is added once, not again on
            ' the next load.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            End If

            ' Add the existing UI data to this hash table.
            If newUIDataList.Count > 0 Then

                ' New UI data is inserted at the front, in the same order as the new records. This
                ' keeps UIData(i) paired with DataSource(i), which DataBind relies on when it
                ' restores PreviousUIData by index.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
            ' New rows have no database id, so they are never recorded as deleted.
            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are wrapped in brackets and joined by commas, as in "[4],[12]". The brackets let
            ' InDeletedRecordIds match whole ids only, so "[1]" is not found inside "[12]". Adding
            ' the same row twice appends it again, which does not change lookups.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
            ' With no pending deletions, no row is treated as deleted.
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


        ''' <summary>
        ''' -1 means not counted yet. LoadData and BindPaginationControls treat negative values this
        ''' way.
        ''' </summary>
        Protected _TotalRecords As Int32 = -1


        Protected _TotalPages As Int32 = -1


        Protected _DisplayLastPage As Boolean

        Private _CurrentSortOrder As OrderBy = Nothing

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Me.PreRender

            Try
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' The reload happens here, after the click handlers have set DataChanged or
                ' ResetData. When a handler has set ErrorOnPage, the data is not reloaded, so the
                ' user's input stays on screen.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data in the event this is a page refresh from the client, or 
                    ' if we have component properties that have changed that would cause a different 
                    ' set of data to be retrieved.

                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Errors from loading, including the combined message built in LoadData, are shown
                ' to the user as an alert. The transaction is ended in Finally either way.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' This SaveControlsToSession_XXX function saves the state of the web server controls
        ' that have properties required to load the data being displayed.  This information
        ' is saved to the ASP.NET Session object.  The ASP.NET Session is a cache of
        ' information about the requesting browser that is stored in the web server memory.
        ' (Note that for this application, the Cache object is not used.  The Session
        ' is used instead.)

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

            If (Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy) Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ' This SaveControlsToSession_XXX function saves the state of the web server controls
        ' that have properties required to load the data being displayed.  This information
        ' is saved to the ASP.NET Session object.  The ASP.NET Session is a cache of
        ' information about the requesting browser that is stored in the web server memory.
        ' (Note that for this application, the Cache object is not used.  The Session
        ' is used instead.)

        Protected Sub SaveControlsToSession_Ajax()

            ' Save filter controls to values to session.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath

        End Sub

        ''' <summary>
        ''' This is called from DataBind, so the session values read in Init and ResetControl apply
        ''' only until the next bind.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.

            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ' This 'Load_XXX' function loads the state of the web server and/or custom controls
        ' that are stored in the ASPX page's ViewState.  The ViewState contains the state
        ' of the controls from the most recent control/page refresh.
        '
        ' Only controls that modify the data being displayed, such as filter controls, need
        ' to be loaded  here. Note that only those variables that are absolutely necessary
        ' to load the data needs to be loaded here.  Other
        ' properties are handled by the LoadControlState and SaveControlState methods in
        ' the individual web server/custom control's code (.ascx.vb) file.  This allows
        ' those properties to be retained across a user's sessions.

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' A sort order saved in view state replaces the session one. Without one, the default
            ' sort is used.
            Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If

            'Get Pagination type control value
            Dim paginationTypecontrol As Control = Nothing
            paginationTypecontrol = Me.FindControl("Pagination")
            Dim paginationtype As String = ""
            If Not paginationTypecontrol Is Nothing Then
                Dim childPaginationTypecontrol As Control = Nothing
                childPaginationTypecontrol = paginationTypecontrol.FindControl("_Summary")
                If Not childPaginationTypecontrol Is Nothing Then
                    If CType(childPaginationTypecontrol, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationtype = "Infinite Pagination"
                    End If
                    If CType(childPaginationTypecontrol, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationtype = "Infinite Pagination Mobile"
                    End If

                End If
            End If
            ' With "Infinite Pagination" the page index is not restored from view state. With
            ' "Infinite Pagination Mobile" it restarts at 0 unless the request comes from the
            ' "InfiIframe" query string.
            If Not paginationtype.Equals("Infinite Pagination") Then
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationtype.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)

                If pageIndexStr IsNot Nothing Then
                    Me.PageIndex = CType(pageIndexStr, Integer)
                End If
            End If

            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)

            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CType(pageSizeStr, Integer)
            End If

            ' Pending deferred deletions are restored so that rows stay hidden until they are
            ' saved.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            If (Not Me.CurrentSortOrder Is Nothing) Then
                Me.ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ' These are stored before MyBase.SaveViewState so that they are included in the saved
            ' state.
            Me.ViewState("Page_Index") = Me.PageIndex

            Me.ViewState("Page_Size") = Me.PageSize

            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.

        ' event handler for ImageButton

        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                Me.PageIndex = 0
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try


        End Sub


        ' event handler for ImageButton

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' The last page is worked out in LoadData, because the record count may not be
                ' known here.
                Me.DisplayLastPage = True
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try


        End Sub


        ' event handler for ImageButton

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' There is no upper bound here. Moving past the last page yields an empty page,
                ' and LoadData then falls back to the last page.
                Me.PageIndex += 1
                Me.DataChanged = True


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try


        End Sub


        ' event handler for LinkButton

        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try


                Me.DataChanged = True


                ' The typed page number is 1-based, so "3" becomes index 2. Non-numeric text
                ' raises an error that is caught below and reported. Negative results are raised
                ' to 0 in LoadData.
                Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try


        End Sub


        ' event handler for ImageButton

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try


                ' Going back is ignored on the first page, so no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True

                End If


            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try


        End Sub

        ' Create Get/Set methods for pagination properties.

        Public Property TotalRecords() As Integer
            Get
                ' Return the TotalRecords
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = BaseApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter, Me.CreateWhereClause)
                End If

                Return Me._TotalRecords
            End Get

            Set(ByVal value As Integer)
                ' Recalculate TotalPages from the new record count
                If Me.PageSize > 0 Then
                    ' The page count is kept in step with the record count. Example: 45 records at
                    ' 20 per page give 3 pages. With a page size of 0 the page count is left as it
                    ' was.
                    Me.TotalPages = CInt((Math.Ceiling((CDbl(value) / CDbl(Me.PageSize)))))
                End If

                Me._TotalRecords = value
            End Set
        End Property


        Public Property TotalPages() As Integer
            Get
                ' Return the TotalPages
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt((Math.Ceiling((CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))))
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

        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property


        Public Property DataSource() As ApplicationsRecord()
            Get
                Return CType(Me._DataSource, ApplicationsRecord())
            End Get
            Set(ByVal value() As ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property

#Region " Helper Properties "

        ''' <summary>
        ''' The control is looked up by id on each access. Nothing is returned when no "Pagination"
        ''' control exists.
        ''' </summary>
        Public ReadOnly Property Pagination() As IPaginationMobile
            Get
                'Create an IPagination instance to pass back to the formatter based container.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationMobile)
            End Get
        End Property

#End Region

#Region "AJAX Setup"

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)

        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)

        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Get the reocrd that is selected. Do this only if the argument
            ' contains a field from this record.

            Dim bFieldsFromMe As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
            If (bFieldsFromMe) Then

                Dim selectedRecordControl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()

                ' A URL with "{" placeholders needs a selected record to fill them in. Without
                ' placeholders, a null record is passed through.
                If selectedRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    ' Localization.
                End If
                Dim rec As ApplicationsRecord = Nothing

                If selectedRecordControl IsNot Nothing Then
                    rec = selectedRecordControl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If

            Return url
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            ' Get the reocrd that is selected. Do this only if the argument
            ' contains a field from this record.

            Dim bFieldsFromMe As Boolean = Me.AreAnyUrlParametersForMe(url, arg)
            If (bFieldsFromMe) Then

                Dim selectedRecordControl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()

                If selectedRecordControl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    ' Localization.
                End If
                Dim rec As ApplicationsRecord = Nothing

                If selectedRecordControl IsNot Nothing Then
                    rec = selectedRecordControl.GetRecord()
                End If

                ' When session values are not to be included, the overload that takes False is
                ' used.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If

            End If

            Return url
        End Function

#End Region

#Region "Selection Related Members"

        ''' <summary>
        ''' Returns the 0-based row index of the selected record
        ''' </summary>
        ''' <returns>Returns the selected row index or -1 (no row selected)</returns>
        ''' <remarks></remarks>
        Public Overridable Function GetSelectedRecordIndex() As Integer

            Dim counter As Integer = 0
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In Me.GetRecordControls()
                ' The index counts every row control, including hidden ones, and returns the first
                ' checked row.
                If recControl.SelectRow1.Checked Then
                    Return counter
                End If

                counter += 1
            Next

            Return -1

        End Function

        ''' <summary>
        ''' Returns the selected row or null
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetSelectedRecordControl() As ApplicationsTableControlRow

            Dim selectedList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()

            ' Nothing is returned when no row is checked. Otherwise the first checked row in
            ' control order is returned.
            If selectedList.Length = 0 Then
                Return Nothing
            End If

            Return selectedList(0)

        End Function

        ''' <summary>
        ''' Returns an array of selected rows or an empty array
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow()

            Dim recControl As ApplicationsTableControlRow
            Dim selectedList As ArrayList = New ArrayList(25)
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return CType(selectedList.ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())

        End Function

        ''' <summary>
        ''' Deletes the selected row(s)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

            Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
            ' Deleting with nothing selected raises a localized error instead of doing nothing.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                ' Localization.
            End If

            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In recList
                ' A deferred row is hidden and unchecked so that it is no longer returned as
                ' selected. New rows are only hidden, because they have no database id to record.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False

                    recCtl.SelectRow1.Checked = False
                Else

                    ' The row is deleted at once. The flags below then reload the table in
                    ' PreRender.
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
        ''' Returns an array of all record controls on this table
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()

            ' Rows are found by id across the whole control tree, in repeater order. Each found
            ' control is cast to the row type.
            Dim recCtrls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
            Dim recList As List(Of ApplicationsTableControlRow) = New List(Of ApplicationsTableControlRow)()
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In recCtrls
                recList.Add(recControl)
            Next

            Return recList.ToArray()
        End Function

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' The page is cast so that members such as ErrorOnPage and GetResourceValue can be used.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

End Namespace
