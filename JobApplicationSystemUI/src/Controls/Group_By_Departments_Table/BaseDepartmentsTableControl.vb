' Lists Departments records in a paged repeater with a multi-select name filter, a free-text
' search box, a sort dropdown, and export to Excel or CSV, PDF and Word. On a first request
' Control_Init restores the filter values, sort order and paging from session. On every request
' Control_Load wires the pager, toolbar buttons and list change events, and copies the filter
' values into session keys that the autocomplete where clause reads. Event handlers only change
' state such as PageIndex, CurrentSortOrder or DataChanged; Control_PreRender then runs LoadData
' followed by DataBind inside a transaction, so the query sees the final state of the request.
' Sort order, page index, page size and pending deletions survive postbacks through view state and
' are also mirrored into session.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI.WebControls

#End Region

Namespace Controls.Group_By_Departments_Table

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Base table control for the Departments rows. Derived classes customise it by overriding its
    ''' Overridable members. Rows are DepartmentsTableControlRow controls created by the
    ''' DepartmentsTableControlRepeater, and each row is bound to one DepartmentsRecord from
    ''' DataSource.
    ''' </summary>
    Public Class BaseDepartmentsTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

#End Region

#Region "Section 2: Use this section to define code that can be accessed from other modules of your application or from inherited classes."

#End Region

#Region "Section 3: Do not modify this section."

