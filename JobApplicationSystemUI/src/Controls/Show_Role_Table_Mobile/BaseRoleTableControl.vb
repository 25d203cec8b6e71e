#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System.Web.Services
Imports AjaxControlToolkit

#End Region

  
Namespace Controls.Show_Role_Table_Mobile

' To customize, override this TableControl in RoleTableControl.vb
' To hide this table and create a new table, reference this control from the ascx file.
Public Class BaseRoleTableControl
        Inherits BaseApplicationTableControl
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
              
#Region "The Page object to which this control is added."
    
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region
   
#Region "Helper Properties"

   Private _DeletedRecordIds As String
   Public Property DeletedRecordIds() As String
     Get
       Return _DeletedRecordIds
     End Get
     Set (ByVal value As String)
       _DeletedRecordIds = value
     End Set
    End Property


    ''' <summary>
    ''' A value of -1 means not yet computed. The getters query or compute lazily on first use.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1
    Protected _DisplayLastPage As Boolean 
    Private _CurrentSortOrder As OrderBy = Nothing

    Public Property TotalRecords() As Integer
      Get
          If (Me._TotalRecords) < 0 Then
			  Me._TotalRecords = RoleTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
          End If
          Return Me._TotalRecords
      End Get
      Set (ByVal value As Integer)
          ' Setting the record count also recomputes the page count when PageSize is positive.
          ' Example: 45 records at 20 per page gives 3 pages.
          If Me.PageSize > 0 Then
              Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
          End If
          Me._TotalRecords = value
      End Set
    End Property

    Public Property TotalPages() As Integer 
      Get
          If (Me._TotalPages < 0) Then
              ' This can trigger the record-count query through TotalRecords.
              TotalPages = CInt(Math.Ceiling(TotalRecords / PageSize))
          End If
          Return Me._TotalPages
      End Get
      Set (ByVal value As Integer)
          Me._TotalPages = value
      End Set
    End Property

    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
            Set (ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property

    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
            Set (ByVal value As OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property

   Public Shadows Property DataSource() As RoleRecord()
      Get
        Return CType(Me._DataSource,RoleRecord())
      End Get
      Set(ByVal value() As RoleRecord)
        Me._DataSource = value
      End Set
    End Property

#End Region
  
#Region "Accessors for Child Controls."

    Public ReadOnly Property FilterButton() As IThemeButtonMobile
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButtonMobile)
      End Get
    End Property

    Public ReadOnly Property MenuButton() As IThemeButtonMobile
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MenuButton"), IThemeButtonMobile)
      End Get
    End Property

    Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property

    Public ReadOnly Property OrderSort() As DropDownList
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort"), DropDownList)
      End Get
    End Property

    Public ReadOnly Property Pagination() As IInfinitePaginationMobile
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IInfinitePaginationMobile)
      End Get
    End Property

    Public ReadOnly Property RoleNameFilter() As DropDownList
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleNameFilter"), DropDownList)
      End Get
    End Property

    Public ReadOnly Property RoleNameLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    Public ReadOnly Property SearchButton() As IThemeButtonMobile
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), IThemeButtonMobile)
      End Get
    End Property

    Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
      End Get
    End Property

    Public ReadOnly Property SortByLabel() As Label
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel"), Label)
      End Get
    End Property

    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

#End Region

#Region "Control Initialization."
    '*** 
    '*** Control Initialization.
    '*** Perform actions that need to happen early in the page lifecycle, such as restoring the previously
    '*** selected filter, search and sort values from Session.
    '*** Best Practice: Keep the code as simple as possible (do not call your business logic here) to protect your page from error conditions. 
    '***                Only do real work when the user requests you do so (via an event).
    '***
    ' GetFromSession and SaveToSession methods enable the type-safe retrieval and saving of objects into Session.


    ' To customize, override this method in RoleTableControl.vb
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
                  ' Setup the filter and search events.
          
		If Not Me.Page.IsPostBack Then
				  
    		Dim OrderSortPreviousValue As String = ""
    		' On first load the saved value is added as an item so that SelectedValue can be set
    		' before the list is populated. PopulateOrderSort rebuilds the list later.
    		If Me.InSession(Me.OrderSort) Then
    			OrderSortPreviousValue = Me.GetFromSession(Me.OrderSort)
    		End If
    
    		If OrderSortPreviousValue <> "" Then
    			Me.OrderSort.Items.Add(New ListItem(OrderSortPreviousValue, OrderSortPreviousValue))
    			Me.OrderSort.SelectedValue = OrderSortPreviousValue
    		End If
	
		End If
		If Not Me.Page.IsPostBack Then
				  
    		Dim RoleNameFilterPreviousValue As String = ""
    		If Me.InSession(Me.RoleNameFilter) Then
    			RoleNameFilterPreviousValue = Me.GetFromSession(Me.RoleNameFilter)
    		Else
    			' With nothing in session, the filter starts from the URL parameter RoleName.
    			RoleNameFilterPreviousValue = Me.EvaluateFormula("URL(""RoleName"")")
    		End If
    
    		If RoleNameFilterPreviousValue <> "" Then
    			Me.RoleNameFilter.Items.Add(New ListItem(RoleNameFilterPreviousValue, RoleNameFilterPreviousValue))
    			Me.RoleNameFilter.SelectedValue = RoleNameFilterPreviousValue
    		End If
	
		End If
		If Not Me.Page.IsPostBack Then
				  
    		Dim SearchTextPreviousValue As String = ""
    		If Me.InSession(Me.SearchText) Then
    			SearchTextPreviousValue = Me.GetFromSession(Me.SearchText)
    		End If
    
    		If SearchTextPreviousValue <> "" Then
    			Me.SearchText.Text = SearchTextPreviousValue
    		End If
	
		End If
   
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                ' Initialize the sort order that will occur if the user has not yet clicked on the sort toggle buttons.
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If
            ' Page size falls back to 20 when none is saved.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
      
   End Sub
   
    ' To customize, override this method in RoleTableControl.vb
  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
  
    ' This runs on every Load so that the type-ahead web request can read the latest filter and
    ' search values.
    SaveControlsToSession_Ajax() 
    
         ' Setup the event handlers.
      Dim EventArg As String = "" 
      ' Handlers added in code are not kept between requests, so they are attached again on each
      ' Load.
      AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
      AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
      AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
      AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
      AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
      EventArg = ""  
      AddHandler Me.NewButton.Click, AddressOf NewButton_Click
      AddHandler Me.FilterButton.Button.Click , AddressOf FilterButton_Click
      AddHandler Me.MenuButton.Button.Click , AddressOf MenuButton_Click
      AddHandler Me.SearchButton.Button.Click , AddressOf SearchButton_Click
      AddHandler Me.OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
      AddHandler Me.RoleNameFilter.SelectedIndexChanged, AddressOf RoleNameFilter_SelectedIndexChanged

  End Sub
  
