Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Collections.Generic

Imports System.ComponentModel

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business

Namespace Controls.Show_UserRole_Table_Mobile

''' <summary>
''' Lists user-role assignments with role and user filters, single-column sorting, page-by-page
''' loading and deferred row deletion. Selections travel between requests in session and view state.
''' </summary>
Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        Private _DeletedRecordIds As String

        ''' <summary>
        ''' -1 in _TotalRecords and _TotalPages marks a value not yet computed; LoadData sets both
        ''' to 0 when there is nothing to query.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1  ' Contains the page number of the last page
        Protected _DisplayLastPage As Boolean

        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.

                If Not Me.Page.IsPostBack Then

                          Dim initialVal As String = ""
                          If Me.InSession(Me.OrderSort) Then
                             initialVal = Me.GetFromSession(Me.OrderSort)
                          End If

                          Dim dcc As ListItemCollection = Me.OrderSort.Items
                          If initialVal <> "" Then
                              If True Then
                                 ' A DropDownList rejects a SelectedValue that is not among its
                                 ' Items. The saved value is therefore added as an item first; the
                                 ' full list replaces it when the dropdown is populated during
                                 ' DataBind.
                                 dcc.Add(New ListItem(initialVal, initialVal))
                                 Me.OrderSort.SelectedValue = initialVal
                              End If
                          End If
                  End If

                If Not Me.Page.IsPostBack Then

                          Dim initialVal As String = ""
                          If Me.InSession(Me.RoleIDFilter) Then
                             initialVal = Me.GetFromSession(Me.RoleIDFilter)
                          Else
                             ' With no saved value, the initial filter comes from the "RoleID" URL
                             ' parameter; the user filter uses "UserId". An empty result leaves
                             ' the filter unselected.
                             initialVal = Me.EvaluateFormula("URL(""RoleID"")")
                          End If

                          Dim dcc As ListItemCollection = Me.RoleIDFilter.Items
                          If initialVal <> "" Then
                              If True Then
                                 dcc.Add(New ListItem(initialVal, initialVal))
                                 Me.RoleIDFilter.SelectedValue = initialVal
                              End If
                          End If
                  End If

                If Not Me.Page.IsPostBack Then

                          Dim initialVal As String = ""
                          If Me.InSession(Me.UserIDFilter) Then
                             initialVal = Me.GetFromSession(Me.UserIDFilter)
                          Else
                             initialVal = Me.EvaluateFormula("URL(""UserId"")")
                          End If

                          Dim dcc As ListItemCollection = Me.UserIDFilter.Items
                          If initialVal <> "" Then
                              If True Then
                                 dcc.Add(New ListItem(initialVal, initialVal))
                                 Me.UserIDFilter.SelectedValue = initialVal
                              End If
                          End If
                  End If


                  ' Setup default sort

                      If Me.InSession(Me,"Order_By") Then

                          Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))

                      Else

                        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)

                    End If

                    ' The page size defaults to 20 when none is saved. CInt throws if the saved
                    ' text is not numeric.
                    Me.PageSize = CInt(Me.GetFromSession(Me,"Page_Size", "20"))

        End Sub

        ''' <summary>
        ''' SaveControlsToSession_Ajax runs first, so the ajax overload of CreateWhereClause sees
        ''' this request's filter selections. Handlers are added on every load because handlers
        ''' added with AddHandler are not kept between requests.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' BTW., data binding goes into BaseControl.PreRender, not here...

                Me.SaveControlsToSession_Ajax()

                ' Setup the pagination events.

                    AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

                    AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

                    AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

                    AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

                    AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

                Dim javascriptString As String = ""

                javascriptString = ""

                    AddHandler Me.NewButton.Click, AddressOf NewButton_Click

                    AddHandler Me.FilterButton.Button.Click, AddressOf FilterButton_Click

                    AddHandler Me.MenuButton.Button.Click, AddressOf MenuButton_Click

    ' to implement the event handler use: Protected Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) Handles OrderSort.SelectedIndexChanged
                AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged

    ' to implement the event handler use: Protected Sub RoleIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) Handles RoleIDFilter.SelectedIndexChanged
                AddHandler Me.RoleIDFilter.SelectedIndexChanged, AddressOf RoleIDFilter_SelectedIndexChanged

    ' to implement the event handler use: Protected Sub UserIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) Handles UserIDFilter.SelectedIndexChanged
                AddHandler Me.UserIDFilter.SelectedIndexChanged, AddressOf UserIDFilter_SelectedIndexChanged

        End Sub

        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try

                'Apply Join to the query if required.
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' A where clause that says not to run yields an empty table with both totals set
                ' to 0. BindPaginationControls reads that 0 as no pages and disables Next and
                ' Last.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)

                    Me.DataSource = CType(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

                    ' Add any new records
                    Me.AddNewRecords()

                    ' Set the DataSource properties that may be used by other controls, for
                    ' example, the TotalItems is used by Pagination control to update the total
                    ' number of items.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                ' Get the pages of records from database

                ' Get the sort order to use
                Dim orderBy As OrderBy = CreateOrderBy()

                ' Get information about all the pages
                ' setup the pageSize
                GetPageSize()

                ' Calculate page index as the last page (if DisplayLastPage is set)
                If Me.DisplayLastPage Then
                    ' A count already computed for this request is reused; otherwise the records
                    ' are counted with the current join and where clause.
                    Dim totalCount As Integer = If(Me._TotalRecords < 0, _
                        Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)

                    ' Example: 45 matching records with PageSize 20 gives Ceiling(2.25) = 3 pages,
                    ' so PageIndex becomes 2. With 0 records this gives -1, which the check below
                    ' clamps to 0.
                    Dim totalPageCount As Integer = CInt(Math.Ceiling(totalCount / PageSize))
                    Me.PageIndex = totalPageCount - 1
                End If

                ' Ensure page index is not out of range
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If
                ' Ensure page size is greater than 0
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

                Dim recList As ArrayList

                ' When rows are being added, the current row controls are reused instead of
                ' refetching. Existing rows keep their typed values through UIData, and
                ' AddNewRecords later puts the blank records in front.
                If Me.AddNewRecord > 0 Then
                    ' Create an array list for the records, and leave it
                    ' pre-populated with the new records
                    recList = New ArrayList()

                        ' Only existing rows are collected here. New rows are rebuilt by
                        ' AddNewRecords from their controls, so adding them here as well would
                        ' list them twice.
                        For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
                            If Not recCtl.IsNewRecord Then
                                recCtl.DataSource = recCtl.GetRecord()
                                recCtl.GetUIData()

                                recList.Add(recCtl.DataSource)
                                Me.UIData.Add(recCtl.PreservedUIData())
                            End If
                        Next

                    Me.DataSource = CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

                Else ' Normal page fetch

                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
                End If

                 ' calculate page index as the last page (if DisplayLastPage is set)
                 If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                 End If

                ' Update the UI
                Me.AddNewRecords()


            Catch ex As Exception
                ' report the error message to the end user
                Dim msg As String = ex.Message
                ' The rethrown exception's message joins both messages. Example: "Load failed"
                ' with inner "Timeout" becomes "Load failed InnerException: Timeout".
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

            ' This should not return columns marked as IsLazyLoad="True" by default.

            Dim joinColumns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

            ' joinColumns is created empty here, so the first branch is the one taken. That branch
            ' pages with Me.PageIndex and Me.PageSize; the pageIndex and pageSize arguments are
            ' used only by the dynamic query below.
            If joinColumns.Count = 0 Then
                ' No lazy load columns
                Return Business.BaseUserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If

            ' Need to execute a dynamic query
            Dim t As BaseClasses.Data.BaseTable = New Business.UserRoleTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(joinColumns)
            orderBy.ExpandForeignKeyColums = False
            Dim recList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        End Function

        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            ' This should not return columns marked as IsLazyLoad="True" by default.

            Dim joinColumns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

            ' As in GetRecords, joinColumns starts empty, so the count comes from the first
            ' branch.
            If joinColumns.Count = 0 Then
                ' No lazy load columns
                Return Business.BaseUserRoleTable.GetRecordCount(join, where)
            End If

            ' Need to execute a dynamic query
            Dim t As BaseClasses.Data.BaseTable = New Business.UserRoleTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(joinColumns)
            Return t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
        End Function

        Public Overrides Sub DataBind()
            ' The DataBind method binds your User Interface controls to the values from the database
            ' record(s).  If a single column from a record is to be bound to a Web server control,
            ' DataBind assigns the value of that column to the Text property or selected value of
            ' the control.

            ' If multiple records from a table are to be bound to a Web server control such as a
            ' list box, the DataSource property of the control is set to the multiple records returned
            ' by the GetRecords method.  Then the DataBind method of the server control is called.  The
            ' server control then loops through the records and renders each record as an item in the
            ' list box.

            ' You can override the DataBind Method to specify your User Interface controls are bound
            ' to the values from the database server.  Do not forget to call the MyBase.DataBind()
            ' method to ensure that binding is done for all objects, including the child controls
            ' of this control.

            ' Potentially, one could dynamically generate objects here, though that is not the best way
            ' to build the user interface.

            ' Call the DataBind method of the parent (BaseControl) class
            If Me.PageIndex = 0 Then

                MyBase.DataBind()

            End If

            ' Perform any record preprocessing
            Me.ClearControlsFromSession()

            ' If Control.DataSource is not initialized, it means there is no data
            ' to display for this table control.
            If (Me.DataSource Is Nothing) Then
                Return
            End If

            ' If needed fetch foreign key values
            Me.PreFetchForeignKeyValues()

            ' Bind the pagination controls
            Me.BindPaginationControls()

            ' Call the Set methods for each controls on the panel

                    Dim index As Integer
                    Dim rep as Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
                    If (rep Is Nothing) Then Return

                    ' On the first page, bind one placeholder item per page of records
                    If Me.PageIndex = 0 OrElse Me.PageIndex >= rep.Items.Count Then
                        Dim pageItems As New List(Of Object)()
                        ' This adds at least 101 placeholder items (0 To 100 is inclusive), one
                        ' per page slot for page-by-page loading, and one more for each page
                        ' past index 100 that is asked for.
                        For pageItemIndex As Integer = 0 To Math.Max(100, Me.PageIndex)
                            pageItems.Add(New Object())
                        Next
                        rep.DataSource = pageItems
                        rep.DataBind()
                    End If

                    ' The outer repeater's placeholders are bound when PageIndex is 0, or past
                    ' the last item; each later page binds its records into the inner repeater
                    ' of item Items(PageIndex).
                    Dim repInfinite As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(rep.Items(Me.PageIndex), "UserRoleTableControlRepeater1"), Repeater)
                    repInfinite.DataSource = Me.DataSource
                    repInfinite.DataBind()

                    index = 0
                    For Each repItem As RepeaterItem In repInfinite.Items

                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As UserRoleTableControlRow = CType(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                    ' DataSource and the inner repeater items are paired by position. UIData holds
                    ' earlier user input only for its leading rows, so it is applied only where an
                    ' entry exists.
                    recControl.DataSource = Me.DataSource(index)
                    If Me.UIData.Count > index Then
                      recControl.PreviousUIData = Me.UIData(index)
                    End If
                    recControl.DataBind()
                    ' Rows waiting for a deferred delete stay bound but hidden until SaveData
                    ' deletes them.
                    recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                    index += 1
                 Next

            Me.SetOrderSort()
            Me.SetRoleIDFilter()
                      Me.SetRoleIDLabel()
            Me.SetSortByLabel()
            Me.SetUserIDFilter()
                      Me.SetUserIDLabel()

            ' Controls that manipulate table schema require one to run delete, view or any other modes

            ' This should be the last call. The controls in this method use the same select query as DataBind
            Me.SetNewButton()
            Me.SetFilterButton()
            Me.SetMenuButton()

            ' Set Formula controls if any on Panel
            Me.SetFormulaControls()
        End Sub

        ' Set Formual control if exist any, to make it override this method in the inherited table control.
        Public Overridable Sub SetFormulaControls()

        End Sub

        Public Sub PreFetchForeignKeyValues()
            If IsNothing(DataSource) Then
                Return
            End If

            ' Preetch all display as values for foreign key columns that are set as 
            ' ApplyDisplayAsFk = "True"(in the table definition file). 

            Page.PregetDfkaRecords(BaseUserRoleTable.RoleID, Me.DataSource)

            Page.PregetDfkaRecords(BaseUserRoleTable.UserId0, Me.DataSource)

        End Sub
        Public Overridable Sub RegisterPostback()
            ' Add any event handler here to raise events.

        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
              e = New FormulaEvaluator(Nothing)
            End If

            ' Setup the formula evaluators
            e.Variables.Clear()
            If variables IsNot Nothing Then
              For Each item As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(item.Key, item.Value)
              Next

            End If
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me


            Dim val As Object = e.Evaluate(formula)

            ' A formula that evaluates to Nothing yields an empty string, not Nothing.
            If val Is Nothing Then
              Return ""
            End If
            ' if format is empty or Format(...) exists in formula, discard UserRoleTableControlDotNetFormat
            If Not String.IsNullOrEmpty(format) Then
               ' The format argument is applied only when the formula does not call Format(
               ' itself. This keeps a value from being formatted twice.
               If String.IsNullOrEmpty(formula) OrElse  formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtilsGEN.Format(val,format)
               End If
            End If

            Return val.ToString()
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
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

        Public Overridable Sub ResetControl()

            Me.RoleIDFilter.ClearSelection()

            Me.UserIDFilter.ClearSelection()

            Me.OrderSort.ClearSelection()
            ' The existing sort is cleared first; it is then replaced by the session sort, if any,
            ' or by the default order.
            Me.CurrentSortOrder.Reset()

            ' Apply Default Sort Order, if any

                    If Me.InSession(Me,"Order_By") Then

                            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me,"Order_By", Nothing))

                    Else

                        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)

                    End If

            Me.PageIndex = 0

        End Sub

        Public Overridable Sub ResetPageControl()
            ' Set the current page index to the first page
            Me.PageIndex = 0
        End Sub

        ' This function is required for setting the initial value of the
        ' pagination controls. 
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for UserRoleTableControl pagination.

            If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
              ' The page shown is 1-based. "0" is shown when the page has no records;
              ' Pagination_PageSizeButton_Click turns that into PageIndex -1, which LoadData
              ' clamps to 0.
              Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
              Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' PageIndex starts at 0 whereas TotalPage starts at 1
            ' Therefore PageIndex = TotalPage - 1 is the same as (pageIndex + 1 = TotalPage)mean on last page
            If Me.PageIndex = 0 Then
                 Me.Pagination.FirstPage.Enabled = False
            Else
                 Me.Pagination.FirstPage.Enabled = True
            End If

            ' A negative _TotalPages means the count has not been computed, so Last and Next stay
            ' enabled instead of forcing a count query. 0 means there is nothing to page through.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            Else
                If Me._TotalPages = 0 Then
                    Me.Pagination.LastPage.Enabled = False
                Else
                    If Me.PageIndex = Me.TotalPages - 1 then 
                        Me.Pagination.LastPage.Enabled = False
                    else
                        Me.Pagination.LastPage.Enabled = True 
                    End If

                End If
            End If

            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            Else
                If Me._TotalPages = 0 Then
                    Me.Pagination.NextPage.Enabled = False
                Else
                    If Me.PageIndex = Me.TotalPages - 1 then 
                        Me.Pagination.NextPage.Enabled = False
                    else
                        Me.Pagination.NextPage.Enabled = True 
                    End If

                End If
            End If

            If Me.PageIndex = 0 Then
                Me.Pagination.PreviousPage.Enabled = False
            Else
                Me.Pagination.PreviousPage.Enabled = True
            End If

        End Sub

        ''' <summary>
        ''' Rows on the deleted list are deleted, other visible rows are saved, and hidden rows not
        ''' on the list are skipped. Afterwards the rows are marked as existing records and the
        ''' deleted list is cleared, so a second save does not delete them again.
        ''' </summary>
        Public Overridable Sub SaveData()

            For Each recCtrl As UserRoleTableControlRow In Me.GetRecordControls()

              If Me.InDeletedRecordIds(recCtrl) Then
                recCtrl.Delete()
              ElseIf recCtrl.Visible Then
                recCtrl.SaveData()
              End If

            Next

              Me.DataChanged = True
              ' Reset Record Controls as data have been updated 
              Me.ResetData = True

            ' mark each row as not being a new row 

            For Each recCtrl As UserRoleTableControlRow In Me.GetRecordControls()
                recCtrl.IsNewRecord = False
            Next
            Me.DeletedRecordIds = Nothing
        End Sub

        ' Create the filter that will be used in the query to load the data to the table.
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
            Dim filter As New BaseClasses.Data.CompoundFilter()
            Return filter
        End Function

        ' Create the OrderBy that will be used in the query to load the data 
        ' to the table.
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy

            Return Me.CurrentSortOrder

        End Function

        ' Create the search condition based on the search filters specified
        ' The search where clause is added to query all records
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

            ' The shared table instance's InnerFilter is reset before each build, so conditions
            ' left over from earlier use are not applied to this query.
            Business.UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
            ' With the generated source code, we can't reliably know the source of this table.
            ' Therefore, we can't assume a clause based on its filters.
            ' As a result, this table will always display all records.
            Dim SearchFilter As Boolean = False
            ' Each selected filter adds an equality condition joined with AND. With no filter
            ' selected, the clause is empty and all records are returned.
            If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.RoleIDFilter) Then
                SearchFilter = True
                wc.iAND(BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.RoleIDFilter, Me.GetFromSession(Me.RoleIDFilter)), False, False)
            End If

            If BaseClasses.Utils.MiscUtils.IsValueSelected(Me.UserIDFilter) Then
                SearchFilter = True
                wc.iAND(BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.UserIDFilter, Me.GetFromSession(Me.UserIDFilter)), False, False)
            End If

            Return wc
        End Function

    Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
        ' This CreateWhereClause is used for loading the data.

        Business.UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        ' With the generated source code, we can't reliably know the source of this table.
        ' Therefore, we can't assume a clause based on its filters.
        ' As a result, this table will always display all records.
        Dim SearchFilter As Boolean = False
        ' Filter values come from session, not from the controls. The keys must match what
        ' SaveToSession stored for "RoleIDFilter_Ajax" and "UserIDFilter_Ajax" in
        ' SaveControlsToSession_Ajax.
        Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        Dim RoleIDFilterSelectedValue as String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "RoleIDFilter_Ajax"))
            If BaseClasses.Utils.MiscUtils.IsValueSelected(RoleIDFilterSelectedValue) Then
              SearchFilter = True

                  wc.iAND(Business.BaseUserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo,  RoleIDFilterSelectedValue, False, False)

            End If
        Dim UserIDFilterSelectedValue as String = CStr(HttpContext.Current.Session(HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "UserIDFilter_Ajax"))
            If BaseClasses.Utils.MiscUtils.IsValueSelected(UserIDFilterSelectedValue) Then
              SearchFilter = True

                  wc.iAND(Business.BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo,  UserIDFilterSelectedValue, False, False)

            End If

        Return wc
    End Function

    Public Overridable Function FormatSuggestions(prefixText as String, resultItem as String, columnLength as Integer, AutoTypeAheadDisplayFoundText as String, autoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String, resultList as ArrayList) as Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
     end Function

     Public Overridable Function FormatSuggestions(prefixText as String, resultItem as String, columnLength as Integer, AutoTypeAheadDisplayFoundText as String, autoTypeAheadSearch as String, AutoTypeAheadWordSeparators as String, resultList as ArrayList, stripHTML as Boolean) as Boolean
        If stripHTML
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' substringIndex is the case-insensitive position of prefixText in resultItem under the
        ' current culture, or -1 when it is absent.
        Dim substringIndex as Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim substringFound as String = ""
        Dim foundMatchAttheBeginingOfWord as Boolean = false
        Dim itemAppended as Boolean = false

        'If the string is found in the middle or near the end of the resulting text, and search 
        'is to be made for words starting with the search text, find the match starting at the beginning of the word
        If (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And substringIndex <> 0)
            ' The separators pattern and prefixText are joined into one regular expression. A
            ' match moves substringIndex to the start of that word-boundary match.
            Dim regexWordsStartingWith As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regexWordsStartingWith.IsMatch(resultItem) then
                substringIndex = regexWordsStartingWith.Match(resultItem).Index
                foundMatchAttheBeginingOfWord = true
            End If
            If substringIndex >= 0 AndAlso resultItem(substringIndex).ToString() <> " "
                Dim regexWordsStartingWithNonWordCharPrior As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regexWordsStartingWithNonWordCharPrior.IsMatch(resultItem) then
                    substringIndex = regexWordsStartingWithNonWordCharPrior.Match(resultItem).Index
                    foundMatchAttheBeginingOfWord = true
                End If
            end if
        End If

        'Obtain the substring to be displayed acording to the settings
        If substringIndex = 0 _
            or foundMatchAttheBeginingOfWord _
            or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")

            'find the default substring to display
            If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")

                Dim regexBeginingOfString As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexBeginingOfString.IsMatch(resultItem) then
                    substringIndex = regexBeginingOfString.Match(resultItem).Index
                    foundMatchAttheBeginingOfWord = true
                End If

                ' When the rest of the text from the match fits in columnLength, all of it is
                ' shown. Otherwise GetSubstringWithWholeWords takes a window that starts at the
                ' match. Example: a 40-character result, match at 30 and columnLength 20 gives a
                ' remainder of 10, so the tail is shown.
                If (Len(resultItem) - substringIndex) <= columnLength
                    If substringIndex = 0
                        substringFound = resultItem
                    Else
                        substringFound = resultItem.Substring(substringIndex)
                    End If
                Else
                    'take enclosing whole words only
                    substringFound = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex, substringIndex + columnLength, Utils.StringUtils.Direction.Forward)
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")
                ' CInt rounds half to even, so a columnLength of 25 gives 12 and 15 gives 8.
                Dim halfColumnLength as Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength
                    substringFound = resultItem
                ElseIf (substringIndex + Len(prefixText)) >= (Len(resultItem) - 1) _
                    OrElse (Len(resultItem) - substringIndex) < halfColumnLength

                    substringFound = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                Else
                    If(substringIndex <= halfColumnLength)
                        substringFound = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                    else
                        substringFound = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex - halfColumnLength, (substringIndex - halfColumnLength) + columnLength, Utils.StringUtils.Direction.Both)
                    End If
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")
                Dim regexWhiteSpace As New Regex("\s", RegexOptions.IgnoreCase)
                ' The shown text ends at the first whitespace after the match, or at the end of
                ' the text. Example: "Senior Admin Role" with a match at 7 ends at index 12 and
                ' shows "Senior Admin" when columnLength is at least 12.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(substringIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), substringIndex + 1) Else endOfMatch = substringIndex + 1
                If regexWhiteSpace.IsMatch(resultItem, endOfMatch)
                    substringIndex = regexWhiteSpace.Match(resultItem, endOfMatch).Index
                Else
                    substringIndex = resultItem.Length
                End If
                If substringIndex > Len(resultItem)
                    substringIndex = Len(resultItem)
                End If
                If substringIndex <= columnLength
                    substringFound = resultItem.Substring(0, substringIndex)
                Else
                    'take enclosing whole words only
                    substringFound = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex - columnLength, substringIndex, Utils.StringUtils.Direction.Backward)
                End If

            End If
            ' If the prefix is not inside the chosen window, no suggestion is added.
            Dim substringFoundIndex as Integer = substringFound.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            if(substringFoundIndex < 0 )
                return false
            End If 
            Dim regexLineBreakBefore as New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            ' if there was a line break don't include any text after the line break in the selection
            Dim breakIndex As Integer = -1
            ' Text from the first line break after the match onward is dropped. This cut does not
            ' move substringFoundIndex.
            If regexLineBreakBefore.IsMatch(substringFound, substringFoundIndex)
                breakIndex = regexLineBreakBefore.Match(substringFound, substringFoundIndex).Index
            End If
            If breakIndex > -1
                    'set found text besed on the sub string that have been found
                substringFound = substringFound.Substring(0, breakIndex)
            End If 

            ' RightToLeft searches backward from the match start. Everything up to and including
            ' the last line break before the match is dropped.
            Dim regexLineBreakAfter as New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase OR RegexOptions.RightToLeft)
            ' if there was a line break don't include any text before the line break in the selection
            breakIndex = -1
            If regexLineBreakAfter.IsMatch(substringFound, substringFoundIndex)
                breakIndex = regexLineBreakAfter.Match(substringFound, substringFoundIndex).Index
            End If
            If breakIndex > -1
                'set found text besed on the sub string that have been found'
                substringFound = substringFound.Substring(breakIndex + (regexLineBreakAfter.Match(substringFound, substringFoundIndex).Length))
            End If


            ' Empty results and entries already in resultList are skipped. The return value
            ' reports whether this call added one.
            If (Not String.IsNullOrEmpty(substringFound) AndAlso (Not resultList.Contains(substringFound))) Then

                resultList.Add(substringFound)
                itemAppended = True
            End If

        End If


        Return itemAppended
    End Function


        ' The GetPageSize method supports pagination.  Override this method to limit
        ' the maximum number of records that are allowed to be retrieved from the
        ' dataabase for this table.  The PageSize is used as the number of records
        ' to fetch per page, and is a property of the BaseTableControl.
        Protected Overridable Sub GetPageSize()
            If Me.Pagination.PageSize.Text.Trim <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        Protected Overridable Sub AddNewRecords()
            ' Create a new ArrayList to retain all the data records.

            Dim newRecordList As ArrayList = New ArrayList()
            ' Create an Arraylist to store information from and to the User Interface.
            ' AddNewRecords is called when the data is loaded from datasource or postpack from ui.
            ' uiData stores the data in ui, orignal user inputs, to preserve for postpacks with error.

            Dim uiData As New List(Of Hashtable)()

            ' On a postback, new rows are rebuilt from what the user typed in visible new-row
            ' controls. Hidden new rows, such as those removed by a deferred delete, are dropped.
            If Me.ResetData = False Then ' Postback
               ' Get the header row.
                Dim rep As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
                If (rep Is Nothing) Then Return

                ' Loop though the rows in the template.
                ' For each row, check if it is a new row.
                ' If a new row, create a new record and update record fields from rowdata.
                ' Add the record to the new record list.

                For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
                    If recCtl.Visible AndAlso recCtl.IsNewRecord() Then
                        Dim rec As New UserRoleRecord

                        If recCtl.RoleID.Text <> "" Then
                            rec.Parse(recCtl.RoleID.Text, BaseUserRoleTable.RoleID)
                        End If
                        If recCtl.UserId0.Text <> "" Then
                            rec.Parse(recCtl.UserId0.Text, BaseUserRoleTable.UserId0)
                        End If
                        uiData.Add(recCtl.PreservedUIData())
                        newRecordList.Add(rec)

                    End If
                Next

            End If

            ' Add any new record to the list.
            Dim index As Integer = 1
            ' Each blank record is inserted at index 0, and the matching empty Hashtable is
            ' inserted at index 0 of uiData. This keeps both lists in the same order; DataBind
            ' pairs them up by index.
            While index <= Me.AddNewRecord
                newRecordList.Insert(0, New UserRoleRecord())
                uiData.Insert(0, New Hashtable())
                index += 1
            End While
            ' Resetting AddNewRecord here keeps a later LoadData or AddNewRecords from adding the
            ' same blank rows again.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' DataSource must already be set; the ArrayList constructor throws on Nothing.
                ' LoadData always assigns DataSource before calling this.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            End If

            If uiData IsNot Nothing AndAlso uiData.Count > 0 Then
                ' UIData gets the same prefix as DataSource, so UIData(i) stays aligned with
                ' DataSource(i) in DataBind.
                Me.UIData.InsertRange(0, uiData)
            End If

        End Sub

        ' Routine to add a record to the list of deleted record Ids
        Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)

            ' New rows have no database record to delete, so they are never put on the list.
            If rec.IsNewRecord() Then
              Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are wrapped in brackets and joined with commas, for example "[3],[12]". The
            ' brackets let InDeletedRecordIds look for "[1]" without also matching "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ' Checks to see if a record is in the deleted list or not.
        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean

            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' This matches on the exact bracketed id; see AddToDeletedRecordIds for the format.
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


        Public Overridable Sub SetRoleIDLabel()

        End Sub

        Public Overridable Sub SetSortByLabel()

        End Sub

        Public Overridable Sub SetUserIDLabel()

        End Sub

        Public Overridable Sub SetOrderSort()
            ' This PopulateXXX is added as pagePreRender so the values in the filter dropdowns
            'retains after each Postback
            PopulateOrderSort(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
        End Sub

        Public Overridable Sub SetRoleIDFilter()
            ' This PopulateXXX is added as pagePreRender so the values in the filter dropdowns
            'retains after each Postback
            PopulateRoleIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.RoleIDFilter, Me.GetFromSession(Me.RoleIDFilter)), 500)
        End Sub

        Public Overridable Sub SetUserIDFilter()
            ' This PopulateXXX is added as pagePreRender so the values in the filter dropdowns
            'retains after each Postback
            PopulateUserIDFilter(BaseClasses.Utils.MiscUtils.GetSelectedValue(Me.UserIDFilter, Me.GetFromSession(Me.UserIDFilter)), 500)
        End Sub


        Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)

                    Me.OrderSort.Items.Clear()
                    ' append to the list
                    Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
                        Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Ascending}"), "RoleID Asc"))
                          Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Descending}"), "RoleID Desc"))

                         Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Ascending}"), "UserID Asc"))
                          Me.OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("User {Txt:Descending}"), "UserID Desc"))


                ' Set the selected value using the Web Utility method.  The helper method correctly
                ' handles null strings, etc.

                     Try
                      BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
                  Catch
                  End Try


                If Not Me.OrderSort.SelectedValue Is Nothing Then
                    If Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
                        Me.OrderSort.SelectedValue = Nothing
                    End If
                End If

        End Sub

        Protected Overridable Sub PopulateRoleIDFilter(ByVal selectedValue As String, ByVal maxItems As Integer)

                    Me.RoleIDFilter.Items.Clear()
                    ' Create a where clause for the filter RoleIDFilter.
                    ' This function is created in the UserRoleTableControl class.

                    Dim wc As WhereClause = CreateWhereClause_RoleIDFilter()

                        ' append to the list
                        Me.RoleIDFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
                        ' Setup the order by clause with the filter's display column.
                        Dim orderBy as New BaseClasses.Data.OrderBy(false, false)

                            orderBy.Add(JobApplicationSystem.Business.BaseRoleTable.RoleName, OrderByItem.OrderDir.Asc)

                        Dim arParams as IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

                      Dim otherTxt as String = Me.Page.GetResourceValue("Txt:Other", "JobApplicationSystem")

                        Dim RoleIDFilterDb As JobApplicationSystem.Business.RoleRecord() = Nothing
                        If wc.RunQuery

                            Dim itemNo As Integer = 0
                            Dim interatorInt As Integer = 0
                          Dim formulaifinfinite As New FormulaEvaluator(nothing)

                            Dim addedRecordsName As ArrayList = new ArrayList()

                             Do

                    ' Get the records from the database 
                    RoleIDFilterDb = Business.BaseRoleTable.GetRecords(wc, orderBy, interatorInt, maxItems)
                    ' Loop through the data base and put it into the control

                    For Each itemdb As JobApplicationSystem.Business.RoleRecord In RoleIDFilterDb

                        ' Create the item and add to the list control
                        Dim value as String = nothing
                        Dim colFormatedValue as String = Nothing

                        If itemdb.RoleIDSpecified Then

                            value = itemdb.RoleID.ToString()
                            ' Check if the item already exists.
                    If itemNo < maxItems AndAlso Me.RoleIDFilter.Items.FindByValue(value) Is Nothing Then

                                    ' Apply Display as Foreign Key, if any
                                    Dim isExpandableFk As [Boolean]= Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                                    If isExpandableFk AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                                        colFormatedValue = BaseUserRoleTable.GetDFKA(itemdb, BaseUserRoleTable.RoleID)
                                    End If
                                    ' The display-as-foreign-key text is used only when it is
                                    ' non-empty. Otherwise the formatted RoleName is used, and
                                    ' failing that, the raw value.
                                    If (Not isExpandableFk) Or String.IsNullOrEmpty(colFormatedValue) Then
                                      colFormatedValue = itemdb.Format(BaseRoleTable.RoleName)
                                    End If

                            If (colFormatedValue Is Nothing OrElse colFormatedValue.Trim = "") Then
                               ' if the string value is empty use the value
                                    colFormatedValue = value
                             End If
                                If IsNothing(colFormatedValue) Then
                                 colFormatedValue = ""
                                End If
                          ' Apply Text Trim if the dropdown list can only accept 50 characters
                          colFormatedValue = colFormatedValue.Trim()
                          ' Display text longer than 50 characters is cut to 50 and followed by
                          ' "...", so the text can be up to 53 characters long.
                          If colFormatedValue.Length > 50 Then
                              colFormatedValue = colFormatedValue.Substring(0,50) & "..."
                          End If
                          ' Check if the name value exists
                          Dim item As ListItem = RoleIDFilter.Items.FindByText(colFormatedValue)
                          ' When two records would show the same text, both items get an " (ID
                          ' value)" suffix. Example: roles "Admin" with ids 3 and 7 become "Admin
                          ' (ID 3)" and "Admin (ID 7)". A third "Admin" is still suffixed because
                          ' its name is in addedRecordsName. The id part is cut to at most 38
                          ' characters.
                          If Not IsNothing(item) Then
                                addedRecordsName.Add(colFormatedValue)
                                If Not String.IsNullOrEmpty(item.Value) Then
                                 item.Text = colFormatedValue & " (ID " & item.Value.Substring(0, System.Math.Min(item.Value.Length, 38)) & ")"
                                End If
                          End If
                          Dim newItem As ListItem = new ListItem(colFormatedValue, value)

                                Me.RoleIDFilter.Items.Add(newItem)
                                ' Append the ID to the name for ensuring name unique, 
                                ' but, add it only if the name value exists.
                                If addedRecordsName.Contains(colFormatedValue) AndAlso Not String.IsNullOrEmpty(value) Then
                                        newItem.Text = colFormatedValue & " (ID " & value.Substring(0, System.Math.Min(value.Length, 38)) & ")"
                                End If

                            itemNo = itemNo + 1 ' contributed to reach max

                     End If

                        End If

                    Next
                interatorInt += 1
                ' If the number of records is less than, continue to loop.
                Loop While RoleIDFilterDb.Length = maxItems AndAlso itemNo < maxItems

            End If


                ' Set the selected value using the Web Utility method.  The helper method correctly
                ' handles null strings, etc.

                     Try
                      ' A stored value that is not in the rebuilt list may make the helper throw;
                      ' that is swallowed here. The check below then clears any selection that
                      ' does not match an item, since assigning Nothing to SelectedValue clears
                      ' the selection.
                      BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.RoleIDFilter, selectedValue)
                  Catch
                  End Try


                If Not Me.RoleIDFilter.SelectedValue Is Nothing Then
                    If Me.RoleIDFilter.Items.FindByValue(Me.RoleIDFilter.SelectedValue) Is Nothing Then
                        Me.RoleIDFilter.SelectedValue = Nothing
                    End If
                End If

        End Sub

        Protected Overridable Sub PopulateUserIDFilter(ByVal selectedValue As String, ByVal maxItems As Integer)

                    Me.UserIDFilter.Items.Clear()
                    ' Create a where clause for the filter UserIDFilter.
                    ' This function is created in the UserRoleTableControl class.

                    Dim wc As WhereClause = CreateWhereClause_UserIDFilter()

                        ' append to the list
                        Me.UserIDFilter.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
                        ' Setup the order by clause with the filter's display column.
                        Dim orderBy as New BaseClasses.Data.OrderBy(false, false)

                            orderBy.Add(JobApplicationSystem.Business.BaseUserTable.Lastname, OrderByItem.OrderDir.Asc)

                            orderBy.Add(JobApplicationSystem.Business.BaseUserTable.Firstname, OrderByItem.OrderDir.Asc)

                        Dim arParams as IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

                      Dim otherTxt as String = Me.Page.GetResourceValue("Txt:Other", "JobApplicationSystem")

                        Dim UserIDFilterDb As JobApplicationSystem.Business.UserRecord() = Nothing
                        If wc.RunQuery

                            Dim itemNo As Integer = 0
                            Dim interatorInt As Integer = 0
                          Dim formulaifinfinite As New FormulaEvaluator(nothing)

                            Dim addedRecordsName As ArrayList = new ArrayList()

                             Do

                    ' Get the records from the database 
                    UserIDFilterDb = Business.BaseUserTable.GetRecords(wc, orderBy, interatorInt, maxItems)
                    ' Loop through the data base and put it into the control

                    For Each itemdb As JobApplicationSystem.Business.UserRecord In UserIDFilterDb

                        ' Create the item and add to the list control
                        Dim value as String = nothing
                        Dim colFormatedValue as String = Nothing

                        If itemdb.UserId0Specified Then

                            value = itemdb.UserId0.ToString()
                            ' Check if the item already exists.
                    If itemNo < maxItems AndAlso Me.UserIDFilter.Items.FindByValue(value) Is Nothing Then

                                    ' Apply Display as Foreign Key, if any
                                    Dim isExpandableFk As [Boolean]= Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                                    If isExpandableFk AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                                        colFormatedValue = BaseUserRoleTable.GetDFKA(itemdb, BaseUserRoleTable.UserId0)
                                    End If
                                    ' Without display-as text, the item shows the formatted
                                    ' UserId0, while the records are ordered by Lastname and then
                                    ' Firstname.
                                    If (Not isExpandableFk) Or String.IsNullOrEmpty(colFormatedValue) Then
                                      colFormatedValue = itemdb.Format(BaseUserTable.UserId0)
                                    End If

                            If (colFormatedValue Is Nothing OrElse colFormatedValue.Trim = "") Then
                               ' if the string value is empty use the value
                                    colFormatedValue = value
                             End If
                                If IsNothing(colFormatedValue) Then
                                 colFormatedValue = ""
                                End If
                          ' Apply Text Trim if the dropdown list can only accept 50 characters
                          colFormatedValue = colFormatedValue.Trim()
                          If colFormatedValue.Length > 50 Then
                              colFormatedValue = colFormatedValue.Substring(0,50) & "..."
                          End If
                          ' Check if the name value exists
                          Dim item As ListItem = UserIDFilter.Items.FindByText(colFormatedValue)
                          If Not IsNothing(item) Then
                                addedRecordsName.Add(colFormatedValue)
                                If Not String.IsNullOrEmpty(item.Value) Then
                                 item.Text = colFormatedValue & " (ID " & item.Value.Substring(0, System.Math.Min(item.Value.Length, 38)) & ")"
                                End If
                          End If
                          Dim newItem As ListItem = new ListItem(colFormatedValue, value)

                                Me.UserIDFilter.Items.Add(newItem)
                                ' Append the ID to the name for ensuring name unique, 
                                ' but, add it only if the name value exists.
                                If addedRecordsName.Contains(colFormatedValue) AndAlso Not String.IsNullOrEmpty(value) Then
                                        newItem.Text = colFormatedValue & " (ID " & value.Substring(0, System.Math.Min(value.Length, 38)) & ")"
                                End If

                            itemNo = itemNo + 1 ' contributed to reach max

                     End If

                        End If

                    Next
                interatorInt += 1
                ' If the number of records is less than, continue to loop.
                Loop While UserIDFilterDb.Length = maxItems AndAlso itemNo < maxItems

            End If


                ' Set the selected value using the Web Utility method.  The helper method correctly
                ' handles null strings, etc.

                     Try
                      BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.UserIDFilter, selectedValue)
                  Catch
                  End Try


                If Not Me.UserIDFilter.SelectedValue Is Nothing Then
                    If Me.UserIDFilter.Items.FindByValue(Me.UserIDFilter.SelectedValue) Is Nothing Then
                        Me.UserIDFilter.SelectedValue = Nothing
                    End If
                End If

        End Sub

        Public Overridable Function CreateWhereClause_RoleIDFilter() As BaseClasses.Data.WhereClause

            Dim wcError As Boolean = false     ' Set this flag to true on error so that empty wc is returned
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Static clause using the URL parameters if any.
            ' Add additional where clauses depending on runtime conditions to further restrict the items displayed in the list.

            Return wc
        End Function

        Public Overridable Function CreateWhereClause_UserIDFilter() As BaseClasses.Data.WhereClause

            Dim wcError As Boolean = false     ' Set this flag to true on error so that empty wc is returned
            Dim wc As WhereClause = new WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected tab.
            ' 4. Static clause using the URL parameters if any.
            ' Add additional where clauses depending on runtime conditions to further restrict the items displayed in the list.

            Return wc
        End Function

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            Try  ' Connect to the database

                ' The transaction wraps both LoadData and DataBind. The filter dropdowns are
                ' populated inside DataBind, so they are read within the same transaction.
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Data is reloaded and rebound only when no handler has flagged an error, and only
                ' for a page refresh, DataChanged or ResetData. Handlers therefore only set flags,
                ' and the actual query runs here, once per request.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data if the data has changed or on a postback from a non-Table control (most likely a pagination click
                        Me.LoadData()
                        Me.DataBind()  ' Rebind to refresh the data in the Table Control after processing any action.

                End If

            Catch ex As Exception
                ' Errors during reload are shown as a script alert and not rethrown.
                ' EndTransaction in Finally always runs, so the transaction opened above is closed
                ' on both paths.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

                  Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

                  Me.SaveToSession(Me.RoleIDFilter, Me.RoleIDFilter.SelectedValue)

                  Me.SaveToSession(Me.UserIDFilter, Me.UserIDFilter.SelectedValue)


            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me,"Order_By", Me.CurrentSortOrder.ToXmlString())
            End If

            Me.SaveToSession(Me,"Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me,"Page_Size", Me.PageSize.ToString())

             Me.SaveToSession(Me,"DeletedRecordIds", Me.DeletedRecordIds)

        End Sub
       ' Save control values to session for using during ajax call for listing data
       Protected  Sub SaveControlsToSession_Ajax()

            ' Save filter controls to values to session.

                Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)

                Me.SaveToSession("RoleIDFilter_Ajax", Me.RoleIDFilter.SelectedValue)

                Me.SaveToSession("UserIDFilter_Ajax", Me.UserIDFilter.SelectedValue)

               ' The path is kept under one session key that every page shares. The ajax where
               ' clause uses it to build its keys, so it reads the filter values of the page that
               ' last ran Load in this session.
               HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath

        End Sub


        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.

                    Me.RemoveFromSession(Me.OrderSort)

                    Me.RemoveFromSession(Me.RoleIDFilter)

                    Me.RemoveFromSession(Me.UserIDFilter)

            ' Remove sort, pagination and other settings from Session 
            Me.RemoveFromSession(Me,"Order_By")
            Me.RemoveFromSession(Me,"Page_Index")
            Me.RemoveFromSession(Me,"Page_Size")

            Me.RemoveFromSession(Me,"DeletedRecordIds")

        End Sub

    ' Load view state if data on a table is modified in the UI.
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then

                    Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)

              Else 
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)

                End If


            ' Load Page Index from View State, unless it is disabled
            Dim _PagingControl As Control = CType(Me.FindControl("Pagination"), Control)
            Dim paginationType As String = ""
            If _PagingControl IsNot Nothing
                Dim _PagingControllerControl As Control = CType(_PagingControl.FindControl("_Summary"), Control)
                If _PagingControllerControl IsNot Nothing
                    ' The Pagination control must contain "_Summary" as a TextBox; any other
                    ' control type makes this cast throw InvalidCastException.
                    If CType(_PagingControllerControl, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationType = "Infinite Pagination"
                    End If
                    If CType(_PagingControllerControl, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationType = "Infinite Pagination Mobile"
                    End If
                End If
            End If
            ' With "Infinite Pagination", the page index is never read back from view state. With
            ' the mobile variant, outside a request whose query string contains "InfiIframe", it
            ' is forced back to 0, so a full page load starts again from the first page.
            If  Not paginationType.Equals("Infinite Pagination") Then
                If  (Not CType(Me.Page, BaseApplicationPage).ClientQueryString.Contains("InfiIframe")) AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                ' SaveViewState stores Page_Index and Page_Size as Integers. CType to String and
                ' CInt convert them back, and a missing entry leaves the current value unchanged.
                Dim pageIndexStr As String = CType(ViewState("Page_Index"), String)
                If pageIndexStr IsNot Nothing Then 
                  Me.PageIndex = CInt(pageIndexStr)

                End If
            End If
            ' Load Page size from View State, if EnabledPageSize is set

            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
              Me.PageSize = CInt(pageSizeStr)

            End If

            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

        End Sub

        Protected Overrides Function SaveViewState() As Object
            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ' Page_Index and Page_Size are saved every time, so LoadViewState can restore the
            ' position and size on the next postback.
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            ViewState("DeletedRecordIds") = Me.DeletedRecordIds


            Return MyBase.SaveViewState()
        End Function

    ' event handler for ThemeButtonWithImage
    Public Overridable Sub SetNewButton()

    End Sub

    ' event handler for ThemeButtonMobile
    Public Overridable Sub SetFilterButton()

    End Sub

    ' event handler for ThemeButtonMobile
    Public Overridable Sub SetMenuButton()

    End Sub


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

                ' The last page index is not known until records are counted, so only the flag is
                ' set; LoadData computes the index.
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

                ' There is no upper bound here. If this moves past the end, LoadData finds an
                ' empty page and switches to the last page.
                Me.PageIndex += 1
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try

        End Sub

        ' event handler for Button with Layout MaterialLinkButton
         Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try

                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' Integer.Parse throws on non-numeric text. The catch then sets ErrorOnPage, so
                ' PreRender skips the reload for this request.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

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

                ' The index never goes below 0, and at the first page no reload is flagged.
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


        ' Generate the event handling functions for button events.

        ' event handler for ThemeButtonWithImage
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            ' Replace the table names and field names in the url.
            Dim url As String = "../UserRole/Add-UserRole-Mobile.aspx"

            If Me.Page.Request("RedirectStyle") <> "" Then
              url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

            ' Enclose all database retrieval/update code within Try-Catch-Finally statement
            ' Note that UI-level validation is done within the Control_PreRender
            ' event because Page.IsValid is not set to false at the button click event 
            ' (the Click event) when CausesValidation is set to false.

            Dim bCommit As Boolean = True
            Dim navUrl As String = ""
            Try
                ' Open the Database connection.

                DbUtils.StartTransaction

                ' The control resolves expressions against the selected row first, and the page
                ' then resolves whatever is left.
                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception
                ' Upon error, rollback the transaction

                Me.Page.RollBackTransaction(sender)
                bCommit = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            ' The redirect is outside the Try, so the ThreadAbortException that
            ' Response.Redirect(url) raises to end the response is not caught and reported as an
            ' error. Navigation happens only when building the URL succeeded.
            If bCommit Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If

        End Sub

        ' event handler for ThemeButtonMobile
         Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            Try

                ' Only the reload flag is set. The filter selections are read from the dropdowns
                ' when PreRender calls LoadData.
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally

            End Try

        End Sub

        ' event handler for ThemeButtonMobile
        Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As EventArgs)

            ' Replace the table names and field names in the url.
            Dim url As String = "../Menu Panels/StartMobile.aspx"

            If Me.Page.Request("RedirectStyle") <> "" Then
              url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

            ' Enclose all database retrieval/update code within Try-Catch-Finally statement
            ' Note that UI-level validation is done within the Control_PreRender
            ' event because Page.IsValid is not set to false at the button click event 
            ' (the Click event) when CausesValidation is set to false.

            Dim bCommit As Boolean = True
            Dim navUrl As String = ""
            Try
                ' Open the Database connection.

                DbUtils.StartTransaction

                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception
                ' Upon error, rollback the transaction

                Me.Page.RollBackTransaction(sender)
                bCommit = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            If bCommit Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If

        End Sub


        ' Generate the event handling functions for others

        ' event handler for Others 
        Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Sort values look like "RoleID Asc". After ToUpper and Split, the last token is the
        ' direction and the rest is the column name, matched against column names in upper case.
        ' Example: "USERID DESC" gives SortStr {"USERID","DESC"} and sortColumnName "USERID". For
        ' "--PLEASE_SELECT--" the only token is the whole value, so sortColumnName ends up empty.
        Dim sortColumnName As String = OrderSort.SelectedValue.ToUpper()
        Dim SortStr() As String = Split(sortColumnName, " ")
        If (sortColumnName <> "") Then 
            ' Replace removes every occurrence of the direction token, not only the trailing one,
            ' before the trailing space is trimmed.
            sortColumnName = sortColumnName.Replace(SortStr(SortStr.Length - 1), "").TrimEnd()
            For Each column As BaseClasses.Data.BaseColumn In BaseUserRoleTable.GetColumns()
                If column.Name.ToUpper() = sortColumnName Then
                    sortColumnName = column.InternalName.ToString()
                End If
            Next
        End If
            Dim col As BaseClasses.Data.OrderByItem = Me.CurrentSortOrder.Find(BaseUserRoleTable.GetColumnByName(sortColumnName))
            If col Is nothing OR Not me.CurrentSortOrder.Items is nothing
            ' Only one sort column is kept. A valid choice clears the previous order before its
            ' column is added.
            If Not (BaseUserRoleTable.GetColumnByName(sortColumnName)) Is Nothing Then Me.CurrentSortOrder.Reset()
            ' A GeoOrderBy is replaced with a plain OrderBy, the same default Control_Init and
            ' ResetControl use, before the new column is added.
            If TypeOf(Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy Then
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
            End If
            If sortColumnName <> "--PLEASE_SELECT--" Then
            If Not (BaseUserRoleTable.GetColumnByName(sortColumnName)) Is Nothing Then
                If SortStr(SortStr.Length - 1).Contains("ASC") Then
                    Me.CurrentSortOrder.Add(BaseUserRoleTable.GetColumnByName(sortColumnName), OrderByItem.OrderDir.Asc)
                ElseIf SortStr(SortStr.Length - 1).Contains("DESC") Then
                    Me.CurrentSortOrder.Add(BaseUserRoleTable.GetColumnByName(sortColumnName), OrderByItem.OrderDir.Desc)
                End If
            End If
            End If
            End If

           Me.DataChanged = True

        End Sub

        ' event handler for Others 
        Protected Overridable Sub RoleIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

          Me.DataChanged = True
        End Sub

        ' event handler for Others 
        Protected Overridable Sub UserIDFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

          Me.DataChanged = True
        End Sub


        Public Property TotalRecords() As Integer
            Get
            ' -1 means not yet counted; the first read counts the records with the current filters
            ' and keeps the result for later reads.
            If _TotalRecords < 0 Then
            ' Compute the total number of records. Return the row count from the database. This
            ' can be used by a pagination control to compute the total number of pages.

             _TotalRecords = Business.BaseUserRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If

            Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
            ' Setting the record count also sets the page count when PageSize is positive.
            ' Example: 45 records with PageSize 20 gives 3 pages.
            If PageSize > 0 Then
              TotalPages = CInt(Math.Ceiling(value / PageSize))
            End If
            _TotalRecords = value
            End Set
        End Property

        Public Property TotalPages() As Integer
            Get
            If _TotalPages < 0 Then
              ' Compute the total number of pages.
              TotalPages = CInt(Math.Ceiling(TotalRecords / PageSize))
            End If
            Return _TotalPages
            End Get
            Set(ByVal value As Integer)
            _TotalPages = value
            End Set

        End Property

        Public Property DisplayLastPage() As Boolean
            Get
            Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
            _DisplayLastPage = value
            End Set
        End Property

        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
            ' Populate this table Sort order property from the control sort order view state
            Return Me._CurrentSortOrder
            End Get
            Set (ByVal value As BaseClasses.Data.OrderBy)
            ' Sets the control's CurrentSortOrder when the table's property
            ' is set by the user of the table.

            Me._CurrentSortOrder = value
            End Set
        End Property

        Public Property DataSource() As Business.UserRoleRecord ()
            Get
              ' DirectCast throws if the base _DataSource holds anything other than a
              ' UserRoleRecord array.
              Return DirectCast(Me._DataSource, Business.UserRoleRecord())
            End Get
            Set(ByVal value As Business.UserRoleRecord())
              Me._DataSource = value
            End Set
        End Property


        Public ReadOnly Property FilterButton() As IThemeButtonMobile
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"),IThemeButtonMobile)

            End Get
        End Property

        Public ReadOnly Property MenuButton() As IThemeButtonMobile
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MenuButton"),IThemeButtonMobile)

            End Get
        End Property

        Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"),System.Web.UI.WebControls.ImageButton)

            End Get
        End Property

        Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"),System.Web.UI.WebControls.DropDownList)

            End Get
        End Property

        Public ReadOnly Property Pagination() As IInfinitePaginationMobile
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"),IInfinitePaginationMobile)

            End Get
        End Property

        Public ReadOnly Property RoleIDFilter() As System.Web.UI.WebControls.DropDownList
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDFilter"),System.Web.UI.WebControls.DropDownList)

            End Get
        End Property

        Public ReadOnly Property RoleIDLabel() As System.Web.UI.WebControls.Literal
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"),System.Web.UI.WebControls.Literal)

            End Get
        End Property

        Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"),System.Web.UI.WebControls.Label)

            End Get
        End Property

        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"),System.Web.UI.WebControls.Literal)

            End Get
        End Property

        Public ReadOnly Property UserIDFilter() As System.Web.UI.WebControls.DropDownList
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDFilter"),System.Web.UI.WebControls.DropDownList)

            End Get
        End Property

        Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
            Get

                    Return CType(        BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"),System.Web.UI.WebControls.Literal)

            End Get
        End Property


      public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String  
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
     End Function
         public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String  
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
     End Function

      Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
         Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        if needToProcess Then
            Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()

            ' A URL with a "{" placeholder meant for this table needs a checked row to fill it
            ' from, so none being selected is reported as an error. Without a placeholder, the URL
            ' is evaluated with no record.
            If recCtl Is Nothing  AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                 Dim rec As Business.UserRoleRecord = Nothing


            if recCtl IsNot Nothing Then 
              rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
      End Function

        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
         Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        if needToProcess Then
            Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()

            If recCtl Is Nothing  AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                 Dim rec As Business.UserRoleRecord = Nothing


            if recCtl IsNot Nothing Then 
              rec = recCtl.GetRecord()
            End If
            ' When includeSession is False, the overload that takes a final False argument is
            ' called; otherwise the same call as the three-argument version is made.
            if includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If    
        End If
        Return url
      End Function

            Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                ' The index counts all record controls, including hidden ones. -1 means no row is
                ' checked.
                If recControl.SelectRow.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
            End Function

            Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
            Dim selectedList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            ' When several rows are checked, only the first in control order is used.
            Return selectedList(0)
            End Function

            Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()

            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
            If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
                selectedList.Add(recControl)
            End If
            Next
            Return CType(selectedList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
            End Function

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
          Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
          If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
          End If

          Dim recCtl As UserRoleTableControlRow
          For Each recCtl In recList
            ' With deferred deletion, the row is only hidden and its id recorded; SaveData deletes
            ' it later. New rows are just hidden, and AddNewRecords then drops them because they
            ' are not visible.
            If deferDeletion Then
              If Not recCtl.IsNewRecord Then

                Me.AddToDeletedRecordIds(recCtl)

              End If
              recCtl.Visible = False

                recCtl.SelectRow.Checked = False

            Else

              recCtl.Delete()

              ' Setting the DataChanged to True results in the page being refreshed with
              ' the most recent data from the database.  This happens in PreRender event
              ' based on the current sort, search and filter criteria.
              Me.DataChanged = True
              ' Immediate deletion flags a full reload, so PreRender refetches with the current
              ' sort and filters.
              Me.ResetData = True
            End If
          Next

        End Sub

        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
            Dim recControls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
            Dim recList As New System.Collections.Generic.List(Of UserRoleTableControlRow)()
            Dim recControl As UserRoleTableControlRow
            For Each recControl In recControls
                recList.Add(recControl)
            Next
            Return recList.ToArray()
        End Function


        Public Shadows ReadOnly Property Page() As BaseApplicationPage
          Get
            Return CType(MyBase.Page,BaseApplicationPage)
          End Get
        End Property


End Class
End Namespace
