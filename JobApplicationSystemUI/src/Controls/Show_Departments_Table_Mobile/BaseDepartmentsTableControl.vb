' Drives a mobile, infinitely scrolled list of department records. It restores filter, search and
' sort choices from session or view state, builds a where clause and sort order, and fetches one
' page of records. It then binds that page into its own slot of a nested repeater. A handler sets
' DataChanged or ResetData, PreRender sees the flag and reruns LoadData and DataBind, and DataBind
' pushes DataSource and the parallel UIData list into row controls, so the two lists must stay
' index-aligned. Pending deletions are kept as a bracketed id string, and the same search logic
' also feeds a type-ahead suggestion list.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports System.ComponentModel

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports NetReusables

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
	
#End Region

  
Namespace Controls.Show_Departments_Table_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' PageIndex, PageSize, DataChanged, ResetData, UIData, AddNewRecord and the session helpers are
''' not declared here, so they come from BaseApplicationTableControl and are shared state across
''' every method below.
''' </summary>
Public class BaseDepartmentsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Binds a delegate of the data-source delegate type to this control's EvaluateFormula, so
        ''' code holding only the delegate can evaluate formulas in this control's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ''' <summary>
        ''' Init runs before view state is loaded, so on postbacks LoadViewState later replaces the
        ''' sort order and page size set here; only the first request relies on the session values
        ''' read below.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
                ' saving order by selection
				
				' Setup the filter and search events.
                If Not Page.IsPostBack Then
                    ' The saved sort choice is added as a list item before being selected, so the
                    ' value exists in the list when it is selected; PopulateOrderSort later clears
                    ' and rebuilds the full list during DataBind.
                    Dim order As String = ""
                    If InSession(Me.OrderSort) Then
                        order = GetFromSession(Me.OrderSort)
                    End If
                    If order <> "" Then
                        Me.OrderSort.Items.Add(New ListItem(order, order))
                        Me.OrderSort.SelectedValue = order
                    End If
                End If
                If Not Page.IsPostBack Then
                    Dim name As String = ""
                    If InSession(Me.NameFilter) Then
                        name = GetFromSession(Me.NameFilter)
                    Else
                        ' With no saved filter, the Name query-string parameter seeds the filter,
                        ' so a link such as ?Name=Sales opens the list already filtered on that
                        ' name.
                        name = EvaluateFormula("URL(""Name"")")
                    End If
                    If name <> "" Then
                        Me.NameFilter.Items.Add(New ListItem(name, name))
                        Me.NameFilter.SelectedValue = name
                    End If
                End If
                If Not Page.IsPostBack Then
                    Dim searchText As String = ""
                    If InSession(Me.SearchText) Then
                        searchText = GetFromSession(Me.SearchText)
                    End If
                    If searchText <> "" Then
                        Me.SearchText.Text = searchText
                    End If
                End If
                ' The sort order is stored in session as XML; without it a fresh default
                ' OrderBy(true, false) is used, which the sort dropdown handler later fills with
                ' one column.
                If (InSession(Me, "Order_By")) Then
                    Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(true, false)
                End If
                ' Page size falls back to 20 when nothing is in session; a non-numeric session
                ' value would make CInt throw during Init.
                Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
        End Sub

        ''' <summary>
        ''' Event handlers added with AddHandler are not kept between requests, so every Load must
        ''' wire them again before postback events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		   ' Save the controls to session via javascript on textchanged and selectedindexchanged event for textbox and dropdown control respectively
             Me.SaveControlsToSession_Ajax()
		
                ' Setup the pagination events.
                
				AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
' The four pagination image buttons and the page-size button all route to handlers that only
' change PageIndex, PageSize or DisplayLastPage and set DataChanged; the actual reload happens in
' PreRender.
AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

                ' Setup the button events.
				
				Dim confirmMessage As String = ""
                confirmMessage = ""
' The new and menu buttons redirect away, while filter and search only flag DataChanged so
' PreRender rebuilds the where clause from the current control values.
AddHandler Me.NewButton.Click, AddressOf NewButton_Click

    AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click

    AddHandler Me.MenuButton.Button.Click, AddressOf MenuButton_Click

    AddHandler Me.SearchButton.Button.Click, AddressOf SearchButton_Click


                ' Setup the filter and search events.
                AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
' Changing either dropdown just flags DataChanged; OrderSort's handler also rewrites
' CurrentSortOrder first.
AddHandler Me.NameFilter.SelectedIndexChanged, AddressOf NameFilter_SelectedIndexChanged

        End Sub
		
		''' <summary>
        ''' This method gets called on every submit of the page/control. So it can be used as a place for common
        ''' code which gets invoked during page load on all submits of the page.
        ''' </summary>
        Public overridable Sub LoadData()
            ' Order matters here: join and where are built first, then PageIndex and PageSize are
            ' clamped, then records are fetched or rebuilt from the UI, and only then are new
            ' blank rows prepended by AddNewRecords.
            Try
            ' Compute the CompoundJoinFilter for enforcing the constraint dependencies

            Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()

            ' Create the Where clause from the various Search Keyword Fields.
                         Dim where As WhereClause = Me.CreateWhereClause()
            ' A where clause that reports RunQuery False short-circuits to an empty page with zero
            ' totals, still calling AddNewRecords so any requested blank rows appear.
            If where IsNot Nothing AndAlso not where.RunQuery
                DataSource = new DepartmentsRecord(){}
                AddNewRecords()
                _TotalRecords = 0
                _TotalPages = 0
                Exit Sub
            End If

            ' CreateOrderBy returns the live CurrentSortOrder object, so sort changes made by the
            ' dropdown handler apply here directly.
            Dim orderBy As OrderBy = Me.CreateOrderBy()

			Me.GetPageSize()

            ' Get the total number of records to be displayed.
            If (Me.DisplayLastPage)
                ' When jumping to the last page, an unknown total (below zero) triggers a count
                ' query. For example, 45 records with PageSize 20 gives Ceiling(2.25) = 3 pages
                ' and PageIndex 2; zero records gives PageIndex -1, which the next check clamps to
                ' 0.
                Dim recordCount As Integer = If (_TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), _TotalRecords)
                Dim totalPages As Integer = Math.Ceiling(recordCount / Me.PageSize)
                Me.PageIndex = totalPages-1
            End If

            ' Make sure we are within bounds.
			' The total pages can change depending on the page size
            If (Me.PageIndex < 0)
                ' PageIndex can be negative from the last-page arithmetic or from a page-size
                ' button entry of 0, so it is clamped before being used to fetch.
                Me.PageIndex = 0
            End If
            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If
           
            ' Added for AddNew records
            If (Me.AddNewRecord > 0)
                ' While adding new rows, existing rows are not reread from the database; each
                ' saved row's record is refreshed from its current UI values so unsaved edits
                ' survive, and its preserved UI data is kept at the same index.
                Dim arrList As ArrayList = New ArrayList
                For Each tempRecCtl As DepartmentsTableControlRow In Me.GetRecordControls()
                    If Not tempRecCtl.IsNewRecord Then
                        tempRecCtl.DataSource = tempRecCtl.GetRecord()
                        tempRecCtl.GetUIData()
                        arrList.Add(tempRecCtl.DataSource)
                        Me.UIData.Add(tempRecCtl.PreservedUIData())
                    End If
                Next
                ' Converts the untyped list back to a typed array because DataSource is a
                ' DepartmentsRecord array.
                Me.DataSource = CType(arrList.ToArray(GetType(DepartmentsRecord)),DepartmentsRecord())

            Else
                ' Load the data from the database.
                
                DataSource = Me.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
				' If the requested page holds no stored records (for example after Next past the
				' end), the method retries once with DisplayLastPage set; the second call cannot
				' recurse again because the flag is now True.
				If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso (Not Me.DisplayLastPage) Then
                    Me.DisplayLastPage = True
                    LoadData()
                    Return
                End If
			' Runs after DataSource is assigned on every path, which AddNewRecords needs because
			' it copies DataSource into a new list.
			Me.AddNewRecords()
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                ' The user sees one combined message, e.g. outer "Query failed" with inner
                ' "Timeout" becomes "Query failed InnerException: Timeout"; the new exception
                ' wraps the inner exception.
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
		End Sub
		
		#Region "GetRecords Method"

        ''' <summary>
        ''' The column list is created empty, so the table-level GetRecords is the path taken, with
        ''' paging read from this control's PageIndex and PageSize.
        ''' </summary>
        Public overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.DepartmentsRecord()
            
			Dim SelectedColumns As ColumnList
            SelectedColumns = New ColumnList

            If SelectedColumns.Count = 0 Then
                ' Improves performance because 1.all columns are not loaded for DetailLinks.
                ' Improves performance because 2.all columns are not loaded for LookupLabels.
                ' Improves performance because 3.all columns are not loaded for ForeignKeyCombos.
                Return JobApplicationSystem.Business.BaseDepartmentsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
			Dim t As DepartmentsTable = New DepartmentsTable 
            t.SelectedColumns.Clear() 
            t.SelectedColumns.AddRange(SelectedColumns) 
            
			orderBy.ExpandForeignKeyColums = False
            
			Dim recList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(recList.ToArray(GetType(JobApplicationSystem.Business.DepartmentsRecord)), JobApplicationSystem.Business.DepartmentsRecord())
        End Function

        ''' <summary>
        ''' Mirrors GetRecords: with an empty column list the count comes from the table-level
        ''' GetRecordCount using the same join and where clause.
        ''' </summary>
        Public overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where as BaseClasses.Data.WhereClause) As Integer
            
			Dim SelectedColumns As ColumnList
            SelectedColumns = New ColumnList

            If SelectedColumns.Count = 0 Then
                ' Improves performance because 1.all columns are not loaded for DetailLinks.
                ' Improves performance because 2.all columns are not loaded for LookupLabels.
                ' Improves performance because 3.all columns are not loaded for ForeignKeyCombos.
                Return JobApplicationSystem.Business.BaseDepartmentsTable.GetRecordCount(join, where)
            End If

            Dim t As DepartmentsTable = New DepartmentsTable
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(SelectedColumns)
            Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
			
        End Function

