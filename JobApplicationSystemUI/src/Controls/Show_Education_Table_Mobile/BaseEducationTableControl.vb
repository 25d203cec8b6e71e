' Drives a mobile list of education records that can be filtered by application and searched by
' school name, sorted from a drop-down, paged, and given autocomplete suggestions, row selection
' and deferred deletion. Init restores filters and the sort order from session on a first request,
' and Load pushes the filter values to session and wires the events. Click and change handlers
' then adjust the page index, sort or filters and set DataChanged. PreRender, inside a
' transaction, calls LoadData to query records and DataBind to fill one page slot of nested
' repeaters and rebuild the filter lists. Page index, page size, sort order and the bracketed
' deleted-id list travel between requests in view state and session state. Row controls found by
' ID are the shared unit for saving, deleting, selecting and rebuilding unsaved new rows.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Controls.Show_Education_Table_Mobile

Public Class BaseEducationTableControl
        Inherits BaseApplicationTableControl

    ''' <summary>
    ''' Points at the single-argument EvaluateFormula overload, so callers holding the delegate
    ''' evaluate against this control with no record, format or variables.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    ''' <summary>
    ''' Holds ids as "[id]" tokens joined by commas; it is written by AddToDeletedRecordIds and
    ''' cleared by SaveData.
    ''' </summary>
    Private _DeletedRecordIds As String
    ''' <summary>
    ''' -1 means the count has not been computed yet; the TotalRecords getter fills it lazily, and
    ''' LoadData sets it to 0 when the where clause says not to run the query.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    ''' <summary>
    ''' -1 means unknown, and BindPaginationControls then keeps Next and Last enabled; 0 means no
    ''' pages, and both are disabled.
    ''' </summary>
    Protected _TotalPages As Integer = -1
    ''' <summary>
    ''' When set, LoadData moves PageIndex to the last page computed from the record count instead
    ''' of using the stored index.
    ''' </summary>
    Protected _DisplayLastPage As Boolean
    Private _CurrentSortOrder As OrderBy = Nothing

