#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Imports BaseClasses.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

  
Namespace Controls.Show_Applications_Table_Mobile

#Region "Section 1: Do not modify this section."


''' <summary>
''' Table control for the mobile applications list. It loads one page of ApplicationsRecord rows
''' using the surname filter, search text and sort order, and binds them into nested repeaters.
''' Filter, sort, paging and pending deletes are kept across postbacks in ViewState and session.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl
#End Region

#Region "Section 2: You may safely modify the code in this section."

    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles Me.Init
            ' Saved values are restored only on the first request; on a postback the posted
            ' control values apply. A single item is added so SelectedValue can be set now.
            ' SetOrderSort and SetLastNameFilter rebuild the full list during DataBind and
            ' reselect it.
            If (Not Page.IsPostBack) Then
                Dim temp As String = ""
                If (InSession(Me.OrderSort)) Then
                    temp = GetFromSession(Me.OrderSort)
                End If
            If (temp <> "") Then
                    Me.OrderSort.Items.Add(New ListItem(temp, temp))
                    Me.OrderSort.SelectedValue = temp
                End If
            End If
            If (Not Page.IsPostBack) Then
                Dim temp As String = ""
                If (InSession(Me.LastNameFilter)) Then
                    temp = GetFromSession(Me.LastNameFilter)
                Else
                    ' Without a session value the surname filter falls back to the LastName URL
                    ' parameter.
                    temp = EvaluateFormula("URL(""LastName"")")
                End If
                If (temp <> "") Then
                    Me.LastNameFilter.Items.Add(New ListItem(temp, temp))
                    Me.LastNameFilter.SelectedValue = temp
                End If
            End If
            If (Not Page.IsPostBack) Then
                Dim temp As String = ""
                If (InSession(Me.SearchText)) Then
                    temp = GetFromSession(Me.SearchText)
                End If
            If (temp <> "") Then
                    Me.SearchText.Text = temp
                End If
            End If
            If (InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If
        ' Page_Size defaults to 20. A stored value that is not a whole number makes CInt throw.
        Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "20"))
    End Sub
    
            Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' This runs on every load, before any event handler, so the autocomplete web method sees
        ' the filter and search values of the latest request.
        SaveControlsToSession_Ajax()

        ' Setup the event handlers
                AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
                AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
                AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
                AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
                AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        ' Setup the filter and search events.
    
        Dim displayFilter As String
        displayFilter = ""
                ' Handlers are not kept between requests, so they are attached on every load.
                ' Postback events fire after Load, so attaching them here is early enough.
                AddHandler NewButton.Click, AddressOf NewButton_Click
                AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click
                AddHandler MenuButton.Button.Click, AddressOf MenuButton_Click
                AddHandler SearchButton.Button.Click, AddressOf SearchButton_Click
                AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
                AddHandler Me.LastNameFilter.SelectedIndexChanged, AddressOf LastNameFilter_SelectedIndexChanged
    End Sub
    
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

        ' The WHERE clause will be empty when displaying all records in table.
        Dim wc As WhereClause = CreateWhereClause()
        ' A where clause that says not to run gives an empty page with zero records and zero
        ' pages, which disables Next and Last in BindPaginationControls.
        If wc IsNot Nothing AndAlso Not wc.RunQuery Then
            ' Initialize an empty array of records
            Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(Business.ApplicationsRecord)), Business.ApplicationsRecord())
            ' Add records to the list if needed.
            AddNewRecords()

            ' Finally, Set the total number of records available
                    Me._TotalRecords = 0
                    Me._TotalPages = 0

            ' exit the function, we are ready with an empty list.
            Exit Sub
        End If

        ' Call OrderBy to determine in which order the records will be returned.
        Dim orderByClause As OrderBy = CreateOrderBy()

        ' Call GetPageSize to determine the PageSize.
        Me.GetPageSize()

        ' Display the last page.
        If (Me.DisplayLastPage) Then
            ' determine the PageIndex by executing a query
            Dim count As Integer
            ' A _TotalRecords below 0 means the count is not known yet. A known count is reused
            ' instead of running the count query again.
            If Me._TotalRecords < 0 then
                count = GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            Else
                count = Me._TotalRecords
            End If
            ' Example: 45 records with PageSize 20 give Math.Ceiling(2.25) = 3 pages, so PageIndex
            ' becomes 2. With 0 records the index becomes -1, which the clamp below turns into 0,
            ' so this step must stay before that clamp.
            Dim lastPage As Integer = CInt(Math.Ceiling(count / Me.PageSize))
                    Me.PageIndex = lastPage - 1
        End If

        ' Get the PageIndex
                If (Me.PageIndex < 0) Then
                    Me.PageIndex = 0
        End If

        ' Make sure that PageSize is at least 1. This can only the case if the
        ' user manually enters an invalid value in URL.
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
        End If

        ' Add records to the list if needed.
                If (Me.AddNewRecord > 0) Then
            Dim newRecordList As New ArrayList()

            ' Loop through all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
                    Dim recCtl As ApplicationsTableControlRow
                    ' While adding rows, existing rows are rebuilt from their controls instead of
                    ' requerying, so edits already typed into them are kept. Blank rows are added
                    ' afterwards by AddNewRecords.
                    For Each recCtl In Me.GetRecordControls()
                        If Not recCtl.IsNewRecord Then
                            
                            recCtl.DataSource = recCtl.GetRecord()
                            recCtl.GetUIData()
                            newRecordList.Add(recCtl.DataSource)
                            Me.UIData.Add(recCtl.PreservedUIData())
                        End If
                    Next

            Me.DataSource = DirectCast(newRecordList.ToArray(GetType(Business.ApplicationsRecord)), Business.ApplicationsRecord())
        Else
            ' Read the records from the database.
                    Me.DataSource = GetRecords(joinFilter, wc, orderByClause, Me.PageIndex, Me.PageSize)
        End If

        ' Add records to the list if needed.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    ' An empty page, such as one past the end after NextPage, falls back to the
                    ' last page. The flag is set before the recursive call, so LoadData recurses
                    ' at most once.
                    Me.DisplayLastPage = True
                    LoadData()
                    Exit Sub
                End If

        AddNewRecords()
        Catch ex As Exception
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            ' Callers see a single exception whose message joins the outer and inner messages. Its
            ' inner exception is the original's inner exception, not the original itself.
            Throw New Exception(msg, ex.InnerException)
        End Try

    End Sub

        ''' <summary>
        ''' Retrieves the data from the database as records.
        ''' </summary>
        ''' <param name="join">The join.</param>
        ''' <param name="where">The where clause.</param>
        ''' <param name="orderBy">The order by clause.</param>
        ''' <param name="pageIndex">Index of the page.</param>
        ''' <param name="pageSize">Size of the page.</param>
        ''' <returns>An array of records retrieved from the database.</returns>
        ''' <remarks>
        ''' This function performs the query on the database and returns the retrieved records.
        ''' </remarks>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As Business.ApplicationsRecord()
            Dim cols As New ColumnList()

    If cols.Count = 0 Then
                Return Business.BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
    End If

            Dim t As New Business.ApplicationsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(cols)
            orderBy.ExpandForeignKeyColums = False

            Dim records As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
           
            Return DirectCast(records.ToArray(GetType(Business.ApplicationsRecord)), Business.ApplicationsRecord())
        End Function

        ''' <summary>
        ''' Performs the query based on the passed parameters and returns the number of records found.
        ''' </summary>
        ''' <param name="join">The join.</param>
        ''' <param name="where">The where clause.</param>
        ''' <returns>The number of records found in the database based on the query parameters.</returns>
        ''' <remarks>
        ''' This function performs the query on the database and returns the number of records found.
        ''' </remarks>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            Dim cols As New ColumnList()
            If cols.Count = 0 Then
                Return Business.BaseApplicationsTable.GetRecordCount(join, where)
            End If

            Dim t As New Business.ApplicationsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(cols)
            Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        
        End Function


        ''' <summary>
        ''' Shows the current page of records in the table control.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the records
            ' in the currently loaded page of records.

            If (Me.PageIndex = 0) Then
                ' We need to call base version for the first Databind.
                MyBase.DataBind()
            End If

    ' Once the table binds, the filter, sort, paging and deleted-row values are removed from
    ' session; ViewState carries them across later postbacks.
    ClearControlsFromSession()

    If Me.DataSource Is Nothing Then
        Exit Sub
    End If


    ' Call the Set methods for each controls on the panel

    ' We first bind the fields in the parent panel so that we can find the
    ' repeater control in this panel.
    '
    BindPaginationControls()

            ' We mark this pass the index of the row in the table control.
            Dim index As Integer = 0
            
            ' We then bind the fields in the repeater item panel for each repeater item.
            Dim rep1 As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), WebControls.Repeater)
	If rep1 Is Nothing Then
            ' Controls have not been created, so dont attempt to databind or set values to the controls
            Exit Sub
        End If
  
            ' This code add one dummy row at the start of the page so that we can render the
            ' header rows to databind the table column headers.
            If (Me.PageIndex = 0 OrElse Me.PageIndex >= rep1.Items.Count) Then
                ' On the first page, or for a page past the last item, the outer repeater gets
                ' placeholder objects from 0 to PageIndex, at least 101 (0 to 100 inclusive). They
                ' exist only so that its items, and the header rows inside them, can be bound
                ' against.
                Dim records As New List(Of Object)()
                Dim i As Integer
                For i = 0 To Math.Max(100, Me.PageIndex)
                    records.Add(New Object())
                Next

                rep1.DataSource = records
                rep1.DataBind()

            End If
            
            ' Each page's records are bound into the inner repeater of the outer item at
            ' PageIndex. Later pages reuse the outer items already there instead of rebinding
            ' them.
            Dim rep2 As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(rep1.Items(Me.PageIndex), "ApplicationsTableControlRepeater1"), WebControls.Repeater)
            ' set the DataSource to the array of records for the current page
            rep2.DataSource = Me.DataSource
            rep2.DataBind()
            
            
            For Each repItem As WebControls.RepeaterItem In rep2.Items
                Dim recCtl As ApplicationsTableControlRow = DirectCast(MiscUtils.FindControlRecursively(repItem, "ApplicationsTableControlRow"), ApplicationsTableControlRow)
                ' set the DataSource for each record control to the corresponding record at index
                recCtl.DataSource = Me.DataSource(index)
            
            ' set the ShowUIData grid property for a record control. This value of this property
            ' decides if User Interface Data will be preserved in the grid.
            If Me.UIData.Count > index Then
                ' UIData is indexed in step with DataSource. AddNewRecords inserts new rows' UI
                ' data at the front to keep the two aligned.
                recCtl.PreviousUIData = Me.UIData(index)
            End If
      
                ' call DataBind on the record control to display the record data
                recCtl.DataBind()

                
                ' record controls inside repeaters are not automatically made visible/invisible
                ' according to the DeletedRecordsIds property, so do so manually.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                
                ' increment the index variable, which counts the row index
                index += 1
                
            Next

            ' We then do the same for each of the other panels. 
            ' Set the Visibility for each of the other panels. You can choose what
            ' panel to show as you wish. This is just a setup of the current 
            ' state of the data.

            
    SetLastNameFilter()
    SetLastNameLabel()
    SetOrderSort()
    SetSearchText()
    SetSortByLabel()
    
    SetNewButton()
    SetFilterButton()
    SetMenuButton()
    SetSearchButton()
    SetFormulaControls()
        End Sub
    
        Public Overridable Sub SetFormulaControls()
        
        End Sub
    
        Public Overridable Sub RegisterPostback()
        
        
            
        End Sub
        
        ''' <summary>
        ''' Evaluates a formula on dataSourceForEvaluate and formats the result.
        ''' A runtime exception is thrown if formula can not be evaluated.
        ''' 
        ''' The format string is expected to be something like {0:d} or {0:yyyy/MM/dd}.
        ''' Pass in null no format is desired.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean, _
            ByVal e As FormulaEvaluator) As String

            ' A fresh evaluator is made when none is passed. A passed one has its variables
            ' replaced, not merged.
            If (e Is Nothing) Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()

            If (variables IsNot Nothing) Then
                Dim en As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                Do While en.MoveNext()
                    e.Variables.Add(en.Current.Key, en.Current.Value)
                Loop
            End If

            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            Dim result As Object = e.Evaluate(formula)

            ' A formula that yields Nothing gives an empty string.
            If result Is Nothing Then
                Return ""
            End If

            ' return the formatted result
            If Not String.IsNullOrEmpty(format) Then
                ' When the formula already calls Format( the result is returned unformatted, so it
                ' is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If

            Return result.ToString()
        End Function
        ''' <summary>
        ''' The shorter overloads pass includeDS = True and no evaluator unless one is given.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
         ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
         ByVal format As String, _
         ByVal variables As IDictionary(Of String, Object), _
         ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String, _
          ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
         ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
    
        Public Overridable Sub ResetControl()
    
        Me.LastNameFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = ""
        ' The sort is reset and then replaced by the session copy when one exists, otherwise by a
        ' new OrderBy(True, False), the same default Control_Init uses.
        Me.CurrentSortOrder.Reset()
        If (InSession(Me, "Order_By")) Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
        Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If
    
    ' With the filters cleared, the first page is shown again.
    Me.PageIndex = 0
        End Sub
    
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub


    ' Since this is a dynamic table, we need to give it an opportunity to setup default 
    ' state when displayed for the first time.
    
    ''' <summary>
    ''' Setup the pagination controls.
    ''' </summary>
    Protected Overridable Sub BindPaginationControls()

        ' Setup the pagination controls.

        ' Bind the buttons for ApplicationsTableControl pagination.
        
    If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
        ' CurrentPage is shown 1-based; an empty page shows 0.
        Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
    Else
        Me.Pagination.CurrentPage.Text = "0"
    End If
        
    Me.Pagination.PageSize.Text = Me.PageSize.ToString()
    
    Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
    ' A _TotalPages below 0 means the total is unknown, so Last stays enabled rather than running
    ' a count here; 0 pages disable it. The field is read directly so the TotalPages getter does
    ' not trigger the count query.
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
        ''' Saves the data from the table to the database.
        ''' </summary>
        Public Overridable Sub SaveData()
    
            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In Me.GetRecordControls()
    
                If Me.InDeletedRecordIds(recCtl) Then
                    ' Delete any pending deletes. These records were not deleted, because a ValidateDelete
                    ' handler returned false and cancelled the delete operation.
                    recCtl.Delete()

                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' Marking the data changed and reset makes PreRender reload from the database and
            ' stops AddNewRecords from rebuilding rows out of the old controls.
            Me.DataChanged = True
            Me.ResetData = True
    
            ' After saving, no row counts as new any more, so later deletes and reloads treat them
            ' as stored records.
            For Each recCtl In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next

            ' Set DeletedRecordIds to null because all the deletes specified by the user were processed.
            Me.DeletedRecordIds = Nothing
        End Sub
    
        
        ''' <summary>
        ''' Creates a filter that will be used to join the base table with other tables or
        ''' filter on fields from other tables.
        ''' </summary>
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            ' The code creates a BaseClasses.Data.CompoundFilter object which can be used to add user-defined joins.
            ' Example: join.AddJoin(TableInDB.TableColumn, MasterTable.MasterColumn);            

            Dim join As New CompoundFilter()
            
            Return join
        End Function
        
        ''' <summary>
        ''' Creates a filter based on user input in the table user interface controls.
        ''' </summary>
        Public Overridable Function CreateOrderBy() As OrderBy
            ' The code creates a BaseClasses.Data.OrderBy object which can be modified to 
            ' specify which fields will be used to order returned data from the database.
            Return Me.CurrentSortOrder
        End Function


        ''' <summary>
        ''' Creates a filter based on user input in the table user interface controls.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            ' The InnerFilter of the shared table Instance is cleared before the new clause is
            ' built.
            Business.ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            
            Dim searchMatchOptionText As String
            Dim iter As Integer
            Dim columns As ColumnList
            Dim whereSearchString As WhereClause
            Dim col As BaseColumn

        ' ANDs within Section
        
        ' OR conditions 

            ' For each item that is selected in the LastNameFilter list, add a search condition to
            ' match records that have a matching value in the LastName field.

            Dim hasLastNameFilterValue As Boolean = False
            If (MiscUtils.IsValueSelected(LastNameFilter)) Then
    
                hasLastNameFilterValue = True
                
            wc.iAND(Business.BaseApplicationsTable.LastName, BaseFilter.ComparisonOperator.EqualsTo, MiscUtils.GetSelectedValue(LastNameFilter, Me.GetFromSession(Me.LastNameFilter)), False, False)
            End If
            
            If (MiscUtils.IsValueSelected(Me.SearchText)) Then
                If (Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    ' The placeholder prompt text counts as no search, so it is cleared rather
                    ' than matched.
                    Me.SearchText.Text = ""
                Else
                    If Me.SearchText.Text.StartsWith("...")
                        ' These steps rewrite SearchText.Text itself, so the trimmed text is what
                        ' the user sees and what SaveControlsToSession stores.
                        Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                    End If
                    If Me.SearchText.Text.EndsWith("...")
                        Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)   
                        iter = Me.SearchText.Text.Length - 1
                        ' Example: "Smith Jo..." loses the dots to give "Smith Jo", then is cut
                        ' back to the last whitespace to give "Smith", dropping the partial word.
                        ' When no whitespace follows the first character, the text is kept as it
                        ' is.
                        While (iter > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(iter)))
                            iter = iter - 1
                        End While
                        If iter > 0 Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, iter)
                        End If
                    End If
                End If
                searchMatchOptionText = MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText))
                If MiscUtils.IsValueSelected(Me.SearchText) Then
                    whereSearchString = New WhereClause()
        
                    ' Note that AutoTypeAheadSearch could also be set to "WordsStartingWithSearchString".
                    ' The default is set to "AnywhereInString".
                        columns = New ColumnList()
                        columns.Add(Business.BaseApplicationsTable.LastName, True)
                        For Each col In columns
                            whereSearchString.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)
                        Next
                    wc.iAND(whereSearchString)
                End If
            End If
            Return wc
        End Function

        ''' <summary>
        ''' Creates a filter based on user input in the table user interface controls.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            Business.ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
            Dim hasLookupControlValue As Boolean = False
            
            Dim path As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"),String)
            
            Dim controlvalue As String
            
            ' The web method has no posted control values, so the surname filter comes from the
            ' copy SaveControlsToSession_Ajax keeps in session. The key joins the session id, the
            ' page path stored there and the suffix.
            controlvalue = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & path & "LastNameFilter_Ajax"))
            If MiscUtils.IsValueSelected(controlvalue) Then
                
                hasLookupControlValue = True
                wc.iAND(Business.BaseApplicationsTable.LastName, BaseFilter.ComparisonOperator.EqualsTo, controlvalue, false, false)
            End If
    
            ' Only searches coming from SearchText are applied; other sources get just the surname
            ' filter.
            If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
                Dim iter As Integer
                Dim trimmedSearch as String = searchText
                If (searchText.StartsWith("...")) Then
                    trimmedSearch = searchText.Substring(3, searchText.Length - 3)
                End If
                If (trimmedSearch.EndsWith("...")) Then
                    trimmedSearch = trimmedSearch.Substring(0, trimmedSearch.Length - 3)
                    iter = trimmedSearch.Length - 1
                    While (iter > 0 AndAlso Not Char.IsWhiteSpace(trimmedSearch.Chars(iter)))
                        iter = iter - 1
                    End While
                    If iter > 0 Then
                        trimmedSearch = trimmedSearch.Substring(0, iter)
                    End If
                End If
                trimmedSearch = trimmedSearch.Trim()
                If MiscUtils.IsValueSelected(trimmedSearch) Then
                    Dim whereSearchString As New WhereClause()
                    Dim columns As ColumnList
                    
                ' The default is set to "AnywhereInString".
                    If (StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then
                        columns = New ColumnList()
                        columns.Add(Business.BaseApplicationsTable.LastName, True)
                        For Each col As BaseColumn In columns
                            whereSearchString.iOR(col, BaseFilter.ComparisonOperator.Starts_With, trimmedSearch, True, False)
                            whereSearchString.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & trimmedSearch, True, False)
                        Next
                    Else
                        columns = New ColumnList()
                        columns.Add(Business.BaseApplicationsTable.LastName, True)
                        For Each col As BaseColumn In columns
                            whereSearchString.iOR(col, BaseFilter.ComparisonOperator.Contains, trimmedSearch, True, False)
                        Next
                    End If
                    wc.iAND(whereSearchString)
                End If
            End If

            Return wc
        End Function
    
        ''' <summary>
        '''  Retrieve a list of LastName objects with description
        '''  matching 'prefixText' and complies to other filter conditions.
        ''' </summary>
        <System.Web.Services.WebMethod(), System.Web.Script.Services.ScriptMethod()> _
        Public Overridable Function GetAutoCompletionList_SearchText(prefixText As String, count As Integer) As String()
            
            Dim result As ArrayList = New ArrayList()
            Dim itemList As ArrayList = New ArrayList()
            Dim join As CompoundFilter = CreateCompoundJoinFilter()                
            ' A count of 0 means the default of 10 suggestions.
            If (count = 0) Then
                count = 10
            End If
                
            Dim wcSearchText As WhereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
            ' At most count records are read, and the loop below also stops at count suggestions.
            ' Fewer may come back when several records format to the same text.
            Dim items() As Business.ApplicationsRecord = Business.BaseApplicationsTable.GetRecords(join, wcSearchText, Nothing, 0, count, count)
            
            Dim rec As Business.ApplicationsRecord = Nothing
            Dim val As String = ""
            Dim i As Integer = 0
            Dim searchTerm As String
            For i = 0 To items.Length - 1
                rec = items(i)
                If (result.Count >= count) Then
                    Exit For
                End If
                
                val = rec.Format(Business.BaseApplicationsTable.LastName)
                    
                If (val Is Nothing) Then
                    Continue For
                End If
                searchTerm = prefixText
                ' For a full-text column only the first term kept by the full-text rules is used
                ' for matching and formatting.
                If (Business.BaseApplicationsTable.LastName.IsFullTextSearchable) Then
                    Dim fullTextExp As BaseClasses.Data.FullTextExpression = New BaseClasses.Data.FullTextExpression()
                    searchTerm = fullTextExp.GetFirstNonExcludedTerm(searchTerm)
                End If
                
                ' Only values that contain the term, compared upper-cased in the current culture,
                ' are offered. Each is cut to about 20 characters around the match.
                If Not String.IsNullOrEmpty(searchTerm) AndAlso val.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(searchTerm.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                    Dim rslt1 As Boolean = FormatSuggestions(searchTerm, val, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", result, Business.BaseApplicationsTable.LastName.IsFullTextSearchable)
                    If rslt1 Then
                    End If
                End If
            Next
        
            ' Suggestions are sorted alphabetically rather than kept in record order.
            result.Sort()
        
            ' With no suggestions this declares autoCompleteList(-1), an empty array, so the
            ' caller always gets an array.
            Dim autoCompleteList(result.Count-1) As String
            Array.Copy(result.ToArray(), autoCompleteList, result.Count)
            Return autoCompleteList
            
        End Function
    
        ''' <summary>
        ''' Format suggestions based on prefix text, Autotypeahead properties, column length and resultList collection.
        ''' </summary>
       
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                                                 ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, _
                                                 ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)                                    
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                                                 ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, _
                                                 ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        ' With stripHTML both strings are first reduced to plain text, so tags do not count toward
        ' matching or length.
        If (stripHTML) Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

            ' nIndex is -1 when the prefix is not in the item, compared upper-cased in the current
            ' culture.
            Dim nIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim resultString As String = ""
            Dim matchFound As Boolean = False
            Dim addFormattedSuggestion As Boolean = False

        ' Cover Case if prefetch is off or if search is "WordsStartingWithSearchString" format suggestion accordingly.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And nIndex <> 0 Then
                Dim trimPrefix As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If trimPrefix.IsMatch(resultItem) Then
                    nIndex = trimPrefix.Match(resultItem).Index
                    matchFound = True
                End If
            If (nIndex >= 0 AndAlso resultItem.Chars(nIndex).ToString() <> " ") Then
                Dim regExPattern As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regExPattern.IsMatch(resultItem) Then
                    nIndex = regExPattern.Match(resultItem).Index
                    matchFound = True
                End If
            End If
            End If

            'Cover Case which would automatically format suggestions with the matched string at start, middle and end
            If nIndex = 0 Or matchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    
                    Dim regExStartString As Regex = New Regex("\S*" & Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regExStartString.IsMatch(resultItem) Then
                        nIndex = regExStartString.Match(resultItem).Index
                        matchFound = True
                    End If
                    If (Len(resultItem) - nIndex <= columnLength) Then
                        If (nIndex = 0) Then
                            resultString = resultItem
                        Else
                            resultString = resultItem.Substring(nIndex)
                        End If
                        
                    Else
                        resultString = StringUtils.GetSubstringWithWholeWords(resultItem, nIndex, nIndex + columnLength, StringUtils.Direction.forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Example: columnLength 20 gives middleIndex 10, so the shown text is centred
                    ' on the match when it is far enough from either end. CInt rounds half to
                    ' even, so 21 would also give 10.
                    Dim middleIndex As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        resultString = resultItem
                    ElseIf (nIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - nIndex < middleIndex) Then
                        resultString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                    ElseIf nIndex <= middleIndex Then
                        resultString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                    Else
                        resultString = StringUtils.GetSubstringWithWholeWords(resultItem, nIndex - middleIndex, (nIndex - middleIndex) + columnLength, StringUtils.Direction.both)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim endOfMatchedString As Regex = New Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The shown text ends at the first whitespace after the match, or at the end
                    ' of the item.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(nIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), nIndex + 1) Else endOfMatch = nIndex + 1
                    If endOfMatchedString.IsMatch(resultItem, endOfMatch) Then
                        nIndex = endOfMatchedString.Match(resultItem, endOfMatch).Index
                    Else
                        nIndex = resultItem.Length
                    End If
                    If (nIndex > Len(resultItem)) Then nIndex = Len(resultItem)
                    If (nIndex <= columnLength) Then
                        resultString = resultItem.Substring(0, nIndex)
                    Else
                            resultString = StringUtils.GetSubstringWithWholeWords(resultItem, nIndex - columnLength, nIndex, StringUtils.Direction.backward)
                    End If
                End If




                ' The cut text must still contain the prefix, otherwise it is dropped.
                Dim ind As Integer = resultString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If (ind < 0) Then
                    Return False
                End If

                ' Only the line holding the match is kept: text after the next line break and
                ' before the previous one is removed.
                Dim lineBreak As Regex = New Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim ind1 As Integer = -1
                If lineBreak.IsMatch(resultString, ind) Then
                    ind1 = lineBreak.Match(resultString, ind).Index
                End If
                If (ind1 > -1) Then
                    resultString = resultString.Substring(0, ind1)
                End If

                Dim matchReverse As Regex = New Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim ind2 As Integer = -1
                If matchReverse.IsMatch(resultString, ind) Then
                    ind2 = matchReverse.Match(resultString, ind).Index
                End If
                If (ind2 > -1) Then
                    resultString = resultString.Substring(ind2 + matchReverse.Match(resultString, ind).Length)
                End If

                ' Empty and duplicate suggestions are skipped; the return value says whether one
                ' was added.
                If Not String.IsNullOrEmpty(resultString) AndAlso Not resultList.Contains(resultString) Then
                    resultList.Add(resultString)
                    addFormattedSuggestion = True
                End If
            End If
            Return addFormattedSuggestion
        End Function
    
        ''' <summary>
        ''' Gets the DataPageSize value from the PageSize control.
        ''' </summary>
        Protected Overridable Sub GetPageSize()
    
            
            
            If (Me.Pagination.PageSize.Text.Trim() <> "") Then
                Try
    
                    ' Assign the value from the PageSize control to the DataPageSize.
                    
                Catch  ex As Exception
                
                    ' Can be caused if user manually sets the PageSize parameter to an invalid value on the URL.
                End Try
            End If
        End Sub
    
        ''' <summary>
        ''' Insert foreign key field IDs in the new record so that the user does not have to manually enter these values.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)()
                
            ' Loop through all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim rep As WebControls.Repeater = DirectCast(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), WebControls.Repeater)
                If rep Is Nothing Then
                    Exit Sub
                End If
                
                ' When the data is not being reset, unsaved new rows are rebuilt from what was
                ' typed into them, so a reload does not lose the input. Only non-empty names are
                ' parsed.
                For Each recCtl As ApplicationsTableControlRow In Me.GetRecordControls()
                    If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                        Dim rec As New Business.ApplicationsRecord()

                                    If recCtl.FirstName.Text <> "" Then
                                        rec.Parse(recCtl.FirstName.Text, Business.BaseApplicationsTable.FirstName) 
                                    End If
                                    If recCtl.LastName.Text <> "" Then
                                        rec.Parse(recCtl.LastName.Text, Business.BaseApplicationsTable.LastName) 
                                    End If
                        newUIDataList.Add(recCtl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If
            
            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Blank records requested through AddNewRecord go at the front, ahead of the rows
            ' rebuilt above. The counter is then zeroed so they are added only once.
            For index = 1 To Me.AddNewRecord
                
                newRecordList.Insert(0, New Business.ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable())
                
            Next
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' New records are placed before the loaded page, in the same order as
                ' newUIDataList.
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(Business.ApplicationsRecord)), Business.ApplicationsRecord())
        
            End If
            
            ' Add the existing UI data from the new rows at start 
            ' of the ui data list so that it aligns the rows
            ' in UI with the rows in the datasource
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub
    
        ''' <summary>
        ''' Adds the record represented by the RecordControl to the comma separated list of Deleted Records. 
        ''' This list is used during saving to delete appropriate records.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
            ' New rows have no database record, so there is nothing to delete later.
            If (rec.IsNewRecord()) Then 
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Example: ids 12 and 123 are kept as "[12],[123]". The brackets make the IndexOf
            ' check in InDeletedRecordIds match whole ids only, so "[12]" is not found inside
            ' "[123]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        ''' <summary>
        ''' Determines if the RecordControl's record is marked for deletion.
        ''' </summary>
        ''' <returns>true if the RecordControl's record is marked for deletion.</returns>
        ''' <remarks>
        ''' Each RecordControl has a hidden HTML TextBox that contains the unique ID of the record it is
        ''' displaying. This unique ID is created from the Primary Key values of that record.
        '''
        ''' A comma separated list of selected records is maintained to determine the records to be deleted.
        ''' This comma seperated list of IDs is stored in ViewState and Session depending of
        ''' the Maintain Control Values on Postback property. This comma separated list is inspected to
        ''' find out if the Unique Control ID of this record is marked for deletion.
        ''' </remarks>
        Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
            
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Keeps track of the record controls to be deleted on postback. See the comments in
        ''' AddToDeletedRecordIds for more details.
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
    
    Public Overridable Sub SetLastNameLabel()
    
    End Sub

    Public Overridable Sub SetSortByLabel()
    
    End Sub

    Public Overridable Sub SetOrderSort()
        ' For Orderby dropdowns, if the Enable PostBack On List Controls property is set to 
        ' No for this page, The items in the OrderBy dropdowns are static. However, if the 
        ' Enable PostBack On List Controls property for this page is set to Yes, the items in  
        ' the OrderBy dropdowns are dynamically populated with the values in the columns of the 
        ' base table in ascending order.
        ' 
        ' In this scenario, we do not need to check the cross-dependency.
    Dim selectedValue As String = MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort))
    
        PopulateOrderSort(selectedValue, 500)
    End Sub

    Public Overridable Sub SetLastNameFilter()

        ' Fill the LastNameFilter list.
            ' For DropDownList controls on pages that are using cross-table or same-table filters, the code for populating
            ' values in the control is in the SetupCrossFilterDropDownLists function.
            ' This allows the values in the list to be dependent on selections in other dropdowns on the page.
    Dim selectedValue As String = MiscUtils.GetSelectedValue(Me.LastNameFilter, Me.GetFromSession(Me.LastNameFilter))
    
        PopulateLastNameFilter(selectedValue, 500)
    End Sub

    Public Overridable Sub SetSearchText()
   
    End Sub


    ''' <summary>
    ''' Fill the OrderBy options (on base table and look-up tables).
    ''' </summary>
    ''' <remarks>
    ''' This functions adds Ascending/Descending order options for each column.
    ''' </remarks>
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer) 
        Me.OrderSort.Items.Clear()

        ' Item values take the form "Column Dir". OrderSort_SelectedIndexChanged splits them at
        ' the last space to build the sort, so the column part must match a column name of the
        ' table.
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Ascending}"), "FirstName Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Descending}"), "FirstName Desc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))
      
        ' A saved sort value that cannot be set is ignored, and one missing from the list is
        ' cleared.
        Try
            BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.OrderSort, selectedValue)
        Catch ex As Exception
        End Try
        If Me.OrderSort.SelectedValue IsNot Nothing AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
            Me.OrderSort.SelectedValue = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Fill the LastNameFilter list.
    ''' </summary>
    Protected Overridable Sub PopulateLastNameFilter(ByVal selectedValue As String, ByVal maxItems As Integer) 
        Me.LastNameFilter.Items.Clear()

        dim filterClause as WhereClause = CreateWhereClause_LastNameFilter()
        
        ' Modify the whereclause below before calling GetValues if you want to 
        ' filter your dropdown list.
        ' For example if your page has a dropdown to filter on LastName you can say:
        ' whereclause.iAND(TableName.LastName, BaseFilter.ComparisonOperator.EqualsTo, cboLastName.SelectedValue)

                    
            Me.LastNameFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
            ' The "--ANY--" item stays first, and up to maxItems surnames follow in ascending
            ' order.
            Dim sortOrder As OrderBy = New OrderBy(False, False)
            sortOrder.Add(Business.BaseApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
            
            Dim values() As String = New String(-1){}
            ' A clause that says not to run leaves only the "--ANY--" item.
            If filterClause.RunQuery Then
                values = Business.BaseApplicationsTable.GetValues(Business.BaseApplicationsTable.LastName, filterClause, sortOrder, maxItems)
                
            End If

            Dim itemValue As String
            Dim itemText As String
            Dim existingItem As ListItem
            Dim formattedValuesInList As ArrayList = New ArrayList()
            
            For Each itemValue In values

                        Dim fkValue As String = Nothing
                        If (Business.BaseApplicationsTable.LastName.IsColumnValueTypeBoolean()) Then
                            fkValue = itemValue
                        Else
                    fkValue = Business.BaseApplicationsTable.LastName.Format(itemValue)
                        End If
                        If (IsNothing(fkValue)) Then
                            fkValue = ""                            
                        End If
                        
                        fkValue = fkValue.Trim()
                        ' Example: a 60-character surname is shown as its first 50 characters plus
                        ' "...", while the item value keeps the full text.
                        If fkValue.Length > 50 Then
                            fkValue = fkValue.Substring(0, 50)+"..."
                        End If
                itemText = fkValue
                
                ' When two values show the same text, both items get " (ID value)" added, with the
                ' value cut to 38 characters, so they can be told apart.
                existingItem = LastNameFilter.Items.FindByText(itemText)
                If Not IsNothing(existingItem) Then
                    formattedValuesInList.Add(itemText)
                    If Not String.IsNullOrEmpty(existingItem.Value) Then
                        existingItem.Text = itemText + " (ID " & existingItem.Value.Substring(0, System.Math.Min(existingItem.Value.Length, 38)) & ")"
                    End If
                    
                End If
                
                Dim newItem As New ListItem(itemText, itemValue)
                LastNameFilter.Items.Add(newItem) 
                If formattedValuesInList.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue) Then
                    newItem.Text = itemText + " (ID " & itemValue.Substring(0, System.Math.Min(itemValue.Length, 38)) & ")"
                            
                End If
                
            Next
        
        
     ' A selected value that cannot be set is ignored, and a selection not in the rebuilt list is
     ' cleared.
     Try
        BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.LastNameFilter, selectedValue)
     Catch ex As Exception
     End Try
     If Me.LastNameFilter.SelectedValue IsNot Nothing AndAlso Me.LastNameFilter.Items.FindByValue(Me.LastNameFilter.SelectedValue) Is Nothing Then
        Me.LastNameFilter.SelectedValue = Nothing
     End If
     
     
        End Sub

    Public Overridable Function CreateWhereClause_LastNameFilter() As WhereClause

        ' Create a where clause for the filter LastNameFilter.
        ' This function is called by the PopulateLastNameFilter method to load the items
        ' in the LastNameFilter list.

            Dim hasLookupControlValue As Boolean = False
            Dim filterClause As New WhereClause()

        
        Return filterClause
    End Function
    

    Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        Try
            DbUtils.StartTransaction()
            RegisterPostback()

            ' Data is reloaded only when no error was raised and something asked for it: a
            ' refresh, a change flagged by an event handler, or a reset after saving or deleting.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data if
                '   a) the page is being refreshed
                '   OR
                '   b) if the data has been changed in the database by an previous action. This by-default
                '      is the case for events generated by the embedded table and rowlists, as well as those
                '      generated by the previous and next buttons.
        
                ' Reload the data
                Me.LoadData()
        
                ' Data bind will call the PreRender method of the child rows
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors while loading or binding are shown as a script alert, not thrown; the
            ' transaction still ends in Finally.
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    
    End Sub
    

    ''' <summary>
    ''' This SaveControlsToSession calls methods that save the state of all the controls on UI so that
    ''' the values can be restored after Postback.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()

        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
        
        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
        
        Me.SaveToSession(Me.LastNameFilter, Me.LastNameFilter.SelectedValue)
        
        Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
        
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub
    
    Protected Sub SaveControlsToSession_Ajax()
        
        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
        
        Me.SaveToSession("LastNameFilter_Ajax", Me.LastNameFilter.SelectedValue)
        
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
        
        ' CreateWhereClause(searchText, ...) reads this path back to build its session key. It is
        ' stored on every load so autocompletion sees the current surname filter.
        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
      
    End Sub

    
    ''' <summary>
    ''' This ClearControlsFromSession method calls methods to clear the state of all the controls on UI 
    ''' from the session.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()

        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
        
        Me.RemoveFromSession(Me.OrderSort)
        
        Me.RemoveFromSession(Me.LastNameFilter)
        
        Me.RemoveFromSession(Me.SearchText)  

        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
    
        Me.RemoveFromSession(Me, "DeletedRecordIds")
        
    End Sub

    ''' <summary>
    ''' Override this function to control how the state of the table control is restored.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        ' With no saved sort the default OrderBy(True, False) is used.
        Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If
        
        Dim stateValue As String
        Dim paginationCtl as Control = FindControl("Pagination")
        Dim displayType As String = ""
        
        If (paginationCtl IsNot Nothing) Then
            Dim lPageSize As Control = paginationCtl.FindControl("_Summary")
            If (lPageSize IsNot Nothing) Then
                If DirectCast(lPageSize,TextBox).Text.Equals("Infinite Pagination") Then
                    displayType = "Infinite Pagination"
                End If
                If DirectCast(lPageSize,TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    displayType = "Infinite Pagination Mobile"
                End If
            End If
        End If
        
        ' Under "Infinite Pagination" the page index is not restored from ViewState. Under
        ' "Infinite Pagination Mobile" it restarts at the first page unless the query string
        ' contains "InfiIframe".
        If Not displayType.Equals("Infinite Pagination") Then
            'Load Page Index from ViewState if the table is not in an updatepanel
            ' and Control is not embedded as Infinite Mobile Should show from first page.
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso displayType.Equals("Infinite Pagination Mobile") Then
                ViewState("Page_Index") = 0
            End If
            stateValue = CType(ViewState("Page_Index"), String)
            If stateValue IsNot Nothing Then
                Me.PageIndex = CInt(stateValue)
            End If
        End If
        
        stateValue = CType(ViewState("Page_Size"), String)
        If stateValue IsNot Nothing Then
            Me.PageSize = CInt(stateValue)
        End If
        
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        
    End Sub

    ''' <summary>
    ''' Override this method to control how the state of this table control is saved.
    ''' </summary>
    ''' <returns>An object to be used by LoadViewState function when restoring the
    ''' state.</returns>
    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
            Me.ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize

        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
    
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
    
            Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            try 
        Me.PageIndex = 0
                ' Setting DataChanged is what makes PreRender reload and rebind with the new page.
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            try 
        ' The last page index is worked out in LoadData from the record count.
        Me.DisplayLastPage = True
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            try 
        ' No upper bound is checked here. A page past the end comes back empty, and LoadData then
        ' moves to the last page.
        Me.PageIndex = Me.PageIndex + 1
                Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            try 
        Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' CurrentPage is 1-based text. Text that is not a number throws and is reported as
                ' an alert.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            try 
        ' On the first page nothing changes and no reload is requested.
        If (Me.PageIndex > 0) Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
            Dim url As String = "../Applications/Add-Applications-Mobile.aspx"
            ' RedirectStyle from the request is passed on to the target page.
            If (Me.Page.Request("RedirectStyle") <> "") Then
              url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            
            Dim shouldRedirect As Boolean = True
            Dim previousPage As String = ""
            Try
                DbUtils.StartTransaction
                'Attach any parameters for the destination page. 
                url = ModifyRedirectUrl(url, "", true)
                url = Page.ModifyRedirectUrl(url, "", true)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                ' A failure while building the URL cancels the redirect and shows an alert.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' The redirect happens after the transaction has ended and outside the Try. The
            ' ThreadAbortException that Response.Redirect raises to end the request is therefore
            ' not reported as an error.
            If (shouldRedirect) Then
                ' Filter and paging values are saved to session so they come back when the user
                ' returns.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
            
        End Sub
    
            Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            try 
        Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
            Dim url As String = "../Menu Panels/StartMobile.aspx"
            If (Me.Page.Request("RedirectStyle") <> "") Then
              url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            
            Dim shouldRedirect As Boolean = True
            Dim previousPage As String = ""
            Try
                DbUtils.StartTransaction
                'Attach any parameters for the destination page. 
                url = ModifyRedirectUrl(url, "", true)
                url = Page.ModifyRedirectUrl(url, "", true)
                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' As with NewButton, the redirect runs after the transaction ends and outside the Try,
            ' so ending the request is not reported as an error.
            If (shouldRedirect) Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
            
        End Sub
    
            Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            try 
        Me.DataChanged = True
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
    
            End Try
        End Sub
    
            Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        Dim sortItem As BaseClasses.Data.OrderByItem 
        'Order by items are separated by vertical lines (|). The DropDownList displays the text without vertical lines.
        ' If there are more than one sort columns then remove them and start fresh if the selected index is changed.
        
        
        Dim selectedText As String = Me.OrderSort.SelectedValue.ToUpper
        
        ' Example: "LastName Desc" becomes "LASTNAME DESC". The last token "DESC" is cut off to
        ' leave "LASTNAME", which is matched against the upper-cased column names to get the
        ' internal name used by GetColumnByName.
        Dim SplitArray() As String = Split(selectedText, " ")
        If selectedText <> "" Then
            selectedText = selectedText.Replace(SplitArray(SplitArray.Length - 1),"").TrimEnd()
            For Each col As BaseColumn In Business.BaseApplicationsTable.GetColumns()
                If col.Name.ToUpper = selectedText Then
                    selectedText = col.InternalName.ToString
                End If
            Next
        End If
        sortItem = Me.CurrentSortOrder.Find(Business.BaseApplicationsTable.GetColumnByName(selectedText))
        If sortItem Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
        If Business.BaseApplicationsTable.GetColumnByName(selectedText) IsNot Nothing Then
            Me.CurrentSortOrder.Reset()
        End If
    
        If (TypeOf (Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy) Then
            Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
        End If
        If selectedText <> "--PLEASE_SELECT--"
            If Business.BaseApplicationsTable.GetColumnByName(selectedText) IsNot Nothing Then
            
                If SplitArray(SplitArray.Length - 1).Contains("ASC") Then
                    Me.CurrentSortOrder.Add(Business.BaseApplicationsTable.GetColumnByName(selectedText), OrderByItem.OrderDir.Asc)
                ElseIf (SplitArray(SplitArray.Length - 1).Contains("DESC")) Then
                    Me.CurrentSortOrder.Add(Business.BaseApplicationsTable.GetColumnByName(selectedText), OrderByItem.OrderDir.Desc)
                End If
            End If
        End If
        End If
        Me.DataChanged = True
    
        End Sub
    
            Protected Overridable Sub LastNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    Me.DataChanged = True
    
        End Sub
    
    
    Public Property TotalRecords() As Integer
        Get
            ' -1 means not counted yet; the first read runs the count query with the current
            ' filters.
            If (Me._TotalRecords < 0) Then
                Me._TotalRecords = Business.BaseApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(value As Integer)
            ' Example: 45 records with PageSize 20 set TotalPages to 3. With PageSize 0 or less,
            ' TotalPages is left unchanged.
            If (Me.PageSize > 0) Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
        End Set
    End Property
    Public Property TotalPages() As Integer 
        Get
            If Me._TotalPages < 0 Then
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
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
    ''' -1 stands for "not yet known" in both fields; LoadData and BindPaginationControls test for
    ''' it.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1
    Protected _DisplayLastPage As Boolean 
    
    
    ''' <summary>
    ''' The current order by for the table control.
    ''' </summary>
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return _CurrentSortOrder
        End Get
        Set(value As OrderBy)
            _CurrentSortOrder = value
        End Set
    End Property
    Private _CurrentSortOrder As OrderBy = Nothing 
    ''' <summary>
    ''' Returns the data source for the DataSource data grid.
    ''' The source of this data grid can be set by the DataSourceId property or it could be
    ''' set on the code behind as shown in the sample page code.
    ''' </summary>
    Public Shadows Property DataSource() As Business.ApplicationsRecord()
        Get
            Return DirectCast(Me._DataSource, Business.ApplicationsRecord())
        End Get
        Set(value As Business.ApplicationsRecord())
            Me._DataSource = value
        End Set
    End Property
    
    #Region "Helper Properties"
    
    Public ReadOnly Property FilterButton() As JobApplicationSystem.UI.IThemeButtonMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), JobApplicationSystem.UI.IThemeButtonMobile)
        End Get
    End Property

        Public ReadOnly Property LastNameFilter() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastNameFilter"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    Public ReadOnly Property MenuButton() As JobApplicationSystem.UI.IThemeButtonMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "MenuButton"), JobApplicationSystem.UI.IThemeButtonMobile)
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
    Public ReadOnly Property Pagination() As JobApplicationSystem.UI.IInfinitePaginationMobile
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), JobApplicationSystem.UI.IInfinitePaginationMobile)
        End Get
    End Property

        Public ReadOnly Property SearchButton() As JobApplicationSystem.UI.IThemeButtonMobile
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), JobApplicationSystem.UI.IThemeButtonMobile)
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

        Public Overrides overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession AS boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            if (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with { placeholders needs a selected row to fill them; without one an
                ' error is thrown.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As Business.ApplicationsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            return url
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession AS boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As Business.ApplicationsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' When includeSession is False, that choice is passed on so session values are
                ' left out of the expansion.
                if includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
                End If
            End If
            return url
        End Function

        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As ApplicationsTableControlRow
            Dim recControls() As ApplicationsTableControlRow = Me.GetRecordControls()
            For Each recControl In recControls
                If recControl.SelectRow.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1
        End Function

        Public Overridable Function GetSelectedRecordControl() As ApplicationsTableControlRow
            Dim selectedList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            
            ' With several rows selected, only the first is used.
            Return selectedList(0)
        End Function

        Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow IsNot Nothing AndAlso recControl.SelectRow.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())
        End Function

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In recList
                ' Deferred deletion only hides the row and records its id, and the delete runs in
                ' SaveData. Immediate deletion deletes now and requests a reload.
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

        Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
            Dim recList As New List(Of ApplicationsTableControlRow)()
            Dim recControls() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")

            Dim recControl As ApplicationsTableControlRow
            For Each recControl In recControls
                recList.Add(recControl)
            Next
    
            Return recList.ToArray()
        End Function


        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' DirectCast fails if the hosting page is not a BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

#End Region

  
End Namespace