#End Region
#Region "Section 4: Use this section to define code for Page_Load, Page_Init, etc. Note: These event handlers execute in the following order: Page_Init, Page_Load. Recursively, on each control, Control_Init and Control_Load execute in the following order: Init(child to parent), Load(parent to child)."

        ''' <summary>
        ''' Delegate bound to this control's EvaluateFormula, for code that evaluates formulas
        ''' through a BaseClasses.Data.DataSource callback instead of calling the control directly.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

        ''' <summary>
        ''' Runs before Load and before any postback events, so the values restored here are already
        ''' in place when handlers and CreateWhereClause read the controls. Filter values are
        ''' restored only on a first (non-postback) request; on a postback the controls already hold
        ''' what the user submitted.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            ' Setup the filter and search events.
            If Not (Me.Page.IsPostBack) Then
                ' OrderSort is restored only from session. The stored value is added as a
                ' temporary list item so it can be selected now; PopulateOrderSort later rebuilds
                ' the list and reselects it during DataBind.
                Dim initVal As String = ""
                If (Me.InSession(Me.OrderSort)) Then
                    initVal = Me.GetFromSession(Me.OrderSort)
                End If
                ' A stored value equal to the search-box hint, either the literal "Search for" or
                ' the localized Txt:SearchForEllipsis text, is treated as empty so the placeholder
                ' never becomes a filter value.
                If BaseClasses.Utils.StringUtils.InvariantEquals(initVal, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(initVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    initVal = ""
                End If
                If Not (initVal = "") Then
                    Me.OrderSort.Items.Add(New ListItem(initVal, initVal))
                    Me.OrderSort.SelectedValue = initVal
                End If
            End If
            If (Not Me.Page.IsPostBack) Then
                Dim initVal As String = ""
                If (Me.InSession(Me.NameFilter)) Then
                    initVal = Me.GetFromSession(Me.NameFilter)
                Else
                    ' With nothing in session, the Name filter can be preset from the URL: a query
                    ' parameter Name=HR,Sales evaluates here to "HR,Sales" and preselects both
                    ' names.
                    initVal = Me.EvaluateFormula("URL(""Name"")")
                End If

                If BaseClasses.Utils.StringUtils.InvariantEquals(initVal, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(initVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    initVal = ""
                End If
                If Not (initVal = "") Then
                    ' Stored values are comma-joined with a leading comma (see
                    ' SaveControlsToSession), so ",HR,Sales" splits into "", "HR", "Sales". The
                    ' empty first piece is skipped while index is still 0, and the two names go
                    ' into items 0 and 1.
                    Dim arraryInitVal As String() = initVal.Split(","c)
                    Dim index As Integer = 0
                    For Each item As String In arraryInitVal
                        If Not (index = 0 AndAlso (item.ToString().Equals(""))) Then
                            Me.NameFilter.Items.Add(item)
                            Me.NameFilter.Items(index).Selected = True
                            index += 1
                        End If
                    Next

                    ' Marks every list item as selected, including any that were already in the
                    ' list before the restored values were added.
                    For Each listItem As ListItem In Me.NameFilter.Items
                        listItem.Selected = True
                    Next
                End If
            End If
            If (Me.Page.IsPostBack = False) Then
                Dim initVal As String = ""
                ' The search text comes only from session; the hint check below stops the
                ' placeholder text from being restored as a real search.
                If (Me.InSession(Me.SearchText)) Then
                    initVal = Me.GetFromSession(Me.SearchText)
                End If
                If BaseClasses.Utils.StringUtils.InvariantEquals(initVal, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(initVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    initVal = ""
                End If
                If Not (initVal = "") Then
                    Me.SearchText.Text = initVal
                End If
            End If
            ' Setup sorting events.
            If (Me.InSession(Me, "Order_By")) Then
                ' The sort order is serialized as XML in session under "Order_By". Without it, a
                ' new empty OrderBy is used, so rows come back in whatever order the query returns
                ' them.
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            ' Page size defaults to 10 and page index to 0 when nothing is stored. Both strings go
            ' through CInt, so a non-numeric stored value raises an error here.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        End Sub

        ''' <summary>
        ''' Runs on every request, after Init and before postback event handlers, so the handlers
        ''' attached here are in place when the clicked button's event is raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' Stores the current filter values under the Ajax session keys before anything else.
            ' The four-argument CreateWhereClause used by the search autocomplete reads them from
            ' session, because it runs without this control's state.
            Me.SaveControlsToSession_Ajax()
            Dim GeneratedJavascript As String
            ' Setup events for the pagination control.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Me.Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Me.Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Me.Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Me.Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Me.Pagination_PreviousPage_Click
            GeneratedJavascript = ""
            GeneratedJavascript = ""

            ' Attach the events.
            AddHandler Me.ExcelButton.Click, AddressOf Me.ExcelButton_Click
            AddHandler Me.ImportButton.Click, AddressOf Me.ImportButton_Click
            AddHandler Me.NewButton.Click, AddressOf Me.NewButton_Click
            AddHandler Me.PDFButton.Click, AddressOf Me.PDFButton_Click
            AddHandler Me.ResetButton.Click, AddressOf Me.ResetButton_Click
            AddHandler Me.SearchButton.Click, AddressOf Me.SearchButton_Click
            AddHandler Me.WordButton.Click, AddressOf Me.WordButton_Click
            AddHandler Me.ActionsButton.Button.Click, AddressOf Me.ActionsButton_Click
            AddHandler Me.FilterButton.Button.Click, AddressOf Me.FilterButton_Click
            AddHandler Me.FiltersButton.Button.Click, AddressOf Me.FiltersButton_Click
            AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf Me.OrderSort_SelectedIndexChanged
            AddHandler Me.NameFilter.SelectedIndexChanged, AddressOf Me.NameFilter_SelectedIndexChanged

            ' Registers a client startup script that calls setSearchBoxText with the localized
            ' hint text and the search box's client id, so the empty box shows the hint in the
            ' browser.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & SearchText.ClientID & """);", True)
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                ' Get all the filters that should be applied.
                ' Create a compound filter object and then add all the filters.
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' A where clause with RunQuery set to False means no query should run. The table
                ' is emptied, although unsaved new rows are still added, and the totals are set to
                ' 0 so BindPaginationControls disables Next and Last.
                If wc IsNot Nothing AndAlso wc.RunQuery = False Then
                    ' Initialize an empty array of records
                    Dim alist As ArrayList = New ArrayList(0)
                    ' Converting an empty ArrayList yields a zero-length DepartmentsRecord array
                    ' rather than Nothing, so DataBind still goes on to bind the pager and filter
                    ' controls.
                    Me.DataSource = DirectCast(alist.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    _TotalRecords = 0
                    _TotalPages = 0
                    Exit Sub
                End If

                ' Call OrderBy to determine the order - either use the order defined
                ' on the wizard page, or allow the user to click on the column heading
                ' to determine the order.
                Dim sortOrder As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' Get the total number of records to be displayed.
                If (Me.DisplayLastPage) Then
                    ' For the last page, the cached _TotalRecords is used when it is known (0 or
                    ' more); otherwise the rows are counted now. Example: 23 rows at page size 10
                    ' give Ceiling(2.3) = 3 pages, so PageIndex becomes 2. With 0 rows PageIndex
                    ' becomes -1 and is clamped just below.
                    Dim totalNumRecords As Integer = If((Me._TotalRecords < 0), Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    Dim pageCount As Integer = CInt(Math.Ceiling((totalNumRecords / Me.PageSize)))
                    Me.PageIndex = (pageCount - 1)
                End If
                ' Clamps the paging values so GetRecords never gets a negative page or a zero page
                ' size. PageSize can be 0 when it comes from a stored or posted value.
                If (Me.PageIndex < 0) Then
                    Me.PageIndex = 0
                End If
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
                End If

                ' When blank rows are being added, the existing rows are rebuilt from their
                ' controls instead of being reloaded from the database. Each row's GetUIData
                ' copies the typed values into its record, so unsaved edits survive the extra
                ' rows. New rows are skipped here because AddNewRecords collects them again from
                ' the repeater.
                If (Me.AddNewRecord > 0) Then
                    Dim recList As System.Collections.ArrayList = New System.Collections.ArrayList()
                    ' Create a new record if necessary.
                    For Each recControl As DepartmentsTableControlRow In Me.GetRecordControls
                        If Not recControl.IsNewRecord Then
                            ' The record is fetched first and then overwritten with the on-screen
                            ' values; without GetUIData the edits in the row would be lost on this
                            ' postback.
                            recControl.DataSource = recControl.GetRecord
                            recControl.GetUIData()
                            recList.Add(recControl.DataSource)
                            ' Add the non-visible UI data to the record's UIData property
                            Me.UIData.Add(recControl.PreservedUIData())

                        End If

                    Next
                    ' The rebuilt records replace DataSource in row order. UIData was filled in
                    ' the same order, so DataBind can pair record i with UIData(i).
                    Me.DataSource = DirectCast(recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
                Else
                    ' Get the records from the database
                    Dim recList() As DepartmentsRecord = Me.GetRecords(join, wc, sortOrder, Me.PageIndex, Me.PageSize)
                    ' Set the DataSource property which binds the records to this table control.
                    Me.DataSource = recList
                End If
                ' This code is added to allow the addition of new filtered records.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    ' If the current page is empty and we have not yet moved to the last page,
                    ' then display the last page.
                    Me.DisplayLastPage = True

                    ' Load data again with the last page displayed.
                    LoadData()
                    ' If the current page came back empty, for example after Next was clicked past
                    ' the end, LoadData has just been run again for the last page, and that run
                    ' already called AddNewRecords. Leaving here stops new rows from being added
                    ' twice. The recursion goes only one level deep because DisplayLastPage is now
                    ' True.
                    Exit Sub
                End If

                ' Add records to the list if needed.
                Me.AddNewRecords()
            Catch ex As Exception
                ' Report the error message to the end user
                Dim errorMessage As String = ex.Message
                ' The inner exception's message is appended to the outer one, so the alert raised
                ' by Control_PreRender shows both texts in a single string.
                If ex.InnerException IsNot Nothing Then
                    errorMessage &= " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(errorMessage, ex.InnerException)
            End Try
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Int32, ByVal pageSize As Int32) As DepartmentsRecord()
            ' The column list is created empty, so the query is handed to
            ' BaseDepartmentsTable.GetRecords with the control's PageIndex and PageSize. The
            ' SelectedColumns branch below applies only to a non-empty list.
            Dim selectedList As ColumnList = New BaseClasses.Data.ColumnList()
            If selectedList.Count = 0 Then
                Return BaseDepartmentsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            Dim tempTbl As DepartmentsTable = New DepartmentsTable()
            tempTbl.SelectedColumns.Clear()
            tempTbl.SelectedColumns.AddRange(selectedList)
            orderBy.ExpandForeignKeyColums = False

            Dim recList As ArrayList = tempTbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(recList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            ' Counts the rows that match the join and where clause without paging. LoadData uses
            ' the count to find the last page. An empty column list sends the count to
            ' BaseDepartmentsTable.GetRecordCount.
            Dim selectedList As ColumnList = New BaseClasses.Data.ColumnList()
            If selectedList.Count = 0 Then
                Return BaseDepartmentsTable.GetRecordCount(join, where)
            End If

            Dim tempTbl As DepartmentsTable = New DepartmentsTable()
            tempTbl.SelectedColumns.Clear()
            tempTbl.SelectedColumns.AddRange(selectedList)

            Return CInt(tempTbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from
            ' the database record. This is done by calling the DataBind method of
            ' each of the rows.

            ' The DataSource property has the list of records that will be used to populate the table.
            ' The rows to display are selected based on the CurrentPageIndex.

            MyBase.DataBind()

            ' After binding, the session copies of the filter, sort, paging and deleted-id values
            ' are removed. Control_Init reads those keys only on a first request, so they carry
            ' state forward only until the next bind.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If

            ' Bind the pagination controls.
            Me.BindPaginationControls()

            ' Call the RowDataBound method on each row control so that user code in the rows
            ' will be called.
            Dim row As DepartmentsTableControlRow
            Dim recordControls As DepartmentsTableControlRow()
            Dim recIndex As Integer

            ' The repeater is found by ID anywhere below this control. If it is missing, binding
            ' stops here, and the filter and button setup that follows is skipped too.
            Dim x As Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), Repeater)
            If x Is Nothing Then
                Exit Sub
            End If
            x.DataSource = Me.DataSource
            x.DataBind()
            recIndex = 0
            For Each repItem As RepeaterItem In x.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                row = CType(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
                ' The repeater was bound to the same array just above, so item recIndex
                ' corresponds to DataSource(recIndex). The row's own DataBind then fills its
                ' fields from that record.
                row.DataSource = Me.DataSource(recIndex)
                ' UIData holds entries only for rebuilt or newly added rows, which are always at
                ' the front of DataSource. The bounds check leaves rows loaded straight from the
                ' database without previous UI data.
                If Not Me.UIData.Count <= recIndex Then
                    row.PreviousUIData = Me.UIData(recIndex)
                End If
                DirectCast(row, BaseDepartmentsTableControlRow).DataBind()

                ' Hide the row if it was marked for deletion.
                row.Visible = Not Me.InDeletedRecordIds(row)

                recIndex += 1
            Next

            ' The filter, label and button setters run after the rows are bound. SetNameFilter and
            ' SetOrderSort rebuild their lists here, reselecting the values read from the control
            ' or from session before ClearControlsFromSession ran.
            Me.SetNameFilter()
            Me.SetNameLabel1()
            Me.SetOrderSort()
            Me.SetSearchText()
            Me.SetSortByLabel()
            Me.SetExcelButton()
            Me.SetImportButton()
            Me.SetNewButton()
            Me.SetPDFButton()
            Me.SetResetButton()
            Me.SetSearchButton()
            Me.SetWordButton()
            Me.SetActionsButton()
            Me.SetFilterButton()
            Me.SetFiltersButton()


            ' Only the first row that has an alternate row starts expanded. Every other row's
            ' alternate section is hidden, and its expand button gets the collapsed icon and hover
            ' images.
            Dim bSectionsExpanded As Boolean = True

            recordControls = Me.GetRecordControls()
            For recIndex = 0 To recordControls.Length - 1
                Dim altRow As Control = BaseClasses.Utils.MiscUtils.FindControlRecursively(recordControls(recIndex), "DepartmentsTableControlAltRow")
                If altRow IsNot Nothing Then
                    If (bSectionsExpanded AndAlso recIndex = 0) Then
                        altRow.Visible = True
                        ' The hover and mouse-out attributes swap between the normal and "_over"
                        ' images. They must name the same icon family as ImageUrl, or the button
                        ' would switch icons on hover.
                        recordControls(recIndex).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                        recordControls(recIndex).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
                        recordControls(recIndex).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
                    Else
                        altRow.Visible = False
                        recordControls(recIndex).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                        recordControls(recIndex).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
                        recordControls(recIndex).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
                    End If
                End If
            Next

            Me.SetFormulaControls()

            Me.SetFiltersButton()

        End Sub

        ' Setup formulas for each controls
        ' To customize the formulas, or provide the formulas for additional controls, override this method
        ' in Group-By-Departments-Table.aspx.vb file.
        Public Overridable Sub SetFormulaControls()
        End Sub

        ' Register the export buttons as full postback triggers.
        Public Overridable Sub RegisterPostback()
            ' The export buttons write a file straight into the response, so they are registered
            ' as full-postback triggers rather than partial updates. Called from Control_PreRender
            ' on every request.
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"))
            Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"))
        End Sub

#Region "Helper Functions"

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' Setup the FormulaEvaluator.
            If e Is Nothing Then
                ' Without a caller-supplied evaluator a new one is created for each call. A
                ' supplied one is reused, and its Variables are cleared first so values from an
                ' earlier evaluation cannot leak into this one.
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()

            If Not variables Is Nothing Then
                For Each variable As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(variable.Key, variable.Value)
                Next
            End If
            ' The evaluator sees the given record as its data source and this control as the
            ' caller. Formulas such as URL("Name") in Control_Init therefore run with no record.
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            ' Evaluate the formula.
            Dim obj As Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing yields an empty string rather than Nothing, so
            ' callers can assign the result straight to Text properties.
            If obj Is Nothing Then
                Return ""
            End If

            'format the string
            If Not String.IsNullOrEmpty(format) Then
                ' A format string is applied only when the formula does not already call Format(.
                ' So the format is applied to "Salary", while "Format(Salary, ...)" is returned as
                ' the evaluator produced it, avoiding a second formatting.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(obj, format)
                End If
            End If

            Return obj.ToString()
        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' The shorter overloads all funnel into the six-argument version. They fill in no
            ' format, no variables, includeDS True and a new evaluator wherever a value is
            ' omitted.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Same as the previous overload, with includeDS fixed to True and no evaluator.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Used when a caller wants to reuse its own FormulaEvaluator; the format is left empty, so
        ''' the raw ToString of the result is returned.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Evaluates without a record, letting the caller choose includeDS.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Evaluates a formula with no record, format or variables; used for label text and URL
        ''' parameters in this control.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

#End Region
#Region "User Interface"

#End Region

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub ResetControl()
            ' Clears the filters and search text, then restores the sort order from session if one
            ' is stored there, falling back to an unsorted OrderBy. The old order's Reset runs
            ' first because the stored one may not exist. PageIndex returns to 0 so the reset
            ' filters start from the first page.
            Me.NameFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.SearchText.Text = ""
            Me.CurrentSortOrder.Reset()
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Me.PageIndex = 0
        End Sub

        ''' <summary>
        ''' Used when only the paging should restart, for example after a filter change elsewhere,
        ''' leaving filters and sort intact.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub


        ''' <summary>
        ''' Called from DataBind once DataSource is set. The page box shows "0" when the page holds
        ''' no records and PageIndex + 1 otherwise; for example, PageIndex 2 shows "3".
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for DepartmentsTableControl pagination.

            Me.Pagination.CurrentPage.Text = If(DbUtils.GetCreatedRecords(Me.DataSource).Length > 0, (Me.PageIndex + 1).ToString(), "0")

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' First and Previous are disabled only on page 0.
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
            ' _TotalPages is -1 while the total is still unknown, so Last and Next stay enabled
            ' until a count exists. It is 0 when no query ran, which disables both. Otherwise they
            ' are disabled on the final page: with 3 pages, PageIndex 2 turns them off.
            If (Me._TotalPages < 0) Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If
            If (Me._TotalPages < 0) Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
            End If
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SaveData()
            ' Save records in the DepartmentsTableControlRow to the database.

            Dim rec As DepartmentsTableControlRow
            ' Rows queued in DeletedRecordIds are deleted from the database. The other rows are
            ' saved only if visible, so rows hidden by deferred deletion of a new record are
            ' neither saved nor deleted.
            For Each rec In Me.GetRecordControls()
                If Me.InDeletedRecordIds(rec) Then
                    rec.Delete()
                Else

                    If (rec.Visible) Then
                        rec.SaveData()
                    End If
                End If
            Next
            ' DataChanged and ResetData make Control_PreRender reload from the database. ResetData
            ' also stops AddNewRecords from harvesting the just-saved rows as new rows again.
            Me.DataChanged = True
            Me.ResetData = True
            For Each rec In Me.GetRecordControls()
                ' Every row is marked as saved, so a later AddToDeletedRecordIds will record them,
                ' and AddNewRecords will not treat them as new.
                rec.IsNewRecord = False
            Next
            ' The pending deletions have now been applied, so the list is cleared; SaveViewState
            ' will persist the empty value.
            Me.DeletedRecordIds = Nothing
        End Sub

        ' Create a filter to show only selected items
        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            ' Returns an empty join filter, so the queries apply only the where clause; override
            ' it to join or restrict by related tables.
            Dim join As New CompoundFilter()
            Return join
        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function CreateOrderBy() As OrderBy
            ' LoadData and the exports use the same sort, which OrderSort_SelectedIndexChanged and
            ' the view state keep up to date.
            Return Me.CurrentSortOrder
        End Function

        ''' Create a where clause for the filter panel and button area.
        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function CreateWhereClause() As WhereClause
            ' Clears any inner filter left on the shared DepartmentsTable instance before building
            ' a new clause, so an earlier restriction does not carry into this query.
            DepartmentsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim NameFilter_SelectionExists As Boolean = False
            Dim SearchText_SelectionExists As Boolean = False
            ' Code for the "Name" quick filter.
            If (MiscUtils.IsValueSelected(Me.NameFilter)) Then
                NameFilter_SelectionExists = True
                Dim selectedNotAllCount As Integer = 0
                For Each listItem As ListItem In Me.NameFilter.Items
                    If listItem.Selected Then
                        selectedNotAllCount += 1
                    End If
                Next
                Dim subOrWhereClause As WhereClause = New WhereClause()
                For Each li As ListItem In Me.NameFilter.Items
                    If li.Selected Then
                        ' The "--ANY--" and "--PLEASE_SELECT--" placeholders are deselected when
                        ' anything else is selected too. With "--ANY--" and "HR" selected the
                        ' count is 2, so only Name = 'HR' is added. A placeholder selected alone
                        ' stays selected.
                        If (li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--") Then
                            If (selectedNotAllCount > 1) Then
                                li.Selected = False
                            End If
                        End If
                    End If

                    If li.Selected Then
                        subOrWhereClause.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                    End If
                Next
                ' Wrapping the OR group as one AND term keeps it from combining with the search
                ' condition as (A OR B OR C AND D).
                wc.iAND(subOrWhereClause)
            End If
            ' Code for the "SearchText" search box.
            If (MiscUtils.IsValueSelected(Me.SearchText)) Then
                ' Tidies the search text before it is used. The hint text, or text that begins
                ' with it, becomes empty. A leading "..." is removed. A trailing "..." is removed
                ' and the text is then cut back to the last whitespace: "abc def..." becomes "abc
                ' def" and then "abc".
                If (Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    ' Remove default text from search box.
                    Me.SearchText.Text = ""
                ElseIf Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    Me.SearchText.Text = ""
                Else
                    If (Me.SearchText.Text.StartsWith("...")) Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(3, (Me.SearchText.Text.Length - 3))
                    End If
                    If (Me.SearchText.Text.EndsWith("...")) Then
                        Dim lastSpace As Integer

                        Me.SearchText.Text = Me.SearchText.Text.Substring(0, (Me.SearchText.Text.Length - 3))
                        lastSpace = (Me.SearchText.Text.Length - 1)
                        ' The scan stops at index 0, so text with no whitespace after its first
                        ' character keeps everything except the removed "...".
                        Do While (lastSpace > 0) AndAlso Not (Char.IsWhiteSpace(Me.SearchText.Text.Chars(lastSpace)))
                            lastSpace = (lastSpace - 1)
                        Loop
                        If (lastSpace > 0) Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, lastSpace)
                        End If
                    End If
                End If
                ' Setup the filter based on the values entered on the search bar.
                Dim searchClause As String = MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))
                ' Checked again because the tidying above may have emptied the box, in which case
                ' no search condition is added.
                If (MiscUtils.IsValueSelected(Me.SearchText)) Then
                    Dim search As WhereClause = New WhereClause()
                    ' Bind the TABLE.COLUMN's to be searched here..
                    Dim srchColumnList As ColumnList = New ColumnList()

                    srchColumnList.Add(BaseDepartmentsTable.Name, True)
                    ' Iterate over the columns to be searched and add them to WhereClause.
                    Dim srchColumn As BaseColumn
                    For Each srchColumn In srchColumnList
                        ' Each listed column gets a CONTAINS condition ORed into the search
                        ' clause. Only Name is listed, so the search matches names containing the
                        ' text, and the clause is ANDed with the Name filter.
                        search.iOR(srchColumn, BaseFilter.ComparisonOperator.CONTAINS, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)),
                            True, False)
                    Next
                    wc.iAND(search)
                End If
            End If
            Return wc
        End Function

        ''' <summary>
        ''' Variant used by the search autocomplete. It reads the Name filter from the
        ''' "NameFilter_Ajax" session value under a key built from the session id and the stored
        ''' AppRelativeVirtualPath, which SaveControlsToSession_Ajax writes on each Load. The search
        ''' text is passed in rather than read from the control.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchTextValue As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            DepartmentsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim NameFilter_SelectionExists As Boolean = False
            Dim SearchText_SelectionExists As Boolean = False
            Dim path As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
            Dim NameFilterValue As String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & path & "NameFilter_Ajax"))
            ' Code for the "Name" quick filter.
            If (MiscUtils.IsValueSelected(NameFilterValue)) Then
                NameFilter_SelectionExists = True
                If Not (IsNothing(NameFilterValue)) Then
                    Dim arraryNameFilterValue As String() = NameFilterValue.Split(","c)
                    Dim index As Integer = 0
                    Dim subOrWhereClause As WhereClause = New WhereClause()
                    For Each item As String In arraryNameFilterValue
                        ' Same leading-comma handling as in Control_Init: ",HR,Sales" gives the
                        ' conditions Name = 'HR' OR Name = 'Sales'.
                        If Not (index = 0 AndAlso (item.ToString().Equals(""))) Then
                            subOrWhereClause.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, item, False, False)
                            index += 1
                        End If
                    Next
                    wc.iAND(subOrWhereClause)
                End If
            End If
            ' Code for the "SearchText" search box.
            If (MiscUtils.IsValueSelected(searchTextValue) And fromSearchControl = "SearchText") Then
                Dim uiSearchText As String = searchTextValue
                ' Same ellipsis handling as the control-based overload, applied to a local copy so
                ' the text box itself is not modified. The result is then trimmed.
                If (searchTextValue.StartsWith("...")) Then
                    uiSearchText = searchTextValue.Substring(3, (searchTextValue.Length - 3))
                End If
                If (uiSearchText.EndsWith("...")) Then
                    Dim lastSpace As Integer

                    uiSearchText = uiSearchText.Substring(0, (uiSearchText.Length - 3))
                    lastSpace = (uiSearchText.Length - 1)
                    Do While (lastSpace > 0) AndAlso Not (Char.IsWhiteSpace(uiSearchText.Chars(lastSpace)))
                        lastSpace = (lastSpace - 1)
                    Loop
                    If (lastSpace > 0) Then
                        uiSearchText = uiSearchText.Substring(0, lastSpace)
                    End If
                End If

                uiSearchText = uiSearchText.Trim()
                ' Setup the filter based on the values entered on the search bar.


                If (MiscUtils.IsValueSelected(uiSearchText)) Then
                    Dim search As WhereClause = New WhereClause()
                    ' Words-starting mode ORs two conditions per column: the column starts with
                    ' the text, or it contains the separator expression followed by the text. For
                    ' "dev" with "[^a-zA-Z0-9]" the second value is "[^a-zA-Z0-9]dev". Any other
                    ' mode uses a plain CONTAINS.
                    If (StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
                        ' Bind the TABLE.COLUMN's to be searched here..
                        Dim srchColumnList As ColumnList = New ColumnList()

                        srchColumnList.Add(BaseDepartmentsTable.Name, True)

                        ' Iterate over the columns to be searched and add them to WhereClause.
                        Dim srchColumn As BaseColumn
                        For Each srchColumn In srchColumnList
                            search.iOR(srchColumn, BaseFilter.ComparisonOperator.STARTS_WITH, uiSearchText, True, False)
                            search.iOR(srchColumn, BaseFilter.ComparisonOperator.CONTAINS, AutoTypeAheadWordSeparators & uiSearchText, True, False)
                        Next
                    Else
                        ' Bind the TABLE.COLUMN's to be searched here..
                        Dim srchColumnList As ColumnList = New ColumnList()

                        srchColumnList.Add(BaseDepartmentsTable.Name, True)

                        ' Iterate over the columns to be searched and add them to WhereClause.
                        Dim srchColumn As BaseColumn
                        For Each srchColumn In srchColumnList
                            search.iOR(srchColumn, BaseFilter.ComparisonOperator.CONTAINS, uiSearchText, True, False)
                        Next
                    End If
                    wc.iAND(search)
                End If
            End If
            Return wc
        End Function

        ''' <summary>
        ''' Builds at most count suggestion strings for the search box, taken from Name values that
        ''' match the typed prefix under the current Name filter. A count of 0 means 10.
        ''' </summary>
        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim returnList As ArrayList = New ArrayList()
            Dim includedDepartmentsList As ArrayList = New ArrayList()
            Dim cmpFilter As CompoundFilter = CreateCompoundJoinFilter()
            If count = 0 Then
                count = 10
            End If

            ' The autocomplete uses words-starting mode with non-alphanumeric characters as word
            ' separators, matching the arguments passed to FormatSuggestions below.
            Dim wc As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

            ' Only the first count records are fetched, so at most count candidates are formatted.
            Dim wordsList As DepartmentsRecord() = BaseDepartmentsTable.GetRecords(cmpFilter, wc, Nothing, 0, count, count)

            Dim itemStr As DepartmentsRecord = Nothing
            Dim attributeStr As String = ""

            For Each itemStr In wordsList
                If (returnList.Count >= count) Then
                    Exit For
                End If



                ' The displayed (formatted) Name is matched, not the raw value.
                attributeStr = itemStr.Format(BaseDepartmentsTable.Name)

                If Not attributeStr Is Nothing Then
                    Dim filterTextValue As String = prefixText
                    ' For full-text searchable columns, the prefix is reduced to its first term
                    ' that full-text search does not exclude, so the substring test below uses a
                    ' word the database would match.
                    If BaseDepartmentsTable.Name.IsFullTextSearchable Then
                        Dim expression As FullTextExpression = New FullTextExpression()
                        filterTextValue = expression.GetFirstNonExcludedTerm(filterTextValue)
                    End If
                    ' The prefix is checked case-insensitively under the current culture before
                    ' formatting. A record whose name does not contain it adds no suggestion.
                    If (Not String.IsNullOrEmpty(filterTextValue) AndAlso attributeStr.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).Contains(filterTextValue.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))) Then
                        Dim hasWordStartingWithSearchStringMatch As Boolean = FormatSuggestions(filterTextValue, attributeStr, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", returnList, BaseDepartmentsTable.Name.IsFullTextSearchable)
                        If (hasWordStartingWithSearchStringMatch) Then Continue For
                    End If

                End If

            Next

            ' The suggestions are sorted alphabetically before they are returned, regardless of
            ' the order the query produced.
            returnList.Sort()

            ' With no suggestions the array size is -1 + 1 = 0, so an empty array is returned
            ' rather than Nothing.
            Dim returnStrings As String() = New String(returnList.Count - 1) {}
            'ArrayList to String array
            Array.Copy(returnList.ToArray(), returnStrings, returnList.Count)

            Return CType(returnStrings, String())
        End Function


        ' Format results for auto completion list
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' Convenience overload that leaves HTML in both strings unchanged.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Cuts a display snippet of about columnLength characters around the prefix from
        ''' resultItem and adds it to resultList. Returns True only when a new, non-empty,
        ''' single-line snippet was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If (stripHTML) Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' posStart is the first case-insensitive position of the prefix, or -1 when it does
            ' not occur.
            Dim posStart As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim strFormatted As String = ""
            Dim hasWordMatch As Boolean = False
            Dim hasValueAdded As Boolean = False
            ' To check whether the current item starts with a WORD that begins with our searchString
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And posStart <> 0) Then
                Dim wordRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' If it does start with a WORD which begins with the searchString
                If (wordRegex.IsMatch(resultItem)) Then
                    ' Get the position of that WORD which begins with our searchString
                    posStart = (wordRegex.Match(resultItem)).Index
                    hasWordMatch = True
                End If
                ' IF the inital match is the first word of the sentence then dont display the word separator
                If (posStart >= 0 AndAlso Not (resultItem.Chars(posStart).ToString() = " ")) Then
                    wordRegex = New Regex("\S*" + AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (wordRegex.IsMatch(resultItem)) Then
                        ' Get the position of that WORD which begins with our searchString
                        posStart = (wordRegex.Match(resultItem)).Index
                        hasWordMatch = True
                    End If
                End If
            End If
            ' Only items matched at position 0, on a word boundary, or in anywhere mode are
            ' formatted. Anything else returns False without adding a suggestion.
            If posStart = 0 Or hasWordMatch Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                'find all the items that start with the prefixText
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    ' In anywhere mode the start moves back to the beginning of the word that
                    ' contains the prefix before the text is cut.
                    Dim wordRegex As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso (wordRegex.IsMatch(resultItem)) Then
                        ' Get the position of that WORD which begins with our searchString
                        posStart = (wordRegex.Match(resultItem)).Index
                        hasWordMatch = True
                    End If
                    ' If the rest of the string from posStart fits in columnLength it is taken
                    ' whole. Otherwise GetSubstringWithWholeWords cuts forward from posStart to
                    ' posStart + columnLength on word boundaries.
                    If Len(resultItem) - posStart <= columnLength Then
                        If posStart = 0 Then
                            strFormatted = resultItem
                        Else
                            strFormatted = resultItem.Substring(posStart)
                        End If
                    Else
                        strFormatted = StringUtils.GetSubstringWithWholeWords(resultItem, posStart, posStart + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' The match is centred in a window of columnLength. With columnLength 50 the
                    ' half width is 25. A string of 50 or fewer characters is shown whole.
                    Dim Minus_Len_prefixText As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        strFormatted = resultItem
                    ElseIf (posStart + Len(prefixText)) >= (Len(resultItem) - 1) OrElse Len(resultItem) - posStart < Minus_Len_prefixText Then
                        strFormatted = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf posStart <= Minus_Len_prefixText Then
                        strFormatted = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        ' Otherwise the window starts half a width before the match. A
                        ' 120-character item matched at 60 shows characters 35 to 85, with both
                        ' ends snapped to whole words.
                        strFormatted = StringUtils.GetSubstringWithWholeWords(resultItem, posStart - Minus_Len_prefixText, posStart - Minus_Len_prefixText + columnLength, StringUtils.Direction.Both)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    Dim spaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    Dim match2 As Match
                    ' End-of-match mode cuts at the first whitespace after the matched prefix, or
                    ' at the end of the string if there is none, then keeps up to columnLength
                    ' characters ending there.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(posStart, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), posStart + 1) Else endOfMatch = posStart + 1
                    If (spaceRegex.IsMatch(resultItem, endOfMatch)) Then
                        match2 = spaceRegex.Match(resultItem, endOfMatch)
                        posStart = match2.Index
                    Else
                        posStart = resultItem.Length
                    End If
                    If posStart > Len(resultItem) Then
                        posStart = Len(resultItem)
                    End If

                    If posStart <= columnLength Then
                        strFormatted = resultItem.Substring(0, posStart)
                    Else
                        strFormatted = StringUtils.GetSubstringWithWholeWords(resultItem, posStart - columnLength, posStart, StringUtils.Direction.Backward)
                    End If
                End If
                ' Remove multiline data
                Dim posStartPrefix As Integer = strFormatted.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If (posStartPrefix < 0) Then
                    Return False
                End If
                ' Find the first newline after the match
                Dim firstNewLine_PrefixBefore As Regex = New Regex("(" & ControlChars.CrLf + "|" & ControlChars.Lf + ")", (RegexOptions.IgnoreCase))
                Dim firstMatch_PrefixBefore As Integer = -1
                If (firstNewLine_PrefixBefore.IsMatch(strFormatted, posStartPrefix)) Then
                    firstMatch_PrefixBefore = (firstNewLine_PrefixBefore.Match(strFormatted, posStartPrefix)).Index
                End If

                If (firstMatch_PrefixBefore > -1) Then strFormatted = strFormatted.Substring(0, firstMatch_PrefixBefore)

                ' Find the last newline before the match

                Dim lastNewLine_PrefixAfter As Regex = New Regex("(" & ControlChars.CrLf + "|" & ControlChars.Lf + ")",
                                                 (RegexOptions.IgnoreCase Or RegexOptions.RightToLeft))
                Dim lastMatch_PrefixAfter As Integer = -1
                If (lastNewLine_PrefixAfter.IsMatch(strFormatted, posStartPrefix)) Then
                    lastMatch_PrefixAfter = (lastNewLine_PrefixAfter.Match(strFormatted, posStartPrefix)).Index
                End If

                If (lastMatch_PrefixAfter > -1) Then strFormatted = strFormatted.Substring(lastMatch_PrefixAfter + (lastNewLine_PrefixAfter.Match(strFormatted, posStartPrefix)).Length)

                ' Duplicate snippets are not added twice; the comparison is the ArrayList's
                ' ordinary case-sensitive equality.
                If ((Not String.IsNullOrEmpty(strFormatted)) AndAlso (Not resultList.Contains(strFormatted))) Then
                    resultList.Add(strFormatted)
                    hasValueAdded = True
                End If
            End If

            Return hasValueAdded

        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Protected Overridable Sub GetPageSize()
            ' Retrieve the page size from the pagesize control.
            ' Enter your code here 
            If Not (Me.Pagination.PageSize.Text.Trim() = "") Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Protected Overridable Sub AddNewRecords()
            ' This code allows for the Addition of new records (filtered or normal)
            Dim newRecordList As ArrayList = New ArrayList()
            ' UI data is collected in step with the records, so the two lists keep the same order
            ' when both are prepended to DataSource and UIData.
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)()

            'Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim x As Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControlRepeater"), Repeater)
                If x Is Nothing Then
                    Exit Sub
                End If

                Dim repItem As RepeaterItem
                For Each repItem In x.Items
                    Dim recControl As DepartmentsTableControlRow = DirectCast(repItem.FindControl("DepartmentsTableControlRow"), DepartmentsTableControlRow)
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                        Dim rec As DepartmentsRecord = New DepartmentsRecord()
                        If (Not recControl.Name.Text = "") Then
                            rec.Parse(recControl.Name.Text, BaseDepartmentsTable.Name)
                        End If

                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim i As Integer = 0
            ' Each requested blank record is inserted at position 0. With AddNewRecord = 2 and one
            ' row taken from the repeater, the list becomes [blank, blank, harvested].
            For i = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New DepartmentsRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' The request counter is cleared, so the next load does not add the same blank rows
            ' again.
            Me.AddNewRecord = 0

            ' Finally, add any new rows to the DataSource.
            If (newRecordList.Count > 0) Then
                ' New records go in front of the loaded ones, which puts new rows at the top of
                ' the table and keeps them in step with the UIData inserted below.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(DepartmentsRecord)), DepartmentsRecord())
            End If

            ' Add the existing UI data
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

        ''' <summary>
        ''' New rows are ignored because they have no database record to delete; hiding them is
        ''' enough. Ids are stored as "[id]" joined by commas, for example "[1]" and then "[1],[7]".
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As DepartmentsTableControlRow)
            If rec.IsNewRecord Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' The brackets make the substring test exact: row 1 looks for "[1]", which does not occur
        ''' in "[11]". With no pending ids the answer is False.
        ''' </summary>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As DepartmentsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Comma-separated "[id]" list of rows hidden for deferred deletion. It travels between
        ''' postbacks in view state and session until SaveData applies and clears it.
        ''' </summary>
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetNameLabel1()
            ' The default Text specified in aspx is {Txt:Department}.
            Me.NameLabel1.Text = EvaluateFormula("""Department""")

        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetSortByLabel()
            ' This default Text is applied in aspx. Override this method in Group_By_Departments_Table.vb to modify.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetOrderSort()
            ' Uses the dropdown's posted value, falling back to the session value, and rebuilds
            ' the list with that value selected.
            Dim orderSortfromsession As String = BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort))
            Me.PopulateOrderSort(orderSortfromsession, 500)
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetNameFilter()
            ' The session value is the comma-joined string from SaveControlsToSession. It is split
            ' and passed as the fallback list to GetSelectedValueList, which gives the values that
            ' PopulateNameFilter reloads as selected items.
            Dim nameFilterValue As String
            Dim alSelectNameFilterList As ArrayList = New ArrayList()
            Dim nameFilterStr As String = Nothing
            If Me.InSession(Me.NameFilter) Then
                nameFilterStr = Me.GetFromSession(Me.NameFilter)
            End If
            If Not nameFilterStr Is Nothing Then
                Dim subStr As String() = nameFilterStr.Split(","c)
                For Each singleStr As String In subStr
                    alSelectNameFilterList.Add(singleStr)
                Next
            End If
            Me.PopulateNameFilter(BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, alSelectNameFilterList), 500)
            'this code is added for redirecting the page through AJAX result.
            Dim rwSelect As String
            ' The quick-selector popup URL is run through this control's and the page's expression
            ' evaluation. Its query parameters are encrypted and name the target list, the Name
            ' index field, the "--ANY--" empty value, its localized "All" text, and a popup
            ' redirect style.
            rwSelect = Me.ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
            rwSelect = Page.ModifyRedirectUrl(rwSelect, "", True)
            rwSelect = rwSelect & "?Target=" & Me.NameFilter.ClientID & "&IndexField=" & Page.Encrypt("Name", True) & "&EmptyValue=" & Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)

            ' Clicking the list opens the selector popup instead of changing the selection in
            ' place; "return false" cancels the browser's default handling. The AutoPostBack flag
            ' is passed as lowercase "true" or "false".
            Me.NameFilter.Attributes("onClick") = "initializePopupPage(this, '" & rwSelect & "', " & Convert.ToString(Me.NameFilter.AutoPostBack).ToLower() & ", event); return false;"
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetSearchText()
            ' Setup the Clientside scripts for the search box.
            Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
            Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")

        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Setup the dropdown and checkbox list.
            Me.OrderSort.Items.Clear()

            ' Populate the dropdown and checkbox list.
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            ' Each value has the form "Column Direction". OrderSort_SelectedIndexChanged splits it
            ' at the last space to find the column and the sort direction.
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Name {Txt:Ascending}"), "Name Asc"))
            Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Name {Txt:Descending}"), "Name Desc"))


            ' An error while selecting the value is ignored, so an unknown stored value leaves the
            ' list unselected rather than failing the bind.
            Try
                BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
            Catch ex As Exception
            End Try

            ' If the selected value is not one of the items just added, the selection is cleared.
            If (Not Me.OrderSort.SelectedValue Is Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing) Then
                Me.OrderSort.SelectedValue = Nothing
            End If

        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Protected Overridable Sub PopulateNameFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
            Dim optionItem As ListItem
            Dim addListItem As ListItem
            ' Setup the dropdown and checkbox list.


            ' Get the list of distinct values from the Departments.Name column.
            Dim wc As WhereClause = CreateWhereClause_NameFilter()

            ' The list is rebuilt from the database on each bind and holds only the currently
            ' chosen names; the quick-selector popup offers the others.
            Me.NameFilter.Items.Clear()

            ' Setup the search clause.
            Dim sortOrder As OrderBy = New OrderBy(False, False)
            sortOrder.Add(BaseDepartmentsTable.Name, OrderByItem.OrderDir.Asc)
            Dim cNameFilter As String() = New String(-1) {}
            ' Get the values.
            If (wc.RunQuery) Then
                ' Distinct Name values are fetched only when something was selected; otherwise
                ' RunQuery is False and the list stays empty. Up to maxItems values come back,
                ' sorted ascending.
                cNameFilter = BaseDepartmentsTable.GetValues(BaseDepartmentsTable.Name, wc, sortOrder, maxItems)
            End If
            ' Load the listbox.
            Dim alreadyExistText As ArrayList = New ArrayList()
            For Each itemValue As String In cNameFilter
                Dim newItemValue As String
                If BaseDepartmentsTable.Name.IsColumnValueTypeBoolean Then
                    newItemValue = itemValue
                Else
                    newItemValue = BaseDepartmentsTable.Name.Format(itemValue)
                End If
                If (IsNothing(newItemValue)) Then
                    newItemValue = ""
                End If
                newItemValue = newItemValue.Trim()

                ' Display text is capped at 50 characters plus "...", while the item's value keeps
                ' the full name, so the filter still matches exactly.
                If (newItemValue.Length > 50) Then
                    newItemValue = newItemValue.Substring(0, 50) & "..."
                End If
                ' Check if already selected
                optionItem = Me.NameFilter.Items.FindByText(newItemValue)
                If Not IsNothing(optionItem) Then
                    alreadyExistText.Add(newItemValue)
                    If Not String.IsNullOrEmpty(optionItem.Value) Then
                        optionItem.Text = newItemValue + " (ID " + optionItem.Value.Substring(0, Math.Min(optionItem.Value.Length, 38)) + ")"
                    End If
                End If
                addListItem = New ListItem(newItemValue, itemValue)
                Me.NameFilter.Items.Add(addListItem)


                If (alreadyExistText.Contains(newItemValue) AndAlso (Not String.IsNullOrEmpty(itemValue))) Then
                    addListItem.Text = newItemValue + " (ID " + itemValue.Substring(0, Math.Min(itemValue.Length, 38)) + ")"
                End If
            Next

            Try
            Catch ex As Exception
            End Try
            Me.NameFilter.SetFieldMaxLength(50)

            ' An empty list gets the localized "All" item with value "--ANY--", which
            ' CreateWhereClause treats as a placeholder.
            If Me.NameFilter.Items.Count = 0 Then
                Me.NameFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            End If
            Dim li As ListItem
            ' Every item is selected, because the list holds only the chosen names.
            For Each li In Me.NameFilter.Items
                li.Selected = True
            Next
        End Sub

        ' Create a filter to show only selected items
        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Function CreateWhereClause_NameFilter() As WhereClause
            Dim AlwaysShowAnySelected As Boolean = False
            Dim AlwaysShowPleaseSelectSelected As Boolean = False
            Dim alSelectNameFilterList As ArrayList = New ArrayList()

            Dim nameFilterStr As String = Nothing
            If Me.InSession(Me.NameFilter) Then
                nameFilterStr = Me.GetFromSession(Me.NameFilter)
            End If
            If Not nameFilterStr Is Nothing Then
                Dim subStr As String() = nameFilterStr.Split(","c)
                For Each singleStr As String In subStr
                    alSelectNameFilterList.Add(singleStr)
                Next
            End If
            ' The current list selection is combined with the session values through
            ' GetSelectedValueList to get the names that PopulateNameFilter should load.
            alSelectNameFilterList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, alSelectNameFilterList)

            ' Create a where clause for the Departments table.
            Dim wc As WhereClause = New WhereClause()

            ' With nothing selected the clause is marked not to run, which leaves the list empty.
            ' Otherwise it is an OR of Name equality tests, one for each value.
            If (alSelectNameFilterList Is Nothing OrElse alSelectNameFilterList.Count = 0) Then
                wc.RunQuery = False  ' no items were selected in the list
            Else
                For Each itemValue As String In alSelectNameFilterList
                    wc.iOR(BaseDepartmentsTable.Name, BaseFilter.ComparisonOperator.EqualsTo, itemValue)
                Next
            End If
            Return wc
        End Function

        ''' <summary>
        ''' Data is loaded and bound only at PreRender, after every event handler has set its flags.
        ''' It happens only when the page has no error and the page is being refreshed, DataChanged
        ''' is set, or ResetData is set. Otherwise the rows keep their view-state content.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            ' DataBind method is called in PreRender stage only.
            Try
                ' The load and bind run inside one transaction, ended in Finally even on error. A
                ' failure is shown as a JavaScript alert instead of an error page.
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                If Not (Me.Page.ErrorOnPage) AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load data from the database
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()


            ' Save filter controls to values to session.


            Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
            ' The selected names are stored as one string in which every value is preceded by a
            ' comma: HR and Sales give ",HR,Sales". Every reader of this value skips the empty
            ' first piece.
            Dim NameFilterSelectedValue As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
            Dim NameFilterSelectedValueString As String = ""
            If Not (NameFilterSelectedValue Is Nothing) Then
                For Each singleValue As String In NameFilterSelectedValue
                    NameFilterSelectedValueString = NameFilterSelectedValueString & "," & singleValue
                Next
            End If
            Me.SaveToSession(Me.NameFilter, NameFilterSelectedValueString)

            Me.SaveToSession(Me.SearchText, Me.SearchText.Text)

            If Not Me.CurrentSortOrder Is Nothing Then
                ' Sort, page index, page size and deleted ids are stored against this control, so
                ' Control_Init can restore them on the next first-time request.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub

        ''' <summary>
        ''' Runs on every Load. It stores the Name and search values under plain "NameFilter_Ajax"
        ''' and "SearchText_Ajax" keys, and saves the page's AppRelativeVirtualPath in session, so
        ''' the autocomplete where clause can find them without this control.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            'Save filter controls values to session.

            Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

            Dim NameFilterSelectedValue As ArrayList = BaseClasses.Utils.MiscUtils.GetSelectedValueList(Me.NameFilter, Nothing)
            Dim NameFilterSelectedValueString As String = ""
            If Not (NameFilterSelectedValue Is Nothing) Then
                For Each singleValue As String In NameFilterSelectedValue
                    NameFilterSelectedValueString = NameFilterSelectedValueString & "," & singleValue
                Next
            End If
            Me.SaveToSession("NameFilter_Ajax", NameFilterSelectedValueString)

            Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes every key that SaveControlsToSession wrote, including the pagination and
        ''' deleted-id entries. DataBind calls it right after binding.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.


            Me.RemoveFromSession(Me.OrderSort)
            Me.RemoveFromSession(Me.NameFilter)
            Me.RemoveFromSession(Me.SearchText)

            ' Clear Pagination properties
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        ''' <summary>
        ''' Restores the state that SaveViewState stored. Without a stored sort order, an empty
        ''' OrderBy is used.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("DepartmentsTableControl_OrderBy"), String)


            If (orderByStr IsNot Nothing) AndAlso (orderByStr.Trim <> "") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)

            End If
            ' The pager reports its mode through a "_Summary" text box. In "Infinite Pagination"
            ' mode the stored page index is not restored.
            Dim paginationControl As Control = Me.FindControl("Pagination")
            Dim paginationType As String = ""
            If Not paginationControl Is Nothing Then
                Dim pagination_Summary As Control = paginationControl.FindControl("_Summary")
                If Not pagination_Summary Is Nothing Then
                    If DirectCast(pagination_Summary, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationType = "Infinite Pagination"
                    End If
                    If DirectCast(pagination_Summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationType = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            If Not paginationType.Equals("Infinite Pagination") Then
                ' In mobile infinite mode the page index restarts at 0 unless the request's query
                ' string contains "InfiIframe".
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If Not pageIndexStr Is Nothing Then
                    Me.PageIndex = CInt(pageIndexStr)
                End If
            End If


            ' The page size is restored from view state, replacing the session value that
            ' Control_Init read.
            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If Not pageSizeStr Is Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If

            ' Keeps the rows hidden for deferred deletion marked across postbacks until SaveData
            ' runs.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)

        End Sub

        Protected Overrides Function SaveViewState() As Object
            If Not Me.CurrentSortOrder Is Nothing Then
                ' The sort is stored as XML under a key specific to this table, while the page and
                ' deleted-id keys are plain names. All are written before the base call so that
                ' they are included in the state it returns.
                Me.ViewState("DepartmentsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString
            End If

            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize

            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

            Return MyBase.SaveViewState()
        End Function

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetExcelButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetImportButton()
            ' The import page URL is kept in PostBackUrl, but the click opens it in a 700 by 500
            ' popup instead. The popup is centred with top = (availHeight - 500) / 2 and left =
            ' (availWidth - 700) / 2, and "return false" stops the postback.
            Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=Departments"
            Me.ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', " &
                "'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); " &
                "return false;"
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetNewButton()


            Try

                ' The add page opens as a popup. Its RedirectStyle and Target parameters are
                ' encrypted, and Target is the postback tracker's client id, which the popup uses
                ' to signal this table.
                Dim url As String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"

                url = Me.ModifyRedirectUrl(url, "", True)
                url = Page.ModifyRedirectUrl(url, "", True)

                url &= "&RedirectStyle=" + Page.Encrypt("Popup", True) & "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)


                Dim JScript As String = ""
                ' The onClick script opens the popup from the browser directly, so a click on New
                ' does not post back.
                JScript = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
                Me.NewButton.Attributes("onClick") = JScript + "return false;"
            Catch
            End Try
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetPDFButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetResetButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetSearchButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetWordButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetActionsButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetFilterButton()
            ' Enter your code here or make changes above.
        End Sub

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SetFiltersButton()
            ' Show a checkmark on the Filters button when a filter is selected.
            Dim arrowButton As IThemeButtonWithArrow = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
            ' The Filters button's arrow image becomes a checkmark while any Name filter value is
            ' selected, and goes back to the arrow when none is.
            arrowButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            If (MiscUtils.IsValueSelected(Me.NameFilter)) Then
                arrowButton.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
            End If
        End Sub
        ' event handler for FirstPage

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Pager handlers only change PageIndex or DisplayLastPage and set DataChanged;
            ' Control_PreRender does the reload. Errors set ErrorOnPage, which suppresses that
            ' reload, and are shown as an alert.
            Try
                ' Enter your code here.
                Me.PageIndex = 0
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for LastPage

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' The index of the last page is not computed here. LoadData does it when it sees
            ' DisplayLastPage, counting the rows if needed.
            Try
                ' Enter your code here.
                Me.DisplayLastPage = True
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for NextPage

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' There is no upper bound check here. If the new page is empty, LoadData notices and
            ' reloads the last page instead.
            Try
                ' Enter your code here.
                Me.PageIndex += 1
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for PageSizeButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            ' Takes the new size from the pager and the page number typed in the pager box. A
            ' non-numeric page number makes Integer.Parse throw, which ends in the alert.
            Try
                ' Enter your code here.
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize
                Me.PageIndex = (Integer.Parse(Me.Pagination.CurrentPage.Text) - 1)
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for PreviousPage

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Going back from page 0 is ignored, and DataChanged stays unset, so no reload
            ' happens.
            Try
                ' Enter your code here.
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Exports every row that matches the current filters and sort, not just the visible
            ' page. More than 10000 rows are streamed as CSV; otherwise an Excel workbook is
            ' built.
            Try
                DbUtils.StartTransaction()

                ' Export the data in this table to a Microsoft Excel file.

                Dim where As WhereClause = Me.CreateWhereClause()
                Dim sortOrder As OrderBy = Nothing
                sortOrder = Me.CreateOrderBy

                Dim done As Boolean = False
                Dim columnValue As Object = ""
                Dim recordCount As Integer = 0

                ' Count the total number of records.
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' Setting TotalRecords also updates TotalPages from the current PageSize.
                Me.TotalRecords = BaseDepartmentsTable.GetRecordCount(join, where)
                ' If exporting greater than 10000 records, then write to csv.
                If (Me.TotalRecords > 10000) Then

                    'Write csv file.
                    Dim totalColumns(1) As BaseColumn
                    ' The column array has two slots; the second is Nothing and is skipped in the
                    ' loop below.
                    totalColumns(0) = BaseDepartmentsTable.Name
                    totalColumns(1) = Nothing


                    Dim ef As ExportDataToCSV = New ExportDataToCSV(DepartmentsTable.Instance, where, sortOrder, totalColumns)

                    ef.StartExport(Me.Page.Response, True)
                    Dim selectedData As DataForExport = New DataForExport(DepartmentsTable.Instance, where, sortOrder, totalColumns, join)
                    ' Rows are read in batches of ef.pageSize. The loop ends when GetRows returns
                    ' Nothing or a batch comes back short. With a batch size of 1000, for example,
                    ' 10500 rows give ten full batches and a final batch of 500.
                    While Not done
                        ' GetRows will return null when all rows have been fetched.
                        Dim recs As ArrayList = selectedData.GetRows(ef.pageSize)

                        If (recs Is Nothing) Then
                            Exit While
                        End If
                        recordCount = CType(recs.Count, Integer)

                        'For each record, get each selected column.
                        For Each record As BaseRecord In recs
                            'While GetColumnList has not reached end
                            For Each col As BaseColumn In selectedData.ColumnList

                                If (col Is Nothing) Then
                                    Continue For
                                End If

                                'if col is not selected, then continue
                                If (Not selectedData.IncludeInExport(col)) Then
                                    Continue For
                                End If

                                ' Each CSV value is the column's raw value as text. IsString tells
                                ' the writer how to quote it.
                                columnValue = record.GetValue(col).ToString()

                                ef.WriteColumnData(columnValue, selectedData.IsString(col))

                            Next
                            ef.WriteNewRow()
                        Next
                        'If recordCount is < pageSize, then end of table reached and exit.
                        If (recordCount < ef.pageSize) Then
                            done = True
                        End If
                    End While

                    ef.FinishExport(Me.Page.Response)
                Else

                    'Write excel file.
                    Dim ef As ExportDataToExcel = New ExportDataToExcel(DepartmentsTable.Instance, where, sortOrder)

                    ' Without a response object there is nowhere to write the workbook, so the
                    ' export stops. The Finally block still ends the transaction.
                    If Me.Page.Response Is Nothing Then
                        Exit Sub
                    End If

                    ef.CreateExcelBook()
                    Dim colWidth As Integer = 0
                    Dim colIndex As Integer = 0

                    ' Create a DataForExport object for writing the records. This object would also be used
                    ' for getting the total number of records to be exported and the columns to be exported.
                    Dim selectedData As DataForExport = New DataForExport(DepartmentsTable.Instance, where, sortOrder, Nothing, join)

                    ' Only the Name column is exported, using the "Default" display format. Header
                    ' cells are added only for columns that IncludeInExport accepts, so colIndex
                    ' counts only exported columns.
                    selectedData.ColumnList.Add(New ExcelColumn(BaseDepartmentsTable.Name, "Default"))
                    For Each col As ExcelColumn In selectedData.ColumnList

                        colWidth = ef.GetExcelCellWidth(col)
                        If (selectedData.IncludeInExport(col)) Then

                            ef.AddColumnToExcelBook(colIndex, col.ToString, ef.GetExcelDataType(col), colWidth, ef.GetDisplayFormat(col))
                            colIndex += 1
                        End If

                    Next

                    While (Not done)

                        ' GetRows will return null when all rows have been fetched.
                        Dim recs As ArrayList = selectedData.GetRows(ef.pageSize)
                        If (recs Is Nothing) Then
                            Exit While
                        End If

                        recordCount = CType(recs.Count, Integer)

                        ' For each record, get each column and add it to the excel book.
                        Dim isExpandableNonCompositeForeignKey As Boolean
                        For Each record As BaseRecord In recs


                            ef.AddRowToExcelBook()
                            colIndex = 0

                            ' While GetColumnList has not reached end
                            For Each col As ExcelColumn In selectedData.ColumnList


                                If (Not selectedData.IncludeInExport(col)) Then
                                    Continue For
                                End If
                                ' Determine if the column is an expandable non composite foreign key and
                                ' the column uses the display foreign key value option, if it does then expand
                                ' record's foreign key.
                                isExpandableNonCompositeForeignKey = col.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(col.DisplayColumn)
                                ' For a single-column foreign key set to display another value,
                                ' the display value is looked up. If the lookup returns Nothing,
                                ' the formatted raw value is used instead.
                                If isExpandableNonCompositeForeignKey AndAlso col.DisplayColumn.IsApplyDisplayAs Then
                                    columnValue = BaseDepartmentsTable.GetDFKA(record.GetValue(col.DisplayColumn).ToString, col.DisplayColumn, Nothing)
                                    If (columnValue Is Nothing) Then
                                        columnValue = record.Format(col.DisplayColumn)
                                    End If
                                Else

                                    columnValue = ef.GetValueForExcelExport(col, record)
                                End If

                                ef.AddCellToExcelRow(colIndex, ef.GetExcelDataType(col), columnValue, col.DisplayFormat)
                                colIndex += 1
                            Next


                        Next

                        'If recordCount is < pageSize, then end of table reached and exit.
                        If (recordCount < ef.pageSize) Then
                            done = True
                        End If
                    End While

                    ef.SaveExcelBook(Me.Page.Response)

                End If
            Catch ex As Exception
                ' Any failure rolls back the transaction, sets ErrorOnPage so the table is not
                ' reloaded, and is shown as an alert.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()

                ' Enter your code here.
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            ' Server-side path for adding a record; SetNewButton's client script normally opens
            ' the popup without posting back. A RedirectStyle present on the current request is
            ' copied onto the URL in URL-encoded form.
            Dim url As String = "../Departments/Add-Departments.aspx?TabVisible=False&SaveAndNewVisible=False"

            ' Setup the redirect URL based on the RedirectStyle URL parameter. 
            If Not (Me.Page.Request("RedirectStyle") = "") Then
                url &= "&RedirectStyle=" & HttpUtility.UrlEncode(Me.Page.Request("RedirectStyle"))
            End If


            Dim readyToRedirect As Boolean = True
            Dim JScript As String = ""
            Try

                DbUtils.StartTransaction()


                ' Modify redirect URL.
                url = Me.ModifyRedirectUrl(url, "", True)
                ' Expression evaluation can throw, for example the no-record-selected error raised
                ' by EvaluateExpressions, so it runs inside the try block. A failure cancels the
                ' popup.
                url = Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                readyToRedirect = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
            If (readyToRedirect) Then
                ' Asks the page to save the control values to session, so the current filters can
                ' be restored when the table is shown again.
                Me.Page.ShouldSaveControlsToSession = True

                url &= "&RedirectStyle=" + Page.Encrypt("Popup", True) & "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID, True)


                ' The URL is JavaScript-string-encoded before it is embedded in the script. The
                ' script is registered as startup script, so the popup opens once the response
                ' reaches the browser.
                JScript = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", JScript, True)
            End If
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Builds the PDF from the report layout file next to the page, with a single Name
                ' column titled "Departments".
                DbUtils.StartTransaction()
                ' Creates a PDF with layout specified at GroupByDepartmentsTable.PDFButton.report.
                Dim pcreator As ReportTools.ReportCreator.PDFReport = New ReportTools.ReportCreator.PDFReport()
                pcreator.SpecificReportFileName = Me.Page.Server.MapPath("Group-By-Departments-Table.PDFButton.report")
                pcreator.Title = "Departments"
                pcreator.AddColumn(BaseDepartmentsTable.Name.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Name}", ReportTools.Shared.ReportEnum.Align.LeftAlign,
                                   28)

                Dim totalrecSize As Integer = 5000
                Dim recordRetreived As Integer = 0

                'sets the resource for page number and Location
                pcreator.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                'sets the application path for location of the image
                pcreator.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

                ' Create a where clause for the Departments table.
                Dim where As WhereClause = CreateWhereClause()

                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim cft As CompoundFilter = CreateCompoundJoinFilter()

                Dim recordNumber As Integer = 0
                ' Get the total number of records to be included in export
                Dim iTotalRecords As Integer = BaseDepartmentsTable.GetRecordCount(cft, where)
                'Gets list of columns from a table in Column list
                Dim totalColumns As ColumnList = BaseDepartmentsTable.GetColumnList()

                Dim recordItems As DepartmentsRecord() = Nothing

                ' Records are read in pages of 5000, using recordNumber as the page index. For
                ' example, 12000 matching rows give pages of 5000, 5000 and 2000, and the loop
                ' stops once 12000 rows have been retrieved. A where clause with RunQuery False
                ' writes no rows.
                Do
                    'For each record, get each column and add it to the report. 
                    recordItems = BaseDepartmentsTable.GetRecords(cft, where, sortOrder, recordNumber, totalrecSize)
                    If (recordItems IsNot Nothing AndAlso recordItems.Length > 0 AndAlso where.RunQuery) Then
                        For Each rec As DepartmentsRecord In recordItems
                            pcreator.AddData("${Name}", rec.Format(BaseDepartmentsTable.Name), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)

                            pcreator.WriteRow()
                        Next
                        recordNumber += 1
                        recordRetreived += recordItems.Length()
                    End If
                Loop While ((recordItems IsNot Nothing) AndAlso (recordRetreived < iTotalRecords) AndAlso where.RunQuery)


                ' Writes the PDF.
                pcreator.Close()
                ' The finished report is sent to the browser as an attachment named after the
                ' title, "Departments.pdf".
                BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, pcreator.Title & ".pdf", pcreator.ReportInByteArray, 0, True)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Does the same reset as ResetControl except that PageIndex is left unchanged.
            ' DataChanged makes Control_PreRender reload with the cleared filters.
            Try

                ' Refresh the filter and pagination controls.
                Me.NameFilter.ClearSelection()
                Me.OrderSort.ClearSelection()
                Me.SearchText.Text = ""
                Me.CurrentSortOrder.Reset()
                If (Me.InSession(Me, "Order_By")) Then
                    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' No work is done here. The reload in Control_PreRender rebuilds the where clause from
            ' the search box and filters.
            Try

                ' Enter your code here.
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ImageButton

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
                ' Same paging loop as the PDF export. It uses pgIndex as the page number, stops at
                ' the counted total, and sends the result as "Departments.doc".
                DbUtils.StartTransaction()

                ' Creates a Word document with layout specified at GroupByDepartmentsTable.WordButton.word.
                Dim wordcreator As ReportTools.ReportCreator.WordReport = New ReportTools.ReportCreator.WordReport()
                wordcreator.SpecificReportFileName = Me.Page.Server.MapPath("Group-By-Departments-Table.WordButton.word")
                wordcreator.Title = "Departments"
                wordcreator.AddColumn(BaseDepartmentsTable.Name.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Name}", ReportTools.Shared.ReportEnum.Align.LeftAlign,
                                      28)

                Dim where As WhereClause = Me.CreateWhereClause()
                Dim sortOrder As OrderBy = CreateOrderBy()
                Dim cft As CompoundFilter = CreateCompoundJoinFilter()
                Dim pgSize As Integer = 5000
                Dim pgIndex As Integer = 0
                Dim recordRetreived As Integer = 0

                Dim iTotalReords As Integer = BaseDepartmentsTable.GetRecordCount(cft, where)

                wordcreator.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                wordcreator.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                'Gets list of columns from a table in Column list
                Dim totalColumns As ColumnList = BaseDepartmentsTable.GetColumnList()

                Dim allRecord As DepartmentsRecord() = Nothing
                Do

                    allRecord = BaseDepartmentsTable.GetRecords(cft, where, sortOrder, pgIndex, pgSize)
                    If (allRecord IsNot Nothing AndAlso allRecord.Length > 0 AndAlso where.RunQuery) Then
                        For Each rec As DepartmentsRecord In allRecord
                            wordcreator.AddData("${Name}", rec.Format(BaseDepartmentsTable.Name), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)

                            wordcreator.WriteRow()
                        Next
                        pgIndex += 1
                        recordRetreived += allRecord.Length
                    End If
                Loop While allRecord IsNot Nothing AndAlso recordRetreived < iTotalReords AndAlso where.RunQuery
                wordcreator.save()
                BaseClasses.Utils.NetUtils.WriteResponseBinaryAttachment(Me.Page.Response, wordcreator.Title + ".doc", wordcreator.ReportInByteArray, 0, True)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ' event handler for ButtonWithArrow

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub ActionsButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try

                ' Enter your code here.
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for Button with Layout

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try

                ' Enter your code here.
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for ButtonWithArrow

        ' To customize, override this method in Group_By_Departments_Table.vb.
        Public Overridable Sub FiltersButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try

                ' Enter your code here.
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        ' event handler for DropDownList

        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Handle the SelectedIndexChanged event of the OrderSort control.
            Dim selectedOrderByItem As OrderByItem
            ' The value is upper-cased and split on spaces; "Name Asc" gives "NAME" and "ASC". The
            ' last token is then removed and the rest trimmed, leaving "NAME". For
            ' "--PLEASE_SELECT--" the only token is removed, which leaves an empty name.
            Dim selectValue As String = Me.OrderSort.SelectedValue.ToUpper()


            Dim selValues() As String = Split(selectValue, " ")
            If selectValue <> "" Then

                selectValue = selectValue.Replace(selValues(selValues.Length - 1), "").TrimEnd



                Dim column As BaseColumn
                ' The display name is mapped to the column's internal name by a case-insensitive
                ' comparison, because GetColumnByName is called with that name afterwards.
                For Each column In BaseDepartmentsTable.GetColumns
                    If column.Name.ToUpper = selectValue Then
                        selectValue = column.InternalName.ToString
                    End If
                Next
            End If

            selectedOrderByItem = Me.CurrentSortOrder.Find(BaseDepartmentsTable.GetColumnByName(selectValue))
            If selectedOrderByItem Is Nothing Or (Not Me.CurrentSortOrder.Items Is Nothing) Then

                ' Sorting is by one column at a time: when the chosen column exists, the current
                ' order is cleared before the new item is added.
                If (Not BaseDepartmentsTable.GetColumnByName(selectValue) Is Nothing) Then Me.CurrentSortOrder.Reset()
                ' Handle GeoOrderBy

                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If
                If selectValue <> "--PLEASE_SELECT--" Then
                    If (Not BaseDepartmentsTable.GetColumnByName(selectValue) Is Nothing) Then
                        ' The direction comes from the last token. "DESC" does not contain "ASC",
                        ' so checking ASC first does not catch descending choices.
                        If (selValues(selValues.Length - 1).Contains("ASC")) Then
                            Me.CurrentSortOrder.Add(BaseDepartmentsTable.GetColumnByName(selectValue),
                                                    OrderByItem.OrderDir.Asc)
                        ElseIf (selValues(selValues.Length - 1).Contains("DESC")) Then
                            Me.CurrentSortOrder.Add(BaseDepartmentsTable.GetColumnByName(selectValue),
                                                    OrderByItem.OrderDir.Desc)

                        End If

                    End If
                End If
            End If
            ' DataChanged is set even when no new sort item was added, so the table reloads in
            ' either case.
            Me.DataChanged = True
        End Sub

        ' event handler for ListBox

        Protected Overridable Sub NameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Handle the SelectedIndexChanged event of the NameFilter control.
            ' Enter your code here or make changes above.
            Me.DataChanged = True
        End Sub

