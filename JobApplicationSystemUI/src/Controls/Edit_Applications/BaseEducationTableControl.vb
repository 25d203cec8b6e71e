' Shows a paged, sortable grid of education entries for the application record shown by
' ApplicationsRecordControl on the same page, and lets users add, delete and save rows. Init
' restores sort and paging from session, and Load wires the button and pager events. The handlers
' only set flags such as PageIndex, AddNewRecord, DisplayLastPage and DataChanged. PreRender then
' runs LoadData and DataBind inside a transaction whenever a flag asks for a reload. LoadData
' builds the filter and sort, fetches one page and puts unsaved rows first. Deleted rows stay
' hidden, with their ids kept in DeletedRecordIds until SaveData deletes them; sort, page and
' deletion state is kept in view state and session between requests.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq

Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Edit_Applications


Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

#Region "Delegates"

        ''' <summary>
        ''' Bound when the instance is built to the EvaluateFormula overload whose signature matches
        ''' DataSource.EvaluateFormulaDelegate, so a data source can call back into this control's
        ''' formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula
#End Region

#Region "Component Initialization"

        ''' <summary>
        ''' Init runs before view state is loaded, so the values set here stand only on the first
        ''' request; on a postback LoadViewState later replaces the sort order, page index and page
        ''' size with the values from view state.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) Handles MyBase.Init

            ' Only on the first request is the sort drop-down seeded from session; on postbacks
            ' the drop-down keeps the state it already holds.
            If Not Me.Page.IsPostBack Then
                Dim orderSortSelectedValue As String = ""

                If Me.InSession(Me.OrderSort1) Then
                    orderSortSelectedValue = Me.GetFromSession(Me.OrderSort1)
                End If

                ' A saved value equal to the search prompt text, in either its literal or its
                ' resource form, is a placeholder and not a real sort, so it is dropped.
                If StringUtils.InvariantEquals(orderSortSelectedValue, "Search for", True) Or StringUtils.InvariantEquals(orderSortSelectedValue, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    orderSortSelectedValue = ""
                End If

                If orderSortSelectedValue <> "" Then
                    ' The list has not been filled by PopulateOrderSort1 yet, so the saved value
                    ' is added as a bare item to make it selectable until DataBind rebuilds the
                    ' list.
                    Me.OrderSort1.Items.Add(New ListItem(orderSortSelectedValue, orderSortSelectedValue))
                    Me.OrderSort1.Selectedvalue = orderSortSelectedValue
                End If
            End If

            ' The sort order is kept in session as XML; without it a fresh OrderBy is used.
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Session holds strings, so the defaults are strings too, and CInt converts them; with
            ' nothing saved the grid starts at page index 0 with 10 rows.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The sort selection and the page's virtual path go to session on every load, so they
            ' are already there for any partial postback handled later in the request.
            SaveControlsToSession_Ajax()
            ' The confirm box returns false when the user cancels, which stops the delete postback
            ' in the browser before DeleteButton_Click can run.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(" + """" + Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") + """" + "));")

            ' Handlers added with AddHandler are not kept between requests, so every load has to
            ' attach them again before the postback events fire.
            AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            ' Setup the filter and search events.

            AddHandler Me.AddButton.Click, AddressOf AddButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
            AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
            AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

        End Sub

#End Region

#Region "Event Handlers"

        Public Overridable Sub LoadData()

            Try
                ' Get the list of filters that are applied to the table prior to populating.
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' Populate the where clause filters.
                Dim where As WhereClause = CreateWhereClause()
                ' RunQuery False comes from CreateWhereClause when there is no saved parent
                ' application; no database query runs and the grid starts from an empty array.
                If where IsNot Nothing AndAlso where.RunQuery = False Then
                    Dim recList2 As New ArrayList(0)
                    Me.DataSource = DirectCast(recList2.ToArray(GetType(EducationRecord)), EducationRecord())

                    ' Unsaved rows the user has already typed in still get carried over, even
                    ' though there is nothing to fetch.
                    AddNewRecords()

                    ' Zero totals make BindPaginationControls disable the Last and Next buttons.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                Dim sortOrder As OrderBy = Me.CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Worked example: 25 records at a page size of 10 gives Ceiling(2.5) = 3 pages, so
                ' PageIndex becomes 2.
                If DisplayLastPage Then
                    ' Get the total number of records to be displayed.
                    Dim count As Integer
                    ' A negative _TotalRecords means no count has been taken yet; otherwise the
                    ' cached count is reused instead of running a second count query.
                    If Me._TotalRecords < 0 Then
                        count = GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                    Else
                        count = Me._TotalRecords
                    End If
                    ' Calculate the last page index.
                    Dim lastPage As Integer = CInt(Math.Ceiling(count / Me.PageSize))
                    ' With a count of 0 this gives -1, which the check below raises to 0.
                    Me.PageIndex = lastPage - 1
                End If

                ' Initialize the page index.
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If

                ' Check to make sure that the page size is greater than zero.
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                ' After an Add click the rows already on screen are rebuilt from their own
                ' controls instead of re-querying, so edits the user has not saved survive while a
                ' blank row is inserted.
                If AddNewRecord > 0 Then
                    ' New record is not persisted in the database, instantiate a new object and add to the dataSource

                    ' First, make sure the dataSource contains all records
                    Dim recList As New ArrayList()

                    Dim recCtl As EducationTableControlRow
                    For Each recCtl In GetRecordControls()
                        ' New rows are skipped here because AddNewRecords collects them separately
                        ' and puts them at the front.
                        If recCtl.IsNewRecord Then
                            Continue For
                        End If
                        ' The row reloads its record and then takes the current screen values into
                        ' it, so the record added to the list carries the user's unsaved edits.
                        recCtl.DataSource = recCtl.GetRecord()
                        recCtl.GetUIData()
                        recList.Add(recCtl.DataSource)
                        ' UIData is filled in the same order as recList, so DataBind can pair
                        ' UIData(i) with DataSource(i).
                        Me.UIData.Add(recCtl.PreservedUIData())
                    Next recCtl
                    Me.DataSource = DirectCast(recList.ToArray(GetType(EducationRecord)), EducationRecord())

                Else

                    ' The normal path fetches only the rows for PageIndex and PageSize, using the
                    ' filter and sort built above.
                    Me.DataSource = Me.GetRecords(join, where, sortOrder, Me.PageIndex, Me.PageSize)

                End If


                ' A page with no saved records means the index is past the end, for example after
                ' the last row on the final page was deleted or after Next was clicked on the last
                ' page. LoadData then runs once more showing the last page. The second pass cannot
                ' recurse again because DisplayLastPage is then True.
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    ' This is already the last page -- there are no records on this page
                    ' Re-display this page, which is now the last page.
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If
                ' Unsaved and newly requested rows are put in front of the fetched page and the
                ' AddNewRecord counter is cleared.
                Me.AddNewRecords()

            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " & ex.InnerException.Message
                End If
                ' The new exception carries the inner message in its text, so the alert raised by
                ' PreRender shows both messages in one string.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' When the select list has no columns, the shared BaseEducationTable query does the fetch;
        ''' otherwise an EducationTable limited to those columns fetches the page without expanding
        ''' foreign-key sort columns.
        ''' </summary>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As EducationRecord()

            ' Get the columns in the select list.
            Dim selList As New ColumnList()

            ' The page values passed to BaseEducationTable.GetRecords here are the control's
            ' PageIndex and PageSize properties.
            If ((selList.Count = 0)) Then
                Return BaseEducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            Dim tbl As EducationTable = New EducationTable()
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(selList)
            orderBy.ExpandForeignKeyColums = False
            Dim recList As ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return DirectCast(recList.ToArray(GetType(EducationRecord)), EducationRecord())
        End Function

        ''' <summary>
        ''' Counts the rows that the same join and where clause would return, using the same
        ''' column-list rule as GetRecords; LoadData uses it to work out the last page.
        ''' </summary>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            ' Get the columns in the select list.
            Dim selList As New ColumnList()

            If ((selList.Count = 0)) Then
                Return BaseEducationTable.GetRecordCount(join, where)
            End If

            Dim tbl As EducationTable = New EducationTable()
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(selList)
            Return CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        ''' <summary>
        ''' Binds the repeater to DataSource and then binds each row control to its own record.
        ''' LoadData has to run first, because a Nothing DataSource makes this method return after
        ''' the base bind.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
            ' Session values saved for this control are removed at bind time, so Init reads them
            ' back only on a later first request.
            Me.ClearControlsFromSession()
            Me.BindPaginationControls()
            Dim recCtl As EducationTableControlRow
            ' For each record in Datasource, databind the record control.
            ' Note that some Datasource record may not have record control if it's a new record. And vise versa.
            ' So bind record control by its corresponding record from datasource if not either is nothing.
            Dim i As Integer = 0
            ' Without the repeater in the control tree there are no rows to bind and the rest of
            ' the setup is skipped.
            Dim repeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
            If repeater Is Nothing Then
                Return
            End If
            repeater.DataSource = Me.DataSource
            repeater.DataBind()
            For Each repeaterItem As RepeaterItem In repeater.Items
                recCtl = CType(repeaterItem.FindControl("EducationTableControlRow"), EducationTableControlRow)
                ' The repeater was bound to the same array, so it has one item per record and
                ' index i lines up the item, its record and its saved UI data.
                recCtl.DataSource = Me.DataSource(i)
                If (Me.UIData.Count > i) Then
                    ' PreviousUIData hands the row the screen values it held before the reload,
                    ' which lets unsaved input be shown again.
                    recCtl.PreviousUIData = Me.UIData(i)
                End If
                recCtl.DataBind()
                ' Rows deleted with deferred deletion still take part in binding but stay hidden
                ' until SaveData deletes them.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                i = i + 1
            Next repeaterItem

            ' The sort drop-down is rebuilt after the rows are bound, so the selection stays the
            ' same across every bind.
            Me.SetOrderSort1()
            Me.SetSortByLabel1()
            Me.SetAddButton()
            Me.SetDeleteButton()
            Me.SetActions1Button()
            Me.SetFilters1Button()
            Me.SetFormulaControls()
            Me.SetFilters1Button()
        End Sub

        Public Overridable Sub SetFormulaControls()
        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Copies the caller's variables into the evaluator, points it at the record and this
        ''' control, and evaluates the formula. A Nothing result gives an empty string. When no
        ''' evaluator is passed in, a new one is made.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
            If e Is Nothing Then e = New FormulaEvaluator()
            ' A passed-in evaluator may hold variables from an earlier call, so they are cleared
            ' before the new ones are copied in.
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim kvpe As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                Do While kvpe.MoveNext()
                    e.Variables.Add(kvpe.Current.Key, kvpe.Current.Value)
                Loop
            End If
            e.DataSource = dataSourceForEvaluate
            ' CallingControl lets the formula reach this table control as well as the record in
            ' DataSource.
            e.CallingControl = Me
            Dim o As Object = e.Evaluate(formula)
            If o Is Nothing Then Return ""
            ' The format argument is applied only when the formula does not call Format( itself,
            ' so the value is never formatted twice.
            If Not String.IsNullOrEmpty(format) Then
                'Check to see if this formula has formatting done inline
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(o, format)
                End If
            End If
            Return o.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads below all forward to the full version, filling includeDS with True
        ''' and the evaluator, format and variables with Nothing unless supplied.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function


        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Clears the sort drop-down and falls back to the sort order saved in session, or to a
        ''' fresh OrderBy, then returns to the first page.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            ' The current order is reset before it is replaced, in case another object still holds
            ' a reference to it.
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Me.PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub


        ''' <summary>
        ''' The page number shown is one-based, so PageIndex 0 shows as "1"; an empty page shows
        ''' "0".
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for Pagination_1.
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' _TotalPages is tri-state: negative means not counted yet, so Last and Next stay
            ' enabled; 0 means there is nothing to page; otherwise they are disabled on the final
            ' page (index TotalPages - 1).
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub

        ''' <summary>
        ''' Deletes rows marked in DeletedRecordIds and saves every visible row; hidden rows that
        ''' are not in the list, such as deleted new rows, are neither saved nor deleted.
        ''' </summary>
        Public Overridable Sub SaveData()

            For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
                ' The deleted check comes before the visibility check because deferred-deleted
                ' rows are also hidden.
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' Both flags make PreRender reload from the database, and ResetData stops
            ' AddNewRecords from carrying rows over, since they are now saved.
            Me.DataChanged = True
            Me.ResetData = True

            ' Reset IsNewRecord flag after save data
            For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
                ' After a save every row counts as persisted, so the next Add or delete treats
                ' them as existing records.
                recCtl.IsNewRecord = False
            Next

            ' The pending deletions have been carried out, so the list is cleared and view state
            ' will not replay them.
            Me.DeletedRecordIds = Nothing
        End Sub

        ' Create Where Clause for In-Line filters with datasource
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter

            ' No join conditions are applied, so the filter starts empty.
            Dim joinFilter As New CompoundFilter()

            Return joinFilter
        End Function

        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        ''' <summary>
        ''' Limits the grid to rows whose ApplicationID equals the ID0 of the application shown on
        ''' the page.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' The shared table instance's InnerFilter is cleared first, so a filter left by an
            ' earlier query does not narrow this one.
            JobApplicationSystem.Business.EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause Code for table filter component

            Dim selectedRecordKeyValue As KeyValue = New KeyValue()

            ' The parent application control is searched for from the page root, because it is not
            ' a child of this table.
            Dim fkApplications As ApplicationsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "ApplicationsRecordControl"), ApplicationsRecordControl)

            ' The filter applies only when the parent record exists, has been saved (IsCreated)
            ' and has an ID0; an unsaved application gets RunQuery False and LoadData shows no
            ' saved rows.
            If Not IsNothing(fkApplications) AndAlso Not IsNothing(fkApplications.GetRecord()) AndAlso fkApplications.GetRecord().IsCreated AndAlso Not IsNothing(fkApplications.GetRecord().ID0) Then

                ' Create Where Clause for In-Line filters with datasource
                wc.iAND(JobApplicationSystem.Business.BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, fkApplications.GetRecord().ID0.ToString())
                ' The same key is written into a KeyValue, so the search overload below can
                ' rebuild this filter without the parent control.
                selectedRecordKeyValue.AddElement(BaseEducationTable.ApplicationID.InternalName, fkApplications.GetRecord().ID0.ToString())

            Else
                ' enforce no results
                wc.RunQuery = False
                Return wc
            End If

            ' Stores the parent key as XML in session under a fixed name, which
            ' CreateWhereClause(searchText, ...) reads back.
            HttpContext.Current.Session("EducationTableControlWhereClause") = selectedRecordKeyValue.ToXmlString()

            Return wc
        End Function

        ''' <summary>
        ''' Rebuilds the ApplicationID filter from the key saved in session by the other
        ''' CreateWhereClause, so lookups made outside the full page still stay limited to one
        ''' application.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            JobApplicationSystem.Business.EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause Code for table filter component

            Dim filterControl As String

            filterControl = DirectCast(HttpContext.Current.Session("EducationTableControlWhereClause"), String)

            ' the following code is used to apply any inline filter with search
            If Not filterControl Is Nothing AndAlso KeyValue.IsXmlKey(filterControl) Then
                ' The session string is parsed only if KeyValue.IsXmlKey accepts it, and the
                ' filter is added only when the key has an ApplicationID column.
                Dim _keyWhereClauseLocal As KeyValue = KeyValue.XmlToKey(filterControl)

                If Not IsNothing(_keyWhereClauseLocal) AndAlso _keyWhereClauseLocal.ContainsColumn(BaseEducationTable.ApplicationID) Then

                    ' Create where clause for foreign key from inline filter with search
                    wc.iAND(JobApplicationSystem.Business.BaseEducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, _keyWhereClauseLocal.GetColumnValue(BaseEducationTable.ApplicationID).ToString())
                End If
            End If

            Return wc
        End Function


        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Builds one suggestion from resultItem for a search on prefixText. It finds where the
        ''' match starts and cuts a window of about columnLength characters placed by the display
        ''' mode. It then trims the text to one line and adds it to resultList if it is new. Returns
        ''' True only when something was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean

            If stripHTML Then
                ' With stripHTML both strings become plain text before any index is worked out, so
                ' the positions refer to the visible text.
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Case-insensitive position of the prefix, upper-casing both strings with the current
            ' culture; -1 if absent, 0 if the item starts with it.
            Dim startIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

            Dim newText As String = ""
            Dim isFound As Boolean = False
            Dim isMatched As Boolean = False

            ' Word-start mode needs more work only when the item does not already begin with the
            ' prefix; a match at 0 already starts a word.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startIndex <> 0 Then

                ' The separators are regex pattern text, so they must form a valid pattern.
                ' prefixText is escaped and matched literally.
                Dim wordMatchRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Worked example with separator pattern " ", prefix "an" and item "Big Ann
                ' Street": the pattern " an" matches at 3, so startIndex moves from 4 to 3 and
                ' isFound is set.
                If wordMatchRegex.IsMatch(resultItem) Then

                    startIndex = wordMatchRegex.Match(resultItem).Index

                    isFound = True

                End If

                ' If the match starts on something other than a space, the start moves back over
                ' the non-space run before the separator, so it lands at the start of that chunk
                ' of text.
                If startIndex >= 0 AndAlso Not resultItem(startIndex).ToString() = " " Then

                    wordMatchRegex = New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If wordMatchRegex.IsMatch(resultItem) Then

                        startIndex = wordMatchRegex.Match(resultItem).Index
                        isFound = True

                    End If

                End If

            End If

            ' Text is built only for a start-of-item match, a word match found above, or
            ' anywhere-in-string mode; a prefix found only inside a word in word-start mode
            ' produces nothing.
            If startIndex = 0 Or isFound = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                ' At-beginning mode: the shown text starts at the match (for anywhere mode, at the
                ' start of the word holding it) and runs forward up to columnLength characters.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                    Dim AnywhereInStr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso AnywhereInStr.IsMatch(resultItem) Then

                        startIndex = AnywhereInStr.Match(resultItem).Index
                        isFound = True

                    End If

                    ' If the rest of the item fits, it is taken whole; with startIndex 3 and
                    ' columnLength 20, "Big Ann Street" gives " Ann Street". Longer items are cut
                    ' forward on whole words.
                    If Len(resultItem) - startIndex <= columnLength Then
                        If startIndex = 0 Then
                            newText = resultItem
                        Else
                            newText = resultItem.Substring(startIndex)
                        End If
                    Else
                        newText = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex, startIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                    ' Middle mode centres the match in the window; CType rounds half to even, so
                    ' columnLength 15 gives 8 and 25 gives 12.
                    Dim ihalfLength As Integer = CType(columnLength / 2, Integer)
                    ' Short items are shown whole; a match near the end shows the last
                    ' columnLength characters; a match in the first half-window shows the opening
                    ' characters; any other match is centred on its start.
                    If Len(resultItem) <= columnLength Then
                        newText = resultItem
                    ElseIf startIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - startIndex < ihalfLength Then
                        ' first part of the string
                        newText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                    Else
                        If startIndex <= ihalfLength Then
                            newText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward) ' from 0th position
                        Else
                            newText = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - ihalfLength, startIndex - ihalfLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                        End If
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                    ' End mode ends the window at the first whitespace after the match, so the
                    ' matched word is shown complete at the right edge.
                    Dim AnywhereInstr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    ' The end is moved to the first whitespace after the end of the match, or to the
                    ' end of the item if there is none. The text is then taken up to that point.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' The search for the prefix starts at startIndex, floored at 0 for a -1 index,
                    ' and the end is kept at least one past the start. Example: "Big Ann Street",
                    ' prefix "an", start 3: the prefix is found at 4, so the end is 6, and
                    ' whitespace at 7 gives the cut point 7.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startIndex + 1) Else endOfMatch = startIndex + 1
                    If AnywhereInstr.IsMatch(resultItem, endOfMatch) Then

                        startIndex = AnywhereInstr.Match(resultItem, endOfMatch).Index

                    Else
                        startIndex = resultItem.Length

                    End If

                    If startIndex > Len(resultItem) Then

                        startIndex = Len(resultItem)

                    End If

                    ' A cut point within columnLength keeps the text from the start, giving "Big
                    ' Ann" for the example above; otherwise the window is the columnLength
                    ' characters before the cut, trimmed backwards to whole words.
                    If startIndex <= columnLength Then

                        newText = resultItem.Substring(0, startIndex)

                    Else
                        newText = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - columnLength, startIndex, BaseClasses.Utils.StringUtils.Direction.Backward)

                    End If

                End If

                ' The window must still contain the prefix; its position there anchors the
                ' line-break trimming below.
                Dim newStartIndex As Integer = newText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                If newStartIndex < 0 Then
                    ' Just return empty -- this case should only happen if the search is case sensitive.
                    Return False
                End If

                ' Strip the text before and after a line break.
                Dim lbRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Text after the first line break that follows the match is cut off.
                Dim lbLeft As Integer = -1
                If lbRegex.IsMatch(newText, newStartIndex) Then
                    lbLeft = lbRegex.Match(newText, newStartIndex).Index
                End If
                If lbLeft > -1 Then
                    newText = newText.Substring(0, lbLeft)
                End If
                ' A right-to-left search from the match start finds the last line break before it,
                ' and only the text after that break is kept. The cut above lies after the match,
                ' so newStartIndex is still valid.
                Dim lbRightRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim lbRight As Integer = -1
                If lbRightRegex.IsMatch(newText, newStartIndex) Then
                    lbRight = lbRightRegex.Match(newText, newStartIndex).Index
                End If
                If lbRight > -1 Then
                    newText = newText.Substring(lbRight + lbRightRegex.Match(newText, newStartIndex).Length)
                End If
                ' Empty text and duplicates are not added, and the method then returns False even
                ' though a window was built.
                If Not String.IsNullOrEmpty(newText) AndAlso Not resultList.Contains(newText) Then
                    resultList.Add(newText)
                    isMatched = True
                End If

            End If
            Return isMatched
        End Function

        Protected Overridable Sub GetPageSize()
            If Me.Pagination.PageSize.Text.Trim <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Collects rows the user added but has not saved, plus AddNewRecord fresh blank rows, and
        ''' puts them all in front of DataSource. Their UI data goes in front of UIData in the same
        ''' order.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            Dim newUIDataList As New List(Of Hashtable)

            ' After a save or a forced reset, rows on screen are not carried over, because they
            ' now exist in the database or are being discarded.
            If Not Me.ResetData Then

                Dim repeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
                If repeater Is Nothing Then
                    Return
                End If
                For Each repeaterItem As RepeaterItem In repeater.Items

                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As EducationTableControlRow = DirectCast(repeaterItem.FindControl("EducationTableControlRow"), EducationTableControlRow)

                    ' Only visible new rows count, so a new row the user deleted (hidden without
                    ' an id) disappears on the next reload.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As EducationRecord = New EducationRecord()


                        ' Each field is parsed only when its text box is non-empty, so blank
                        ' inputs leave the new record's columns unset instead of failing to parse
                        ' an empty string.
                        If recControl.AttendedFrom.Text <> "" Then
                            rec.Parse(recControl.AttendedFrom.Text, JobApplicationSystem.Business.BaseEducationTable.AttendedFrom)
                        End If
                        If recControl.AttendedTo.Text <> "" Then
                            rec.Parse(recControl.AttendedTo.Text, JobApplicationSystem.Business.BaseEducationTable.AttendedTo)
                        End If
                        If recControl.CreditHoursCompleted.Text <> "" Then
                            rec.Parse(recControl.CreditHoursCompleted.Text, JobApplicationSystem.Business.BaseEducationTable.CreditHoursCompleted)
                        End If
                        If recControl.Graduate.Text <> "" Then
                            rec.Parse(recControl.Graduate.Text, JobApplicationSystem.Business.BaseEducationTable.Graduate)
                        End If
                        If recControl.Major.Text <> "" Then
                            rec.Parse(recControl.Major.Text, JobApplicationSystem.Business.BaseEducationTable.Major)
                        End If
                        If recControl.Minor.Text <> "" Then
                            rec.Parse(recControl.Minor.Text, JobApplicationSystem.Business.BaseEducationTable.Minor)
                        End If
                        If recControl.SchoolLocation.Text <> "" Then
                            rec.Parse(recControl.SchoolLocation.Text, JobApplicationSystem.Business.BaseEducationTable.SchoolLocation)
                        End If
                        If recControl.SchoolName.Text <> "" Then
                            rec.Parse(recControl.SchoolName.Text, JobApplicationSystem.Business.BaseEducationTable.SchoolName)
                        End If

                        ' The row's screen state is kept next to its record so the inputs can be
                        ' shown again after rebinding.
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            For index As Integer = 1 To Me.AddNewRecord
                ' Blank rows go in at index 0, above the carried-over rows. Example: unsaved rows
                ' A and B plus one Add click gives [blank, A, B], followed by the fetched records.
                newRecordList.Insert(0, New EducationRecord())
                newUIDataList.Insert(0, New Hashtable())

            Next
            ' The request is used up here, so a later reload in the same request does not add
            ' another row.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' DataSource has already been set by LoadData before this runs; the new rows are
                ' put in front of it.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(EducationRecord)), EducationRecord())
            End If

            ' Inserting at the front keeps UIData(i) paired with DataSource(i) for DataBind.
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        ' This property is persisted in the control view state
        Private _DeletedRecordIds As String

        ''' <summary>
        ''' Unsaved rows have no database row to delete, so they are never recorded;
        ''' DeleteSelectedRecords just hides them.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds += ","
            End If

            ' Ids are stored as bracketed, comma-separated text; deleting rows 5 and 9 gives
            ' "[5],[9]".
            Me.DeletedRecordIds += "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' The brackets make the match exact, so "[1]" is not found inside "[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property

        ''' <summary>
        ''' -1 means not counted yet; the TotalRecords getter and LoadData count only while it is
        ''' negative.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        ''' <summary>
        ''' -1 means unknown; BindPaginationControls then keeps Last and Next enabled.
        ''' </summary>
        Protected _TotalPages As Integer = -1

        Protected _DisplayLastPage As Boolean

        ' The following property is persisted in the control view state.
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

#End Region

#Region "Setup sort controls"

        Public Overridable Sub SetSortByLabel1()
        End Sub

        ' Setup the sort control.
        Public Overridable Sub SetOrderSort1()
            ' The selected value comes from the drop-down or, failing that, session, and it is
            ' re-selected after the list is rebuilt.
            PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        End Sub

        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)

            ' The list is rebuilt on every bind; each value is a column name plus " Asc" or "
            ' Desc", the form that OrderSort1_SelectedIndexChanged splits apart.
            Me.OrderSort1.Items.Clear()
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Ascending}"), "AttendedFrom Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended From {Txt:Descending}"), "AttendedFrom Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Ascending}"), "AttendedTo Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Attended To {Txt:Descending}"), "AttendedTo Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Ascending}"), "CreditHoursCompleted Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Credit Hours Completed {Txt:Descending}"), "CreditHoursCompleted Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Ascending}"), "Graduate Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Graduate {Txt:Descending}"), "Graduate Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Ascending}"), "Major Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Major {Txt:Descending}"), "Major Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Ascending}"), "Minor Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Minor {Txt:Descending}"), "Minor Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Ascending}"), "SchoolLocation Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Descending}"), "SchoolLocation Desc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Ascending}"), "SchoolName Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Descending}"), "SchoolName Desc"))

            Try
                ' Any error while selecting is ignored; the check below deals with a value that is
                ' not in the list.
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try

            ' A selected value that is not among the rebuilt items is cleared, so the drop-down
            ' never points at a missing option.
            If (Not Me.OrderSort1.SelectedValue Is Nothing) AndAlso (Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing) Then
                Me.OrderSort1.SelectedValue = Nothing
            End If

        End Sub

#End Region

#Region "Main Render"

        ' This is the main rendering event
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Reloads and rebinds at most once per request, after every event handler has set its
            ' flags, so paging, sorting, add and delete all take effect together.
            Try

                ' Loading and binding run inside one transaction, which the Finally block always
                ' ends, even after an error.
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' A reload happens only if no handler reported an error, and only on a page
                ' refresh or when DataChanged or ResetData was set.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Read before LoadData because AddNewRecords sets AddNewRecord back to 0.
                    Dim newRecordAdded As Boolean = (AddNewRecord > 0)
                    ' Re-load the data -- make sure it happens only on the first rendering

                    Me.LoadData()
                    ' The page has been refreshed and this control is a master in a master/detail set or this control is a detail and has been reset.
                    ' Note:  LoadData must be called on a detail before its master or else if the user clicks "previous" and then "next",
                    ' the record displayed will not be the next record.
                    Me.DataBind()

                    If newRecordAdded Then
                        ' Adjust the focus when a new record has been added.
                        SetFocusToAddedRow()
                    End If

                End If

            Catch ex As Exception
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

#End Region

#Region "State Management"

        ''' <summary>
        ''' Puts the cursor in the first visible, editable control of the first new row, and
        ''' refreshes UpdatePanel1 so the focus takes effect after a partial postback.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()
            Dim rp As Repeater = CType(Me.FindControl("EducationTableControlRepeater"), Repeater)
            If rp IsNot Nothing Then
                If rp.Items.Count = 0 Then Return
                For Each ri As RepeaterItem In rp.Items
                    Dim rc As EducationTableControlRow = CType(ri.FindControl("EducationTableControlRow"), EducationTableControlRow)
                    ' Only the first new row is examined; if it has no focusable control, the
                    ' method stops without trying later rows.
                    If rc.IsNewRecord Then
                        For Each ctrl As Control In rc.Controls
                            If ctrl.Visible AndAlso Page.IsControlEditable(ctrl, False) Then
                                ctrl.Focus()
                                Dim up As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                                If up IsNot Nothing Then
                                    up.Update()
                                End If
                                Return
                            End If
                        Next
                        Return
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Saves sort, paging and pending deletions to session, so Init can restore them when the
        ''' user returns to the page.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.Selectedvalue)
            If Not CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' A lighter save used on every load: only the sort selection and the page's virtual path.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.Selectedvalue)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath

        End Sub


        ''' <summary>
        ''' Called from DataBind, so the saved session values are used once and then removed.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            Me.RemoveFromSession(Me.OrderSort1)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Restores state written by SaveViewState; because this runs after Init, these values
        ''' replace what Init read from session.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Missing or blank sort XML gives a fresh OrderBy, the same fallback used in Init.
            Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Dim paginationControl As Control = Me.FindControl("Pagination")
            Dim pagination_TemplatePath As String = ""
            If Not paginationControl Is Nothing Then
                Dim summary As Control = paginationControl.FindControl("_Summary")
                If Not summary Is Nothing Then
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination") Then
                        pagination_TemplatePath = "Infinite Pagination"
                    End If
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        pagination_TemplatePath = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            ' Infinite pagination keeps its own page position, so PageIndex is not restored; the
            ' mobile variant also restarts at page 0 unless the query string contains
            ' "InfiIframe".
            If Not pagination_TemplatePath.Equals("Infinite Pagination") Then
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso pagination_TemplatePath.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If pageIndexStr IsNot Nothing Then
                    PageIndex = CInt(pageIndexStr)
                End If

            End If


            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                PageSize = CInt(pageSizeStr)
            End If

            ' Pending deferred deletions survive postbacks through view state until SaveData
            ' clears them.
            DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' The values are written to ViewState before the base call serializes it, so they go out
        ''' with this response.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If CurrentSortOrder IsNot Nothing Then
                ViewState("EducationTableControl_OrderBy") = CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = PageIndex
            ViewState("Page_Size") = PageSize
            ViewState("DeletedRecordIds") = DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "User Defined Code"
        Public Overridable Sub SetAddButton()

        End Sub

        Public Overridable Sub SetDeleteButton()

        End Sub


        Public Overridable Sub SetActions1Button()
        End Sub

        Public Overridable Sub SetFilters1Button()
            Dim Filters1Button As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            ' Sets the image shown on the Filters1Button arrow.
            Filters1Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

        End Sub

#End Region

#Region "Event Handler"

        'Event handler for first page image button of Pagination_1 component
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' Handlers only change paging state and set DataChanged; the actual reload happens
                ' in PreRender.
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

        'Event handler for last page image button of Pagination_1 component
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' The last page is found in LoadData from the record count, so only the flag is
                ' set here.
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

        'Event handler for next page image button of Pagination_1 component
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' No upper bound is checked here; if the next page turns out empty, LoadData moves
                ' to the last page.
                Me.PageIndex += 1
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

        ' Will be called when the button inside PageSizeButton is clicked
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try
                Me.DataChanged = True
                ' The size is applied before the page index, and the next LoadData fetches with
                ' both.
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The pager shows one-based page numbers, so the text "3" becomes index 2; text
                ' that does not parse raises the error alert.
                Me.PageIndex = CInt((Integer.Parse(Me.Pagination.CurrentPage.Text) - 1))

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        'Event handler for previous page image button of Pagination_1 component
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try

                ' On the first page nothing changes and DataChanged stays unset, so no reload is
                ' triggered.
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

        'Event handler for Button AddButton control
        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()
                ' Requests one blank row; LoadData keeps the rows on screen and AddNewRecords
                ' inserts it during PreRender.
                Me.AddNewRecord = 1
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        'Event handler for Button DeleteButton control
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction()
                ' A refresh of a delete postback is skipped, so the same rows are not marked for
                ' deletion twice.
                If Not Me.Page.IsPageRefresh Then
                    ' Deletion is deferred: rows are hidden and recorded, and SaveData deletes
                    ' them in the database later.
                    Me.DeleteSelectedRecords(True)
                    Me.SetFormulaControls()
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub


        'Event handler for ThemeActionButtonWithArrow1 component
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

        'Event handler for Button1Button component
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub

#Region "Order detail"

        'Event handler for SelectedIndexChanged event of SortDropDown component
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Get the selected value
            Dim isSortField As String = Me.OrderSort1.SelectedValue.ToUpper()
            ' Example: "SchoolName Desc" upper-cases to "SCHOOLNAME DESC" and splits into
            ' "SCHOOLNAME" and "DESC".
            Dim parts As String() = Split(isSortField, " ")
            If isSortField <> "" Then
                ' The direction word is removed to leave the column name. For the placeholder,
                ' which has no space, the whole value is the last part, so nothing is left.
                isSortField = isSortField.Replace(parts(parts.Length - 1), "").TrimEnd()

                ' The upper-cased display name is matched against each column's Name and replaced
                ' by that column's InternalName, which GetColumnByName then looks up.
                For Each column As BaseClasses.Data.BaseColumn In JobApplicationSystem.Business.BaseEducationTable.GetColumns()
                    If column.Name.ToUpper() = isSortField Then
                        isSortField = column.InternalName.ToString()
                    End If
                Next column
            End If

            ' Looks up whether the chosen column is already part of the current sort.
            Dim sortFieldItem As OrderByItem = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.BaseEducationTable.GetColumnByName(isSortField))

            If sortFieldItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then

                If JobApplicationSystem.Business.BaseEducationTable.GetColumnByName(isSortField) IsNot Nothing Then
                    ' The old sort is cleared only when the chosen value resolves to a real
                    ' column, so the new choice replaces the previous sort instead of adding to
                    ' it.
                    Me.CurrentSortOrder.Reset()
                End If

                ' A geographic sort is swapped for a plain OrderBy before a column sort is added
                ' to it.
                If TypeOf CurrentSortOrder Is GeoOrderBy Then
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If

                If isSortField <> "--PLEASE_SELECT--" AndAlso JobApplicationSystem.Business.BaseEducationTable.GetColumnByName(isSortField) IsNot Nothing Then

                    ' The value was upper-cased, so the checks compare against "ASC" and "DESC";
                    ' "DESC" does not contain "ASC", so each direction is picked unambiguously.
                    If parts(parts.Length - 1).Contains("ASC") Then

                        Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseEducationTable.GetColumnByName(isSortField), OrderByItem.OrderDir.Asc)

                    ElseIf parts(parts.Length - 1).Contains("DESC") Then

                        Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseEducationTable.GetColumnByName(isSortField), OrderByItem.OrderDir.Desc)

                    End If
                End If

            End If


            Me.DataChanged = True
        End Sub
#End Region

#End Region

#Region "Properties"

        Public Property TotalRecords() As Integer
            Get
                ' Counted lazily with the same join and where clause LoadData uses, then cached
                ' until _TotalRecords is set to a negative value again.
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = JobApplicationSystem.Business.BaseEducationTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set(value As Integer)
                ' Setting the total also sets the page count: 25 records at a page size of 10
                ' gives 3 pages. With a page size of 0 the page count is left as it was.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Public Property TotalPages() As Integer
            Get
                ' An unknown page count is worked out from TotalRecords, which may itself trigger
                ' the count query.
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords() / Me.PageSize))
                End If
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

        ''' <summary>
        ''' Current sort order.
        ''' </summary>
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(Value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = Value
            End Set
        End Property

        ''' <summary>
        ''' A typed view over the base _DataSource, so the code above works with EducationRecord
        ''' arrays directly.
        ''' </summary>
        Public Shadows Property DataSource() As EducationRecord()
            Get
                Return CType(Me._DataSource, EducationRecord())
            End Get
            Set(Value As EducationRecord())
                Me._DataSource = Value
            End Set
        End Property
#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Each helper property searches this control's tree recursively on every access, so a
        ''' value used in a loop is worth keeping in a local variable.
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

        Public ReadOnly Property OrderSort1() As DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), DropDownList)
            End Get
        End Property


        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property SortByLabel1() As Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Label)
            End Get
        End Property

        Public ReadOnly Property ToggleAll1() As CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), CheckBox)
            End Get
        End Property


#End Region

#Region "Helper Functions"


        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' Fills URL expressions from the first selected row's record, but only when the URL has
        ''' parameters that belong to this control.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

            If (needToProcess) Then
                Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with "{" placeholders needs a selected row to take values from, so having
                ' none is reported as an error; without placeholders a Nothing record is passed
                ' on.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As EducationRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
            End If
            Return url
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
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
                ' includeSession False is passed on as an extra False argument; otherwise the same
                ' four-argument call as the overload above is made.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt, False)
                End If
            End If
            Return url
        End Function


        ' return the index of the selected record (assuming that the recordset view is not sorted)
        Public Overridable Function GetSelectedRecordIndex() As Integer
            ' The index counts every row control, hidden ones included, in the order
            ' GetRecordControls returns them; -1 means nothing is checked.
            Dim count As Integer = 0
            For Each recControl As EducationTableControlRow In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return count
                End If
                count += 1
            Next
            Return -1
        End Function

        ' return the first selected record (this returns only one record even if multiple records are selected.)
        Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
            ' Only the first checked row is returned, even when several are checked.
            Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                Return Nothing
            End If
            Return CType(recList(0), EducationTableControlRow)
        End Function

        ' return the list of selected records.  This returns a list because multiple records can be selected at a time.
        Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()

            Dim recList As ArrayList = New ArrayList(25)
            For Each recControl As EducationTableControlRow In Me.GetRecordControls()
                ' Rows without a SelectRow1 check box are skipped instead of failing.
                If (Not recControl.SelectRow1 Is Nothing) AndAlso recControl.SelectRow1.Checked Then
                    recList.Add(recControl)
                End If
            Next
            Return CType(recList.ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())
        End Function

        ' method that deletes the selected records
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            ' Throws when no row is checked; the message comes from the page resources.
            Dim recList() As EducationTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' No record is selected, which is an error. 
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            Dim recCtl As EducationTableControlRow
            For Each recCtl In recList
                ' With deferred deletion a saved row's id is recorded and the row hidden; a new
                ' row is only hidden. Its check box is cleared so it is not picked up again.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False
                    recCtl.SelectRow1.Checked = False
                Else

                    ' Immediate deletion removes the row now and makes PreRender reload the
                    ' current page from the database.
                    recCtl.Delete()

                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database.  This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub

        ' Return all the row controls of this table.
        Public Overridable Function GetRecordControls() As EducationTableControlRow()
            ' Finds every control with this ID below the table, searching recursively, so rows
            ' inside repeater items are included; their order follows the control tree.
            Dim recControlsArr As System.Web.UI.Control() = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
            Dim recControls As New List(Of EducationTableControlRow)
            Dim recControl As EducationTableControlRow
            For Each recControl In recControlsArr
                recControls.Add(recControl)
            Next
            Return recControls.ToArray()
        End Function

#End Region

#Region "Page Property"

        ''' <summary>
        ''' Typed access to the hosting page, which supplies the resource, transaction-rollback,
        ''' error-flag and expression helpers used throughout this class.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

End Class

End Namespace
