' Shows a paged, sortable list of UserRole records that belong to the user held by the page's
' UserRecordControl. Control_Init restores the sort choice, sort order, page size and page index
' from session, and LoadViewState replaces them on postbacks. Control_Load wires the pagination,
' export, new and sort handlers, which mostly just set flags. Control_PreRender then runs
' LoadData, which builds the where clause from the parent user, fetches one page and prepends
' blank rows, followed by DataBind, which fills the repeater rows, the pager and the buttons.
' Deletions are held back as bracketed ids in DeletedRecordIds until SaveData runs. The export
' handlers read every matching row in batches and write it to CSV, Excel, PDF or Word.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


#End Region

  
Namespace Controls.Show_User

#Region "BaseUserRoleTableControl Class"
'
' Base class for the UserRoleTableControl control on the Show_User page.
' Do not modify this class. Instead override any method in UserRoleTableControl.
'
Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl
        ''' <summary>
        ''' The data source can call back into this control through this field to evaluate formulas.
        ''' It is bound to whichever EvaluateFormula overload matches the delegate type, and every
        ''' overload ends in the six-argument version.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#Region "Section 1: Do not modify this section."

  
        ''' <summary>
        ''' On a postback, ASP.NET loads view state after Init, so the sort order, page index and
        ''' page size set here are replaced by LoadViewState's values. Only on the first request do
        ''' the session values set here decide what the grid shows.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
            ' Setup the filter and search events.
            
            If Not Me.Page.IsPostBack Then
                Dim savedSortExpression As String = ""
                If Me.InSession(Me.OrderSort1) Then
                    savedSortExpression = Me.GetFromSession(Me.OrderSort1)
                End If

                ' The literal "Search for" and the Txt:SearchForEllipsis resource text are
                ' compared without regard to case and treated as no selection, so that placeholder
                ' text is never restored as a sort expression.
                If StringUtils.InvariantEquals(savedSortExpression, "Search for", True) Or StringUtils.InvariantEquals(savedSortExpression, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    savedSortExpression = ""
                End If
                If savedSortExpression <> "" Then
                    ' A temporary item is added so that setting SelectedValue finds a matching
                    ' entry. PopulateOrderSort1 clears and rebuilds the list later, during
                    ' DataBind.
                    Me.OrderSort1.Items.Add(New ListItem(savedSortExpression, savedSortExpression))
                    Me.OrderSort1.SelectedValue = savedSortExpression
                End If
                
            End If
            
            ' Control Initializations.
            ' Initialize the table's current sort order.
            If Me.InSession(Me, "Order_By") Then
                ' SaveControlsToSession stores the order as an XML string under "Order_By".
                ' Without a stored order, a default OrderBy(True, False) is used.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Setup default pagination settings.
            
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' With nothing in session, the page size defaults to 10 and the index to 0. CInt
            ' throws if a stored value is not numeric.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            
        End Sub

        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are wired again on
        ''' every Load. Postback events are raised after Load, so these handlers are in place in
        ''' time. The sort value and page path are written to session first.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Setup the pagination events.
            SaveControlsToSession_Ajax()
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            ' Setup the button events.
            

            AddHandler Me.ExcelButton.Click, AddressOf ExcelButton_Click
            AddHandler Me.ImportButton.Click, AddressOf ImportButton_Click
            AddHandler Me.NewButton.Click, AddressOf NewButton_Click
            AddHandler Me.PDFButton.Click, AddressOf PDFButton_Click
            AddHandler Me.WordButton.Click, AddressOf WordButton_Click
            AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
            AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
            
            ' Setup the events for when a sort option is changed.
            
            AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
            
            
            
        End Sub


        '
        ' This method gets the data for the control from the database.
        '
        Overridable Sub LoadData()
        
            ' LoadData builds the join filter and where clause, works out the page to show,
            ' fetches it (or rebuilds the rows already on screen while new rows are being added),
            ' and finally prepends any new blank rows. PreRender calls DataBind afterwards to
            ' display the result.
            Try
                ' Read data from the database. 
                

                Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
                Dim [where] As WhereClause = Me.CreateWhereClause()

                ' CreateWhereClause sets RunQuery to False when the parent user is missing or not
                ' yet saved. The grid then holds only the requested blank rows, and both totals
                ' are set to 0 so that BindPaginationControls disables Next and Last.
                If Not [where] Is Nothing AndAlso Not [where].RunQuery Then
                    Dim recordList As New System.Collections.ArrayList(0)
                    Me.DataSource = DirectCast(recordList.ToArray(GetType(JobApplicationSystem.Business.UserRoleRecord)), JobApplicationSystem.Business.UserRoleRecord())
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                Dim orderBy As OrderBy = Me.CreateOrderBy()
                Dim totalPages As Integer
                Me.GetPageSize()
                If Me.DisplayLastPage Then
                    ' _TotalRecords is -1 while no count has been taken. Example: 23 records with
                    ' PageSize 10 gives Ceiling(2.3) = 3 pages, so PageIndex becomes 2, the last
                    ' page.
                    Dim totalRecords As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    totalPages = CInt(Math.Ceiling(CDbl(totalRecords) / CDbl(Me.PageSize)))
                    Me.PageIndex = totalPages - 1
                End If

                ' With 0 records, totalPages is 0 and PageIndex would be -1, so it is raised to 0
                ' here.
                If Me.PageIndex < 0 Then Me.PageIndex = 0

                ' A page size below 1 is forced to 1 before any records are fetched.
                If Me.PageSize < 1 Then Me.PageSize = 1

                ' Get the records from the database that match the current filter.   
                If Me.AddNewRecord > 0 Then

                    ' While new rows are being added, the database is not queried again. Each
                    ' saved row keeps its on-screen edits: its record is refreshed from its own
                    ' controls, and its preserved UI state goes into UIData at the same position,
                    ' which DataBind later uses to pair them up. Rows that are already new are
                    ' skipped here, because AddNewRecords adds them again.
                    Dim newRecordList As New ArrayList()
                    For Each rc As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            newRecordList.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(newRecordList.ToArray(GetType(JobApplicationSystem.Business.UserRoleRecord)), JobApplicationSystem.Business.UserRoleRecord())
                Else
                    ' The database fetch for the current page, using the filters and sort order
                    ' built above.
                    Me.DataSource = Me.GetRecords(joinFilter, [where], orderBy, Me.PageIndex, Me.PageSize)
                End If

                

                ' An empty page, such as after the last rows of the final page were deleted, makes
                ' LoadData call itself once with DisplayLastPage set. Example: 11 records with
                ' PageSize 10, on page index 1, and the 11th record is deleted; the second pass
                ' counts 10 records and shows page index 0. The flag is now True, so the call does
                ' not repeat.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If

                ' New and pending rows are always placed in front of the fetched records.
                Me.AddNewRecords()

                

            Catch ex As Exception
                ' The exception that is thrown again carries the outer message plus the inner
                ' message when there is one. The inner exception is passed on as its cause.
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg &= " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try
        
        End Sub

    
        ''' <summary>
        ''' Returns one page of UserRoleRecord for the given join filter, where clause and order.
        ''' With the column list empty, the static UserRoleTable.GetRecords fetches whole rows.
        ''' </summary>
        Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.UserRoleRecord()
        
            Dim selectList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()
            If selectList.Count = 0 Then
                Return JobApplicationSystem.Business.UserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            End If
            Dim tbl As JobApplicationSystem.Business.UserRoleTable = New JobApplicationSystem.Business.UserRoleTable()
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(selectList)
            orderBy.ExpandForeignKeyColums = False 
            Dim recordList As ArrayList = tbl.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return DirectCast(recordList.ToArray(GetType(JobApplicationSystem.Business.UserRoleRecord)), JobApplicationSystem.Business.UserRoleRecord())
        
        End Function

        ''' <summary>
        ''' Counts the records that match the join filter and where clause. LoadData uses it when it
        ''' jumps to the last page, and only when _TotalRecords does not already hold a count.
        ''' </summary>
        Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer
        
            Dim selectList As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()
            If selectList.Count = 0 Then
                Return JobApplicationSystem.Business.UserRoleTable.GetRecordCount(join, where)
            End If
            Dim tbl As JobApplicationSystem.Business.UserRoleTable = New JobApplicationSystem.Business.UserRoleTable()
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(selectList)
            Return CInt(tbl.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        
        End Function
        
        '
        ' This method binds the data to the control on the page. Here the Business Record is converted into the user interface.
        '
        Overrides Sub DataBind()
            ' Once binding starts, the session copies written by SaveControlsToSession are
            ' removed, so they affect only the request that restores them.
            MyBase.DataBind()
            Me.ClearControlsFromSession()
            ' When LoadData has set no records, there is nothing to bind, and the pager, sort list
            ' and buttons are left as they are.
            If Me.DataSource Is Nothing Then Return

            ' Make sure that the DataSource is initialized.
            
            Me.PreFetchForeignKeyValues()
            

            ' Setup the pagination controls.
            Me.BindPaginationControls()

            ' Call the DataBind to ensure that all nested controls get databound. This 
            ' works for most cases. In cases where this does not bind the correct values,
            ' set a tracing on Page_Load of the aspx page and, in the BaseTableControl's
            ' DataBind() method bind the control manually.
            
            
            Dim repeater As WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), WebControls.Repeater)
            ' Without the repeater, the sort list, the buttons and the formula controls are also
            ' left unset, because those steps come after this return.
            If repeater Is Nothing Then
                Return
            End If

            ' The repeater creates one item per record. Each item's row control is then paired by
            ' position with DataSource(index) and UIData(index). Example: 3 records and 2 UIData
            ' entries means the third row gets no PreviousUIData.
            repeater.DataSource = Me.DataSource
            repeater.DataBind()
            Dim index As Integer = 0
            For Each repeaterItem As WebControls.RepeaterItem In repeater.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow = DirectCast(repeaterItem.FindControl("UserRoleTableControlRow"), JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow)
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows listed in DeletedRecordIds are still bound but hidden. A deferred delete
                ' therefore disappears from view before SaveData removes it from the database.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' setup the sorting events.
            
            Me.SetOrderSort1()
            

            ' setup the sorting events.
            
            Me.SetSortByLabel1()
            

            ' Setup the button events.
            
            Me.SetExcelButton()
            Me.SetImportButton()
            ' SetNewButton builds the client-side popup script for adding a role to this user.
            Me.SetNewButton()
            Me.SetPDFButton()
            Me.SetWordButton()
            Me.SetActions1Button()
            Me.SetFilters1Button()
            
            ' Initialize the formula controls
            
            Me.SetFormulaControls()
            

            
          SetFilters1Button()
          
        End Sub

        ''' <summary>
        ''' This is an empty hook. A subclass overrides it to fill formula-driven controls after the
        ''' rows are bound.
        ''' </summary>
        Overridable Sub SetFormulaControls()
          
        End Sub

        '
        ' This function pre-fetches the Display As values for all the foreign keys that are visible directly 
        ' or indireclty. This helps in reducing the database calls.
        '
        Sub PreFetchForeignKeyValues()
          If IsNothing(Me.DataSource) Then Return
          
          ' Runs only after LoadData has set DataSource, and DataBind calls it before any row
          ' binds, so the RoleID display values for the whole page are requested in one step.
          Page.PregetDfkaRecords(JobApplicationSystem.Business.UserRoleTable.RoleID, Me.DataSource)
        End Sub

        ''' <summary>
        ''' The Excel, PDF and Word handlers write a file straight into the response, so their
        ''' buttons are registered with the page as postback triggers. Control_PreRender calls this
        ''' on every request.
        ''' </summary>
        Overridable Sub RegisterPostback()
          
          Page.RegisterPostBackTrigger(FindControlRecursively(Me, "ExcelButton"))
          Page.RegisterPostBackTrigger(FindControlRecursively(Me, "PDFButton"))
          Page.RegisterPostBackTrigger(FindControlRecursively(Me, "WordButton"))
          
        End Sub

#End Region

#Region "Section 2: Do not modify this section."

        '
        ' Evaluates the formula returns the result in the appropriate type.
        '
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
          ' A caller may pass in an evaluator to reuse. Its variables are cleared on every call,
          ' so nothing from the previous formula carries over.
          If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
          End If

          e.Variables.Clear()
          If variables IsNot Nothing Then
          For Each kvp As KeyValuePair(Of String, Object) In variables
            e.Variables.Add(kvp.Key, kvp.Value)
          Next
        End If

          e.DataSource = dataSourceForEvaluate
          e.CallingControl = Me
          ' The evaluator reads fields from dataSourceForEvaluate and can reach this control
          ' through CallingControl. A Nothing result becomes the empty string.
          Dim result As Object = e.Evaluate(formula)
          If result Is Nothing Then Return ""

          ' The format is applied only when the formula does not already call Format(, so a value
          ' is never formatted twice. Example: for "Format(x, ...)" the evaluated result is
          ' returned as it stands.
          If Not String.IsNullOrEmpty(format) Then
            ' check to see if the formula contains the format function
            If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then
              Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
          End If

          Return result.ToString()
        End Function

        ''' <summary>
        ''' Every shorter overload fills in its missing arguments and calls the six-argument
        ''' version. A missing format is Nothing, includeDS defaults to True, and the evaluator is
        ''' created fresh.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
          Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
          Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
          Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        
        ''' <summary>
        ''' Clears the sort dropdown and returns to the first page. The sort order is reset and then
        ''' reloaded from session, or set to the default when session holds none. Reset needs
        ''' CurrentSortOrder to be set, which Control_Init guarantees.
        ''' </summary>
        Public Overridable Sub ResetControl()
            
            ' Reset the filters and the sort order controls also.
            
            Me.OrderSort1.ClearSelection()
            
            ' Initialize the table's current sort order.
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Me.PageIndex = 0
        
        End Sub

        ''' <summary>
        ''' Only the page index changes, so the sort order and page size stay as they are.
        ''' </summary>
        Public Overridable Sub ResetPageControl()
            
            Me.PageIndex = 0
        
        End Sub

#End Region

#Region "Pagination"

        ''' <summary>
        ''' The current page is shown counting from 1, so PageIndex 2 displays "3". When no saved
        ''' records are on the page, it shows "0" instead.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.
            
            ' Bind the buttons for UserRoleTableControlPagination.
            
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            If Me.PageIndex = 0 Then
                Me.Pagination.FirstPage.Enabled = False
            Else
                Me.Pagination.FirstPage.Enabled = True
            End If

            ' A _TotalPages of -1 means the pages were never counted, so Last stays enabled. A
            ' value of 0 means nothing to page through. Otherwise Last is disabled only on the
            ' final page; for example, with 3 pages it is disabled when PageIndex is 2.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            
            ' Next follows the same three cases as Last, so both buttons are always enabled or
            ' disabled together.
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If

            ' Previous and First both depend only on whether PageIndex is 0.
            If Me.PageIndex = 0 Then
                Me.Pagination.PreviousPage.Enabled = False
            Else
                Me.Pagination.PreviousPage.Enabled = True
            End If

        End Sub