#End Region

#Region "DataBind Method"

        ''' <summary>
        ''' Binding assumes LoadData has already filled DataSource; when it is Nothing the method
        ''' stops after clearing session values, leaving rows, pagination and dropdowns unbound.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record.
            ' It also calls DataBind for any sub-controls on this control

            ' Call the PreDataBind method in the base class.
            Me.PreDataBind()

            ' For the pagination feature to work on the Inifinite Scrolling/Mobile Scrolling setup,
            ' the root Repeater needs to be bound on every call to the Repeater and not just on submits to the page
            If (PageIndex = 0) Then
                ' The base binding runs only for the first page, because later scroll pages bind
                ' into an already built outer repeater.
                MyBase.DataBind
            End If

            ' Perform any action necessary before the databinding process.
            ' Make sure that the records are loaded (note: the Load event is fired before the DataBind event).

            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Setup the pagination controls.
            BindPaginationControls()
            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            ' Without the outer repeater there is nowhere to place rows, so binding ends quietly.
            If rep Is Nothing Then Return

            ' Added to populate first 100 rows according when Infinite Scroll/Mobile Scroll is enabled
            Dim repInfinite As System.Web.UI.WebControls.Repeater
            ' The outer repeater gets placeholder items, at least 101 (0 To 100 is inclusive), only
            ' on the first page or for a page past its last item. Each item holds an inner
            ' repeater, and every later page binds into the slot at its PageIndex.
            If (Me.PageIndex = 0 OrElse Me.PageIndex >= rep.Items.Count) Then
                ' Placeholder count is Math.Max(100, PageIndex) + 1: PageIndex 0 gives 101 slots,
                ' and PageIndex 150 with 101 existing items rebuilds with 151 slots so
                ' rep.Items(150) exists below.
                Dim dArray = New List(Of Object)()
                For i As Integer = 0 To Math.Max(100, Me.PageIndex)
                    dArray.Add(New Object())
                Next
                rep.DataSource = dArray
                rep.DataBind()
            End If
            ' Each page's rows go into the inner repeater of the outer slot numbered by PageIndex,
            ' so page 3 fills slot 3 and earlier slots keep their rows.
            repInfinite = CType(MiscUtils.FindControlRecursively(rep.Items(Me.PageIndex), "DepartmentsTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
            repInfinite.DataSource = DataSource
            repInfinite.DataBind()

            Dim index As Integer = 0
            For Each repItem As System.Web.UI.WebControls.RepeaterItem In repInfinite.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As DepartmentsTableControlRow = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
                ' Row n takes DataSource(n) and, if present, UIData(n); AddNewRecords prepends to
                ' both lists in the same order so these indexes refer to the same row.
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows marked for deferred deletion stay in the tree but are hidden, and SaveData
                ' later deletes hidden-and-marked rows.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' Call the Set methods for each controls on the panel
            Me.SetNameFilter()
            Me.SetNameLabel()
            Me.SetOrderSort()
            Me.SetSearchText()
            Me.SetSortByLabel()
			
			Me.SetNewButton()
            Me.SetFilterButton()
            Me.SetMenuButton()
            Me.SetSearchButton()
            Me.SetFormulaControls()

		End Sub
		
		
		Public Overridable Sub SetFormulaControls()
		End Sub
		

#End Region

#Region "Formula Functions"

        Public Overridable Sub RegisterPostback()

 		End Sub

        ''' <summary>
        ''' Reuses the given evaluator or makes one, replaces all its variables with the supplied
        ''' ones, and evaluates with this control as caller; a Nothing result becomes an empty
        ''' string rather than Nothing.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' Clearing first means variables from an earlier call on a reused evaluator never leak
            ' into this evaluation.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each kv As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(kv.Key, kv.Value)
                Next
            End If
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim o As Object = e.Evaluate(formula)
            If o Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) Then
                ' A format string is applied only when the formula does not already call Format(,
                ' so "Format(x, ""c"")" with format "n2" is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then
                    Return BaseFormulaUtilsGEN.Format(o, format)
                End If
            End If
            Return o.ToString()
        End Function

		''' <summary>
		''' Every shorter overload forwards to the six-argument version, passing Nothing for any
		''' omitted data source, format, variables or evaluator.
		''' </summary>
		Public Overridable Function EvaluateFormula (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, true,  Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS,  Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, true,  Nothing)
        End Function
#End Region

#Region "Reset Control Method"

        ' This is a public method that will reset the control's state and reload the data.
        Public Overridable Sub ResetControl()
            ' Clears the visible filter, sort and search inputs, then reloads the sort order from
            ' session or the default, and returns to the first page; the data itself reloads only
            ' when something later flags it.
            Me.NameFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            ' Reset the sort orders
            Me.CurrentSortOrder.Reset()
            ' Reset empties the current sort object before it is replaced, so any other holder of
            ' that same object also sees it cleared.
            If (InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Only rewinds paging; filters and sort stay as they are.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub
#End Region

#Region "Pagination Bind Method"

        ''' <summary>
        ''' CurrentPage shows a one-based number, or "0" when the page holds no stored records.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for Pagination.

            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' A negative _TotalPages means the total has not been computed, so Last and Next stay
            ' enabled rather than forcing a count query here.
            If _TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            Else
                If _TotalPages = 0 Then
                    Me.Pagination.LastPage.Enabled = False
                Else
                    ' With known totals the buttons switch off on the final page, e.g. TotalPages
                    ' 3 and PageIndex 2 disables Last and Next; zero pages disables both.
                    Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = TotalPages - 1)
                End If
            End If

            If _TotalPages < 0
                Me.Pagination.NextPage.Enabled = True
            Else
                If _TotalPages = 0 Then
                    Me.Pagination.NextPage.Enabled = False
                Else
                    Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = TotalPages - 1)
                End If
            End If
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub

#End Region

#Region "Save Data Methods"

        ''' <summary>
        ''' Each row is either deleted (if its id is marked) or saved if visible; hidden rows that
        ''' are not marked are neither saved nor deleted.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from each row
            For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
                ' Check if the control is marked for deletion: then delete this record.
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next
            ' Both flags make PreRender reload from the database, and ResetData also makes
            ' AddNewRecords skip rebuilding new rows from the UI.
            Me.DataChanged = True
            ' Reset DataSource so that further postbacks to this page do not fetch values from the database
            ' but reconstruct from the viewstate
            Me.ResetData = True

            ' After a save every row counts as stored, so later passes treat none of them as new.
            For Each recCtl As DepartmentsTableControlRow In Me.GetRecordControls()
                recCtl.IsNewRecord = false
            Next

            ' The marked deletions have been carried out, so the id list is cleared.
            DeletedRecordIds = Nothing
        End Sub

