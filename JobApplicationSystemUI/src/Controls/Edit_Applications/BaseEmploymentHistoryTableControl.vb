' Shows and edits the employment history rows that belong to the application record on the same
' page, with sorting, paging, adding and deleting. On first load, Control_Init restores the sort
' choice and paging from session. Control_Load wires the buttons and pager, and the click handlers
' only record intent in DataChanged, PageIndex, DisplayLastPage or AddNewRecord. Control_PreRender
' then runs LoadData and DataBind inside one transaction, so a handler must never reload the table
' itself. LoadData filters by the parent application's ID0 through CreateWhereClause and prepends
' unsaved rows through AddNewRecords. Deletes are deferred in the bracketed DeletedRecordIds
' string until SaveData, and sort, paging and pending deletes survive postbacks through view state
' and session.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Text.RegularExpressions
Imports BaseClasses.Data

#End Region

  
Namespace Controls.Edit_Applications

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base for the employment history table on the application edit page; it holds all query, binding
''' and paging logic so a derived class can override single steps such as CreateWhereClause or
''' GetRecords.
''' </summary>
Public Class BaseEmploymentHistoryTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Lets data-source code call back into this control's formula evaluation; VB binds the
        ''' EvaluateFormula overload whose signature matches the delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region "Event Handlers"

		' attach event handlers if any
        Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles MyBase.Init

            ' The sort dropdown is seeded from session only on the first request; on postbacks the
            ' dropdown keeps its own posted state.
            If Me.Page.IsPostBack = False Then
              ' Control Initializations.
              ' Initialize the table's current sort order.
              Dim orderByValue As String = ""

              ' Check if this is the first time the page is accessed.
              
              If Me.InSession(Me.OrderSort2) Then
                ' The value was stored by SaveControlsToSession_Ajax or SaveControlsToSession on
                ' an earlier request of this page.
                orderByValue = Me.GetFromSession(Me.OrderSort2)
              End If

              ' Placeholder text, either the literal "Search for" or its localized "search for…"
              ' resource, counts as no choice, so it never becomes a sort option.
              If StringUtils.InvariantEquals(orderByValue, "Search for", True) _
                    Or StringUtils.InvariantEquals(orderByValue, _
                    BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                orderByValue = ""
              End If

              If orderByValue <> "" Then
                 
                    ' The list may still be empty at Init, so the stored value is added as an item
                    ' first; otherwise there is nothing for SelectedValue to match.
                    Me.OrderSort2.Items.Add(New ListItem(orderByValue, orderByValue))
                    Me.OrderSort2.SelectedValue = orderByValue
              End If
            End If

            ' This runs on every request, but on postbacks LoadViewState runs after Init and
            ' replaces CurrentSortOrder, PageIndex and PageSize with the view-state copies.
            If Me.InSession(Me, "Order_By") Then
				Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
			Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Session values default to 10 rows and page 0; CInt throws if the session holds text
            ' that is not a number.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
		End Sub
		
        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles MyBase.Load
                       
            ' The dropdown value and the page's virtual path go to session on every load,
            ' including partial (Ajax) postbacks.
            SaveControlsToSession_Ajax()
    
            ' The browser's confirm dialog returns false on Cancel, which stops the delete
            ' postback before it reaches DeleteButton1_Click.
            Me.DeleteButton1.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")  

            ' Setup pagination events.
            AddHandler Me.Pagination1.FirstPage.Click, AddressOf Me.Pagination1_FirstPage_Click
            ' Handlers added with AddHandler are not kept between requests, so they must be
            ' attached again on every Load before postback events fire.
            AddHandler Me.Pagination1.LastPage.Click, AddressOf Me.Pagination1_LastPage_Click
            AddHandler Me.Pagination1.NextPage.Click, AddressOf Me.Pagination1_NextPage_Click
            AddHandler Me.Pagination1.PageSizeButton.Click, AddressOf Me.Pagination1_PageSizeButton_Click
            AddHandler Me.Pagination1.PreviousPage.Click, AddressOf Me.Pagination1_PreviousPage_Click

            ' Setup the event handlers.
			 
				AddHandler Me.AddButton1.Click, AddressOf AddButton1_Click

				' The delete only hides rows and records their ids; SaveData performs the database
				' delete later.
				AddHandler Me.DeleteButton1.Click, AddressOf DeleteButton1_Click

				AddHandler Me.Actions2Button.Button.Click, AddressOf Actions2Button_Click

				AddHandler Me.Filters2Button.Button.Click, AddressOf Filters2Button_Click

				' A sort change only sets DataChanged; the reload happens in Control_PreRender.
				AddHandler Me.OrderSort2.SelectedIndexChanged, AddressOf OrderSort2_SelectedIndexChanged

		End Sub

        '****************************************************************************************************
        '  DB Logic for the grid
        '****************************************************************************************************


        ' This is the main subroutine which takes care of loading records from the database to be displayed
        ' in the control.
        '
        ' Filtering: The WHERE clause is created based on the set of filters applied on the table
        '
        ' Ordering: The ORDER BY clause is created based on the current sort order of the table
        Public Overridable Sub LoadData()

            ' Any failure is rethrown as a new exception whose message also holds the inner
            ' exception's message, so the alert shown by Control_PreRender is more specific.
            Try
                
                ' Read data from database. Returns an array of records that can be assigned
                ' to the DataSource table control property.
                Dim join As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter() 
                ' CreateWhereClause sets RunQuery to False when the parent application is not yet
                ' saved, so there is no ApplicantID to filter on.
                Dim [where] As BaseClasses.Data.WhereClause = CreateWhereClause()
                ' Check if the "Run Query" property is enabled
                If [where] IsNot Nothing AndAlso Not [where].RunQuery Then
                    ' If the "Run Query" property is disabled then don't run the SQL query and set the Data Source 
                    ' of the table control to an empty array and avoid any further processing as the result of this
                    ' query is not supposed to be displayed.
                    Dim emptyList As New ArrayList(0)
                    ' A typed empty array stands in for the query result, so DataBind still runs
                    ' and the repeater renders with no rows.
                    Me.DataSource = CType(emptyList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
                    ' Blank rows from the Add button are still prepended, so history lines can be
                    ' entered before the parent record exists.
                    Me.AddNewRecords()
                    ' A zero total makes BindPaginationControls disable Next and Last without
                    ' running a count query.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                Dim currentOrderBy As OrderBy = CreateOrderBy()
                
                ' GetPageSize does not change PageSize; the page size comes from view state,
                ' session or the page-size button.
                Me.GetPageSize()

                ' If the DisplayLastPage property is set to true go to the last page.
                If Me.DisplayLastPage Then
                    ' A cached total is reused when set. Otherwise the count runs with fresh join
                    ' and where clauses. Example: 23 records at page size 10 gives ceiling(2.3) =
                    ' 3 pages, so PageIndex becomes 2.
                    Dim totalRecords As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter() , Me.CreateWhereClause()), Me._TotalRecords)

                    Dim pageCount As Integer = CInt(Math.Ceiling(CDbl(totalRecords) / CDbl(Me.PageSize)))
                    Me.PageIndex = pageCount - 1
                End If

				' With zero records pageCount is 0 and PageIndex becomes -1 above; this clamp
				' returns it to the first page.
				If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
				End If
                If Me.PageSize < 1 Then
					Me.PageSize = 1
				End If
				
                ' This check is needed to make sure that if a record was added
                ' then we need to re-query the database to ensure that the
                ' sort order is correct.
                If Me.AddNewRecord > 0 Then
                    ' Rows already on screen are rebuilt from the repeater rather than requeried,
                    ' so their unsaved edits stay and AddNewRecords can put the new blank row in
                    ' front.
                    Dim recList As ArrayList = New ArrayList

					
					Dim recCtl As EmploymentHistoryTableControlRow
					For Each recCtl In  Me.GetRecordControls() 
						If recCtl.IsNewRecord = False Then
						
								' Unsaved rows are skipped here because AddNewRecords collects
								' them separately and places them ahead of these records.
								recCtl.DataSource = recCtl.GetRecord()
								recCtl.GetUIData()
                                recList.Add(recCtl.DataSource)
                                ' UIData gets one entry per record, in the same order as recList,
                                ' because DataBind matches UIData and DataSource by index.
                                Me.UIData.Add(recCtl.PreservedUIData())
                        End If
						
					Next
					
					Me.DataSource = CType(recList.ToArray(GetType(EmploymentHistoryRecord)), EmploymentHistoryRecord())
				
				Else
                   
                       ' Get the records from the database
                      Me.DataSource = Me.GetRecords(join, [where], currentOrderBy, Me.PageIndex, Me.PageSize)
                   
                End If

                        ' An empty page (for example after the last rows on it were deleted, or
                        ' after Next was pressed on the final page) switches to the last page and
                        ' reloads once. DisplayLastPage is now true, so the recursion stops after
                        ' one more call.
                        If  BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage

                            ' No records matching query. Check if last page
                            Me.DisplayLastPage = true
                        
                            ' and re-bind the data incase this page has no records.
                            Me.LoadData()
                            ' The recursive call has already filled DataSource and added the new
                            ' rows, so continuing here would prepend them twice.
                            Return
                        End If

                        ' Insert the previously created records into DataSource.
                    AddNewRecords()

              
                
            Catch ex As Exception
                Dim msg As String = ex.Message

                If Not (ex.InnerException Is Nothing) Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If

                ' The new exception wraps ex.InnerException, not ex itself, and keeps the combined
                ' message text.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        ' Retrieves and returns an array of records from the database that matched the search 
        ' criteria specified by the join, where, orderBy and limit parameters.
        Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, _
            ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, _
            ByVal pageIndex As Integer, ByVal pageSize As Integer) As EmploymentHistoryRecord() 
            ' When selectList has no columns, the table's shared GetRecords runs with the default
            ' column set; otherwise the query is limited to the listed columns.
            Dim selectList As ColumnList = New ColumnList
            
            If selectList.Count = 0 Then
                ' This branch passes the control's own PageIndex and PageSize, not the pageIndex
                ' and pageSize parameters.
                Return Business.EmploymentHistoryTable.GetRecords(join, where, orderBy, Me.PageIndex, _
                    Me.PageSize) 
            End If
            
            Dim tbl As EmploymentHistoryTable = New EmploymentHistoryTable()
            tbl.SelectedColumns.Clear()
            tbl.SelectedColumns.AddRange(selectList)
            
            ' This changes the OrderBy object passed in, which CreateOrderBy returns as
            ' CurrentSortOrder itself, so the setting stays on the stored sort order.
            orderBy.ExpandForeignKeyColums = false

            Dim resultList As ArrayList = tbl.GetRecordList(join, _
                where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return  CType(resultList.ToArray(GetType(EmploymentHistoryRecord)),EmploymentHistoryRecord())
        End Function

        ' Retrieves and returns the count of the total records in the 
        ' database for the given search criteria.
        Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, _
            ByVal where As BaseClasses.Data.WhereClause) As Integer
            ' Same column-list rule as GetRecords: no columns means the shared count query is
            ' used.
            Dim selectList As ColumnList = New ColumnList
            
            If selectList.Count = 0 Then
                Return Business.EmploymentHistoryTable.GetRecordCount(join, where)
            End If
            Dim tbl As EmploymentHistoryTable = New EmploymentHistoryTable()
            tbl.SelectedColumns.Clear()
            
            tbl.SelectedColumns.AddRange(selectList)

            ' The count applies the join and the where clause's filter with no ordering.
            Return CInt(tbl.GetRecordListCount(join, _
                where.GetFilter(), Nothing, Nothing))
        End Function


        ''' <summary>
        ''' The base binding runs first. The table returns early when DataSource is Nothing or the
        ''' repeater cannot be found.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls with the values from 
            ' the database record for each row in the table. To do so, it calls the 
            ' DataBind method for each of the rows.
            MyBase.DataBind()

            ' The session copies written by SaveControlsToSession are removed once the table
            ' binds, so a later first visit starts from defaults unless they are saved again.
            Me.ClearControlsFromSession()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
            
            ' Setup the pagination controls.
            BindPaginationControls()

            ' The index ties each repeater item to the record and the preserved UI data at the
            ' same position, so DataSource, UIData and the repeater items must all share one
            ' order.
            Dim index As Integer = 0
            
            ' set the repeater's datasource
            Dim rep As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), Repeater)
			If rep Is Nothing Then Return
			
            rep.DataSource = Me.DataSource
            rep.DataBind()

            For Each repItem As RepeaterItem In rep.Items
				
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As EmploymentHistoryTableControlRow = CType(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
				recControl.DataSource = Me.DataSource(index)
                ' Only rows built by LoadData or AddNewRecords have preserved UI data; a freshly
                ' queried page has none and binds straight from its record.
                If Me.UIData.Count > index Then recControl.PreviousUIData = Me.UIData(index)
				recControl.DataBind()

                ' Rows marked for deferred deletion stay bound but hidden, so they can still be
                ' deleted in SaveData and do not reappear before the save.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next

            ' Call the Set methods for each controls on the panel
            Me.SetOrderSort2()

            Me.SetSortByLabel2()

            Me.SetAddButton1()

            Me.SetDeleteButton1()

            Me.SetActions2Button()

            Me.SetFilters2Button()

            Me.SetFormulaControls()

            ' SetFilters2Button runs a second time after SetFormulaControls, so the arrow image is
            ' set again after any formula work.
            Me.SetFilters2Button()
        End Sub


        Public Overridable Sub SetFormulaControls()

        End Sub

        Public Overridable Sub RegisterPostback()
    
        End Sub


        ''' <summary>
        ''' One evaluator can be reused between calls. Its variables are cleared first so values
        ''' from an earlier call do not carry over. The data source is attached only when includeDS
        ''' is true, and a Nothing result becomes an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
               ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
               ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator
            End If

            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each entry As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(entry.Key, entry.Value)
                Next
            End If

            If includeDS Then
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim o As Object = e.Evaluate(formula)

            If o Is Nothing Then Return ""

            ' The format is skipped when the formula already contains "Format(" so the value is
            ' not formatted twice. Example: formula "Format(x, ...)" with format "n2" returns the
            ' evaluator's own text unchanged.
            If String.IsNullOrEmpty(format) = False AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(o, format)
            End If

            Return o.ToString()
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                            ByVal format As String, _
                                            ByVal variables As IDictionary(Of String, Object), _
                                            ByVal includeDS As Boolean) As String
            ' Each shorter overload fills in defaults and calls the six-argument version: a new
            ' evaluator, no variables unless given, and includeDS True unless passed.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String, _
                                                    ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                   ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                   ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal variables As IDictionary(Of String, Object), _
                                                    ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                 ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                 ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

       

         
        Public Overridable Sub ResetControl()
            ' Clears the dropdown choice, then takes the sort order from session if one was
            ' stored, else a fresh default, and returns to the first page.
            Me.OrderSort2.ClearSelection()
                  
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
        
            Me.PageIndex = 0


        End Sub

       
        Public Overridable Sub ResetPageControl()
            ' Used when a filter or search change should restart paging without touching the sort
            ' order.
            Me.PageIndex = 0

        End Sub

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for Pagination1.

    
                If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
              ' The page number is shown 1-based, so PageIndex 0 reads "1"; an empty result shows
              ' "0".
              Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
                Else
					' No records - set to zero, so when converted to 1-based it reads "0"
					Me.Pagination1.CurrentPage.Text = "0"
				End If
              Me.Pagination1.PageSize.Text = Me.PageSize.ToString()

            ' FirstPage button...
            Me.Pagination1.FirstPage.Enabled = Not (Me.PageIndex = 0)
             
            ' LastPage button...
            If Me._TotalPages < 0 Then
                Me.Pagination1.LastPage.Enabled = True
            ElseIf Me._TotalPages = 0 Then
                Me.Pagination1.LastPage.Enabled = False
            Else
                ' With 3 total pages, PageIndex 2 is the last page, so Last is disabled there.
                Me.Pagination1.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
                              
            ' NextPage button...
            If Me._TotalPages < 0 Then
              Me.Pagination1.NextPage.Enabled = True
              ElseIf Me._TotalPages = 0 Then
                  Me.Pagination1.NextPage.Enabled = False
              Else
                  ' Same rule as the Last button: unknown totals leave Next enabled, and
                  ' LoadData's empty-page fallback covers a press past the end.
                  Me.Pagination1.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
              End If
                      
                  
            ' PrevPage button...
            Me.Pagination1.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            


        End Sub

        ''' <summary>
        ''' Rows marked in DeletedRecordIds are deleted and visible rows are saved. Hidden rows that
        ''' are not marked, such as new rows removed before saving, are neither saved nor deleted.
        ''' </summary>
        Public Overridable  Sub SaveData()

            Dim recCtl As EmploymentHistoryTableControlRow
			For Each recCtl In  Me.GetRecordControls()
			
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                    
                ElseIf recCtl.Visible Then
                    
                    recCtl.SaveData()
                    
                End If
			Next
			
			
            
            ' Setting the DataChanged to True results in the page being refreshed with
            ' the most recent data from the database. This happens in PreRender event
            ' based on the current sort, search and filter criteria.
            Me.DataChanged = True			
            ' ResetData makes AddNewRecords ignore repeater rows on the PreRender reload, so saved
            ' rows come back from the database and are not treated as new again.
            Me.ResetData = True
			
			For Each recCtl In  Me.GetRecordControls()
			
                ' After the save every row counts as existing, so SetFocusToAddedRow and
                ' AddNewRecords will not pick any of them up.
                recCtl.IsNewRecord = False
                
			Next
			
        
			' Cleared so the same records are not deleted again on the next save.
			Me.DeletedRecordIds = Nothing
        End Sub


        'Creates filter, sort and search clauses specific to this table and it's joined
        'tables if any
        Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter    
            ' No joined tables take part, so the join filter is always empty.
            Dim filter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
            Return filter
        End Function

        Public Overridable Function CreateOrderBy() As OrderBy
            ' Returns the stored OrderBy itself, not a copy; callers that change it change the
            ' table's sort order.
            Return Me.CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

            ' The shared table instance's inner filter is cleared so a filter left by another
            ' query does not combine with this one.
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            
            Dim parentControl As ApplicationsRecordControl
            
            
            
            
            Dim temp As BaseClasses.Data.KeyValue = New BaseClasses.Data.KeyValue
            
            
        
            ' The parent application control is found anywhere on the page by ID. Rows are limited
            ' to that application's ApplicantID only when its record exists, is created and has an
            ' ID0.
            parentControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "ApplicationsRecordControl"), ApplicationsRecordControl)
            If Not IsNothing(parentControl) AndAlso _
			Not IsNothing(parentControl.GetRecord()) AndAlso _
				parentControl.GetRecord().IsCreated AndAlso _
					Not IsNothing(parentControl.GetRecord().ID0) Then
        
            
				wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, parentControl.GetRecord().ID0.ToString())
				' The same key is also recorded as an XML key value, which the search overload of
				' CreateWhereClause reads back from session.
				temp.AddElement(EmploymentHistoryTable.ApplicantID.InternalName, parentControl.GetRecord().ID0.ToString())
            
            Else
                
                    ' No saved parent means no query: LoadData sees RunQuery False and shows an
                    ' empty table. The session key is not rewritten in this branch.
                    wc.RunQuery = False 
                    Return wc
                
            End If
            
            ' Session key "EmploymentHistoryTableControlWhereClause" carries the parent filter to
            ' the search and type-ahead overload below.
            System.Web.HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause") = temp.ToXmlString()
        
            Return wc
        End Function
        
        ''' <summary>
        ''' Restricts only by the ApplicantID saved in session by the other CreateWhereClause.
        ''' searchText and the type-ahead settings are not used. With no valid XML key in session,
        ''' the clause has no conditions.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String,        ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause

            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            ' Restrict to the parent record saved by the other CreateWhereClause.
            Dim selectedRecordKeyValue As String = DirectCast(System.Web.HttpContext.Current.Session("EmploymentHistoryTableControlWhereClause"), String)
            If selectedRecordKeyValue IsNot Nothing AndAlso KeyValue.IsXmlKey(selectedRecordKeyValue) Then
                Dim selectedRecordKey As KeyValue = KeyValue.XmlToKey(selectedRecordKeyValue)
                If Not IsNothing(selectedRecordKey) AndAlso selectedRecordKey.ContainsColumn(EmploymentHistoryTable.ApplicantID) Then
                    wc.iAND(EmploymentHistoryTable.ApplicantID, BaseFilter.ComparisonOperator.EqualsTo, selectedRecordKey.GetColumnValue(EmploymentHistoryTable.ApplicantID).ToString())
                End If
            End If
            
            Return wc
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _ 
            ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                        ByVal resultList As ArrayList) As Boolean            
            ' Same as the full overload with stripHTML False, so the text is matched as given.
            Return FormatSuggestions(prefixText, resultItem, _ 
                        columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, _ 
                         AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Builds one display snippet of resultItem around prefixText for a type-ahead list. It
        ''' adds the snippet to resultList and returns True only when the snippet is non-empty,
        ''' still contains the prefix and is not already listed. autoTypeAheadSearch sets where a
        ''' match may occur, and AutoTypeAheadDisplayFoundText sets how the snippet is cut.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _ 
            ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                        ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            ' convert any HTML to plain text
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Case-insensitive position under the current culture; -1 when the prefix does not
            ' occur, which later fails the start-of-string test.
            Dim startPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim substring As String = ""
            Dim found As Boolean = False
            'in basic and global search 'Words that start with search string'c works
            Dim wordsStartingWithSearchString As Boolean = False
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (startPosition = 0) Then
                ' The separators are used as a raw regex fragment while the prefix is escaped, so
                ' AutoTypeAheadWordSeparators must be valid regex. Example: separators "[ ,]" and
                ' prefix "smi" in "John Smith" match at index 4, the space.
                Dim rgxWordsSSW As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If rgxWordsSSW.IsMatch(resultItem) Then
                    startPosition = rgxWordsSSW.Match(resultItem).Index
                    wordsStartingWithSearchString = True
                End If
                'show full string along with search string incase search string is found in between of a word
                If startPosition >= 0 AndAlso Not resultItem(startPosition).ToString = " " Then
                    ' If the match does not begin on a space, \S* widens it back to the start of
                    ' the word run that precedes the separator, so the whole word is shown.
                    Dim rgxWhole As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If rgxWhole.IsMatch(resultItem) Then
                        startPosition = rgxWhole.Match(resultItem).Index
                        wordsStartingWithSearchString = True
                    End If
                End If
            End If
            ' A snippet is built when the prefix starts the string, starts a word in word mode, or
            ' appears anywhere in "anywhereinstring" mode; otherwise found stays False.
            If (startPosition = 0 Or wordsStartingWithSearchString) Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' In anywhere mode the start moves back to the beginning of the word holding
                    ' the match. Example: prefix "smith" in "Northsmith Ltd" gives startPosition
                    ' 0.
                    Dim rgxWhole As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso rgxWhole.IsMatch(resultItem) Then
                        startPosition = rgxWhole.Match(resultItem).Index
                        wordsStartingWithSearchString = True
                    End If

                    ' Example: a 30-character item matched at 5 with columnLength 40 leaves 25
                    ' characters, which fit, so Substring(5) is used without trimming.
                    If (Len(resultItem) - startPosition <= columnLength) Then
                        If startPosition = 0 Then
                            substring = resultItem ' If match is at the beginning of string and string length smaller than max allowed length
                        Else
                            substring = resultItem.Substring(startPosition)
                        End If
                    Else
                        ' If match is in the middle of the string and substring(match till end of string) length is greater than max allowed length 
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition, startPosition + columnLength, StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Half the allowed width is kept on each side of the match. VB's "/" yields a
                    ' Double, which is rounded to even on assignment, so 25 gives 12.
                    Dim partLengthAndSearch As Integer = columnLength / 2
                    If (Len(resultItem) <= columnLength) Then
                        substring = resultItem ' If resultItem length is smaller than max allowed length
                    ElseIf startPosition + Len(prefixText) >= Len(resultItem) - 1 _
                                OrElse Len(resultItem) - startPosition < partLengthAndSearch Then
                        ' if match is at the end of resultItem string or distance of the match from end of the resultItem is less than half the allowed size
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf startPosition <= partLengthAndSearch Then
                        ' if match is in the beginning or distance of the match from beginning of resultItem is less than half the allowed size
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        ' if match is in the middle of the resultItem string
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - partLengthAndSearch, startPosition - partLengthAndSearch + columnLength, StringUtils.Direction.Both)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim rgxWhole As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The end is moved to the first whitespace after the end of the match, so the
                    ' suggestion ends with the whole matched word.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startPosition, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' Math.Max keeps the search point past startPosition; when the prefix is not
                    ' found from there, the search starts one character after it.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startPosition + 1) Else endOfMatch = startPosition + 1
                    If rgxWhole.IsMatch(resultItem, endOfMatch) Then
                        startPosition = rgxWhole.Match(resultItem, endOfMatch).Index
                    Else
                        startPosition = resultItem.Length
                    End If
                    ' Keeps the end inside the string for the Substring and window calls below.
                    If startPosition > Len(resultItem) Then
                        startPosition = Len(resultItem)
                    End If
                    If startPosition <= columnLength Then
                        substring = resultItem.Substring(0, startPosition)
                    Else
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - columnLength, startPosition, StringUtils.Direction.Backward)
                    End If

                End If
                ' Trimming to whole words may cut the match out of the window; such a snippet is
                ' dropped and False is returned.
                Dim endStartPosition As Integer = substring.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If endStartPosition < 0 Then
                    Return found
                End If

                ' remove any carriage return or newline characters and everything thereafter
                Dim forwardNewline As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
                Dim eolIndex As Integer = -1 ' end of line index
                ' Everything from the first line break at or after the match is removed, so the
                ' suggestion stays on one line.
                If forwardNewline.IsMatch(substring, endStartPosition) Then
                    eolIndex = forwardNewline.Match(substring, endStartPosition).Index
                End If
                If eolIndex > -1 Then
                    substring = substring.Substring(0, eolIndex)
                End If

                ' remove any carriage return or newline characters and everything before those characters
                Dim backwardNewline As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim bolIndex As Integer = -1 ' beginning of line index
                ' RightToLeft searches backward from the match for the closest preceding line
                ' break. Example: "Acme\r\nSoftware Ltd" with prefix "soft" finds "\r\n" at 4 with
                ' length 2 and keeps "Software Ltd".
                If backwardNewline.IsMatch(substring, endStartPosition) Then
                    bolIndex = backwardNewline.Match(substring, endStartPosition).Index
                End If
                If bolIndex > -1 Then
                    substring = substring.Substring(bolIndex + backwardNewline.Match(substring, endStartPosition).Length)
                End If

                ' Duplicate snippets from different records are listed once.
                If Not String.IsNullOrEmpty(substring) AndAlso Not resultList.Contains(substring) Then
                    resultList.Add(substring)
                    found = True
                End If
            End If
            Return found
        End Function

        Protected Overridable Sub GetPageSize()
            If Not (Me.Pagination1.PageSize.Text.Trim() = "") Then
                Try    
                
                Catch   
                  
                End Try
            End If
         
        End Sub

		Protected Overridable Sub AddNewRecords()
		
 			
            ' New rows are rebuilt from their text boxes because they have no database record;
            ' their preserved UI data is collected in the same order.
            Dim newRecordList As ArrayList = New ArrayList
            Dim preservedUIData As New List(Of Hashtable)
        
			' Loop though all the record controls and if the record control
			' does not have a unique record id set, then create a record
			' and add to the list.
			If Not Me.ResetData Then


                Dim rep As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControlRepeater"), Repeater)
                If rep Is Nothing Then Return


                For Each repItem As RepeaterItem In rep.Items
                

                    ' Loop through all rows in the table, set its DataSource and call DataBind().
                    Dim recControl As EmploymentHistoryTableControlRow = CType(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)

                    ' Rows hidden by a deferred delete are dropped here, so removing an unsaved
                    ' row makes it disappear on the next reload.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                          Dim rec As EmploymentHistoryRecord = New EmploymentHistoryRecord()

                        ' Empty boxes are skipped so the field keeps its default instead of being
                        ' parsed from an empty string.
                        If recControl.DateLeft.Text <> "" Then
                            rec.Parse(recControl.DateLeft.Text, EmploymentHistoryTable.DateLeft)
                        End If
                        If recControl.DateStarted.Text <> "" Then
                            rec.Parse(recControl.DateStarted.Text, EmploymentHistoryTable.DateStarted)
                        End If
                        If recControl.EmployerLocation.Text <> "" Then
                            rec.Parse(recControl.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
                        End If
                        If recControl.EmployerName.Text <> "" Then
                            rec.Parse(recControl.EmployerName.Text, EmploymentHistoryTable.EmployerName)
                        End If
                        If recControl.JobTitle.Text <> "" Then
                            rec.Parse(recControl.JobTitle.Text, EmploymentHistoryTable.JobTitle)
                        End If
                        preservedUIData.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)

                    End If

                Next
            End If

			' Add any new record to the list.
            For index As Integer = 1 To Me.AddNewRecord

                ' Each blank record is inserted at the front, so newly added rows appear above
                ' unsaved rows carried over from the last request.
                newRecordList.Insert(0, New EmploymentHistoryRecord())
                preservedUIData.Insert(0, New Hashtable)
            Next
            ' Reset so the next reload does not add another blank row; Control_PreRender reads the
            ' flag before LoadData for this reason.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
          ' DataSource must already be set by LoadData. Example: 5 queried records, 2 unsaved rows
          ' and one Add press give 8 rows: blank, the 2 unsaved rows, then the 5 records.
          Dim finalList As ArrayList = new ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(EmploymentHistoryRecord)),  EmploymentHistoryRecord())
            End If


            If preservedUIData.Count > 0 Then
                ' UI data goes to the front in the same order as the records, keeping DataBind's
                ' index pairing aligned.
                Me.UIData.InsertRange(0, preservedUIData)
            End If
			
		End Sub
		
        Public Sub AddToDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow)
            ' Unsaved rows have no database record to delete; the caller only hides them.
            If rec.IsNewRecord() Then

                Return
            End If

            If Not (Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "") Then

                Me.DeletedRecordIds &= ","
            End If

            ' Ids are wrapped in brackets and joined by commas, e.g. "[1],[12]", so the lookup for
            ' id 2 searches "[2]" and does not match inside "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub


        Protected Overridable Function InDeletedRecordIds(ByVal rec As EmploymentHistoryTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If


            ' A plain substring test on the bracketed id; a null or blank list means no row is
            ' marked.
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' <summary>
        ''' Pending deletes persist across postbacks through view state (SaveViewState and
        ''' LoadViewState) and the session copy.
        ''' </summary>
        Private _DeletedRecordIds As String  
        Public Property [DeletedRecordIds]() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        
        Public Overridable Sub SetSortByLabel2()
       
            
        End Sub

        Public Overridable Sub SetOrderSort2()

              ' The dropdown's current selection wins over the session copy when it has one, and
              ' the list is rebuilt with that value selected.
              Me.PopulateOrderSort2(MiscUtils.GetSelectedValue(Me.OrderSort2, Me.GetFromSession(Me.OrderSort2)), 500)
            
        End Sub

        Protected Overridable Sub PopulateOrderSort2(ByVal selectedValue As String, ByVal maxItems As Integer)

            ' Each item value is "<column> Asc|Desc", which OrderSort2_SelectedIndexChanged splits
            ' into column name and direction; "--PLEASE_SELECT--" stands for no chosen sort.
            Me.OrderSort2.Items.Clear()

                
                ' ExpandResourceValue replaces the {Txt:...} tokens with localized text, so only
                ' the visible labels vary by language.
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Left {Txt:Ascending}"), "DateLeft Asc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Left {Txt:Descending}"), "DateLeft Desc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Started {Txt:Ascending}"), "DateStarted Asc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Date Started {Txt:Descending}"), "DateStarted Desc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Location {Txt:Ascending}"), "EmployerLocation Asc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Location {Txt:Descending}"), "EmployerLocation Desc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Name {Txt:Ascending}"), "EmployerName Asc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Employer Name {Txt:Descending}"), "EmployerName Desc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Title {Txt:Ascending}"), "JobTitle Asc"))
            
                
                Me.OrderSort2.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Job Title {Txt:Descending}"), "JobTitle Desc"))
            
            ' A value that cannot be selected is ignored here. The next check clears any selection
            ' whose value is not in the rebuilt list.
            Try
                MiscUtils.SetSelectedValue(Me.OrderSort2, selectedValue)
              Catch   
                
            End Try
            If Me.OrderSort2.SelectedValue IsNot Nothing AndAlso Me.OrderSort2.Items.FindByValue(Me.OrderSort2.SelectedValue) Is Nothing Then
                Me.OrderSort2.SelectedValue = Nothing
            End If

        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender
                     
            ' Reloading and rebinding run in one transaction that is always ended in Finally.
            ' Errors become a browser alert instead of an unhandled exception.
            Try
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' No reload after a handler set ErrorOnPage, so the user's input stays on screen
                ' with the error.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data in the table if something changed. This is typically 
                    ' done during postback handling. E.g. sort, filter or new page is accessed
                    '
                    ' this can change the DataSource for this table control if for example if the sort order changed or a 
                    ' filter was applied.
                    Dim added As Boolean = (Me.AddNewRecord > 0)
                    Me.LoadData()

                    ' Databind again to refresh the controls with the new data.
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

    
        ''' <summary>
        ''' Focuses the first visible, editable control among the direct child controls of the first
        ''' unsaved row. It then updates UpdatePanel1 so the focus also applies on a partial
        ''' postback.
        ''' </summary>
        Protected Overridable Sub SetFocusToAddedRow()

            ' Ensure a repeater exists before trying to add...
            Dim rep As Repeater = CType(Me.FindControl("EmploymentHistoryTableControlRepeater"), Repeater)
            If rep IsNot Nothing Then
                ' Get focus on last row added of the Repeater for Add
                If rep.Items.Count = 0 Then
                    Return
                End If

                For Each repItem As RepeaterItem In rep.Items
                    ' Loop through all rows in the table until the first new row is found.
                    Dim recControl As EmploymentHistoryTableControlRow = CType(repItem.FindControl("EmploymentHistoryTableControlRow"), EmploymentHistoryTableControlRow)
                    ' Only the first new row is considered; the method returns after it even when
                    ' no control in it can take focus.
                    If recControl.IsNewRecord = True Then
                         ' Loop through all the controls in the first new row
                         Dim ctl As Control
                         For Each ctl In recControl.Controls
                                 ' Find first visible and editable input control in the row
                                 If ctl.Visible AndAlso Page.IsControlEditable(ctl, False) Then
                                 ' If found, set focus to the control
                                 ctl.Focus()
                                 ' Set focus to first editable field in Master Page
                                 Dim updatePanelCtl As UpdatePanel = CType(Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                                  If updatePanelCtl IsNot Nothing Then
                                      updatePanelCtl.Update()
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
        ''' Stores the same keys that Control_Init reads back on the next first request, and that
        ''' ClearControlsFromSession removes after binding.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            
            ' Save filter controls to values to session.
                  
            Me.SaveToSession(Me.OrderSort2, Me.OrderSort2.SelectedValue)

            ' The sort order is saved as XML and read back with OrderBy.FromXmlString.
            If Not (Me.CurrentSortOrder Is Nothing) Then
				Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
			End If
            
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        End Sub
        
        ''' <summary>
        ''' A lighter save run on every Load: only the dropdown value and the page's virtual path.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
         
            
            ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort2, Me.OrderSort2.SelectedValue)

          System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub

        ''' <summary>
        ''' Removes exactly the keys written by SaveControlsToSession.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

              
            Me.RemoveFromSession(Me.OrderSort2)
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
        
        
            Me.RemoveFromSession(Me, "DeletedRecordIds")     
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' The sort order saved by SaveViewState is restored, or the default order is used when
            ' none was saved.
            Dim orderByStr As String = CType(ViewState("EmploymentHistoryTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
              

            Dim pageIndexText As String

            ' The pager's hidden "_Summary" text box tells the pagination mode. In "Infinite
            ' Pagination" the saved page index is not restored.
            Dim Pagination1 As Control = Me.FindControl("Pagination1") 
            Dim paginationmode As String = ""
            If Not Pagination1 Is Nothing Then
                Dim _summary As Control = Pagination1.FindControl("_Summary")
                If Not _summary Is Nothing Then
                    If CType(_summary, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationmode = "Infinite Pagination"
                    End If
                    If CType(_summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationmode = "Infinite Pagination Mobile"
                    End If
                End If
            End If

            If Not paginationmode.Equals("Infinite Pagination") Then

                ' In the mobile infinite mode the page index restarts at 0 unless the request's
                ' query string contains "InfiIframe".
                If Not ((Me.Page).ClientQueryString.Contains("InfiIframe")) AndAlso paginationmode.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                pageIndexText = CType(ViewState("Page_Index"), String)
                If pageIndexText IsNot Nothing Then
                    ' SaveViewState stores the index as an Integer; it is read back as a string
                    ' and converted again.
                    Me.PageIndex = CType(pageIndexText, Integer)
                End If

            End If


            Dim pageSizeText As String = CType(ViewState("Page_Size"), String)
            If pageSizeText IsNot Nothing Then
                Me.PageSize = CType(pageSizeText, Integer)
            End If

        
            ' Restores pending deletes, so rows hidden on an earlier postback stay hidden and are
            ' deleted at the next SaveData.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)       
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Each key here matches the one LoadViewState reads back; the base state is saved
            ' last, after these entries are set.
            If Not (Me.CurrentSortOrder Is Nothing)
               ViewState("EmploymentHistoryTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
              
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
        
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetAddButton1()

        End Sub
        
        Public Overridable Sub SetDeleteButton1()

        End Sub

        Public Overridable Sub SetActions2Button()

        End Sub
        
        Public Overridable Sub SetFilters2Button()

            Dim Filters2Button As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters2Button"), IThemeButtonWithArrow)
            ' The image path is relative to the page, one folder below the site root.
            Filters2Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        End Sub

        ' Generate the event handling functions for pagination events.
                          
        Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Only state changes here; Control_PreRender reloads the table because DataChanged is
            ' set.
            Try
                
                Me.PageIndex = 0
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
          End Sub

          Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
                ' LoadData turns this flag into the last page index using the record count.
                Me.DisplayLastPage = True
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
          End Sub

          Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
                ' No upper bound is checked: a page past the end comes back empty, and LoadData
                ' then moves to the last page. Example: on page index 2 of 3, Next gives index 3,
                ' which is empty, so index 2 is shown again.
                Me.PageIndex += 1
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
          End Sub

          Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
              
            Me.DataChanged = True
				' The typed page number is 1-based, so "3" becomes index 2. Text that is not a
				' number makes Integer.Parse throw, which leads to the alert below.
				Me.PageSize = Pagination1.GetCurrentPageSize()
				Me.PageIndex = Integer.Parse(Pagination1.CurrentPage.Text) - 1
          
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
          End Sub

          Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
                ' Nothing happens on the first page, and DataChanged stays unset, so no reload is
                ' triggered.
                If Me.PageIndex > 0 Then
                
                Me.PageIndex -= 1
                   
                    Me.DataChanged = True
                    
                    
                End If
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
          End Sub

        ' event handler for ImageButton
        Public Overridable Sub AddButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
              
            Try
                DbUtils.StartTransaction
                ' One blank row is requested; LoadData keeps the current rows, AddNewRecords puts
                ' the blank row first, and Control_PreRender focuses it.
                Me.AddNewRecord = 1            
                                  
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' event handler for ImageButton
        Public Overridable Sub DeleteButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
              
            Try
                DbUtils.StartTransaction
                

                ' A browser refresh repeats the postback, so the delete runs only when
                ' IsPageRefresh is false.
                If Not Me.Page.IsPageRefresh Then

                    ' Deferred deletion hides the selected rows and records their ids; the
                    ' database delete waits for SaveData.
                    Me.DeleteSelectedRecords(true)
                    Me.SetFormulaControls()

            End If
                
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ' event handler for ButtonWithArrow
        Public Overridable Sub Actions2Button_Click(ByVal sender As Object, ByVal args As EventArgs)
              
            Try
                

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
        End Sub
        
        ' event handler for ButtonWithArrow
        Public Overridable Sub Filters2Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                

            Catch ex As Exception
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
        End Sub


        
        Protected Overridable Sub OrderSort2_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) 
            Dim sortItem As OrderByItem
            ' Example: "DateLeft Desc" becomes "DATELEFT DESC". The last word "DESC" is the
            ' direction, and removing it leaves "DATELEFT", which is matched against upper-cased
            ' column names and replaced by that column's InternalName.
            Dim selectedItem As String = Me.OrderSort2.SelectedValue.ToUpper
            Dim catArr As String() = Split(selectedItem)
           
            If selectedItem<>"" Then
                selectedItem =  selectedItem.Replace(catArr(catArr.Length-1), "").TrimEnd
                Dim c As BaseClasses.Data.BaseColumn
                For Each c In Business.EmploymentHistoryTable.GetColumns
                    If c.Name.ToUpper=selectedItem Then
                          selectedItem = c.InternalName.ToString
                    End If
                Next
            End If
            ' Find looks for the chosen column in the current sort order; the result decides
            ' whether the order is rebuilt below.
            sortItem = Me.CurrentSortOrder.Find(EmploymentHistoryTable.GetColumnByName(selectedItem))
            
            If sortItem Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
                ' The old order is reset only when the name resolves to a column, and the new item
                ' is added under the same condition, so a name that does not resolve does not
                ' reset the sort order.
                If Not (EmploymentHistoryTable.GetColumnByName(selectedItem) Is Nothing) Then
                    Me.CurrentSortOrder.Reset()
                End If
                
                ' A geographic sort order is swapped for a plain default OrderBy before the column
                ' is added.
                If TypeOf Me.CurrentSortOrder is BaseClasses.Data.GeoOrderBy
                
                Me.CurrentSortOrder = New OrderBy(True, False)
                
                End If
                if selectedItem<>"--PLEASE_SELECT--" AndAlso Not (EmploymentHistoryTable.GetColumnByName(selectedItem) Is Nothing)
                ' The direction token decides Asc or Desc; a token with neither adds no sort item.
                If catArr(catArr.Length-1).Contains("ASC")
                        Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(selectedItem), OrderByItem.OrderDir.Asc)
                elseIf catArr(catArr.Length-1).Contains("DESC")
                        Me.CurrentSortOrder.Add(EmploymentHistoryTable.GetColumnByName(selectedItem), OrderByItem.OrderDir.Desc) 
                End If
                End If
             End If
            ' A reload runs in Control_PreRender with the new order even when the sort order
            ' itself did not change.
            Me.DataChanged = True
             
        End Sub

        ''' <summary>
        ''' Set by the Last button and by LoadData's empty-page fallback; while true, each LoadData
        ''' computes the last page index.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage

            End Get
            Set (ByVal value As Boolean)
                Me._DisplayLastPage = value 
            End Set
        End Property

        Protected _DisplayLastPage As Boolean  

    ' Returns the total number of records.
          ' This is needed by the Pagination control.    
            Public Property TotalRecords() As Integer  
            Get
            ' -1 means not counted yet; the count runs once and is cached with the current join
            ' and where clauses.
            If Me._TotalRecords < 0 Then
                ' If the total number of records is not yet set then
                ' run a SQL query that just returns the number of records
                ' that match the search/filter criteria.
                Me._TotalRecords = Business.EmploymentHistoryTable.GetRecordCount(Me.CreateCompoundJoinFilter() , Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
          End Get
          Set (ByVal value As Integer) 
            ' Calculate the total pages based on the pageSize and total number of records in the DataSource.
            If Me.PageSize > 0
            ' Setting the total also sets TotalPages. Example: 23 records at page size 10 gives 3
            ' pages; with PageSize 0 the pages are left unchanged.
            Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
            End If
            Me._TotalRecords = value 
          End Set
          End Property
          ''' <summary>
          ''' -1 is the "not yet counted" marker read by the TotalRecords getter and LoadData.
          ''' </summary>
          Protected _TotalRecords As Integer = -1


    
    ' Returns the total number of pages.

          Public Property TotalPages() As Integer  
            Get
            ' Computed lazily from TotalRecords, which may run the count query.
            If Me._TotalPages < 0 Then
                ' If the total number of pages is not yet set then
                ' get the value by dividing the total number of records with
                ' the page size.
                Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
            End If
            Return Me._TotalPages
          End Get
          Set (ByVal value As Integer) 
            Me._TotalPages = value 
          End Set
        End Property
        ''' <summary>
        ''' -1 marks an unknown page count; BindPaginationControls then leaves Next and Last
        ''' enabled.
        ''' </summary>
        Protected _TotalPages As Integer = -1

        ' Return the current sort order (list of columns and the order Asc/Desc)
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing until Control_Init or LoadViewState assigns it; SaveControlsToSession and
        ''' SaveViewState skip it while it is Nothing.
        ''' </summary>
        Private _CurrentSortOrder As OrderBy = Nothing
        
#End Region

#Region "Data Properties"

        ''' <summary>
        ''' Shadows the base DataSource with a typed array over the same _DataSource field, so
        ''' indexing in DataBind yields EmploymentHistoryRecord values.
        ''' </summary>
        Public Shadows Property DataSource() As EmploymentHistoryRecord()
            Get
                Return CType(Me._DataSource, EmploymentHistoryRecord())
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property

#End Region
  
#Region "Helper Properties"
        
        ''' <summary>
        ''' Each of these lookups searches the control tree again on every access and yields Nothing
        ''' when no control has the ID.
        ''' </summary>
        Public ReadOnly Property [Actions2Button]() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions2Button"), IThemeButtonWithArrow)
            End Get
        End Property

        Public ReadOnly Property [AddButton1]() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton1"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property [DeleteButton1]() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton1"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property [Filters2Button]() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters2Button"), IThemeButtonWithArrow)
            End Get
        End Property

    
        Public ReadOnly Property [OrderSort2]() As DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort2"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property [Pagination1]() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
            End Get
        End Property

              
        Public ReadOnly Property [SortByLabel2]() As Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel2"), Label)
            End Get
        End Property
        
        Public ReadOnly Property ToggleAll2() As CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll2"), CheckBox)
            End Get
        End Property
 
#End Region

#Region "Helper Functions"

        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            ' URL expressions are resolved by the page with this control passed as the source of
            ' record values.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean ) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            
            ' check if this control even participates in provided expressions - if not don't do any further processing
            Dim bNeedToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            ' AreAnyUrlParametersForMe decides whether the URL refers to this table; if not, the
            ' URL is returned unchanged.
            If (bNeedToProcess) Then
                Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with "{" placeholders needs a selected row to supply values; without one,
                ' a localized "no record selected" error is thrown.
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As EmploymentHistoryRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' The first checked row's record supplies the values, even when several rows are
                ' checked.
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url

        End Function
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            
            ' check if this control even participates in provided expressions - if not don't do any further processing
            Dim bNeedToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (bNeedToProcess) Then
                Dim recCtl As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As EmploymentHistoryRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' includeSession False selects the five-argument EvaluateExpressions overload with
                ' False as its last argument.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If
            Return url

        End Function

            Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
			Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In  Me.GetRecordControls() 
                ' The position counts every row control, including hidden ones, starting at 0; -1
                ' means no row is checked.
                If recControl.SelectRow2.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            Return -1

        End Function

        Public Overridable Function GetSelectedRecordControl() As EmploymentHistoryTableControlRow
        
            Dim selectedList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            ' Returns Nothing when no row is checked, so callers must test for Nothing.
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            
            Return selectedList(0)
          
        End Function

        Public Overridable Function GetSelectedRecordControls() As EmploymentHistoryTableControlRow()
        
            Dim selectedList As ArrayList =  New ArrayList(25)
            Dim recControl As EmploymentHistoryTableControlRow
            For Each recControl In  Me.GetRecordControls() 
                ' Rows without a SelectRow2 checkbox are skipped, and the order follows
                ' GetRecordControls.
                If recControl.SelectRow2 IsNot Nothing AndAlso recControl.SelectRow2.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return CType(selectedList.ToArray(GetType(EmploymentHistoryTableControlRow)), EmploymentHistoryTableControlRow())
          
        End Function

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        
            Dim recList() As EmploymentHistoryTableControlRow = Me.GetSelectedRecordControls()
            ' Runs before any row changes, so an empty selection throws a localized error and
            ' nothing is hidden or deleted.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In  recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                        
                        Me.AddToDeletedRecordIds(recCtl)
                        
                    End If
                    ' Hiding the row keeps it out of SaveData's save step. Clearing the checkbox
                    ' keeps the row from being picked up by a later selection.
                    recCtl.Visible = false
                    
                    recCtl.SelectRow2.Checked = False
                    
                Else
                
                    ' The immediate path deletes each selected row and sets DataChanged and
                    ' ResetData so the PreRender reload starts from the database.
                    recCtl.Delete()
                    
                    ' Setting the DataChanged to True results in the page being refreshed with
                    ' the most recent data from the database. This happens in PreRender event
                    ' based on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
                
                
            Next
            
          
        End Sub
        
        
        Public Overridable Function GetRecordControls() As EmploymentHistoryTableControlRow()
            Dim recList As New Generic.List(Of EmploymentHistoryTableControlRow)()
            ' Every control with the row ID anywhere under this table is collected in the order
            ' found; each one must be an EmploymentHistoryTableControlRow, or the cast in the loop
            ' throws.
            Dim recControls() As Control = MiscUtils.FindControlsRecursively(Me, "EmploymentHistoryTableControlRow")
            Dim recCtl As EmploymentHistoryTableControlRow
            For Each recCtl In  recControls
                recList.Add(recCtl)
            Next
            Return recList.ToArray()
        End Function

#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Shadows Page to give typed access to BaseApplicationPage members such as ErrorOnPage,
        ''' IsPageRefresh and the resource lookups used throughout.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region

    End Class

#End Region

  
End Namespace