#End Region

#Region "Save Control Values"

        ''' <summary>
        ''' Rows marked in DeletedRecordIds are deleted, visible rows are saved, and hidden rows
        ''' that are not marked are skipped. Hidden new rows are removed this way without touching
        ''' the database.
        ''' </summary>
        Public Overridable Sub SaveData()
            
            ' Called by the Page. See Page_Load() in Show_User.aspx.vb
            
            For Each recCtl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow In Me.GetRecordControls()
                ' If it is marked for deletion, then add it to the deleted rows collection.
                
                If Me.InDeletedRecordIds(recCtl) Then 
                    recCtl.Delete()
                ElseIf recCtl.Visible Then
                    
                    recCtl.SaveData()
                    
                End If
            Next
            ' DataChanged makes PreRender reload the grid. ResetData also makes AddNewRecords
            ' leave out the repeater's new rows, which have just been saved. The id list is
            ' cleared so the same records are not deleted twice.
            Me.DataChanged = True
            Me.ResetData = True
            For Each recCtl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow In Me.GetRecordControls()
                recCtl.IsNewRecord = False
            Next
            Me.DeletedRecordIds = Nothing
        End Sub

        
#End Region

#Region "Methods to Create the Where Clause, Compound Join and Order By Clauses."

  
        '
        ' Create the Compound Join Clause.
        '
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
            ' No join condition is added, so each query reads UserRole on its own.
            Dim compoundFilter As CompoundFilter = New CompoundFilter
            Return compoundFilter
        End Function

        '
        ' Create the OrderBy clause. 
        '
        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
          
            ' Returns the CurrentSortOrder object itself, so the grid, paging and every export use
            ' whatever order the dropdown or view state last set.
            Return CurrentSortOrder
            
        End Function

        '
        ' Create the Where clause, if any.
        '
        Public Overridable Overloads Function CreateWhereClause() As BaseClasses.Data.WhereClause
            
            ' The InnerFilter of the shared UserRoleTable.Instance is cleared before each new
            ' clause is built.
            JobApplicationSystem.Business.UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
            

            Dim areAnyCriteriaFieldsSet As Boolean = False
            Dim areAllCriteriaFieldsSet As Boolean = False
            ' uniqueID will hold the parent user's id. It is saved to session so that the
            ' search-text overload can build the same filter again.
            Dim uniqueID As KeyValue = new KeyValue()
            
            	  
            '  UserRecordControl is the Parent Control. 
            
            Dim ctlUserRecordControl As UserRecordControl = DirectCast(FindControlRecursively(Page, "UserRecordControl"), UserRecordControl)
            ' The parent is found anywhere on the page. A filter is added only when that control
            ' has a record that IsCreated and has a non-null UserId0. In every other case RunQuery
            ' is set to False and the method returns early, without writing to session, and
            ' LoadData then shows no fetched rows.
            If Not IsNothing(ctlUserRecordControl) AndAlso Not IsNothing(ctlUserRecordControl.GetRecord()) AndAlso ctlUserRecordControl.GetRecord().IsCreated AndAlso Not IsNothing((DirectCast(ctlUserRecordControl.GetRecord(),Business.UserRecord)).UserId0) Then


      	    ' Create the comparison filter for ForeignKey field "UserId" in the current table.
      	    wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, DirectCast(ctlUserRecordControl.GetRecord(),Business.UserRecord).UserId0.ToString())
      	
                ' The id is stored under the internal name of the UserId0 column, which is the
                ' column that KeyValue.ContainsColumn checks in the other overload.
                uniqueID.AddElement(UserRoleTable.UserId0.InternalName, DirectCast(ctlUserRecordControl.GetRecord(),Business.UserRecord).UserId0.ToString())

            Else
                
                wc.RunQuery = False
                Return wc

      	    
            End If     
        	
            ' The key is stored as XML under a fixed session name, and the search-text overload of
            ' CreateWhereClause reads it back.
            HttpContext.Current.Session("UserRoleTableControlWhereClause") = uniqueID.ToXmlString()

            Return wc
        
        End Function

        ' Create where clause with the search text and current Search table.  
        Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
            ' This overload builds its clause from the session key alone. The search text and
            ' type-ahead arguments do not change the result.
            JobApplicationSystem.Business.UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

          
            Dim areAnyCriteriaFieldsSet As Boolean = False
            Dim areAllCriteriaFieldsSet As Boolean = False
            	  
            '  UserRecordControl is the Parent Control. 

            Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            Dim key As String = DirectCast(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)
        
            ' Get the foreign key value by evaluating if Querystring exists or getting the value of Parent Control.
                
            If Not key Is Nothing AndAlso KeyValue.IsXmlKey(key) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(key)
            	
                If Not IsNothing(pkValue) AndAlso pkValue.ContainsColumn(JobApplicationSystem.Business.UserRoleTable.UserId0) Then
                    wc.iAND(JobApplicationSystem.Business.UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValue(JobApplicationSystem.Business.UserRoleTable.UserId0).ToString())
                End If
            End If
            
            Return wc
        End Function



        ''' <summary>
        ''' Forwards to the full overload with stripHTML set to False, so HTML in the prefix and
        ''' item is matched as it stands.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
        
        ''' <summary>
        ''' Builds one type-ahead suggestion from resultItem around the place where prefixText
        ''' occurs, and adds it to resultList unless it is empty or already listed. It returns True
        ''' only when an item was added. The autoTypeAheadSearch mode decides where a match may
        ''' start, AutoTypeAheadDisplayFoundText decides which part of the text is kept, and
        ''' columnLength sets the rough length of that part.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If (stripHTML) Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            
            ' The match is case-insensitive, using upper-case text in the current culture.
            ' Example: "Senior Developer" with prefix "dev" gives 7, and a prefix that is absent
            ' gives -1.
            Dim indexPosition As Integer = resultItem.toUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.toUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim strFound As String = "", resultEndPosition As Integer = -1, startIndexForThisRecord As Integer = 0
            Dim res As Boolean = False, matchFound As Boolean = False

            'Check if condition is AnywhereInTheString to avoid this first check of finding search elements in middle of word.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexPosition <> 0 Then

                ' AutoTypeAheadWordSeparators is used as a regex fragment, not escaped, and is
                ' followed by the escaped prefix. The match index is therefore the position of the
                ' separator, not of the prefix.
                Dim anyWordStartsWithPrefixText As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)

                If (anyWordStartsWithPrefixText.IsMatch(resultItem)) Then
                    indexPosition = anyWordStartsWithPrefixText.Match(resultItem).Index
                    matchFound = True
                End If
                ' When the separator found is not a space, a pattern that allows non-space
                ' characters in front of it moves the index back to the start of that run.
                ' Example: with separators "[-]", the item "Co-Dev" and the prefix "dev", the
                ' index moves from 3 to 2 and then to 0.
                If (indexPosition >= 0 AndAlso Not resultItem.Chars(indexPosition).ToString() = " ") Then
                    Dim checkNonSpaceBeforeWordSeparator As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (checkNonSpaceBeforeWordSeparator.IsMatch(resultItem)) Then
                        indexPosition = checkNonSpaceBeforeWordSeparator.Match(resultItem).Index
                        matchFound = True
                    End If
                End If

            End If


            ' Text is built only for a match at the very start, a match found at a word boundary,
            ' or any match in "anywhereinstring" mode.
            If (indexPosition = 0 Or matchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                ' Find the text to be displayed where the search text is found.
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then

                    ' In "anywhereinstring" mode, the start moves back to the beginning of the
                    ' word that holds the first match. Example: "Senior Developer" with prefix
                    ' "vel" moves from 9 to 7.
                    Dim anyWordStartsWithPrefixText As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) AndAlso anyWordStartsWithPrefixText.IsMatch(resultItem)) Then
                        indexPosition = anyWordStartsWithPrefixText.Match(resultItem).Index
                        matchFound = True
                    End If

                    ' If the rest of the text from the match fits in columnLength, all of it is
                    ' kept. Otherwise it is cut forward on word boundaries. Example: "Senior
                    ' Developer" with index 7 and columnLength 20 keeps "Developer", which is 9
                    ' characters.
                    If ((Len(resultItem) - indexPosition) <= columnLength) Then
                        If (indexPosition = 0) Then
                            strFound = resultItem
                        Else
                            strFound = resultItem.Substring(indexPosition)
                        End If
                    Else
                        strFound = StringUtils.GetSubstringWithWholeWords(resultItem, indexPosition, indexPosition + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    ' CInt rounds halves to the nearest even number, so columnLength 15 gives
                    ' halfLength 8, and 25 gives 12.
                    Dim halfLength As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        strFound = resultItem
                    ElseIf (((indexPosition + Len(prefixText)) >= Len(resultItem) - 1) OrElse (Len(resultItem) - indexPosition) < halfLength) Then
                        strFound = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    Else
                        If indexPosition <= halfLength Then
                            strFound = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            strFound = StringUtils.GetSubstringWithWholeWords(resultItem, indexPosition - halfLength, indexPosition - halfLength + columnLength, StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                    Dim matchWhiteSpace As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' For this mode the cut point moves to the first whitespace after the matched
                    ' text, or to the end of the item when no whitespace follows.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexPosition, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' The cut point is searched for from the end of the prefix, or at least one
                    ' character past the match. Example: "Senior Developer Lead" with "dev" at 7
                    ' searches from 10, finds the space at 16, and with columnLength at least 16
                    ' keeps "Senior Developer".
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexPosition + 1) Else endOfMatch = indexPosition + 1
                    If (matchWhiteSpace.IsMatch(resultItem, endOfMatch)) Then
                        indexPosition = matchWhiteSpace.Match(resultItem, endOfMatch).Index
                    Else
                        indexPosition = resultItem.Length
                    End If
                    ' The cut point cannot go past the end of the text. Any text that fits before
                    ' it is kept from the start; otherwise the last columnLength characters before
                    ' the cut are kept, on word boundaries.
                    If (indexPosition > Len(resultItem)) Then
                        indexPosition = Len(resultItem)
                    End If
                    If (indexPosition <= columnLength) Then
                        strFound = resultItem.Substring(0, indexPosition)
                    Else
                        strFound = StringUtils.GetSubstringWithWholeWords(resultItem, indexPosition - columnLength, indexPosition, StringUtils.Direction.Backward)
                    End If
                End If

                ' Cutting on whole words can drop the prefix from the text, and in that case no
                ' suggestion is made.
                Dim end_indexOfPrefixText As Integer = strFound.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

                If (end_indexOfPrefixText < 0) Then
                    Return False
                End If


                ' The text is cut at the first line break at or after the prefix, so a suggestion
                ' never runs onto a later line.
                Dim regex1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                resultEndPosition = -1

                If (regex1.IsMatch(strFound, end_indexOfPrefixText)) Then
                    resultEndPosition = regex1.Match(strFound, end_indexOfPrefixText).Index
                End If

                
                If resultEndPosition > -1 Then
                    strFound = strFound.Substring(0, resultEndPosition)
                End If

                ' The RightToLeft search starts at the prefix and finds the nearest line break
                ' before it. Everything up to and including that break is removed. Example: "Line
                ' one\nDev lead" with "dev" at 9 becomes "Dev lead".
                Dim regex2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                startIndexForThisRecord = -1

                If (regex2.IsMatch(strFound, end_indexOfPrefixText)) Then
                    startIndexForThisRecord = regex2.Match(strFound, end_indexOfPrefixText).Index
                End If

                
                If startIndexForThisRecord > -1 Then
                    ' The length of the match is skipped, so both a CRLF pair and a lone LF are
                    ' fully removed.
                    strFound = strFound.Substring(startIndexForThisRecord + regex2.Match(strFound, end_indexOfPrefixText).Length)
                End If

                ' A duplicate suggestion is not added again and leaves the result False.
                If Not (String.IsNullOrEmpty(strFound)) AndAlso Not (resultList.Contains(strFound)) Then
                    resultList.Add(strFound)
                    res = True
                End If
            End If
            Return res
        End Function

#End Region

  
#Region "addNewRecords methods"

        Protected Overridable Sub GetPageSize()
            
            If (Not Me.Pagination.PageSize.Text.Trim() = "") Then
                Try 

                Catch ex As Exception

                End Try
            End If
        
        End Sub

        ''' <summary>
        ''' Collects the unsaved new rows from the repeater, unless ResetData is set, and places
        ''' AddNewRecord blank records before them. Both lists are then put at the front of
        ''' DataSource and UIData. Example: 2 pending rows plus AddNewRecord = 1 puts the blank
        ''' record first, then the 2 pending rows, then the fetched records.
        ''' </summary>
        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            
            Dim newUIDataList As List(Of Hashtable) = New List(Of Hashtable)() 
        	      
            ' Add any new record to the list.
            If Not Me.ResetData Then 
                ' The repeater still holds this request's rows from before rebinding, so the text
                ' the user typed can still be read.
                Dim repeater As WebControls.Repeater = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), WebControls.Repeater)
                If repeater Is Nothing Then
                    Return
                End If
                
                Dim repeaterItem As WebControls.RepeaterItem
                For Each repeaterItem In repeater.Items
                    Dim recControl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow = DirectCast(repeaterItem.FindControl("UserRoleTableControlRow"), JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow)
                
                    ' Hidden new rows are left out; DeleteSelectedRecords hides new rows instead
                    ' of listing their ids, so hiding is how an unsaved row is dropped.
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                    
                        Dim rec As JobApplicationSystem.Business.UserRoleRecord = New JobApplicationSystem.Business.UserRoleRecord()

                        ' An empty RoleID box leaves the new record's RoleID at its default
                        ' instead of parsing an empty string.
                        If recControl.RoleID.Text <> "" Then
                          rec.Parse(recControl.RoleID.Text, Business.UserRoleTable.RoleID)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    
                    End If
                Next
                
            End If
            
            
            ' Finally, add any new records by creating an empty array list and
            ' add it to the list.
                
            Dim ix As Integer = 0
            ' Each blank record is inserted at index 0, and an AddNewRecord of 0 or less adds
            ' none. The counter is then set back to 0 so a later reload does not add them again.
            For ix = 1 To Me.AddNewRecord
              newRecordList.Insert(0,New JobApplicationSystem.Business.UserRoleRecord())
              newUIDataList.Insert(0,New Hashtable())
            Next
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                ' Each LoadData path assigns DataSource before calling this method, so there is
                ' always a list to copy from.
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(JobApplicationSystem.Business.UserRoleRecord)), JobApplicationSystem.Business.UserRoleRecord())
            End If
            
            If newUIDataList.Count > 0 Then
                ' Inserting at the front keeps UIData in step with DataSource, which DataBind
                ' relies on when it pairs rows by index.
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Ids are stored as "[id]" joined by commas, for example "[5]" and then "[5],[9]". New
        ''' rows have no database record and are not listed.
        ''' </summary>
        Public Sub AddToDeletedRecordIds(ByVal rec As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow)
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' The brackets make the substring test match whole ids only, so "[1]" is not found
            ' inside "[11]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' The list travels between requests through view state and session, and SaveData clears it
        ''' after the deletions are done.
        ''' </summary>
        Public  Property DeletedRecordIds() As String
            Get
                return  Me._DeletedRecordIds
            End Get
            Set (ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String

    
#End Region

#Region "Sort & Search"

        
        ''' <summary>
        ''' This is an empty hook, left for a subclass to set the sort label.
        ''' </summary>
        Overridable Sub SetSortByLabel1()
            
        End Sub
        
        Overridable Sub SetOrderSort1 ()
            
            ' MiscUtils.GetSelectedValue is given the dropdown and its session value, so the
            ' user's choice survives the rebuild. The 500 limit is passed but never applied by
            ' PopulateOrderSort1.
            PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, GetFromSession(Me.OrderSort1)), 500)
        
        End Sub
 
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' The list is rebuilt with the same three items on every bind. "RoleID Asc" and
            ' "RoleID Desc" are split by OrderSort1_SelectedIndexChanged into a column and a
            ' direction, and "--PLEASE_SELECT--" stands for no choice.
            Me.OrderSort1.Items.Clear()
  	        
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"),"--PLEASE_SELECT--"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Ascending}"),"RoleID Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Descending}"),"RoleID Desc"))
        	    
  		    
            ' A value that cannot be selected is ignored, and any SelectedValue that is not in the
            ' rebuilt list is then cleared.
            Try 
              MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch 
  
            End Try 
            If Not Me.OrderSort1.SelectedValue Is Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then 
                Me.OrderSort1.SelectedValue = Nothing
            End If 
            
        End Sub 
        


#End Region 

#Region "Event Handlers"

        '
        ' Setup the event handling for sorting events.
        '
  
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      ' Handlers that ran earlier in the request only set flags, and the single reload happens
      ' here, inside a transaction that the Finally block always ends. Nothing is reloaded after a
      ' handler has set ErrorOnPage. Any failure is shown as a script alert instead of being
      ' thrown.
      Try 
        DbUtils.StartTransaction
        Me.RegisterPostback()

        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
            Me.LoadData()
            Me.DataBind()
        End If
      Catch ex As Exception 
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      DbUtils.EndTransaction
      End Try
        End Sub
        ''' <summary>
        ''' Stores the sort value, the sort order XML, the page index and size, and the deleted ids.
        ''' Control_Init reads the sort, order and paging values back on a first request, and
        ''' DataBind clears them with ClearControlsFromSession.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
  
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
          
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

        End Sub 


'       Ajax: Added this function.
        Protected Sub SaveControlsToSession_Ajax()
            ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            ' The page's app-relative path is written to session on every Load, whatever the
            ' request.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub
        ''' <summary>
        ''' Removes the same keys that SaveControlsToSession writes, so restored values are used
        ''' only once.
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
        ''' Restores the sort order, or the default when none was saved, then the page index, page
        ''' size and deleted ids, all written by SaveViewState.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            
            '  Load ViewState for pagination properties.
            
            Dim PageIndexStr As System.Object
			' The "_Summary" text box inside the pager selects the paging mode by its exact text.
			Dim ctlPagination As Control = Me.FindControl("Pagination")
			Dim paginationStr As String = ""
			if ctlPagination IsNot Nothing then
				Dim ctlsumm As Control = ctlPagination.FindControl("_Summary")
				if ctlsumm IsNot Nothing then
					If CType(ctlsumm, TextBox).Text.Equals("Infinite Pagination") then
						paginationStr = "Infinite Pagination"
					End If
					
					If CType(ctlsumm, TextBox).Text.Equals("Infinite Pagination Mobile") then
						paginationStr = "Infinite Pagination Mobile"
					End If
				end if
			End if

			' In "Infinite Pagination" mode the saved page index is not restored. In "Infinite
			' Pagination Mobile" mode it goes back to 0, unless the query string contains
			' "InfiIframe". Example: a mobile request without that marker always starts on page 0.
			If Not paginationStr.Equals("Infinite Pagination") Then
				If Not Page.ClientQueryString.Contains("InfiIframe") Then
					If paginationStr.Equals("Infinite Pagination Mobile") Then
					   ViewState("Page_Index") = 0
					End If
				End If
				
				' SaveViewState stores an Integer, and VB's CType turns it into a string before
				' CInt reads it back.
				PageIndexStr = CType(ViewState("Page_Index"), String)
				If PageIndexStr IsNot Nothing Then
					Me.PageIndex = CInt(PageIndexStr)
				End If
			End If

            Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
            If pageSizeStr IsNot Nothing Then
                Me.PageSize = CInt(pageSizeStr)
            End If

            
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
            
        End Sub


        ''' <summary>
        ''' The values are written before MyBase.SaveViewState so they are included in the state it
        ''' returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            If Me.CurrentSortOrder IsNot Nothing Then
                Me.ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            Me.ViewState("Page_Index") = Me.PageIndex
            Me.ViewState("Page_Size") = Me.PageSize
            
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Set Button events"

        
        Overridable Sub SetExcelButton ()
            
        End Sub         
        Overridable Sub SetImportButton ()
        ' Clicking opens the encrypted import URL in a 700 by 500 popup centred on the screen, and
        ' returns false so no postback happens. Example: with an available height of 1000, top is
        ' 250.
        Me.ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=UserRole"
            Me.ImportButton.Attributes("onClick") = "window.open('" & Me.Page.EncryptUrlParameter(Me.ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"

            
        End Sub         
        ''' <summary>
        ''' The {UserRecordControl:FV:UserID} token is expanded first by this control and then by
        ''' the page. The popup style and the postback tracker's client id are then added, both
        ''' encrypted. If anything fails, such as the tracker being missing, the catch is empty and
        ''' the onClick attribute stays unset.
        ''' </summary>
        Overridable Sub SetNewButton ()
            Try
                ' Setup the redirect to new page button.
                Dim newButtonUrl As String = "../UserRole/Add-UserRole.aspx?UserId0={UserRecordControl:FV:UserID}&TabVisible=False&SaveAndNewVisible=False"
                newButtonUrl = Me.ModifyRedirectUrl(newButtonUrl, "",True)
                newButtonUrl = Me.Page.ModifyRedirectUrl(newButtonUrl, "",True)
            
                Dim NewButton_JavaScript As String = ""
                newButtonUrl = newButtonUrl + "&RedirectStyle=" + Page.Encrypt("Popup", True) + "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID, True)

                NewButton_JavaScript = "initializePopupPage2(document.getElementById('" + BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID + "'), '" + newButtonUrl + "', true, event);"
                Me.NewButton.Attributes("onClick") = NewButton_JavaScript & "return false;"
            Catch
            
            End Try
        End Sub         
        Overridable Sub SetPDFButton ()
            
        End Sub         
        Overridable Sub SetWordButton ()
            
        End Sub         
        Overridable Sub SetActions1Button ()
            
        End Sub         
        Overridable Sub SetFilters1Button ()
            
        ' Sets the expand arrow image on the filter button. DirectCast fails if the control found
        ' is not an IThemeButtonWithArrow.
        Dim theButton As IThemeButtonWithArrow = DirectCast(FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        theButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

            
        End Sub          

#End Region

#Region "Button Click event handlers."
        
  
        ''' <summary>
        ''' The paging handlers only change PageIndex or DisplayLastPage and set DataChanged.
        ''' Control_PreRender does the reload. An error sets ErrorOnPage, which stops that reload.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try 
   
                Me.PageIndex = 0
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
 
            End Try
            
        End Sub
        
  
        ''' <summary>
        ''' The last page index is not worked out here. LoadData counts the records and sets it when
        ''' it sees DisplayLastPage.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try 
   
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
 
            End Try
            
        End Sub
        
  
        ''' <summary>
        ''' There is no upper limit here. Next is disabled on the last page, and a page past the end
        ''' comes back empty, which makes LoadData move to the last page.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try 
   
                Me.PageIndex += 1
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
 
            End Try
            
        End Sub
        
  
        ''' <summary>
        ''' The current-page text counts from 1, so "3" sets PageIndex to 2. Text that is not a
        ''' number makes Integer.Parse throw, which ends in the alert.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            
            Try 
   
                Me.DataChanged = True
                
                Me.PageSize = Pagination.GetCurrentPageSize()
        
                Me.PageIndex = Integer.Parse(Pagination.CurrentPage.Text) - 1
                

            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
 
            End Try
            
        End Sub
        
  
        ''' <summary>
        ''' The index never goes below 0, and nothing is reloaded when already on the first page.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try 
   
                If Me.PageIndex > 0 Then
                    Me.PageIndex -= 1
                    Me.DataChanged = True
                End If
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
 
            End Try
            
        End Sub

        
  
        ''' <summary>
        ''' Counts every matching record with no paging. Above 10000 records the rows are streamed
        ''' as CSV; otherwise an Excel workbook is built. Both exports use the same where clause,
        ''' sort order and join filter as the grid.
        ''' </summary>
        Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try

                DbUtils.StartTransaction

                
                
                Dim whereClause As BaseClasses.Data.WhereClause = Me.CreateWhereClause()
                
                
                Dim orderBy As BaseClasses.Data.OrderBy = Nothing
                orderBy = Me.CreateOrderBy()
                    
                        
                Dim isInfinitePagination As Boolean = False
                Dim category As String = ""
                Dim recordCnt As Integer = 0
                
                Dim compoundFilter As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
            
                ' Igonore pagesize and paging criteria to get all records.
                TotalRecords = JobApplicationSystem.Business.UserRoleTable.GetRecordCount(compoundFilter, whereClause)

                ' The CSV path writes each row as soon as it is read, and returns before the Excel
                ' path begins.
                If TotalRecords > 10000 Then
                   
                    Dim selectedList As BaseClasses.Data.BaseColumn() = New BaseColumn() {Business.UserRoleTable.RoleID, Nothing}
                    
                    Dim csvReport As New ExportDataToCSV(JobApplicationSystem.Business.UserRoleTable.Instance, whereClause, orderBy, selectedList)
                    csvReport.StartExport(Page.Response, True)
                    
                    Dim dataForExport As New DataForExport(JobApplicationSystem.Business.UserRoleTable.Instance, whereClause, orderBy, selectedList, compoundFilter)

                    ' Batches are read until one is Nothing or holds fewer rows than pageSize.
                    ' Example: a pageSize of 1000 and 2500 rows gives batches of 1000, 1000 and
                    ' 500. An exact multiple ends with one more batch of 0 rows.
                    Do While Not isInfinitePagination
                        ' Ignore pagesize and paging criteria to get all records.
                        
                        Dim recordList As ArrayList = dataForExport.GetRows(csvReport.pageSize)
                        If recordList Is Nothing Then Exit Do
                        recordCnt = recordList.Count

                        For Each rec As BaseRecord In recordList
                            For Each column As BaseClasses.Data.BaseColumn In dataForExport.ColumnList
                                If column Is Nothing Then Continue For

                                If Not dataForExport.IncludeInExport(column) Then Continue For

                                Dim val1 As Object = rec.GetValue(column).ToString()

                                ' Each included column is written as text, with IsString telling
                                ' the writer whether the column holds a string.
                                csvReport.WriteColumnData(val1, dataForExport.IsString(column))
                
                            Next
                            csvReport.WriteNewRow()

                        Next
                        
                        If (recordCnt < csvReport.pageSize) Then
                            isInfinitePagination = True
                        End If
                    Loop
      
                    csvReport.FinishExport(Page.Response)
                    Return
                End If

                ' The Excel path runs only when the record count is 10000 or less.
                Dim excelReport As New ExportDataToExcel(JobApplicationSystem.Business.UserRoleTable.Instance, whereClause, orderBy)
                
                If Page.Response Is Nothing Then
                    Return
                End If

                excelReport.CreateExcelBook()
                Dim width As Integer = 0, num_columns As Integer = 0
                
                
                Dim dataForExport2 As New DataForExport(JobApplicationSystem.Business.UserRoleTable.Instance, whereClause, orderBy, Nothing, compoundFilter)

                ' RoleID is the only column, with the "Default" format.
                dataForExport2.ColumnList.Add(New ExcelColumn(Business.UserRoleTable.RoleID, "Default"))

               
                ' num_columns counts only the columns that are added, so the header indexes match
                ' the cell indexes used for each row.
                For Each column As ExcelColumn In dataForExport2.ColumnList
                    width = excelReport.GetExcelCellWidth(column)
                    If Not dataForExport2.IncludeInExport(column) Then Continue For
                    excelReport.AddColumnToExcelBook(num_columns, column.ToString(), excelReport.GetExcelDataType(column), width, excelReport.GetDisplayFormat(column))
                    num_columns += 1
                Next
    
                Do While Not isInfinitePagination
                    Dim recordList As ArrayList = dataForExport2.GetRows(excelReport.pageSize)
                    If recordList Is Nothing Then Exit Do
                    recordCnt = recordList.Count

                    For Each rec As BaseRecord In recordList
                        Dim colValue As Object = Nothing
                        excelReport.AddRowToExcelBook()
                        num_columns = 0
                        
                        For Each column As ExcelColumn In dataForExport2.ColumnList 
                            If Not dataForExport2.IncludeInExport(column) Then Continue For

                            ' A RoleID that is an expandable foreign key with display-as turned on
                            ' is shown by its display value. When GetDFKA returns Nothing, the
                            ' formatted raw value is used instead.
                            Dim isExpandableNonCompositeForeignKey As Boolean = column.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(column.DisplayColumn)
                            
                            If (isExpandableNonCompositeForeignKey) AndAlso (column.DisplayColumn.IsApplyDisplayAs) Then
                                colValue = Business.UserRoleTable.GetDFKA(rec.GetValue(column.DisplayColumn).ToString(), column.DisplayColumn, Nothing)
                                If Not (colValue IsNot Nothing) Then
                                    colValue = rec.Format(column.DisplayColumn)
                                End If
                            Else
                                colValue = excelReport.GetValueForExcelExport(column, rec)
                            End If
                            excelReport.AddCellToExcelRow(num_columns, excelReport.GetExcelDataType(column), colValue, column.DisplayFormat)
                            num_columns += 1
                        Next
                    Next

                    ' The same end rule as in the CSV loop applies: a batch shorter than pageSize
                    ' is the last one.
                    If (recordCnt < excelReport.pageSize) Then
                        isInfinitePagination = True
                    End If
                Loop


                
                excelReport.SaveExcelBook(Page.Response)

            Catch ex As Exception

                ' Any failure rolls back the transaction and is reported as an alert.
                ' EndTransaction in the Finally block always runs.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally

                DbUtils.EndTransaction

            End Try

        End Sub
        
  
        ''' <summary>
        ''' The server handler only opens and ends a transaction. The import window itself is opened
        ''' on the client by the onClick that SetImportButton sets.
        ''' </summary>
        Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try 

                DbUtils.StartTransaction

            Catch ex As Exception 

                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            
                DbUtils.EndTransaction
                
            End Try

        End Sub
        
  
        ''' <summary>
        ''' A RedirectStyle from the current request is carried into the URL, and the
        ''' {UserRecordControl:FV:UserID} token is expanded. If expansion fails, there is no
        ''' redirect and an alert is shown.
        ''' </summary>
        Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Dim url As String = "../UserRole/Add-UserRole.aspx?UserId0={UserRecordControl:FV:UserID}&TabVisible=False&SaveAndNewVisible=False"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim redirectUrl As String = ""

            Try

                DbUtils.StartTransaction

                
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception

                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
            
                DbUtils.EndTransaction

            End Try

            If shouldRedirect Then
                ' A postback is the result of a server click. Using JavaScript to do a client side click instead of 
                '     Response.Redirect allows the page to retain its scroll location on postback.
                
        Me.Page.ShouldSaveControlsToSession = True
        Dim jsNewButtonUrl As String = url + "&RedirectStyle=" + Page.Encrypt("Popup", True) + "&Target=" + Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID, True)
           
                Dim NewButton_JavaScript As String = ""
        ' The URL is escaped for JavaScript because it sits inside a single-quoted string. The
        ' popup script is registered to run at startup after this postback.
        NewButton_JavaScript = "initializePopupPage2(document.getElementById('" + BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControl_PostbackTracker").ClientID + "'), '" + HttpUtility.JavaScriptStringEncode(jsNewButtonUrl) + "', true, event);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", NewButton_JavaScript, true)
            End If

        End Sub
        
  
        ''' <summary>
        ''' Reads the records in batches of 5000. recordNumber is passed as the page index and rises
        ''' by 1 per batch, while pageNum counts the records written. Example: 12000 records gives
        ''' batches of 5000, 5000 and 2000, and the loop stops when pageNum reaches 12000.
        ''' </summary>
        Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try

                DbUtils.StartTransaction

                
                Dim reportToPDF As New ReportTools.ReportCreator.PDFReport()

                reportToPDF.SpecificReportFileName = Page.Server.MapPath("Show-User.PDFButton.report")
                reportToPDF.Title = "UserRole"
                reportToPDF.AddColumn(Business.UserRoleTable.RoleID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                
                

                
                Dim [top] As Integer = 5000
                Dim pageNum As Integer = 0
                
                
                reportToPDF.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                reportToPDF.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)

                
                       
                Dim [where] As WhereClause = Me.CreateWhereClause() 
                        
               

                Dim orderBy As OrderBy = Me.CreateOrderBy()


                    
                Dim recordNumber As Integer = 0
                            
                Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
            
                ' Get the total number of records to be processed.
                
                Dim totalNumberOfRecords As Integer = JobApplicationSystem.Business.UserRoleTable.GetRecordCount(joinFilter, [where])
                Dim selectList As BaseClasses.Data.ColumnList = JobApplicationSystem.Business.UserRoleTable.GetColumnList()

                
                ' Loop through the records. We process and discard BatchSize number of records at a time.
            
                Dim itemList As JobApplicationSystem.Business.UserRoleRecord() = Nothing

                
                ' The do loop will continue to fetch more records until all the records are fetched or
                ' should be terminated calue is set.
                Do 
                    
                    itemList = JobApplicationSystem.Business.UserRoleTable.GetRecords(joinFilter, [where], orderBy, recordNumber, [top])
                    
                    ' When RunQuery is False, the first batch is fetched but skipped and the loop
                    ' ends, so the report has no rows.
                    If itemList IsNot Nothing AndAlso itemList.Length > 0 AndAlso [where].RunQuery Then

                        
                        Dim dfkaValue As String = ""
                        Dim isExpandableFK As Boolean
                

                        ' Loop through all the records in the current batch and export the data to the PDF file
                        ' clearing the data for the next record.
        
                        For Each rec As JobApplicationSystem.Business.UserRoleRecord In itemList
                            ' A null RoleID gives an empty cell. Otherwise the display value is
                            ' used when RoleID is an expandable foreign key with display-as turned
                            ' on and GetDFKA returned a value, and the formatted raw value in
                            ' every other case.
                            If MiscUtils.IsNull(rec.RoleID) Then
                        reportToPDF.AddData("${RoleID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                
                            dfkaValue = ""
                
                            isExpandableFK = Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.UserRoleTable.RoleID)
                            dfkaValue = Business.UserRoleTable.GetDFKA(rec.RoleID.ToString(),Business.UserRoleTable.RoleID, Nothing)
                            If isExpandableFK AndAlso  dfkaValue IsNot Nothing AndAlso Business.UserRoleTable.RoleID.IsApplyDisplayAs Then
                        
                        reportToPDF.AddData("${RoleID}", dfkaValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            
                            Else 
                        reportToPDF.AddData("${RoleID}", rec.Format(Business.UserRoleTable.RoleID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            End If
                            End If

                            reportToPDF.WriteRow()
                        Next
                        
                                                
                    
                        ' Increment the pageNumber by 1 to get the next batch of records.
                        recordNumber += 1
                        
                        ' Increment the recordCount by the number of records fetched to get the all records are processed.
                        pageNum += itemList.Length
                    End If

                Loop While Not itemList Is Nothing AndAlso pageNum < totalNumberOfRecords AndAlso [where].RunQuery
        
                ' The report is closed before its bytes are read, and then sent as an attachment
                ' named from its title, "UserRole.pdf".
                reportToPDF.Close()
        
                Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, reportToPDF.Title & ".pdf", reportToPDF.ReportInByteArray, 0, True)
        
            Catch ex As Exception
                
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally

                DbUtils.EndTransaction

            End Try

        End Sub
        
  
        ''' <summary>
        ''' Uses the same batching, stopping rules and RoleID display rule as the PDF export, and
        ''' writes the result as "UserRole.doc".
        ''' </summary>
        Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            Try

                DbUtils.StartTransaction

                
                Dim reportToWord As New ReportTools.ReportCreator.WordReport()
                reportToWord.SpecificReportFileName = Page.Server.MapPath("Show-User.WordButton.word")


                reportToWord.Title = "UserRole"
                reportToWord.AddColumn(Business.UserRoleTable.RoleID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${RoleID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                
                              
                Dim [where] As WhereClause = CreateWhereClause()    
                        

                Dim orderBy As OrderBy = Me.CreateOrderBy()

                    
                Dim joinFilter As CompoundFilter = Me.CreateCompoundJoinFilter()
                   
                Dim [top] As Integer = 5000
                Dim recordNumber As Integer = 0
                Dim pageNum As Integer = 0
                
                ' Get the total number of records to be processed.
                
                Dim totalNumberOfRecords As Integer = JobApplicationSystem.Business.UserRoleTable.GetRecordCount(joinFilter, [where])
        

                 
                reportToWord.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")            
                        
                reportToWord.ApplicationPath = Me.Page.MapPath(Me.Page.Request.ApplicationPath)
                
                
                Dim selectList As BaseClasses.Data.ColumnList = JobApplicationSystem.Business.UserRoleTable.GetColumnList()
        
                ' Loop through the records. We process and discard BatchSize number of records at a time.
            
                Dim itemList As JobApplicationSystem.Business.UserRoleRecord() = Nothing

                
                ' The do loop will continue to fetch more records until all the records are fetched or
                ' should be terminated calue is set.
                Do 
                    
                    itemList = JobApplicationSystem.Business.UserRoleTable.GetRecords(joinFilter, [where], orderBy, recordNumber, [top])
                    
                    If itemList IsNot Nothing AndAlso itemList.Length > 0 AndAlso [where].RunQuery Then

                        
                        Dim dfkaValue As String = ""
                        Dim isExpandableFK As Boolean
                
                        ' Loop through all the records in the current batch and export the data to the Word file
                        ' clearing the data for the next record.
        
                        For Each rec As JobApplicationSystem.Business.UserRoleRecord In itemList
                    
                            If MiscUtils.IsNull(rec.RoleID) Then
                                reportToWord.AddData("${RoleID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                
                                dfkaValue = ""
                
                                isExpandableFK = Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.UserRoleTable.RoleID)
                                dfkaValue = Business.UserRoleTable.GetDFKA(rec.RoleID.ToString(),Business.UserRoleTable.RoleID, Nothing)
                                If isExpandableFK AndAlso dfkaValue IsNot Nothing AndAlso Business.UserRoleTable.RoleID.IsApplyDisplayAs Then
                                    reportToWord.AddData("${RoleID}", dfkaValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                Else
                                    reportToWord.AddData("${RoleID}", rec.Format(Business.UserRoleTable.RoleID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                End If
                            End If
                        
                            reportToWord.WriteRow()
                        
                        Next
                        
                                                
                    
                        ' Increment the pageNumber by 1 to get the next batch of records.
                        recordNumber += 1
                        
                        ' Increment the recordCount by the number of records fetched to get the all records are processed.
                        pageNum += itemList.Length
                    End If
                    
                Loop While Not itemList Is Nothing AndAlso pageNum < totalNumberOfRecords AndAlso [where].RunQuery

                ' Save must run before ReportInByteArray is read for the attachment.
                reportToWord.Save()
                Utils.NetUtils.WriteResponseBinaryAttachment(Page.Response, reportToWord.Title & ".doc", reportToWord.ReportInByteArray, 0, True)
                
        
            Catch ex As Exception  
                
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally

                DbUtils.EndTransaction

            End Try

        End Sub
        
  
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            
            Try 
  
                    
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally

            End Try
            
        End Sub
        
  
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            
            Try 
  
                    
            Catch ex As Exception
                Me.Page.ErrorOnPage = True

                ' Report the error message to the end user. 
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally

            End Try
            
        End Sub
        
  
        ''' <summary>
        ''' Example: "RoleID Asc" becomes "ROLEID ASC" and is split into "ROLEID" and "ASC". The
        ''' last token is removed to leave "ROLEID", which is matched against the upper-case column
        ''' names and replaced by that column's internal name.
        ''' </summary>
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
              
            Dim OrderSort1SelectedValue As String = Me.OrderSort1.SelectedValue.ToUpper()
            Dim OrderSort1_arr() As String = Split(OrderSort1SelectedValue, " ")
            
            
            If (Not OrderSort1SelectedValue = "") Then
                ' The placeholder "--PLEASE_SELECT--" is a single token, so removing it leaves an
                ' empty name that matches no column.
                OrderSort1SelectedValue = OrderSort1SelectedValue.Replace(OrderSort1_arr(OrderSort1_arr.Length() - 1) , "").TrimEnd()
                 
      	        
                Dim colNames() as BaseColumn = JobApplicationSystem.Business.UserRoleTable.GetColumns()
                For Each col As BaseColumn In colNames
                    If (col.Name.ToUpper() = OrderSort1SelectedValue) Then
                        OrderSort1SelectedValue = col.InternalName.ToString()
                    End If
                Next
            End If
        
            ' If nothing has been selected or the current table does not have a column with
            ' the selected value then return.
        
            Dim sortItm As OrderByItem = Me.CurrentSortOrder.Find(JobApplicationSystem.Business.UserRoleTable.GetColumnByName(OrderSort1SelectedValue))
            ' For a known column, the current order is reset and the column is added with ASC or
            ' DESC from the last token. A GeoOrderBy is first replaced by a plain OrderBy. An
            ' unknown or empty name leaves the current order unchanged.
            If  sortItm Is Nothing Or Not (Me.CurrentSortOrder.Items Is Nothing) Then
                If Not (JobApplicationSystem.Business.UserRoleTable.GetColumnByName(OrderSort1SelectedValue) Is Nothing) Then
                    Me.CurrentSortOrder.Reset()
                End If
                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If
                If Not (OrderSort1SelectedValue = "--PLEASE_SELECT--" OrElse (JobApplicationSystem.Business.UserRoleTable.GetColumnByName(OrderSort1SelectedValue) Is Nothing)) Then
                    if OrderSort1_arr(OrderSort1_arr.Length() - 1).Contains("ASC") Then
                        Me.CurrentSortOrder.Add( JobApplicationSystem.Business.UserRoleTable.GetColumnByName(OrderSort1SelectedValue), OrderByItem.OrderDir.Asc)
                    ElseIf OrderSort1_arr(OrderSort1_arr.Length() - 1).Contains("DESC") Then
                        Me.CurrentSortOrder.Add( JobApplicationSystem.Business.UserRoleTable.GetColumnByName(OrderSort1SelectedValue), OrderByItem.OrderDir.Desc)
                    End If
                End If
            End If
            ' DataChanged is set whatever was chosen, so PreRender always reloads with the current
            ' order.
            Me.DataChanged = True

        End Sub
        

#End Region

#Region "Footer Button event handlers."

#End Region

  
#Region "Properties"


        
        ''' <summary>
        ''' The count is taken lazily, with -1 meaning it has not been counted yet. The setter also
        ''' works out TotalPages when PageSize is positive; for example, 23 records with PageSize 10
        ''' gives 3. LoadData writes _TotalRecords directly and does not go through this setter.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = JobApplicationSystem.Business.UserRoleTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                return  Me._TotalRecords
            End Get
            Set (ByVal value As Integer)
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        Protected _TotalRecords As Integer = -1
        

        ''' <summary>
        ''' Worked out on first read from TotalRecords and PageSize, and kept in _TotalPages.
        ''' BindPaginationControls reads the raw field, so -1 there means no count has been taken.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
                End If
                return  Me._TotalPages
            End Get
            Set (ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Protected _TotalPages As Integer = -1
        
        ''' <summary>
        ''' When set, this makes LoadData work out and show the final page instead of using
        ''' PageIndex.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                return  Me._DisplayLastPage
            End Get
            Set (ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean
        

        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set (ByVal value As BaseClasses.Data.OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        
        ''' <summary>
        ''' The records are kept in the base class's _DataSource field and cast back to a
        ''' UserRoleRecord array on each read.
        ''' </summary>
        Public Property DataSource() As JobApplicationSystem.Business.UserRoleRecord()
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.UserRoleRecord())
            End Get
            Set (ByVal value() As JobApplicationSystem.Business.UserRoleRecord)
                Me._DataSource = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each control property searches the control tree every time it is read, so repeated
        ''' access, as in Control_Load, repeats the search. A control that is not found gives
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                Return DirectCast(FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property ExcelButton() As ImageButton
            Get
                Return DirectCast(FindControlRecursively(Me, "ExcelButton"), ImageButton)
            End Get
        End Property

        

        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return DirectCast(FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property ImportButton() As ImageButton
            Get
                Return DirectCast(FindControlRecursively(Me, "ImportButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property NewButton() As ImageButton
            Get
                Return DirectCast(FindControlRecursively(Me, "NewButton"), ImageButton)
            End Get
        End Property

        
        Public ReadOnly Property OrderSort1() As DropDownList
            Get
                Return DirectCast(FindControlRecursively(Me, "OrderSort1"), DropDownList)
            End Get
        End Property
        

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return DirectCast(FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property PDFButton() As ImageButton
            Get
                Return DirectCast(FindControlRecursively(Me, "PDFButton"), ImageButton)
            End Get
        End Property

        
        Public ReadOnly Property SortByLabel1() As Label
            Get
                Return DirectCast(FindControlRecursively(Me, "SortByLabel1"), Label)
            End Get
        End Property
        

        Public ReadOnly Property WordButton() As ImageButton
            Get
                Return DirectCast(FindControlRecursively(Me, "WordButton"), ImageButton)
            End Get
        End Property

        
#End Region


#Region "Helper Functions"
        
        ''' <summary>
        ''' Passes this control to the page's EvaluateExpressions, so URL tokens can be resolved
        ''' against this table.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' Tokens meant for this table need a selected row. GetSelectedRecordControl returns
        ''' Nothing here, so a URL containing "{" that has such tokens throws Err:NoRecSelected
        ''' unless a subclass returns a row.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
        
                Dim recCtl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
                If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
                End If
                return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        
        End Function

        ''' <summary>
        ''' When includeSession is False, the five-argument EvaluateExpressions is called with
        ''' false. Otherwise the four-argument version is used.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
        
                Dim recCtl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
                If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
                End If
                if includeSession Then
                  return EvaluateExpressions(url, arg, rec, bEncrypt)
                else
                  return EvaluateExpressions(url, arg, rec, bEncrypt, false)
                end if
            End If
            Return url
        
        End Function

        ''' <summary>
        ''' Always returns Nothing here, so no row counts as selected unless a subclass overrides
        ''' this.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControl() As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow
        
            Return Nothing
      
        End Function

        ''' <summary>
        ''' Always returns an empty array here, which makes DeleteSelectedRecords throw unless this
        ''' is overridden.
        ''' </summary>
        Public Overridable Function GetSelectedRecordControls() As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow()
      
            Return DirectCast(New ArrayList().ToArray(GetType(JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow)), JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow())
      
        End Function

        ''' <summary>
        ''' When nothing is selected, an Err:NoRecSelected exception is thrown. With deferDeletion,
        ''' saved rows are listed in DeletedRecordIds and hidden, and new rows are only hidden, so
        ''' the real delete happens in SaveData. Without it, each row is deleted at once and the
        ''' grid reloads in PreRender.
        ''' </summary>
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        
            Dim recList() As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow = Me.GetSelectedRecordControls() 
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
        
            For Each recCtl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow In recList
                If deferDeletion Then
          
                    If Not recCtl.IsNewRecord Then
                    
                        Me.AddToDeletedRecordIds(recCtl)
                    
                    End If
                    recCtl.Visible = False
          
                Else
                
                    recCtl.Delete()
          
                    ' Setting the DataChanged to True results in the page being refreshed with the
                    ' most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                  
                End If
                 
            Next
        
        End Sub

        ''' <summary>
        ''' Collects every control whose id is "UserRoleTableControlRow", in control-tree order. The
        ''' typed loop variable casts each one, so a matching control of any other type throws.
        ''' </summary>
        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
        
            Dim recList As New List(Of UserRoleTableControlRow)()
            Dim recControls() As System.Web.UI.Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
        
            For Each ctl As JobApplicationSystem.UI.Controls.Show_User.UserRoleTableControlRow In recControls
                recList.Add(ctl) 
            Next
        
            Return recList.ToArray()
        
        End Function

        
        ''' <summary>
        ''' Replaces the base Page property with a BaseApplicationPage version. CType throws if the
        ''' hosting page is of any other type.
        ''' </summary>
        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region

    End Class
  
#End Region

End Namespace