#Region "Helper Properties"

        ''' <summary>
        ''' Counted lazily: -1 means not yet counted, and the first read queries the database with
        ''' the current filters. The setter also updates TotalPages when PageSize is positive; 23
        ''' rows at size 10 give 3 pages.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = BaseDepartmentsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        ''' <summary>
        ''' -1 means unknown; LoadData sets it to 0 when no query runs.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        ''' <summary>
        ''' When still unknown (-1), the page count is computed from TotalRecords and PageSize,
        ''' which may trigger the record count.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
                End If
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Protected _TotalPages As Integer = -1

        ''' <summary>
        ''' Set by the Last button and by LoadData's empty-page fallback. It is not written to view
        ''' state, so it lasts for the current request only.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean

        ''' <summary>
        ''' The active sort. OrderSort_SelectedIndexChanged and the reset handlers change it; view
        ''' state and session carry it between requests.
        ''' </summary>
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Typed view of the base class's _DataSource. LoadData sets it, and DataBind and
        ''' AddNewRecords read it.
        ''' </summary>
        Public Property DataSource() As DepartmentsRecord()
            Get
                Return CType(Me._DataSource, DepartmentsRecord())
            End Get
            Set(ByVal value() As DepartmentsRecord)
                Me._DataSource = value
            End Set
        End Property