#End Region

  
#Region "Control Methods."
    
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try      
            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
              
            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            
            ' When the clause says not to query, the table shows only added blank rows, with zero
            ' records and zero pages.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(RoleRecord)), RoleRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()    

                ' Finally, Initialize the table display limit.
                Me._TotalRecords = 0
                Me._TotalPages = 0
                Return
            End If

            ' Call OrderBy to determine the order that the records are returned, and set the column sort direction.
            Dim sortOrder As OrderBy = CreateOrderBy()
            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()
            
            If Me.DisplayLastPage Then
                ' Set the PageIndex to the end.
                Dim totalRecs As Integer = Me._TotalRecords
                ' A negative value means the count was never computed, so the database is queried
                ' for it here.
                If totalRecs < 0 Then
                    ' User has not yet navigated to the last page.
                    totalRecs = Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                ' VB's / operator divides as Double, so Ceiling rounds a partial page up. Example:
                ' 45 / 20 = 2.25, which gives 3 pages and PageIndex 2. With 0 records this gives
                ' PageIndex -1, which the clamp below raises to 0.
                Dim val As Integer = CInt(Math.Ceiling(totalRecs / Me.PageSize))
                Me.PageIndex = val - 1                
            End If
            
            ' This is where the data is actually read from the database. One can still
            ' customize the return data by adding or modifying the returned array.
            If Me.PageIndex < 0 Then Me.PageIndex = 0
            ' PageIndex must be at least 0 and PageSize at least 1 before the query.
            If Me.PageSize < 1 Then Me.PageSize = 1
            ' While blank rows are being added, the existing rows are rebuilt from their controls
            ' instead of being re-queried. Their unsaved edits survive in UIData, kept at the same
            ' index as the record. New rows are skipped here because AddNewRecords puts them back.
            If Me.AddNewRecord > 0 Then
                ' Don't do a join, since we will be adding records in the grid that have the 
                ' same information as in the joined table which would appear to duplicate rows.
                Dim recs As ArrayList = New ArrayList() 
                For Each recCtl As RoleTableControlRow In GetRecordControls() 
                  If Not recCtl.IsNewRecord Then
                    recCtl.DataSource = recCtl.GetRecord()
                    recCtl.GetUIData()
                    recs.Add(recCtl.DataSource) 
                    Me.UIData.Add(recCtl.PreservedUIData())
                  End If
                Next
                Me.DataSource = DirectCast(recs.ToArray(GetType(RoleRecord)), RoleRecord())
            Else
                Me.DataSource = Me.GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
            End If

            ' An empty page while not already showing the last page means PageIndex has run past
            ' the data, for instance after NextPage or after deletes. The method then re-runs once
            ' with DisplayLastPage set. The recursion ends because this condition is false on the
            ' second pass. Example: 45 records, page size 20, PageIndex 5 falls back to PageIndex
            ' 2.
            If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If

            Me.AddNewRecords()
        Catch ex As Exception
            Dim msg As String = ex.Message

            If Not ex.InnerException Is Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
            Throw New Exception(msg, ex.InnerException)
        End Try      
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As RoleRecord()
        '  Build the list of columns to return.
        '  Note, the primary key column is required.
        Dim selectList As New ColumnList()
                            
        ' Check to see if no columns are selected.  If so, don't run the sql statement.
        If selectList.Count = 0 Then
        
            ' Because the ColumnList has no columns, we will return only the primary key for every Role matching the where clause. 
            ' You can change this behavior by adding more columns to the ColumnList above.
            Return RoleTable.GetRecords(
                        join,
                        where,
                        orderBy,
                        Me.PageIndex, 
                        Me.PageSize)
        End If
        

        ' Read the data from the Role table for the list of columns specified above.
		Dim t As New RoleTable()
        
        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(selectList)      
        orderBy.ExpandForeignKeyColums = false
        
       
        Dim recordList As ArrayList = t.GetRecordList(join,
                        where.GetFilter(),
                        Nothing,
                        orderBy,
                        pageIndex, 
                        pageSize)
        Return DirectCast(recordList.ToArray(GetType(RoleRecord)), RoleRecord())
        
    End Function

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
        '  Build the list of columns to return.
        '  Note, the primary key column is required.
        Dim selectList As New ColumnList()
                            
        ' Check to see if no columns are selected.  If so, don't run the select statement.
        If selectList.Count = 0 Then
        
            ' Because the ColumnList has no columns, we will return only the primary key for every Role matching the where clause. 
            ' You can change this behavior by adding more columns to the ColumnList above.
            Return RoleTable.GetRecordCount(
                        join,
                        where)
        End If
        

        ' Read the data from the Role table for the list of columns specified above.
		
        Dim t As New RoleTable()

        t.SelectedColumns.Clear()
        t.SelectedColumns.AddRange(selectList)
        Return CInt(t.GetRecordListCount(join,
                        where.GetFilter(),
                        Nothing,
                        Nothing))
      
    End Function

    
    ' To customize, override this method in RoleTableControl.vb
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the database record.

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        If Me.PageIndex = 0 Then
            MyBase.DataBind()
        End If

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel

          ClearControlsFromSession()
          
          'bind the repeater with the list of records to expand the UI.
          Dim RoleTableControlRepeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
          If RoleTableControlRepeater Is Nothing Then
            Return
          End If
          ' The outer repeater is only rebuilt on the first page, or for a page past its last
          ' item. Later pages bind into the item already created for their index.
          If Me.PageIndex = 0 OrElse Me.PageIndex >= RoleTableControlRepeater.Items.Count Then
            Dim itemList As List(Of Object) = New List(Of Object)()
            Dim count As Integer
            count = 0
            ' This creates placeholder items from index 0 to 100, or to PageIndex when that is
            ' higher. Each placeholder hosts one page.
            While count <= Math.Max(100, Me.PageIndex)
              itemList.Add(New Object())
              count = count + 1
            End While
            RoleTableControlRepeater.DataSource = itemList
            RoleTableControlRepeater.DataBind()
          End If
          Dim currentRepeaterItem As RepeaterItem
          currentRepeaterItem = CType(RoleTableControlRepeater.Items(Me.PageIndex), RepeaterItem) 
          Dim rc As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(CType(currentRepeaterItem,Control), "RoleTableControlRepeater1"), System.Web.UI.WebControls.Repeater)
          rc.DataSource = Me.DataSource
          rc.DataBind()
          Dim index As Integer = 0
          For Each repItem As RepeaterItem in rc.Items
            'populate all the columns of the record in this repeater item
            Dim recControl As RoleTableControlRow = CType(repItem.FindControl("RoleTableControlRow"), RoleTableControlRow)
            'populate each record with it's corresponding datasource using the index and setting the previous UI data if save and refresh was clicked.
            recControl.DataSource = Me.DataSource(index)
            ' UIData can be shorter than DataSource. Rows beyond it bind from the record alone.
            If Me.UIData.Count > index 
              recControl.PreviousUIData = CType(Me.UIData(index),Hashtable)
            End If
            recControl.DataBind()
            ' A row pending deferred deletion is still bound but hidden, so SaveData can still
            ' find it by its id.
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
            index = index + 1
          Next 

    
        ' setup the sorting events.
        Me.SetOrderSort()
        
        ' setup the filtering events.
        Me.SetRoleNameFilter()
        
     
        ' Setup the control events. 
        Me.SetRoleNameLabel()
        Me.SetSearchText()
        Me.SetSortByLabel()
 
     
        ' Setup the button events.
        Me.SetNewButton()
        Me.SetFilterButton()
        Me.SetMenuButton()
        Me.SetSearchButton()
        
        Me.SetFormulaControls() 
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetFormulaControls()
        
                
            'nothing to do here since there are no enabled formulas or Filter with formula enabled in this record.
    End Sub
    
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub RegisterPostback() 
          
    End Sub

    

    ' To customize, override this method in RoleTableControl.vb
	 Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String,Object), ByVal includeDS As Boolean, ByVal e as FormulaEvaluator) As String 
		' A new evaluator is made when none is passed in. Variables are cleared so that a reused
		' evaluator does not keep values from an earlier call.
		If e Is Nothing Then
          e = New FormulaEvaluator(Nothing)
        End If
        
        e.Variables.Clear()
        If Not variables Is Nothing
          For Each kvp As KeyValuePair(Of String, Object) In variables        
            e.Variables.Add(kvp.Key, kvp.Value)
          Next
        End If
        e.DataSource = dataSourceForEvaluate       
                    
		e.CallingControl = Me
		Dim retVal As Object = e.Evaluate(formula)
		
		If retVal Is Nothing Then
		  Return ""
		End If
		' The format is only applied when the formula does not call Format( itself, so the value
		' is not formatted twice. Nothing returns an empty string.
		If Not String.IsNullOrEmpty(format) Then
		  If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
			Return Data.BaseFormulaUtilsGEN.Format(retVal, format)
		  End If
		End If

		Return retVal.ToString()
	 End Function
	 
     Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String,Object), ByVal includeDS As Boolean) As String 
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS,  Nothing )
	 End Function
         
     Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String,Object)) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
	 End Function

     Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True)
	 End Function

     Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String,Object), ByVal e As FormulaEvaluator) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	 End Function	
		
     Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)	 
	 End Function	
	 
	 Public Overridable Function EvaluateFormula(formula As String, includeDS as Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)	 
	 End Function	

     Public Overridable Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)	 
	 End Function	


    
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub ResetControl()
	
        Me.RoleNameFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.SearchText.Text = "" 
        ' Setup the initial properties.
       
       Me.CurrentSortOrder.Reset()
      If InSession(Me, "Order_By") Then
          Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
      Else
          ' Initialize the sort order that will occur if the user has not yet clicked on the sort toggle buttons.
          Me.CurrentSortOrder = New OrderBy(true, false)
      End If
      PageIndex = 0
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub ResetPageControl()
        PageIndex = 0
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        ' Bind the buttons for RoleTableControl pagination.

        If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If

        Me.Pagination.PageSize.Text = Me.PageSize.ToString()
        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        Else
            If Me._TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
        End If         
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        Else
            If Me._TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
        End If       
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
    End Sub