#Region "Event Handlers"

    ' This event handler is invoked when the control is initialized
    Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Restored values are applied only on a first request; on postbacks the drop-downs and
        ' text box keep their posted state.
        If Not Page.IsPostBack Then

            Dim selectedValue As String = ""

            If (InSession(Me.OrderSort)) Then
                selectedValue = GetFromSession(Me.OrderSort)
            End If

            If Not selectedValue = "" Then
                ' The stored value is added as an item first, so it exists in the list when it is
                ' selected; PopulateOrderSort later rebuilds the list and reselects it.
                Dim item As New ListItem(selectedValue, selectedValue)
                Me.OrderSort.Items.Add(item)
                Me.OrderSort.SelectedValue = selectedValue
            End If

        End If

        If Not Page.IsPostBack Then

            Dim selectedValue As String = ""


            If (InSession(Me.ApplicationIDFilter)) Then
                selectedValue = GetFromSession(Me.ApplicationIDFilter)
            Else
                ' With nothing in session, the filter falls back to the ApplicationID query-string
                ' value through the URL formula, so a link can open the list already filtered.
                selectedValue = EvaluateFormula("URL(""ApplicationID"")")
            End If


            If Not selectedValue = "" Then
                Dim item As New ListItem(selectedValue, selectedValue)
                Me.ApplicationIDFilter.Items.Add(item)
                Me.ApplicationIDFilter.SelectedValue = selectedValue
            End If

        End If

        If Not Page.IsPostBack Then

            Dim searchValue As String = ""


            If (InSession(Me.SearchText)) Then
                searchValue = GetFromSession(Me.SearchText)
            End If


            If Not searchValue = "" Then
                Me.SearchText.Text = searchValue
            End If

        End If


        ' The sort order comes from the session as XML when present; otherwise a fresh OrderBy is
        ' created, and LoadViewState may replace it on postbacks.
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        ' Falls back to 20 rows per page when no page size was saved in session.
        Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "20"))

    End Sub

    ' This event handler is invoked when the control is loaded
    Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every load so the Ajax search overload of CreateWhereClause can read the current
        ' application filter and virtual path from session.
        SaveControlsToSession_Ajax()

        ' Setup the filter and search events.


        AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        Dim s As String = ""
        s = ""

        'Setup the button events.
        AddHandler Me.NewButton.Click, AddressOf NewButton_Click
        ' Dynamically added handlers are not kept between requests, so they are attached on every
        ' Load, before postback events fire.
        AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click
        AddHandler Me.MenuButton.Button.Click, AddressOf MenuButton_Click
        AddHandler Me.SearchButton.Button.Click, AddressOf SearchButton_Click


        ' The drop-downs raise SelectedIndexChanged only because these handlers are wired here;
        ' each handler just marks the data as changed.
        AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

        AddHandler Me.ApplicationIDFilter.SelectedIndexChanged, AddressOf ApplicationIDFilter_SelectedIndexChanged

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Fills DataSource for the current page, and PreRender follows it with DataBind. It builds the
    ''' join and where clause, resolves the page index and size, keeps rows from the UI when new
    ''' rows are pending, otherwise queries the database, and finally prepends new blank or unsaved
    ''' records.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database and assign the records to the DataSource property.
        Try


            Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
            Dim where As WhereClause = Me.CreateWhereClause()
            ' A where clause that asks not to run the query yields an empty record array and zero
            ' totals, so the pagination shows no pages.
            If where IsNot Nothing AndAlso Not where.RunQuery Then
                Dim recordList As ArrayList = New ArrayList(0)
                Me.DataSource = CType(recordList.ToArray(GetType(Business.EducationRecord)), Business.EducationRecord())
                Me.AddNewRecords()
                _TotalRecords = 0
                _TotalPages = 0
                Return
            End If
            Dim sortOrder As OrderBy = CreateOrderBy()


            ' Page size is otherwise taken as already set from session, view state or the
            ' page-size button.
            Me.GetPageSize()
            If (DisplayLastPage) Then
                ' The cached total is reused when known. For example, 45 records at 20 per page
                ' give Ceiling(2.25) = 3 pages, so PageIndex becomes 2; with 0 records maxPages is
                ' 0 and PageIndex becomes -1, which the next check clamps to 0.
                Dim recordCount As Integer = If(_TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
                Dim maxPages As Integer = CType(Math.Ceiling((CDbl(recordCount) / CDbl(Me.PageSize))), Integer)
                Me.PageIndex = maxPages - 1
            End If
            ' Negative indexes come from the last-page calculation or from the page-size button
            ' when the current page label reads "0".
            If (Me.PageIndex < 0) Then
                Me.PageIndex = 0
            End If
            If (Me.PageSize < 1) Then
                Me.PageSize = 1
            End If

            ' While new blank rows are being added, the existing rows are rebuilt from their
            ' controls instead of re-queried. Their typed values (GetUIData and PreservedUIData)
            ' then survive the rebind, and UIData stays aligned with DataSource by index.
            If (AddNewRecord > 0) Then
                Dim ar As ArrayList = New ArrayList
                For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
                    If (Not recCtl.IsNewRecord) Then
                        recCtl.DataSource = recCtl.GetRecord
                        recCtl.GetUIData()
                        ar.Add(recCtl.DataSource)
                        Me.UIData.Add(recCtl.PreservedUIData)
                    End If
                Next
                Me.DataSource = CType(ar.ToArray(GetType(Business.EducationRecord)), Business.EducationRecord())
            Else
                ' Only one page of records is fetched, using the join, filters and sort order
                ' assembled above.
                Me.DataSource = Me.GetRecords(join, where, sortOrder, Me.PageIndex, Me.PageSize)
            End If

            ' When a page past the end comes back empty, the method reruns once with
            ' DisplayLastPage set, which jumps to the last page; the second call does not recurse
            ' because the flag is now true.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not DisplayLastPage Then
                DisplayLastPage = True
                LoadData()
                Return
            End If

            ' Runs after the records are loaded so new rows are inserted at the front of the page.
            Me.AddNewRecords()

        Catch ex As Exception
            ' The rethrown exception joins the outer and inner messages into one string, so the
            ' alert raised in PreRender shows both.
            Dim appException As string = ex.Message
            If (ex.InnerException IsNot Nothing) Then
                appException &= " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(appException, ex.InnerException)
        End Try
    End Sub


    ''' <summary>
    ''' The ColumnList is created empty, so the call goes to the base table's GetRecords with the
    ''' control's current PageIndex and PageSize.
    ''' </summary>
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer ) As Business.EducationRecord()
        Dim selectColumns As ColumnList = New ColumnList()


        If(selectColumns.Count = 0) Then
            Return Business.BaseEducationTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        Else

    Dim tbl As Business.EducationTable = New Business.EducationTable()

  ' Add the selected columns.
  tbl.SelectedColumns.Clear()
  tbl.SelectedColumns.AddRange(selectColumns)

  orderBy.ExpandForeignKeyColums = False

  Dim recList As ArrayList =  tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
     Return CType(recList.ToArray( GetType(Business.EducationRecord)), Business.EducationRecord())
        End If
    End Function

    ''' <summary>
    ''' Counts records matching the same join and filters that GetRecords uses; LoadData uses it to
    ''' find the last page.
    ''' </summary>
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        Dim selectColumns As ColumnList = New ColumnList()


        If(selectColumns.Count = 0) Then
            Return Business.BaseEducationTable.GetRecordCount(join, where)
        Else

    Dim tbl As Business.EducationTable = New Business.EducationTable()

  ' Add the selected columns.
  tbl.SelectedColumns.Clear()
  tbl.SelectedColumns.AddRange(selectColumns)
  
  Return CType((tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)),Integer)

        End If
    End Function

    ' You can override this method to have more control over how the DataGrid is bound.
    Public Overrides Sub DataBind()
        ' DataBind method calls the LoadViewState method that restores the
        ' state of the records that were deleted.  So, the DeletedRecordIds property
        ' should be checked only after the DataBind method is called.
        If (Me.PageIndex = 0) Then
            ' The base DataBind runs only for the first page, as later infinite-scroll pages bind
            ' into their own slot without rebinding the whole control.
            MyBase.DataBind()
        End If

        ' Session copies of the filters and table state are removed once data is bound; Init reads
        ' them only on a later first request.
        Me.ClearControlsFromSession()
        ' The Databind method assigns the Business objects to the DataGrid.
        If (Me.DataSource Is Nothing) Then
            Return
        End If
        ' Runs before the rows bind, so every row's ApplicationID display can be served from the
        ' values fetched here.
        Me.PreFetchForeignKeyValues()
        ' Setup the pagination controls.
        BindPaginationControls()

        ' Without the outer repeater there is nowhere to place rows, so binding stops after the
        ' pagination controls are set.
        Dim tableRepeater As Repeater = CType(MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
        If(tableRepeater Is Nothing) Then
            Return
        End If

           ' Page 0, or a page past the last slot, builds the outer repeater with empty
           ' placeholders (rowIndex runs 0 to 100 inclusive, or to PageIndex when higher), one slot
           ' for each page that endless scrolling can load. Later pages reuse these slots and leave
           ' earlier pages bound.
           If (Me.PageIndex = 0 OrElse Me.PageIndex >= tableRepeater.Items.Count) Then
            ' Bind the repeater with the list of records to expand the UI.
            Dim rowList As List(Of Object) = new List(Of Object)
            Dim rowIndex As Integer = 0
            ' Builds Max(100, PageIndex) + 1 placeholder objects: 101 slots normally, or 151 when
            ' PageIndex is 150, so Items(PageIndex) below always exists.
            While (rowIndex <= Math.Max(100, Me.PageIndex))
                rowList.Add(New Object())
                rowIndex += 1
            End While
            tableRepeater.DataSource = rowList
            tableRepeater.DataBind()
        End If

        ' Bind the repeater with the list of records to expand the UI.
        Dim tRepeater As Repeater = CType(MiscUtils.FindControlRecursively(tableRepeater.Items(Me.PageIndex), "EducationTableControlRepeater1"), Repeater)
        ' Only the inner repeater inside the slot for the current page is bound, so rows already
        ' shown for earlier pages stay in place.
        tRepeater.DataSource = Me.DataSource
        tRepeater.DataBind()

        Dim index As Integer = 0
        For Each r As RepeaterItem In tRepeater.Items
            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recControl As EducationTableControlRow = CType(r.FindControl("EducationTableControlRow"), EducationTableControlRow)
            ' Rows and DataSource share an index, and UIData is aligned the same way by LoadData
            ' and AddNewRecords, so each row gets back the values it had before the rebind.
            recControl.DataSource = Me.DataSource(index)
            If (Me.UIData.Count > index) Then
                recControl.PreviousUIData = Me.UIData(index)
            End If
 
            recControl.DataBind()
            ' Rows queued for deletion stay in the tree but are hidden until SaveData deletes
            ' them.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index += 1
        Next


    ' Load data for each record and table UI control.


        Me.SetApplicationIDFilter()

        ' The filter and sort lists are repopulated after the rows bind, reselecting the value the
        ' user posted or the one saved in session.
        Me.SetApplicationIDLabel()

        Me.SetOrderSort()

        Me.SetSearchText()

        Me.SetSortByLabel()

    ' Setup Header and Footer Buttons
    Me.SetNewButton()
    Me.SetFilterButton()
    Me.SetMenuButton()
    Me.SetSearchButton()
         Me.SetFormulaControls()


    End Sub

    ''' <summary>
    ''' An empty hook called last in DataBind, for derived classes to set controls computed by
    ''' formulas.
    ''' </summary>
    Public Overridable Sub SetFormulaControls()

    End Sub

    ''' <summary>
    ''' Hands the ApplicationID column and every loaded record to Page.PregetDfkaRecords in one
    ''' call; it does nothing when there is no DataSource.
    ''' </summary>
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If
        Me.Page.PregetDfkaRecords(Business.EducationTable.ApplicationID, Me.DataSource)

    End Sub

    ''' <summary>
    ''' An empty hook called at the start of PreRender, before data is loaded.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub


    'This method is used for evaluating any formulae set in the designer. The object parameter represents the DataSource.
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' A caller may pass its own evaluator; otherwise a new one is made for this call.
            If e Is Nothing Then e = New FormulaEvaluator()
            ' Variables are cleared first, so a reused evaluator does not keep values from an
            ' earlier formula.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each varKeyValue As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(varKeyValue.Key, varKeyValue.Value)
                Next varKeyValue
            End If
            ' The record may be Nothing, as in the URL lookup done in Control_Init; CallingControl
            ' lets the formula resolve controls and page context through this table.
            e.DataSource = dataSourceForEvaluate
            'Pass in the calling control
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)
            ' A null result becomes an empty string, so callers such as Control_Init can test for
            ' "" without a null check.
            If result Is Nothing Then
                Return ""
            ElseIf Not String.IsNullOrEmpty(format) AndAlso(String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function
        ''' <summary>
        ''' Each shorter overload forwards to the six-argument version, supplying True for includeDS
        ''' and Nothing for the missing format, variables or evaluator.
        ''' </summary>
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


    ' This method is called to reset the control's state.
    Public Overridable Sub ResetControl()
        ' Clears the filters, search text and sort, then reloads any sort saved in session and
        ' returns to the first page; it does not set DataChanged.
        Me.ApplicationIDFilter.ClearSelection()


        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = ""
        ' Reset empties the current order before it is replaced, which also affects any other
        ' holder of the same OrderBy object.
        Me.CurrentSortOrder.Reset()
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        Me.PageIndex = 0
    End Sub

    ''' <summary>
    ''' Only the page index is reset; filters and sort are kept.
    ''' </summary>
    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0
    End Sub

    ' Populate the UI controls using the DataSource.
    ' You can override this method in subclasses to bind additional controls to the DataSource.
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for Education_PageSize pagination.


        If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
            ' Shows a one-based page number, or "0" when the page has no created records; the
            ' page-size button reads this text back and subtracts one.
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString()

        ' Disable First and Previous buttons if the the first page is being displayed
        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

        ' Disable Next and Last buttons if the the last page is being displayed
        If (_TotalPages < 0)
            ' With an unknown page count (-1) Next and Last stay enabled; LoadData then falls back
            ' to the last page if a request runs past the end.
            Me.Pagination.LastPage.Enabled = True
        ElseIf (_TotalPages = 0)
            Me.Pagination.LastPage.Enabled = False
        Else
            ' For example, with TotalPages 3 the Last button is disabled only at PageIndex 2.
            Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If

        ' Disable Next and Last buttons if the the last page is being displayed
        If (_TotalPages < 0)
            Me.Pagination.NextPage.Enabled = True
        ElseIf (_TotalPages = 0)
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
        End If

        ' Previous follows the same rule as First: disabled on page index 0.
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub
    ' This method is called to save the control's state from the UI to the Business objects.
    ' If an error occurs in this method, the error is caught in the OnBubbleEvent() method.
    Public Overridable Sub SaveData()

        ' Loop through all rows in the table, set its DataSource and call DataBind().
        For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
            ' Rows queued in DeletedRecordIds are deleted; other visible rows are saved; hidden
            ' rows not queued are skipped.
            If (Me.InDeletedRecordIds(recCtl)) Then
                    recCtl.Delete()
            ElseIf (recCtl.Visible) Then
                    recCtl.SaveData() ' This eventually calls the Update, Insert, or Delete method of the Data.Business layer.
            End If
        Next
        ' These flags make PreRender reload and rebind the data after saving, and ResetData also
        ' stops AddNewRecords from carrying unsaved rows forward.
        Me.DataChanged = True
        Me.ResetData = True

        ' Runs after every row has saved, so rows inserted in this pass are no longer treated as
        ' new, and the deletion queue is emptied.
        For Each recCtl As EducationTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = false
       Next
       Me.DeletedRecordIds = Nothing
    End Sub

    ' Look for CompoundColumn in the table definition. If found, set the filter so that
    ' it returns the row with a valid record in the joined tablegroup.
    Public Overridable Function CreateCompoundJoinFilter() as CompoundFilter
        ' Returns an empty CompoundFilter, so queries, counts and autocomplete run without an
        ' extra join condition.
        Dim join As CompoundFilter = New CompoundFilter()

        return join
    End Function

    ''' <summary>
    ''' Returns the live CurrentSortOrder object, so OrderBy changes made later also reach the
    ''' query.
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
        ' ------------------------------------------------------------------------------
        ' Process sorting columns
        ' ------------------------------------------------------------------------------

        Return Me.CurrentSortOrder
    End Function

    ''' <summary>
    ''' Builds the filter for LoadData and TotalRecords from the application drop-down and the
    ''' search text box, combining the two with AND.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' The table's InnerFilter is cleared first, so no filter set earlier carries into this
        ' query.
        Business.EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim isFirstAdded As Boolean  = False

        ' Filtering by application happens only when a real value is selected, not the "--ANY--"
        ' item added by PopulateApplicationIDFilter.
        If (MiscUtils.IsValueSelected(Me.ApplicationIDFilter)) Then
            isFirstAdded = True


            ' The selected value is read from the drop-down, with the session copy passed as a
            ' fallback.
            wc.iAND(Business.EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.ApplicationIDFilter, GetFromSession(Me.ApplicationIDFilter)), false, False)
        End If

        If (MiscUtils.IsValueSelected(Me.SearchText)) Then
            ' The localized "search for..." placeholder is cleared from the box itself, so it is
            ' never searched for.
            If(Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                  Me.SearchText.Text = ""
            Else
                ' A leading "..." is removed from the text box itself, along with any trailing
                ' ellipsis handled below.
                If Me.SearchText.Text.StartsWith("...") Then
                    Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                End If

                ' A trailing "..." is removed along with the partial last word: "Lakeside State
                ' Col..." becomes "Lakeside State Col", the scan stops at the space at index 14,
                ' and the text becomes "Lakeside State". With no whitespace the scan reaches 0 and
                ' the text is kept.
                If Me.SearchText.Text.EndsWith("...") Then
                    Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                    Dim i As Integer = Me.SearchText.Text.Length - 1
                    While (i > 0) AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(i))
                        i = i - 1
                    End While
                    If i > 0 Then
                      Me.SearchText.Text = Me.SearchText.Text.Substring(0, i)
                    End If
                End If
              End If

              ' Read after the cleanup above, so the placeholder and ellipses are not part of the
              ' searched value.
              Dim searchValue As String = MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText))
              ' Checked again because the cleanup may have emptied the box.
              If (MiscUtils.IsValueSelected(Me.SearchText)) Then

                  Dim search As WhereClause = New WhereClause()
                  Dim searchColumns As ColumnList = New ColumnList
                  searchColumns.Add(Business.EducationTable.SchoolName, true)
                  For Each col As BaseColumn In searchColumns
                  ' Each listed column is ORed with a case-insensitive Contains; SchoolName is the
                  ' only column, and the group is then ANDed with the application filter.
                  search.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText)), True, False)
                  Next
                wc.iAND(search)
            End If
        End If
        Return wc
    End Function

    ''' <summary>
    ''' Builds the filter for autocompletion requests. The application filter is read from session
    ''' rather than from the control, and searchText is used only when fromSearchControl is
    ''' "SearchText".
    ''' </summary>
    Public  Overridable Function CreateWhereClause(searchText as string, fromSearchControl As String, AutoTypeAheadSearch as string, AutoTypeAheadWordSeparators as string) As WhereClause
        Business.EducationTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim isFirstAdded As Boolean  = False

        Dim selectedValue_Filter As String    
        ' The virtual path stored by SaveControlsToSession_Ajax on each Load is part of the
        ' session key read below.
        Dim appVirturalPath As String   = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

        ' The key joins the session id, that virtual path and the "ApplicationIDFilter_Ajax"
        ' suffix.
        selectedValue_Filter = CType(HttpContext.Current.Session( "" & HttpContext.Current.Session.SessionID & appVirturalPath & "ApplicationIDFilter_Ajax"), String)

        If (MiscUtils.IsValueSelected(selectedValue_Filter)) Then
            isFirstAdded = True


            wc.iAND(Business.EducationTable.ApplicationID, BaseFilter.ComparisonOperator.EqualsTo, selectedValue_Filter, false, False)
        End If

        ' Other source names leave only the application filter in place.
        If (MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" ) Then
              ' A leading "..." is removed from the value that is searched for, a trailing "..." with
              ' the partial word before it, and the value is then trimmed.
              Dim searchString As String = searchText

            If searchText.StartsWith("...") Then
                    searchString = searchText.Substring(3, searchText.Length - 3)
                End If

            If searchString.EndsWith("...") Then
                     searchString = searchString.Substring(0, searchString.Length - 3)
                        Dim i As Integer = searchString.Length - 1
                        While (i > 0) AndAlso Not Char.IsWhiteSpace(searchString.Chars(i))
                            i = i - 1
                        End While
                        If i > 0 Then
                          searchString = searchString.Substring(0, i)
                        End If
            End If
                    ' Trimmed last, so spaces left after removing the ellipsis and partial word do
                    ' not reach the query.
                    searchString = searchString.Trim

            If (MiscUtils.IsValueSelected(searchString) ) Then

                  Dim search As WhereClause = New WhereClause()

                    ' Word-start mode matches values that begin with the text, or that contain a
                    ' separator followed by the text.
                    If(StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) then

                                Dim searchColumns As ColumnList = New ColumnList
                                searchColumns.Add(Business.EducationTable.SchoolName, true)
                                For Each col As BaseColumn In searchColumns
                                        search.iOR(col, BaseFilter.ComparisonOperator.Starts_With, searchString , True, False)
                                        ' The separator string passed by the caller is put in
                                        ' front of the search value as given.
                                        search.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchString, True, False)
                                Next
                    Else
                                 Dim searchColumns As ColumnList = New ColumnList
                                searchColumns.Add(Business.EducationTable.SchoolName, true)
                                For Each col As BaseColumn In searchColumns
                                    search.iOR(col, BaseFilter.ComparisonOperator.Contains, searchString, True, False)
                                Next
                    End if
                wc.iAND(search)
            End If
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Returns sorted, de-duplicated suggestion strings for the search box, built from the
    ''' SchoolName of records that match prefixText in word-start mode.
    ''' </summary>
    Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
      Dim matchingList As New ArrayList
      Dim tmpList As New ArrayList

      Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
      Dim where As WhereClause
      If count = 0 Then
        ' A count of 0 becomes 10, which limits both the records fetched and the suggestions kept.
        count = 10  ' Some default that's not too big
      End If

        ' Word-start matching with the separator "[^a-zA-Z0-9]" is passed to both the query and
        ' FormatSuggestions.
        where = Me.CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

      ' Records are fetched unsorted from the first page, so the sort at the end sets the order
      ' shown.
      Dim matchingRecords As Business.EducationRecord() = Business.EducationTable.GetRecords(join, where, Nothing, 0, count, count)

      Dim matchingRecord As Business.EducationRecord = Nothing
      Dim itemString As String = ""
      'try to find nameCount number of matching records
      For Each matchingRecord In matchingRecords
        If matchingList.Count >= count Then
          Exit For
        Else
          itemString = matchingRecord.Format(Business.EducationTable.SchoolName)
          If Not itemString Is Nothing Then
            Dim s As String = prefixText
            ' For full-text columns the prefix is reduced to its first term that is not excluded,
            ' so the culture-aware containment check below compares against a term the column can
            ' match.
            If Business.EducationTable.SchoolName.IsFullTextSearchable Then
              Dim ft As FullTextExpression = New FullTextExpression()
              s = ft.GetFirstNonExcludedTerm(s)
            End If
            ' Records whose formatted name does not contain the term, ignoring case under the
            ' current culture, are skipped even though the query returned them.
            If Not String.IsNullOrEmpty(s) AndAlso itemString.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(s.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
              ' Each suggestion is cut to about 20 characters around the match; a duplicate is not
              ' added, so the list stays unique.
              Dim formatSuggestionsResult As Boolean = FormatSuggestions(s, itemString, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", matchingList, Business.EducationTable.SchoolName.IsFullTextSearchable)
              If formatSuggestionsResult Then
              End If
            End If
          End If
        End If
      Next matchingRecord

      ' Sorted with the default comparer; the copy into a String array keeps that order.
      matchingList.Sort()
      ' An empty list gives New String(-1) {}, a zero-length array, so the caller gets no
      ' suggestions and no error.
      Dim result() As String = New String(matchingList.Count - 1) {}
      Array.Copy(matchingList.ToArray(), result, matchingList.Count)
      Return result

    End Function

    ''' <summary>
    ''' Forwards with stripHTML False, so prefix and item are compared as given.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function


    ''' <summary>
    ''' Makes the display text for one match and adds it to resultList when it is non-empty and not
    ''' already there, returning True only when an item was added. Example: prefix "sta" in
    ''' "Lakeside State College" with word-start search finds " Sta" at offset 8 and shows a
    ''' 20-character window around it.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
      If stripHTML Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If
      Dim redex As Text.RegularExpressions.Regex
      ' Find offset
      Dim offset As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim subString As String = ""
      Dim regexMatch As Boolean = False
      Dim addedToList As Boolean = False
      ' In word-start mode the offset moves to a separator before the prefix, so a match inside a
      ' word does not count.
      If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not offset = 0) Then
        ' Search for a word in result item starting with prefix text
        Dim regexExpression As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (regexExpression.IsMatch(resultItem)) Then
          offset = regexExpression.Match(resultItem).Index
          regexMatch = True
        End If
        ' When the separator found is not a space, the offset moves back to the start of the run
        ' of non-space characters before it, for example the start of "(Sta" rather than the
        ' parenthesis.
        If offset >= 0 AndAlso Not resultItem.Chars(offset).ToString() = " " Then
          Dim regexExpression2 As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
          If (regexExpression2.IsMatch(resultItem)) Then
            offset = regexExpression2.Match(resultItem).Index
            regexMatch = True
          End If
        End If
      End If
      ' Items with no word-start match are dropped unless the match is at position 0 or the mode
      ' is "anywhereinstring".
      If (offset = 0 Or regexMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
        ' Determine AutoTypeAheadDisplayFoundText, if the text is at beginning of the search item, extract starting from there
        If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
          ' In anywhere mode the offset moves back to the start of the word holding the match, so
          ' the shown text starts on a word.
          Dim regexExpression As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\S*" & Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
          If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexExpression.IsMatch(resultItem)) Then
            offset = regexExpression.Match(resultItem).Index
            regexMatch = True
          End If
          ' The text from the offset is used as is when it fits in columnLength; otherwise
          ' StringUtils trims it to whole words in a window of that length.
          If Len(resultItem) - offset <= columnLength Then
            If offset = 0 Then
              subString = resultItem
            Else
              subString = resultItem.Substring(offset)
            End If
          Else
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, offset, offset + columnLength, StringUtils.Direction.Forward)
          End If
        ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
          ' Half the column width: 10 for 20. Short items are shown whole, matches near the end
          ' show the last columnLength characters, and matches within the first 10 characters show
          ' the start.
          Dim initialOffset As Integer = CType(columnLength / 2, Integer)
          If Len(resultItem) <= columnLength Then
            subString = resultItem
          ElseIf offset + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - offset < initialOffset Then
            ' This matches the end of the string
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
          Else
            ' Otherwise the window starts initialOffset characters before the match, so the match
            ' sits near its middle.
            If offset <= initialOffset Then
              subString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
            Else
              subString = StringUtils.GetSubstringWithWholeWords(resultItem, offset - initialOffset, offset - initialOffset + columnLength, StringUtils.Direction.Both)
            End If
          End If
        ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
          ' This mode ends the shown text at the first whitespace after the match.
          redex = New Text.RegularExpressions.Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(offset, 0), StringComparison.CurrentCultureIgnoreCase)
          ' For "Lakeside State College" with prefix "sta" and offset 8, the match is at 9 and
          ' ends at 12; the next whitespace is at 14, so the text becomes "Lakeside State".
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), offset + 1) Else endOfMatch = offset + 1
          If (redex.IsMatch(resultItem, endOfMatch)) Then
            offset = redex.Match(resultItem, endOfMatch).Index
          Else
            offset = resultItem.Length
          End If
          ' Reset the offset to include the previous column length of characters. 

          If (offset > Len(resultItem)) Then
            offset = Len(resultItem)
          End If

          ' Up to columnLength characters the text from the start is used; beyond that, a
          ' whole-word window ending at the offset.
          If offset <= columnLength Then
            subString = resultItem.Substring(0, offset)
          Else
            subString = StringUtils.GetSubstringWithWholeWords(resultItem, offset - columnLength, offset, StringUtils.Direction.Backward)
          End If
        End If
        ' Next remove any carriage return characters after the prefix is found
        Dim retOffset As Integer = subString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
        ' When trimming to whole words dropped the prefix, nothing is added and False is returned.
        If retOffset < 0 Then
          Return False
        End If
        ' The text is cut at the first line break after the match, so a multi-line value shows
        ' only the line holding it.
        Dim re As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim endIndex As Integer = -1
        If (re.IsMatch(subString, retOffset)) Then
          endIndex = re.Match(subString, retOffset).Index
        End If
        If endIndex > -1 Then
          subString = subString.Substring(0, endIndex)
        End If
        ' And before the prefix text
        Dim re1 As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
        ' Searching right to left from the match finds the last line break before it; the text
        ' after that break is kept.
        Dim startIndex As Integer = -1
        If (re1.IsMatch(subString, retOffset)) Then
          startIndex = re1.Match(subString, retOffset).Index
        End If
        If startIndex > -1 Then
          subString = subString.Substring(startIndex + re1.Match(subString, retOffset).Length)
        End If

        If Not String.IsNullOrEmpty(subString) Then
          ' Duplicates are skipped, and the method then returns False for them.
          If Not resultList.Contains(subString) Then
            resultList.Add(subString)
            addedToList = True
          End If
        End If
      End If
      Return addedToList
    End Function

    ' This helper method is used by the LoadData method.
    Protected Overridable Sub GetPageSize()
        ' A non-blank page-size box changes nothing here; PageSize keeps the value already set.
        If (Me.Pagination.PageSize.Text.Trim() <> "") Then
            Try

            Catch ex As Exception
                ' Handle any logic here if needed when the pageSize is not an integer.
            End Try
        End If
    End Sub    ' GetPageSize

    ' This helper method is used by the LoadData method.
    Protected Overridable Sub AddNewRecords()
        ' Prepends rows for LoadData. On a normal load it rebuilds unsaved new rows from the row
        ' controls; it then adds AddNewRecord blank records and resets that counter.
        Dim newRecordList As ArrayList = new ArrayList()
        Dim uiDataList As System.Collections.Generic.List(Of System.Collections.Hashtable)  = new System.Collections.Generic.List(Of System.Collections.Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If(Not Me.ResetData) Then
            ' Without the outer repeater the method returns before adding blank records and before
            ' resetting AddNewRecord.
            Dim tableRepeater As Repeater = CType(MiscUtils.FindControlRecursively(Me, "EducationTableControlRepeater"), Repeater)
            If(tableRepeater Is Nothing) Then
                return
            End If

        Dim recCtl As EducationTableControlRow() = Me.GetRecordControls()

            For Each recControl As EducationTableControlRow In recCtl
                ' Only visible rows still marked new are carried forward; hidden ones are dropped.
                If (recControl.Visible AndAlso recControl.IsNewRecord) Then
                    Dim rec As Business.EducationRecord = New Business.EducationRecord()

                    ' Only non-empty text boxes are parsed into the new record, so empty fields
                    ' keep the record's defaults.
                    If (recControl.ApplicationID.Text <> "") Then
                        rec.Parse(recControl.ApplicationID.Text, Business.EducationTable.ApplicationID)
                    End If
                    If (recControl.SchoolLocation.Text <> "") Then
                        rec.Parse(recControl.SchoolLocation.Text, Business.EducationTable.SchoolLocation)
                    End If
                    If (recControl.SchoolName.Text <> "") Then
                        rec.Parse(recControl.SchoolName.Text, Business.EducationTable.SchoolName)
                    End If
                    uiDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        Dim index As Integer = 0
        ' Each requested blank row goes to the front, matched with an empty Hashtable, so
        ' DataSource and UIData stay aligned.
        Dim  count As Integer = Me.AddNewRecord
        While(index<count)
            ' Create a new record and add it to the list.
            newRecordList.Insert(0, New Business.EducationRecord())
            uiDataList.Insert(0, New Hashtable())
            index=index+1
        End While
        ' Reset so the same blank rows are not added again on the next load.
        Me.AddNewRecord = 0
        ' Finally, add any new records to the DataSource.
        If (newRecordList.Count > 0) Then
            ' New and blank records go before the queried records, so they appear at the top of
            ' the page.
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)

            finalList.InsertRange(0,newRecordList)
            Me.DataSource = CType(finalList.ToArray(GetType(Business.EducationRecord)), Business.EducationRecord())
        End If

        If (uiDataList.Count > 0) Then
            ' UIData gets the same prefix as DataSource, keeping the index match DataBind relies
            ' on.
            Me.UIData.InsertRange(0,uiDataList)
        End If
    End Sub

    ''' <summary>
    ''' Queues a saved row for deletion on the next SaveData; new rows are ignored because they have
    ''' nothing in the database to delete.
    ''' </summary>
    Public Sub AddToDeletedRecordIds(ByVal rec As EducationTableControlRow)
        If(rec.IsNewRecord) Then
            Return
        End If

         ' A comma is added only after an existing entry, giving "[5]" and then "[5],[9]".
         If( Not Me.DeletedRecordIds Is Nothing andalso Me.DeletedRecordIds.Trim <> "") Then 
    Me.DeletedRecordIds &= ","
  end if

        ' Brackets mark where each id begins and ends, so the later search matches whole ids.
        Me.DeletedRecordIds &= "["  & rec.RecordUniqueId & "]"
    End Sub

    ''' <summary>
    ''' Because of the brackets, id 1 does not match "[12]"; an empty or null list means no row is
    ''' queued.
    ''' </summary>
    Protected Overridable Function InDeletedRecordIds(ByVal rec As EducationTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return false
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]")  >= 0
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Kept in view state and session so queued deletions survive postbacks until SaveData runs.
    ''' </summary>
    Public Property DeletedRecordIds() As String
        Get
            return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property

#End Region

#Region "Setting Focus"

    ''' <summary>
    ''' An empty hook called by DataBind for derived classes.
    ''' </summary>
    Public Overridable Sub SetApplicationIDLabel()

    End Sub

    Public Overridable Sub SetSortByLabel()

    End Sub

    Public Overridable Sub SetOrderSort()
        ' Rebuilds the sort list, keeping the posted choice or the session copy; 500 is passed as
        ' the item limit.
        Me.PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 500)
    End Sub

    Public Overridable Sub SetApplicationIDFilter()
        ' Rebuilds the application filter list, keeping the posted choice or the session copy,
        ' with at most 500 applications.
        Me.PopulateApplicationIDFilter(MiscUtils.GetSelectedValue(Me.ApplicationIDFilter, GetFromSession(Me.ApplicationIDFilter)), 500)
    End Sub

    Public Overridable Sub SetSearchText()

    End Sub


    ''' <summary>
    ''' Fills the sort drop-down with fixed choices whose values are "ColumnName Asc" or "ColumnName
    ''' Desc"; OrderSort_SelectedIndexChanged splits these values on the space.
    ''' </summary>
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

        ' Cleared first, so the choices are not added twice on repeated binds.
        Me.OrderSort.Items.Clear()
        ' Setup the list item.

        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Application {Txt:Ascending}"), "ApplicationID Asc"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Application {Txt:Descending}"), "ApplicationID Desc"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Ascending}"), "SchoolLocation Asc"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("School Location {Txt:Descending}"), "SchoolLocation Desc"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Ascending}"), "SchoolName Asc"))
        Me.OrderSort.Items.Add(new ListItem(Me.Page.ExpandResourceValue("School Name {Txt:Descending}"), "SchoolName Desc"))

        ' Errors while reselecting are ignored, so a stale value does not stop the page.
        Try ' Setting the value in a try/catch in case the value if removed from the DropDownList

            MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)

        Catch
        End Try

        ' A selection whose value is no longer in the list is cleared.
        If (Not Me.OrderSort.SelectedValue is Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing)

            Me.OrderSort.SelectedValue = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Fills the application drop-down with "All" (value "--ANY--") plus one item per application
    ''' record, fetched in pages of maxItems until the list holds maxItems items or the records run
    ''' out.
    ''' </summary>
    Protected Overridable Sub PopulateApplicationIDFilter(ByVal selectedValue As String, ByVal maxItems As Integer)
        Dim wc As WhereClause

        ' The list is cleared and rebuilt on each bind, so the items reflect the current
        ' applications.
        Me.ApplicationIDFilter.Items.Clear()
        wc = Me.CreateWhereClause_ApplicationIDFilter()

        ' Setup the list item for 'All'.

      Me.ApplicationIDFilter.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

        ' Setup the order by to populate the list.
      Dim sortOrder As OrderBy = new OrderBy(False, False)
      ' Applications are listed by last name, then first name.
      sortOrder.Add(Business.ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
      sortOrder.Add(Business.ApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)


        'The DBA mapping will bind the matching value from Foreign DataTable with the local mapped column.
        Dim DBAMappingCollection As new System.Collections.Generic.Dictionary(Of string, Object)

        Dim otherString As String = Me.Page.GetResourceValue("Txt:Other", "JobApplicationSystem")
        Dim fkValue As Business.ApplicationsRecord() = Nothing


        ' When the where clause says not to run the query, the list holds only "All".
        If(wc.RunQuery) Then
            Dim itemCount As Integer = 0
            Dim fkPageIndex As Integer = 0
            Dim evaluator As new FormulaEvaluator()
            Dim users As ArrayList = new ArrayList
            While (true)
                ' fkPageIndex moves forward after each batch, so a large table is read in pages of
                ' maxItems records.
                fkValue = Business.ApplicationsTable.GetRecords(wc, sortOrder, fkPageIndex, maxItems)
                Dim recCtl As BaseClasses.Data.BaseRecord

                For Each recCtl In fkValue
                    Dim text As String = Nothing
                    Dim value As String = Nothing

     		    'Stop after maxItems
                    If (CType(recCtl, Business.ApplicationsRecord).ID0Specified) Then
                        value = CType(recCtl, Business.ApplicationsRecord).ID0.ToString
                        ' Records whose value is already listed, and any past maxItems, are
                        ' skipped.
                        If(itemCount < maxItems AndAlso Me.ApplicationIDFilter.Items.FindByValue(value) Is Nothing) Then
                            Dim isExpandableFK as Boolean = Business.EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.EducationTable.ApplicationID)
                            ' When ApplicationID is an expandable foreign key set to "display as",
                            ' the label comes from GetDFKA.
                            If (isExpandableFK AndAlso Business.EducationTable.ApplicationID.IsApplyDisplayAs) Then
                                ' The Column has Apply Display As set, hence use the DFKA for display.
                                text = Business.EducationTable.GetDFKA(recCtl, Business.EducationTable.ApplicationID)
                            End If
                            ' Otherwise, or when GetDFKA gives nothing, the formatted ID0 is used;
                            ' a blank result falls back to the raw value.
                            If (Not isExpandableFK Or String.IsNullOrEmpty(text)) Then
                                text = recCtl.Format(Business.ApplicationsTable.ID0)
                            End If
                            If (text Is Nothing OrElse text.Trim = "") Then
                                text = value
                            End If

                            If IsNothing(text) Then
                                text = ""
                            End If

                            text = text.Trim()

                            ' Labels over 50 characters are cut to 50 and get "...", so a
                            ' 60-character name shows as 53 characters.
                            If text.Length > 50 Then
                                text = text.Substring(0, 50) & "..."
                            End If

                            ' When a label repeats, the existing item gets " (ID value)", using up
                            ' to the first 38 characters of its value, and the text is remembered.
                            Dim sameName as listItem = Me.ApplicationIDFilter.Items.FindByText(text)
                            If(Not IsNothing(sameName)) Then
                                users.add(text)
                                If(Not String.IsNullOrEmpty(sameName.Value)) Then
                                    sameName.Text = text & " (ID " & sameName.Value.Substring(0, Math.Min(sameName.Value.Length, 38)) & ")"
                                End If
                            End If

                            Dim NewListItem AS new ListItem(text,value)

                            Me.ApplicationIDFilter.Items.Add(NewListItem)

                            ' A new item whose text was seen before also gets its id, so both
                            ' duplicates can be told apart, for example "Smith (ID 12)" and "Smith
                            ' (ID 40)".
                            If(users.Contains(text) AndAlso Not String.IsNullOrEmpty(value)) Then
                                NewListItem.Text = text & " (ID " & value.Substring(0, Math.Min(value.Length, 38)) & ")"
                            End If
                            itemCount = itemCount + 1
                        End If

                    End If

                Next
                fkPageIndex = fkPageIndex + 1
                ' A batch shorter than maxItems means the records ran out; reaching maxItems items
                ' ends the loop as well.
                if fkValue.Length <> maxItems OrElse itemCount >= maxItems
                    Exit While
                End If
          End While
        End If


        ' Errors while reselecting are ignored, so a vanished application does not stop the page.
        Try ' Setting the value in a try/catch in case the value if removed from the DropDownList

            MiscUtils.SetSelectedValue(Me.ApplicationIDFilter, selectedValue)

        Catch
        End Try


        ' A selection no longer present in the rebuilt list is cleared, which shows all
        ' applications.
        If (Not Me.ApplicationIDFilter.SelectedValue is Nothing AndAlso Me.ApplicationIDFilter.Items.FindByValue(Me.ApplicationIDFilter.SelectedValue) Is Nothing)

            Me.ApplicationIDFilter.SelectedValue = Nothing
        End If
  End Sub

    ''' <summary>
    ''' Returns an empty clause, so every application record is eligible for the filter list.
    ''' </summary>
    Public Overridable Function CreateWhereClause_ApplicationIDFilter() As WhereClause
        Dim IsClauseAdded As Boolean = False

        Dim wc As WhereClause = new WhereClause()

        Return wc
    End Function

