' Lists the education entries that belong to the application shown in an ApplicationsRecordControl
' on the same page, with paging, a sort order, rows added but not yet saved, deletions that wait
' for a save, formula evaluation and type-ahead suggestion text. Init restores sort and page state
' from the session, and LoadViewState then restores it from ViewState on postbacks. The pagination
' click handlers only change PageIndex, DisplayLastPage or DataChanged. PreRender then runs
' LoadData and DataBind inside a database transaction. LoadData builds the filter, fetches one
' page and puts unsaved rows in front of it. DataBind hands each record, and the UI data kept for
' it, to the matching repeater row. Pending deletions are kept as a string of bracketed row ids
' until SaveData carries them out.
#Region "Imports statements"

Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

#End Region

Namespace Controls.Show_Applications_Mobile

#Region "Section 1: Do not modify this section."

    Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Bound to whichever EvaluateFormula overload matches the delegate's signature, so an
        ''' override in a subclass is reached through this field as well.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ''' <summary>
        ''' Sets defaults before ViewState is loaded: the stored sort order or a new OrderBy(True,
        ''' False), a page size of 20 and page 0 when the session holds nothing for this control.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' Restore the sort order and pagination state from the session.
            If Me.InSession(Me, "Order_By") Then
                ' The session holds the sort order as XML, written by SaveControlsToSession.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Session values are strings, so CInt converts them, and a non-numeric value would
            ' throw here.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        End Sub

        ''' <summary>
        ''' Runs on every request because handlers added with AddHandler are not kept between
        ''' requests, and they must be attached before the button click events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Stores the page's app-relative path in the session under "AppRelativeVirtualPath",
            ' where the search overload of CreateWhereClause reads it.
            SaveControlsToSession_Ajax()

            ' Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        End Sub

        ' To customize, override this method in EducationTableControl.
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' Get the filter from the join table
                Dim join As CompoundFilter
                ' The default join filter is an empty CompoundFilter, so no joined table narrows
                ' the rows.
                join = Me.CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery is False when no saved application is on the page (see
                ' CreateWhereClause). The table then shows only rows being added, and both totals
                ' are set to 0 so BindPaginationControls disables Next and Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(EducationRecord)), EducationRecord())
                    ' Add records to the list if needed 
                    Me.AddNewRecords()

                    ' Sets the fields directly, bypassing the TotalRecords setter, so TotalPages
                    ' is not recalculated from PageSize.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                ' Call OrderBy to insert sorting
                Dim sortOrder As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Uses the cached _TotalRecords when it is known (not -1) and otherwise runs a
                ' count query. For example, 45 records with a page size of 20 give Ceiling(2.25) =
                ' 3 pages, so PageIndex becomes 2.
                If Me.DisplayLastPage Then
                    Dim recordCount As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                    Dim totalPageCount As Integer = System.Math.Ceiling(recordCount / Me.PageSize)
                    ' With no records the page count is 0 and PageIndex becomes -1, which the next
                    ' check corrects to 0.
                    Me.PageIndex = totalPageCount - 1
                End If

                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If

                ' Keeps PageSize at 1 or more for the paged query that follows.
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' While blank rows are being added, the table does not query again. It reuses the
                ' records already on screen so that edits not yet saved survive. Rows that are
                ' themselves new are skipped here because AddNewRecords adds them back.
                If Me.AddNewRecord > 0 Then
                    Dim selectList As ArrayList = New ArrayList()
                    For Each record As EducationTableControlRow In Me.GetRecordControls()
                        If Not record.IsNewRecord Then
                            ' Each row reloads its own record, then GetUIData copies the values
                            ' shown on screen onto it.
                            record.DataSource = record.GetRecord()

                            record.GetUIData()
                            selectList.Add(record.DataSource)
                            ' UIData is filled in the same order as selectList, so DataBind can
                            ' pair each row with its data by index.
                            Me.UIData.Add(record.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(selectList.ToArray(GetType(EducationRecord)), EducationRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If

                ' When the requested page has no saved records, for example page 5 after rows were
                ' deleted, the table switches to the last page and loads once more. The second
                ' call has DisplayLastPage set to True, so it does not repeat this branch, and it
                ' runs AddNewRecords itself.
                If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length.Equals(0) AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                Else
                    ' Add any new records not yet saved.
                    Me.AddNewRecords()
                End If

            Catch ex As Exception
                ' Joins the outer and inner messages into one. The new exception carries
                ' ex.InnerException, not ex, as its inner exception.
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then msg &= " InnerException: " & ex.InnerException.Message
                Throw New Exception(msg, ex.InnerException)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Returns one page of EducationRecord objects for the given filter, sort and page.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, _
                            ByVal where As WhereClause, ByVal sortOrder As OrderBy, ByVal recordPageIndex As Integer, _
                            ByVal recordPageSize As Integer) As EducationRecord()

            Dim cols As ColumnList = New ColumnList()

            ' The list is built empty just above. An empty list uses the static
            ' EducationTable.GetRecords path, which passes the control's PageIndex and PageSize.
            ' The column-list path uses the recordPageIndex and recordPageSize arguments.
            If cols.Count.Equals(0) Then
                Return EducationTable.GetRecords(join, where, sortOrder, Me.PageIndex, Me.PageSize)
            Else
                Dim tbl As EducationTable = New EducationTable()
                tbl.SelectedColumns.Clear()
                tbl.SelectedColumns.AddRange(cols)
                ' Normally, we expand foreign key columns in the SELECT statement (see the Order By fields).
                ' But to conserve CPU cycles, we will not expand FK columns, because we don't 
                ' need this extra data for this query   
                sortOrder.ExpandForeignKeyColums = False

                ' where.GetFilter() is called without a check, so this branch needs a WhereClause
                ' that is not Nothing.
                Dim recordList As ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, sortOrder, recordPageIndex, recordPageSize)
                Return DirectCast(recordList.ToArray(GetType(EducationRecord)), EducationRecord())

            End If
        End Function

        ''' <summary>
        ''' Counts the rows for the filter using the same branching as GetRecords. LoadData calls it
        ''' when it needs the last page number, but the TotalRecords getter calls
        ''' EducationTable.GetRecordCount directly.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            Dim cols As ColumnList = New ColumnList()

            If cols.Count.Equals(0) Then
                Return EducationTable.GetRecordCount(join, where)
            Else
                Dim tbl As EducationTable = New EducationTable()
                tbl.SelectedColumns.Clear()
                tbl.SelectedColumns.AddRange(cols)
                Return CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))

            End If
        End Function

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the database record for each row in the table.  To do this, it calls the
            ' DataBind for each of record controls.

            ' You can modify this method.  You can insert code before or after the
            ' call to MyBase.DataBind() to take full control of this method.
            MyBase.DataBind()
            ' Removes this control's sort, page and pending-delete session keys once the data is
            ' bound.
            Me.ClearControlsFromSession()
            ' With no DataSource, the pagination controls and rows are left as they are.
            If Me.DataSource Is Nothing Then Return
            Me.BindPaginationControls()

            ' Get the repeater control that holds the individual rows in the 
            ' table.
            Dim rep As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
            If rep Is Nothing Then Return

            ' Binding the repeater to the record array creates one item per record, so items and
            ' records share the same index.
            rep.DataSource = Me.DataSource
            rep.DataBind()

            Dim index As Integer = 0
            For Each repItem As RepeaterItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As EducationTableControlRow = DirectCast(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                ' The row gets the record at its own index. New records were placed at the front
                ' of DataSource together with their UI data, so the two lists stay aligned.
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    ' Passes the values the user entered earlier, so a reload does not wipe out
                    ' unsaved input.
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows waiting to be deleted stay in the repeater but are hidden, so SaveData can
                ' still find them and delete them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)

                index += 1
            Next
            Me.SetFormulaControls()

        End Sub

        ''' <summary>
        ''' Empty hook, called last in DataBind, for setting controls whose values come from
        ''' formulas.
        ''' </summary>
        Public Overridable Sub SetFormulaControls()

        End Sub

        ''' <summary>
        ''' Empty hook, called from PreRender before any data is loaded.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Evaluates a formula against a record, with optional variables and format, and returns
        ''' display text.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' Creates a new evaluator when none is passed in.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Add page variables to the formula evaluator
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim varEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While varEnum.MoveNext()
                    e.Variables.Add(varEnum.Current.Key, varEnum.Current.Value)
                End While
            End If
            e.DataSource = dataSourceForEvaluate
            ' Gives the evaluator a reference to this control as the one calling it.
            e.CallingControl = Me
            ' Evaluate the formula
            Dim obj As Object = e.Evaluate(formula)

            ' A formula that evaluates to Nothing is shown as an empty string.
            If obj Is Nothing Then Return ""

            ' The format string is applied only when the formula text does not contain "Format(".
            ' For example, format "C" on "=Salary" formats the number, while a formula that calls
            ' Format( is returned just as it evaluated.
            If (Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(obj, format)
            Else
                Return obj.ToString()
            End If
        End Function

        ''' <summary>
        ''' The shorter overloads below all pass their values on to the six-parameter version. Left
        ''' out, the variables and evaluator default to Nothing, so a new evaluator is created, and
        ''' includeDS defaults to True.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal format As String) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

            ' The format is Nothing, so the result is returned through ToString without
            ' formatting.
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            ' No record is passed, so the formula is evaluated without a data source.
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ' This method resets any internal control state
        Public Overridable Sub ResetControl()
            ' Clears the current sort, then reloads the one stored in the session or falls back to
            ' the default OrderBy(True, False), and goes back to the first page.
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Me.PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            ' Unlike ResetControl, leaves the sort order as it is.
            Me.PageIndex = 0
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Sets the pagination controls.

            ' Bind the buttons for TableControl.Pagination.
            If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' Shows the page as a 1-based number, for example "3" for PageIndex 2. When the
                ' page holds no saved records it shows "0".
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

            ' _TotalPages is -1 while the total has not been counted, so Last stays enabled. It is
            ' 0 after LoadData finds no application to filter by. Otherwise Last is disabled on
            ' the final page: with 3 pages, PageIndex 2 disables it.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            ' Next follows the same three cases as Last.
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

        Public Overridable Sub SaveData()
            ' Save the data from the user interface controls to the database.

            For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
                ' Rows marked for deletion are deleted, not saved. Hidden rows that are not
                ' marked, such as new rows removed with deferred deletion, are neither saved nor
                ' deleted.
                If Me.InDeletedRecordIds(recCtl) Then
                    ' Delete any pending deletes.
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' Makes PreRender reload from the database. ResetData also stops AddNewRecords from
            ' copying rows back from the repeater.
            Me.DataChanged = True
            Me.ResetData = True

            For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
                ' After saving, no row counts as new any longer, so a later deferred delete
                ' records its id.
                recCtl.IsNewRecord = False
            Next

            ' Clean up the deleted record ids. They have already been deleted above in recCtl.Delete().
            Me.DeletedRecordIds = Nothing

        End Sub

        ''' <summary>
        ''' Returns an empty CompoundFilter.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter

            Dim compoundFilter As New CompoundFilter()
            Return compoundFilter
        End Function

        ''' <summary>
        ''' The sort used for queries is simply the current sort order.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy

            Return Me.CurrentSortOrder

        End Function

        ''' <summary>
        ''' Builds the filter from the application shown on the page and saves its key in the
        ''' session for the search overload.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            ' Clears the inner filter on the shared EducationTable instance, so a filter left from
            ' an earlier query does not also apply to this one.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            Dim isParameterizedSQL As Boolean = False
            Dim AutoFilterUsed As Boolean = False
            Dim isAutoFilterSearchValid As Boolean = False

            Dim selectedKeyValues As New KeyValue()

            ' Filter the rows by the application shown in the main record control.
            Dim mainrecordcontrol As ApplicationsRecordControl = CType(Utils.MiscUtils.FindControlRecursively(Page, "ApplicationsRecordControl"), ApplicationsRecordControl)
            ' All four conditions must hold: the control exists, it has a record, that record has
            ' been created in the database, and its ID0 is not Nothing.
            If Not IsNothing(mainrecordcontrol) AndAlso
                    Not IsNothing(mainrecordcontrol.GetRecord()) AndAlso
                        mainrecordcontrol.GetRecord().IsCreated AndAlso
                            Not IsNothing(CType(mainrecordcontrol.GetRecord(), BaseApplicationsRecord).ID0) Then

                ' Only education rows whose ApplicationID equals the application's ID0 are
                ' selected.
                wc.iAND(EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, CType(mainrecordcontrol.GetRecord(), BaseApplicationsRecord).ID0.ToString())

                selectedKeyValues.AddElement(EducationTable.ApplicationID.InternalName, CType(mainrecordcontrol.GetRecord(), BaseApplicationsRecord).ID0.ToString())
            Else
                ' Without a saved application the query is skipped, not run unfiltered. The
                ' session key is then left as it was.
                wc.RunQuery = False
                Return wc
            End If
            ' Stores the selected key as XML, which the search overload of CreateWhereClause turns
            ' back into the same filter.
            HttpContext.Current.Session("EducationTableControlWhereClause") = selectedKeyValues.ToXmlString()

            Return wc

        End Function

        ''' <summary>
        ''' Builds the application filter from the key saved in the session, not from the controls
        ''' on the page.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            Dim isParameterizedSQL As Boolean = False
            Dim AutoFilterUsed As Boolean = False
            Dim isAutoFilterSearchValid As Boolean = False

            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' Use the key values saved to the session by CreateWhereClause().
            Dim selectedKeyValues As String = DirectCast(HttpContext.Current.Session("EducationTableControlWhereClause"), String)

            ' Check to see if SelectedKeyValues is an XML string. 
            If selectedKeyValues IsNot Nothing AndAlso KeyValue.IsXmlKey(selectedKeyValues) Then
                ' Convert the Keys selected as an XML Sting to a Key object.
                Dim keyValues As KeyValue = KeyValue.XmlToKey(selectedKeyValues)

                If Not IsNothing(keyValues) AndAlso keyValues.ContainsColumn(EducationTable.ApplicationID) Then
                    wc.iAND(EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, keyValues.GetColumnValue(EducationTable.ApplicationID).ToString())
                End If
            End If

            Return wc
        End Function

        '***********************************
        'Default Autocomplete function from columns selected
        'You can override this function in EducationTableControl and change the where clause
        '***********************************

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
               ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' Same as the overload below, with HTML left in place.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        '***********************************
        'Default Autocomplete function from columns selected. 
        'You can override this function in EducationTableControl and change the where clause
        '***********************************

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
               ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            If (stripHTML) Then
                ' Both strings are changed, so the match position and the cut-out text refer to
                ' the plain text.
                prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Finds the match without regard to case, using the current culture, and gives -1 when
            ' the prefix is absent.
            Dim nIndexOf As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim retval As Boolean
            Dim substring As String = ""
            Dim bIsWordStart As Boolean = False

            ' In word-start mode, a match that is not at position 0 must follow one of the word
            ' separators. AutoTypeAheadWordSeparators is put into the regex pattern as it stands,
            ' so it must be a valid regex fragment.
            If ((Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (nIndexOf <> 0)) Then
                ' Let's use regex to figure out the first word which starts with our search string.
                Dim rx As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If rx.IsMatch(resultItem) Then
                    nIndexOf = rx.Match(resultItem).Index
                    bIsWordStart = True
                End If
                ' When the match begins on a separator other than a space, moves back to the start
                ' of the token that contains it. With "Big-Data Analyst", prefix "data" and
                ' separators "[-\s]", the first regex finds "-Data" at 3, and "\S*[-\s]data" then
                ' matches "Big-Data" from 0.
                If nIndexOf >= 0 AndAlso resultItem(nIndexOf).ToString() <> " " Then
                    Dim rx1 As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If rx1.IsMatch(resultItem) Then
                        nIndexOf = rx1.Match(resultItem).Index
                        bIsWordStart = True
                    End If
                End If
            End If
            ' A suggestion is made when the prefix begins the string, a word start was found, or
            ' the mode accepts a match anywhere in the string.
            If ((nIndexOf = 0) Or (bIsWordStart) Or (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then
                If (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    Dim rx As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                    ' In anywhere mode, moves back to the start of the word that contains the
                    ' match. With "Senior Software Engineer" and prefix "ware", this finds
                    ' "Software" at 7. That leaves 17 characters, which fit a columnLength of 20,
                    ' so the text becomes "Software Engineer".
                    If (((Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")))) Then
                        If rx.IsMatch(resultItem) Then
                            nIndexOf = rx.Match(resultItem).Index
                            bIsWordStart = True
                        End If
                    End If

                    If (Len(resultItem) - nIndexOf <= columnLength) Then
                        If nIndexOf = 0 Then
                            substring = resultItem
                        Else
                            substring = resultItem.Substring(nIndexOf)
                        End If
                    Else
                        ' When the rest of the string is too long, keeps about columnLength
                        ' characters forward from the match, cut at whole words.
                        substring = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, nIndexOf, nIndexOf + columnLength, Utils.StringUtils.Direction.Forward)
                    End If
                ElseIf (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' CInt rounds halves to even, so a columnLength of 15 gives 8 and a
                    ' columnLength of 5 gives 2.
                    Dim half As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        substring = resultItem
                    Else
                        ' When the match runs to the end or fewer than half remain after it, the
                        ' window ends at the last character. When the match is within the first
                        ' half, the window starts at 0. Otherwise the match is centred: length
                        ' 100, columnLength 20 and a match at 50 give the window 40 to 60.
                        If (nIndexOf + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - nIndexOf) < half Then
                            substring = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                        ElseIf nIndexOf <= half Then
                            substring = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                        Else
                            substring = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, nIndexOf - half, nIndexOf - half + columnLength, Utils.StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    Dim sp As New Regex("\s", RegexOptions.IgnoreCase)
                    ' Extends the end to the first whitespace after the matched text, or to the
                    ' string end. Then up to columnLength characters ending there are kept.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(nIndexOf, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' The end is moved to just after the matched prefix and is always at least one
                    ' character past the match start.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), nIndexOf + 1) Else endOfMatch = nIndexOf + 1
                    ' Extends to the first whitespace after the match. For "Data Entry Clerk",
                    ' prefix "ent" at 5, the match ends at 8, the next space is at 10, and with
                    ' columnLength 20 the result is "Data Entry".
                    If sp.IsMatch(resultItem, endOfMatch) Then
                        nIndexOf = sp.Match(resultItem, endOfMatch).Index
                    Else
                        nIndexOf = resultItem.Length
                    End If
                    If nIndexOf > Len(resultItem) Then
                        nIndexOf = Len(resultItem)
                    End If
                    If (nIndexOf <= columnLength) Then
                        substring = resultItem.Substring(0, nIndexOf)
                    Else
                        ' When the text up to the end point is longer than columnLength, keeps the
                        ' last columnLength characters up to it, cut at whole words.
                        substring = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, nIndexOf - columnLength, nIndexOf, Utils.StringUtils.Direction.Backward)
                    End If
                End If
                Dim nHtmlEOL As Integer
                ' The window may have cut the prefix off. In that case nothing is added and False
                ' is returned.
                nHtmlEOL = substring.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                If nHtmlEOL < 0 Then
                    Return False
                End If
                Dim rxNewLineStart As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
                Dim nNewLineStart As Integer = -1

                ' Cuts the text at the first line break after the match.
                If rxNewLineStart.IsMatch(substring, nHtmlEOL) Then
                    nNewLineStart = rxNewLineStart.Match(substring, nHtmlEOL).Index
                End If
                If nNewLineStart > -1 Then
                    substring = substring.Substring(0, nNewLineStart)
                End If

                ' Searching right to left from the match finds the last line break before it, and
                ' everything up to and including that break is dropped, so the suggestion is the
                ' single line that holds the match.
                Dim rxNewLineEnd As New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim nNewLineEnd As Integer = -1

                If rxNewLineEnd.IsMatch(substring, nHtmlEOL) Then
                    nNewLineEnd = rxNewLineEnd.Match(substring, nHtmlEOL).Index
                End If
                If nNewLineEnd > -1 Then
                    substring = substring.Substring(nNewLineEnd + rxNewLineEnd.Match(substring, nHtmlEOL).Length)
                End If
                ' Empty results and repeats are not added, so each suggestion text appears once in
                ' resultList.
                If Not String.IsNullOrEmpty(substring) AndAlso Not resultList.Contains(substring) Then
                    resultList.Add(substring)
                    retval = True
                End If
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Empty hook, called by LoadData before the page index and size are checked.
        ''' </summary>
        Protected Overridable Sub GetPageSize()

        End Sub

        ''' <summary>
        ''' Puts records for unsaved rows in front of DataSource, with their UI data in front of
        ''' UIData in the same order.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                ' If the repeater is not found, the method returns before any blank rows are added
                ' and before AddNewRecord is reset.
                Dim rep As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
                If rep Is Nothing Then Return

                For Each repItem As RepeaterItem In rep.Items
                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As EducationTableControlRow = DirectCast(repItem.FindControl("EducationTableControlRow"), EducationTableControlRow)

                    ' Only visible new rows are rebuilt. New rows hidden by a deferred delete are
                    ' dropped here.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then

                        Dim rec As EducationRecord = New EducationRecord()

                        ' Only fields with text are parsed into the record, so empty inputs leave
                        ' the record's defaults in place.
                        If recControl.AttendedFrom.Text <> "" Then
                            rec.Parse(recControl.AttendedFrom.Text, EducationTable.AttendedFrom)
                        End If
                        If recControl.SchoolLocation.Text <> "" Then
                            rec.Parse(recControl.SchoolLocation.Text, EducationTable.SchoolLocation)
                        End If
                        If recControl.SchoolName.Text <> "" Then
                            rec.Parse(recControl.SchoolName.Text, EducationTable.SchoolName)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If
            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each requested blank row is inserted at position 0 with empty UI data. With one
            ' unsaved row on screen and AddNewRecord at 1, the order becomes blank, unsaved, then
            ' the fetched records.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New EducationRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' Reset so that a later call to LoadData does not add the blank rows a second time.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' Copies the current records so the new ones can be put in front of them.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
            End If

            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        ''' <summary>
        ''' Rows that were never saved have no id to record, so only saved rows are added to the
        ''' list.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
            ' This function takes a record control and saves the check state so that
            ' it can be deleted later when Delete action is called.

            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                ' Ids are kept as a comma-separated list of bracketed ids, for example "[a],[b]".
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"

        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
            ' Checks if record control is saved as deleted. 
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "" Then
                Return False
            End If

            ' The brackets stop one id from matching inside another, so "[12]" is not found in
            ' "[112]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0

        End Function

        Private _DeletedRecordIds As String
        ''' <summary>
        ''' Pending deletions, kept across postbacks in ViewState and in the session.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' This event occurs each time the table is redisplayed.
            ' This event is convenient time to initialize any database data controls for this table.

            Try
                ' Every return from the Try block passes through Finally, so EndTransaction runs
                ' after each StartTransaction even when loading fails.
                DbUtils.StartTransaction()

                Me.RegisterPostback()

                ' Loading is skipped when a handler has already reported an error. Otherwise the
                ' data is reloaded only on a page refresh or when DataChanged or ResetData has
                ' been set, for example by a pagination click.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load the data from the database. 
                    Me.LoadData()

                    ' Data binding will occur in DataBind method.
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Errors are shown to the user as a script alert and are not passed on.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Only a sort order of type GeoOrderBy is stored in the session. An ordinary OrderBy
            ' is not stored, so Init uses the default sort for it.
            If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            ' Page index, page size and pending deletions are always stored.
            ' ClearControlsFromSession removes these same keys, and DataBind calls it.
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())

            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

        End Sub

        Protected Sub SaveControlsToSession_Ajax()
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")

            Me.RemoveFromSession(Me, "DeletedRecordIds")

        End Sub

        ''' <summary>
        ''' Restores this control's state from ViewState after the base class has loaded its own.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)

            ' Falls back to the default sort when no sort order was saved.
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' The pagination control's "_Summary" TextBox shows which kind of paging is in use.
            ' DirectCast requires that control to be a TextBox.
            Dim paginationControl As Control = Me.FindControl("Pagination")
            Dim paginationControlSummary As String = ""

            If Not paginationControl Is Nothing Then
                Dim summaryCtrl As Control = paginationControl.FindControl("_Summary")
                If Not summaryCtrl Is Nothing Then
                    If DirectCast(summaryCtrl, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationControlSummary = "Infinite Pagination"
                    End If

                    If DirectCast(summaryCtrl, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationControlSummary = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' Check for the case in regular pagination page, click Profile button to load a iframe and go back, so need to use a new page index
            If Not paginationControlSummary.Equals("Infinite Pagination") Then

                ' In the mobile infinite mode, a request whose query string lacks "InfiIframe"
                ' goes back to page 0.
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationControlSummary.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If

                Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
                If pageIndexText IsNot Nothing Then
                    ' SaveViewState stores the index as an Integer, and it is read back here
                    ' through a String conversion.
                    Me.PageIndex = CType(pageIndexText, Integer)
                End If

            End If

            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CType(pageSizeText, Integer)
            End If

            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

        End Sub

        ''' <summary>
        ''' Writes the values before calling the base method, so that they are part of the state it
        ''' returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            ViewState("DeletedRecordIds") = Me.DeletedRecordIds

            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for pagination events.

        ' event handler for ImageButton
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Pagination.FirstPage.
            Try
                ' The click handlers only change state and set DataChanged. The data is reloaded
                ' later, in PreRender.
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Pagination.LastPage.
            Try
                ' LoadData turns this into the last page index from the record count.
                DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Pagination.NextPage.
            Try
                ' There is no upper limit here. A page past the end comes back empty, and LoadData
                ' then shows the last page.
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
            ' Click handler for Pagination.PageSizeButton.

            Try
                Me.DataChanged = True
                ' The page box holds a 1-based number, so "3" becomes index 2. Text that is not a
                ' number throws and is shown as an alert.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try

        End Sub

        ' event handler for ImageButton
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Click handler for Pagination.PreviousPage.
            Try
                ' Stays on page 0 and does not reload.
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

        ' Properties

        Public Property TotalRecords() As Integer
            Get
                ' -1 means not yet counted. The count is made once and then cached, using
                ' EducationTable.GetRecordCount directly.
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = EducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If

                Return Me._TotalRecords
            End Get

            Set(ByVal value As Integer)
                ' Also updates TotalPages when PageSize is positive: 45 records at 20 per page
                ' give 3 pages.
                If Me.PageSize > 0 Then
                    Me.TotalPages = System.Math.Ceiling(value / Me.PageSize)
                End If

                Me._TotalRecords = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means not yet counted. LoadData sets it to 0 when no application is selected.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        Public Property TotalPages() As Integer
            Get
                ' Works out the page count from TotalRecords, which may run a count query.
                If Me._TotalPages < 0 Then
                    Me.TotalPages = System.Math.Ceiling(Me.TotalRecords / Me.PageSize)
                End If

                Return Me._TotalPages
            End Get

            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Protected _TotalPages As Integer = -1

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        ''' <summary>
        ''' Set by the Last button and by LoadData when it falls back to the last page. While True,
        ''' LoadData goes to the last page.
        ''' </summary>
        Protected _DisplayLastPage As Boolean

        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Stored in the base class's _DataSource field and cast back to an array of
        ''' EducationRecord when read.
        ''' </summary>
        Public Property DataSource() As EducationRecord()
            Get
                Return CType(Me._DataSource, EducationRecord())
            End Get
            Set(ByVal value As EducationRecord())
                Me._DataSource = value
            End Set
        End Property

        ' Get the pagination control

        Public ReadOnly Property Pagination() As IPaginationMobile
            Get
                ' Found again by id on each access. Gives Nothing when no control named
                ' "Pagination" exists.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationMobile)
            End Get
        End Property

        '*************************************************************************
        ' Handle pass form parameters when redirecting to a new page
        '*************************************************************************
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Passes this control to the page so the URL expressions can take values from it.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' URLs with no parameters for this control are returned as they are.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with a "{" placeholder needs a selected row, so it throws a localized
                ' error when none is selected. Otherwise the record is left as Nothing.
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

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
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
                ' When includeSession is False, an extra False argument is passed to
                ' EvaluateExpressions.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function

        '*****************************************************
        'Returns the index of the row that has been selected, starting with 0.
        'Returns -1 if no record is selected.
        '*****************************************************

        Public Overridable Function GetSelectedRecordIndex() As Integer

            Dim i As Integer = 0
            ' The index counts position in the order GetRecordControls returns the rows.
            For Each recControl As EducationTableControlRow In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return i
                End If
                i = i + 1
            Next
            Return -1

        End Function

        '****************************************************************
        'Returns the first row control that has been selected by the user.
        'Returns null if no row has been selected.
        '****************************************************************

        Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow

            ' When more than one row is checked, only the first is used.
            Dim selectedList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If

            Return selectedList(0)

        End Function

        '*****************************************************
        'Returns the list of row controls that have been selected by the user.
        'Returns empty array if no row has been selected.
        '*****************************************************

        Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()

            Dim selectedList As ArrayList = New ArrayList(25)
            For Each recControl As EducationTableControlRow In Me.GetRecordControls()
                ' Rows without a SelectRow1 checkbox are skipped.
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())

        End Function

        '*****************************************************
        'Deletes all the currently selected records.
        '*****************************************************

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            ' Throws a localized error when no row is checked.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            For Each recCtl As EducationTableControlRow In recList
                If deferDeletion Then
                    ' With deferred deletion, saved rows are recorded for SaveData. Every selected
                    ' row is hidden and unchecked, and a new row simply disappears, because
                    ' AddNewRecords rebuilds only visible rows.
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)

                    End If
                    recCtl.Visible = False

                    recCtl.SelectRow1.Checked = False

                Else

                    ' Without deferral the row is deleted at once, and the flags below make
                    ' PreRender reload the table.
                    recCtl.Delete()

                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True

                End If
            Next

        End Sub

        '*******************************************************************
        'Returns a list of Education_RecordControls on this UserControl. This does not
        ' include any Education_RecordControls that are within the footer, header, separator, etc. templates.
        '  If you are looking for a record control in the header, footer, separator, etc., use
        ' .FindControl() instead.
        '*******************************************************************

        Public Overridable Function GetRecordControls() As EducationTableControlRow()

            ' Collects every control with this id under the table. The order of the result is the
            ' order used for the selected-row index and for SaveData.
            Dim recControlList() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
            Dim recList As System.Collections.Generic.List(Of EducationTableControlRow) = New System.Collections.Generic.List(Of EducationTableControlRow)()
            Dim recControl As EducationTableControlRow
            For Each recControl In recControlList
                recList.Add(recControl)
            Next

            Return recList.ToArray()

        End Function

        ''' <summary>
        ''' Gives typed access to the page's methods used here, such as ErrorOnPage and
        ''' GetResourceValue. The cast fails if the page is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    End Class

#End Region

End Namespace
