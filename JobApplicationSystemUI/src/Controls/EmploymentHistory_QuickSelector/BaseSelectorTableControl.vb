#Region "Imports statements"

Option Strict On

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data

Imports JobApplicationSystem.Business

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Controls.EmploymentHistory_QuickSelector

Public Class BaseSelectorTableControl
        Inherits BaseApplicationTableControl

    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)


    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        Dim searchSavedData As String
        If Not Page.IsPostBack Then
            searchSavedData = ""
            If InSession(Me.Search) Then
                searchSavedData = GetFromSession(Me.Search)
            End If
            ' A saved value equal to the hint text is treated as no search, so the placeholder is
            ' not restored as real input.
            If BaseClasses.Utils.StringUtils.InvariantEquals(searchSavedData, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(searchSavedData, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then
                searchSavedData = ""
            End If

            If searchSavedData <> "" Then
                Me.Search.Text = searchSavedData
            End If
        End If


        ' If this is the first time the page is being loaded, assign the
        ' CurrentSortOrder from the xml value in session.
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)

            If Me.CurrentSortOrder.Items.Length = 0 Then
                ' With no saved order, this sorts ascending by the Formula or DFKA columns,
                ' falling back to IndexField.
                Dim dColumns As ColumnList = GetColumnListFromURLParameters(False, True)
                If dColumns.Count = 0 Then
                    dColumns = GetColumnListFromURLParameters(True, False)
                End If
                For Each col As BaseColumn In dColumns
                    ' Very_Large_String and Password columns are never used as sort keys.
                    If col.ColumnType.ToString() <> "Very_Large_String" AndAlso col.ColumnType.ToString() <> "Password" Then
                        Me.CurrentSortOrder.Add(col, OrderByItem.OrderDir.Asc)
                    End If
                Next
            End If

        End If

        ' The defaults are 10 rows and the first page. CInt throws if a non-numeric value was
        ' saved.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

    End Sub


    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'SaveControlsToSession methods in quick selectors save to session state on Init.
        'But we want to keep search values from the latest page
        'If we don't do this saving, whatever was leftover from previous pages is the value used in LoadData's CreateWhereClause()
        'Because LoadData is run before SaveControlsToSession on Load event. 
        SaveControlsToSession_Ajax()

        ' Handlers are attached on every load. Dynamically wired events need them again on each
        ' request.
        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        Dim searchText As String = ""

        searchText = ""
        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        AddHandler AddButton.Button.Click, AddressOf AddButton_Click
        AddHandler ClearButton.Button.Click, AddressOf ClearButton_Click
        AddHandler CommitButton.Button.Click, AddressOf CommitButton_Click

        ' The hint text and the box's client id are passed on every load, so the script restores
        ' the placeholder after each request.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") + """, """ + Me.Search.ClientID + """);", True)

    End Sub

    Public Overridable Sub LoadData()

        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
            ' The CompoundFilter that is passed in may contain join conditions that 
            ' will be used to select the data.
            Dim jf As CompoundFilter = CreateCompoundJoinFilter()

            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()

            ' A where clause marked not to run gives an empty page without a query. Both totals
            ' are set to 0 so Next and Last are disabled.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                ' Add records to the list if needed.
                Me.DataSource = DirectCast(alist.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                AddNewRecords()
                Me._TotalRecords = 0
                Me._TotalPages = 0

                Return
            End If

            Dim ob As OrderBy = CreateOrderBy()

            GetPageSize()
            If Me.DisplayLastPage Then
                ' This reuses the cached count when _TotalRecords is already known (not -1), and
                ' only queries otherwise. For example, 23 records at page size 10 gives
                ' Ceiling(2.3) = 3 pages, so PageIndex becomes 2. Zero records gives PageIndex -1,
                ' which the next check raises to 0.
                Dim recordCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                Dim pageCount As Integer = CInt(Math.Ceiling(recordCount / Me.PageSize))
                Me.PageIndex = pageCount - 1
            End If
            ' Both values are clamped before paging is requested: PageIndex to at least 0 and
            ' PageSize to at least 1.
            If Me.PageIndex < 0 Then
                Me.PageIndex = 0
            End If
            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If

            ' When blank rows are being added, existing rows are rebuilt from their own controls
            ' rather than read again from the database. This keeps unsaved edits and their UI
            ' data. New rows are skipped here because AddNewRecords puts them back at the front.
            If Me.AddNewRecord > 0 Then
                Dim recList As New ArrayList()
                For Each rc As SelectorTableControlRow In Me.GetRecordControls()
                    If Not rc.IsNewRecord Then
                        rc.DataSource = rc.GetRecord()
                        rc.GetUIData()
                        recList.Add(rc.DataSource)
                        ' UIData entries are added in the same order as recList, so DataBind can
                        ' pair UIData(index) with DataSource(index).
                        UIData.Add(rc.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
            Else
                ' Get the records from the database
                Me.DataSource = Me.GetRecords(jf, wc, ob, Me.PageIndex, Me.PageSize)
            End If

            ' If the DataSource has no data and the last page was not requested yet,
            ' display the last page and reload data.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                Me.DisplayLastPage = True
                LoadData()
                Return
            End If
            AddNewRecords()
        Catch ex As Exception
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg += " InnerException: " + ex.InnerException.Message
            End If
            ' The rethrown exception combines the inner message with the outer one. Its inner
            ' exception is ex.InnerException, not ex.
            Throw New Exception(msg, ex.InnerException)
        End Try

    End Sub

    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy _
                                    , ByVal pageIndex As Int32, ByVal pageSize As Int32) As EmploymentHistoryRecord()
        Dim list As ColumnList = New ColumnList
        list = GetColumnListFromURLParameters(True, True)
        ' With no URL-specified columns, or a list that includes the primary key, full records are
        ' read. Otherwise only the listed columns are selected, and foreign keys are not expanded
        ' for sorting.
        If list.Count = 0 OrElse list.HasPrimaryKey() Then
            Return BaseEmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        Else
            Dim tbl As EmploymentHistoryTable = New EmploymentHistoryTable
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(list)
            orderBy.ExpandForeignKeyColums = False
            Dim itemList As System.Collections.ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return DirectCast(itemList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
        End If
    End Function ' GetRecords
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Dim list As ColumnList = New ColumnList
        list = GetColumnListFromURLParameters(True, True)
        ' This must take the same branch as GetRecords so the count matches the rows actually
        ' listed.
        If list.Count = 0 OrElse list.HasPrimaryKey() Then
            Return BaseEmploymentHistoryTable.GetRecordCount(join, where)
        Else
            Dim tbl As EmploymentHistoryTable = New EmploymentHistoryTable
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(list)
            Return CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End If
    End Function
    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As ColumnList

        Dim indexfield As String = ""
        Dim formula As String = ""
        Dim DFKAField As String = ""
        Dim list As New ColumnList()
        ' Parameters are decrypted only when present in the raw request. A name that matches no
        ' column gives Nothing and is skipped.
        If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
            indexfield = Me.Page.GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
            formula = Me.Page.GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
            DFKAField = Me.Page.GetDecryptedURLParameter("DFKA")
        End If

        ' IndexField, when asked for, comes first. A Formula's columns take precedence over DFKA,
        ' and duplicates are skipped. For example, (True, True) with IndexField X and a formula
        ' using X and Y gives [X, Y].
        If includeIndexFieldParameter AndAlso indexfield <> "" Then
            Dim col As BaseColumn = EmploymentHistoryTable.GetColumnByName(indexfield)
            If col IsNot Nothing AndAlso Not list.Contains(col) Then
                list.Add(col)
            End If
        End If

        If includeFormulaAndDFKAParameter Then
            If formula <> "" Then
                For Each col As BaseColumn In MiscUtils.GetFormulaFieldList(formula, EmploymentHistoryTable.Instance.TableDefinition)
                    If col IsNot Nothing AndAlso Not list.Contains(col) Then
                        list.Add(col)
                    End If
                Next
            Else
                If DFKAField <> "" Then
                    Dim col As BaseColumn = EmploymentHistoryTable.GetColumnByName(DFKAField)
                    If col IsNot Nothing AndAlso Not list.Contains(col) Then
                        list.Add(col)
                    End If
                End If
            End If
        End If
        Return list
    End Function
    Public Overrides Sub DataBind()

        ' The DataBind method binds data to controls with no effect on the underlying 
        ' data source. Place your code here and specify the order in which 
        ' the DataBind method of standard and custom controls is called. 
        MyBase.DataBind()

        'Remove the web control values from session since they will 
        'not match with the re-created controls when search/filtering 
        'occurs
        Me.ClearControlsFromSession()

        ' With no DataSource, rows and pagination are not bound. Session values were already
        ' cleared above.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Setting the DataSource table control property and 
        ' calling the DataBind method does not bind data to 
        ' pagination controls. Data binding for pagination controls 
        ' must be explicitly performed
        Me.BindPaginationControls()


        Dim rep As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), WebControls.Repeater)
        If rep Is Nothing Then
            Return
        End If
        rep.DataSource = Me.DataSource
        rep.DataBind()

        Dim index As Integer = 0
        Dim repItem As WebControls.RepeaterItem
        For Each repItem In rep.Items

            Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
            ' Rows are indexed in step with DataSource, and UIData is matched by the same index
            ' when present.
            recControl.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
            recControl.DataBind()
            ' Rows waiting in DeletedRecordIds stay hidden until SaveData deletes them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)

            index += 1
        Next

        Me.SetSearch()
        Me.SetSearchButton()
        Me.SetAddButton()
        Me.SetClearButton()
        Me.SetCommitButton()

        Me.SetFormulaControls()

        ' Commit shows only in FieldFilterMultiSelection mode, and Add only in
        ' FieldValueSingleSelection mode.
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
            Me.CommitButton.Visible = False
        End If
        If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
            Me.AddButton.Visible = False
        End If
        RegisterJSClearSelection()
        RegisterJSCommitSelection()
    End Sub

    Public Overridable Sub SetFormulaControls()
        ' Evaluation of the formula may depend on "Page", so it has to be done in PreRender

    End Sub


    Public Overridable Sub RegisterPostback()
        ' preserve state for dynamic buttons etc. Not required for DB DataGrid edit events
    End Sub


    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        ' Variables are cleared first so a reused evaluator does not carry values from an earlier
        ' call.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            Dim iter As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While (iter.MoveNext())
                e.Variables.Add(iter.Current.Key, iter.Current.Value)
            End While
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me


        Dim result As Object = e.Evaluate(formula)

        ' A Nothing result becomes an empty string.
        If result Is Nothing Then
            Return ""
        End If
        If (Not String.IsNullOrEmpty(format)) Then
            ' If the formula calls Format( itself, format is not applied again.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
        Return result.ToString()

    End Function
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

    Public Overridable Sub ResetControl()

        Me.CurrentSortOrder.Reset()

        ' This restores the session sort order if there is one, and always returns to the first
        ' page.
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If


        '' Reset the PageIndex to the first page.
        Me.PageIndex = 0

    End Sub

    Public Overridable Sub ResetPageControl()
        'resets page index whenever paging options are updated for proper display.

        Me.PageIndex = 0

    End Sub

    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for SelectorTableControlPagination
        If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            Me.Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If

        ' Set the page size 
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        ' Enable/Disable the Pagination buttons
        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        ' -1 means the total is unknown, so Last and Next stay enabled. 0 means no pages.
        ' Otherwise they are enabled unless on the last page. For example, with TotalPages 3,
        ' PageIndex 2 disables both.
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            Me.Pagination.LastPage.Enabled = (Me.PageIndex <> Me.TotalPages - 1)
        End If

        ' By checking TotalPages / TotalRecords you ensure that if there are zero
        ' records then no NextPage button is shown. In the original(?) implementation
        ' of the pagination control from a user interface perspective the
        ' blank next button suggested that there may be a next page, but there 
        ' isn't. The following change thus promotes consistency in the display
        ' and is cleaner.
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = (Me.PageIndex <> Me.TotalPages - 1)
        End If

        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    Public Overridable Sub SaveData()

        For Each recCtl As SelectorTableControlRow In Me.GetRecordControls()
            ' Rows listed for deletion are deleted. Hidden rows not in the list are not saved.
            If Me.InDeletedRecordIds(recCtl) Then
                recCtl.Delete()
            Else
                If recCtl.Visible Then
                    recCtl.SaveData()
                End If
            End If
        Next
        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database. This happens in PreRender event
        ' based on the current sort, search and filter criteria.
        Me.DataChanged = True
        ' The flags below force PreRender to reload, stop AddNewRecords from keeping blank rows,
        ' and end deferred deletions.
        Me.ResetData = True
        For Each recCtl As SelectorTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next
        Me.DeletedRecordIds = Nothing

    End Sub

    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
        ' Create a Join Filter for the database read. This may include 
        ' Filters on joined tables.

        Dim joinFilter As CompoundFilter = New CompoundFilter()

        Return joinFilter

    End Function

    Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
        ' Create a OrderBy clause here. You may specify a default order.
        ' The initial order by is set in the Control_Init method. 
        ' If this method is being called after postback, then the OrderBy is created 
        ' based on the control's sort state (current sort column & sort order). 
        ' Setting CurrentSortOrder here ensures that all pages (like print) will use 
        ' the current control sort order when creating the OrderBy clause.

        Return Me.CurrentSortOrder

    End Function

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        ' Create a where clause here to filter the data to be displayed.
        ' The returned WhereClause will be used when populating the table control.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        ' Create a where clause for the filter on the records displayed by this table.

        ' The reason that TotalRecords is used on the Pagination controls is that it
        ' is a more efficient way to get the number of records from the database than
        ' retrieving the entire tabel and then asking the array how many records are
        ' there.  When you retrieve the whole table it is a "heavy" operation in two
        ' ways: 1) On the database server a larger return set is created and 2) on
        ' the Internet connection between the  web server and the database server a larger
        ' return will occur than in the TotalRecords case. When you ask for only the
        ' total number of records this is "lighter" because we are passing only a
        ' single integer between the web server and the database server and we are creating
        ' only a single record on the database server.  Therefore if you add something
        ' like join or where clauses here, make sure that they are reflected in
        ' TotalRecords as described above and in similar methods in:
        ' DetailsTableControls.vb, 
        ' EntryFormTableControls.vb,
        ' LookupTableControls.vb,
        ' ExtForeignKeyTableControls.vb,
        ' ImagePickerTableControls.vb, and
        ' QuickSelectorTableControls.vb.

        Dim wc As WhereClause = New WhereClause()
        Dim isHandled As Boolean = False

        ' The Where clause will be added to only if the control's
        ' search conditions have been met by the user. 
        ' The decision to add is based on whether the appropriate 
        ' value has been selected or entered in the corresponding
        ' search control. Add logic for your custom components in the
        ' script block

        ' Example 1: Code for handling text box entry. Here the condition 
        ' is computed using value entered in the control 
        ' (txtName being used for a column name 'Name'):
        ' If MiscUtils.IsValueSelected(txtName) Then


        If MiscUtils.IsValueSelected(Me.Search) Then

            ' Here "...", needs to be tripped off before adding to WHERE clause
            ' eg. if the user entered a search text - "Try...", then "Try" needs to 
            ' be extracted and assigned to the Search control 

            If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
                Me.Search.Text = ""
            ElseIf Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
                Me.Search.Text = ""
            Else
                ' A leading "..." is removed before the trailing check, so "...abc" searches for
                ' "abc".
                If Me.Search.Text.StartsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
                End If
                ' Special Processing for "..", this needs to be tripped off only 
                ' if it has any preceding text other than space.
                If Me.Search.Text.EndsWith("...") Then
                    Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)

                    'travel back from the end of the string until first blank space 
                    Dim i As Integer = Me.Search.Text.Length - 1
                    ' This walks back from the end to the last whitespace and keeps only the text
                    ' before it, dropping the partial last word. For example, "Sales man..."
                    ' becomes "Sales man" and then "Sales". With no whitespace, i stops at 0 and
                    ' the text is kept.
                    While i > 0 AndAlso Not Char.IsWhiteSpace(Me.Search.Text(i))
                        i = i - 1
                    End While
                    If i > 0 Then
                        Me.Search.Text = Me.Search.Text.Substring(0, i)
                    End If
                End If
            End If


            Dim sVal As String = MiscUtils.GetSelectedValue(Me.Search, GetFromSession(Me.Search))


            If MiscUtils.IsValueSelected(Me.Search) Then
                ' Add the Where clause here to filter the records of the query based on SearchTextBox.
                Dim orWhere As WhereClause = New WhereClause()
                Dim searchCols As ColumnList = GetColumnListFromURLParameters(False, True)
                If searchCols.Count = 0 Then
                    searchCols = GetColumnListFromURLParameters(True, False)
                End If
                For Each col As BaseColumn In searchCols
                    ' Each search column is LIKE-matched, and the columns are ORed together. The
                    ' whole group is then ANDed with any other conditions.
                    orWhere.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.Search, GetFromSession(Me.Search)), True, False)
                Next
                wc.iAND(orWhere)
            End If
        End If

        ' Here we extract the FieldValueSingleSelection Field from URL 
        ' parameters of the page and add the appropriate WHERE clause. 
        ' The field to be appended is specified in the redirect URL from which 
        ' we have come to this page.

        ' Here we modify the WHERE Clause to include the 
        ' appropriate values selected for it. We use the IndexField 
        ' sent in the URL in the prior page and add the 
        ' corresponding value to the WHERE clause.

        If Not String.IsNullOrEmpty(Page.Request("dependOnField")) AndAlso Page.Request("dependOnVal") IsNot Nothing Then
            Dim bCol As BaseColumn

            bCol = EmploymentHistoryTable.GetColumnByName(Page.GetDecryptedURLParameter("dependOnField"))


            If bCol IsNot Nothing Then

                Dim newWhere As BaseClasses.Data.WhereClause
                newWhere = New WhereClause(bCol, BaseFilter.ComparisonOperator.EqualsTo, Page.GetDecryptedURLParameter("dependOnVal"))

                wc.iAND(newWhere)


            End If
        End If


        Return wc

    End Function

    Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause

        ' Create a where clause here to filter the data to be displayed.
        ' The returned WhereClause will be used when populating the table control.

        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        ' Create a where clause for the filter on the records displayed by this table.
        '
        ' The reason that TotalRecords is used on the Pagination controls is that it
        ' is a more efficient way to get the number of records from the database than
        ' retrieving the entire tabel and then asking the array how many records are
        ' there.  When you retrieve the whole table it is a "heavy" operation in two
        ' ways: 1) On the database server a larger return set is created and 2) on
        ' the Internet connection between the  web server and the database server a larger
        ' return will occur than in the TotalRecords case. When you ask for only the
        ' total number of records this is "lighter" because we are passing only a
        ' single integer between the web server and the database server and we are creating
        ' only a single record on the database server.  Therefore if you add something
        ' like join or where clauses here, make sure that they are reflected in
        ' TotalRecords as described above and in similar methods in:
        ' DetailsTableControls.vb, 
        ' EntryFormTableControls.vb,
        ' LookupTableControls.vb,
        ' ExtForeignKeyTableControls.vb,
        ' ImagePickerTableControls.vb, and
        ' QuickSelectorTableControls.vb.

        Dim wc As WhereClause = New WhereClause()
        Dim phrase As String
        Dim isHandled As Boolean = False

        ' The Where clause will be added to only if the control's
        ' search conditions have been met by the user. 
        ' The decision to add is based on whether the appropriate 
        ' value has been selected or entered in the corresponding
        ' search control. Add logic for your custom components in the
        ' script block

        ' Skeleton Code for handling text box entry. Here the condition 
        ' is computed using value entered in the control 
        ' (txtName being used for a column name 'Name'):
        ' If MiscUtils.IsValueSelected(txtName) Then
        Dim strAppRelVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        ' Only text coming from the Search control is used. An empty phrase after trimming adds no
        ' condition.
        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search" Then

            phrase = searchText
            ' remove the "..." at the beginning
            If searchText.StartsWith("...") Then
                phrase = searchText.Substring(3, searchText.Length - 3)
            End If
            ' Special Processing for "..", this needs to be tripped off only 
            ' if it has any preceding text other than space.
            If phrase.EndsWith("...") Then
                phrase = phrase.Substring(0, phrase.Length - 3)

                'travel back from the end of the string until first blank space 
                Dim i As Integer = phrase.Length - 1
                While i > 0 AndAlso Not Char.IsWhiteSpace(phrase(i))
                    i = i - 1
                End While
                If i > 0 Then
                    phrase = phrase.Substring(0, i)
                End If
            End If

            ' remove begining and trailing spaces
            phrase = phrase.Trim

            If MiscUtils.IsValueSelected(phrase) Then

                Dim orWhere As WhereClause = New WhereClause()

                ' Word-start mode matches a column that begins with the phrase, or the
                ' word-separator pattern followed by the phrase. With "[^a-zA-Z0-9]" from
                ' GetAutoCompletionList_Search, the phrase must start the value or follow a
                ' non-alphanumeric character.
                If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
                    Dim searchCols As ColumnList = GetColumnListFromURLParameters(False, True)
                    If searchCols.Count = 0 Then
                        searchCols = GetColumnListFromURLParameters(True, False)
                    End If
                    For Each col As BaseColumn In searchCols
                        orWhere.iOR(col, BaseFilter.ComparisonOperator.Starts_With, phrase, True, False)
                        ' code added to proper filter when searching for a word at beginning of any sentence)
                        orWhere.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators + phrase, True, False)
                    Next
                Else
                    Dim searchCols As ColumnList = GetColumnListFromURLParameters(False, True)
                    If searchCols.Count = 0 Then
                        searchCols = GetColumnListFromURLParameters(True, False)
                    End If
                    For Each col As BaseColumn In searchCols
                        orWhere.iOR(col, BaseFilter.ComparisonOperator.Contains, phrase, True, False)
                    Next
                End If
                wc.iAND(orWhere)

            End If
        End If

        Return wc

    End Function


    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim toReturn As String()


        Dim aList As New ArrayList
        Dim resultList As New ArrayList
        Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()


        ' A count of 0 falls back to 10 suggestions.
        If count = 0 Then
            count = 10
        End If
        'here count is used as currentListCount and later Total Count; 

        Dim whereClause As WhereClause = CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

        ' Only the first count records, from page 0, are read.
        Dim recList() As EmploymentHistoryRecord = BaseEmploymentHistoryTable.GetRecords(joinFilter, whereClause, Nothing, 0, count, count)

        Dim rec As EmploymentHistoryRecord = Nothing
        Dim itemText As String = ""

        For Each rec In recList
            If aList.Count >= count Then
                Exit For
            End If
        Next rec
        aList.Sort()
        toReturn = New String(aList.Count - 1) {}
        System.Array.Copy(aList.ToArray(), toReturn, aList.Count)
        Return toReturn
    End Function


    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)

    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' Formats suggestions for returning to the client.
        ' Returns True if a suggestion was added to resultList.
        '
        ' prefixText: What the user typed in so far.
        ' resultItem: text to be searched (everything will be searched, including HTML tags & their attributes)!
        ' columnLength: length of the suggested term returned to the user
        ' AutoTypeAheadDisplayFoundText: How should the found phrase be displayed? 
        ' autoTypeAheadSearch: if AnyWhereInString then display found content, else display from the search text
        ' if just word begining then display those that start with search text in every sentence 
        ' else display all words that begin with the search text typed

        If stripHTML Then
            ' Both strings are stripped together so positions are measured in the same plain text.
            prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Both sides are upper-cased with the current culture. The result is -1 when the prefix
        ' does not occur.
        Dim placeFound As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim didAdd As Boolean
        Dim formattedResult As String = ""
        Dim displayFromBeginningOfSentence As Boolean = False
        Dim regEx As System.Text.RegularExpressions.Regex
        Dim regEx2 As System.Text.RegularExpressions.Regex


        didAdd = False
        ' In word-start mode, a match that is not at position 0 is searched again as separator +
        ' prefix. prefixText is escaped, so regex characters in it are matched literally.
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And placeFound <> 0 Then
            regEx = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If regEx.IsMatch(resultItem) Then
                placeFound = regEx.Match(resultItem).Index
                displayFromBeginningOfSentence = True
            End If
            If placeFound >= 0 AndAlso resultItem(placeFound).ToString <> " " Then
                regEx2 = New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regEx2.IsMatch(resultItem) Then
                    placeFound = regEx2.Match(resultItem).Index
                    displayFromBeginningOfSentence = True
                End If
            End If
        End If

        ' The item is formatted only if the match is at the start, follows a separator, or the
        ' mode is anywhereinstring.
        If (placeFound = 0) Or displayFromBeginningOfSentence Or
                BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            '
            ' Now try to create the formatted text. Words preceed and postcede
            ' so the match should appear in the middle, unless the match is found
            ' at the beginning or at the end.
            '
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim regEx3 As System.Text.RegularExpressions.Regex
                regEx3 = New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regEx3.IsMatch(resultItem) Then
                    placeFound = regEx3.Match(resultItem).Index
                    displayFromBeginningOfSentence = True
                End If


                ' For example, with columnLength 20, a 50-character item and placeFound 10 leave
                ' 40 characters, so words from 10 up to 30 are kept. A 25-character item would
                ' show everything from position 10.
                If Microsoft.VisualBasic.Len(resultItem) - placeFound <= columnLength Then
                    If placeFound = 0 Then
                        formattedResult = resultItem
                    Else
                        formattedResult = resultItem.Substring(placeFound)
                    End If
                Else
                    formattedResult = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, placeFound, placeFound + columnLength, Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                Dim halfColumnLength As Integer
                ' CInt rounds half to even: a columnLength of 30 gives 15, and 15 gives 8, since
                ' 7.5 rounds to 8.
                halfColumnLength = CInt(columnLength / 2)
                ' This picks the window. A short string is shown whole. A match near the end shows
                ' the last columnLength characters. A match within the first half shows the start.
                ' Otherwise the window starts half a column before the match. For example,
                ' columnLength 30 and placeFound 40 use characters 25 to 55, trimmed to whole
                ' words.
                If Microsoft.VisualBasic.Len(resultItem) <= columnLength Then
                    formattedResult = resultItem
                ElseIf placeFound + Microsoft.VisualBasic.Len(prefixText) >= Microsoft.VisualBasic.Len(resultItem) - 1 OrElse Microsoft.VisualBasic.Len(resultItem) - placeFound < halfColumnLength Then
                    formattedResult = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Microsoft.VisualBasic.Len(resultItem) - 1 - columnLength, Microsoft.VisualBasic.Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                ElseIf placeFound <= halfColumnLength Then
                    formattedResult = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                Else
                    formattedResult = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, placeFound - halfColumnLength, placeFound - halfColumnLength + columnLength, Utils.StringUtils.Direction.Both)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim regEx3 As System.Text.RegularExpressions.Regex
                ' In end mode the suggestion runs to the first whitespace after the end of the match,
                ' or to the end of the item. It then keeps at most columnLength characters ending
                ' there.
                regEx3 = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(placeFound, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), placeFound + 1) Else endOfMatch = placeFound + 1
                If regEx3.IsMatch(resultItem, endOfMatch) Then
                    placeFound = regEx3.Match(resultItem, endOfMatch).Index
                Else
                    placeFound = resultItem.Length
                End If

                If placeFound > Microsoft.VisualBasic.Len(resultItem) Then
                    placeFound = Microsoft.VisualBasic.Len(resultItem)
                End If
                If placeFound <= columnLength Then
                    formattedResult = resultItem.Substring(0, placeFound)
                Else
                    formattedResult = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, placeFound - columnLength, placeFound, Utils.StringUtils.Direction.Backward)
                End If
            End If

            'check if searchText is in formattedResult string
            Dim placeFoundInFormattedResult As Integer = formattedResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' Trimming to whole words can cut off the typed text. Such a result is not offered,
            ' and False is returned.
            If placeFoundInFormattedResult < 0 Then
                Return False
            End If
            'if searchText is in formattedResult 
            'check for carriage return/newline in formattedResult & remove substring from carriage return/newline character in formattedResult if it exists
            'does not consider line feed character 

            'if searchtext is in long string then do not include carrriage return from begining to search text in suggestion text else include from begining to search text in suggestion text
            Dim regExForCarriageReturnLineFeedTo As System.Text.RegularExpressions.Regex
            ' This cuts at the first line break after the match so the suggestion stays on one
            ' line. CrLf is tried before Lf. A cut here lies after the match, so
            ' placeFoundInFormattedResult stays valid for the next step.
            regExForCarriageReturnLineFeedTo = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim getCharLoc As Integer = -1
            If regExForCarriageReturnLineFeedTo.IsMatch(formattedResult, placeFoundInFormattedResult) Then
                getCharLoc = regExForCarriageReturnLineFeedTo.Match(formattedResult, placeFoundInFormattedResult).Index
            End If

            If getCharLoc > -1 Then
                formattedResult = formattedResult.Substring(0, getCharLoc)
            End If

            'remove substring from carriage return/newline character in formattedResult if it exists
            'does not consider line feed character 
            Dim regExForCarriageReturnLineFeedFrom As System.Text.RegularExpressions.Regex
            ' RightToLeft searches backwards from the match position. Everything up to and
            ' including the last line break before the match is dropped.
            regExForCarriageReturnLineFeedFrom = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim getCharLocFrom As Integer = -1
            If regExForCarriageReturnLineFeedFrom.IsMatch(formattedResult, placeFoundInFormattedResult) Then
                getCharLocFrom = regExForCarriageReturnLineFeedFrom.Match(formattedResult, placeFoundInFormattedResult).Index
            End If

            If getCharLocFrom > -1 Then
                formattedResult = formattedResult.Substring(getCharLocFrom + regExForCarriageReturnLineFeedFrom.Match(formattedResult, placeFoundInFormattedResult).Length)
            End If

            ' Empty results and duplicates are not added, so resultList holds each suggestion at
            ' most once.
            If Not [String].IsNullOrEmpty(formattedResult) AndAlso Not resultList.Contains(formattedResult) Then
                resultList.Add(formattedResult)
                didAdd = True
            End If
        End If

        Return didAdd

    End Function


    Protected Overridable Sub GetPageSize()

        If Me.Pagination.PageSize.Text.Trim <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If

    End Sub

    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As New Generic.List(Of Hashtable)()

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim rep As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If

            Dim repItem As WebControls.RepeaterItem
            For Each repItem In rep.Items


                Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)

                If recControl.Visible AndAlso recControl.IsNewRecord Then

                    Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()


                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        'Add any new record to the list.
        Dim index As Int32 = 0
        ' AddNewRecord blanks go first, and the counter is reset so each request adds them once.
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New EmploymentHistoryRecord())
            newUIDataList.Insert(0, New Hashtable())

        Next
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            ' New records go ahead of the loaded ones. UIData is inserted at the front in the same
            ' order so indexes still line up in DataBind.
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
        End If
        'Add any UI data to the list
        If newUIDataList.Count > 0 Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub

    Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)

        ' A new row has no stored record yet, so it is never added to the deletion list.
        If rec.IsNewRecord Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' Ids build up as "[id1],[id2],…": a comma is added only when the list already has
        ' content. InDeletedRecordIds depends on this bracketed form.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub


    Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean

        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' Each id is wrapped in brackets so the match is on whole ids. For example, with
        ' DeletedRecordIds "[12],[7]", the search for "[1]" fails, although a plain search for "1"
        ' would have matched inside "12".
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

    Public Overridable Sub SetSearch()

        ' The hint text is cleared on focus and shown again when the box is left empty.
        Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "') {this.value='';this.className='Search_Input';}")
        Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "';this.className='Search_InputHint';}")

    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction()
            Me.RegisterPostback()

            ' Data reloads only without a page error and when a refresh, change or reset was
            ' requested. Errors become an alert, and the transaction is always ended.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        'All the work required to populate the page (LoadData) has now been completed.
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()


        ' Save filter controls to values to session.

        Me.SaveToSession(Me.Search, Me.Search.Text)
        ' The sort order is written to session only when it is a GeoOrderBy. Otherwise
        ' Control_Init rebuilds the default order.
        If Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        ' DeletedRecordIds is kept with the paging state so deferred deletions are not lost
        ' between visits.
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub



    Protected Sub SaveControlsToSession_Ajax()
        Me.SaveToSession("Search_Ajax", Me.Search.Text)
        ' This records which page last ran the search. CreateWhereClause for type-ahead reads it
        ' back from this key.
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.

        Me.RemoveFromSession(Me.Search)
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)

        MyBase.LoadViewState(savedState)


        Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)

        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

        Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim summary As String = ""

        If (paginationControl IsNot Nothing) Then
            Dim textSummaryControl As System.Web.UI.Control = paginationControl.FindControl("_Summary")
            If (textSummaryControl IsNot Nothing) Then
                If CType(textSummaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
                    summary = "Infinite Pagination"
                End If
                If CType(textSummaryControl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    summary = "Infinite Pagination Mobile"
                End If
            End If
        End If

        ' Loads the PageIndex, PageSize, TotalRecords, TotalPages and DeletedRecordIds from view state.
        'Pagination does not maintain its own viewstate so load the page index for all cases except infinite pagination
        If summary.Equals("Infinite Pagination") = False Then
            'IsInfiIframe() parameter must be absent
            'Because when navigating to the other pages infinite scroll will not initialize, but instead regular pagination will be used until this parameter is added again. Changed ordering of pagination/search to overcome this.
            If Page.ClientQueryString.Contains("InfiIframe") = False AndAlso summary.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            ' SaveViewState stores Integers here, and CType converts them back through String.
            Dim indexStr As String = CType(ViewState("Page_Index"), String)
            If indexStr IsNot Nothing Then
                Me.PageIndex = CInt(indexStr)
            End If
        End If

        Dim sizeStr As String = CType(ViewState("Page_Size"), String)
        If sizeStr IsNot Nothing Then
            Me.PageSize = CInt(sizeStr)
        End If

        ' Restoring this across postbacks keeps deferred deletions hidden until SaveData runs.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    Protected Overrides Function SaveViewState() As Object

        ' A Nothing sort order is not written, and LoadViewState then starts with a new default
        ' order.
        If Me.CurrentSortOrder IsNot Nothing Then
            ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        ' Viewstate will be saved to the database.
        ' Everything that is saved in Viewstate should be restorable from
        ' the database. Alternately, set the ResetOnPageStart property for 
        ' this Table Panel to True. When set to True, the control will not 
        ' load values on page start from the database. Loading of Pagination and Sort values,
        ' however, can not be turned off and will be loaded.

        ' Saves the PageIndexValue, PageSize and DeletedRecordIds to ViewState.
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        Return MyBase.SaveViewState()

    End Function

    Public Property TotalRecords() As Int32
        Get
            ' -1 means not yet counted, and the first read runs a count query.
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = BaseEmploymentHistoryTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Int32)
            ' The page count is kept in step with the record count. For example, 23 records at
            ' size 10 gives 3 pages. With PageSize 0 TotalPages is left as it was.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    Protected _TotalRecords As Int32 = -1

    Public Property TotalPages() As Int32
        Get
            ' This derives the page count from TotalRecords on first read, which may query the
            ' count.
            If Me._TotalPages < 0 Then
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Int32)
            Me._TotalPages = value
        End Set
    End Property
    Protected _TotalPages As Int32 = -1

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    Protected _DisplayLastPage As Boolean

    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property
    Private _CurrentSortOrder As OrderBy = Nothing

    Public Property DataSource() As EmploymentHistoryRecord()
        Get
            ' The base field is exposed as typed records. Setting it replaces the array.
            Return DirectCast(MyBase._DataSource, EmploymentHistoryRecord())
        End Get
        Set(ByVal value() As EmploymentHistoryRecord)
            Me._DataSource = value
        End Set
    End Property

    Public ReadOnly Property AddButton() As IThemeButton
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property ClearButton() As IThemeButton
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property CommitButton() As IThemeButton
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
        End Get
    End Property

    Public ReadOnly Property Pagination() As IPaginationModern
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
        End Get
    End Property

    Public ReadOnly Property Search() As System.Web.UI.WebControls.TextBox
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "Search"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return DirectCast(MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public Overridable Sub SetSearchButton()

    End Sub

    Public Overridable Sub SetAddButton()

    End Sub

    Public Overridable Sub SetClearButton()

    End Sub

    Public Overridable Sub SetCommitButton()

    End Sub


    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Reset the PageIndex to the first page.
            Me.PageIndex = 0

            ' Setting the DataChanged to True results in the page being refreshed with
            ' the most recent data from the database. This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True
        Catch ex As Exception
            ' ErrorOnPage stops PreRender from reloading data after a failed handler.
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Indicate the last page should be displayed.
            Me.DisplayLastPage = True

            ' Setting the DataChanged to True results in the page being refreshed with
            ' the most recent data from the database. This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' Increment the PageIndex by 1 to move to the next page.
            Me.PageIndex = (Me.PageIndex + 1)

            ' Setting the DataChanged to True results in the page being refreshed with
            ' the most recent data from the database. This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try
            ' Integer.Parse throws on a non-numeric page box. The Catch then sets ErrorOnPage,
            ' which stops the PreRender reload.
            Me.DataChanged = True

            ' Set the PageIndex to the page you want to display.
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            Me.PageIndex = (Integer.Parse(Me.Pagination.CurrentPage.Text) - 1)
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
            ' On the first page nothing changes and no reload is requested.
            If (Me.PageIndex > 0) Then
                ' Decrement the PageIndex by 1 to move to the previous page.
                Me.PageIndex = (Me.PageIndex - 1)

                ' Setting the DataChanged to True results in the page being refreshed with
                ' the most recent data from the database. This happens in PreRender event
                ' based on the current sort, search and filter criteria.
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


        ' Typically, Me.ResetControl() is not used here and instead DataChanged set to True. Resetting the control would
        ' clear the Pagination control currentpage textbox thus indicating, to the Pagination control, that you desire
        ' a count of the FirstPage(TotalRecords(which returns an integer)) and CurrentPage of 0 to 0 of integer. 
        ' Lets assume that the Pagination control CurrentPage is reset to 0. In this situation when the user hits 
        ' enter on the CurrentPage and then the enter key from the browser's search control you will get a Postback Error alert
        ' indicating a page refresh if you reset the control. Therefore, just set Me.DataChanged to True and then
        ' when PreRender event happens in the LoadData method, 
        ' the DisplayLastPage property handles resetting the Pagination control's CurrentPage
        ' index by setting the PageIndex, and the Pagination control's .CurrentPage.Text property
        ' is set in the DataBind method that is called next.

        Try
            ' Setting the DataChanged to True results in the page being refreshed with
            ' the most recent data from the database. This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Dim url As String
        url = "../EmploymentHistory/Add-EmploymentHistory.aspx?TabVisible=False&SaveAndNewVisible=False"
        ' RedirectStyle is passed on so the add form opens in the same style.
        If Page.Request("RedirectStyle") <> "" Then
            url += "&RedirectStyle=" + Page.Request("RedirectStyle")
        End If
        Dim shouldRedirect As Boolean = True
        Dim redirectUrl As String = ""
        Try
            DbUtils.StartTransaction()

            ' The URL is expanded by this control first and then by the page.
            url = Me.ModifyRedirectUrl(url, "", True)

            url = Page.ModifyRedirectUrl(url, "", True)
            ' These selector parameters are copied from the raw request so the add form can return
            ' a value to the same target.
            Dim secondaryParam As String() = "Target,IndexField,Formula,DFKA".Split(","c)
            Dim secondaryParams As String = ""
            If secondaryParam.Length > 0 Then
                Dim secondaryParameterMember As String
                For Each secondaryParameterMember In secondaryParam
                    If Page.Request(secondaryParameterMember) <> "" Then
                        secondaryParams += "&" + secondaryParameterMember + "=" + Page.Request(secondaryParameterMember)
                    End If
                Next
                secondaryParams = secondaryParams.TrimStart("&"c)
                If url.Contains("?") Then
                    url = url + "&" + secondaryParams
                Else
                    url = url + "?" + secondaryParams
                End If
            End If

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        ' The redirect happens outside the Try. Response.Redirect(url) ends the request by
        ' throwing ThreadAbortException, and inside the Try that would be caught, rolled back and
        ' shown as an error.
        If shouldRedirect Then
            ' This is set before the redirect so this page's control values are written to session
            ' and restored when the user returns from the add form.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If

    End Sub
    Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        Try
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

    End Sub

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' Expressions are evaluated by the page with this control as context.
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
            ' A URL with "{" needs a selected row. GetSelectedRecordControl here returns Nothing,
            ' so such URLs throw unless it is overridden.
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                ' Localization.
            End If
            Dim rec As EmploymentHistoryRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                ' Localization.
            End If
            Dim rec As EmploymentHistoryRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' With includeSession False, the False overload is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If

        End If
        Return url
    End Function

    Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow

        Return Nothing

    End Function

    Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()

        ' As shown, this returns an empty array, so DeleteSelectedRecords throws Err:NoRecSelected
        ' unless this is overridden.
        Return DirectCast(New ArrayList().ToArray(GetType(SelectorTableControlRow)), SelectorTableControlRow())

    End Function

    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

        Dim recList As SelectorTableControlRow() = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            ' Localization.
        End If

        For Each recCtl As SelectorTableControlRow In recList
            ' Deferred deletion only hides rows and records their ids, and SaveData deletes them
            ' later. Immediate deletion deletes now and forces a reload.
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then

                    Me.AddToDeletedRecordIds(recCtl)
                End If
                recCtl.Visible = False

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

    Public Overridable Function GetRecordControls() As SelectorTableControlRow()

        Dim recList() As Control = MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")
        Dim recCtlList As New List(Of SelectorTableControlRow)()
        ' Each found control is cast to SelectorTableControlRow.
        For Each recCtl As SelectorTableControlRow In recList
            recCtlList.Add(recCtl)
        Next
        Return recCtlList.ToArray()

    End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' This exposes the page as BaseApplicationPage for its decrypt, redirect and resource
            ' helpers.
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    Public Function GetQuickSelectorDisplayText(row As SelectorTableControlRow) As String
        'get unique rowid for row clicked on. datasource of the row is unique for every record
        'check if all values in formula are distinct
        'if they are not append the index of row passed. 

        'get the index of the row of the clicked record by comparing the datasource of rows.

        'This function is called from the sequence view of all quickselectors as lazy loading functionality for autocomplete

        'if all the displayed values are not unique, 

        'Suffixing them with the row index for display purposes only. If search is performed on those values the row index will be suffixed which result to zero records.
        'To address this issue, we may have to call the refresh function in the page from the client every time QuickSelector page is loaded either through search or ajaxload.
        Dim rowIndex As Integer

        ' Display texts are built once per control instance from the current DataSource and then
        ' cached. Rows bound later to a different DataSource still get the cached values.
        If _QuickSelectorDisplayText Is Nothing Then
            'list containing displaytext of rows
            _QuickSelectorDisplayText = New Dictionary(Of Integer, String)
            Dim value As String = ""
            Dim listOfValues As List(Of String) = New List(Of String)()
            Dim listOfNonDistinctValues As New Dictionary(Of Integer, String)
            For i As Integer = 0 To DataSource.Length - 1
                Dim rowToEval As BaseRecord = DataSource(i)
                value = ""

                ' Precedence is the Formula text, then the DFKA column, then the IndexField column
                ' if the value is still empty.
                If Page.Request("Formula") <> "" Then
                    value = Data.BaseFormulaUtilsGEN.EvaluateFormula(Page.GetDecryptedURLParameter("Formula"), rowToEval)
                ElseIf Page.Request("DFKA") <> "" Then

                    Dim dataSourceColumn As BaseColumn = rowToEval.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("DFKA"))


                    value = rowToEval.GetValue(dataSourceColumn).ToString()
                End If

                If value = "" AndAlso Page.Request("IndexField") <> "" Then


                    Dim dataSourceColumn As BaseColumn = rowToEval.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))


                    value = rowToEval.GetValue(dataSourceColumn).ToString()
                End If

                _QuickSelectorDisplayText.Add(i, value)
                ' Duplicate texts are told apart only when an IndexField is given. Every row
                ' sharing the value gets the suffix, including the first one. For example, two
                ' rows showing "Clerk" with index values 4 and 9 become "Clerk (4)" and "Clerk
                ' (9)".
                If Page.Request("IndexField") <> "" Then
                    If listOfValues.Contains(value) Then
                        For Each indexSearcher As KeyValuePair(Of Integer, String) In _QuickSelectorDisplayText
                            If indexSearcher.Value = value Then
                                'found
                                Dim indexColumn As BaseColumn = rowToEval.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))


                                Dim indexDisplayValue As String = DirectCast(DataSource(indexSearcher.Key), BaseClasses.Data.PrimaryKeyRecord).GetValue(indexColumn).ToString()
                                ' A duplicate with an empty index value keeps its plain text.
                                If indexDisplayValue <> "" Then
                                    If listOfNonDistinctValues.ContainsKey(indexSearcher.Key) Then
                                        listOfNonDistinctValues(indexSearcher.Key) = indexSearcher.Value + " (" + indexDisplayValue + ")"
                                    Else
                                        listOfNonDistinctValues.Add(indexSearcher.Key, indexSearcher.Value + " (" + indexDisplayValue + ")")
                                    End If
                                End If
                            End If
                        Next
                    Else
                        listOfValues.Add(value)
                    End If
                End If

            Next
            ' Suffixes are applied after the loop so that comparisons during the loop run against
            ' the unsuffixed values.
            For Each non_distinctSuffixVal As KeyValuePair(Of Integer, String) In listOfNonDistinctValues
                _QuickSelectorDisplayText(non_distinctSuffixVal.Key) = non_distinctSuffixVal.Value
            Next


        End If
        rowIndex = 0
        For j As Integer = 0 To DataSource.Length - 1
            ' Rows are matched by reference to their DataSource record. If no row matches, index 0
            ' is used.
            If DataSource(j) Is row.DataSource Then
                rowIndex = j
            End If
        Next
        Return _QuickSelectorDisplayText(rowIndex)
    End Function

#Region "Member variables"

    Private _QuickSelectorDisplayText As Dictionary(Of Integer, String)

#End Region

End Class

End Namespace