#End Region

#Region "Events Code"

    ''' <summary>
    ''' Reloads and rebinds inside a transaction when the page was refreshed or a handler set
    ''' DataChanged or ResetData, and skips this after an error earlier in the request.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
    ' The transaction is ended in Finally, even when loading or binding throws.
    DbUtils.StartTransaction()


            Me.RegisterPostback()

            ' Load and bind the data when it changed or the page was refreshed.
            If (Not Me.Page.ErrorOnPage) AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' LoadData runs first, as DataBind needs the DataSource and totals it prepares.
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors are shown to the user as a script alert rather than as a failed page.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
    DbUtils.EndTransaction()
        End Try

    End Sub

    ''' <summary>
    ''' Saves filters, search text, sort order, page index, page size and deleted ids to session;
    ''' Control_Init reads them back on the next first request.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
            SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)


        SaveToSession(Me.ApplicationIDFilter, Me.ApplicationIDFilter.SelectedValue)


        SaveToSession(Me.SearchText, Me.SearchText.Text)

        ' Save table control properties to the session.
        If(Not Me.CurrentSortOrder is Nothing) Then
            SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

        ' Deleted ids are saved too, so rows queued for deletion stay queued across the saved
        ' state.
        SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ''' <summary>
    ''' Added to separately save the controls values for ajax based filtering.
    ''' </summary>
    Protected Sub SaveControlsToSession_Ajax()

        ' Save filter controls to values to session.
            SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)


        ' Written under fixed names the Ajax where clause can find without access to these
        ' controls.
        SaveToSession("ApplicationIDFilter_Ajax", Me.ApplicationIDFilter.SelectedValue)

        SaveToSession("SearchText_Ajax", Me.SearchText.Text)

        ' The Ajax where clause uses this path as part of its session key.
        HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

    End Sub

    ''' <summary>
    ''' Removes everything SaveControlsToSession stored, so the values are applied only once;
    ''' DataBind calls this on each bind.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

      ' Clear filter controls values from the session.
            RemoveFromSession(Me.OrderSort)


        RemoveFromSession(Me.ApplicationIDFilter)


        RemoveFromSession(Me.SearchText)

        ' Clear table properties from the session.
        RemoveFromSession(Me, "Order_By")
        RemoveFromSession(Me, "Page_Index")
        RemoveFromSession(Me, "Page_Size")

        RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    ''' <summary>
    ''' Restores sort order, page index, page size and deleted ids from view state on postback, with
    ''' the page index handled according to the pagination type.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(ViewState("EducationTableControl_OrderBy"), String)


        ' An empty or missing entry yields a fresh OrderBy, replacing the one set in Control_Init.
        If (orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "") Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(CType(orderByStr, String))

        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If

  ' The pagination type is read from the Text of a "_Summary" text box inside the pagination
  ' control.
  Dim paginationControl As System.Web.UI.Control = Me.FindControl("Pagination")

        Dim paginationType As string = ""

        If (Not paginationControl Is nothing) Then
             Dim summary As System.Web.UI.Control = paginationControl.FindControl("_Summary")
            If(Not summary Is Nothing) Then
                If(CType(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")) Then
                    paginationType = "Infinite Pagination"
                End If
                If(CType(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                    paginationType = "Infinite Pagination Mobile"
                End If
            End If
        End If

        ' For "Infinite Pagination" the page index is not restored. For "Infinite Pagination
        ' Mobile" it restarts at 0 unless the query string contains "InfiIframe"; for other types
        ' the stored index is used.
        If Not paginationType.Equals("Infinite Pagination") Then
            If Not Page.ClientQueryString.Contains("InfiIframe") Then
                If paginationType.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
            End If

            
                    Dim pageIndexValue As String = CType(ViewState("Page_Index"), String)
                    If (pageIndexValue IsNot Nothing) Then
                        Me.PageIndex = CType(pageIndexValue, Integer)
                    End If 
        End If

        ' Page size from view state replaces the session value read in Control_Init.
        Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)


        If (pageSizeValue IsNot Nothing) Then
            Me.PageSize = CType(pageSizeValue, Integer)
        End If


        ' Restores the deletion queue, which InDeletedRecordIds and SaveData read later in the
        ' request.
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)


    End Sub

    ' Tell ASP.NET to save the state of the DataGrid on each successive trip 
    ' to the server.  The state is saved in the ViewState dictionary.
    Protected Overrides Function SaveViewState() As Object
        ' Save the CurrentSortOrder in the viewstate.
        If (Not Me.CurrentSortOrder Is Nothing) Then
            ' Written before the base SaveViewState runs, so the values are part of the state it
            ' returns.
            ViewState("EducationTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds


        ' Page index and size are stored as integers; LoadViewState converts them back through
        ' String.
        Return MyBase.SaveViewState()

    End Function

    ''' <summary>
    ''' Empty hooks that DataBind calls for derived classes to set button state.
    ''' </summary>
    Public Overridable Sub SetNewButton()
    End Sub

    Public Overridable Sub SetFilterButton()
    End Sub

    Public Overridable Sub SetMenuButton()
    End Sub

    Public Overridable Sub SetSearchButton()
    End Sub

    ''' <summary>
    ''' Each pagination handler only changes page state and sets DataChanged; PreRender does the
    ''' reload.
    ''' </summary>
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try


       Me.PageIndex = 0
       Me.DataChanged = True


      Catch ex As Exception
        ' Marking the page in error stops PreRender from reloading data this request.
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try


       ' The last page index is worked out in LoadData once the record count is known.
       Me.DisplayLastPage = True
       Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try


       ' No upper bound is checked here; if the next page is empty, LoadData falls back to the
       ' last page.
       Me.PageIndex += 1
       Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try


      Me.DataChanged = True
      ' The page label is one-based, so "3" gives index 2, and "0" (no records) gives -1, which
      ' LoadData clamps to 0.
      Me.PageSize = Me.Pagination.GetCurrentPageSize()
      Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try


        ' On the first page nothing changes and no reload is requested.
        If (Me.PageIndex > 0) Then
            Me.PageIndex -= 1
            Me.DataChanged = True
            End If
            Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    Dim url As String
    Dim isNavigateSuccess As Boolean

    ' The relative path of the add page is extended with the current RedirectStyle request value
    ' when one is present.
    url = "../Education/Add-Education-Mobile.aspx"

    ' The RedirectStyle request value is passed on, so the target page keeps the same style.
    If Not Me.Page.Request("RedirectStyle") = "" Then
               url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

    isNavigateSuccess = true
    Dim vStatusInfo As String = ""
    Try
    ' URL expressions are evaluated inside a transaction, so any record lookup they need runs
    ' within it.
    DbUtils.StartTransaction()
    url = Me.ModifyRedirectUrl(url, "", True)
    url = Me.Page.ModifyRedirectUrl(url, "", True)
       
    Catch ex As Exception
    ' On failure the transaction is rolled back and the redirect is cancelled, and the error is
    ' shown as an alert.
    Me.Page.RollBackTransaction(sender)
    isNavigateSuccess = False
    Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    DbUtils.EndTransaction()
    End Try
    


       ' The redirect happens after the transaction has ended in Finally;
       ' ShouldSaveControlsToSession asks the page to keep control values for the return trip.
       If isNavigateSuccess Then
           Me.Page.ShouldSaveControlsToSession = True
          Me.Page.Response.Redirect(url)
       End If
    End Sub

    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try


       Me.DataChanged = True


      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
    Dim url As String
    Dim isNavigateSuccess As Boolean

    ' Follows the same steps as NewButton_Click, but goes to the start menu page.
    url = "../Menu Panels/StartMobile.aspx"

    If Not Me.Page.Request("RedirectStyle") = "" Then
               url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

    isNavigateSuccess = true
    Dim vStatusInfo As String = ""
    Try
    DbUtils.StartTransaction()
    url = Me.ModifyRedirectUrl(url, "", True)
    url = Me.Page.ModifyRedirectUrl(url, "", True)
       
    Catch ex As Exception
    Me.Page.RollBackTransaction(sender)
    isNavigateSuccess = False
    Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
    DbUtils.EndTransaction()
    End Try
    


       If isNavigateSuccess Then
           Me.Page.ShouldSaveControlsToSession = True
          Me.Page.Response.Redirect(url)
       End If
    End Sub

    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        Try


       Me.DataChanged = True


      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    ''' <summary>
    ''' Turns a value such as "SchoolName Asc" into a sort: upper-casing gives "SCHOOLNAME ASC", the
    ''' last token "ASC" is removed, "SCHOOLNAME" is matched to a column name, and that column's
    ''' InternalName is looked up.
    ''' </summary>
    Protected Overridable Sub OrderSort_SelectedIndexChanged(sender As Object, args As EventArgs)

        Dim newSortString As String = Me.OrderSort.SelectedValue.ToUpper()
        ' Split on spaces; the last token is the direction.
        Dim Array() as String = Split(newSortString, " ")

        If(Not newSortString = "") Then
            ' For the "--PLEASE_SELECT--" placeholder the only token is removed, leaving an empty
            ' name.
            newSortString = newSortString.Replace(Array(Array.Length - 1), "").TrimEnd()

            ' The match ignores case, and the internal name replaces the display name because
            ' GetColumnByName is called with it.
            For Each col As BaseClasses.Data.BaseColumn in Business.EducationTable.GetColumns()
                 If col.Name.ToUpper() = newSortString Then
                    newSortString = col.InternalName.ToString()
                End if
            Next
        End If

        ' See if this column already exists in the current CurrentSortOrder object
        Dim sortItem As BaseClasses.Data.OrderByItem = Me.CurrentSortOrder.Find(Business.EducationTable.GetColumnByName(newSortString))

        ' The existing order is reset only when the name resolves to a column, so an unresolved
        ' choice leaves the current sort in place.
        If (sortItem Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing) Then
            ' if it doesn't already exist, destroy the current sort order...
            If( Not Business.EducationTable.GetColumnByName(newSortString) is Nothing ) Then
                Me.CurrentSortOrder.Reset()
            End If

            ' A geographic order is replaced by a plain OrderBy before a column is added.
            If(TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy) Then
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
            End If

            ' The placeholder and unresolved names add no sort column.
            If(Not newSortString = "--PLEASE_SELECT--" AndAlso Not Business.EducationTable.GetColumnByName(newSortString) is Nothing) Then

                 ' The direction comes from the last token: "ASC" sorts ascending, "DESC"
                 ' descending.
                 If(Array(Array.Length - 1).Contains("ASC")) Then
                     Me.CurrentSortOrder.Add(Business.EducationTable.GetColumnByName(newSortString), BaseClasses.Data.OrderByItem.OrderDir.Asc)
                 ElseIf(Array(Array.Length - 1).Contains("DESC")) Then
                     Me.CurrentSortOrder.Add(Business.EducationTable.GetColumnByName(newSortString), BaseClasses.Data.OrderByItem.OrderDir.Desc)
                 End If

            End If
        End If

        Me.DataChanged = True

    End Sub
    Protected Overridable Sub ApplicationIDFilter_SelectedIndexChanged(sender As Object, args As EventArgs)


         ' The new selection is read through CreateWhereClause when PreRender reloads.
         Me.DataChanged = True


    End Sub


#End Region

#Region "Properties"


    ''' <summary>
    ''' Counts matching records on first read using the current join and where clause, then caches
    ''' the result in _TotalRecords.
    ''' </summary>
    Public Property TotalRecords() As Integer
    Get
        If (_TotalRecords < 0)
        _TotalRecords = Business.EducationTable.GetRecordCount( CreateCompoundJoinFilter(), CreateWhereClause())
        End If
        Return _TotalRecords
    End Get
    Set
        ' Setting the total also sets TotalPages when PageSize is positive: 45 records at 20 per
        ' page give 3.
        If(Me.PageSize > 0)
            Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
        End If
        _TotalRecords= value
    End Set
    End Property

    ''' <summary>
    ''' Computed on first read from TotalRecords and PageSize, then cached; the cache lasts for the
    ''' current request.
    ''' </summary>
    Public Property TotalPages() As Integer
    Get
        If (_TotalPages < 0)
            Me.TotalPages =  CType(Math.Ceiling(CType((CType(Me.TotalRecords, Double) / CType(Me.PageSize, Double)), Double)), Integer)
        End If
        Return _TotalPages
    End Get
    Set
        _TotalPages= value
    End Set
    End Property
    Public Property DisplayLastPage() As Boolean
    Get
        Return _DisplayLastPage
    End Get
    Set
        _DisplayLastPage = value
    End Set
    End Property

    Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
    Get
        Return _CurrentSortOrder
    End Get
    Set
        _CurrentSortOrder = value
    End Set
    End Property

    ''' <summary>
    ''' Shadows the base DataSource, storing the array in the base _DataSource field and reading it
    ''' back as education records.
    ''' </summary>
    Public Shadows Property DataSource() As Business.EducationRecord()
        Get
            Return CType(Me._DataSource, Business.EducationRecord())
        End Get
        Set(ByVal Value As Business.EducationRecord())
            Me._DataSource = value
        End Set
    End Property

        ''' <summary>
        ''' Each control property searches the control tree by ID on every call and returns Nothing
        ''' when the ID is absent.
        ''' </summary>
        Public ReadOnly Property ApplicationIDFilter() As System.Web.UI.WebControls.DropDownList
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "ApplicationIDFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property ApplicationIDLabel() As System.Web.UI.WebControls.Literal
          Get
            return CType(MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), System.Web.UI.WebControls.Literal)
          End Get
        End Property

        Public ReadOnly Property FilterButton() As UI.IThemeButtonMobile
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), UI.IThemeButtonMobile)
            End Get
        End Property

        Public ReadOnly Property MenuButton() As UI.IThemeButtonMobile
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "MenuButton"), UI.IThemeButtonMobile)
            End Get
        End Property

        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
          Get
            return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
          End Get
        End Property

        Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        ''' <summary>
        ''' The pagination control is reached through its interface, which LoadData and the click
        ''' handlers use to read and set page numbers and sizes.
        ''' </summary>
        Public ReadOnly Property Pagination() As UI.IInfinitePaginationMobile
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), UI.IInfinitePaginationMobile)
            End Get
        End Property
        Public ReadOnly Property SearchButton() As UI.IThemeButtonMobile
            Get
                return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), UI.IThemeButtonMobile)
            End Get
        End Property
        Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
          Get
            return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
          End Get
        End Property
        Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
          Get
            return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label)
          End Get
        End Property
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
          Get
            return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
          End Get
        End Property


    ''' <summary>
    ''' Evaluates URL expressions through the page, passing this table so its selected row can
    ''' supply values.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl( url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

  End Function

  Public Overrides Overloads Function ModifyRedirectUrl( url As String, ByVal arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String

    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession )

  End Function


    ''' <summary>
    ''' Fills URL parameters addressed to this table from the first selected row's record. With no
    ''' row selected and a "{" in the URL it throws the localized no-record error; otherwise an
    ''' unmatched URL is returned unchanged.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions( url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

    Dim needToProcess As boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then
    Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
    ' Without a "{" there is nothing to fill, so a missing selection is allowed and rec stays
    ' Nothing.
    If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0
  ' Localization.
        Throw New Exception( Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem")  )
    End If
    Dim rec As Business.EducationRecord = Nothing
    If Not recCtl Is Nothing Then
      rec = recCtl.GetRecord()
    End If
    Return EvaluateExpressions(url, arg, rec, bEncrypt )
    End If
    Return url
  End Function

   ''' <summary>
   ''' Same as the three-argument version, with includeSession choosing whether the session is used
   ''' when the expressions are evaluated.
   ''' </summary>
   Public Overrides Overloads Function EvaluateExpressions( url As String, ByVal arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String

    Dim needToProcess As boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then
    Dim recCtl As EducationTableControlRow = Me.GetSelectedRecordControl()
    If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0
  ' Localization.
        Throw New Exception( Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem")  )
    End If
    Dim rec As Business.EducationRecord = Nothing
    If Not recCtl Is Nothing Then
      rec = recCtl.GetRecord()
    End If
            ' True uses the four-argument overload, and False passes False as its fifth argument.
            If (includeSession) Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End If
        Return url
  End Function

  ''' <summary>
  ''' Returns the position of the first checked row among all row controls, or -1 when none is
  ''' checked.
  ''' </summary>
  Public Overridable Function GetSelectedRecordIndex() As Integer
    Dim recIndex As Integer = 0
    For Each recControl as EducationTableControlRow In Me.GetRecordControls()
      If(recControl.SelectRow.Checked)
        Return recIndex
      End If
      recIndex = recIndex + 1
    Next
    Return -1
  End Function

  ''' <summary>
  ''' Returns the first checked row, or Nothing when none is checked; EvaluateExpressions takes its
  ''' record from it.
  ''' </summary>
  Public Overridable Function GetSelectedRecordControl() As EducationTableControlRow
    Dim selectedList As EducationTableControlRow() = Me.GetSelectedRecordControls()
    If selectedList.Length = 0
      Return Nothing
    End If
    Return selectedList(0)
  End Function

  ''' <summary>
  ''' Rows without a SelectRow checkbox are skipped; the rest are returned in tree order.
  ''' </summary>
  Public Overridable Function GetSelectedRecordControls() As EducationTableControlRow()

    Dim recList As ArrayList = New ArrayList(25)
    For Each recControl as EducationTableControlRow In Me.GetRecordControls()
      If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
        recList.Add(recControl)
      End If
    Next
    Return CType(recList.ToArray(GetType(EducationTableControlRow)), EducationTableControlRow())

  End Function

  ''' <summary>
  ''' Throws the localized error when nothing is selected. Deferred deletion hides rows and queues
  ''' them for SaveData; otherwise each row is deleted at once and a full reload is requested.
  ''' </summary>
  Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    Dim recList As EducationTableControlRow() = Me.GetSelectedRecordControls()
    If recList.Length = 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
    End If
    For Each recCtl As EducationTableControlRow In recList
      ' Deferred rows are hidden and unchecked, so they are neither shown nor selected again
      ' before saving.
      If (deferDeletion) Then
        If (Not recCtl.IsNewRecord) Then
          AddToDeletedRecordIds(recCtl)
        End If
        recCtl.Visible = False
        recCtl.SelectRow.Checked = False
      Else
        ' Immediate deletion goes straight to the row; the flags below make PreRender requery.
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
  ''' Finds every control with the row ID anywhere under this table, across all page slots of the
  ''' outer repeater, in tree order.
  ''' </summary>
  Public Overridable Function GetRecordControls() As EducationTableControlRow()
    Dim recControls As System.Web.UI.Control() = MiscUtils.FindControlsRecursively(Me, "EducationTableControlRow")
    Dim recList As System.Collections.Generic.List(Of EducationTableControlRow)  = new System.Collections.Generic.List(Of EducationTableControlRow)()
    For Each ctl As System.Web.UI.Control in recControls
      recList.Add(CType(ctl, EducationTableControlRow))
    Next
    Return recList.ToArray()
  End Function


#End Region

#Region "Expand View State"


#End Region

#Region "Helper Properties"

    ''' <summary>
    ''' Shadows Page with the application's page type, so its members such as ErrorOnPage and
    ''' EvaluateExpressions can be called directly.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

End Namespace