#End Region  'Helper Properties

#Region "Convenience methods to get/set the values of fields/properties."

        ''' <summary>
        ''' Each control accessor below searches the control tree by ID on every call rather than
        ''' caching the result, and casts it to the expected type.
        ''' </summary>
        Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property ExcelButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExcelButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property FilterButton() As IThemeButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
            End Get
        End Property

        Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property ImportButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImportButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property NameFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property

        Public ReadOnly Property NameLabel1() As Literal
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameLabel1"), Literal)
            End Get
        End Property

        Public ReadOnly Property NewButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property OrderSort() As DropDownList
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property PDFButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PDFButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property ResetButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property SearchText() As TextBox
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), TextBox)
            End Get
        End Property

        Public ReadOnly Property SortByLabel() As Label
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"), Label)
            End Get
        End Property

        Public ReadOnly Property Title() As Literal
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
            End Get
        End Property

        Public ReadOnly Property WordButton() As ImageButton
            Get
                Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WordButton"), ImageButton)
            End Get
        End Property

#End Region


#Region "Methods to get/set properties of web controls in the selected record"

        ''' <summary>
        ''' URL expressions are evaluated through the page, passing this control, so its
        ''' EvaluateExpressions override supplies the values for parameters aimed at this table.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function


        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            ' Only URLs with parameters addressed to this control are processed; any other URL is
            ' returned unchanged.
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

            If (needToProcess) Then
                Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl
                ' A URL that still contains "{" needs a record. With no selected row this throws
                ' the localized no-record-selected error; GetSelectedRecordControl here returns
                ' Nothing.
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


        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

            If (needToProcess) Then
                Dim recCtl As DepartmentsTableControlRow = Me.GetSelectedRecordControl
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As DepartmentsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' When session values are not wanted, the last argument False is passed; otherwise
                ' the default overload is used.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url
        End Function


        Public Overridable Function GetSelectedRecordControl() As DepartmentsTableControlRow
            ' This table has no row selection, so every caller gets Nothing unless a derived class
            ' overrides it.
            Return Nothing
        End Function


        Public Overridable Function GetSelectedRecordControls() As DepartmentsTableControlRow()
            Dim selectedList As ArrayList = New ArrayList()
            ' Returns an empty array, so DeleteSelectedRecords throws the no-record-selected error
            ' unless this is overridden.
            Return CType(selectedList.ToArray(GetType(DepartmentsTableControlRow)), DepartmentsTableControlRow())
        End Function


        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList As DepartmentsTableControlRow() = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If


            Dim recCtl As DepartmentsTableControlRow
            For Each recCtl In recList
                ' Deferred deletion only hides the rows and records their ids; SaveData performs
                ' the deletes later. Immediate deletion deletes each row now and flags a full
                ' reload in PreRender.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)
                    End If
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


        Public Overridable Function GetRecordControls() As DepartmentsTableControlRow()
            ' Finds every descendant with the row ID, across all repeater items, and returns them
            ' in the order the search finds them.
            Dim recList() As System.Web.UI.Control = MiscUtils.FindControlsRecursively(Me, "DepartmentsTableControlRow")
            Dim recCtlList As List(Of DepartmentsTableControlRow) = New List(Of DepartmentsTableControlRow)()
            Dim recCtl As DepartmentsTableControlRow
            For Each recCtl In recList
                recCtlList.Add(recCtl)
            Next
            Return recCtlList.ToArray()
        End Function

#End Region


#Region "Helper Properties"

        ''' <summary>
        ''' Hides the base Page property with a typed version. DirectCast throws if the hosting page
        ''' is not a BaseApplicationPage.
        ''' </summary>
        Public ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
