Option Strict On

#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web.UI.HtmlControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data
Imports BaseClasses
Imports BaseClasses.Utils

#End Region

Namespace Controls.Edit_Role

''' <summary>
''' Lists the users assigned to the role shown by RoleRecordControl. It supports paging, sorting by
''' one column, blank rows for new assignments, and deferred deletion that SaveData applies.
''' </summary>
Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

            ' Setup the filter and sort events.
            If Not Me.Page.IsPostBack Then
                Dim initialVal As String = ""
                If Me.InSession(Me.OrderSort1) Then
                    initialVal = Me.GetFromSession(Me.OrderSort1)
                End If
                ' A leftover "Search for" prompt is not a sort value and is discarded.
                If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    initialVal = ""
                End If
                If initialVal <> "" Then
                    ' A value saved in an earlier request is added as an item so it can be
                    ' selected at all.
                    Me.OrderSort1.Items.Add(New ListItem(initialVal, initialVal))
                    Me.OrderSort1.SelectedValue = initialVal
                End If
            End If

            ' Sort order comes from session when present, otherwise from a new OrderBy.
            If InSession(Me, "Order_By") Then
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If

            ' Page size defaults to 10 and page index to 0. A non-numeric stored value makes CInt
            ' throw.
            PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Runs on every load so Ajax callbacks can read the sort selection and page path from
            ' session.
            Me.SaveControlsToSession_Ajax()

            ' Declining the confirm dialog cancels the postback, so DeleteButton_Click does not
            ' run.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")

            AddHandler Me.Pagination.FirstPage.Click, AddressOf Me.Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Me.Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Me.Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Me.Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Me.Pagination_PreviousPage_Click

            Dim url As String = ""
            url = ""

            AddHandler Me.AddButton.Click, AddressOf Me.AddButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf Me.DeleteButton_Click
            AddHandler Me.Actions1Button.Button.Click, AddressOf Me.Actions1Button_Click
            AddHandler Me.Filters1Button.Button.Click, AddressOf Me.Filters1Button_Click

            ' Setup the filter and sort events.
            AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf Me.OrderSort1_SelectedIndexChanged
        End Sub

        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' Get the Joins 
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' RunQuery is False when no saved parent role exists, so nothing is queried. The
                ' table still gets any requested blank rows, and the zero totals make the
                ' pagination disable Next and Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()

                    ' Save the number of records and pages
                    Me._TotalRecords = 0
                    Me._TotalPages = 0

                    Return
                End If

                Dim sortOrder As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                If Me.DisplayLastPage Then
                    Dim RecordCount As Integer

                    ' A negative total means it has not been counted yet, so a count query runs.
                    ' Otherwise the cached total is reused.
                    If Me._TotalRecords < 0 Then
                        RecordCount = Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                    Else
                        RecordCount = Me._TotalRecords
                    End If

                    ' The last page index comes from the count. 23 records at page size 10 give
                    ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2. With 0 records Pagecount is
                    ' 0 and PageIndex becomes -1, which the bounds check below turns into 0.
                    Dim Pagecount As Integer = CInt(Math.Ceiling(CDbl(RecordCount) / CDbl(PageSize)))
                    Me.PageIndex = Pagecount - 1
                End If

                ' Make sure PageIndex and PageSize are within bounds
                If PageIndex < 0 Then
                    PageIndex = 0
                End If

                If PageSize < 1 Then
                    PageSize = 1
                End If

                ' Retrieve the records and set the table DataSource.
                ' Only PageSize records are fetched starting at PageIndex (zero based).
                If Me.AddNewRecord > 0 Then

                    ' Keep the existing records shown in the table and their UI data,
                    ' so that the new rows are added on top of the current list.
                    Dim recList As New ArrayList()
                    ' Re-querying would discard what the user typed, so the rows already shown are
                    ' rebuilt from their own controls. New rows are skipped here because
                    ' AddNewRecords puts them back from the repeater. UIData is filled in the same
                    ' order as DataSource, since DataBind pairs UIData(i) with DataSource(i).
                    For Each rc As UserRoleTableControlRow In GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            recList.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                Else
                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If

                ' When the page holds no created records and the last page has not been tried yet,
                ' reload once on the last page. The second call cannot recurse again because
                ' DisplayLastPage is then True. For example, if deletions leave 12 records at page
                ' size 10 while PageIndex is 3, the reload lands on PageIndex 1.
                If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If

                ' Add records to the list if needed.
                Me.AddNewRecords()

            Catch ex As Exception
                Dim msg As String = ex.Message
                If Not ex.InnerException Is Nothing Then
                    msg &= " InnerException: " & ex.InnerException.Message
                End If
                ' The rethrown exception has the inner message appended, e.g. "X InnerException:
                ' Y". It keeps the inner exception but not ex itself.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        Public Overridable Function GetRecords(join As BaseFilter, _
        where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As UserRoleRecord()
            ' This read operation makes use of the LoadData parameters and returns
            ' an array of records to be assigned to the DataSource table control property.

            ' It is very unlikely that you will have to override the GetRecords()
            ' in the generated class. In case you do, please base your implementation
            ' on this code in Order to use the data join,
            ' filter, sorting expressions and paging parameters.

            Dim allColumns As ColumnList = New ColumnList()

            If allColumns.Count = 0 Then
                Return UserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                Dim dt As UserRoleTable = New UserRoleTable()
                dt.SelectedColumns.Clear()
                dt.SelectedColumns.AddRange(allColumns)
                orderBy.ExpandForeignKeyColums = False

                Dim recordList As ArrayList = dt.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                Return DirectCast(recordList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            End If

        End Function

        Public Overridable Function GetRecordCount(join As BaseFilter, _
        where As WhereClause) As Integer
            ' This read operation makes use of the LoadData parameters and returns
            ' the count of the records to be assigned to the TotalRecords public variable used for pagination.

            ' It is very unlikely that you will have to override the GetRecordCount()
            ' in the generated class. In case you do, please base your implementation
            ' on this code in Order to use the data join, 
            ' filter and paging parameters.

            Dim allColumns As ColumnList = New ColumnList()

            If allColumns.Count = 0 Then
                Return UserRoleTable.GetRecordCount(join, where)
            Else
                Dim dt As UserRoleTable = New UserRoleTable()
                dt.SelectedColumns.Clear()
                dt.SelectedColumns.AddRange(allColumns)
                Return CInt(dt.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
            End If

        End Function

        Public Overridable Sub SetFormulaControls()
        End Sub

        Public Overrides  Sub DataBind()
            ' The DataBind method binds all the user interface controls to the values in 
            ' the one-one related records as well as call DataBind on any other control
            ' on the page so that Literals and Labels inside
            ' templated controls also get updated. To customize the binding of any user 
            ' interface object to a data value, override this method.
            MyBase.DataBind         
            ' Session copies written by SaveControlsToSession are dropped once the table binds.
            ' From then on the sort, page and deletion state travel in ViewState.
            Me.ClearControlsFromSession()
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            Me.PreFetchForeignKeyValues()

            ' Setup the pagination controls.
            BindPaginationControls()

            Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If

            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' Repeater items follow DataSource order, so index picks the matching record and any
            ' preserved UI data.
            Dim index As Integer = 0
            for each repItem As RepeaterItem in rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserRoleTableControlRow = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows marked for deferred deletion stay in DataSource but stay hidden until
                ' SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1			
            Next

            SetOrderSort1()
            SetSortByLabel1()
            SetAddButton()
            SetDeleteButton()
            SetActions1Button()
            SetFilters1Button()
            SetFormulaControls()

            SetFilters1Button()
        End Sub

        ''' <summary>
        ''' This function takes all the values from the query done in LoadData()
        ''' and a database column and pre loads all the values for all the 
        ''' foreign keys in all the rows. This function is called from DataBind.
        ''' </summary>
        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then Return

            Me.Page.PregetDfkaRecords(UserRoleTable.UserId0, Me.DataSource)
        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            ' Variables are cleared first because a passed-in evaluator may still hold variables
            ' from an earlier call.
            e.Variables.Clear()

            If Not variables Is Nothing Then
                For Each var As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(var.Key, var.Value)
                Next
            End If

            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim ret As Object = e.Evaluate(formula)
            ' A null result renders as an empty string.
            If ret Is Nothing Then
                Return ""
            End If

            ' The format is applied only when the formula does not already call Format(, so a
            ' value is not formatted twice.
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(ret, format)
                End If
            End If

            Return ret.ToString()
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            ' The sort is taken from session when present, and paging returns to the first page.
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            PageIndex = 0
        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for UserRoleTableControl pagination.

            If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' Shown 1-based. A page without created records shows 0.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' Bind the pagination labels.

            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' The field is tested rather than TotalPages because the property getter would run a
            ' count query while the total is still unknown (-1). An unknown total leaves Next and
            ' Last enabled and zero pages disables them. Otherwise both are disabled on the last
            ' index, e.g. PageIndex 2 of 3 pages.
            If (Me._TotalPages < 0) Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            If (Me._TotalPages < 0) Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub


        Public Overridable Sub SaveData()
            ' This SaveData() method loops through all the records and deletes
            ' the records marked for deletion, or calls the corresponding
            ' edit control's SaveData() method for the visible records.

            Dim recCtl As UserRoleTableControlRow
            For Each recCtl In Me.GetRecordControls()
                ' The deletion check comes first because marked rows are also hidden. Hidden rows
                ' that are not marked are neither deleted nor saved.
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()		    
                End If
            Next

            ' Set DataChanged to True to cause the page to refresh with the new data.
            Me.DataChanged = True
            Me.ResetData = True

            ' After saving, every row counts as existing, so a later deletion mark is recorded for
            ' it.
            For Each recControl As UserRoleTableControlRow in Me.GetRecordControls()
                recControl.IsNewRecord = False
            Next

            ' Cleared so ids of rows already deleted are not hidden or deleted again.
            Me.DeletedRecordIds = Nothing				
        End Sub

        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            ' When using Parent-Child controls or related record functionality, this
            ' function is called to retrieve additional join conditions
            Dim join As CompoundFilter = New CompoundFilter()

            Return join
        End Function


        Public Overridable Function CreateOrderBy() As OrderBy
            Return CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As WhereClause
            ' Create a where clause for the UserRoleTableControl table.
            ' This function is called when populating the data-bound table control.
            ' The records are limited to the role shown by the parent record control.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()

            Dim hasPrefilter As Boolean = false
            Dim hasUserFilter As Boolean = false

            Dim selectedRecordKeyValue As KeyValue = New KeyValue()

            ' Get a handle of the RoleRecordControl
            Dim parentRecCtrl As RoleRecordControl = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "RoleRecordControl"), RoleRecordControl)

            ' A missing or unsaved role has no assignments to list, so the query is switched off
            ' instead of filtering on an empty RoleID.
            If Not IsNothing(parentRecCtrl) AndAlso
                Not IsNothing(parentRecCtrl.GetRecord()) AndAlso
                    parentRecCtrl.GetRecord().IsCreated AndAlso _
                        Not IsNothing(parentRecCtrl.GetRecord().RoleID) Then
                ' Get the RoleID value of the parent record for the Role_ID column.
                wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, parentRecCtrl.GetRecord().RoleID.ToString())

                selectedRecordKeyValue.AddElement(UserRoleTable.RoleID.InternalName,parentRecCtrl.GetRecord().RoleID.ToString())
            Else

                wc.RunQuery = False
                Return wc
            End If

            ' The role key is kept in session for the search overload of CreateWhereClause, which
            ' rebuilds the RoleID condition from it.
            HttpContext.Current.Session("UserRoleTableControlWhereClause") = selectedRecordKeyValue.ToXmlString()

            Return wc
        End Function

        Public Overridable Function CreateWhereClause(searchText As String,  _
                 fromSearchControl As String,  _
                 AutoTypeAheadSearch As String, _
                 AutoTypeAheadWordSeparators As String) As WhereClause
            ' Create a where clause for the UserRoleTableControl table.
            ' This function is called when performing a search.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            Dim hasPrefilter As Boolean = false
            Dim hasUserFilter As Boolean = false
            Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

            ' Without that session entry, or when it holds no RoleID, the returned clause has no
            ' role condition.
            Dim selectedValue As String = CType(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)

            If (Not (selectedValue Is Nothing)) AndAlso  KeyValue.IsXmlKey(selectedValue) Then
                Dim selectKey As KeyValue = KeyValue.XmlToKey(selectedValue)

                If Not IsNothing(selectKey) AndAlso selectKey.ContainsColumn( UserRoleTable.RoleID) Then
                    wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, selectKey.GetColumnValue(UserRoleTable.RoleID).ToString())
                End If
            End If

            Return wc
        End Function

        Public Overridable Function FormatSuggestions(prefixText as String, resultItem as String, columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' This method is called from the AutoSuggest DB textbox control to get the elements
        ''' that are to be displayed in UserRoleTableControl table. The resultItem is the full string
        ''' that would be displayed in the suggestion list. The resultItem is reduced to
        ''' columnLength using the AutoTypeAheadDisplayFoundText and the prefixText 
        ''' property of the textbox. The reduced string is added to the resultList 
        ''' which populates the suggestion list.
        ''' </summary>
        Public Overridable Function FormatSuggestions(prefixText as String, resultItem as String, columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
            ' HTML is stripped from both the prefix and the item before matching, so markup does
            ' not shift positions.
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Case-insensitive position of the prefix in the item under the current culture, or -1
            ' when absent.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim newString As String = ""


            Dim newStringFound As Boolean = false
            Dim resultItemAdded As Boolean = False

            ' In word-start mode a match that is not at position 0 is searched for again right
            ' after a word separator, so only matches that begin a word count.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
                Dim wordsRegex As Regex = New Regex((AutoTypeAheadWordSeparators & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
                If wordsRegex.IsMatch(resultItem) Then
                    index = wordsRegex.Match(resultItem).Index
                    newStringFound = True
                End If

                If index >= 0 AndAlso Not resultItem.Chars(index).ToString() = " " Then
                    Dim regexFirstWord As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regexFirstWord.IsMatch(resultItem) Then
                        index = regexFirstWord.Match(resultItem).Index
                        newStringFound = True
                    End If
                End If
            End If

            ' A suggestion comes only from a match at the start, a word-start match, or anywhere
            ' mode. In every other case nothing is added.
            If index = 0 Or newStringFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                'If the Text should be displayed from the beginning of matched string exrtract a string from matched string which is of length columnLength
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim beginRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginRegex.IsMatch(resultItem) Then
                        index = beginRegex.Match(resultItem).Index
                        newStringFound = True
                    End If

                    ' The display starts at the match. A tail that fits is taken whole, and a
                    ' longer one is cut to columnLength on whole words. For example, a
                    ' 50-character item with the match at 10 and columnLength 20 gives the words
                    ' within characters 10 to 30.
                    If (Len(resultItem) - index) <= columnLength Then
                        If index = 0 Then
                            newString = resultItem
                        Else
                            newString = resultItem.Substring(index)
                        End If
                    Else
                        newString = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    'If the Text should be displayed in the middle of matched string exrtract a string from matched string which is of length columnLength such that searchstring is in the middle
                    Dim middle As Integer = CType(columnLength / 2, Integer)
                    ' With columnLength 20, middle is 10. Items up to 20 characters are shown
                    ' whole, and a match near the end shows the last 20 characters. A match within
                    ' the first 10 characters shows the first 20, and otherwise the window starts
                    ' 10 characters before the match.
                    If Len(resultItem) <= columnLength Then
                        newString = resultItem
                    ElseIf index + Len(prefixText) >= Len(resultItem) -1 OrElse (Len(resultItem) -index)  < middle Then
                        newString = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1) - (columnLength), Len(resultItem) - 1, StringUtils.Direction.Backward)
                    Else
                        If index <= middle Then
                            newString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            newString = StringUtils.GetSubstringWithWholeWords(resultItem, index - middle, (index - middle) + columnLength, StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    'If the Text should be displayed at the end of matched string exrtract a string from matched string which is of length columnLength

                    Dim spaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The window ends at the first whitespace after the end of the match, or at the
                    ' item end, and covers at most columnLength characters before that point.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                    If spaceRegex.IsMatch(resultItem, endOfMatch) Then
                        index = spaceRegex.Match(resultItem, endOfMatch).Index
                    Else
                        index = resultItem.Length
                    End If
                    If (index > Len(resultItem)) Then
                        index = Len(resultItem)
                    End If
                    ' extrct a substring of length columnLength
                    If (index <= columnLength) Then
                        newString = resultItem.Substring(0,index)
                    Else
                        newString = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.Backward)
                    End If
                End If

                ' The trimmed text must still contain the prefix, otherwise the item is dropped.
                Dim prefixIndex as Integer = newString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If prefixIndex < 0 Then Return false

                Dim iNewLineMatchBefore As Integer = -1
                ' Cut at the first line break (CRLF or LF) at or after the prefix, keeping the
                ' line that holds it.
                Dim regExBefore As New Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", RegexOptions.IgnoreCase)
                If regExBefore.IsMatch(newString, prefixIndex) Then
                    iNewLineMatchBefore = regExBefore.Match(newString, prefixIndex).Index
                End If

                If iNewLineMatchBefore > -1 Then
                    newString = newString.Substring(0, iNewLineMatchBefore)	' Use only text before new line
                End If

                Dim iNewLineMatchAfter As Integer = -1
                ' RightToLeft searches backwards from the prefix. This finds the nearest line
                ' break before it and drops everything up to and including that break.
                Dim regexAfter As New Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                If regexAfter.IsMatch(newString, prefixIndex) Then
                    iNewLineMatchAfter = regexAfter.Match(newString, prefixIndex).Index
                End If
                If iNewLineMatchAfter > -1 Then
                    newString = newString.Substring(iNewLineMatchAfter + regexAfter.Match(newString, prefixIndex).Length)	' Use only text after the new line
                End If				

                ' If a value already exists then dont add it to the list.
                If Not String.IsNullOrEmpty(newString) AndAlso Not resultList.Contains(newString) Then
                    ' Empty strings are skipped as well as duplicates. The return value reports
                    ' whether this item was added.
                    resultList.Add(newString)
                    resultItemAdded = true
                End If
            End If

            Return resultItemAdded
        End Function

        Protected Overridable Sub GetPageSize()
            ' Retrieve the PageSize value for this control.
            If (Me.Pagination.PageSize.Text.Trim() <> "") Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        Protected Overridable Sub AddNewRecords()
            Dim newRecordList As ArrayList = New ArrayList()

            ' Create a temporary list to store the UI data of the new records
            Dim tmpUIDataList as new List(Of Hashtable)    

            ' Loop though all the record controls and if the record control
            ' does not have a unique record set then create a record
            ' and add to the list.
            If Not ResetData Then
                ' This runs only when ResetData is False, so after SaveData unsaved rows are not
                ' carried into a fresh load. Visible new rows are rebuilt as records. Only the
                ' UserId0 selection is copied, and a row with nothing selected is kept as an empty
                ' record.
                Dim rep As System.Web.UI.WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then
                    Return
                End If

                For Each repItem As RepeaterItem In rep.Items
                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As UserRoleTableControlRow = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

                    If recControl.Visible AndAlso recControl.IsNewRecord() Then
                        Dim rec As UserRoleRecord = New UserRoleRecord()		

                        If MiscUtils.IsValueSelected(recControl.UserId0) Then
                            rec.Parse(recControl.UserId0.SelectedItem.Value, UserRoleTable.UserId0)
                        End If
                        tmpUIDataList.Add(recControl.PreservedUIData())

                        newRecordList.Add(rec)
                    End If

                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            Dim newRecord As UserRoleRecord = Nothing

            ' Each blank record goes in at position 0 with an empty UI hashtable. Blank rows
            ' therefore sit above carried-over unsaved rows, which sit above the fetched records,
            ' and DataSource and UIData stay index-aligned.
            For index = 1 To Me.AddNewRecord
                newRecord = new UserRoleRecord()

                newRecordList.Insert(0, newRecord)
                tmpUIDataList.Insert(0, new Hashtable())
            Next index


            ' Reset so the next LoadData does not add the blank rows a second time.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = new ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            End If

            ' Add all the new UIData values from above
            If tmpUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, tmpUIDataList)
            End If
        End Sub

        Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
            ' New rows have no stored record to delete, so they are never recorded.
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are stored as "[id1],[id2]". The brackets keep InDeletedRecordIds from matching
            ' one id inside another, e.g. 1 inside [12].
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        Private _DeletedRecordIds As String     
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set
                Me._DeletedRecordIds = Value
            End Set
        End Property

        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1

        Public Property TotalRecords() As Integer
            Get
                ' -1 means not yet counted. The first read runs the count query and caches the
                ' result.
                If (Me._TotalRecords < 0) Then
                    Me._TotalRecords = UserRoleTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause)
                End If
                Return Me._TotalRecords        
            End Get

            Set (value As Integer)
                ' Setting the total also fixes the page count when the page size is positive, e.g.
                ' 23 records at size 10 give 3 pages.
                if (Me.PageSize > 0) Then
                    Me.TotalPages = cInt(Math.Ceiling(value / CDbl(Me.PageSize)))
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Public Property TotalPages() As Integer
            Get
                ' Derived lazily from TotalRecords, which may itself run the count query.
                If (Me._TotalPages < 0 ) Then
                    Me.TotalPages = cInt(Math.Ceiling(Me.TotalRecords / CDbl(Me.PageSize)))
                End If
                Return Me._TotalPages
            End Get

            Set
                Me._TotalPages = value
            End Set
        End Property

        Protected _DisplayLastPage As Boolean

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get

            Set
                Me._DisplayLastPage = value
            End Set
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing

        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get

            Set
                Me._CurrentSortOrder = Value
            End Set
        End Property

        Public Shadows Property DataSource() As UserRoleRecord()
            Get
                Return DirectCast(MyBase._DataSource, UserRoleRecord())
            End Get
            Set(ByVal value As UserRoleRecord())
                Me._DataSource = value
            End Set
        End Property

        Public Overridable Sub SetSortByLabel1()

        End Sub

        Public Overridable Sub SetOrderSort1()
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        End Sub

        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Setup the dropdown filters and sort.
            Me.OrderSort1.Items.Clear()
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            ' Adds sort item for the Asc item
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("User {Txt:Ascending}"), "UserID Asc"))
            ' Adds sort item for the Desc item
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("User {Txt:Descending}"), "UserID Desc"))

            ' A saved value that is no longer in the list must not stop the list from being built.
            Try
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch ex As Exception
            End Try

            ' A selection that is not among the rebuilt items is cleared.
            If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing  Then
                Me.OrderSort1.SelectedValue = Nothing
            End If
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender 
            ' If the page containing this control is Me refresh, 
            ' doing any database insert/update/delete will be disabled
            ' to prevent duplicateData.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Reload and rebind only when no error is on the page and a refresh, a data change
                ' or a reset asked for it. The whole reload runs inside one transaction, and any
                ' exception becomes a script alert instead of propagating.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data in the table control if any database
                    ' Updates were made in the page event handlers.
                    Dim added As Boolean = (Me.AddNewRecord > 0)
                    ' AddNewRecord had to be read into added before this call, because LoadData
                    ' resets it to 0 through AddNewRecords.
                    Me.LoadData()
                    Me.DataBind()
                    If added Then
                        SetFocusToAddedRow()
                    End If
                End If
            Catch ex As Exception             
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)    
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overridable Sub SetFocusToAddedRow()
            Dim rep As Repeater = DirectCast(Me.FindControl("UserRoleTableControlRepeater"), Repeater)
            If rep IsNot Nothing AndAlso rep.Items.Count <> 0 Then
                ' New rows sit at the top, so the first new row found is the one just added. Focus
                ' goes to its first visible editable control, and UpdatePanel1, when present, is
                ' updated too.
                For Each item As RepeaterItem In rep.Items
                    Dim recCtl As UserRoleTableControlRow = CType(item.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                    If (recCtl.IsNewRecord()) Then
                        For Each ctrl as Control In recCtl.Controls
                            If ctrl.Visible AndAlso Me.Page.IsControlEditable(ctrl, False) Then
                                ctrl.Focus()
                                Dim updt As UpdatePanel = DirectCast(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                                If updt IsNot Nothing Then
                                    updt.Update()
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

            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", DeletedRecordIds)

        End Sub

        ''' So that in Ajax event callbacks, controls can be referred
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)

            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath

        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            Me.RemoveFromSession(Me.OrderSort1)

            ' Clear table properties from the session.

            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByXml As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

            ' A missing or blank stored sort falls back to a new OrderBy.
            If (orderByXml IsNot Nothing) AndAlso (orderByXml.Trim <> "") Then
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByXml)
            Else 
                CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
            End If
            Dim pageSizeText As String
            Dim colControl As Control = Me.FindControl("Pagination")

            Dim paginationType As String = ""
            If Not colControl Is Nothing Then
                Dim summary As Control = CType(colControl.FindControl("_Summary"), Control)
                If Not summary Is Nothing Then
                    If CType(summary, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationType = "Infinite Pagination"
                    End If

                    If CType(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationType = "Infinite Pagination Mobile"
                    End If

                End If
            End If

            ' In infinite pagination the page index is not restored from ViewState. In mobile
            ' infinite pagination without InfiIframe in the query it is forced to 0.
            If Not paginationType.Equals("Infinite Pagination") Then   
                ' We dont put pageindex to view state if the control is infinite scroll
                ' or if the control is infinite scroll mobile but the page is opened in the browser
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                     ViewState("Page_Index") = 0
                End If
                Dim pageIndexText As String = CType(ViewState("Page_Index"), String)
                If pageIndexText IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndexText)
                End If
            End If
            pageSizeText = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These entries are written before MyBase.SaveViewState so that they are part of the
            ' saved state.
            If CurrentSortOrder IsNot Nothing Then
                ViewState("UserRoleTableControl_OrderBy") = CurrentSortOrder.ToXmlString()
            End If
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetAddButton()

        End Sub

        Public Overridable Sub SetDeleteButton()

        End Sub

        Public Overridable Sub SetActions1Button()

        End Sub

        Public Overridable Sub SetFilters1Button()
            ' Setup the filter and sort events.

            Dim filtersButton As IThemeButtonWithArrow = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            filtersButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        End Sub

        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                ' Set the PageIndex to the first page if the pagination control was used.
                Me.PageIndex = 0
                Me.DataChanged = true 
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                ' This only sets a flag. LoadData turns it into the last index once the total is
                ' known.
                Me.DisplayLastPage = true
                Me.DataChanged = true
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                ' Set the PageIndex to the next page if the pagination control was used.
                Me.PageIndex += 1
                ' The upper bound is not checked here. LoadData falls back to the last page when
                ' the index runs past the end.
                Me.DataChanged = true 
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                Me.DataChanged = True

                Me.PageSize = Me.Pagination.GetCurrentPageSize
                ' CurrentPage text is 1-based, hence the minus 1. A non-numeric value throws and
                ' is reported as an alert.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                ' Set the PageIndex to the previous page if there is one.
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True 
                end if
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                DbUtils.StartTransaction
                ' This only requests one blank row. LoadData in PreRender builds it, and
                ' SetFocusToAddedRow then focuses it.
                Me.AddNewRecord = 1
                Me.DataChanged = true 
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' This event handler is called when a command button on the control is clicked.
            Try
                DbUtils.StartTransaction
                ' Skipped on a page refresh so a resubmitted request does not mark rows again.
                If Not Page.IsPageRefresh Then
                    ' Mark the selected records for deletion
                    Me.DeleteSelectedRecords(True)

                    Me.SetFormulaControls()

                End If

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args as EventArgs)
            ' This event handler is called when a link button on the control is clicked.
            Try

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args as EventArgs)
            ' This event handler is called when a link button on the control is clicked.
            Try

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This method is called when the value is changed in the filter or sort dropdown
            Dim selectedValue As String = Me.OrderSort1.SelectedValue.ToUpper()

            ' Values look like "UserID Asc". After uppercasing and splitting, the last token, ASC
            ' or DESC, is the direction. The rest, USERID, is matched to a column name and
            ' replaced by that column's internal name.
            Dim sortExpression() As String = Split(selectedValue," ")
            If selectedValue <> "" Then
                selectedValue = selectedValue.Replace(sortExpression(sortExpression.length - 1),"").TrimEnd()

                For Each col As BaseColumn In UserRoleTable.GetColumns()
                    If col.Name.ToUpper() = selectedValue Then
                        selectedValue = col.InternalName.ToString()
                    End If
                Next
            End If

            Dim orderbyfield As BaseClasses.Data.OrderByItem = CurrentSortOrder.Find(UserRoleTable.GetColumnByName(selectedValue))

            If (orderbyfield Is Nothing) Or (Not Me.CurrentSortOrder.Items Is Nothing) Then
                If Not UserRoleTable.GetColumnByName(selectedValue) Is Nothing Then 
                	Me.CurrentSortOrder.Reset()
                End If

                ' A geographic sort is replaced by a plain OrderBy before the chosen column is
                ' added.
                If TypeOf(CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy Then
                    Me.CurrentSortOrder = new OrderBy(true,false)
                End If

                If Not selectedValue = "--PLEASE_SELECT--" AndAlso Not UserRoleTable.GetColumnByName(selectedValue) Is Nothing Then
                    If sortExpression(sortExpression.length - 1).Contains("ASC") Then
                    	Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(selectedValue), BaseClasses.Data.OrderByItem.OrderDir.Asc)
                    ElseIf sortExpression(sortExpression.length - 1).Contains("DESC") Then
                    	Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(selectedValue), BaseClasses.Data.OrderByItem.OrderDir.Desc)
                    End if
                End If
            End If

            ' DataChanged makes PreRender reload and rebind with the new sort.
            Me.DataChanged = True
        End Sub

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As string, arg As string, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If needToProcess Then
                Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
                ' A missing selection fails only when the URL has a { placeholder to fill.
                ' Otherwise a null record is passed on.
                if recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As UserRoleRecord =  Nothing
                If Not recCtl Is Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)

            End If
            Return url
        End Function


        Public Overrides Function EvaluateExpressions(url As string, arg As string, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As UserRoleRecord =  Nothing
                If Not recCtl Is Nothing Then
                    rec = recCtl.GetRecord()
                End If
                If includeSession
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
            Return url
        End Function

        Public Overridable Function GetSelectedRecordIndex() As Integer

            Dim counter As Integer = 0
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            ' -1 when no row is checked.
            Return -1

        End Function

        Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
            ' Returns the first checked row in control order, or Nothing when none is checked.
            Dim selectedList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()		
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
        End Function


        Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()

            Dim recList As ArrayList = New ArrayList(25)

            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                If Not recControl.SelectRow1 Is Nothing AndAlso recControl.SelectRow1.Checked Then
                    recList.Add(recControl)
                End If
            Next
            Return DirectCast(recList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())

        End Function

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

            Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            ' With nothing selected this throws a localized error, which the button handler
            ' reports as an alert.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            Dim recCtl As UserRoleTableControlRow
            For Each recCtl In recList

                ' Deferred deletion records existing rows and hides them until SaveData.
                ' Unchecking keeps a hidden row out of later selections. Immediate deletion
                ' removes the row now and makes the table reload from the database.
                If (deferDeletion) Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)

                    End If
                    recCtl.Visible = False

                    recCtl.SelectRow1.Checked = False

                Else

                    recCtl.Delete()

                    ' Set DataChanged to True to cause the page to refresh with the new data.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        End Sub

        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
            Dim recList As New List(Of UserRoleTableControlRow)()
            ' Rows are found by control ID anywhere below this control, in control-tree order.
            Dim rowList As Control() = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")

            Dim rc As UserRoleTableControlRow
            For Each ctrl As Control In rowList
                rc = DirectCast(ctrl, UserRoleTableControlRow)
                recList.Add(rc)
            Next
            Return recList.ToArray()
        End Function


        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' DirectCast throws InvalidCastException if the hosting page is not a
                ' BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

        #Region "Helper Properties"

        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return DirectCast(MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        #End Region

End Class

End Namespace