#End Region

#Region "Events"
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SaveData()

        Dim recCtl As RoleTableControlRow
        For Each recCtl In Me.GetRecordControls()
            ' A row marked for deletion is deleted even if it was also edited or newly added. Its
            ' update or insert does not run.
            If InDeletedRecordIds(recCtl) Then
                ' Delete any pending deletes. If the record is also marked for updates/inserts, the deletion wins and the
                ' insert/updates will not occur.
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                recCtl.SaveData()
            End If
        Next
        ' These flags force PreRender to reload from the database. The reload also drops unsaved
        ' new rows.
        DataChanged = True
        ResetData = True
        For Each recCtl In Me.GetRecordControls()
            ' After a save every row maps to a stored record, so none is treated as new on the
            ' next load.
            recCtl.IsNewRecord = False
        Next
        ' Pending deletions have now run, so the list is cleared so that they are not repeated.
        DeletedRecordIds = Nothing
    End Sub
        
    ' Create Where Clause for Search Filter
  
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        '  Enter your code to create your CompoundJoinFilter.

        Dim Filter As New CompoundFilter()
        
        Return Filter
    End Function

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Function CreateOrderBy() As OrderBy 

        ' Return the current sort order.
        ' The sort order is rebuilt from the columns selected by the user.

        Return Me.CurrentSortOrder    
    End Function

    ' Refine this method (customize) in RoleTableControl.vb
    Public Overridable Function CreateWhereClause() As WhereClause
       
    
          ' The shared table instance's inner filter is cleared so that no earlier filter is added
          ' to this query.
          RoleTable.Instance.InnerFilter = Nothing
          
        Dim wc As WhereClause 
        Dim SearchTextValue As String
    
        wc = New WhereClause()
        Dim RoleNameFilterSelectedValue As String
    
        Dim IsRoleNameFilterValueSelected As Boolean = False
    
        IsRoleNameFilterValueSelected = Utils.MiscUtils.IsValueSelected(Me.RoleNameFilter)
        
        If (IsRoleNameFilterValueSelected) Then
              ' Create a where clause for the column RoleRecord.RoleName to be used for the 
              ' filtering records in the RoleTable table.
          
              ' Get the selected RoleNameFilter Value.
              RoleNameFilterSelectedValue = Utils.MiscUtils.GetSelectedValue(Me.RoleNameFilter, GetFromSession(Me.RoleNameFilter))
        
				wc.iAND(JobApplicationSystem.Business.RoleTable.RoleName, BaseFilter.ComparisonOperator.EqualsTo, RoleNameFilterSelectedValue, False, False)     
          
        End If
        If (Utils.MiscUtils.IsValueSelected(Me.SearchText)) Then
          ' The localized search placeholder text counts as no search.
          If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
              Me.SearchText.Text = ""
          Else
              ' Suggestions may be shown with ellipses. A leading "..." is removed first, then a
              ' trailing "..." is removed together with the partial last word. Example: "Senior
              ' Mana..." becomes "Senior Mana" and then "Senior". Text with no whitespace keeps
              ' the whole remainder, because index reaches 0.
              If Me.SearchText.Text.StartsWith("...") Then
                  Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
              End If
              If Me.SearchText.Text.EndsWith("...") Then
                  Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                  Dim index As Integer = Me.SearchText.Text.Length - 1
                  While index > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(index))
                      index = index - 1
                  End While
                  If index > 0 Then
                      Me.SearchText.Text = Me.SearchText.Text.Substring(0, index)
                  End If
              End If
          End If
  
          ' This must be read after the text is normalized above, because the filter below uses
          ' the cleaned value.
          SearchTextValue = Utils.MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText))
 
          If Utils.MiscUtils.IsValueSelected(Me.SearchText) Then
              Dim SearchTextWhere As WhereClause = New WhereClause()
              Dim SearchTextColumnSearchText As ColumnList = New ColumnList()
                    ' Add the columns to be searched. 
              SearchTextColumnSearchText.Add(JobApplicationSystem.Business.RoleTable.RoleName, True)
        
              Dim SearchTextColumn As BaseColumn
              For Each SearchTextColumn In SearchTextColumnSearchText
                  SearchTextWhere.iOR(SearchTextColumn, BaseFilter.ComparisonOperator.Contains,Utils.MiscUtils.GetSelectedValue(SearchText, GetFromSession(SearchText)), True, False)
              Next
              wc.iAND(SearchTextWhere)
          End If
        End If
            
        Return wc
    End Function

    ''' <summary>
    ''' This overload runs for the type-ahead web request, outside a postback. The control values
    ''' are not available, so the filter value is read from session. That session value is written
    ''' on each Load by SaveControlsToSession_Ajax.
    ''' </summary>
    Public Overridable Function CreateWhereClause( ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
		  ' The shared table instance's inner filter is cleared so that no earlier filter is added
		  ' to this query.
		  RoleTable.Instance.InnerFilter = Nothing
		
        Dim wc As WhereClause = New WhereClause()
        Dim RoleNameFilterSelectedValue As String
    
        Dim IsRoleNameFilterValueSelected As Boolean = False
    	Dim Context As System.Web.HttpContext = System.Web.HttpContext.Current
        ' The path is the page's AppRelativeVirtualPath, which SaveControlsToSession_Ajax stores.
        ' It keeps the filter value separate for each page.
        Dim AppPath As String = CType(context.Session("AppRelativeVirtualPath"), String)  
        RoleNameFilterSelectedValue = CType(context.Session(context.Session.SessionID & AppPath & "RoleNameFilter_Ajax"), String)
                        
        IsRoleNameFilterValueSelected = Utils.MiscUtils.IsValueSelected(RoleNameFilterSelectedValue)
        
        If (IsRoleNameFilterValueSelected) Then
				wc.iAND(JobApplicationSystem.Business.RoleTable.RoleName, BaseFilter.ComparisonOperator.EqualsTo, RoleNameFilterSelectedValue, False, False)           
          End If
        If (Utils.MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText") Then

            Dim SearchTextCriteria As String
            SearchTextCriteria = searchText
            
            If searchText.StartsWith("...") Then
                SearchTextCriteria = searchText.Substring(3, searchText.Length - 3)
            End If

            If SearchTextCriteria.EndsWith("...") Then
                SearchTextCriteria = SearchTextCriteria.Substring(0, SearchTextCriteria.Length - 3)
                  Dim index As Integer = SearchTextCriteria.Length - 1
                  While index > 0 AndAlso Not Char.IsWhiteSpace(SearchTextCriteria.Chars(index))
                      index = index - 1
                  End While
                  If index > 0 Then
                  SearchTextCriteria = SearchTextCriteria.Substring(0, index)
                    End If
            End If

            SearchTextCriteria = SearchTextCriteria.Trim()
            If Utils.MiscUtils.IsValueSelected(SearchTextCriteria) Then
                ' Add the where clause for AutoTypeahead.
              
                Dim SearchTextWhere As WhereClause = New WhereClause()
                ' In word-start mode, a role name matches if it starts with the criteria, or if
                ' the criteria appears right after the separator string given by the caller.
                If(Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) Then 
                  
                Dim SearchTextColumnSearchText As ColumnList = New ColumnList()
                ' Add the columns to be searched.
                SearchTextColumnSearchText.Add(JobApplicationSystem.Business.RoleTable.RoleName, True)
                
                Dim SearchTextColumn As BaseColumn
                For Each SearchTextColumn In SearchTextColumnSearchText
                    SearchTextWhere.iOR(SearchTextColumn, BaseFilter.ComparisonOperator.STARTS_WITH, SearchTextCriteria, True, False)
                    SearchTextWhere.iOR(SearchTextColumn, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & SearchTextCriteria, True, False)
                Next
                                  
                  Else
                   Dim SearchTextColumnSearchText As ColumnList = New ColumnList()
                    ' Add the columns to be searched.
                SearchTextColumnSearchText.Add(JobApplicationSystem.Business.RoleTable.RoleName, True)   
                
                Dim SearchTextColumn As BaseColumn
                For Each SearchTextColumn In SearchTextColumnSearchText
                    SearchTextWhere.iOR(SearchTextColumn, BaseFilter.ComparisonOperator.Contains, SearchTextCriteria, True, False)
                Next
               
                  End If
                  wc.iAND(SearchTextWhere)
            End If
        End If
            
        Return wc
    End Function  

     Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String,  ByVal count As Integer) As String()
       Dim resultList As System.Collections.ArrayList = New System.Collections.ArrayList()
       Dim resultItems() As RoleRecord
       Dim wc As WhereClause
       Dim whereClauseList As System.Collections.ArrayList = New System.Collections.ArrayList()

       Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
                
       ' A count of 0 means the caller gave no limit, so at most 10 suggestions are returned.
       If count = 0 Then
          count = 10
       End If                  
       wc = Me.CreateWhereClause(prefixText,  "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")           
       resultItems = RoleTable.GetRecords(join, wc, Nothing, 0, count, count) 
       Dim resultItem As RoleRecord = Nothing
       Dim resultValue As String = "" 
                          
       For Each resultItem In resultItems
           ' Records keep being read only until count distinct suggestions have been collected.
           If resultList.Count >= count Then
              Exit For
           End If
           resultValue = resultItem.Format(RoleTable.RoleName)
           If resultValue IsNot Nothing Then 
             Dim searchTerm As String = prefixText              
             ' For full-text columns, only the first non-excluded term of the prefix is matched
             ' against the value.
             If RoleTable.RoleName.IsFullTextSearchable Then
               Dim fullTextExpressionSearch As FullTextExpression = New FullTextExpression()
               searchTerm = fullTextExpressionSearch.GetFirstNonExcludedTerm(searchTerm)
             End If
             ' This is a case-insensitive match in the current culture. Records that do not
             ' contain the term produce no suggestion.
             If Not String.IsNullOrEmpty(searchTerm) AndAlso resultValue.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(searchTerm.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then 
                 Dim formatResult As Boolean
                 formatResult = Me.FormatSuggestions(searchTerm, resultValue, 20, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", resultList, RoleTable.RoleName.IsFullTextSearchable)
                 If formatResult Then
                      
                 End If
             End If
           End If
       Next
       ' Suggestions are returned in alphabetical order, not in record order.
       resultList.Sort()

       Dim resultTermArray() As String  
       ' An empty list yields a zero-length array, because the upper bound is -1.
       resultTermArray = New String(resultList.Count - 1) {}  
       Array.Copy(resultList.ToArray(), resultTermArray, resultList.Count)
                   
       Return resultTermArray       
    End Function                  
     
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean 
        
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
        
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean 
        
        If stripHTML Then 
            prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)            
        End If
        
        ' index is -1 when the prefix is not found in the value.
        Dim index = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) 
        
        Dim startAtBeginningofWord As Boolean
        Dim found As Boolean
        Dim DisplayText As String = ""
        found = False 
        startAtBeginningofWord = False
        ' In word-start mode, a match that is not at position 0 is moved to the first occurrence
        ' of separator plus prefix, and it is then treated as the start of a word.
        If (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (index <> 0) Then
            Dim regexBeginningOfWord As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            
            If( regexBeginningOfWord.IsMatch(resultItem) ) Then
                index = regexBeginningOfWord.Match(resultItem).Index
                startAtBeginningofWord = True 
            End If  
        If (index >= 0 AndAlso resultItem.Chars(index).ToString() <> " ")
        Dim regexBeginningOfWord1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
         If(regexBeginningOfWord1.IsMatch(resultItem))
           index = regexBeginningOfWord1.Match(resultItem).Index()
           startAtBeginningofWord = true                          
         End If     
        End If     
                      
        End If
            
        Dim regexExcludeFromEnd As Regex
        Dim indexExcludeFromEnd As Integer
        Dim regexExcludeFromBegin As Regex
        Dim indexExcludeFromBegin As Integer
            
        ' Display text is only produced when the match is at the start, at a word start, or when
        ' anywhere-in-string mode is used. Otherwise the method returns False.
        If (index = 0) Or (startAtBeginningofWord = True) Or (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then 
        If (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
            Dim regexStartAtBeginningOfWord As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            
            If (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexStartAtBeginningOfWord.IsMatch(resultItem)) Then
                index = regexStartAtBeginningOfWord.Match(resultItem).Index
                startAtBeginningofWord = True 
            End If
            ' If the text from the match to the end fits in columnLength, it is shown without
            ' cutting.
            If ( Len(resultItem) - index <= columnLength) Then
                If (index = 0) Then
                      DisplayText = resultItem
                Else
                      DisplayText = resultItem.Substring(index)
                End If
            Else
                DisplayText = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, Utils.StringUtils.Direction.Forward)
            End If
             

        ElseIf (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
            ' This is half the window width. With columnLength 20 it is 10. An odd width such as
            ' 21 gives CInt(10.5) = 10, because CInt rounds halves to even.
            Dim endOfString As Integer = CInt(columnLength / 2)


            ' Text no longer than the window is shown whole.
            If (Len(resultItem) <= columnLength) Then
            DisplayText = resultItem
            ElseIf (index + Len(prefixText) >= (Len(resultItem) - 1)) OrElse (Len(resultItem) - index < endOfString) Then   
              ' A match near the end shows the last columnLength characters, cut backward at word
              ' boundaries.
              DisplayText =  Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
            ElseIf (index <= endOfString)
              ' A match within the first half window shows the window from the start.
              DisplayText = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
            Else
                ' Otherwise the window starts endOfString characters before the match, so the
                ' match sits near its middle.
                DisplayText = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - endOfString, (index - endOfString) + columnLength, Utils.StringUtils.Direction.Both)
            End If

        ElseIf (Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
           
            Dim regexBeginningOfWord As Regex = New Regex("\s", RegexOptions.IgnoreCase)
            
            ' The window ends at the first whitespace after the matched text, or at the end of the
            ' text.
            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), System.StringComparison.CurrentCultureIgnoreCase)
            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
            If( regexBeginningOfWord.IsMatch(resultItem , endOfMatch) ) Then
                index = regexBeginningOfWord.Match(resultItem, endOfMatch).Index
            Else
                index = resultItem.Length
            End If
           
            If(index > Len(resultItem))
              index = Len(resultItem)
            End If
            
            If(index <= columnLength)
                DisplayText = resultItem.Substring(0, index)
            Else
                DisplayText = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, Utils.StringUtils.Direction.Backward)
            End If           
        End If
           
        ' Word-boundary cutting can drop the prefix from the window. Such a suggestion is
        ' discarded.
        Dim indexOf As Integer = DisplayText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase) 
        If indexOf < 0 Then
            Return False
        End If
        ' The display text is cut to the single line that holds the match. Cutting the end first
        ' does not change indexOf, because only text after the match is removed.
        Dim crlfRegex As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
        indexExcludeFromEnd = -1
        If crlfRegex.IsMatch(DisplayText, indexOf) Then            
            indexExcludeFromEnd = crlfRegex.Match(DisplayText, indexOf).Index
        End If
        If indexExcludeFromEnd > -1 Then
            DisplayText = DisplayText.Substring(0, indexExcludeFromEnd)
        End If
        
        Dim regexCrlfReverse As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase or RegexOptions.RightToLeft)
        indexExcludeFromBegin = -1
        If regexCrlfReverse.IsMatch(DisplayText, indexOf) Then
            indexExcludeFromBegin = regexCrlfReverse.Match(DisplayText, indexOf).Index
        End If
        If indexExcludeFromBegin > -1 Then            
            DisplayText = DisplayText.Substring(indexExcludeFromBegin + regexCrlfReverse.Match(DisplayText, indexOf).Length)
        End If          
               
        ' Empty or already listed texts are not added. found is True only when a new suggestion
        ' was added.
        If (Not String.IsNullOrEmpty(DisplayText) AndAlso Not resultList.Contains(DisplayText))
            resultList.Add(DisplayText)
            found = True
        End If
        End If            
        Return found

    End Function           
     
    Protected Overridable Sub GetPageSize()    
        If Me.Pagination.PageSize.Text.Trim() <> "" Then
            Try
            Catch ex As Exception
            End Try
        End If
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Protected Overridable Sub AddNewRecords()
        
        Dim newRecordList As ArrayList = New ArrayList() 
    Dim newUIDataList As Generic.List(Of Hashtable) = New Generic.List(Of Hashtable)()  
         
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
          Dim rc As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
          If rc Is Nothing Then
            Return
          End If
  
          Dim recordControls() As RoleTableControlRow = Me.GetRecordControls()  
          For Each recCtl As RoleTableControlRow In recordControls
            If recCtl.Visible AndAlso recCtl.IsNewRecord() Then

                Dim rec As RoleRecord = New RoleRecord()
                
                ' An empty RoleName is not parsed, so the new record keeps its default value for
                ' that column.
                If recCtl.RoleName.Text <> ""
                rec.Parse(recCtl.RoleName.Text, JobApplicationSystem.Business.RoleTable.RoleName)
                End If    
                newUIDataList.Add(recCtl.PreservedUIData())
              newRecordList.Add(rec)
            End If
          Next  
        End If  
        
        ' Add any new empty record to the list.
        Dim index As Integer = 0 
        For index = 1 To Me.AddNewRecord
          ' Blank rows are inserted at position 0, so they appear at the top. The matching empty
          ' Hashtable keeps UIData aligned index for index with DataSource.
          newRecordList.Insert(0, New RoleRecord())
          newUIDataList.Insert(0, new Hashtable())
        Next
        ' The counter is reset so the same blank rows are not added again on a later load.
        Me.AddNewRecord = 0 
        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
          Dim finalList As ArrayList = New ArrayList(Me.DataSource)
          ' New records go before the queried ones. This matches the UIData insertion below, which
          ' DataBind relies on when pairing UIData(index) with DataSource(index).
          finalList.InsertRange(0, newRecordList)
         
          Me.DataSource = DirectCast(finalList.ToArray(GetType(RoleRecord)), RoleRecord())
        End If  
        
        If newUIDataList.Count > 0 Then 
          Me.UIData.InsertRange(0, newUIDataList)
        End If
    End Sub


    Public Sub AddToDeletedRecordIds(ByVal rec As RoleTableControlRow)
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' The list is built as "[id1],[id2],...". New rows are skipped above because they have no
        ' stored record to delete.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As RoleTableControlRow) As Boolean 
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets make the match exact. Id 1 is stored as "[1]", so it does not match inside
        ' "[12]".
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

  
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetRoleNameLabel()
      
    End Sub  
    
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetSortByLabel()
      
    End Sub  

  
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetOrderSort()
        Me.PopulateOrderSort(Utils.MiscUtils.GetSelectedValue(Me.OrderSort, GetFromSession(Me.OrderSort)), 500)
    End Sub

  
    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetRoleNameFilter()
        Me.PopulateRoleNameFilter(Utils.MiscUtils.GetSelectedValue(Me.RoleNameFilter, GetFromSession(Me.RoleNameFilter)), 500)
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetSearchText()
      
    End Sub   


  
    ' Populate Dropdown Lists for OrderSort
    '   This can be used to populate OrderSort prior to performing a query 
    '   in cases where the user interface items are dependent on a query of the table's data.
  
    ' To customize, override this method in RoleTableControl.vb
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems As Integer)
      
      OrderSort.Items.Clear
    
      OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
      OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role Name {Txt:Ascending}"), "RoleName Asc"))
      OrderSort.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role Name {Txt:Descending}"), "RoleName Desc"))

    
      Try
        Utils.MiscUtils.SetSelectedValue(OrderSort, selectedValue)
      Catch ex As Exception
      End Try

         
      ' If the selected value is not in the list, clear the selection.
      If OrderSort.SelectedValue IsNot Nothing AndAlso OrderSort.Items.FindByValue(OrderSort.SelectedValue) Is Nothing Then        
        OrderSort.SelectedValue = Nothing
      End If
        
    End Sub

     
  
    ' Populate Dropdown Lists for RoleNameFilter
    '   This can be used to populate RoleNameFilter prior to performing a query 
    '   in cases where the user interface items are dependent on a query of the table's data.
    ' To customize, override this method in RoleTableControl.vb
    Protected Overridable Sub PopulateRoleNameFilter( ByVal selectedValue As String, ByVal maxItems As Integer)

        RoleNameFilter.Items.Clear()

        ' Setup the WHERE clause.
        Dim wc As WhereClause = CreateWhereClause_RoleNameFilter()
        
        ' "--ANY--" is always the first item and means no role-name filter.
        RoleNameFilter.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))

        Dim filterOrderBy As OrderBy = New OrderBy(false, false)
        filterOrderBy.Add(RoleTable.RoleName, OrderByItem.OrderDir.Asc)
        
        ' Create an array of strings based on the values in the column RoleTable.RoleName.
        
        Dim roleNameFilterTextArray() As String = New String(-1) {}
        ' Values are only read when the clause allows a query. At most maxItems are read, in
        ' ascending name order.
        If wc.RunQuery Then
           roleNameFilterTextArray =  RoleTable.GetValues( RoleTable.RoleName,  wc, filterOrderBy, maxItems)
        End If

        ' Declare and instantiate values that are used in the loop.
        Dim roleNameFilterItemText As String
        Dim roleNameFilterItem As ListItem
        Dim duplicatesFilterArray As ArrayList = New ArrayList
        Dim roleNameFilterTextArrayItem As String
        
        ' Loop through the Array of RoleNameFilter Strings
        For Each roleNameFilterTextArrayItem In roleNameFilterTextArray
            
            ' Format the value for the dropdown based on the formatting configuration.
            If RoleTable.RoleName.IsColumnValueTypeBoolean() Then
                roleNameFilterItemText = roleNameFilterTextArrayItem
            Else
                roleNameFilterItemText = RoleTable.RoleName.Format(roleNameFilterTextArrayItem)
            End If

            ' If the formatted value is Nothing then set it to an empty string.
            If IsNothing(roleNameFilterItemText) Then
                roleNameFilterItemText = ""
            End If

            ' trim the string if necessary.
            roleNameFilterItemText = roleNameFilterItemText.Trim()
            ' Long names are cut to 50 characters plus "...". Example: a 60-character name shows
            ' as 53 characters.
            If roleNameFilterItemText.Length > 50 Then 
                roleNameFilterItemText = roleNameFilterItemText.Substring(0, 50) & "..." 
            End If

            ' Create a list item with the formatted string and the unformatted value. 
            roleNameFilterItem = RoleNameFilter.Items.FindByText(roleNameFilterItemText)
            
            ' Check for duplicate values and ignore the ones already in the list.
            If Not IsNothing(roleNameFilterItem) Then
              'add the text to array of duplicate values and append the description for the duplicate.
              duplicatesFilterArray.Add(roleNameFilterItemText)
              'add to duplicates so later items are not unknowingly substituted if this item remains unchanged.
              If Not String.IsNullOrEmpty(roleNameFilterItem.Value) Then
                 roleNameFilterItem.Text = roleNameFilterItemText & " (ID " & roleNameFilterItem.Value.Substring(0, Math.Min(roleNameFilterItem.Value.Length, 38)) & ")"
              End If
            End If
            ' Create the RoleNameFilter list item.
            Dim listItem As ListItem = New ListItem(roleNameFilterItemText, roleNameFilterTextArrayItem)
            
            RoleNameFilter.Items.Add(listItem)          

            ' Adjust the text for duplicates.
            If duplicatesFilterArray.Contains(roleNameFilterItemText) AndAlso Not String.IsNullOrEmpty(roleNameFilterTextArrayItem) Then
              listItem.Text = roleNameFilterItemText & " (ID " & roleNameFilterTextArrayItem.Substring(0, Math.Min(roleNameFilterTextArrayItem.Length, 38)) & ")"
            End If
        Next
        
        ' A selected value that cannot be set is ignored here. The check below clears the
        ' selection if the value is not in the list.
        Try
            Utils.MiscUtils.SetSelectedValue(RoleNameFilter, selectedValue)
        Catch
        End Try
        
        ' If the selected value is not in the list, clear the selection.
        If RoleNameFilter.SelectedValue IsNot Nothing AndAlso RoleNameFilter.Items.FindByValue(RoleNameFilter.SelectedValue) Is Nothing Then        
            RoleNameFilter.SelectedValue = Nothing
            
        End If
        
    End Sub
    
   
  ' Create WHERE clause for RoleNameFilter drop down list 
    ' To customize, override this method in RoleTableControl.vb
  Public Overridable Function CreateWhereClause_RoleNameFilter() As WhereClause
    Dim IsRoleNameFilterValueSelected As Boolean = False

        ' Setup the WHERE clause based on the criteria values selected from the user interface and
        ' add constraints for the dropdown list.
           
        Dim wc As WhereClause = New WhereClause()
    
        Return wc
    End Function
    
#End Region

#Region "Page Event Handlers"

    
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    Try
		Utils.DbUtils.StartTransaction()
  
		RegisterPostback()

        ' Data is only reloaded when something changed and no error was raised, so an error state
        ' stays on screen. The transaction is always ended in Finally.
        If Not Me.Page.ErrorOnPage AndAlso ((Me.Page.IsPageRefresh) OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data and update the web page if the current database values are not the same as those displayed
          ' or the sort order or reset data has been changed. Otherwise, nothing needs to be refreshed as the data was
          ' updated in place, usually during Event processing.
          
          ' The PreRender event is raised just before the page is displayed so any last minute changes
          ' made here will be displayed.
              
          Me.LoadData()
          Me.DataBind() 
        End If
      Catch ex As Exception           
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
          Utils.DbUtils.EndTransaction()
      End Try
  End Sub
	
	Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()
    
    Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
    Me.SaveToSession(Me.RoleNameFilter, Me.RoleNameFilter.SelectedValue)
    Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
		
    If Not Me.CurrentSortOrder Is Nothing Then 
      Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If
    
    Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
    Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
    Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
  End Sub
  
  ' Save Ajax controls data which are read by Ajax auto type-ahead drop down controls, making them available outside of postbacks
  Protected Sub SaveControlsToSession_Ajax()
      Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
     Me.SaveToSession("RoleNameFilter_Ajax", Me.RoleNameFilter.SelectedValue)
    Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
                      
      Dim Context As System.Web.HttpContext = System.Web.HttpContext.Current
      ' This is the path that the type-ahead CreateWhereClause overload uses to build its session
      ' key.
      Context.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath    
  End Sub
      
  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()
    
    Me.RemoveFromSession(Me.OrderSort)
    Me.RemoveFromSession(Me.RoleNameFilter)
    Me.RemoveFromSession(Me.SearchText)
		
    Me.RemoveFromSession(Me, "Order_By")
    Me.RemoveFromSession(Me, "Page_Index")
    Me.RemoveFromSession(Me, "Page_Size")
    Me.RemoveFromSession(Me, "DeletedRecordIds")
    
  End Sub
  
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    ' With no saved sort order, the default OrderBy(True, False) is used.
    Dim orderByStr As String = CType(ViewState("RoleTableControl_OrderBy"), String)
    
    If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
    Else
      Me.CurrentSortOrder = New OrderBy(True, False)
    End If
    
  	Dim pageSizeText As String
  	Dim summaryctr As Control = Me.FindControl("Pagination")
		Dim viewPaginationType As String = ""
		
		If (summaryctr IsNot Nothing) Then
			Dim summaryLabel As Control = summaryctr.FindControl("_Summary")	
			If (summaryLabel IsNot Nothing) Then
				If CType(summaryLabel, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then 
					viewPaginationType = "Infinite Pagination"
			    End If
		  		If CType(summaryLabel, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
		  			viewPaginationType = "Infinite Pagination Mobile"
		  		End If    
		  	End If
	  	End If

  	' The page index is restored except under "Infinite Pagination". Under the mobile infinite
  	' pagination, a request without "InfiIframe" in the query string is a first load and starts at
  	' page 0.
  	If Not viewPaginationType.Equals("Infinite Pagination") Then
		If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso viewPaginationType.Equals("Infinite Pagination Mobile") Then
		'this is initial page load
			ViewState("Page_Index") =  0	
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
    
    ' Pending deferred deletes survive postbacks through view state until SaveData clears them.
    Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
    
  End Sub

  Protected Overrides Function SaveViewState() As Object
    
    If Not Me.CurrentSortOrder Is Nothing Then
      ViewState("RoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
    End If
    ' Page index, page size and pending deletes are stored here and read back in LoadViewState.
    ViewState("Page_Index") = Me.PageIndex
    ViewState("Page_Size") = Me.PageSize
    
    ViewState("DeletedRecordIds") = Me.DeletedRecordIds
  	
    Return MyBase.SaveViewState()
  End Function

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetNewButton()
      
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetFilterButton()
      
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetMenuButton()
      
    End Sub

    ' To customize, override this method in RoleTableControl.vb
    Public Overridable Sub SetSearchButton()
      
    End Sub

  ' Generate the event handling functions for pagination events.
  
    ' event handler for LinkButton
    
    
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' CurrentPage is a 1 based index.
      ' PageIndex is the index in the data store and is 0 based.
      ' PageSize is the number of entries displayed on each page.
      ' TotalPages is CInt(Math.Ceiling(TotalRecords / PageSize))
      ' TotalRecords is the count in the datastore.      
      Try
        Me.PageIndex = 0
        Me.DataChanged = True

            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
      End Try
    End Sub
    
    ' event handler for LinkButton
    
    
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' CurrentPage is a 1 based index.
      ' PageIndex is the index in the data store and is 0 based.
      ' PageSize is the number of entries displayed on each page.
      ' TotalPages is CInt(Math.Ceiling(TotalRecords / PageSize))
      ' TotalRecords is the count in the datastore.      
      Try
        Me.DisplayLastPage = True
        Me.DataChanged = True

            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
      End Try
    End Sub
    
    ' event handler for LinkButton
    
    
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' CurrentPage is a 1 based index.
      ' PageIndex is the index in the data store and is 0 based.
      ' PageSize is the number of entries displayed on each page.
      ' TotalPages is CInt(Math.Ceiling(TotalRecords / PageSize))
      ' TotalRecords is the count in the datastore.      
      Try
        ' Nothing here checks the upper bound. Going past the last page is handled by the
        ' empty-page fallback in LoadData, which jumps to the last page.
        Me.PageIndex = Me.PageIndex + 1
        Me.DataChanged = True

            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
      End Try
    End Sub
    
    ' event handler for LinkButton
    
    
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      ' CurrentPage is a 1 based index.
      ' PageIndex is the index in the data store and is 0 based.
      ' PageSize is the number of entries displayed on each page.
      ' TotalPages is CInt(Math.Ceiling(TotalRecords / PageSize))
      ' TotalRecords is the count in the datastore.      
      Try
        
        Me.DataChanged = True
        Me.PageSize = Me.Pagination.GetCurrentPageSize()
        ' CurrentPage is 1-based, so it is converted to a 0-based PageIndex. Non-numeric text
        ' throws, and the error is reported as an alert.
        Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
      End Try
    End Sub
    
    ' event handler for LinkButton
    
    
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      ' CurrentPage is a 1 based index.
      ' PageIndex is the index in the data store and is 0 based.
      ' PageSize is the number of entries displayed on each page.
      ' TotalPages is CInt(Math.Ceiling(TotalRecords / PageSize))
      ' TotalRecords is the count in the datastore.      
      Try
        ' This stays at page 0 and does not reload when already on the first page.
        If Me.PageIndex > 0 Then
          Me.PageIndex = Me.PageIndex - 1
          Me.DataChanged = True

        End If
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
      End Try
    End Sub
    

    ' To customize, override this method in Show_Role_Table_Mobile/ShowRoleTable.TableControl.vb
      ' event handler for ImageButton
      
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
  		Dim url As String = "../Role/Add-Role-Mobile.aspx"

			' Append a redirect to return back to this page to edit a child record.
			If Me.Page.Request("RedirectStyle") <> "" THEN 
				' RedirectStyle is passed on unchanged to the add page.
				url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
			End If
    
			Dim Success As Boolean = True
			Dim destPage As String = ""
  
			Try    
      ' Enclose all database retrieval/update code within a Transaction boundary
      Utils.DbUtils.StartTransaction()
		
      url = Me.ModifyRedirectUrl(url, "",True)
      url = Me.Page.ModifyRedirectUrl(url, "",True)
      
			Catch ex As Exception
				Me.Page.RollBackTransaction(sender)				
				Success = False
				Me.Page.ErrorOnPage = True
          
				' Report the error message to the end user
				Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
				Utils.DbUtils.EndTransaction()   
			End Try
  	
			If Success Then            
				' Setting ShouldSaveControlsToSession to "True" will cause the redirected page to clear
				' all stored values from session.
				Me.Page.ShouldSaveControlsToSession = True     
        ' This runs after Finally has ended the transaction. Response.Redirect(url) ends the
        ' response by throwing ThreadAbortException, which the Catch above would otherwise report
        ' as an error.
        Me.Page.Response.Redirect(url)
      End If
    End Sub
    ' To customize, override this method in Show_Role_Table_Mobile/ShowRoleTable.TableControl.vb
      ' event handler for FilterButton
      
    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      ' Setup and validate the page reload
      
      Try
    
        Me.DataChanged = True
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
        
      End Try
    End Sub

	' To customize, override this method in Show_Role_Table_Mobile/ShowRoleTable.TableControl.vb
  ' event handler for Button with Layout
  
      Public Overridable Sub MenuButton_Click(ByVal sender As Object, ByVal args As EventArgs)
		
      Dim url As String = "../Menu Panels/StartMobile.aspx"
    
  			' Append a redirect to return back to this page to edit a child record.
  			If Me.Page.Request("RedirectStyle") <> "" THEN 
  				url = url & "?RedirectStyle=" & Me.Page.Request("RedirectStyle")
  			End If
    
    			Dim Success As Boolean = True        
      Dim destPage As String = ""
  			Try    
  				' Enclose all database retrieval/update code within a Transaction boundary
  				Utils.DbUtils.StartTransaction()
		
          url = Me.ModifyRedirectUrl(url,"", True)
          url = Me.Page.ModifyRedirectUrl(url,"", True)
	
  			Catch ex As Exception
  				Me.Page.RollBackTransaction(sender)				
  				Success = False
  				Me.Page.ErrorOnPage = True
          
  				' Report the error message to the end user
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          Utils.DbUtils.EndTransaction()   
        End Try
  	
      If Success Then            
  				' Setting ShouldSaveControlsToSession to "True" will cause the redirected page to clear
  				' all stored values from session.
  				Me.Page.ShouldSaveControlsToSession = True     
          ' This runs after Finally has ended the transaction. Response.Redirect(url) ends the
          ' response by throwing ThreadAbortException, which the Catch above would otherwise
          ' report as an error.
          Me.Page.Response.Redirect(url)
      End If
        
    End Sub
    ' To customize, override this method in Show_Role_Table_Mobile/ShowRoleTable.TableControl.vb
      ' event handler for Button with Layout
      
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      ' Setup and validate the page reload
      
      Try
    
        Me.DataChanged = True
            
      Catch ex As Exception
        ' Report the error message to the end user
        Me.Page.ErrorOnPage = True   
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            
        
      End Try
    End Sub

  ' Generate the event handling functions for sort images events.


    
    Protected Overridable Sub OrderSort_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
      ' A value such as "RoleName Asc" becomes "ROLENAME ASC". The last token is the direction,
      ' and the rest is matched case-insensitively against column names to find the internal name.
      Dim ddCurrentSortSelectedValue As String = OrderSort.SelectedValue.ToUpper() 
      ' If there is a space at end of the string that was returned from sort dropdown list then we need to remove the extra space
      Dim sortItems() as String = Split(ddCurrentSortSelectedValue, " ")
      
      If Not ddCurrentSortSelectedValue = ""
         ddCurrentSortSelectedValue = ddCurrentSortSelectedValue.Replace(sortItems(sortItems.Length - 1), "").TrimEnd()
         For Each column As BaseClasses.Data.BaseColumn In RoleTable.GetColumns()
            If column.Name.ToUpper() = ddCurrentSortSelectedValue Then
               ddCurrentSortSelectedValue = column.InternalName.ToString()
            End If
         Next
      End If
      
      Dim ci As OrderByItem = Me.CurrentSortOrder.Find(RoleTable.GetColumnByName(ddCurrentSortSelectedValue))
      
      If ci Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then 
      If RoleTable.GetColumnByName(ddCurrentSortSelectedValue) IsNot Nothing Then 
        ' The user has not already clicked toggled the sort direction of this column. This is an ascending 
        ' sort. If the user clicks again, it will be a descending sort.
        Me.CurrentSortOrder.Reset()
      End If
      If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
        ' If the sort order is a GeoOrderBy object then we must 
        ' reinitialize the current sort order.
        
        Me.CurrentSortOrder = New OrderBy(True, False)
      End If
      
      ' The "--PLEASE_SELECT--" item has no direction token, so no sort column is added for it.
      If ddCurrentSortSelectedValue <> "--PLEASE_SELECT--" AndAlso Not RoleTable.GetColumnByName(ddCurrentSortSelectedValue) Is Nothing Then
         If sortItems(sortItems.Length - 1).Contains("ASC")
            Me.CurrentSortOrder.Add(RoleTable.GetColumnByName(ddCurrentSortSelectedValue), OrderByItem.OrderDir.Asc)
         ElseIf sortItems(sortItems.Length - 1).Contains("DESC")
            Me.CurrentSortOrder.Add(RoleTable.GetColumnByName(ddCurrentSortSelectedValue), OrderByItem.OrderDir.Desc)
         End If
      End If
      
      End If
      ' This forces PreRender to reload with the new sort.
      Me.DataChanged = True
    End Sub
    
    
    Protected Overridable Sub RoleNameFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Me.DataChanged = True
    End Sub
  

#End Region

  
    Public Overridable Function GetSelectedRecordIndex() As Integer
      Dim counter As Integer = 0
      Dim recControl As RoleTableControlRow
      For Each recControl In Me.GetRecordControls()
        ' Rows are counted in control-tree order. The index of the first checked row is returned,
        ' or -1 when none is checked.
        If recControl.SelectRow.Checked Then
          Return counter
        End If
        counter += 1
      Next
      Return -1
    End Function

    Public Overridable Function GetSelectedRecordControl() As RoleTableControlRow 
      Dim selectedList() As RoleTableControlRow = Me.GetSelectedRecordControls()
      If selectedList.Length = 0 Then
        Return Nothing
      End If
      ' When several rows are selected, only the first is returned.
      Return selectedList(0)
    End Function

    Public Overridable Function GetSelectedRecordControls() As RoleTableControlRow()
      
      Dim recControl As RoleTableControlRow
      Dim selectedList As ArrayList = New ArrayList(25)
      For Each recControl In Me.GetRecordControls()
        If Not recControl.SelectRow Is Nothing AndAlso recControl.SelectRow.Checked Then
          selectedList.Add(recControl)
        End If
      Next
      Return DirectCast(selectedList.ToArray(GetType(RoleTableControlRow)), RoleTableControlRow())
    End Function

    
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean) 
      
      Dim recList() As RoleTableControlRow = Me.GetSelectedRecordControls()
      ' An empty selection is reported to the user as a localized error, not ignored.
      If recList.Length = 0 Then
        ' Lets throw an error to alert the user that no records were selected.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      Dim recCtl As RoleTableControlRow
      For Each recCtl In recList
        ' A deferred delete only hides the row, unchecks it and records its id. The database
        ' delete happens in SaveData.
        If deferDeletion Then
          If Not recCtl.IsNewRecord Then
            
            Me.AddToDeletedRecordIds(recCtl)
         
          End If
          recCtl.Visible = False
          
          recCtl.SelectRow.Checked = False
        Else
          
          recCtl.Delete()
          
          ' Setting the DataChanged to True results in the page being refreshed with the
          ' most recent data from the database. This happens in PreRender event based
          ' on the current sort, search and filter criteria.
          Me.DataChanged = True
          ' An immediate delete forces a reload with the current sort, search and filter.
          Me.ResetData = True
        End If
      
      Next
    End Sub

    ' Get the record controls of this TableControl.
	
    Public Overridable Function GetRecordControls() As RoleTableControlRow()
      ' Rows are found by id anywhere below this control, in control-tree order.
      Dim recControlList() As Control = BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "RoleTableControlRow")
      Dim recList As New List(Of RoleTableControlRow)()
      Dim recControl As RoleTableControlRow
      For Each recControl In recControlList
        recList.Add(recControl)
      Next 
      
      Return recList.ToArray()
    End Function

   
#Region "Helper Functions"


    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ' Evaluate Expressions in the URL to the actual value/record ID.
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String 
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As RoleTableControlRow = Me.GetSelectedRecordControl()        
        ' A URL containing "{" needs a selected record to fill it in. Without one, a localized
        ' error is thrown.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As RoleRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url

    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As RoleTableControlRow = Me.GetSelectedRecordControl()
            If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As RoleRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' includeSession False uses the overload that takes an explicit False flag.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End If
        Return url

    End Function
#End Region



End Class

  
End Namespace
