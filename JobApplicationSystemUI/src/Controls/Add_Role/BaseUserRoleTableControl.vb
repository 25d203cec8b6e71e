#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_Role

#Region "BaseUserRoleTableControl Class"

    '
    ' Base class for the UserRoleTableControl control on the RoleRecordControl.Dlg_Add_Role page.
    ' Do not modify this class. Instead override any method in UserRoleTableControl.
    '
Public Class BaseUserRoleTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

    Public Sub New()

        MyBase.New()
        ' Bound to the overridable EvaluateFormula, so an override in a derived class also serves
        ' callers that use the delegate.
        Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    End Sub

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Setup the filter and sort events.
        ' Try to reload the previous sort order.  Do this on Init in case
        ' any other control wants to use the sort order during load.

        If Not Me.Page.IsPostBack Then
            ' Try to load a previous column order if one exists.
            Dim sortCol As String = ""

            ' Restored on Init rather than Load so other controls can read the sort order during
            ' their Load.
            If Me.InSession(Me.OrderSort1) Then
                sortCol = Me.GetFromSession(Me.OrderSort1)
            End If

            ' The search prompt texts are not real sort values and are discarded.
            If BaseClasses.Utils.StringUtils.InvariantEquals(sortCol, "Search for", True) _
                Or BaseClasses.Utils.StringUtils.InvariantEquals(sortCol, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                sortCol = ""
            End If

            ' The value is added to the list first, because a DropDownList rejects a SelectedValue
            ' that is not one of its items.
            If sortCol <> "" Then
                ' The order by column is not in the list, add it in.
                Me.OrderSort1.Items.Add(New ListItem(sortCol, sortCol))
                Me.OrderSort1.SelectedValue = sortCol
            End If
        End If

        ' Try to reload the previous sort order.
        If InSession(Me, "Order_By") Then
            ' Session holds the sort order as XML; with none saved, an empty OrderBy is used.
            _CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            _CurrentSortOrder = New OrderBy(True, False)
        End If

        ' Defaults to 10 rows and the first page when Session has no value. The strings read here
        ' are the integers written by SaveControlsToSession.
        Me.PageSize = CType(Me.GetFromSession(Me, "Page_Size", "10"), Integer)
        Me.PageIndex = CType(Me.GetFromSession(Me, "Page_Index", "0"), Integer)
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Since the event handlers are invoked on every roundtrip, do not put any
        ' initialization code related to the rendered state  of controls into the
        ' event handlers.  Instead put the initialization code into Control_PreRender

        SaveControlsToSession_Ajax()

        ' Show confirmation message on Click
        Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" + Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") + """));")

        ' Page_CurrentChanged event
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        ' Setup the AutoTypeAhead Extender for AutoSuggest
        Dim UserRoleTableControlSearchForJScript As String = ""

        UserRoleTableControlSearchForJScript = ""

        ' Handle events.
        AddHandler AddButton.Click, AddressOf AddButton_Click
        AddHandler DeleteButton.Click, AddressOf DeleteButton_Click
        AddHandler Me.Actions1Button.Button.Click, AddressOf Me.Actions1Button_Click
        AddHandler Me.Filters1Button.Button.Click, AddressOf Me.Filters1Button_Click
        AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

    End Sub

    '
    ' Load data from the database.  All SELECT statements are executed in this page.
    ' It is recommended that other action code should avoid using SELECT statements.
    '
    Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try

            ' Call to CreateJoinFilter allows for a join/intersection table 
            ' to be specified.  It is created if any of its columns are used in 
            ' the wc where clause or in an order by clause.  An order by clause  
            ' can specify a column in a different table when a related column is
            ' specified.
            '
            ' Create Filter for Join 
            ' Example: Find all Orders where Shipper's name begins "CA"
            '   DataSource = Orders.GetRecords(jf, wc, orderBy, pageIndex, PageSize)

            Dim jf As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()

            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            ' RunQuery is False when the parent role record is missing or not yet created. The
            ' table then shows only requested new rows, skips the database, and records zero
            ' totals.
            If (Not wc Is Nothing AndAlso Not wc.RunQuery) Then

                DataSource = New UserRoleRecord() {}
                Me.AddNewRecords()

                Me._TotalRecords = 0
                Me._TotalPages = 0

                Return
            End If

            Dim sortOrder As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Get the previous or next page index.
            Dim wasDisplayLastPage As Boolean = Me.DisplayLastPage
            If (Me.DisplayLastPage) Then
                Me.DisplayLastPage = False

                Dim RecordCount As Integer = 0
                Dim pageCount As Integer = 1

                If (Me._TotalRecords < 0) Then
                    ' Get the total number of records to calculate the total number of pages.
                    RecordCount = GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                Else
                    RecordCount = Me._TotalRecords
                End If

                ' Example: 23 records with a page size of 10 give Ceiling(2.3) = 3 pages and
                ' PageIndex 2. Zero records give 0 pages and PageIndex -1, which the next check
                ' clamps to 0.
                pageCount = CInt(System.Math.Ceiling(CDbl(RecordCount) / CDbl(Me.PageSize)))

                Me.PageIndex = pageCount - 1

            End If
            If (Me.PageIndex < 0) Then
                Me.PageIndex = 0
            End If

            If (Me.PageSize < 1) Then
                Me.PageSize = 1
            End If

            ' While rows are being added, the data source is rebuilt from the rows already on
            ' screen instead of re-querying. Values typed into unsaved rows and their UI data
            ' survive, and the current page is not replaced.
            If (Me.AddNewRecord > 0) Then
                Dim newRecordList As ArrayList = New ArrayList()

                ' Loop though all the record controls and if the record control
                ' does not have a unique record set then add its record to the 
                ' new record list.
                Dim recCtl As UserRoleTableControlRow
                For Each recCtl In Me.GetRecordControls()

                    ' Existing rows are copied here; rows still marked new are skipped because
                    ' AddNewRecords adds them again from the repeater.
                    If Not recCtl.IsNewRecord Then

                        recCtl.DataSource = recCtl.GetRecord()
                        recCtl.GetUIData()

                        newRecordList.Add(recCtl.DataSource)
                        Me.UIData.Add(recCtl.PreservedUIData())
                    End If
                Next

                ' Finally add any new records to the dataSource.
                Me.DataSource = CType(newRecordList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            Else
                Me.DataSource = Me.GetRecords(jf, wc, sortOrder, Me.PageIndex, Me.PageSize)
            End If

            ' When the requested page comes back empty, LoadData runs once more with
            ' DisplayLastPage set, so an index past the end moves to the last page that exists.
            If (Utils.DbUtils.GetCreatedRecords(DataSource).Length = 0) Then
                If (Not wasDisplayLastPage) Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If
            End If

            Me.AddNewRecords()
        Catch ex As System.Exception
            Dim errMsg As String = ex.Message
            If (Not ex.InnerException Is Nothing) Then
                errMsg += " InnerException: " + ex.InnerException.Message
            End If

            ' The new exception carries the combined message text but wraps ex.InnerException, not
            ' ex itself.
            Throw New Exception(errMsg, ex.InnerException)

        End Try

    End Sub

    '
    ' This returns a data table that will be used as the DataSource of the table control.
    ' Override the database calls or the data table to extend the behavior of the table
    ' or provide a different DataSource. Alternatively, you should set the DataSource to
    ' null in LoadData() and here fill a custom data structure with values for the associated
    ' columns.
    '
    Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()
        ' The implementation of this method depends on your Web application framework.
        Dim cols As ColumnList = New ColumnList()

        If cols.Count = 0 Then
            Return BaseUserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        Else
            Dim tbl As UserRoleTable = New UserRoleTable()
            tbl.SelectedColumns.Clear()

            tbl.SelectedColumns.AddRange(cols)
            orderBy.ExpandForeignKeyColums = False

            Dim arrayList As ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

            Return CType(arrayList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        End If

    End Function


    '
    ' This returns the total number of records that will be used by the Pagination control.
    '
    Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Dim cols As ColumnList = New ColumnList()

        If cols.Count = 0 Then
            Return BaseUserRoleTable.GetRecordCount(join, where)
        Else
            Dim tbl As UserRoleTable = New UserRoleTable()
            tbl.SelectedColumns.Clear()

            tbl.SelectedColumns.AddRange(cols)
            Dim recordCount As Integer = CType(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing), Integer)
            Return recordCount
        End If

    End Function

    '
    ' Populate the UI controls using the DataSource.
    '
    Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the contents of the
        ' DataSource table control.  It does this by iterating through the rows in the 
        ' DataSource and storing the row's values in the user interface control.  If 
        ' other non-data specific binding is required, it should be placed here.
        '
        ' This method performs four basic tasks:
        '   1) Clear the controls from the previous roundtrip information.
        '   2) Pre-Fetch any foreign key descriptive column information that will be displayed.
        '   3) Call DataBind for any other pagination or search related controls.
        '   4) Call DataBind on any embedded user controls on this page.

        MyBase.DataBind()

        ' Clear the controls from the last round trip.
        Me.ClearControlsFromSession()

        ' Stop now if filtering and no records.
        ' Exit if no data.
        If DataSource Is Nothing Then
            Return
        End If

        ' Pre fetch any non-vital data that would be helpful to pre-fetch
        Me.PreFetchForeignKeyValues()

        ' Call the DataBind method for any search or filter controls.
        Me.BindPaginationControls()


        ' Populate all the repeated controls on the page.
        '
        ' Loop thru all the records in the DataSource and for each record in 
        ' the DataSource, load the row's values in  the next item control.
        Dim UserRoleTableControlRepeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)

        If UserRoleTableControlRepeater Is Nothing Then
            Return ' Control not visible
        End If

        UserRoleTableControlRepeater.DataSource = DataSource
        UserRoleTableControlRepeater.DataBind()

        Dim index As Integer = 0
        For Each repeaterItem As RepeaterItem In UserRoleTableControlRepeater.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim UserRoleTableControlRow As UserRoleTableControlRow = CType(repeaterItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

            ' Rows are paired with DataSource and UIData by position, so AddNewRecords must insert
            ' into both lists at the same indexes.
            UserRoleTableControlRow.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then
                UserRoleTableControlRow.PreviousUIData = Me.UIData(index)
            End If

            UserRoleTableControlRow.DataBind()
            ' Rows marked for deferred deletion stay hidden across postbacks until SaveData
            ' deletes them.
            UserRoleTableControlRow.Visible = Not Me.InDeletedRecordIds(UserRoleTableControlRow)

            index += 1
        Next

        ' setting the state of the SortDirection Controls
        SetOrderSort1()
        SetSortByLabel1()
        ' Setting the state of buttons
        SetAddButton()
        SetDeleteButton()
        SetActions1Button()
        SetFilters1Button()


        ' Setting the state of the Dynamic Formula Controls
        SetFormulaControls()
        
        ' Setting the state of the Filter Button
        SetFilters1Button()

    End Sub

    ' Setting the state of the Formula controls
    Overridable Sub SetFormulaControls()
        
    End Sub

    '
    ' Retrieve the values that will be used in the foreign key fields from the database.
    '
    Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Prefetch the data for the UserId0 field.
        Me.Page.PregetDfkaRecords(BaseUserRoleTable.UserId0, Me.DataSource)

    End Sub

    '
    ' Override this method to programmatically register client side scripts with the page.
    ' For example, JavaScript to support autosuggest functionality.
    '
    Overridable Sub RegisterPostback()
    End Sub

    '
    ' Formula evaluation methods for the displayable fields of the control.
    '
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If

        ' Variables are cleared first because a passed-in evaluator may still hold values from an
        ' earlier call.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            Do While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            Loop
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        ' Evaluate any functions
        Dim result As Object = e.Evaluate(formula)
        ' A null result renders as an empty string.
        If result Is Nothing Then
            Return ""
        End If


        ' The format string is applied only when the formula does not call Format( itself, so the
        ' value is not formatted twice.
        If Not String.IsNullOrEmpty(format) Then
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If

        Return result.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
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

    Overridable Sub ResetControl()
        ' Remove all the cached information on the table control.
        Me.OrderSort1.ClearSelection()

        Me.CurrentSortOrder.Reset()
        ' After clearing, the sort order is reloaded from Session when one is saved there, so a
        ' reset keeps a remembered sort.
        If InSession(Me, "Order_By") Then
            _CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            _CurrentSortOrder = New OrderBy(True, False)
        End If

        Me.PageIndex = 0

    End Sub

    Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub

    '
    ' Configure the Pagination controls with informaiton about the the number of records etc.
    '
    Protected Overridable Sub BindPaginationControls()
        ' Configure the pagination control.

        ' Call the Set methods for each controls on the panel
        If (Utils.DbUtils.GetCreatedRecords(DataSource).Length > 0) Then
            ' The page number shows as 1-based, and as 0 when the page holds no created records.
            Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Pagination.CurrentPage.Text = "0"
        End If

        Pagination.PageSize.Text = Me.PageSize.ToString()
    
        Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

        ' A negative total means the page count is unknown, so Last stays enabled. A total of 0
        ' disables it, and otherwise it is disabled only on the final page.
        If (Me._TotalPages < 0) Then
            Pagination.LastPage.Enabled = True
        ElseIf (Me._TotalPages = 0) Then
            Pagination.LastPage.Enabled = False
        Else
            Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If


        ' Next follows the same three cases as Last.
        If (Me._TotalPages < 0) Then
            Pagination.NextPage.Enabled = True
        ElseIf (Me._TotalPages = 0) Then

            Pagination.NextPage.Enabled = False
        Else
            Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If

        Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        
    End Sub


    '
    ' Save the data from the web page.  All INSERTs, UPDATEs and DELETEs are done here.
    '
    Overridable Sub SaveData()
        ' Save the data from this page into database using Insert, Update or Delete statements.

        ' Delete any pending deletes.
        For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
            ' Pending deletes are run first. Hidden rows that are not marked deleted are not
            ' saved.
            If Me.InDeletedRecordIds(recCtl) Then
                ' Delete only if this is an existing record.
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next

        ' This data was changed to due a save operation, reload from the database.
        Me.DataChanged = True
        Me.ResetData = True

        ' Mark all the NewRecord rows as no longer new.
        For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False

        Next
        ' Remove all marked as deleted rows.
        Me.DeletedRecordIds = Nothing
    End Sub

    Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
        ' Start by creating a Compound Filter.
        Dim jf As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
        ' Joining for Classic control
        '
        ' Replace any of the following join statements with your own
        ' One of the parameters must be a literal and the other parameters must be
        ' references to columns in other tables.
        Return jf
    End Function

    Overridable Function CreateOrderBy() As OrderBy
        ' Set the sort order from the CurrentSortOrder object.

        ' Remove the following line if you do not want this page to remember 
        ' the user's last sort order.
        Return CurrentSortOrder
    End Function

    '
    ' Create a where clause for the filter provided.
    '
    Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        ' CreateWhereClause creates a WhereClause based on the filter criteria.
        ' If you have a custom filter in your UI, customize this function
        ' so that it returns a where clause based on your custom filter.

        Dim hasRecordFilter As Boolean = False
        Dim hasUIFilter As Boolean = False

        

        Dim selectedRecordKey As KeyValue = New KeyValue()

        Dim parentRecordControl As RoleRecordControl _
                = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "RoleRecordControl"), _
                    RoleRecordControl)

        ' The list is scoped to the RoleID of the RoleRecordControl on the same page. A missing,
        ' uncreated or ID-less parent record turns the query off instead of listing every role's
        ' users.
        If Not IsNothing(parentRecordControl) AndAlso Not IsNothing((parentRecordControl.GetRecord())) AndAlso (parentRecordControl.GetRecord()).IsCreated _
                AndAlso Not IsNothing((parentRecordControl.GetRecord()).RoleID) Then
            wc.iAND(BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, (parentRecordControl.GetRecord()).RoleID.ToString())
            selectedRecordKey.AddElement(BaseUserRoleTable.RoleID.InternalName, (parentRecordControl.GetRecord()).RoleID.ToString())

        Else
            wc.RunQuery = False
            Return wc
        End If


        ' The RoleID key is kept in Session so the search-text overload can rebuild the same
        ' filter without finding RoleRecordControl.
        Dim selectedRecordKeyXml As String = selectedRecordKey.ToXmlString()
        ' Save the record key in the Session.
        Web.HttpContext.Current.Session("UserRoleTableControlWhereClause") = selectedRecordKeyXml
        Return wc
    End Function

    Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
        UserRoleTable.Instance.InnerFilter = Nothing

        Dim wc As WhereClause = New WhereClause()
        ' CreateWhereClause creates a WhereClause based on the filter criteria.
        ' If you have a custom filter in your UI, customize this function based on 
        ' the suggestion/autotypeahead search text -  SearchText.
        Dim hasRecordFilter As Boolean = False
        Dim hasUIFilter As Boolean = False

        

        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        Dim selectedRecordKeyXml As String = DirectCast(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)

        ' When the Session holds no valid XML key, or the key lacks RoleID, the returned clause
        ' has no RoleID condition.
        If Not selectedRecordKeyXml Is Nothing AndAlso KeyValue.IsXmlKey(selectedRecordKeyXml) Then

            ' Get the key that was stored in the Session. 
            Dim selectedRecordKey As KeyValue = KeyValue.XmlToKey(selectedRecordKeyXml)

            ' Check if the record key is null - this means an All selection.
            If Not IsNothing(selectedRecordKey) AndAlso selectedRecordKey.ContainsColumn(BaseUserRoleTable.RoleID) Then
                wc.iAND(BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, selectedRecordKey.GetColumnValue(BaseUserRoleTable.RoleID).ToString())
            End If

        End If

        Return wc
    End Function

    'The FormatSuggestions method returns the selected contents for that selected item
    '      resultItem will be formatted and added on to the resultList 
    '      prefixText is the entered or highlighted value that will be used for search
    '      columnLength is the value of length for the column of the resultItem
    '      AutoTypeAheadDisplayFoundText Web.config key and value will be considered
    '      autoTypeAheadSearch is the value of column to be considered for the search
    '      AutoTypeAheadWordSeparators can be a space or a comma
    '      The result will be true if the resultItem has succesfully added on to the resultList else false.
    Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, _
                                           autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, _
                                    autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, _
                                           autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList, stripHTML As Boolean) As Boolean
        If (stripHTML) Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        'First few lines will enable to get the string evaluated in result(votes) and the first index will prefixText (3 Votes)

        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim resultValue As String = ""
        Dim bmatchfound As Boolean = False
        Dim result As Boolean = False
        'This IF condition based on the value of 'autoTypeAheadSearch' will allow the search to perform anywhere in the string or from the beginning of any word in the string
        If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0)) Then
            Dim wildCardPattern As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If wildCardPattern.IsMatch(resultItem) Then
                index = wildCardPattern.Match(resultItem).Index
                bmatchfound = True
            End If
            If index >= 0 AndAlso (resultItem(index).ToString <> " ") Then
                Dim wordWildCardPattern As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' If wordWildCardPattern matches on the resultItem the Index will be retrived.
                If wordWildCardPattern.IsMatch(resultItem) Then
                    index = wordWildCardPattern.Match(resultItem).Index
                    bmatchfound = True
                End If
            End If
        End If
        ' The rest runs only for a match at the start, a word-start match, or any item in anywhere
        ' mode.
        If (index = 0 Or bmatchfound = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                Dim firstWordWildCardPattern As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso firstWordWildCardPattern.IsMatch(resultItem)) Then
                    ' If wildcardpattern is matched perfectly - it will check for any spaces proceeding the prefixText
                    ' Proceeding spaces of the prefixText will be considered as part of search - incase of search having more than 
                    ' one word or the prefixText will not be considered and the search will start with the first letter of the word 
                    ' for a single word search - which means it will start from the beginning of the word at the Index returned
                    index = firstWordWildCardPattern.Match(resultItem).Index
                    bmatchfound = True
                End If
                '   Based on the value of the AutoTypeAheadDisplayFoundText - the index of the (1 Votes)
                If Len(resultItem) - index <= columnLength Then
                    '   Check to get the resulttext along with the complete word
                    If index = 0 Then
                        resultValue = resultItem
                    Else
                        '   Assign the resultValue to the (3 Votes)
                        resultValue = resultItem.Substring(index)
                    End If
                Else
                    '   Assign the resulttext starting from (3 Votes) till the length of 47 and checking if the length value is 
                    '   completing a word
                    '   If the length value is not completing just a space of a complete word backward it will complete that 
                    '   word and return the result text
                    resultValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                '   The length value will be divided by 2 - this will fetch the resulttext in the middle starting from 
                '   (3 Votes) till the length values is divided only if the length value is greater than the number of 
                '   characters left after (3 Votes) ie., number of characters from (3 Votes) to the last index of Resulttext
                '   If the length value is less than the number of the characters from (3 Votes) to the last index of resulttext
                '   then the length value will be divided by two and then deducted from (3 Votes) - to have prefixText in the 
                '   middle of the resulttext - if this value is greater than 0 then value will be assigned to the variable 
                '   'Indexvalue and will be used as the index value to start from - if the length value is more than the 
                '   value in index then the length value will be deducted from index value as the index value will become the
                '   end index and the resulttext will come after the index characters calculated from above , else the resulttext
                '   for the length value from index 0 will be returned
                '   assign the vlaue from (1 Votes) {currentIndex} to the comparison value of index (0 Votes){prefixText}
                Dim half As Integer = CInt((columnLength / 2))
                '   calculate the middle value of the length value and convert this value to int
                If Len(resultItem) <= columnLength Then
                    resultValue = resultItem
                ElseIf (index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < half) Then
                    resultValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                    'if the difference value between 
                    'if the length of the entered resulttext to the (3 Votes) is greater than the column length or the (3 Votes)
                    ' till the end of the resulttext is less than the middle value calculated using the column length
                    ' then the last index of the result text will be reached from the (3 Votes)
                    ' substract half from (1 Votes)
                ElseIf (index <= half) Then
                    resultValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    'if the index 0 is less than the half value then the columnLenth of values from index 0 will 
                    'be obtained
                Else
                    resultValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - half, index - half + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                    'else the length value before and after the index value is added and will be returned with 
                    ' the (3 Votes) subtracted from the obtained value
                End If
                ' the if condition where the comparison value of AutoTypeAheadWordSeparators is searched
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim wildCardPattern As New Regex("\s", RegexOptions.IgnoreCase)
                '   if the condition is if it matches the blank space in the search value - wildCardPattern will return
                '   true and the index where it matches within the resultitem will be obtained and this index value will
                '   be assigned to the index
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If wildCardPattern.IsMatch(resultItem, endOfMatch) Then
                    index = wildCardPattern.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                ' if the search value is not at the end of the resultitem then the literal length value is considered 8 
                ' greater than the resultitem length then the content from the resultItem
                If (index > Len(resultItem)) Then
                    index = Len(resultItem)
                    ' true will be assigned to a variable substart and the index will be checked if they fall unter the 
                    ' condition the literal length value wil be considerd next to it
                End If
                If index <= columnLength Then
                    resultValue = resultItem.Substring(0, index)
                    '   the .substring will retrieve only the part of the string indicated by the start and length values 
                    '   in the parant string. Index will be used as a start value as it moves to the end of the search value 
                    '   if there is any longer unique string found or it is just a search with one or more than one word
                    '   if the index is lesser than the literal length value the index will be used as start value and 0 
                    '   literal is the index when found below and Len(prefixText) is the length value 
                Else
                    resultValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, BaseClasses.Utils.StringUtils.Direction.Backward)
                    ' else the index - length-value will be used as start value and the length value will be used as the length
                    ' value for the function .Substring
                End If
            End If
            ' The trimmed text must still contain the prefix; otherwise nothing is added.
            Dim index1 As Integer = resultValue.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If (index1 < 0) Then
                Return False
            End If

            'Check the sub string of the prefixText in the resultValue and if found will return true with the index as the last index where it is found
            Dim regex2 As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
            'regex2 is a new instance of the Regex class with ^r and ^n
            Dim iNextLineCharacterIndex As Integer = -1
            ' The suggestion is cut down to the single line that holds the match.
            If regex2.IsMatch(resultValue, index1) Then
                iNextLineCharacterIndex = regex2.Match(resultValue, index1).Index
            End If
            ' The assignment is based on the matching search condition for regex2 and the index where the match is found
            ' if the fallowing line char's index is not -1 - then the length value from 0 will be assigned to the ResultValue
            If iNextLineCharacterIndex > -1 Then
                resultValue = resultValue.Substring(0, iNextLineCharacterIndex)
            End If
            ' regex3 is a new instance of the Regex class with ^r and ^n and compiled with the option RightToLeft
            Dim regex3 As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim iPreviousLineCharacterIndex As Integer = -1
            ' The assignment is based on the matching search condition for regex3 and the index where the match is found
            ' if the preceding line char's index is not -1 - then the length value until the match operation will be assigned to the ResultValue
            If regex3.IsMatch(resultValue, index1) Then
                iPreviousLineCharacterIndex = regex3.Match(resultValue, index1).Index
            End If
            If iPreviousLineCharacterIndex > -1 Then
                resultValue = resultValue.Substring(iPreviousLineCharacterIndex + regex3.Match(resultValue, index1).Length)
            End If

            ' Empty results and duplicates are not added, and True is returned only when an item
            ' was added.
            If Not String.IsNullOrEmpty(resultValue) AndAlso Not resultList.Contains(resultValue) Then
                resultList.Add(resultValue)
                result = True
            End If
        End If

        Return result
    End Function


    '
    ' Get the pagesize from the pagesize control.
    '
    Protected Overridable Sub GetPageSize()

        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
                ' Leave the current page size  unchanged.
            End Try
        End If

    End Sub

    '
    ' Add any new record rows requested by user to the DataSource.
    '
    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As ArrayList = New ArrayList()
        ' These list will store the value for Sorting functionality
        Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

        ' Loop though all the record controls and if the record control
        ' does not have a unique record set then add its record to the 
        ' new record list.
        If Not Me.ResetData Then
            Dim UserRoleTableControlRepeater As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)

            If UserRoleTableControlRepeater Is Nothing Then
                Return ' Control not visible
            End If

            For Each repeatItem As RepeaterItem In UserRoleTableControlRepeater.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserRoleTableControlRow = CType(repeatItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

                If recControl.Visible AndAlso recControl.IsNewRecord Then
                    Dim rec As UserRoleRecord = New UserRoleRecord()

                    If (BaseClasses.Utils.MiscUtils.IsValueSelected(recControl.UserId0)) Then
                        rec.Parse(recControl.UserId0.SelectedItem.Value, BaseUserRoleTable.UserId0)
                    End If


                    newUIDataList.Add(recControl.PreservedUIData())

                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.

        Dim index As Integer = 0

        For index = 1 To Me.AddNewRecord
            ' Each blank record goes to the front, so added rows appear above the queried ones.
            newRecordList.Insert(0, New UserRoleRecord())
            newUIDataList.Insert(0, New Hashtable())
        Next
        ' Cleared so a later reload in the same request does not add the blank rows again.
        Me.AddNewRecord = 0


        ' Finally add any new records to the dataSource.
        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)

            finalList.InsertRange(0, newRecordList)

            Me.DataSource = CType(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        End If

        ' Add any new UI Data to the UIData.  This is need for Sorting Functionality
        If newUIDataList.Count > 0 Then
            ' Inserted at the front, in step with the records prepended to DataSource, so DataBind
            ' pairs each new row with its own UI data.
            UIData.InsertRange(0, newUIDataList)
        End If
    End Sub

    '
    ' Append the Row Id to the Session Delete record.
    '
    Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
        ' Rows that were never saved have no database id, so they are only hidden, never listed.
        If rec.IsNewRecord Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' Ids are kept as "[id1],[id2]". The brackets stop id 1 from matching inside [12] in
        ' InDeletedRecordIds.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    '
    ' Return true if the RowId is present in the Deleted Rows list.
    '
    Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' Plain substring test on the bracketed id; a null or blank list means nothing is marked.
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    '
    ' This property stores the Id in the database of each row marked for deletion.
    '
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
    Private _DeletedRecordIds As String

    '
    ' To customize, override this method in UserRoleTableControl.
    '
    Overridable Sub SetSortByLabel1()
    End Sub

    '
    ' To customize, override this method in UserRoleTableControl.
    '
    Overridable Sub SetOrderSort1()
        Me.PopulateOrderSort1(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    ' Populate the OrderSort1 control.
    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)

        Me.OrderSort1.Items.Clear()

        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))


        ' These values must stay in "<column> <Asc|Desc>" form, because
        ' OrderSort1_SelectedIndexChanged splits on the last space.
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Ascending}"), "UserID Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Descending}"), "UserID Desc"))


        ' The remembered value may no longer be in the list; a failure here keeps the default
        ' selection.
        Try
            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
        Catch ex As Exception
        End Try

        ' A selected value that is not in the rebuilt list is cleared instead of left dangling.
        If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
            Me.OrderSort1.SelectedValue = Nothing
        End If
    End Sub


    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender is called after all events have been processed but just before the
        ' page is rendered.  Load the data to be displayed in the DataBound controls, 
        ' and call DataBind on these controls.  Note, for repeating fields or foreign key
        ' fields these controls are in the RecordControl not this table control.

        Try
            ' LoadData and DataBind run inside one transaction so every query in this step shares
            ' it.
            DbUtils.StartTransaction()
            Me.RegisterPostback()

            ' Data is reloaded only after a refresh, a change or a reset, and never when an
            ' earlier handler flagged an error.
            If (Not Me.Page.ErrorOnPage) AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Read before LoadData, because AddNewRecords inside LoadData resets AddNewRecord
                ' to 0; without this copy the focus step below would never run after Add.
                Dim AddNewRecordWasChanged As Boolean = (Me.AddNewRecord > 0)
                Me.LoadData()
                Me.DataBind()

                If (AddNewRecordWasChanged) Then
                    ' Call the SetFocus in a timeout function on the browser
                    ' so that the focus is done after all the other onload JSs have been run.
                    Me.SetFocusToAddedRow()
                End If
            End If
        Catch ex As Exception
            ' Load or bind errors show as a browser alert instead of failing the page; the
            ' transaction is always ended in Finally.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

    End Sub

    '
    ' Call the SetFocus in a timeout function on the browser
    ' so that the focus is done after all the other onload js have been run.
    '
    Protected Overridable Sub SetFocusToAddedRow()

        ' If there are no rows, then return
        Dim repeaterControl As Repeater = CType(Me.FindControl("UserRoleTableControlRepeater"), Repeater)
        If repeaterControl Is Nothing OrElse repeaterControl.Items.Count = 0 Then
            Return
        End If

        ' find the newly added row.
        Dim repeaterItem As RepeaterItem
        Dim rowControl As UserRoleTableControlRow
        ' Only the first new row is used; the method returns after it even when that row has no
        ' editable visible field.
        For Each repeaterItem In repeaterControl.Items
            rowControl = CType(repeaterItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            If rowControl.IsNewRecord Then

                Dim fld As Control
                ' find the first appropriate control.
                For Each fld In rowControl.Controls
                    If fld.Visible AndAlso Me.Page.IsControlEditable(fld, False) Then
                        ' Set Focus.
                        fld.Focus()
                        ' In a partial postback the focus is applied only if the enclosing
                        ' UpdatePanel is refreshed.
                        Dim PageUpdatePanel As System.Web.UI.UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), System.Web.UI.UpdatePanel)
                        If Not IsNothing(PageUpdatePanel) Then
                            ' Update the Update Panel.
                            PageUpdatePanel.Update()
                        End If

                        Return
                    End If
                Next
                Return
            End If
        Next
    End Sub


    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save variables to Session
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)

        If Not Me.CurrentSortOrder Is Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If

        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    ''' <summary>
    ''' Runs on every Load so the sort choice and page path are in Session before any asynchronous
    ''' request reads them.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()
        ' Save variables to Session
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Each key removed here pairs with a key written in SaveControlsToSession.
        Me.RemoveFromSession(Me.OrderSort1)
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        Me.RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' On postback this runs after Init, so the sort order, page index, page size and deleted ids
    ''' from ViewState replace the values Control_Init loaded from Session.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

        If Not orderByStr Is Nothing AndAlso orderByStr.Trim <> "" Then
            _CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            _CurrentSortOrder = New OrderBy(True, False)
        End If

        ' Check whether the Pagination is Invinite Pagination or not
        Dim ctrlPagination As Control = FindControl("Pagination")
        Dim InfinitePagination As String = ""
        If Not ctrlPagination Is Nothing Then
            Dim ctrlSummary As Control = ctrlPagination.FindControl("_Summary")
            If Not ctrlSummary Is Nothing Then
                If CType(ctrlSummary, TextBox).Text.Equals("Infinite Pagination") Then
                    InfinitePagination = "Infinite Pagination"
                End If

                If CType(ctrlSummary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    InfinitePagination = "Infinite Pagination Mobile"
                End If

            End If
        End If

        ' Under "Infinite Pagination" the page index is not taken from ViewState. Under "Infinite
        ' Pagination Mobile" it restarts at 0 unless the query string contains "InfiIframe".
        If Not InfinitePagination.Equals("Infinite Pagination") Then

            If Page.ClientQueryString.Contains("InfiIframe") = False Then
                If (InfinitePagination.Equals("Infinite Pagination Mobile")) Then
                    ViewState("Page_Index") = 0
                End If
            End If

            Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)

            If Not pageIndexStr Is Nothing Then
                Me.PageIndex = CType(pageIndexStr, Integer)
            End If
        End If

        Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)

        If Not pageSizeStr Is Nothing Then
            Me.PageSize = CType(pageSizeStr, Integer)
        End If

        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    Protected Overrides Function SaveViewState() As Object
        If Not Me.CurrentSortOrder Is Nothing Then
            ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        ' PageIndex and PageSize are stored as Integers; LoadViewState converts them back through
        ' String.
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize

        ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        Return MyBase.SaveViewState()
    End Function

    ' Generate the event handling functions for pagination events.
    ' event handler for FirstPage
    '
    ' Set the AddButton properties
    '
    Overridable Sub SetAddButton()
        ' Setting the state of the Add Button

    End Sub
    ' Set the DeleteButton properties
    Overridable Sub SetDeleteButton()
        ' Setting the state of the Delete Button

    End Sub
    ' Set the Actions1Button properties
    Overridable Sub SetActions1Button()
        ' Setting the state of the Actions Button

    End Sub
    ' Set the Filters1Button properties
    Overridable Sub SetFilters1Button()

        ' Setting the state of the Filters Button
        Dim button As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)

        button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"


    End Sub
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' This event handler is invoked when the control's FirstPage event is fired.
        Try
            Me.PageIndex = 0
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Any processing that has to be done regardless of an error should be put here.
        End Try
    End Sub

    ' event handler for LastPage
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' This event handler is invoked when the control's LastPage event is fired.
        Try
            ' Only a flag; LoadData converts it to a page index once the record count is known.
            Me.DisplayLastPage = True
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Any processing that has to be done regardless of an error should be put here.
        End Try
    End Sub

    ' event handler for NextPage
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' This event handler is invoked when the control's NextPage event is fired.
        Try
            ' No upper bound here; an index past the end is resolved by LoadData moving to the
            ' last page.
            Me.PageIndex += 1
            Me.DataChanged = True
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Any processing that has to be done regardless of an error should be put here.
        End Try
    End Sub

    ' event handler for PageSizeButton
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        ' This event handler is invoked when the control's PageSizeButton event is fired.
        Try
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            'Set the index so we do not display 
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Any processing that has to be done regardless of an error should be put here.
        End Try
    End Sub

    ' event handler for PreviousPage
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' This event handler is invoked when the control's PreviousPage event is fired.
        Try
            ' DataChanged is set only when the index actually moves, so Previous on the first page
            ' does not reload.
            If (Me.PageIndex > 0) Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If
        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Any processing that has to be done regardless of an error should be put here.
        End Try
    End Sub


    '
    ' The event handler for Add New row
    '
    Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            'Calling Data change function in the Add button
            Me.AddNewRecord = 1
            Me.DataChanged = True

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    '
    ' The event handler for Delete button
    '
    Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            ' Skipped on a page refresh, so resubmitting the same request does not mark rows
            ' again.
            If Not Page.IsPageRefresh Then

                Me.DeleteSelectedRecords(True)

                SetFormulaControls()
            End If

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    '
    ' The event handler for Action button
    '
    Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    '
    ' The event handler for Action button
    '
    Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub

    ' Generate the event handling functions for sort events.
    ' event handler for ImageButton
    '
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Values have the form "<column> <direction>". Example: "UserID Asc" becomes "USERID ASC",
        ' splits into "USERID" and "ASC", and removing "ASC" leaves "USERID".
        Dim selText As String = Me.OrderSort1.SelectedValue.ToUpper()

        Dim substrArray As String() = Split(selText, " ")
        If selText <> "" Then
            selText = selText.Replace(substrArray(substrArray.Length - 1), "").TrimEnd()
            For Each column As BaseColumn In BaseUserRoleTable.GetColumns()

                ' A match on the column's display name is replaced by its internal name, which
                ' GetColumnByName is then given.
                If column.Name.ToUpper = selText Then

                    selText = column.InternalName.ToString()
                End If
            Next
        End If

        Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(BaseUserRoleTable.GetColumnByName(selText))
        If sortItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then
            If Not BaseUserRoleTable.GetColumnByName(selText) Is Nothing Then
                Me.CurrentSortOrder.Reset()
            End If


            ' A GeoOrderBy is swapped for a plain OrderBy before the column is added.
            If TypeOf (Me.CurrentSortOrder) Is GeoOrderBy Then
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            ' The placeholder value adds no sort column, so choosing it leaves the order empty.
            If selText <> "--PLEASE_SELECT--" Then
                If Not BaseUserRoleTable.GetColumnByName(selText) Is Nothing Then
                    If substrArray(substrArray.Length - 1).Contains("ASC") = True Then

                        Me.CurrentSortOrder.Add(BaseUserRoleTable.GetColumnByName(selText), OrderByItem.OrderDir.Asc)
                    ElseIf substrArray(substrArray.Length - 1).Contains("DESC") = True Then
                        Me.CurrentSortOrder.Add(BaseUserRoleTable.GetColumnByName(selText), OrderByItem.OrderDir.Desc)
                    End If
                End If
            End If
        End If
        Me.DataChanged = True
    End Sub

    Public Property TotalRecords() As Integer
        Get
            ' -1 means not yet computed; the count is queried once and cached until the field is
            ' reset.
            If _TotalRecords < 0 Then
                ' Compute the total number of records.  Return the cached value.
                _TotalRecords = BaseUserRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If

            Return _TotalRecords
        End Get
        Set(ByVal Value As Integer)
            ' Setting the record count also sets the page count. Example: 23 records at page size
            ' 10 give 3 pages. With a page size of 0 or less the page count is left unchanged.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(System.Math.Ceiling(Ctype(Value, Double) / CDbl(Me.PageSize)))
            End If
            _TotalRecords = Value
        End Set
    End Property

    ''' <summary>
    ''' -1 is the "unknown" marker read by TotalRecords, TotalPages, LoadData and
    ''' BindPaginationControls.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    Public Property TotalPages() As Integer
        Get
            If _TotalPages < 0 Then
                Me.TotalPages = CInt(System.Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
            End If

            Return _TotalPages
        End Get
        Set(ByVal Value As Integer)
            _TotalPages = Value
        End Set
    End Property

    Protected _TotalPages As Integer = -1

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal Value As Boolean)
            _DisplayLastPage = Value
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

    ''' <summary>
    ''' Shadows Page with the application page type so its helpers can be called without casts.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

    Public Property DataSource() As UserRoleRecord()
        Get
            Return CType(Me._DataSource, UserRoleRecord())
        End Get
        Set(ByVal value As UserRoleRecord())
            Me._DataSource = value
        End Set
    End Property

    ' Properties to access the Control: Actions1
    Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
        Get
            ' Each access searches the control tree again and returns Nothing when the control is
            ' absent.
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
    ' Properties to access the Control: Filters1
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


    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
            ' A URL with "{" placeholders needs a checked row; without one a localized error is
            ' thrown.
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As UserRoleRecord = Nothing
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
            Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As UserRoleRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                ' includeSession False is passed on explicitly; True uses the overload's default.
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End If
        Return url
    End Function

    '
    ' Shared method to get the index number for the selected record
    '
    Overridable Function GetSelectedRecordIndex() As Integer
        Dim index As Integer = 0
        Dim recControl As UserRoleTableControlRow
        For Each recControl In Me.GetRecordControls()
            ' The index counts every row, hidden ones included; -1 means none is checked.
            If recControl.SelectRow1.Checked Then
                Return index
            End If
            index += 1
        Next
        Return -1
    End Function

    Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
        Dim selectedList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
        If selectedList.Length = 0 Then
            Return Nothing
        End If
        ' With several rows checked, the first in page order is used.
        Return selectedList(0)
    End Function

    Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()
        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As UserRoleTableControlRow
        For Each recControl In Me.GetRecordControls()
            If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                selectedList.Add(recControl)
            End If
        Next
        Return CType(selectedList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
    End Function

    Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
        ' An empty selection throws; the button handlers catch it and show the localized message
        ' as an alert.
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim recCtl As UserRoleTableControlRow

        For Each recCtl In recList
            ' With deferred deletion the row is only hidden and, if it exists in the database,
            ' recorded; the delete happens in SaveData. Otherwise it is deleted now and the table
            ' reloads.
            If deferDeletion Then
                If Not recCtl.IsNewRecord Then

                    AddToDeletedRecordIds(recCtl)
                End If
                recCtl.Visible = False

                ' Unchecked so the hidden row is not picked up again by later selection lookups.
                recCtl.SelectRow1.Checked = False
            Else

                recCtl.Delete()
                ' Setting the DataChanged to True results in performing a PostBack.
                ' Secondly, on PostBack the Data Save  the other changes.
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub

    Overridable Function GetRecordControls() As UserRoleTableControlRow()
        Dim recList As System.Collections.Generic.List(Of UserRoleTableControlRow) = New System.Collections.Generic.List(Of UserRoleTableControlRow)()
        Dim recControl As UserRoleTableControlRow
        ' Rows are returned in control-tree order, which matches repeater order.
        For Each ctl As System.Web.UI.Control In BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
            recControl = CType(ctl, UserRoleTableControlRow)
            recList.Add(recControl)
        Next

        Return recList.ToArray()
    End Function

End Class

#End Region

End Namespace
