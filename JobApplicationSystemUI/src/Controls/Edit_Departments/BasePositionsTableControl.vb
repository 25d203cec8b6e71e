#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Edit_Departments

#Region "Section 1: Do not modify this section."


Public Class BasePositionsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Hides the base class field so that it points at this class's EvaluateFormula.
        ''' </summary>
        Public Shadows EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        
        Protected Overridable Sub Control_Init(ByVal sender as Object, ByVal e as System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.
                If Not Me.Page.IsPostBack Then
                  ' On first load only, each filter is restored from the session. The "Search for"
                  ' placeholder, plain or localised, counts as no value, so it is never applied as
                  ' a search.
                  Dim searchStr As String = ""              
                    If Me.InSession(OrderSort1) Then
                      searchStr = Me.GetFromSession(OrderSort1)
                    End If
                    If StringUtils.InvariantEquals(searchStr, "Search for", True) _
                      Or StringUtils.InvariantEquals(searchStr, _
                      BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then 
                       searchStr = "" 
                    End If
                    If searchStr <> "" Then
                      ' OrderSort1 is not yet populated at Init, so the saved value is added as an
                      ' item before it is selected. SetOrderSort1 rebuilds the list during
                      ' DataBind.
                      Me.OrderSort1.Items.Add(new ListItem(searchStr,searchStr))
                      Me.OrderSort1.SelectedValue = searchStr
                    End If
                End If
  
                If Not Me.Page.IsPostBack Then
                  Dim searchStr As String = ""              
                    If Me.InSession(SearchText) Then
                      searchStr = Me.GetFromSession(SearchText)
                    End If
                    If StringUtils.InvariantEquals(searchStr, "Search for", True) _
                      Or StringUtils.InvariantEquals(searchStr, _
                      BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then 
                       searchStr = "" 
                    End If
                    If searchStr <> "" Then
                      Me.SearchText.Text = searchStr
                    End If
                End If
  
                  If Not Me.Page.IsPostBack Then
                    Dim selectedValue As String = ""
                    If Me.InSession(Me.TitleFilter) Then
                      selectedValue = Me.GetFromSession(Me.TitleFilter)
                    Else
                      ' With nothing in the session, the title filter comes from the "Title" URL
                      ' parameter, so a link can open the list already filtered.
                      selectedValue = Me.EvaluateFormula("URL(""Title"")")
                    End If
                    If StringUtils.InvariantEquals(selectedValue, "Search for", True) _
                      Or StringUtils.InvariantEquals(selectedValue, _
                      BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis"), True) Then 
                      selectedValue = ""
                    End If
                    If selectedValue <> "" Then
                      ' The value is a comma list with a leading comma, as SaveControlsToSession
                      ' writes it. ",Nurse,Clerk" splits into "", "Nurse" and "Clerk", and only
                      ' the empty first part is skipped.
                      Dim strarr As String() = selectedValue.Split(","c)
                      Dim counter2 As Integer = 0
                      For Each objstr As String In strarr
                        If (counter2 = 0) AndAlso (objstr.ToString.Equals("")) Then 
                          Continue For 
                        End If
                        Me.TitleFilter.Items.Add(objstr)
                        Me.TitleFilter.Items(counter2).Selected = True
                        counter2 += 1
                      Next
                      
                      ' Every item is then selected, because the selector holds only chosen
                      ' values.
                      For Each tempItem As ListItem In Me.TitleFilter.Items 
                        tempItem.Selected = True
                      Next 
                    End If
                  End If

  
                If Not Me.Page.IsPostBack Then
                  Dim searchStr As String = ""              
                  If Me.InSession(Me.ShowSelectedFilter) Then
                    searchStr = Me.GetFromSession(Me.ShowSelectedFilter)
                  Else
                    ' Without a session value the list opens in "--Included--" mode, showing only
                    ' positions already open in this department.
                    searchStr = Me.EvaluateFormula("""--Included--""")
                  End If
                    If searchStr <> "" Then
                      Me.ShowSelectedFilter.Items.Add(new ListItem(searchStr,searchStr))
                      Me.ShowSelectedFilter.SelectedValue = searchStr
                    End If
                End If
              
             If Me.InSession(Me, "Order_By") Then
               Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
             Else                 
              Me.CurrentSortOrder = New OrderBy(True, False)
      
            End If
            
            ' The defaults are 10 rows per page and the first page. The session holds both as
            ' strings.
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender as Object, ByVal e as System.EventArgs) Handles MyBase.Load

            ' This runs on every load, before postback event handlers, so the autocomplete lookup
            ' reads the search text and title filter as posted in this request.
            Me.SaveControlsToSession_Ajax()

            ' Setup the pagination events.

          AddHandler Me.Pagination.FirstPage.Click , AddressOf Pagination_FirstPage_Click

          AddHandler Me.Pagination.LastPage.Click , AddressOf Pagination_LastPage_Click

          AddHandler Me.Pagination.NextPage.Click , AddressOf Pagination_NextPage_Click

          AddHandler Me.Pagination.PageSizeButton.Click , AddressOf Pagination_PageSizeButton_Click

          AddHandler Me.Pagination.PreviousPage.Click , AddressOf Pagination_PreviousPage_Click

            Dim confirmationMessageStr As String = ""
            confirmationMessageStr = ""

            ' Setup the button events.

          AddHandler Me.NewButton.Click , AddressOf NewButton_Click

          AddHandler Me.RefreshButton.Click , AddressOf RefreshButton_Click

          AddHandler Me.ResetButton.Click , AddressOf ResetButton_Click

          AddHandler Me.SaveButton1.Click , AddressOf SaveButton1_Click

          AddHandler Me.SearchButton.Click , AddressOf SearchButton_Click

          AddHandler Me.Actions1Button.Button.Click , AddressOf Actions1Button_Click
   
            AddHandler Me.FilterButton1.Button.Click, AddressOf FilterButton1_Click
  
          AddHandler Me.Filters1Button.Button.Click , AddressOf Filters1Button_Click
  
          AddHandler Me.OrderSort1.SelectedIndexChanged , AddressOf OrderSort1_SelectedIndexChanged

            AddHandler Me.TitleFilter.SelectedIndexChanged, AddressOf TitleFilter_SelectedIndexChanged 
 
            AddHandler Me.ShowSelectedFilter.SelectedIndexChanged, AddressOf ShowSelectedFilter_SelectedIndexChanged
  
    ' Puts the localised placeholder into SearchText on the client. The same text is stripped
    ' again in Control_Init and CreateWhereClause.
    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & """, """ & SearchText.ClientID & """);", True)

        End Sub

        Public Overridable Sub LoadData() 
            Try
                ' If security is enabled, then create an JoinFilter and add it to the WhereClause
                Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
                
                ' Create a where clause based on the selections made using the various UI controls. 
                Dim UIWhereClause As WhereClause = Me.CreateWhereClause()
                                        
                ' if the UIWhereClause is null then the user interface controls have
                ' been setup to hide all records by default so just initialize an 
                ' empty list of data; otherwise access the database and get the
                ' list of data to be displayed.
                If UIWhereClause IsNot Nothing AndAlso _
                    Not UIWhereClause.RunQuery Then
                  ' When the where clause says not to run the query, the table shows only pending
                  ' new rows. Both totals are set to 0, which disables the Last and Next buttons.
                  Dim listOfData As ArrayList = new ArrayList(0) 

                  Me.DataSource = DirectCast(listOfData.ToArray(GetType(PositionsRecord)), PositionsRecord())

                  Me.AddNewRecords()
                  Me._TotalRecords = 0
                  Me._TotalPages = 0
                  Return
                Else
                                   
                  ' Get the total number of records to be displayed. 
                  Dim orderByClause As OrderBy = Me.CreateOrderBy()

                  ' Get the pagesize from the pagesize control.
                  Me.GetPageSize()
                  
                  ' Get the page index.
                  If Me.DisplayLastPage Then
                    ' For example, 23 records at page size 10 give Ceiling(2.3) = 3 pages, so
                    ' PageIndex becomes 2. With 0 records totalPages is 0 and PageIndex becomes
                    ' -1, which the check below raises to 0.
                    Dim totalNumberOfRecords As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    Dim totalPages As Integer = CInt(System.Math.Ceiling(CDbl(totalNumberOfRecords)/CDbl(Me.PageSize)))
                    Me.PageIndex = totalPages - 1
                    
                  End If
                  
                  ' Make sure the pageindex is valid.  
                  If Me.PageIndex < 0 Then 
                    Me.PageIndex = 0
                  End If

                  If Me.PageSize < 1 Then
                    Me.PageSize = 1
                  End If
                  
                  ' Get the records from the database.                  
                  Dim row as PositionsTableControlRow
                  ' While new blank rows are pending, the list is rebuilt from the rows already on
                  ' screen instead of being queried again. This keeps unsaved edits and the
                  ' current page, and UIData receives each row's preserved input in the same
                  ' order.
                  If Me.AddNewRecord > 0 Then
                    Dim listOfData As New ArrayList

                    For Each row In GetRecordControls()
                      If Not row.IsNewRecord Then
                        ' Call row set/get Data here if not set/get when populate
                        row.DataSource = row.GetRecord()
                        row.GetUIData
                        listOfData.Add(row.DataSource)
                        Me.UIData.Add(row.PreservedUIData())
                      End If
                    Next

                    Me.DataSource = DirectCast(listOfData.ToArray(GetType(PositionsRecord)), PositionsRecord())
                  Else
                    Me.DataSource = Me.GetRecords(join, UIWhereClause, orderByClause, Me.PageIndex, Me.PageSize)
                  End If
                  ' An empty page, as after NextPage past the end or after rows were removed, is
                  ' loaded once more in last-page mode. DisplayLastPage stays True afterwards,
                  ' which keeps this from recursing a second time.
                  If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    LoadData()
                    Exit Sub
                  End If 
                  Me.AddNewRecords()

                  
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                
                If Not ex.InnerException Is Nothing Then
                  msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                
                ' The rethrown exception carries the inner exception's message appended to the
                ' outer one, so the alert raised in PreRender shows both.
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        Overridable Public Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Int32, ByVal pageSize As Int32) As PositionsRecord()
            ' Get the records from the database.
            ' Retrieve the record list from the table
          Dim list As ColumnList = New ColumnList()
          If list.Count = 0 Then
            Return PositionsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
          End If

          Dim table As PositionsTable = New PositionsTable()

          table.SelectedColumns.Clear()
          table.SelectedColumns.AddRange(list)
                   orderBy.ExpandForeignKeyColums = False
          Dim recordList As ArrayList = table.GetRecordList(join, _
                                      where.GetFilter(), CType(Nothing, GroupBy), orderBy, pageIndex, pageSize)
          ' Retrieve the record list from the table
          Return DirectCast(recordList.ToArray(GetType(PositionsRecord)), PositionsRecord())
          
        End Function

        Public Overridable Shadows Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Int32
          Dim list As ColumnList = New ColumnList()
          If list.Count = 0 Then
            Return PositionsTable.GetRecordCount(join, where)
          End If

          Dim table As PositionsTable = New PositionsTable()

          table.SelectedColumns.Clear()
          table.SelectedColumns.AddRange(list)
          
          Return CInt(table.GetRecordListCount(join, where.GetFilter(), CType(Nothing, GroupBy), CType(Nothing, OrderBy)))
        End Function

        Public Overrides Sub DataBind() 
            MyBase.DataBind()

            ' The session copies of the filters are removed once bound, so they restore state only
            ' on the first load after they were saved.
            ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' When LoadData produced no DataSource, nothing is bound and the Set methods below
                ' do not run.
                Return
            End If

            BindPaginationControls()
            
            ' Get the referenced RepeaterControl.
            Dim rc As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), Repeater)
            If rc Is Nothing Then
              Return
            End If
            rc.DataSource = Me.DataSource
            rc.DataBind()

          Dim parentRecordPrimaryKey As String = GetParentControlPrimaryKey()

            Dim listItemCollection2 As ListItemCollection
            Dim listItemCollection1 As ListItemCollection
            listItemCollection2 = New ListItemCollection()
            listItemCollection1 = New ListItemCollection()
            Me.GetValuesFromHiddenVariable(listItemCollection2,listItemCollection1 )
            Dim index As Integer = 0
            ' Each row's tick box shows pending state before stored state. An entry in the hidden
            ' add list ticks it, an entry in the hidden remove list then unticks it, and only a
            ' row in neither list falls back to whether a JobOpenings record exists for this
            ' department and position. Entries for another department are ignored, so pending
            ' ticks on one department never show on another.
            For Each repItem As RepeaterItem In rc.Items
              
              ' Loop through all rows in the table, set its DataSource and call DataBind().
              Dim recControl As PositionsTableControlRow = DirectCast(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
              ' DataSource, UIData and the repeater items are matched by index, so AddNewRecords
              ' must insert into DataSource and UIData at the same positions or rows would get
              ' another row's preserved input.
              recControl.DataSource = Me.DataSource(index)
              If Me.UIData.Count > index Then
                recControl.PreviousUIData = Me.UIData(index)
              End If
              recControl.DataBind()
              Dim recKey As String = recControl.GetRecord().ID0.ToString()
            
            Dim isAdded As Boolean = False
            'Compare rows present in addValue in case something goes back and populate
            If Not IsNothing(listItemCollection2) = True Then
            For Each li As ListItem In listItemCollection2
            Dim jsonSubString As String = li.ToString()
            ' Each hidden entry has the form "positionKey;departmentKey". Part 0 is the position
            ' key and part 1 the parent department key, and both are compared through their "ID"
            ' column.
            Dim arr() As String = jsonSubString.Split(";"C)

            If recKey = KeyValue.XmlToKey(arr(0)).ColumnValueByName("ID") AndAlso parentRecordPrimaryKey = KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
            recControl.SelectRow1.Checked = True
            isAdded = True
            End If
            Next
            End If 
  
            'Compare rows present in removeValue in case something goes back and populate
            If Not IsNothing(listItemCollection1) = True Then
            For Each li As ListItem In listItemCollection1
            Dim jsonSubString As String = li.ToString()
            Dim arr() As String = jsonSubString.Split(";"C)

            If recKey = KeyValue.XmlToKey(arr(0)).ColumnValueByName("ID") AndAlso parentRecordPrimaryKey = KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
            recControl.SelectRow1.Checked = False
            isAdded = True
            End If
            Next
            End If 

            'Set default if not in AddValue or RemoveValue
            If isAdded = False Then
            ' The lookup uses an empty join and filters only on DepartmentID and JobPosition, so
            ' any count above zero ticks the box.
            Dim wc As WhereClause = New WhereClause()
            Dim join As CompoundFilter = New CompoundFilter()
            ' Add the filtering of child table by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, parentRecordPrimaryKey)
            
             'Add intersection table column with child table column by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, recKey)
            If JobOpeningsTable.GetRecordCount(join,wc) > 0 Then
              recControl.SelectRow1.Checked = True
            Else
              recControl.SelectRow1.Checked = False
            End If
            End If
            recControl.Visible = Not Me.InDeletedRecordIds(recControl)
              index += 1
            Next

            ' Initialize the duplicate items from the first row.
            Dim duplicateItems As New ArrayList()
            ' Only the first row is read, since its control IDs are all that duplicate handling
            ' needs.
            For Each repItem As RepeaterItem In rc.Items
              Dim recControl As PositionsTableControlRow = DirectCast(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)
              duplicateItems.Add(recControl.Photo1.ID)
              duplicateItems.Add(recControl.Title1.ID)
              Exit For
            Next
            MyBase.InitializeDuplicateItems(duplicateItems)

            ' Call the Set methods for each controls on the panel
            Me.SetOrderSort1()
            Me.SetSearchText()
            Me.SetShowSelectedFilterLabel()

            Me.SetSortByLabel1()
            Me.SetTitleFilter()
            Me.SetTitleLabel1()

            Me.SetNewButton()
            Me.SetRefreshButton()
            Me.SetResetButton()
            Me.SetSaveButton1()
            Me.SetSearchButton()


            Me.SetActions1Button()
            Me.SetFilterButton1()
            Me.SetFilters1Button()

            Me.SetShowSelectedFilter()
            Me.SetFormulaControls()

            Me.SetFilters1Button()
          End Sub

        Public Overridable Sub SetFormulaControls() 
        
        End Sub

        Public Overridable Sub RegisterPostback() 
            ' SaveButton1 is registered as a full postback trigger, so saving does not go through
            ' a partial AJAX update.
            Me.Page.RegisterPostBackTrigger(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me,"SaveButton1"))
          

        End Sub

        ' Based on a formula and a DataSource, evaluate the formula and format the result
      Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then e = New FormulaEvaluator()
        ' The variables are cleared first, so a reused evaluator carries none over from an earlier
        ' call.
        e.Variables.Clear

        ' Fill the variables dictionary with the variables passed in.
        If variables IsNot Nothing Then
          For Each entry As KeyValuePair(Of String, Object) in variables
            e.Variables.Add(entry.Key, entry.Value)
          Next
        End If
        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me
        
        Dim result As Object = e.Evaluate(formula)

        ' A null result is returned as "".
        If result Is Nothing Then Return ""
        If Not String.IsNullOrEmpty(format) Then
          If String.IsNullOrEmpty(formula)
            Return BaseFormulaUtilsGEN.Format(result, format)
          End If
          ' The format is applied only when the formula has no Format( call of its own, so a value
          ' is not formatted twice.
          If formula.IndexOf("Format(") < 0 Then
            Return BaseFormulaUtilsGEN.Format(result, format)
          End If
        End If

        Return result.ToString()
      End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
  End Function
  
    Overridable Public Shadows Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
  End Function

      ''' <summary>
      ''' Unlike ResetButton_Click, this leaves the pending ticks in the hidden fields untouched.
      ''' </summary>
      Public Overridable Sub ResetControl() 
            Me.TitleFilter.ClearSelection()
            Me.OrderSort1.ClearSelection()
            Me.ShowSelectedFilter.ClearSelection()
            Me.SearchText.Text = ""
            Me.CurrentSortOrder.Reset
            If Me.InSession(Me, "Order_By") Then
              Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else 
              Me.CurrentSortOrder = New OrderBy(True, False)
            End If
      
            Me.PageIndex = 0
          End Sub

      Public Overridable Sub ResetPageControl() 
            Me.PageIndex = 0
          End Sub

      Protected Overridable Sub BindPaginationControls() 
            ' Setup the pagination controls.

            ' Bind the buttons for PositionsTableControl pagination.
            
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
              ' Shown page numbers are 1-based, and "0" means the page has no created records.
              Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
              Me.Pagination.CurrentPage.Text = "0"
            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()
            If Me.PageIndex = 0 Then
              Me.Pagination.FirstPage.Enabled = false
              
            Else
              Me.Pagination.FirstPage.Enabled = true
              
            End If
            
            ' A negative _TotalPages means the total has not been counted, and Last and Next stay
            ' enabled without a count. A total of 0 disables both.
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
            If Me.PageIndex = 0 Then
              Me.Pagination.PreviousPage.Enabled = false
              
            Else
              Me.Pagination.PreviousPage.Enabled = true
              
            End If
            
          End Sub

      ''' <summary>
      ''' Returns "" when the Departments record control is missing, has no record, or holds a
      ''' record not yet created. The included filter and join are skipped for "".
      ''' </summary>
      Overridable Public Function GetParentControlPrimaryKey() As String
        ' Get the parent control.

        Dim parentRecordControl As DepartmentsRecordControl = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "DepartmentsRecordControl"),DepartmentsRecordControl)
        ' Return the parent control's primary key.
        Dim s As String = ""
        If Not IsNothing(parentRecordControl) = True Then
        If Not IsNothing(parentRecordControl.GetRecord()) = True Then
        If parentRecordControl.GetRecord().IsCreated = True Then
        s =  parentRecordControl.GetRecord().ID0.ToString()
        End If
        End If
        End If
        Return s
      End Function

      ''' <summary>
      ''' Drops every pending add and remove entry for the current department from both hidden
      ''' fields and keeps the entries for other departments. A field left with no entries is set to
      ''' "". DataChanged is set so the rows are rebound from the stored JobOpenings records.
      ''' </summary>
      Overridable Public Sub DeleteValuesFromHiddenVariable() 
      
    'Reload the Collections from the hidden variables
    Dim parentPrimaryKey As String = Me.GetParentControlPrimaryKey()
    Dim listItemCollection2 As New System.Web.UI.WebControls.ListItemCollection()
    
    Dim listItemCollection1 As New System.Web.UI.WebControls.ListItemCollection()
    Dim jSONconverter1 As New System.Web.Script.Serialization.JavaScriptSerializer()
    jSONconverter1.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})

    ' Here the hidden fields are searched for across the whole page, while
    ' GetValuesFromHiddenVariable looks only in this control's naming container.
    Dim sessionValue2 As HtmlInputHidden = CType(Me.Page.FindControlRecursively("_AddValuesPositionsTableControl"), HtmlInputHidden)
    If Not IsNothing(sessionValue2) = True Then
      listItemCollection2 = jSONconverter1.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(sessionValue2.Value)
    End If

    Dim sessionValue1 As HtmlInputHidden = CType(Me.Page.FindControlRecursively("_RemoveValuesPositionsTableControl"), HtmlInputHidden)
    If Not IsNothing(sessionValue1) = True Then
      listItemCollection1 = jSONconverter1.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(sessionValue1.Value)
    End If
    Dim newlistItemCollection2 As New System.Web.UI.WebControls.ListItemCollection()
    Dim newlistItemCollection1 As New System.Web.UI.WebControls.ListItemCollection()
    If Not IsNothing(listItemCollection2) = True Then
    For Each li As ListItem In listItemCollection2
      Dim jsonSubString As String = li.ToString()
      Dim arr() As String = jsonSubString.Split(";"c)

      ' For example, with department ID "5" current, entries whose part 1 key has ID "5" are
      ' dropped and entries for "7" are copied across unchanged.
      If parentPrimaryKey <> KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
        newlistItemCollection2.Add(li)
      End If
    Next
  End If  
    
    If Not IsNothing(listItemCollection1) = True Then
    For Each li As ListItem In listItemCollection1
      Dim jsonSubString As String = li.ToString()
      Dim arr() As String = jsonSubString.Split(";"c)

      If parentPrimaryKey <> KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
        newlistItemCollection1.Add(li)
      End If
    Next
  End If  

      If Not IsNothing(sessionValue1) = True Then
      If newlistItemCollection1.Count > 0 Then
        sessionValue1.Value = jSONconverter1.Serialize(newlistItemCollection1)
      Else 
        sessionValue1.Value = ""
      End If
      End If

      If Not IsNothing(sessionValue2) = True Then
      If newlistItemCollection2.Count > 0 Then
        sessionValue2.Value = jSONconverter1.Serialize(newlistItemCollection2)
      Else 
        sessionValue2.Value = ""
      End If
      End If

      Me.DataChanged = True

        End Sub

      ''' <summary>
      ''' Replaces both ByRef collections with the JSON content of the hidden fields, so any
      ''' collections the caller created beforehand are discarded. Both hidden fields must be
      ''' present in this control's naming container.
      ''' </summary>
      Overridable Public Sub GetValuesFromHiddenVariable(ByRef addVar As ListItemCollection,ByRef removeVar As ListItemCollection) 

    Dim jSONconverter1 As New System.Web.Script.Serialization.JavaScriptSerializer()
    jSONconverter1.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter()})

    Dim sessionValue2 As HtmlInputHidden = CType(Me.FindControl("_AddValuesPositionsTableControl"), HtmlInputHidden)
    addVar = jSONconverter1.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(sessionValue2.Value)
    
    Dim sessionValue1 As HtmlInputHidden = CType(Me.FindControl("_RemoveValuesPositionsTableControl"), HtmlInputHidden)
    removeVar = jSONconverter1.Deserialize(Of System.Web.UI.WebControls.ListItemCollection)(sessionValue1.Value)

      End Sub


      Public Overridable Sub SaveData()
    ' Iterate through all the rows in the page, and if the row is a selected row,
    ' then call the row's Save() function.
          Dim listItemCollection2 As New ListItemCollection()
          Dim listItemCollection1 As New ListItemCollection()
          GetValuesFromHiddenVariable(listItemCollection2,listItemCollection1)

      Dim row As PositionsTableControlRow
      'Code for each control s and ListItemCollection
        Dim sessionBoolean As String = CStr(System.Web.HttpContext.Current.Session.Item("SelectRow1DataChanged"))
      If Not String.IsNullOrEmpty(sessionBoolean) Then
        If sessionBoolean.Equals("True") Then
        Dim ParentPrimaryKey As String = ""
        Dim current As String = ""
        ParentPrimaryKey = Me.GetParentControlPrimaryKey()
  
        Try
          ' Here if ListItemCollection2 has elements create row if not already present 
          If Not IsNothing(listItemCollection2) = True Then
          For Each li As ListItem In listItemCollection2
            Dim jsonSubString As String = li.ToString()
            Dim arr() As String = jsonSubString.Split(";"c)
            current = KeyValue.XmlToKey(arr(0).ToString()).ColumnValueByName("ID")

            ' Entries whose department part differs from the current department are neither saved
            ' nor removed here, and they stay in the hidden fields.
            If ParentPrimaryKey = KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
            Dim wc As WhereClause = New WhereClause()
            Dim join1 As CompoundFilter = New CompoundFilter()
            ' Add the filtering of child table by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, ParentPrimaryKey)
            
             'Add intersection table column with child table column by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, current)
            ' A JobOpenings record is created only when none exists for this department and
            ' position, so a ticked position that is already open is not added twice.
            If JobOpeningsTable.GetRecordCount(join1,wc) = 0 Then
          Dim newRecord As JobOpeningsRecord = New JobOpeningsRecord()
               newRecord.Parse(current, newRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("JobPosition"))
               newRecord.Parse(ParentPrimaryKey, newRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName("DepartmentID"))
               newRecord.Save()
               End If
              
                End If

            Next

          End If

          ' Here if ListItemCollection1 has elements drop these rows
          If Not IsNothing(listItemCollection1) = True Then
          For Each li As ListItem In listItemCollection1
            Dim jsonSubString As String = li.ToString()
            Dim arr() As String = jsonSubString.Split(";"c)
            current = KeyValue.XmlToKey(arr(0).ToString()).ColumnValueByName("ID")

            If ParentPrimaryKey = KeyValue.XmlToKey(arr(1)).ColumnValueByName("ID") Then
              
              Dim d As New BaseClasses.Data.KeyValue()
              d.AddElement(JobOpeningsTable.Instance.DepartmentIDColumn.InternalName, ParentPrimaryKey)
              d.AddElement(JobOpeningsTable.Instance.JobPositionColumn.InternalName, current)
            
            Dim wc As WhereClause = New WhereClause()
            Dim join1 As CompoundFilter = New CompoundFilter()
            ' Add the filtering of child table by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.DepartmentIDColumn, BaseFilter.ComparisonOperator.EqualsTo, ParentPrimaryKey)
            
             'Add intersection table column with child table column by column with ColumnName in wc 
            wc.iAND(JobOpeningsTable.Instance.JobPositionColumn, BaseFilter.ComparisonOperator.EqualsTo, current)
            ' The record ID is looked up first because the delete key is built from DepartmentID,
            ' JobPosition and ID0 together. GetValues is limited to one value, so each entry
            ' removes at most one matching record.
            Dim selectList() As String = JobOpeningsTable.GetValues(JobOpeningsTable.Instance.ID0Column, wc, CType(Nothing, BaseClasses.Data.OrderBy), 1)
          
          If JobOpeningsTable.GetRecordCount(join1,wc) > 0 Then
              d.AddElement(JobOpeningsTable.Instance.ID0Column.InternalName, selectList(0))
              JobOpeningsTable.DeleteRecord(d)
                   End If
             
            
                End If

            Next

          End If


        Catch ex As Exception
          ' A failure stops the remaining entries, marks the page in error so PreRender does not
          ' reload, and shows the message as an alert. It is rethrown, so SaveButton1_Click
          ' rolls back instead of committing.
          Me.Page.ErrorOnPage = True
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Throw
        End Try

        End If
        ' This is reached whenever the flag has any value, including "False". The flag is set back
        ' to "False" and this department's pending entries are cleared. A failure in the loop
        ' above is rethrown, so a failed save keeps the pending ticks for this department.
        System.Web.HttpContext.Current.Session.Remove("SelectRow1DataChanged")
        System.Web.HttpContext.Current.Session.Add("SelectRow1DataChanged", "False")
        Me.DeleteValuesFromHiddenVariable()
        End If
      'Code for Each control ends
      For Each row In Me.GetRecordControls()
        ' Rows queued for deletion are deleted. Other rows are saved only while visible, so rows
        ' hidden by deferred deletion are not written back.
        If Me.InDeletedRecordIds(row) Then
          row.Delete()
        Else
          If row.Visible Then
            row.SaveData()
          End If
        End If
      Next

            ' Set DataChanged and ResetData to true to reload the data
            Me.DataChanged = True      
            ' ResetData makes PreRender rebuild the rows from the database, and AddNewRecords then
            ' carries no unsaved new rows over.
            Me.ResetData = True      
            For Each row In Me.GetRecordControls()
              row.IsNewRecord = False    
            Next
            Me.DeletedRecordIds = Nothing
          End Sub

    Public Overridable Shadows Function CreateCompoundJoinFilter() As CompoundFilter          
          ' Add the default security filters associated with the root table. 

      Dim newFilter As New CompoundFilter()
    
    If Not IsNothing(Me.Page) Then
    
        Dim parentRecordPrimaryKey As String = GetParentControlPrimaryKey()
        ' The JobOpenings join is added under exactly the same condition as the DepartmentID
        ' filter in CreateWhereClause, and that filter names a JobOpenings column, so the two
        ' conditions must change together. A department not yet created has an empty key, and the
        ' list then shows all positions.
        If MiscUtils.IsValueSelected(ShowSelectedFilter) AndAlso Not String.IsNullOrEmpty(parentRecordPrimaryKey) Then
          newFilter.AddJoin(PositionsTable.ID0, CType(Nothing, IdentifierAliasInfo), JobOpeningsTable.JobPosition, CType(Nothing, IdentifierAliasInfo))
        End If
  
        
        End If
                Return newFilter
          End Function

    Public Overridable Shadows Function CreateOrderBy() As OrderBy
          Return Me.CurrentSortOrder
    End Function

    Public Overridable Function CreateWhereClause() As WhereClause
      ' Clears any inner filter left on the shared PositionsTable instance before this clause is
      ' built.
      PositionsTable.Instance.InnerFilter = Nothing

      Dim Tblwhere As WhereClause = New WhereClause()
      Dim tempBol_SearchText As Boolean = False
      Dim tempBol_TitleFilter As Boolean = False

      ' CreateWhereClause Code for SearchText
      If MiscUtils.IsValueSelected(SearchText) Then
      ' The placeholder, or text beginning with it, means no search, and it is cleared from the
      ' box itself.
      If SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") Then
      SearchText.Text = ""
    ElseIf SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis")) Then
      SearchText.Text = ""
    Else
    ' A leading and a trailing "..." are cut off. After a trailing "..." is cut, the text is
    ' shortened back to its last whitespace so the partial word is dropped: "Senior Nurse Prac..."
    ' becomes "Senior Nurse". When no whitespace follows the first character, the text is kept as
    ' it is.
    If SearchText.Text.StartsWith("...") Then
      SearchText.Text = SearchText.Text.Substring(3, SearchText.Text.Length - 3)
    End If
    If SearchText.Text.EndsWith("...") Then
      SearchText.Text = SearchText.Text.Substring(0, SearchText.Text.Length - 3)
      Dim iPos As Integer = SearchText.Text.Length - 1
      While iPos > 0 AndAlso Not Char.IsWhiteSpace(SearchText.Text.Chars(iPos))
        iPos = iPos - 1
      End While
      If iPos > 0 Then
        SearchText.Text = SearchText.Text.Substring(0, iPos)
      End If
    End If
    End If
      Dim searchStr As String = MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText))

    If MiscUtils.IsValueSelected(SearchText) Then
  
        Dim search_ClauseBaseClasses_Title As WhereClause = new WhereClause()
            '      CreateWhereClause> code for SearchText for Searching in Title
    Dim columnList As ColumnList = new ColumnList()
    columnList.Add(PositionsTable.Title0, True)
        columnList.Add(PositionsTable.Image, True)

      
    For each col As BaseColumn in columnList
        ' The search text matches when Title or Image contains it. The two columns are ORed, and
        ' the group is ANDed with the other filters.
        search_ClauseBaseClasses_Title.iOR(col, BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(SearchText, Me.GetFromSession(SearchText)), True, False)
    Next
      Tblwhere.iAND(search_ClauseBaseClasses_Title)
  
      End If
      End If

      ' CreateWhereClause code for TitleFilter
      If MiscUtils.IsValueSelected(TitleFilter) Then

    tempBol_TitleFilter = True
    
    Dim countTitleFilter As Integer = 0
          For Each li As ListItem In TitleFilter.Items
            If li.Selected Then
              countTitleFilter = countTitleFilter + 1
            End If
          Next
    Dim TitleFilterSearch As WhereClause = new WhereClause()
    For Each li As ListItem In TitleFilter.Items
      If li.Selected Then
      ' "--ANY--" and "--PLEASE_SELECT--" are unselected only when more than one item is selected,
      ' so they then drop out of the OR list below.
      If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
      If countTitleFilter > 1 Then
      ' Due to screen refresh "All" may be present so uncheck it
      li.Selected = False
      End If
      End If
      End If
        ' Each selected title is an exact match, and the matches are ORed: selecting "Nurse" and
        ' "Clerk" keeps positions titled either.
        If li.Selected Then TitleFilterSearch.iOR(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
    Next
      Tblwhere.iAND(TitleFilterSearch)

  End If
    

      'CreateWhereClause code for ShowSelectedFilter
      If MiscUtils.IsValueSelected(ShowSelectedFilter) Then
        Dim ParentPrimaryKey As String = GetParentControlPrimaryKey()
        If Not String.IsNullOrEmpty(ParentPrimaryKey) Then 
          ' Limits rows to positions that have a JobOpenings record for this department. This
          ' relies on the join added in CreateCompoundJoinFilter.
          Tblwhere.iAND(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, ParentPrimaryKey, False, False)
        End If
      End If
      Return Tblwhere
    End Function



    ''' <summary>
    ''' Used by the autocomplete lookup. Search text applies only when fromSearchControl is
    ''' "SearchText". The title filter is read from the session entry keyed by session ID, the page
    ''' path saved by SaveControlsToSession_Ajax and "TitleFilter_Ajax", not from the control.
    ''' ShowSelectedFilter is not applied here.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      PositionsTable.Instance.InnerFilter = Nothing

      Dim Tblwhere As WhereClause = New WhereClause()
      Dim tempBol_SearchText As Boolean = False
      Dim tempBol_TitleFilter As Boolean = False
      Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session.Item("AppRelativeVirtualPath"))

      ' CreateWhereClause Code for SearchText
    If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
      Dim formattedSearchText As String = searchText
      If searchText.StartsWith("...") Then
        formattedSearchText = searchText.Substring(3, searchText.Length - 3)
      End If
      If formattedSearchText.EndsWith("...") Then
        formattedSearchText = formattedSearchText.Substring(0, formattedSearchText.Length - 3)
        Dim iPos As Integer = formattedSearchText.Length - 1
        While iPos > 0 AndAlso Not Char.IsWhiteSpace(formattedSearchText.Chars(iPos))
          iPos = iPos - 1
        End While
        If iPos > 0 Then
          formattedSearchText = formattedSearchText.Substring(0, iPos)
        End If
      End If
      formattedSearchText = formattedSearchText.Trim()


    If MiscUtils.IsValueSelected(formattedSearchText) Then

        Dim search_ClauseBaseClasses_Title As WhereClause = new WhereClause()
            '      CreateWhereClause> code for SearchText for searchStr
    If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
      ' In word-start mode a column matches when it starts with the text or contains the
      ' AutoTypeAheadWordSeparators string followed by the text. Otherwise a plain contains match
      ' is used.
      Dim columnList As ColumnList = new ColumnList()
      columnList.Add(PositionsTable.Title0, True)
        columnList.Add(PositionsTable.Image, True)

      For Each col As BaseColumn in columnList
            search_ClauseBaseClasses_Title.iOR(col, BaseFilter.ComparisonOperator.Starts_With, formattedSearchText, True, False)
            search_ClauseBaseClasses_Title.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & formattedSearchText, True, False)
        Next
    Else
      Dim columnList As ColumnList = new ColumnList()
      columnList.Add(PositionsTable.Title0, True)
        columnList.Add(PositionsTable.Image, True)

      For Each col As BaseColumn in columnList
            search_ClauseBaseClasses_Title.iOR(col, BaseFilter.ComparisonOperator.Contains, formattedSearchText, True, False)
        Next
    End If
      Tblwhere.iAND(search_ClauseBaseClasses_Title)
  
      End If
      End If
      ' CreateWhereClause code for TitleFilter
      
      Dim search_text As String = CStr(System.Web.HttpContext.Current.Session.Item(System.Web.HttpContext.Current.Session.SessionID & appRelativeVirtualPath & "TitleFilter_Ajax"))
      If MiscUtils.IsValueSelected(search_text) Then
    tempBol_TitleFilter = True
    If Not IsNothing(search_text) = True Then
    Dim strarr As String() = search_text.Split(","c)
    Dim counter As Integer = 0
    Dim TitleFilterSearch As WhereClause = new WhereClause()
          For Each objstr As String In strarr
            ' This uses the same leading-comma format as the main filter, and only an empty first
            ' part is skipped.
            If (counter = 0) AndAlso (objstr.ToString.Equals("")) Then Continue For
            TitleFilterSearch.iOR(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, objstr, False, False)
            counter += 1
          Next
        Tblwhere.iAND(TitleFilterSearch)
    End If
  End If
      Return Tblwhere
    End Function

    ''' <summary>
    ''' Returns an array of autocomplete items for this control for the SearchText control based on the prefix.
    ''' count is to update from AutoTypeAheadListSize in Web.config, and is also used to limit the items to return.
    ''' </summary>
    ''' <param name="prefixText">Prefix to search for.  This is coming from the AutoComplete control in the page.</param>
    ''' <param name="count">Number of matching items to return.</param>
    ''' <returns>Array of matching items.</returns>
    Overridable Public Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        Dim allItems As ArrayList = New ArrayList()
        Dim join As CompoundFilter = Me.CreateCompoundJoinFilter()
        Dim matchedItems As ArrayList = New ArrayList()
        Dim formattedItem As String

        ' Need to compare after removing HTML if stripHTML is present)
        If count = 0 Then count = 10       ' Check that count is specified
        ' A count of 0 is treated as 10.
        Dim where As WhereClause = Me.CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
        ' At most count records are read. Each record adds at most one suggestion: Title is tried
        ' first, and Image only when Title gave none.
        Dim records As PositionsRecord() = PositionsTable.GetRecords(join, where, Nothing, 0, count, count)
        Dim record As PositionsRecord = Nothing
        formattedItem = ""

        For Each record In records
          If matchedItems.Count >= count Then
            ' Reached limit.  Quit at this point.
            Exit For
          End If
          ' Codecheck is objecting to sending what has to be a string type to a string type parameter; this strings Title0 column may not be of type string.
          formattedItem = record.Format(PositionsTable.Title0)

          If formattedItem IsNot Nothing Then
            Dim searchFor As String
            searchFor = prefixText

            ' Remove formatting data from searchFor if necessary.
            If PositionsTable.Title0.IsFullTextSearchable Then
              ' For full-text columns, only the first non-excluded term of the prefix is matched.
              Dim fte As FullTextExpression = New FullTextExpression()
              searchFor = fte.GetFirstNonExcludedTerm(searchFor)
            End If

            ' This case-insensitive contains check uses the current thread culture. It is the only
            ' path into FormatSuggestions from this class.
            If Not String.IsNullOrEmpty(searchFor) AndAlso formattedItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(searchFor.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
              Dim retVal As Boolean = Me.FormatSuggestions(searchFor, formattedItem, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", allItems, PositionsTable.Title0.IsFullTextSearchable)
              If retVal Then
                Continue For         ' Got a good value.  Move on to next item.
              End If
            End If
          End If


          ' Codecheck is objecting to sending what has to be a string type to a string type parameter; this strings Image column may not be of type string.
          formattedItem = record.Format(PositionsTable.Image)

          If formattedItem IsNot Nothing Then
            Dim searchFor As String
            searchFor = prefixText

            ' Remove formatting data from searchFor if necessary.
            If PositionsTable.Image.IsFullTextSearchable Then
              Dim fte As FullTextExpression = New FullTextExpression()
              searchFor = fte.GetFirstNonExcludedTerm(searchFor)
            End If

            If Not String.IsNullOrEmpty(searchFor) AndAlso formattedItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(searchFor.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
              Dim retVal As Boolean = Me.FormatSuggestions(searchFor, formattedItem, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", allItems, PositionsTable.Image.IsFullTextSearchable)
              If retVal Then
                Continue For         ' Got a good value.  Move on to next item.
              End If
            End If
          End If

        Next record

        ' Suggestions are sorted with ArrayList's default comparer, and FormatSuggestions already
        ' kept duplicates out. An empty list gives an empty array, because the upper bound is
        ' allItems.Count - 1 = -1.
        allItems.Sort()
        Dim result As String() = New String(allItems.Count - 1) {}
        Array.Copy(allItems.ToArray(), result, allItems.Count)
        Return result


      End Function

      ''' <summary>
      ''' Substring resultItem starting at prefixText for length columnLength based on the information passed in 
      ''' Refer to Mockup for possible combinations
      ''' </summary>
      ''' <param name="prefixText">Substring to use as the starting point.</param>
      ''' <param name="resultItem">Item to substring.</param>
      ''' <param name="columnLength">Number of characters in column.</param>
      ''' <param name="AutoTypeAheadDisplayFoundText">What part of the matched text to display:
      ''' AtBeginningOfMatchedString: Display the text starting with what was matched in the string.
      ''' AtEndOfMatchedString: Display the text ending with what was matched in the string.
      ''' InMiddleOfMatchedString: Display the matched term in the middle of the displayed result item.
      ''' </param>
      ''' <param name="autoTypeAheadSearch">Which match results should be displayed:
      ''' WordsStartingWithSearchString: Match must include at the start of the string or at the start of a word in the string.
      ''' AnywhereInString: Match can appear anywhere in the string.
      ''' </param>
      ''' <param name="AutoTypeAheadWordSeparators">Characters specified as the set of word separators.</param>
      ''' <param name="resultList">An ArrayList containing the results to be populated and sorted.</param>
      ''' <returns>True if a matching substring is selected and added to the list; False if not.</returns>
      Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As Collections.ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
      End Function

      ''' <summary>
      ''' Substring resultItem starting at prefixText for length columnLength based on the information passed in 
      ''' Refer to Mockup for possible combinations
      ''' </summary>
      ''' <param name="prefixText">Substring to use as the starting point.</param>
      ''' <param name="resultItem">Item to substring.</param>
      ''' <param name="columnLength">Number of characters in column.</param>
      ''' <param name="AutoTypeAheadDisplayFoundText">What part of the matched text to display:
      ''' AtBeginningOfMatchedString: Display the text starting with what was matched in the string.
      ''' AtEndOfMatchedString: Display the text ending with what was matched in the string.
      ''' InMiddleOfMatchedString: Display the matched term in the middle of the displayed result item.
      ''' </param>
      ''' <param name="autoTypeAheadSearch">Which match results should be displayed:
      ''' WordsStartingWithSearchString: Match must include at the start of the string or at the start of a word in the string.
      ''' AnywhereInString: Match can appear anywhere in the string.
      ''' </param>
      ''' <param name="AutoTypeAheadWordSeparators">Characters specified as the set of word separators.</param>
      ''' <param name="resultList">An ArrayList containing the results to be populated and sorted.</param>
      ''' <returns>True if a matching substring is selected and added to the list; False if not.</returns>
      Overridable Public Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
          prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
          resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' This is -1 when the prefix is absent. The callers in this class call only after their
        ' own case-insensitive contains test.
        Dim substringStart As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim resultString As String = ""
        Dim foundItem As Boolean = False
        Dim match As Boolean = False
        ' In word-start mode, a match not at position 0 counts only when a regex of separator plus
        ' prefix finds it. For example, prefix "nur" in "Head Nurse" matches at the space, and
        ' substringStart then points at that separator.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And substringStart <> 0 Then
          Dim regex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If regex.IsMatch(resultItem) Then
            substringStart = regex.Match(resultItem).Index
            foundItem = True
          End If
          ' Check to see if the previous char is a space which means that the word begins with the searchkey
          If substringStart >= 0 AndAlso resultItem.Chars(substringStart).ToString() <> " " Then
            Dim regex1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex1.IsMatch(resultItem) Then
              substringStart = regex1.Match(resultItem).Index
              foundItem = True
            End If
          End If
        End If
        ' This is reached when the match is at the start, was found at a word start, or any
        ' position is allowed. Otherwise nothing is added and False is returned.
        If substringStart = 0 Or foundItem = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
          If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
            ' start the display from the start of what was matched
            Dim regex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex.IsMatch(resultItem) Then
              substringStart = regex.Match(resultItem).Index
              foundItem = True
            End If
            If Len(resultItem) - substringStart <= columnLength Then
              ' Check if the remaining characters is less than the columnLength to display
              If substringStart = 0 Then
                resultString = resultItem
              Else
                resultString = resultItem.Substring(substringStart)
              End If
            Else
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, substringStart, substringStart + columnLength, StringUtils.Direction.Forward)

            End If
          ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
            ' Possible two behaviors middle and end.
            ' In the end case substring with null at the end
            Dim Midway As Integer = CInt(columnLength / 2)
            ' An example with columnLength 50 (Midway 25) and an 80-character item. A match at 40
            ' is cut to the whole words around 15 to 65. A match at 10 keeps the first 50
            ' characters, and a match at 70 keeps the last 50. Items of 50 characters or fewer are
            ' kept whole.
            If Len(resultItem) <= columnLength Then
              ' initiall resize to columnLength start from the last character to the start of the AutoComplete list item
              resultString = resultItem
            ElseIf (substringStart + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - substringStart < Midway) Then
              ' The match is at the end of the string so we get a resultString that has Midway - characters before the match and substringLength (columnLength) after the match
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
            ElseIf substringStart <= Midway Then
              'Display the first columnLength - characters
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
            Else
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, substringStart - Midway, substringStart - Midway + columnLength, StringUtils.Direction.Both)
            End If
          ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
            'For Each match, display the entire match up to columnLength characters.  If the match is longer than columnLength characters, display the last columnLength characters of the match.
            Dim regex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(substringStart, 0), StringComparison.CurrentCultureIgnoreCase)
            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), substringStart + 1) Else endOfMatch = substringStart + 1
            If regex.IsMatch(resultItem, endOfMatch) Then
              'If the match contains more than one word, use the first word in the result list along with the text before it up to columnLength characters.  For example, "United States" returns "...United States" if the prefixText is "uni".
              substringStart = regex.Match(resultItem, endOfMatch).Index
            Else
              'If the match is one word, move substringStart to the end of the result item and display up to columnLength characters before it.  For example, "California" returns "Cali..." if the prefixText is "cali".
              substringStart = resultItem.Length
            End If
            If substringStart > Len(resultItem) Then
              'substringStart is past the end
              substringStart = Len(resultItem)
            End If
            If substringStart <= columnLength Then
              resultString = resultItem.Substring(0, substringStart)
            Else
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, substringStart - columnLength, substringStart, StringUtils.Direction.Backward)
            End If
          End If
          ' The cut above may have removed the match. An item whose visible part no longer
          ' contains the prefix is not suggested.
          Dim cutStart As Integer = resultString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
          If (cutStart < 0) Then
            Return False
          End If

          ' Extract out the first line for the AutoComplete to display
          Dim firstLineCutoff1 As Regex = new Regex("(" & VbCrLf & "|" & VbLf & ")", RegexOptions.IgnoreCase)
          ' Only the line holding the match is kept. The first regex cuts at the first line break
          ' after the match, and the right-to-left one drops everything up to the last line break
          ' before it. For example, "Line1", "Nurse lead" and "Line3" on separate lines with
          ' prefix "nur" give "Nurse lead".
          Dim firstLineCutoff2 As Regex = new Regex("(" & VbCrLf & "|" & VbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

          Dim cutIndex1 As Integer = -1
          If firstLineCutoff1.IsMatch(resultString, cutStart) Then
            cutIndex1 = firstLineCutoff1.Match(resultString, cutStart).Index
          End If
          If cutIndex1 > -1 Then
            resultString = resultString.Substring(0, cutIndex1)
          End If

          Dim cutIndex2 As Integer = -1
          If firstLineCutoff2.IsMatch(resultString, cutStart) Then
            cutIndex2 = firstLineCutoff2.Match(resultString, cutStart).Index
          End If
          If cutIndex2 > -1 Then
            resultString = resultString.Substring(cutIndex2 + firstLineCutoff2.Match(resultString, cutStart).Length)
          End If

          ' Empty texts and texts already in the list are skipped, so True means a new entry was
          ' added.
          If (Not String.IsNullOrEmpty(resultString) AndAlso Not resultList.Contains(resultString)) Then
            resultList.Add(resultString)
            match = True
          End If

      End If
      Return match
    End Function


      Protected Overridable Sub GetPageSize()        
            Dim pageSizeStr As String = Me.Pagination.PageSize.Text.Trim()
            
            If pageSizeStr <> "" Then
              Try
              Catch ex As Exception
              End Try
            End If
      End Sub

      Protected Overridable Sub AddNewRecords()
    
    Dim newRecordList As ArrayList = New ArrayList()
    Dim newUIDataList As New Generic.List(Of Hashtable)  

      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then

        ' Unless a reset was requested, rows that are visible and new are carried over, keeping
        ' only their Title text and preserved input.
        Dim rc As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControlRepeater"), Repeater)
        If rc Is Nothing Then
          Return
        End If

        Dim repItem As RepeaterItem
        For Each repItem In rc.Items
          
          ' Loop through all rows in the table, set its DataSource and call DataBind().
          Dim recControl As PositionsTableControlRow = DirectCast(repItem.FindControl("PositionsTableControlRow"), PositionsTableControlRow)


      If recControl.Visible AndAlso recControl.IsNewRecord() Then

            Dim rec As PositionsRecord = New PositionsRecord()
             
            If recControl.Title1.Text <> "" Then
              rec.Parse(recControl.Title1.Text, PositionsTable.Title0)
            End If
            newUIDataList.Add(recControl.PreservedUIData())
            newRecordList.Add(rec)
      End If

        Next
      End If

      ' Add any new record to the list.
    Dim index As Integer = 0
    ' AddNewRecord blank records go to the top. Together with the carried rows they are placed
    ' before the fetched records, and UIData gets matching entries at the same positions. The
    ' counter is then reset so the rows are added only once.
    Do While (index < Me.AddNewRecord)
      
      newRecordList.Insert(0, New PositionsRecord())
      newUIDataList.Insert(0, New Hashtable)
      index = index + 1
    Loop    
    
    Me.AddNewRecord = 0

    ' Finally, add any new records to the DataSource.
    If newRecordList.Count > 0 Then
      Dim finalList As ArrayList = New ArrayList(Me.DataSource)

      finalList.InsertRange(0, newRecordList)

      Me.DataSource = DirectCast(finalList.ToArray(GetType(PositionsRecord)), PositionsRecord())
    End If
    ' update hidden list3 by adding to newUIDataList
          If newUIDataList.Count > 0 Then
    Me.UIData.InsertRange(0, newUIDataList) 
          End If

  End Sub

      Public Sub AddToDeletedRecordIds(ByVal rec As PositionsTableControlRow) 
        If rec.IsNewRecord() Then
          Return
        End If
        
        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
          Dim sep As String = ","
          
          Me.DeletedRecordIds &= sep
        End If
        
        ' Ids are stored as "[id]" joined by commas, for example "[12],[7]". The brackets keep a
        ' lookup for "[2]" from matching inside "[12]". New rows are never queued, since they have
        ' nothing stored to delete.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
      End Sub

      Protected Overridable Function InDeletedRecordIds(ByVal rec As PositionsTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
          Return False
        End If

        Return (Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0)
      End Function

    Public Property DeletedRecordIds() As String
      Get
        Return Me._DeletedRecordIds
      End Get
      Set(ByVal val As String)
        Me._DeletedRecordIds = val
      End Set
    End Property

    Private _DeletedRecordIds As String

    ''' <summary>
    ''' A value of -1 means not yet computed. TotalRecords and TotalPages fill these in on first
    ''' read.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As Integer = -1

    Public Property TotalRecords() As Integer        
      Get
        If Me._TotalRecords < 0 Then
          Me._TotalRecords = PositionsTable.GetRecordCount(Me.CreateCompoundJoinFilter(),Me.CreateWhereClause())
        End If
        
        Return Me._TotalRecords
      End Get
      Set(ByVal value As Integer)
        ' Setting the record count also sets the page count: 23 records at page size 10 give 3
        ' pages. With a page size of 0 or less, only the count is stored.
        If Me.PageSize > 0 Then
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
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property

    Protected _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
    Me._DisplayLastPage = value
      End Set
    End Property 

    Public Overridable Sub SetShowSelectedFilterLabel() 
        ' Code for setting the label - ShowSelectedFilter

    End Sub

    Public Overridable Sub SetSortByLabel1() 

    End Sub

    Public Overridable Sub SetTitleLabel1() 

    End Sub

    Public Overridable Sub SetOrderSort1() 
        Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
    End Sub

    Public Overridable Sub SetSearchText() 
        ' The placeholder is cleared on focus and put back on blur when the box is empty,
        ' switching the CSS class between Search_Input and Search_InputHint.
        Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "') {this.value='';this.className='Search_Input';}")
        Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis") & "';this.className='Search_InputHint';}")
    End Sub

    Public Overridable Sub SetTitleFilter() 
        Dim selectedValueList As New ArrayList()
        Dim selectedValue As String = Nothing
        If Me.InSession(Me.TitleFilter) Then
          selectedValue = Me.GetFromSession(Me.TitleFilter)
        End If
        If selectedValue IsNot Nothing Then
          For Each item As String In selectedValue.Split(","c)
            selectedValueList.Add(item)
          Next
        End If

        Me.PopulateTitleFilter(MiscUtils.GetSelectedValueList(Me.TitleFilter, selectedValueList), 500)

        Dim url As String = Me.ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
        url = Me.Page.ModifyRedirectUrl(url, "", True)
        ' The popup receives the target control, the index column, the empty value, the empty
        ' display text and the redirect style, each encrypted for the URL.
        url &= "?Target=" & Me.TitleFilter.ClientID & "&IndexField=" & Me.Page.Encrypt("Title", True) & "&EmptyValue=" & Me.Page.Encrypt("--ANY--", True) & "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:All"), True) & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)

        ' A click opens the popup instead of posting back, and the AutoPostBack setting is passed
        ' on to the popup script.
        Me.TitleFilter.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(TitleFilter.AutoPostBack).ToLower() & ", event); return false;"
    End Sub

    Public Overridable Sub SetShowSelectedFilter() 
        Me.PopulateShowSelectedFilter(MiscUtils.GetSelectedValue(Me.ShowSelectedFilter, Me.GetFromSession(Me.ShowSelectedFilter)))
    End Sub

    ' Get the filters' data for OrderSort1.
    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
        Me.OrderSort1.Items.Clear()

        ' Each value is a column display name followed by a direction word.
        ' OrderSort1_SelectedIndexChanged splits it at the last word.
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Ascending}"), "Image Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Image {Txt:Descending}"), "Image Desc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Title {Txt:Ascending}"), "Title Asc"))
        Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Title {Txt:Descending}"), "Title Desc"))

        Try
          ' Set the selected value.
          MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
        Catch ex As Exception
        End Try

        ' A restored value that is no longer in the list is cleared rather than left selected.
        If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
          Me.OrderSort1.SelectedValue = Nothing
        End If
    End Sub

    ' Get the filters' data for TitleFilter.
    Protected Overridable Sub PopulateTitleFilter(ByVal selectedValue As ArrayList, ByVal maxItems As Integer)
        ' The query is limited to the titles already chosen, so the selector lists only those
        ' titles, up to maxItems, and marks all of them selected. With nothing chosen no query
        ' runs and only the "All" item ("--ANY--") is shown. Other titles are picked through the
        ' popup set up in SetTitleFilter.
        Dim wc As WhereClause = Me.CreateWhereClause_TitleFilter()

        Me.TitleFilter.Items.Clear()

        Dim orderBy As OrderBy = New OrderBy(False, False)
        orderBy.Add(PositionsTable.Title0, OrderByItem.OrderDir.Asc)

        Dim values() As String = New String() {}
        If wc.RunQuery Then
          values = PositionsTable.GetValues(PositionsTable.Title0, wc, orderBy, maxItems)
        End If

        Dim listDuplicates As New ArrayList()

        For Each cvalue As String In values
          ' Create the item and add to the list.
          Dim fvalue As String
          If PositionsTable.Title0.IsColumnValueTypeBoolean() Then
            fvalue = cvalue
          Else
            fvalue = PositionsTable.Title0.Format(cvalue)
          End If

          If IsNothing(fvalue) Then
            fvalue = ""
          End If

          fvalue = fvalue.Trim()

          ' The display text is trimmed and cut to 50 characters plus "...", while the item value
          ' keeps the full title.
          If fvalue.Length > 50 Then
            fvalue = fvalue.Substring(0, 50) & "..."
          End If

          ' When two titles show the same text, both items get " (ID value)" appended, using at
          ' most 38 characters of the value, so they can be told apart.
          Dim dupItem As ListItem = Me.TitleFilter.Items.FindByText(fvalue)

          If Not IsNothing(dupItem) Then
            listDuplicates.Add(fvalue)
            If Not String.IsNullOrEmpty(dupItem.Value) Then
              dupItem.Text = fvalue & " (ID " & dupItem.Value.Substring(0, Math.Min(dupItem.Value.Length, 38)) & ")"
            End If
          End If

          Dim newItem As ListItem = New ListItem(fvalue, cvalue)
          Me.TitleFilter.Items.Add(newItem)

          If listDuplicates.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(cvalue) Then
            newItem.Text = fvalue & " (ID " & cvalue.Substring(0, Math.Min(cvalue.Length, 38)) & ")"
          End If
        Next

        Try
        Catch ex As Exception
        End Try

        Me.TitleFilter.SetFieldMaxLength(50)

        ' Add the All item.
        If Me.TitleFilter.Items.Count = 0 Then
          Me.TitleFilter.Items.Add(New ListItem(Me.Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If

        ' Mark all items to be selected.
        For Each item As ListItem In Me.TitleFilter.Items
          item.Selected = True
        Next
    End Sub

    ' Get the filters' data for ShowSelectedFilter.
    Protected Overridable Sub PopulateShowSelectedFilter(ByVal selectedValue As String)
        Me.ShowSelectedFilter.Items.Clear()
        Me.ShowSelectedFilter.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:ShowAll}"), "--ANY--"))
        Me.ShowSelectedFilter.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:ShowIncluded}"), "--Included--"))
        MiscUtils.SetSelectedValue(Me.ShowSelectedFilter, selectedValue)
    End Sub

    Public Overridable Function CreateWhereClause_TitleFilter() As WhereClause
        ' Create a where clause for the filter TitleFilter.
        Dim selectedValue As String = Nothing
        Dim selectedValueList As New ArrayList()
        If Me.InSession(Me.TitleFilter) Then
          selectedValue = Me.GetFromSession(Me.TitleFilter)
        End If
        If selectedValue IsNot Nothing Then
          For Each item As String In selectedValue.Split(","c)
            selectedValueList.Add(item)
          Next
        End If
        selectedValueList = MiscUtils.GetSelectedValueList(Me.TitleFilter, selectedValueList)

        Dim wc As New WhereClause()
        ' With no selected titles RunQuery is set to False, and PopulateTitleFilter checks that
        ' before querying.
        If selectedValueList Is Nothing OrElse selectedValueList.Count = 0 Then
          wc.RunQuery = False
        Else
          For Each item As String In selectedValueList
            wc.iOR(PositionsTable.Title0, BaseFilter.ComparisonOperator.EqualsTo, item)
          Next
        End If
        Return wc
    End Function

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender event is raised just before page is being displayed.
        Try
          DbUtils.StartTransaction()
          Me.RegisterPostback()
          ' Data is reloaded and rebound only after a change, a page refresh or a reset request,
          ' and never after an error, so an error alert shows over the rows as they were posted.
          ' Loading and binding share one transaction.
          If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
            ' Re-load the data and update the web page if necessary.
            Me.LoadData()
            Me.DataBind()
          End If
        Catch ex As Exception
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        Me.SaveToSession(Me.SearchText, Me.SearchText.Text)

        Dim TitleFilterselectedFilterItemList As ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
        Dim TitleFilterSessionString As String = ""
        If TitleFilterselectedFilterItemList IsNot Nothing Then
          For Each item As String In TitleFilterselectedFilterItemList
            ' This builds ",a,b" with a leading comma, and every reader of this value skips the
            ' empty first part.
            TitleFilterSessionString = TitleFilterSessionString & "," & item
          Next
        End If
        Me.SaveToSession(Me.TitleFilter, TitleFilterSessionString)

        Me.SaveToSession(Me.ShowSelectedFilter, Me.ShowSelectedFilter.SelectedValue)

        ' Save table control properties to the session.
        If Me.CurrentSortOrder IsNot Nothing Then
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    Protected Sub SaveControlsToSession_Ajax()
        ' Save filter controls to values to session.
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)

        Dim TitleFilterselectedFilterItemList As ArrayList = MiscUtils.GetSelectedValueList(Me.TitleFilter, Nothing)
        Dim TitleFilterSessionString As String = ""
        If TitleFilterselectedFilterItemList IsNot Nothing Then
          For Each item As String In TitleFilterselectedFilterItemList
            TitleFilterSessionString = TitleFilterSessionString & "," & item
          Next
        End If
        Me.SaveToSession("TitleFilter_Ajax", TitleFilterSessionString)

        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Clear filter controls values from the session.
        Me.RemoveFromSession(Me.OrderSort1)
        Me.RemoveFromSession(Me.SearchText)
        Me.RemoveFromSession(Me.TitleFilter)
        Me.RemoveFromSession(Me.ShowSelectedFilter)

        ' Clear table properties from the session.
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        Me.RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' An empty stored order means the default order.
        Dim orderByStr As String = CStr(ViewState("PositionsTableControl_OrderBy"))
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
          Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        Dim paginationControl As Control = Me.FindControl("Pagination")
        Dim PaginationType As String = ""
        If paginationControl IsNot Nothing Then
          Dim Summary As Control = paginationControl.FindControl("_Summary")
          If Summary IsNot Nothing Then
            If DirectCast(Summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") Then
              PaginationType = "Infinite Pagination"
            End If
            If DirectCast(Summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") Then
              PaginationType = "Infinite Pagination Mobile"
            End If
          End If
        End If

        ' With "Infinite Pagination" the page index is not restored from view state. With
        ' "Infinite Pagination Mobile" it restarts at 0 unless the query string contains
        ' "InfiIframe".
        If Not PaginationType.Equals("Infinite Pagination") Then
          If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso PaginationType.Equals("Infinite Pagination Mobile") Then
            Me.ViewState("Page_Index") = 0
          End If
          Dim pageIndexStr As String = CStr(ViewState("Page_Index"))
          If pageIndexStr IsNot Nothing Then
            Me.PageIndex = CInt(pageIndexStr)
          End If
        End If

        Dim pageSizeStr As String = CStr(ViewState("Page_Size"))
        If pageSizeStr IsNot Nothing Then
          Me.PageSize = CInt(pageSizeStr)
        End If

        ' Load view state for pagination control.
        Me.DeletedRecordIds = CStr(Me.ViewState("DeletedRecordIds"))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        If Me.CurrentSortOrder IsNot Nothing Then
          Me.ViewState("PositionsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If

        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize

        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds

        Return MyBase.SaveViewState()
    End Function

    Public Overridable Sub SetNewButton()
        Try
          Dim url As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"
          url = Me.ModifyRedirectUrl(url, "", True)
          url = Me.Page.ModifyRedirectUrl(url, "", True)
          url &= "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID, True)

          Dim javascriptCall As String = ""
          javascriptCall = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
          ' On the client the New button opens the popup itself and returns false, so no postback
          ' happens. An error while building the link is ignored, and the button keeps its default
          ' behaviour.
          Me.NewButton.Attributes("onClick") = javascriptCall & "return false;"
        Catch ex As Exception
        End Try
    End Sub

    Public Overridable Sub SetRefreshButton()

    End Sub

    Public Overridable Sub SetResetButton()

    End Sub

    Public Overridable Sub SetSaveButton1()
        ' SubmitHRefOnce runs on click and is given the localised save text.
        Me.SaveButton1.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.Page.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
    End Sub

    Public Overridable Sub SetSearchButton()

    End Sub

    Public Overridable Sub SetActions1Button()

    End Sub

    Public Overridable Sub SetFilterButton1()

    End Sub

    Public Overridable Sub SetFilters1Button()
        Dim themeButtonFilters1Button As IThemeButtonWithArrow = DirectCast(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        themeButtonFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

        ' The arrow becomes a check mark when either filter has a value.
        If MiscUtils.IsValueSelected(TitleFilter) Then
          themeButtonFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
        End If

        If MiscUtils.IsValueSelected(ShowSelectedFilter) Then
          themeButtonFilters1Button.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
        End If
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          Me.PageIndex = 0
          Me.DataChanged = True
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          Me.DisplayLastPage = True
          Me.DataChanged = True
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' No upper bound is checked here. LoadData falls back to the last page when the
          ' requested page comes back empty.
          Me.PageIndex += 1
          Me.DataChanged = True
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for LinkButton
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
          Me.DataChanged = True
          Me.PageSize = Me.Pagination.GetCurrentPageSize()
          ' The page box is 1-based, so entering 3 moves to index 2. A non-numeric value throws
          ' and is shown as an alert.
          Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' Previous does nothing on the first page, and no reload is triggered then.
          If Me.PageIndex > 0 Then
            Me.PageIndex -= 1
            Me.DataChanged = True
          End If
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The redirect URL is set on the Properties, Custom Properties or Actions.
        Dim url As String = "../Positions/Add-Positions.aspx?TabVisible=False&SaveAndNewVisible=False"

        If Me.Page.Request("RedirectStyle") <> "" Then url &= "&RedirectStyle=" & System.Web.HttpUtility.UrlEncode(Me.Page.Request("RedirectStyle"))

        Dim shouldRedirect As Boolean = True
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()
          url = Me.ModifyRedirectUrl(url, "", True)
          url = Me.Page.ModifyRedirectUrl(url, "", True)
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          shouldRedirect = False
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
          Me.Page.ShouldSaveControlsToSession = True
          url &= "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID, True)
          Dim javascriptCall As String = ""
          javascriptCall = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me, "PositionsTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
          ' The Add page opens as a popup from a startup script, with the postback tracker as its
          ' encrypted Target.
          System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", javascriptCall, True)
        End If
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub RefreshButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()
          ' Refresh discards this department's pending ticks and makes both the department record
          ' and this table reload from the database.
          Me.DeleteValuesFromHiddenVariable()
          Dim DepartmentsRecordControlObj As DepartmentsRecordControl = DirectCast(Me.Page.FindControlRecursively("DepartmentsRecordControl"), DepartmentsRecordControl)
          DepartmentsRecordControlObj.ResetData = True

          Dim PositionsTableControlObj As PositionsTableControl = DirectCast(Me.Page.FindControlRecursively("PositionsTableControl"), PositionsTableControl)
          PositionsTableControlObj.ResetData = True
          PositionsTableControlObj.RemoveFromSession(PositionsTableControlObj, "DeletedRecordIds")
          PositionsTableControlObj.DeletedRecordIds = Nothing
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()
          Me.TitleFilter.ClearSelection()
          Me.OrderSort1.ClearSelection()
          Me.SearchText.Text = ""
          Me.ShowSelectedFilter.ClearSelection()
          ' Reset also discards this department's pending ticks, and it restores the stored sort
          ' order or the default.
          Me.DeleteValuesFromHiddenVariable()
          Me.CurrentSortOrder.Reset()
          If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
          Else
            Me.CurrentSortOrder = New OrderBy(True, False)
          End If

          Me.DataChanged = True
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub SaveButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()

          ' A page refresh resubmits the last post, so SaveData is skipped then and the same ticks
          ' are not applied twice. The commit and the row reset below still run.
          If Not Me.Page.IsPageRefresh Then
            Me.SaveData()
          End If

          ' After the commit every row counts as saved, and pending deletions are dropped.
          Me.Page.CommitTransaction(sender)
          ' Set IsNewRecord to False for all records - since everything has been saved and is no longer "new"
          For Each recCtl As PositionsTableControlRow In Me.GetRecordControls()
            recCtl.IsNewRecord = False
          Next

          ' Set DeletedRecordsIds to Nothing since we have deleted all pending deletes.
          Me.DeletedRecordIds = Nothing
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()
          Me.DataChanged = True
          ' Searching discards this department's pending, unsaved ticks.
          Me.DeleteValuesFromHiddenVariable()
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for Button
    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for Button
    Public Overridable Sub FilterButton1_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
          ' Enclose all database retrieval/update code within a Transaction boundary
          DbUtils.StartTransaction()
          Me.DataChanged = True
          ' Filtering discards this department's pending, unsaved ticks.
          Me.DeleteValuesFromHiddenVariable()
        Catch ex As Exception
          ' Upon error, rollback the transaction
          Me.Page.RollBackTransaction(sender)
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for Button
    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
        Try
        Catch ex As Exception
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try
    End Sub

    ' event handler for OrderSort
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' For example, "Title Desc" becomes "TITLE DESC". The last word "DESC" gives the
        ' direction, and "TITLE" is compared with column names, ignoring case, then replaced by
        ' that column's internal name.
        Dim SelVal1 As String = Me.OrderSort1.SelectedValue.ToUpper()
        Dim words1() As String = Split(SelVal1)
        If SelVal1 <> "" Then
          SelVal1 = SelVal1.Replace(words1(words1.Length - 1), "").TrimEnd()
          For Each column As BaseColumn In PositionsTable.GetColumns()
            If column.Name.ToUpper() = SelVal1 Then
              SelVal1 = column.InternalName.ToString()
            End If
          Next
        End If

        Dim sd As OrderByItem = Me.CurrentSortOrder.Find(PositionsTable.GetColumnByName(SelVal1))
        If sd Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
          ' First time sort, so add sort order for Discontinued.
          If PositionsTable.GetColumnByName(SelVal1) IsNot Nothing Then
            ' The previous order is cleared only when the chosen column exists, so a successful
            ' choice leaves a single sort column.
            Me.CurrentSortOrder.Reset()
          End If

          ' If default sort order was GeoSort, create new CurrentSortOrder for OrderBy sort.
          If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.CurrentSortOrder = New OrderBy(True, False)
          End If

          If SelVal1 <> "--PLEASE_SELECT--" AndAlso PositionsTable.GetColumnByName(SelVal1) IsNot Nothing Then
            If words1(words1.Length - 1).Contains("ASC") Then
              Me.CurrentSortOrder.Add(PositionsTable.GetColumnByName(SelVal1), OrderByItem.OrderDir.Asc)
            ElseIf words1(words1.Length - 1).Contains("DESC") Then
              Me.CurrentSortOrder.Add(PositionsTable.GetColumnByName(SelVal1), OrderByItem.OrderDir.Desc)
            End If
          End If
        End If
        Me.DataChanged = True
    End Sub

    ' event handler for FieldFilter
    Protected Overridable Sub TitleFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database.  This happens in PreRender event
        ' based on the current sort, search and filter criteria.
        Me.DataChanged = True
    End Sub

    ' event handler for FieldFilter
    Protected Overridable Sub ShowSelectedFilter_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Try
          DbUtils.StartTransaction()
          ' Switching between all and included positions discards this department's pending ticks.
          ' Unlike the other handlers, this one commits its own transaction.
          Me.DeleteValuesFromHiddenVariable()
          DbUtils.CommitTransaction()
        Catch ex As Exception
          DbUtils.RollBackTransaction()
          Me.Page.ErrorOnPage = True
          ' Report the error message to the end user
          MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction()
        End Try
        Me.DataChanged = True
    End Sub

Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal value As OrderBy)
        Me._CurrentSortOrder = value
      End Set
     End Property 

  Public Shadows Property DataSource() As PositionsRecord()
    Get
      Return DirectCast(Me._DataSource,PositionsRecord())
    End Get
    Set(value as PositionsRecord())
      Me._DataSource = value
    End Set
  End Property

#Region "Helper Properties"
  
  Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
    End Get
  End Property
  
  Public ReadOnly Property FilterButton1() As IThemeButton
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FilterButton1"), IThemeButton)
    End Get
  End Property
  
  Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
    End Get
  End Property
  
  Public ReadOnly Property NewButton() As ImageButton
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NewButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property OrderSort1() As DropDownList
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), DropDownList)
    End Get
  End Property
  
  Public ReadOnly Property Pagination() As IPaginationModern 
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
    End Get
  End Property

  Public ReadOnly Property RefreshButton() As ImageButton
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RefreshButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property ResetButton() As ImageButton
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ResetButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property SaveButton1() As ImageButton
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SaveButton1"), ImageButton)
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
  
  Public ReadOnly Property ShowSelectedFilter() As DropDownList
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilter"), DropDownList)
    End Get
  End Property
  
  Public ReadOnly Property ShowSelectedFilterLabel() As Literal
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ShowSelectedFilterLabel"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property SortByLabel1() As Label
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Label)
    End Get
  End Property
  
  Public ReadOnly Property TitleFilter() As BaseClasses.Web.UI.WebControls.QuickSelector
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleFilter"), BaseClasses.Web.UI.WebControls.QuickSelector)
    End Get
  End Property

  Public ReadOnly Property TitleLabel1() As Literal
    Get
      Return DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel1"), Literal)
    End Get
  End Property
  
#End Region

#Region "Helper Functions"
  
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
  
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function
  
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
     
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    
    If (needToProcess) Then
      Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
      ' Only a URL containing "{" needs a selected row. Otherwise it is evaluated with a null
      ' record.
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      Dim rec As PositionsRecord = Nothing
      If recCtl IsNot Nothing Then
        rec = recCtl.GetRecord()
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End If
    Return url
  End Function
  
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession As Boolean) As String
     
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    
    If (needToProcess) Then
      Dim recCtl As PositionsTableControlRow = Me.GetSelectedRecordControl()
      If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      Dim rec As PositionsRecord = Nothing
      If recCtl IsNot Nothing Then
        rec = recCtl.GetRecord()
      End If
      If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else          
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End If
    Return url
  End Function

  ''' <summary>
  ''' Returns the position of the first ticked row, or -1 when none is ticked.
  ''' </summary>
  Public Overridable Function GetSelectedRecordIndex() As Integer
    Dim counter As Integer = 0
    Dim recControl As PositionsTableControlRow
    For Each recControl In Me.GetRecordControls()
      If recControl.SelectRow1.Checked Then
        Return counter
      End If
      counter += 1
    Next 
        Return -1
  End Function

  Public Overridable Function GetSelectedRecordControl() As PositionsTableControlRow
    Dim selectedList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
    ' Returns the first ticked row, or Nothing when none is ticked.
    If selectedList.Length = 0 Then
      Return Nothing
    End If
    Return selectedList(0)
  End Function

  Public Overridable Function GetSelectedRecordControls() As PositionsTableControlRow()
    Dim recCtl As PositionsTableControlRow
    Dim recControlList As ArrayList = new ArrayList(25)
      
    For Each recCtl In Me.GetRecordControls()
      If recCtl.SelectRow1 IsNot Nothing AndAlso recCtl.SelectRow1.Checked Then
          recControlList.Add(recCtl)
      End If
    Next
        
    Return DirectCast(recControlList.ToArray(GetType(PositionsTableControlRow)), PositionsTableControlRow())
  End Function

  ''' <summary>
  ''' Throws when no row is ticked. With deferDeletion, rows are hidden and unticked and, unless
  ''' new, queued in DeletedRecordIds for SaveData. Otherwise each row is deleted at once and the
  ''' table is reloaded.
  ''' </summary>
  Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
    Dim recList() As PositionsTableControlRow = Me.GetSelectedRecordControls()
    If recList.Length = 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
    End If
        
    Dim recCtl As PositionsTableControlRow
    For Each recCtl In recList
      If deferDeletion Then
              
        If Not recCtl.IsNewRecord Then
                  
          Me.AddToDeletedRecordIds(recCtl)
                
        End If
              
        recCtl.Visible = False
              
        recCtl.SelectRow1.Checked = False
            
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

  Public Overridable Function GetRecordControls() As PositionsTableControlRow()
    ' Collects every control named PositionsTableControlRow below this one.
    Dim recList() As Control =  BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "PositionsTableControlRow")
    Dim recCtlList As New Generic.List(Of PositionsTableControlRow)
    Dim recCtl As PositionsTableControlRow
    For Each recCtl In recList
      recCtlList.Add(recCtl)
    Next 
    Return recCtlList.ToArray()
  End Function

  ''' <summary>
  ''' The hosting page must be a BaseApplicationPage, or this cast throws.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
    Get
      Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
    End Get
  End Property 

#End Region


End Class


#End Region

  
  
End Namespace