#End Region

#Region "Create Where/Join/Order By Clause Methods"

		''' <summary>
		''' Returns an empty compound filter, so queries are restricted only by the where clause.
		''' </summary>
		Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
			Dim join As CompoundFilter = New CompoundFilter()
            
            Return join
		End Function

        ''' <summary>
        ''' Returns the current sort order object itself, not a copy, so whatever LoadData passes to
        ''' GetRecords reflects the latest dropdown choice.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            
            Return Me.CurrentSortOrder

        End Function

#End Region

#Region "CreateWhereClause Method"

        ' Create the Where clause from the various Search Keyword Fields.
        Public Overridable Function CreateWhereClause() As WhereClause
            
            ' Clears the inner filter on DepartmentsTable.Instance before building, so a filter
            ' left from an earlier clause does not combine with this one.
            DepartmentsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected column header filters.
			Dim useFallBack As Boolean = False
			
                ' An exact match on Name is added only when the dropdown holds a real selection;
                ' the value falls back to the session copy via GetSelectedValue.
                If MiscUtils.IsValueSelected(Me.NameFilter) Then
                    useFallBack = True
                    wc.iAND(JobApplicationSystem.Business.BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(Me.NameFilter, GetFromSession(Me.NameFilter)), false, false)
                End If
            
            
                ' The placeholder search hint counts as no search and is wiped. Otherwise ellipses
                ' left by a truncated suggestion are removed: "...sales dep..." loses the leading
                ' dots, then the trailing dots give "sales dep", then the loop walks back to the
                ' space at index 5 and keeps "sales", dropping the partial last word.
                If MiscUtils.IsValueSelected(Me.SearchText) Then
                    If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                        Me.SearchText.Text = ""
                    Else
                        If Me.SearchText.Text.StartsWith("...") Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                        End If

                        If Me.SearchText.Text.EndsWith("...") Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                            Dim index As Integer = Me.SearchText.Text.Length - 1
                            While (index > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(index)))
                                index = index - 1
                            End While

                            ' When no space is found (the loop stops at index 0) the text is kept
                            ' whole, so "salesdep..." becomes "salesdep".
                            If index > 0 Then
                                Me.SearchText.Text = Me.SearchText.Text.Substring(0, index)
                            End If
                        End If
                    End If
                    Dim selectedValue As String = MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText))

                    ' The check runs again because the trimming above may have emptied the box;
                    ' only then is a CONTAINS test on Name ANDed into the clause.
                    If MiscUtils.IsValueSelected(Me.SearchText) Then
                        Dim whereSearchText As WhereClause = New WhereClause()

                        Dim SelectedColumns As ColumnList = new ColumnList
                        SelectedColumns.Add(JobApplicationSystem.Business.BaseDepartmentsTable.Name, True)
                        For Each col As BaseColumn In SelectedColumns
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, MiscUtils.GetSelectedValue(Me.SearchText, GetFromSession(Me.SearchText)), True, False)
                        Next

                        wc.iAND(whereSearchText)
					End If
                End If
                Return wc
		End Function

        ''' <summary>
        ''' Used for type-ahead requests, where the dropdown is not posted, so the name filter is
        ''' read from session rather than from the control.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
            DepartmentsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
			' 2. See if a foreign key was passed, which would filter the data.
            ' 3. User selected search criteria.
            ' 4. User selected column header filters.
			Dim useFallBack As Boolean = False
			
			
			' Reads the page path that SaveControlsToSession_Ajax stored, and builds the filter's
			' session key from the session ID, that path and the NameFilter_Ajax suffix.
			Dim currentPageName As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
			
            Dim filterval_NameFilter As String = CType(HttpContext.Current.Session(HttpContext.Current.Session.SessionID + currentPageName + "NameFilter_Ajax"), String)
            If MiscUtils.IsValueSelected(filterval_NameFilter) Then
                useFallBack = True
                wc.iAND(JobApplicationSystem.Business.BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, filterval_NameFilter, false, false)
            End If
			
			
            ' 3. User selected search criteria.
            If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
                
                ' Applies the same ellipsis trimming as the other overload but to a local copy, so
                ' the typed text is unchanged; the result is also trimmed and skipped if it ends
                ' up empty.
                Dim modSearchText As String = searchText
                If searchText.StartsWith("...") Then
                    modSearchText = searchText.Substring(3, searchText.Length-3)
                End If

                If modSearchText.EndsWith("...") Then
                    modSearchText = modSearchText.Substring(0, modSearchText.Length-3)
                    Dim index As Integer = modSearchText.Length-1
                    While (index > 0 AndAlso Not Char.IsWhiteSpace(modSearchText.Chars(index)))
                        index = index - 1
                    End While

                    If index > 0 Then
                        modSearchText = modSearchText.Substring(0, index)
                    End If
                End If
                modSearchText = modSearchText.Trim

                If MiscUtils.IsValueSelected(modSearchText)
                    Dim whereSearchText As WhereClause = New WhereClause()
                    ' In word-start mode a row matches if Name starts with the text or contains
                    ' the separators string followed by the text; in any other mode a plain
                    ' CONTAINS is used.
                    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                        Dim SelectedColumns As ColumnList = new ColumnList
                        SelectedColumns.Add(JobApplicationSystem.Business.BaseDepartmentsTable.Name, True)
                        For Each col As BaseColumn In SelectedColumns
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.Starts_With, modSearchText, true, false)
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators + modSearchText, true, false)
                        Next
                    Else
                        Dim SelectedColumns As ColumnList = new ColumnList
                        SelectedColumns.Add(JobApplicationSystem.Business.BaseDepartmentsTable.Name, True)
                        For Each col As BaseColumn In SelectedColumns
                            whereSearchText.iOR(col, BaseFilter.ComparisonOperator.CONTAINS, modSearchText, true, false)
                        Next
                    End If

                    wc.iAND(whereSearchText)
                End If
            End If
            Return wc
		End Function


		''' <summary>
		''' Builds type-ahead suggestions: up to count records matching the prefix are formatted,
		''' each Name is cut by FormatSuggestions to a short snippet around the match, duplicates
		''' are dropped, and the snippets are returned sorted.
		''' </summary>
		Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim alist As New ArrayList
            Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
			Dim whereClause As New ArrayList
            ' A count of 0 means the default of 10 suggestions.
            If count = 0
                count = 10
            End If
            ' Passes word-start mode with the non-alphanumeric character class as separators, so
            ' the same separators drive both the query and the regex matching in
            ' FormatSuggestions.
            Dim wc As WhereClause = Me.CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
            Dim listOfRecords() As DepartmentsRecord = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecords(join, wc, Nothing, 0, count, count)
			Dim rec As DepartmentsRecord = Nothing
            For Each rec In listOfRecords
                'Get the first searchable field 
                If alist.Count >= count Then
                    Exit For
                End If
				' Records whose formatted Name is Nothing are skipped. For full-text searchable
				' columns only the first non-excluded term of the prefix is matched.
				Dim formattedText As String = rec.Format(JobApplicationSystem.Business.BaseDepartmentsTable.Name)
				If formattedText IsNot Nothing Then
					Dim searchText As String = prefixText
					If JobApplicationSystem.Business.BaseDepartmentsTable.Name.IsFullTextSearchable
						Dim fullTextSearchParser As New FullTextExpression()
                				searchText = fullTextSearchParser.GetFirstNonExcludedTerm(searchText)
                 			End If
            				If Not String.IsNullOrEmpty(searchText) Then
            					' Both sides are uppercased in the current culture so the
            					' containment test ignores case; only matching names reach
            					' FormatSuggestions with a 20-character window centred on the
            					' match.
            					If formattedText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(searchText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
            						Dim isTextSanitized As Boolean = FormatSuggestions(searchText, formattedText, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", alist,JobApplicationSystem.Business.BaseDepartmentsTable.Name.IsFullTextSearchable)
            						' Max limit of string is 15, so we can ignore number of words and return from here
            						If (isTextSanitized) Then
                						Continue For
            						End If
            					End If
            				End If
				End If
            Next
            ''''SortedList
            alist.Sort()
            ' An empty list gives Dim returnValue(-1), an empty array, so callers get zero
            ' suggestions rather than Nothing.
            Dim returnValue(alist.Count() - 1) As String
            Array.Copy(alist.ToArray(), returnValue, alist.Count())
            Return returnValue
        End Function


        ''' <summary>
        ''' Same as the full version with HTML stripping turned off.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            FormatSuggestions = FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
        ''' <summary>
        ''' Returns True only when a new, non-empty snippet was added to resultList. It finds where
        ''' the prefix occurs, picks a window of at most columnLength characters by the display
        ''' mode, trims that window to the line holding the match, and skips text already in the
        ''' list.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            ' Stripping both strings keeps match positions consistent when the record text holds
            ' markup.
            If (stripHTML) Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Case-insensitive first occurrence of the prefix; -1 when absent.
            Dim matchedIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(
                                            prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim foundText As String = ""
            Dim foundResult As Boolean = false
            Dim bMatched As Boolean = false
            ' In word-start mode a match that is not at position 0 must follow a separator: the
            ' regex separator-plus-prefix moves matchedIndex to that separator, and when that
            ' character is not a space the \S* variant moves it further back to the start of the
            ' surrounding non-space run.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And (matchedIndex <> 0))
  	        Dim startPattern As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (startPattern.IsMatch(resultItem)) Then
                    matchedIndex = startPattern.Match(resultItem).Index
                    bMatched = True
  	    End If
                If (matchedIndex >= 0 AndAlso resultItem(matchedIndex).ToString <> " ")
                    Dim regStartPattern As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (regStartPattern.IsMatch(resultItem)) Then
                        matchedIndex = regStartPattern.Match(resultItem).Index
                        bMatched = True
  	        End If
                End If
            End If
            'if Word starting index is not zero then return

            If (matchedIndex = 0 or bMatched = True or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

                ' When the prefix is absent and no regex matched, matchedIndex stays -1 and
                ' bMatched False, so in word-start mode the whole block is skipped and the method
                ' returns False.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim startPattern As New System.Text.RegularExpressions.Regex( "\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If( StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso startPattern.IsMatch(resultItem)) Then
                        matchedIndex = startPattern.Match(resultItem).Index
                        bMatched = True
                    End If
                    ' At-beginning mode shows text from the match onward. E.g. a 30-character item
                    ' with the match at 18 and columnLength 20 has 12 ≤ 20 left, so the tail from
                    ' 18 is returned; otherwise whole words from the match up to 20 characters are
                    ' taken.
                    If (Len(resultItem) - matchedIndex <= columnLength) Then
                        'Return whole string as substring incase substring is less than requested substring of given length
                        If (matchedIndex = 0) Then
                            foundText = resultItem
                        Else
                            foundText = resultItem.Substring(matchedIndex)
                        End If
                    Else
                        foundText = StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex, matchedIndex + columnLength, StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Middle mode centres the window: with columnLength 20, expectedMatch is 10. A
                    ' 40-character item matched at 5 takes the first 20 characters; matched at 32
                    ' (only 8 left) takes the last 20 backwards; matched at 15 takes roughly 5 to
                    ' 25 in both directions.
                    Dim expectedMatch As Integer = columnLength / 2
                    If (Len(resultItem) <= columnLength) Then
                        'Return whole string as substring incase substring is less than requested substring of given length
                        foundText = resultItem
                    ElseIf (matchedIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - matchedIndex) < expectedMatch) Then
                        ' it means matched string last in result string hence traverse in reverse direction
                        foundText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf matchedIndex <= expectedMatch Then
                        ' first Found
                        foundText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        foundText = StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex - expectedMatch, matchedIndex - expectedMatch + columnLength, StringUtils.Direction.BOTH)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then


                    ' End mode finds the prefix again from matchedIndex, moves to the first
                    ' whitespace after it (or the string end), and shows up to columnLength
                    ' characters ending there, e.g. an end at 12 with columnLength 20 returns the
                    ' first 12 characters.
                    Dim RegAnySpace As New System.Text.RegularExpressions.Regex( "\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchedIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchedIndex + 1) Else endOfMatch = matchedIndex + 1
                    If (RegAnySpace.IsMatch(resultItem, endOfMatch)) Then
                        matchedIndex = RegAnySpace.Match(resultItem, endOfMatch).Index
                    Else
                        matchedIndex = resultItem.Length
                    End If
                    If matchedIndex > Len(resultItem) Then
                        matchedIndex = Len(resultItem)
                    End If
                    If matchedIndex <= columnLength Then
                        'Return whole string as substring incase substring is less than requested substring of given length
                        foundText = resultItem.Substring(0, matchedIndex)
                    Else
                        foundText = StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex - columnLength, matchedIndex, StringUtils.Direction.Backward)
                    End If
                End If


                'It is possible that text contains multiline text so taking only first line
                Dim foundTextIndex As Integer = foundText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

                ' The chosen window may have cut the prefix off, in which case no suggestion is
                ' made from this item.
                If (foundTextIndex < 0) Then
                    Return False
                End If

                ' Keeps only the line holding the match: text after the first line break following
                ' the match is dropped.
                Dim regEndExpr As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                Dim startIndex As Integer = -1
                If regEndExpr.IsMatch(foundText, foundTextIndex) Then
                    startIndex = regEndExpr.Match(foundText, foundTextIndex).Index
                End If

                If startIndex > -1 Then

                    foundText = foundText.Substring(0, startIndex)
                End If


                ' Searching right-to-left from the match finds the last line break before it, and
                ' everything up to and including that break is removed.
                Dim regStartExpr As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)

                Dim lastIndex As Integer = -1

                If regStartExpr.IsMatch(foundText, foundTextIndex) Then
                    lastIndex = regStartExpr.Match(foundText, foundTextIndex).Index
                End If

                If lastIndex > -1 Then
                    foundText = foundText.Substring(lastIndex + regStartExpr.Match(foundText, foundTextIndex).Length)
                End If


                ' The list doubles as the duplicate check, so two records yielding the same
                ' snippet add one suggestion.
                If Not String.IsNullOrEmpty(foundText) Then
                    If Not resultList.Contains(foundText) Then
                        resultList.Add(foundText)
                        foundResult = True
                    End If
                End If

            End If
            Return foundResult

        End Function


#End Region

#Region "Get Page Size Method"
        
        Protected Overridable Sub GetPageSize()
            If Me.Pagination.PageSize.Text.Trim() <> "" Then
                Try
                    
                Catch ex As Exception
                End Try
            End If
        End Sub
#End Region
		
#Region "Add New Record Methods"

        ''' <summary>
        ''' Builds the rows to prepend: on a normal postback, visible rows still marked new are
        ''' rebuilt from their Name text with their preserved UI data; then AddNewRecord empty
        ''' records are added in front, and the counter is reset so they are added only once.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
			 ' Without the repeater there are no row controls to read, so nothing is prepended at
			 ' all, not even requested blank rows.
			 Dim rep As System.Web.UI.WebControls.Repeater=CType(MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
             If rep Is Nothing Then 
				         Return
             End If
                Dim recCtl As DepartmentsTableControlRow
                For Each recCtl In Me.GetRecordControls()

                    If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                        Dim rec As DepartmentsRecord = New DepartmentsRecord()


                        ' Only a non-empty Name is parsed into the new record; an empty box leaves
                        ' the field unset.
                        If recCtl.Name.Text <> "" Then
                            rec.Parse(recCtl.Name.Text, JobApplicationSystem.Business.BaseDepartmentsTable.Name)
                        End If
                        newUIDataList.Add(recCtl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            
            ' Inserting at 0 each time puts the blank rows first, e.g. AddNewRecord 2 with one
            ' rebuilt row gives blank, blank, rebuilt.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New DepartmentsRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' Requires DataSource to be set already; new records go in front of the loaded
                ' records.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
            End If

            ' Add the existing UI data.
            If newUIDataList.Count > 0 Then
                ' UIData gets the same entries at the same front positions, keeping UIData(n)
                ' paired with DataSource(n) in DataBind.
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub
#End Region

#Region "Delete Records Methods"
		
		''' <summary>
		''' Rows never stored have no id to delete, so they are ignored. Ids are kept as "[id]"
		''' joined by commas, e.g. ids 1 and 12 give "[1],[12]".
		''' </summary>
		Public Sub AddToDeletedRecordIds(ByVal rec As DepartmentsTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub


        ''' <summary>
        ''' Matching the bracketed form keeps id 2 from matching inside "[12]"; a Nothing or blank
        ''' list means nothing is marked.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As DepartmentsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function
		
		 Private _DeletedRecordIds As String
        ''' <summary>
        ''' Survives postbacks through view state and session via SaveViewState, LoadViewState and
        ''' SaveControlsToSession.
        ''' </summary>
        Public Property DeletedRecordIds() As String 
            Get 
                Return Me._DeletedRecordIds 
            End Get 
            Set (ByVal Value AS String) 
                Me._DeletedRecordIds = Value 
            End Set
        End Property

#End Region

#Region "Set Methods"

        Public Overridable Sub SetNameLabel()
 
        End Sub 

        Public Overridable Sub SetSortByLabel()
 
        End Sub 

        ''' <summary>
        ''' Rebuilds the sort dropdown and reselects the current value, falling back to the session
        ''' copy; 500 is passed as the item cap.
        ''' </summary>
        Public Overridable Sub SetOrderSort()
            PopulateOrderSort(MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 500)
        End Sub

        ''' <summary>
        ''' Rebuilds the name dropdown from distinct database values, keeping the current or session
        ''' selection.
        ''' </summary>
        Public Overridable Sub SetNameFilter()
            PopulateNameFilter(MiscUtils.GetSelectedValue(Me.NameFilter, GetFromSession(Me.NameFilter)), 500)
        End Sub

        Public Overridable Sub SetSearchText()
 
        End Sub

		
		
#End Region

#Region "Populate Fields"

        
        ''' <summary>
        ''' The sort list is fixed: a please-select entry plus ascending and descending for Image
        ''' and Name, with values like "Name Desc" that OrderSort_SelectedIndexChanged splits into
        ''' column and direction.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue as String, ByVal maxItems As Integer)
            ' Setup the OrderSort combobox.
            OrderSort.Items.Clear()
            OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
            OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
            OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Ascending}"), "Name Asc"))
            OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Name {Txt:Descending}"), "Name Desc"))
			Try
                MiscUtils.SetSelectedValue(OrderSort, selectedValue)
            
			Catch __ex as Exception
				   
            End Try
			' A selection failure is swallowed, and a selected value that is not among the items
			' is cleared rather than left dangling.
			If OrderSort.SelectedValue IsNot Nothing AndAlso OrderSort.Items.FindByValue(OrderSort.SelectedValue) Is Nothing Then OrderSort.SelectedValue = Nothing
                      
        End Sub
 
        
        ''' <summary>
        ''' Lists up to maxItems distinct Name values sorted ascending, after an "All" entry whose
        ''' value is --ANY--.
        ''' </summary>
        Protected Overridable Sub PopulateNameFilter(ByVal selectedValue as String, ByVal maxItems As Integer)
            ' Setup the NameFilter combobox.
            NameFilter.Items.Clear()
            ' Create the filter WHERE clause
            Dim wc As WhereClause = CreateWhereClause_NameFilter()
            ' Add the All item.
            NameFilter.Items.Insert(0, new ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            
            ' Setup the ORDER BY clause
            Dim OrderBy1 As OrderBy = New OrderBy(false, false)
            OrderBy1.Add(JobApplicationSystem.Business.BaseDepartmentsTable.Name, OrderByItem.OrderDir.Asc)

            Dim collection As String() = New String() { }
            ' No values are queried when the filter clause reports RunQuery False, leaving only
            ' the All entry.
            If wc.RunQuery Then
                ' Get the distinct values of the record
                collection = JobApplicationSystem.Business.BaseDepartmentsTable.GetValues(JobApplicationSystem.Business.BaseDepartmentsTable.Name, wc, OrderBy1, maxItems)
            End If
            Dim ItemsList As ArrayList = New ArrayList()
            For Each itemValue As String In collection
                Dim lstItem As ListItem 
                Dim formattedValue As String
                If JobApplicationSystem.Business.BaseDepartmentsTable.Name.IsColumnValueTypeBoolean()
                    formattedValue=itemValue
                Else
                    formattedValue = JobApplicationSystem.Business.BaseDepartmentsTable.Name.Format(itemValue)
                End If
                If IsNothing(formattedValue)
                    formattedValue = ""
                End If
                formattedValue=formattedValue.Trim
                ' Display text is trimmed and cut to 50 characters plus "...", while the item
                ' value keeps the full original.
                If formattedValue.Length > 50
                    formattedValue = formattedValue.Substring(0,50) + "..."
                End If
                ' When two values show the same text, both get an id suffix from their value (at
                ' most 38 characters), e.g. "Sales (ID Sales North)"; a third duplicate is caught
                ' through ItemsList because the first two no longer carry the plain text.
                lstItem = NameFilter.Items.FindByText(formattedValue)
                If Not IsNothing(lstItem)
                    ItemsList.Add(formattedValue)
                    'Special condition added to avoid ArgumentOutOfRangeException
                    If Not String.IsNullOrEmpty(lstItem.Value) Then
                        lstItem.Text = formattedValue + " (ID " + lstItem.Value.Substring(0,Math.Min(lstItem.Value.Length,38)) + ")"
                    End If
                End If
                Dim newLstItem As ListItem = new ListItem(formattedValue, itemValue)
                NameFilter.Items.Add(newLstItem)
                'Special condition added to avoid ArgumentOutOfRangeException
                If ItemsList.Contains(formattedValue) AndAlso Not String.IsNullOrEmpty(itemValue) Then
                    newLstItem.Text = formattedValue + " (ID " + itemValue.Substring(0,Math.Min(itemValue.Length,38)) + ")"
                End If
            Next
            Try
            
                MiscUtils.SetSelectedValue(NameFilter, selectedValue)
            Catch __ex as Exception
				   
            End Try
			' As with the sort list, an unknown selected value is cleared instead of being kept.
			If NameFilter.SelectedValue IsNot Nothing AndAlso NameFilter.Items.FindByValue(NameFilter.SelectedValue) Is Nothing Then NameFilter.SelectedValue = Nothing
                   
        End Sub

 		

        ' Create a where clause for the filter NameFilter.
        ' This function is called by the FillItems method to load the items
        ' in the NameFilter combobox.
        Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
            Dim useFallBack As Boolean = false
            ' Returns an empty clause, so the dropdown offers every Name value up to the item cap.
            Dim wc As WhereClause = New WhereClause()
                        Return wc
        End Function
 
		
#End Region

#Region "Events "
        ''' <summary>
        ''' Reloading happens here, after every click handler has run, inside one database
        ''' transaction that is always ended in Finally.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Data is reloaded only on a page refresh or when a handler set DataChanged or
                ' ResetData, and never when a handler already flagged an error, so its alert stays
                ' and the old rows remain.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data again and refresh the DataGridView
                    Me.LoadData()
                    Me.DataBind()
                End If

                
            Catch ex As Exception
                ' Load or bind failures become a browser alert instead of an error page.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
		
		
		''' <summary>
		''' Writes the filter, search, sort, paging and deletion state to session;
		''' ClearControlsFromSession removes the same keys, and DataBind calls it, so these values
		''' last for one later read.
		''' </summary>
		Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

            SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            SaveToSession(Me.NameFilter, Me.NameFilter.SelectedValue)
            SaveToSession(Me.SearchText, Me.SearchText.Text)
			
			If Not (Me.CurrentSortOrder Is Nothing) Then
                SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub
		
		''' <summary>
		''' Type-ahead callbacks read these values: the filter and search under fixed key names, and
		''' the page path under a plain session entry used to build the filter's key.
		''' </summary>
		Protected Sub SaveControlsToSession_Ajax()
		    
			' Save filter controls to values to session.

            SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            SaveToSession("NameFilter_Ajax", Me.NameFilter.SelectedValue)
            SaveToSession("SearchText_Ajax", Me.SearchText.Text)
			
			
			HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
			
			
        End Sub
        			
		
        ''' <summary>
        ''' Every key written by SaveControlsToSession is removed here, keeping the two lists in
        ''' step.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
            RemoveFromSession(Me.OrderSort)
            RemoveFromSession(Me.NameFilter)
            RemoveFromSession(Me.SearchText)
			
			RemoveFromSession(Me, "Order_By")
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")

            RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        
        ''' <summary>
        ''' Restores sort order, page index, page size and deletion marks saved by SaveViewState; an
        ''' empty saved sort falls back to the default OrderBy(true, false).
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("DepartmentsTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing _
                  AndAlso orderByStr.Trim <> ""
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
				
                  CurrentSortOrder = New OrderBy(true, false)
				  
            End If

            ' The pagination mode is read from the text of the pager's _Summary box; any other
            ' text leaves the mode empty and the page index is restored normally.
            Dim paginationObject As Control = Me.FindControl("Pagination")
            Dim paginationType As String = ""
            If (Not paginationObject Is Nothing)
               Dim paginationTypeControl As Control = paginationObject.FindControl("_Summary")
               If (Not paginationTypeControl Is Nothing) 
                  If(CType(paginationTypeControl,TextBox).Text.Equals("Infinite Pagination")) Then
                     paginationType = "Infinite Pagination"
                  End If
                  If(CType(paginationTypeControl,TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                     paginationType = "Infinite Pagination Mobile"
                  End If
               End If
            End If
            ' In plain infinite mode the page index is not restored. In mobile infinite mode, a
            ' request whose query string lacks InfiIframe starts again at page 0.
            If (Not paginationType.Equals("Infinite Pagination")) Then
                If (Not Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile")) Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndex As String = CType(ViewState("Page_Index"), String)

                If pageIndex IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndex)
                End If
				
            End If
			
			Dim pageSize As String = CType(ViewState("Page_Size"), String)

            If pageSize IsNot Nothing Then
                Me.PageSize = CInt(pageSize)
            End If

            ' Deletion marks made on earlier postbacks come back here, so hidden rows stay hidden
            ' until SaveData runs.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

        End Sub

        
        ''' <summary>
        ''' Values are placed in ViewState before the base call, so they are included in the state
        ''' the base returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If Not (Me.CurrentSortOrder Is Nothing) Then
                ViewState("DepartmentsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If


            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function
		
		
		Public Overridable Sub SetNewButton()
        End Sub
		Public Overridable Sub SetFilterButton()
        End Sub
		Public Overridable Sub SetMenuButton()
        End Sub
		Public Overridable Sub SetSearchButton()
        End Sub
		
		' event handler for LinkButton
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            ' Paging handlers only change state and flag DataChanged; any exception sets
            ' ErrorOnPage, which stops PreRender from reloading, and is shown as an alert.
            Try
							
                Me.PageIndex = 0
                Me.DataChanged = true
				
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
        ' event handler for LinkButton
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
							
                ' The last page is reached by setting a flag; LoadData then computes the index
                ' from the record count.
                Me.DisplayLastPage = True
                Me.DataChanged = true
				
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
        ' event handler for LinkButton
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
							
                ' No upper bound is checked here; if the next page is empty, LoadData falls back
                ' to the last page.
                Me.PageIndex = Me.PageIndex + 1
				Me.DataChanged = true
				
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
        ' event handler for LinkButton
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
				Me.DataChanged = true
				' The page index comes from the one-based number in CurrentPage, e.g. "3" gives 2;
				' non-numeric text throws and is reported as an alert.
				Me.PageSize = Me.Pagination.GetCurrentPageSize()
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
			
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
        ' event handler for LinkButton
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Try
							
                ' At page 0 nothing changes and no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = true
                End If
				
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
		' event handler for ImageButton
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
		
            ' The add page keeps the current RedirectStyle by appending it to the target URL.
            Dim url As String = "../Departments/Add-Departments-Mobile.aspx"
			If Page.Request("RedirectStyle") <> "" Then 
 url = url & "?RedirectStyle=" & Page.Request("RedirectStyle") 
			End If
			               
            Dim shouldRedirect As Boolean = True
            Dim eventArgument As String = ""
            Try
                
    DbUtils.StartTransaction
    
            ' The URL is passed first through this control's expression handling and then the
            ' page's, inside a transaction, before any redirect.
            url = ModifyRedirectUrl(url, eventArgument, True)
            url = Page.ModifyRedirectUrl(url, eventArgument, True)
            Catch ex As Exception
                ' On failure the transaction is rolled back and the redirect cancelled, so the
                ' user stays on the list with an alert.
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Page.ErrorOnPage = True

                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
                
            End Try
            ' Controls are flagged for saving to session before leaving, so filter and sort
            ' choices can be restored on return.
            If shouldRedirect Then
                Page.ShouldSaveControlsToSession = True
                                
                Page.Response.Redirect(url)
				
            End If
        End Sub
		' event handler for ImageButton
        Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
							
                ' Filtering needs no state change here, because CreateWhereClause reads the
                ' dropdown and search box when PreRender reloads.
                Me.DataChanged = true

			
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
		' event handler for ImageButton
        Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
		
            ' Same redirect flow as NewButton_Click, but to the start menu page.
            Dim url As String = "../Menu Panels/StartMobile.aspx"
			If Page.Request("RedirectStyle") <> "" Then 
 url = url & "?RedirectStyle=" & Page.Request("RedirectStyle") 
			End If
			               
            Dim shouldRedirect As Boolean = True
            Dim eventArgument As String = ""
            Try
                
    DbUtils.StartTransaction
    
            url = ModifyRedirectUrl(url, eventArgument, True)
            url = Page.ModifyRedirectUrl(url, eventArgument, True)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Page.ErrorOnPage = True

                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
                
            End Try
            If shouldRedirect Then
                Page.ShouldSaveControlsToSession = True
                                
                Page.Response.Redirect(url)
				
            End If
        End Sub
		' event handler for ImageButton
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
            Try
							
                ' Same as the filter button: the reload in PreRender rebuilds the clause from
                ' SearchText.
                Me.DataChanged = true

			
                
            Catch ex As Exception
				Me.Page.ErrorOnPage = True
				
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
				
            End Try
        End Sub
		
		' OrderBy Dropdown handler
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender as Object, ByVal args as EventArgs)
            
            ' A value like "Name Desc" becomes "NAME DESC", is split on spaces, and the last token
            ' is removed to give column "NAME"; a matching column's internal name then replaces it
            ' for lookup.
            Dim fullSortStr As String = Me.OrderSort.SelectedValue.ToUpper()
            Dim splitOrderStr As String()
            splitOrderStr = Split(fullSortStr, " ")
            Dim sortColumn As String = ""
            If (Not fullSortStr.Equals("")) Then
                sortColumn = fullSortStr.Replace(splitOrderStr(splitOrderStr.Length()-1), "").TrimEnd()
                Dim localeCol As BaseColumn  
                For Each localeCol In JobApplicationSystem.Business.BaseDepartmentsTable.GetColumns() 
                If (localeCol.Name.ToUpper = sortColumn)
                    sortColumn = localeCol.InternalName.ToString()
                End If
                Next
            End If
            
            ' A recognised column resets the current sort, so only one sort column applies at a
            ' time.
            Dim orderClause As OrderByItem = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.BaseDepartmentsTable.GetColumnByName(sortColumn))

            If orderClause Is Nothing Or Not IsNothing(Me.CurrentSortOrder.Items) Then
                If Not (JobApplicationSystem.Business.BaseDepartmentsTable.GetColumnByName(sortColumn)) Is Nothing Then
                    ' clear any sorting
                    Me.CurrentSortOrder.Reset()
                End If

                ' A geographic sort order is swapped for a plain default before the new column is
                ' added.
                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                    ' In case of a spatial query, we revert back to normal relational query
                    ' sorting.
                    Me.CurrentSortOrder = New OrderBy(true, false)
                End If

                ' The please-select entry leaves the sort empty; otherwise the last token decides
                ' the direction, and "DESC" does not contain "ASC", so the two tests cannot both
                ' match.
                If (fullSortStr <> "--PLEASE_SELECT--") Then
                    ' Now, add the new sort order.
                    If (Not IsNothing(JobApplicationSystem.Business.BaseDepartmentsTable.GetColumnByName(sortColumn))) Then
                       If (splitOrderStr(splitOrderStr.Length()-1).Contains("ASC")) Then
                           Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseDepartmentsTable.GetColumnByName(sortColumn), OrderByItem.OrderDir.Asc)
					   ElseIf (splitOrderStr(splitOrderStr.Length()-1).Contains("DESC")) Then
						   Me.CurrentSortOrder.Add(JobApplicationSystem.Business.BaseDepartmentsTable.GetColumnByName(sortColumn), OrderByItem.OrderDir.Desc)
                       End If
                    
                    End If

                End If
            End If
            
            Me.DataChanged = true
            
        End Sub


        ' ValueChanged event handler for ComboBoxEditor

        Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender as Object, ByVal args as EventArgs)
         
            ' The new selection is read by CreateWhereClause during the PreRender reload.
            Me.DataChanged = true
            
        End Sub

		
#End Region

#Region "Methods for Export "

	
#End Region

#Region "Helper Properties"

         ''' <summary>
         ''' Computed lazily: a negative value means unknown, so the page count is derived from
         ''' TotalRecords, e.g. 45 records with PageSize 20 gives Ceiling(2.25) = 3.
         ''' </summary>
         Public Property TotalPages() As Integer
                Get
                    If _TotalPages < 0 Then
                        Me.TotalPages = Math.Ceiling(Me.TotalRecords / Me.PageSize)
                    End If
                    Return Me._TotalPages
                End Get
                Set(ByVal value As Integer)
                    Me._TotalPages = value  
                End Set
         End Property
         ''' <summary>
         ''' Starts at -1 (unknown); LoadData writes 0 directly when the where clause is skipped.
         ''' </summary>
         Protected _TotalPages As Integer = -1
        
         ''' <summary>
         ''' Also lazy: a negative value triggers a count query with the current join and where
         ''' clause; setting it recomputes TotalPages when PageSize is positive.
         ''' </summary>
         Public Property TotalRecords() As Integer
                Get
                    If _TotalRecords < 0 Then
                        Me._TotalRecords = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                    End If
                    Return Me._TotalRecords
                End Get
                Set(ByVal value As Integer)
                    If Me.PageSize > 0 Then
                        Me.TotalPages = Math.Ceiling(value / Me.PageSize)
                    End If
                    Me._TotalRecords = value  
                End Set
         End Property
         
	' Field for holding total number of records.
         Protected _TotalRecords As Integer = -1

              
        ''' <summary>
        ''' Set by the Last button and by LoadData's empty-page fallback; LoadData turns it into a
        ''' concrete PageIndex.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get 
                Return Me._DisplayLastPage
            End Get
            Set (ByVal Value As Boolean)
                Me._DisplayLastPage = Value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean

		''' <summary>
		''' Starts as Nothing until Init, ResetControl or LoadViewState assigns a sort order.
		''' </summary>
		Private _CurrentSortOrder As OrderBy = CType(Nothing, OrderBy) 
        Public Property CurrentSortOrder() As OrderBy
            Get 
                Return Me._CurrentSortOrder 
            End Get 
            Set (ByVal value As OrderBy) 
                Me._CurrentSortOrder = Value 
            End Set 
        End Property 

		''' <summary>
		''' Stored in the base class's untyped data source field and cast back on read.
		''' </summary>
		Public Property DataSource() As JobApplicationSystem.Business.DepartmentsRecord()
             Get 
                 Return CType(Me._DataSource, JobApplicationSystem.Business.DepartmentsRecord())
             End Get 
             Set (ByVal value() As JobApplicationSystem.Business.DepartmentsRecord) 
                 Me._DataSource = value 
             End Set 
         End Property
	
		''' <summary>
		''' These properties search the control tree on every access rather than caching, so each
		''' returns Nothing when the named child is absent.
		''' </summary>
		Public ReadOnly Property FilterButton() As IThemeButtonMobile
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButtonMobile) 
            End Get 
        End Property
		
		Public ReadOnly Property MenuButton() As IThemeButtonMobile
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "MenuButton"), IThemeButtonMobile) 
            End Get 
        End Property
		
		Public ReadOnly Property NameFilter() As System.Web.UI.WebControls.DropDownList
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "NameFilter"), System.Web.UI.WebControls.DropDownList) 
            End Get 
        End Property
		
		Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal) 
            End Get 
        End Property
		
		Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton) 
            End Get 
        End Property
		
		Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList) 
            End Get 
        End Property
		
		''' <summary>
		''' The pager is found by its Pagination id, and LoadViewState looks for its _Summary child
		''' under the same id.
		''' </summary>
		Public ReadOnly Property Pagination() As IInfinitePaginationMobile
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IInfinitePaginationMobile) 
            End Get 
        End Property
		
		Public ReadOnly Property SearchButton() As IThemeButtonMobile
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), IThemeButtonMobile) 
            End Get 
        End Property
		
		Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox) 
            End Get 
        End Property
		
		Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label) 
            End Get 
        End Property
		
		Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get 
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal) 
            End Get 
        End Property
		
		
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Both overloads hand the URL to the page's expression evaluator with this control as
        ''' context.
        ''' </summary>
        Public overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
		
		Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' Only URLs whose parameters refer to this control are processed; a URL holding "{" then
        ''' needs a selected row and otherwise throws a localized no-record error; with no "{" and
        ''' no selection it is evaluated with a Nothing record.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
              Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

                If (needToProcess) Then
                Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As DepartmentsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If 
            Return url
        End Function
		
		''' <summary>
		''' Same as the three-argument version, except that includeSession False is passed on to
		''' leave session values out of the evaluation.
		''' </summary>
		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
              Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

                If (needToProcess) Then
                Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As DepartmentsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                If (includeSession) Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
                End If
                
            End If 
            Return url
        End Function	

        ' Returns the zero based index of the selected record (radio button) on the currently
        ' visible page of the DepartmentsTable table.
        Public Overridable Function GetSelectedRecordIndex() As Integer
            ' Counts rows in GetRecordControls order and returns the index of the first checked
            ' one, or -1 when none is checked.
            Dim counter As Integer = 0
            Dim recControl As DepartmentsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow.Checked Then
                    Return counter
                End If

                counter += 1
            Next 
            Return -1
        End Function

        ' Returns the currently selected record (radio button) as a DepartmentsTableControlRow object
        ' from the currently visible page (null if no page is selected).
        Public Overridable Function GetSelectedRecordControl() As DepartmentsTableControlRow
            ' Returns the first checked row or Nothing.
            Dim selectedList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
            If  selectedList.Length = 0 Then
                Return Nothing
            End If

            Return selectedList(0)
        End Function

        ' Returns an array of the currently selected records (checkbox) as DepartmentsTableControlRow objects
        ' from the currently visible page (null if no page is selected).
        Public Overridable Function GetSelectedRecordControls() As DepartmentsTableControlRow()
        
            ' Rows without a SelectRow are skipped; the result is an empty array, not Nothing,
            ' when nothing is checked.
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As DepartmentsTableControlRow 
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return CType(selectedList.ToArray(GetType(DepartmentsTableControlRow)),DepartmentsTableControlRow())
        End Function

        ' Deletes the currently selected records (radio button) from the DepartmentsTable table.
        public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            ' Throws a localized error when nothing is selected. With deferral, stored rows are
            ' marked and every selected row is hidden and unchecked until SaveData; without it
            ' each row is deleted now and a full reload is requested.
            Dim recList() As DepartmentsTableControlRow = Me.GetSelectedRecordControls()
            If  recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim recCtl As DepartmentsTableControlRow 
            For Each recCtl In recList
                If deferDeletion Then       
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    recCtl.Visible = False
				
					recCtl.SelectRow.Checked = False 
                    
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

        ' Create Set and Get Methods for each 1-1 related control on panel

        ' Get the Record Control by Passing Unique Record Id
        Public Overridable Function GetRecordControls() As DepartmentsTableControlRow ()
        
            ' Collects every row control with the row id anywhere beneath this control, including
            ' rows inside each page's inner repeater, in control-tree order.
            Dim recList As New Generic.List(Of DepartmentsTableControlRow)()
            Dim recControls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "DepartmentsTableControlRow")
            Dim recControl As DepartmentsTableControlRow
            For Each recControl In recControls
                recList.Add(recControl)
            Next
            Return recList.ToArray()
        End Function

        ''' <summary>
        ''' Shadows Page with the application page type so its members, such as ErrorOnPage and
        ''' transaction helpers, can be used without casts.
        ''' </summary>
        Shadows ReadOnly Property [Page]() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

#End Region


End Namespace
