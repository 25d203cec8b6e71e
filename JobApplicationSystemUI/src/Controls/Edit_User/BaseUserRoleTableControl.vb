#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
#End Region

  
Namespace Controls.Edit_User

Partial Public Class BaseUserRoleTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl
    
        ''' <summary>
        ''' AddressOf on an Overridable method binds virtually, so the delegate calls a subclass
        ''' override when there is one.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
        ' Setup the filter and sorting events for the controls.
        If Not Me.Page.IsPostBack Then

            Dim s As String = ""
            ' On first load the dropdown holds only its markup items, so the saved value is added
            ' as an item before it can be selected; PopulateOrderSort1 rebuilds the list at
            ' DataBind.
            If InSession(Me.OrderSort1) Then
                s = GetFromSession(Me.OrderSort1)
            End If
            ' This check is here to fix a previous mistake
            If (StringUtils.InvariantEquals(s, "Search for", True) Or StringUtils.InvariantEquals(s, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                ' These placeholder texts are not treated as a stored sort choice.
                s = ""
            End If

            If Not s = "" Then
                Me.OrderSort1.Items.Add(New ListItem(s, s))
                Me.OrderSort1.SelectedValue = s
            End If

        End If

        ' Control Initializations.
        ' Initialize the table's current sort order.
        If InSession(Me, "Order_By") Then
            ' The session copy is written by SaveControlsToSession; without one the default is a
            ' new OrderBy(True, False).
            Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)

        End If

        ' Setup default pagination settings.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        ' Defaults when nothing is stored: page size 10, first page. Stored values must be numeric
        ' text, or CInt throws.
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stores the dropdown value and the page path in session on every request so later
        ' requests can read them.
        Me.SaveControlsToSession_Ajax()
        ' The resource text is placed inside a double-quoted JavaScript string, so it must not
        ' contain a double quote or line break. Cancel returns false and stops the postback.
        Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")

        
    ' Setup the event handlers.
    AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
    ' Handlers added in code are not kept between requests, so they are attached on every Load;
    ' Load runs before postback events are raised, so clicks still reach them.
    AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
    AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
    AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
    AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
    Dim handlerString As String = ""
    handlerString = "" ' DO NOT DELETE THIS LINE!! 

    AddHandler Me.AddButton.Click, AddressOf AddButton_Click
    AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
    AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
    AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
    AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

    End Sub

    
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try

            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

            'The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            ' With no saved parent user, the table is shown empty, but AddNewRecords still runs so
            ' a blank row can appear. Totals of 0 disable Next and Last in BindPaginationControls.
            If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

                ' Add records to the list if needed.

                Me.AddNewRecords()

                ' Reset the record and page counts.
                Me._TotalRecords = 0
                Me._TotalPages = 0

                Return
            End If

            ' Call OrderBy to determine the order that data will be retrieved from the 
            ' database. You can pass a variable number of column expressions into this
            ' function. To sort the grid by a column in descending order, pass the column
            ' to this function wrapped in the Descending function--for example,
            ' OrderBy(Descending(UserRoleTable.RoleName)). 
            Dim orderBy As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' Check to see if the DisplayLastPage flag is set. If so then set the PageIndex
            ' to display the last page of results.
            If Me.DisplayLastPage Then
                Dim totalRecords As Integer = Me._TotalRecords
                ' _TotalRecords below 0 means not yet counted, so the count query runs only then.
                If totalRecords < 0 Then
                    totalRecords = Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                ' Example: 23 records and a page size of 10 give Ceiling(2.3) = 3 pages, so
                ' PageIndex becomes 2. With 0 records PageIndex becomes -1 and is raised to 0
                ' below.
                Dim totalPages As Integer = CType(Math.Ceiling(CType(totalRecords, Double) / CType(Me.PageSize, Double)), Integer)
                Me.PageIndex = totalPages - 1
            End If

            If Me.PageIndex < 0 Then
                Me.PageIndex = 0
            End If

            If Me.PageSize < 1 Then
                Me.PageSize = 1
            End If

            'Retrieve modified added record(s), add to record list
            If Me.AddNewRecord > 0 Then
                ' While a blank row is being added, existing rows are rebuilt from the row
                ' controls instead of the database, so unsaved edits on them survive. UIData is
                ' filled in the same order, so entry i lines up with record i in DataBind. New
                ' rows are skipped because AddNewRecords adds them.
                Dim arrList As New ArrayList
                Dim rec As UserRoleTableControlRow
                For Each rec In Me.GetRecordControls()
                    If Not rec.IsNewRecord Then
                        rec.DataSource = rec.GetRecord()
                        rec.GetUIData()
                        arrList.Add(rec.DataSource)
                        UIData.Add(rec.PreservedUIData()) ' Save the rec's UIData for later retrieval
                    End If
                Next rec
                Me.DataSource = DirectCast(arrList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

            Else

                Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
                
            End If

            'if record returns empty and if it is last page, loaddata again
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Me.DisplayLastPage = False Then
                ' A page past the end, such as after Next on the last page, comes back empty, so
                ' the load is repeated once with DisplayLastPage set. The second pass cannot
                ' recurse again because the flag is then True.
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If

            ' Add records to the list if needed.
            
        Me.AddNewRecords()

        Catch ex As Exception
            ' The message is rebuilt as "outer text InnerException: inner text". The thrown
            ' exception's inner exception is ex.InnerException, not ex.
            Dim exceptionMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                exceptionMessage = exceptionMessage + " InnerException: " + ex.InnerException.Message
            End If
            Throw New Exception(exceptionMessage, ex.InnerException)

        End Try

    End Sub

      
    Public overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause _
            , ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()
          
          Dim selectList As ColumnList = new ColumnList()

          ' selectList starts empty, so the base table query is used unless columns are added to
          ' it above.
          If selectList.Count = 0 Then

            Return BaseUserRoleTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
          End If

          Dim tbl As New UserRoleTable 
          tbl.SelectedColumns.Clear
          tbl.SelectedColumns.AddRange(selectList)

          ' Prevent any column (with only aggregate functions) from adding the 
          ' 'primary key' to the GROUP BY clause.
          orderBy.ExpandForeignKeyColums = false        
          
          Dim recList As ArrayList = tbl.GetRecordList(join, _
                                                       [where].GetFilter, Nothing, orderBy, pageIndex, pageSize)
          
          Return DirectCast(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        
      End Function

    
        
      Public overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer
          
          Dim selectList As ColumnList = new ColumnList()

          ' selectList starts empty, so the base table count is used unless columns are added to
          ' it above.
          If selectList.Count = 0 Then
        ' return the total number of records
        Return BaseUserRoleTable.GetRecordCount(join, [where])
          End If

          Dim tbl As New UserRoleTable 
          tbl.SelectedColumns.Clear
          tbl.SelectedColumns.AddRange(selectList)
          
          Return CInt(tbl.GetRecordListCount(join, [where].GetFilter, Nothing, Nothing))
        
      End Function

    
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from 
        ' the database record for each row in the table.  To do this, it calls the
        ' DataBind for each of the rows.  It also performs any initialization that
        ' is required before the binding of the data to the rows.
        MyBase.DataBind()

        ' Session copies of sort, paging and pending deletes are removed once bound; from here on
        ' they travel in view state.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
        
        ' Call a method that fetches the data for any foreign key 
        ' columns and associated tables.
        Me.PreFetchForeignKeyValues()

        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel
        
        Dim i As Integer
        ' Loop through all rows in the table, set its DataSource and call DataBind().
        Dim rowContainer As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
        If rowContainer Is Nothing Then Return 
        
        rowContainer.DataSource = Me.DataSource
        rowContainer.DataBind()
        
        i = 0
         Dim rowItem As RepeaterItem
         For Each rowItem In rowContainer.Items
           Dim recControl As UserRoleTableControlRow = CType(rowItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
           ' The repeater was bound to this same array, so item i and DataSource(i) are the same
           ' record.
           recControl.DataSource = Me.DataSource(i)
          
          ' Set the PreviousUIData property of the control with the associated
          ' entry from previously saved uiData from the UIData array.
          If (Me.UIData.Count > i) Then
          
            ' UIData entries exist only for rows carried over from the posted form; other rows
            ' bind from their record alone.
            recControl.PreviousUIData = CType(Me.UIData(i),  Hashtable)
          End If
          
          
          recControl.DataBind()
          ' Rows whose id is in DeletedRecordIds stay hidden until SaveData deletes them, so a
          ' pending delete survives a reload.
          recControl.Visible = Not Me.InDeletedRecordIds(recControl)
          i += 1
        
    Next
      
        Me.SetOrderSort1()
    
        Me.SetSortByLabel1()
    
          
        Me.SetAddButton()
          
        Me.SetDeleteButton()
          
        Me.SetActions1Button()
          
        Me.SetFilters1Button()
          
          ' update UI of Formula Columns
          Me.SetFormulaControls()
          
          ' call the SetFilter1Button in case the data in the filter has changed.
          SetFilters1Button()
    End Sub
      
    Public Overridable Sub SetFormulaControls()
        
      End Sub

    
       Public  Sub PreFetchForeignKeyValues()
   
      If IsNothing(Me.DataSource) Then
        Return
      End If
        
      Me.Page.PregetDfkaRecords(UserRoleTable.RoleID,Me.DataSource)

       
    End Sub

      
    Public Overridable Sub RegisterPostback()
    
      End Sub

      
      
  
    ''' <summary>
    ''' Variables are cleared first so a reused evaluator keeps no values from an earlier call. A
    ''' Nothing result gives "". The format is applied only when the formula does not call Format(
    ''' itself, so a value is not formatted twice.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, e As FormulaEvaluator) As String
        'the evaluator will be created in DS and passed in depending on version
        If e Is Nothing Then e = new FormulaEvaluator(Nothing)

        e.Variables.Clear()

        If Not (variables Is Nothing) Then
            For Each v As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(v.Key, v.Value)
            Next
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        Dim o As Object = e.Evaluate(formula)
        If o Is Nothing Then Return ""

        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtilsGEN.Format(o, format)
            End If
        End If
        Return o.ToString()
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        'the evaluator will be created in DS and passed in depending on version
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

     
     
        ''' <summary>
        ''' Clears the dropdown and returns to the stored or default sort on the first page; the
        ''' page size is kept.
        ''' </summary>
        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            Me.CurrentSortOrder.Reset()
            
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
      
            ' Bind the buttons for UserRoleTableControl pagination.
        
      If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
        ' CurrentPage is 1-based; it shows "0" when the page holds no saved records.
        Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.Pagination.CurrentPage.Text = "0"
      End If

        Me.Pagination.PageSize.Text = Me.PageSize.ToString()
      
      Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
      
            ' _TotalPages below 0 means not counted, and Last and Next stay enabled instead of
            ' forcing a count query. With 0 pages both are disabled.
            If (Me._TotalPages < 0) Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.LastPage.Enabled = False
            Else
                ' Example: with 3 pages, Last and Next are disabled when PageIndex is 2.
                Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
             
            If (Me._TotalPages < 0) Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf (Me._TotalPages = 0) Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
            End If
            
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
            
        
    End Sub


    
    
      ''' <summary>
      ''' Rows listed in DeletedRecordIds are deleted, visible rows are saved, and hidden new rows
      ''' are neither saved nor deleted. DataChanged and ResetData then make the next PreRender
      ''' reload from the database and drop typed-in new rows.
      ''' </summary>
      Public Overridable Sub SaveData()
         ' Save the data from each row of the web page to the database
        
        
        Dim recCtl As UserRoleTableControlRow
        
        ' Loop through all rows in the table and save or delete each one.
        For Each recCtl In Me.GetRecordControls()
        
            If Me.InDeletedRecordIds(recCtl) Then
              ' Delete any pending deletes.
              recCtl.Delete()
            Else
    
              If recCtl.Visible Then
                ' Save the data for this web page.
                recCtl.SaveData()
              End If
            End If
            
        Next
        
        
        ' Set DataChanged to True so that the data will be refreshed from the database
        ' when the page is refreshed.
        Me.DataChanged = True
        Me.ResetData = True
        
        
      Dim recRowCtl As UserRoleTableControlRow
        
        ' Loop through all rows in the table, and set all the RowStates to Current.
        For Each recRowCtl In Me.GetRecordControls()
            ' After saving, every row counts as an existing record.
            recRowCtl.IsNewRecord = false
            
            
        Next
        
        ' The pending deletes were applied above, so the list is emptied and the next load no
        ' longer hides those ids.
        Me.DeletedRecordIds = Nothing
      End Sub

    
      Public overridable Function CreateCompoundJoinFilter() As CompoundFilter
        
    ' Create a compound join filter and set its JoinType, which determines whether 
    ' to use AND or OR to combine the filters.  Its default value is AND.
    ' JoinType must be set before any filters are added.
    Dim joinFilter As CompoundFilter = new CompoundFilter

          Return joinFilter
        
      End Function

    
      Public overridable Function CreateOrderBy() As OrderBy
        
      ' Create an OrderBy object to define the sort orders for a query's result. 
      ' To sort the grid by a column in descending order, pass Descending(TableName.ColumnName) instead.
      '
      ' To sort by more than one column, create the order-by expression using a comma-separated list -- 
      ' for example,
      'Return New OrderBy( OrderBy.Desc(ColumnName1) & ", " & OrderBy.Asc(ColumnName2) )

      Return Me.CurrentSortOrder
    
      End Function

    
      ''' <summary>
      ''' Limits rows to the user shown in UserRecordControl. If that control is missing, its record
      ''' is not yet created, or UserId0 is Nothing, RunQuery is False and LoadData shows no rows.
      ''' </summary>
      Public overridable Function CreateWhereClause() As WhereClause
        
      ' This CreateWhereClause is used for loading the data.
      UserRoleTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = new WhereClause()

        Dim isFirst AS Boolean = false
        Dim isLast AS Boolean = false

        ' Add the WHERE clause for the hidden foreign key columns
        
        Dim formKey As _
            New KeyValue
        Dim userControl As UserRecordControl = _
            DirectCast(Utils.MiscUtils.FindControlRecursively(Me.Page, "UserRecordControl"), UserRecordControl)
        If Not IsNothing(userControl) AndAlso Not IsNothing(userControl.GetRecord()) AndAlso userControl.GetRecord().IsCreated AndAlso Not IsNothing(DirectCast(userControl.GetRecord(), BaseUserRecord).UserId0) Then
            wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, (DirectCast(userControl.GetRecord(), BaseUserRecord)).UserId0.ToString())
            formKey.AddElement(UserRoleTable.UserId0.InternalName, (DirectCast(userControl.GetRecord(), BaseUserRecord)).UserId0.ToString)
        Else
            wc.RunQuery = False
            Return wc
        End If    
        
        
        ' The key is kept in session so the overload with search text, which does not look up the
        ' page controls, can rebuild the same user filter.
        HttpContext.Current.Session("UserRoleTableControlWhereClause") = formKey.ToXmlString()
        
        Return wc

      
      End Function
      Public overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String ) As WhereClause
        
            ' This CreateWhereClause is used for loading the data.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()

        Dim isFirst AS Boolean = false
        Dim isLast AS Boolean = false

            ' Add the WHERE clause for the hidden foreign key columns
              
        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"),String)
        Dim key AS String = DirectCast(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)
        ' Without a stored key that parses as XML, the clause carries no UserId0 condition.
        If key IsNot Nothing AndAlso KeyValue.IsXmlKey(key) Then
              Dim formKey As KeyValue = KeyValue.XmlToKey(key)
        If Not IsNothing(formKey) AndAlso formKey.ContainsColumn(UserRoleTable.UserId0) Then
              wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, formKey.GetColumnValue(UserRoleTable.UserId0).ToString())
        End If
              End If
        
        
            Return wc

    End Function
      
    ''' <summary>
    ''' Overload without stripHTML; HTML in the texts is kept.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList ) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function
      
    ''' <summary>
    ''' Adds one display string for resultItem to resultList and returns True only when it was
    ''' added. Mode names are compared in lowercase.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText as String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean

        if (stripHTML) then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Position of prefixText in resultItem, ignoring case under the current culture; -1 when
        ' absent.
        Dim startIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim displaySuggestion As String = ""
        Dim substringFound As Boolean = False
        Dim displayOption As Boolean = False


        ' For WordsStartingWithSearchString option, see if search string is preceded by
        ' common word separators.  If so, then set substringFound to True, set startIndex 
        ' to first occurence of these searchString so substring extraction begins here.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startIndex <> 0 Then
          ' autoTypeAheadWordSeparators is pasted into the pattern as regex text, so it must be a
          ' valid pattern fragment such as a character class.
          Dim substringRegEx = New System.Text.RegularExpressions.Regex(autoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If substringRegEx.IsMatch(resultItem) Then
            startIndex = substringRegEx.Match(resultItem).Index
            substringFound = True
          End If
          ' If there is no leading space, then check if stringStartsWithSearchString by attempting to find start of string.
          If startIndex >= 0 AndAlso resultItem.Chars(startIndex).ToString() <> " " Then
            Dim substringRegEx2 = New System.Text.RegularExpressions.Regex("\S*" & autoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If substringRegEx2.IsMatch(resultItem) Then
              startIndex = substringRegEx2.Match(resultItem).Index
              substringFound = True
            End If
          End If
        End If

        ' With anywhereinstring the match may sit anywhere; otherwise it must start the string or
        ' follow a separator.
        If startIndex = 0 Or substringFound Or StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("anywhereinstring") Then
          If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
            ' Catch all sequence of non-space characters preceding prefixText.
            Dim substringRegEx2 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") _
            AndAlso substringRegEx2.IsMatch(resultItem) Then
              startIndex = substringRegEx2.Match(resultItem).Index
              substringFound = True
            End If
            ' Example: a 30-character item with the match at 12 leaves 18 characters; with
            ' columnLength 20 they are shown whole, with 15 they are cut to whole words.
            If (Len(resultItem) - startIndex) <= columnLength Then
              If startIndex = 0 Then displaySuggestion = resultItem
              If startIndex <> 0 Then displaySuggestion = resultItem.Substring(startIndex)
            Else
              displaySuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex , startIndex + columnLength, StringUtils.Direction.forward)
            End If

          ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
            ' MiddleOfMatchedString option
            Dim half As Integer = CInt(columnLength / 2)
            If Len(resultItem) <= columnLength Then
              displaySuggestion = resultItem
            Else
              ' A match near the end shows the last columnLength characters, a match within the
              ' first half shows the start, and otherwise the window is centred; columnLength 20
              ' with the match at 35 shows about 25 to 45.
              If startIndex + Len(prefixText) >= Len(resultItem) - 1 _
              OrElse Len(resultItem) - startIndex < half Then
                displaySuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
              Else
                If startIndex <= half Then
                  displaySuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                  displaySuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - half, startIndex - half + columnLength, StringUtils.Direction.both)
                End If
              End If
            End If

          ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
            ' AtEndOfMatchedString option
            Dim substringRegEx2 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The end moves to the first whitespace after the end of the match, or to the string end.
            ' Example: "Senior Project Manager" with the match at 7 ends at 14, giving "Senior
            ' Project" when columnLength is at least 14.
            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startIndex, 0), StringComparison.CurrentCultureIgnoreCase)
            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startIndex + 1) Else endOfMatch = startIndex + 1
            If substringRegEx2.IsMatch(resultItem, endOfMatch) Then startIndex = substringRegEx2.Match(resultItem, endOfMatch).Index Else startIndex = resultItem.Length
            If startIndex > Len(resultItem) Then startIndex = Len(resultItem)
            If startIndex <= columnLength Then
              displaySuggestion = resultItem.Substring(0, startIndex)
            Else
              displaySuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - columnLength, startIndex, StringUtils.Direction.backward)
            End If
          End If

          ' Cutting to whole words can drop the match; such a result is not offered.
          Dim prefixLoc As Integer = displaySuggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
          If prefixLoc < 0 Then
            Return False
          End If

          Dim displayRegEx As New System.Text.RegularExpressions.Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          Dim prefixEndLoc As Integer = -1

          ' Keeps only the line holding the match by cutting at the first line break after it. The
          ' cut lies after prefixLoc, so prefixLoc stays valid for the next step.
          If displayRegEx.IsMatch(displaySuggestion, prefixLoc) Then prefixEndLoc = displayRegEx.Match(displaySuggestion, prefixLoc).Index

          If prefixEndLoc > -1 Then displaySuggestion = displaySuggestion.Substring(0, prefixEndLoc)

          Dim displayRegEx2 As New System.Text.RegularExpressions.Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
          Dim prefixStartLoc As Integer = -1

          ' Searches leftward from prefixLoc for the nearest line break before the match and
          ' removes text up to and including it; CR LF is tried before LF so a two-character break
          ' goes whole.
          If displayRegEx2.IsMatch(displaySuggestion, prefixLoc) Then prefixStartLoc = displayRegEx2.Match(displaySuggestion, prefixLoc).Index

          If prefixStartLoc > -1 Then displaySuggestion = displaySuggestion.Substring(prefixStartLoc + displayRegEx2.Match(displaySuggestion, prefixLoc).Length)

          ' Empty results and duplicates are not added.
          If Not String.IsNullOrEmpty(displaySuggestion) AndAlso Not resultList.Contains(displaySuggestion) Then
            resultList.Add(displaySuggestion)
            displayOption = True
          End If
        End If
        Return displayOption
      End Function
    
  
    
    Protected Overridable Sub GetPageSize()
    
        ' Retrieve the pagesize from the pagesize control.

        ' This should properly be done in the Pagination Control. However, as there is 
        ' no event fired when the page size is changed in the pagination control 
        ' currently, it is done here.
        
        
      If Me.Pagination.PageSize.Text.Trim <> "" Then
        Try

        
        Catch ex As Exception
        ' PageSize value is bogus. 
        End Try
      End If
    End Sub
    
    
      
    ''' <summary>
    ''' Puts unsaved new rows at the top of DataSource and their UIData at the top of UIData, so
    ''' index i in both lists refers to the same row.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
        
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New Generic.List(Of Hashtable)
            
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                ' With ResetData set, after a save or a direct delete, typed-in new rows are
                ' dropped instead of carried over.
                Dim recCntrl As UserRoleTableControlRow

                ' Loop through all rows in the table and collect the new ones.
                Dim rowContainer As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
                If rowContainer Is Nothing Then Return 
                
                
                For Each rowItem As RepeaterItem in rowContainer.Items
                    recCntrl = CType(rowItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

                    
                    ' A hidden new row was removed by a deferred delete and is not carried over.
                    If recCntrl.Visible AndAlso recCntrl.IsNewRecord() Then
            
                        Dim rec As New UserRoleRecord()


          ' RoleID is parsed only when a value is selected; otherwise the record keeps its
          ' default.
          If Utils.MiscUtils.IsValueSelected(recCntrl.RoleID) Then
                            rec.Parse(recCntrl.RoleID.SelectedItem.Value, UserRoleTable.RoleID)
                          End If
                          
                            ' Since this new row was submitted by the user, we save the uiData to
                            ' the newUIDataList by extracting the data from the recCntrl and storing
                            ' it as a Hashtable object.
                            newUIDataList.Add(recCntrl.PreservedUIData())
                            newRecordList.Add(rec)
                            
                    End If
                Next

            End If

            ' Add any new rows required by the AddNewRecord property.
          Dim ii As Integer  
          ' Blank rows go in at index 0, ahead of new rows the user already filled in. With
          ' AddNewRecord = 1 and two pending rows the order is blank, pending 1, pending 2, then
          ' the loaded records.
          For ii = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New UserRoleRecord())
            newUIDataList.Insert(0, New Hashtable()) 'empty uiData
          Next

        ' Reset the AddNewRecord property.
        Me.AddNewRecord = 0
            
        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
          Dim finalList As New ArrayList(Me.DataSource)
          
          finalList.InsertRange(0, newRecordList)          
          Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        End If

          ' Add unbound controls filled out by the user to UIData
        
        If newUIDataList.Count > 0 Then
          ' Inserted at index 0 like the records, so UIData(i) still matches DataSource(i) in
          ' DataBind.
          Me.UIData.InsertRange(0, newUIDataList)
        End If
    End Sub
    
    
    
    Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
        If rec.IsNewRecord Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' Ids are stored as "[id]" joined by commas, for example "[3],[12]". New rows have no
        ' database id and are skipped. Adding the same row twice stores it twice, which does not
        ' change lookups.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId.ToString() & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' The brackets make the match whole: "[1]" is not found in "[12]".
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
    
    Private _DeletedRecordIds As String
    
       
    ' Get the filters' data for SortByLabel1

    Public Overridable Sub SetSortByLabel1()
    
      End Sub
      
        
    Public Overridable Sub SetOrderSort1()
          
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)        
          
        End Sub

        
    Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
    
              ' Setup the "Sort By" dropdown.
              
            Me.OrderSort1.Items.Clear
            ' Add the Please select item.
            Me.OrderSort1.Items.Add(new ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}") , "--PLEASE_SELECT--"))
              
            ' Iterate through the columns to add items to orderSort1
              
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Ascending}"), "RoleID Asc"))
            ' Item values keep the "column direction" form that OrderSort1_SelectedIndexChanged
            ' splits on the last space.
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Descending}"), "RoleID Desc"))        
            
            ' Set the selected Value
            Try
              ' A failure to select is ignored; the check below handles a value that is not in the
              ' list.
              MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try
            
            'If the selectedIndex is null then set it to the
            'default value.
            If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
              ' A value not in the list is cleared instead of being left selected.
              Me.OrderSort1.SelectedValue = Nothing
            End If
          End Sub
    
        
      
      ''' <summary>
      ''' PreRender runs after all click handlers, so the PageIndex, DisplayLastPage, AddNewRecord
      ''' and DataChanged values they set take effect in this load.
      ''' </summary>
      Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
        'This event is fired just before rendering the page
            
        ' All user code is contained within a Transaction boundary.
        Try
          DbUtils.StartTransaction
          
          ' Since this control needs to be registered with a page control, we are
          ' making the registration call at the time of rendering.
          
              RegisterPostback()
          
              ' When a handler reported an error, the table is not reloaded, so the rows keep what
              ' the user typed. On a postback with no change flag set, no query runs and the rows
              ' come from view state.
              If (Me.Page.ErrorOnPage) Then
              Return
            ElseIf (Not Me.Page.IsPageRefresh) AndAlso Not DataChanged AndAlso Not ResetData Then
              Return
            End If
        
             ' AddNewRecords resets AddNewRecord to 0 inside LoadData, so the flag must be read
             ' before loading or focus would never move to the new row.
             Dim addingNewRecord as Boolean = Me.AddNewRecord > 0
            ' Get the data.  This is needed, because when a button on the table is clicked,
            ' the RaisePostBackEvent() method is called for each button, and within this method
            ' could modify the table.  Therefore, it must be called before it goes to each 
            'button's RaisePostBackEvent.
              LoadData()
        
            
            Me.DataBind()

            If addingNewRecord Then
                SetFocusToAddedRow()
            End If


            
        Catch ex As Exception
          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
          DbUtils.EndTransaction
        End Try
      
      End Sub
    
    

        Protected Overridable Sub SetFocusToAddedRow()
            Dim rowContainer As Repeater = CType(Me.FindControl("UserRoleTableControlRepeater"), Repeater)
            If rowContainer IsNot Nothing Then
                If rowContainer.Items.Count = 0 Then
                    Return
                End If
                For Each rowItem As RepeaterItem In rowContainer.Items
                    Dim rowControl As UserRoleTableControlRow = CType(rowItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                    ' Only the first new row is used, and only its direct child controls are
                    ' checked. The UpdatePanel is updated so its content, with the focus, is sent
                    ' again in a partial postback.
                    If rowControl.IsNewRecord Then
                        ' Find the first control in this row whose visible and enabled and can set the focus.
                        ' It is currently top to the bottom, left to right. 
                        For Each ctrl As Control In rowControl.Controls
                            If ctrl.Visible AndAlso Page.IsControlEditable(ctrl, False) Then
                                ctrl.Focus()
                                Dim up As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                                If up IsNot Nothing Then
                                    up.Update()
                                End If
                                Return

                            End If
                        Next
                        Return
                    End If

                    
                Next
            End If
        End Sub

        
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

        ' Save filter controls to values to session.
                  
        Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
                
        
        If Not Me.CurrentSortOrder Is Nothing Then
          Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
          
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
        ' These keys must match those removed in ClearControlsFromSession and read in
        ' Control_Init.
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
        
    End Sub

    
      Protected Sub SaveControlsToSession_Ajax()
          
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
        HttpContext.Current.Session("AppRelativeVirtualPath")=Page.AppRelativeVirtualPath

      
      End Sub
      
      
      Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
        ' Clear filter controls values from the session.
        
        Me.RemoveFromSession(Me.OrderSort1)
        
        
        Me.RemoveFromSession(Me, "Order_By")        
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        Me.RemoveFromSession(Me, "DeletedRecordIds")
        
      End Sub

       
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderByStr As String = CType(Me.ViewState("UserRoleTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
          Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
          Me.CurrentSortOrder = New OrderBy(true, false)
        End If
          
        Dim pageIndex As String
        
        
            
        'Fix for WI 631
        'If a user toggles pages and then selects 
        'the Infinite Pagination control then 
        'The InfinitePaginationControl control
        'will cause an exception because pagination
        'controls on the form will still be non Infinite
        'pagination tpyes
        Dim pagination = Me.FindControl("Pagination")
        Dim pagination_text As String = ""
        'Check the textfield's 
        If Not pagination Is Nothing Then
            Dim pag_summary As Control = pagination.FindControl("_Summary")
            If Not pag_summary Is Nothing Then
           
                 If DirectCast(pag_summary, TextBox).Text.Equals("Infinite Pagination") Then
                    pagination_text = "Infinite Pagination"
                        
                 End If
                
                  If DirectCast(pag_summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                    pagination_text = "Infinite Pagination Mobile"
                        
                 End If
                
            End If
        End If
        
        ' only set the "Page_Index" value if it is not in the ViewState
        ' and if it is the primary datatable.  This check must be done to prevent
        ' Foreign keys from overriding the primary key pageIndex
        If Not pagination_text.Equals("Infinite Pagination") Then 
            ' In the mobile infinite mode, outside a request whose query string has "InfiIframe",
            ' the page index restarts at 0. In "Infinite Pagination" mode the stored index is not
            ' restored.
            If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso pagination_text.Equals("Infinite Pagination Mobile") Then 
                ViewState("Page_Index") = 0
            End If
            pageIndex = CType(Me.ViewState("Page_Index"), String)
            If pageIndex IsNot Nothing Then
                Me.PageIndex = CInt(pageIndex)
            End If  
        End If
        
        Dim pageSize As String = CType(Me.ViewState("Page_Size"), String)
        If pageSize IsNot Nothing Then
            Me.PageSize = CInt(pageSize)
        End If
        
        ' Pending deletes survive postbacks through view state until SaveData clears them.
        Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
        
    End Sub

     
    Protected Overrides Function SaveViewState() As Object
        If not Me.CurrentSortOrder Is Nothing Then
          Me.ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
          
        ' Stored as Integer; LoadViewState reads it back through String and CInt.
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
        
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        
        Return MyBase.SaveViewState()
    End Function

 
     
    Public Overridable  Sub SetAddButton()
      
    ' Set the text (optional) and tooltip for the bottom Add button
      
    End Sub
    
      
    Public Overridable Sub SetDeleteButton()
        
    ' Set the text (optional) and tooltip for the bottom Delete button
    
    End Sub

    
      
    Public Overridable Sub SetActions1Button()
        
    ' Set the text (optional) and tooltip for the Actions1 button
      
    End Sub
    
      
    Public Overridable Sub SetFilters1Button()
        
        Dim themeButton As IThemeButtonWithArrow = DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
        themeButton.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        
    End Sub




      Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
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
    
      
      Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          
            ' LoadData turns this flag into the last PageIndex.
            Me.DisplayLastPage = true
            Me.DataChanged = True          
            
          
          Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
              
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
          Finally
            
          End Try          
      End Sub
    
      
      Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          
            ' No upper bound is checked here; a page past the end comes back empty and LoadData
            ' moves to the last page.
            Me.PageIndex = Me.PageIndex + 1
            Me.DataChanged = True
        
          
          Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
              
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
          Finally
            
          End Try          
      End Sub
    
      
      Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs) 
        Try
          
            
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            ' CurrentPage text is 1-based; non-numeric text throws and is shown as an alert with
            ' ErrorOnPage set.
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            
          
          Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
              
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
          Finally
            
          End Try          
      End Sub
    
      
      Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
          
            
            ' On the first page nothing changes and no reload is requested.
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
    
       
    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
          
        ' 'sender' is the instance of the object that raised the Click event.
        ' 'args' holds the parameters of 'sender'.
        
        Try
            DbUtils.StartTransaction
        
            ' Setting 'AddNewRecord' adds a new empty row to the table
            ' when the data is loaded again.
    
            Me.AddNewRecord = 1
        
            ' One blank row is inserted at the top on the next LoadData.
            Me.DataChanged = True
          
          Catch ex As Exception
            ' Report the error message to the end user
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
              
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            
          Finally
            DbUtils.EndTransaction
          End Try          
      End Sub
    
       
    Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
    Try
      DbUtils.StartTransaction
      ' A browser refresh that re-posts the form does not delete again.
      If Not Me.Page.IsPageRefresh Then
          
          ' True defers the delete: rows are only hidden until SaveData.
          Me.DeleteSelectedRecords(true)
      
          ' update UI of FormulaControls
          Me.SetFormulaControls()
        
      End If
      
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.RollBackTransaction(sender)
      Me.Page.ErrorOnPage = True
        
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
    Finally
      DbUtils.EndTransaction
    End Try
    End Sub
    
     
    Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 

    Try
    
        ' Write your custom table control Actions1 button Server Code here.
        ' 'sender' is the instance of the object that raised the event.
        ' 'args' holds the parameters of 'sender'.
        
    Catch ex As Exception
    
    ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    
    End Try

    End Sub
    
     
    Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs) 

    Try
    
        ' Write your custom table control Filters1 button Server Code here.
        ' 'sender' is the instance of the object that raised the event.
        ' 'args' holds the parameters of 'sender'.
        
    Catch ex As Exception
    
    ' Report the error message to the end user
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    
    End Try

    End Sub
    
        
    ' Generate the event handling functions for filter and search events.
        
    Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) 
        ' Example: "RoleID Desc" becomes "ROLEID DESC"; the last space-separated token "DESC"
        ' gives the direction, and the rest, "ROLEID", is matched to a column name without regard
        ' to case and replaced by its internal name.
        Dim selectedValue As String = Me.OrderSort1.SelectedValue.ToUpper
        Dim selectedAscDes As String() = Split(selectedValue)
        
        If selectedValue <> "" Then
          selectedValue = selectedValue.Replace(selectedAscDes(selectedAscDes.Length - 1),"").TrimEnd
          For Each col As BaseColumn In UserRoleTable.GetColumns()
            If col.Name.ToUpper = selectedValue Then
              selectedValue = col.InternalName.ToString()
            End If
          Next

        End If
        
        Dim item As OrderByItem
        item = Me.CurrentSortOrder.Find(UserRoleTable.GetColumnByName(selectedValue))
       
        If item Is Nothing Or Not Me.CurrentSortOrder.Items Is Nothing Then
          
          If UserRoleTable.GetColumnByName(selectedValue) Is Nothing Then
            ' Do Nothing
          Else
            Me.CurrentSortOrder.Reset
          End If
          
          ' A GeoOrderBy is replaced by a plain OrderBy before the column sort is added.
          If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.CurrentSortOrder = New OrderBy(True,False)
          End If

          ' Set the new sort order
          If ( selectedValue = "--PLEASE_SELECT--") then
           ' Do nothing.
          ElseIf UserRoleTable.GetColumnByName(selectedValue) Is Nothing Then
            ' Sorting by a formula column is not handled with pagination.  Items are sorted server side.
          Else
            ' "DESC" does not contain "ASC", so the Asc test cannot catch a descending value.
            If selectedAscDes(selectedAscDes.Length - 1).Contains("ASC") Then
              Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(selectedValue), OrderByItem.OrderDir.Asc)
            ElseIf selectedAscDes(selectedAscDes.Length - 1).Contains("DESC") Then
              Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(selectedValue), OrderByItem.OrderDir.Desc)
            End If
          End If
        End If
        
        ' set DataChanged to True so that the data will be refreshed from the database
        Me.DataChanged = True
        
    End Sub
    

    ' Property overload to retrieve the total number of records with no filters applied
      Public Property TotalRecords() As Integer
        Get
          ' Return the total number of records if not already set
          If (Me._TotalRecords < 0) Then
          
            ' Counts with the same join and where clause that LoadData uses.
            Me._TotalRecords = UserRoleTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            
          End If
          Return Me._TotalRecords
        End Get
        Set
          ' Also updates TotalPages; 25 records with PageSize 10 give 3. Skipped when PageSize is
          ' 0 so nothing is divided by zero.
          If Me.PageSize > 0 Then
        
            Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
      
        End If
          Me._TotalRecords = value
        End Set
      End Property
    
    ''' <summary>
    ''' -1 means not yet counted; the getter then queries.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    
   ' Property overload to retrieve the total number of pages with no filters applied (based on the PageSize and number of records)
      Public Property TotalPages() As Integer
        Get
          ' Return the total number of Pages if not already set
          If (Me._TotalPages < 0) Then
          
            Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / CDbl(Me.PageSize)))
          End If
          
          Return Me._TotalPages
          
        End Get
        Set
          Me._TotalPages = value
        
        End Set
      End Property
    
    ''' <summary>
    ''' -1 means not yet computed; the getter then derives it from TotalRecords.
    ''' </summary>
    Protected _TotalPages As Integer = -1
    '*** property to set DisplayLastPage attribute
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Protected  _DisplayLastPage  As Boolean

    ' Property to provide direct access to the table's current sort order.
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal value As OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property
    
    Private _CurrentSortOrder As OrderBy = Nothing

    ' Typed access to the table's data source.

    Public Shadows Property DataSource() As UserRoleRecord()
      Get
        Return DirectCast(Me._DataSource, UserRoleRecord())
      End Get
      Set(ByVal value As UserRoleRecord())
        Me._DataSource = value
      End Set
    End Property

        
    ' Generate the property to access the Actions1Button control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
      End Get
    End Property
    
        
    ' Generate the property to access the AddButton control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
        
    ' Generate the property to access the DeleteButton control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    
        
    ' Generate the property to access the Filters1Button control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
      End Get
    End Property
    
        
    ' Generate the property to access the OrderSort1 control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
      End Get
    End Property
    
        
    ' Generate the property to access the Pagination control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property Pagination() As IPaginationModern
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
      End Get
    End Property
    
        
    ' Generate the property to access the SortByLabel1 control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
      End Get
    End Property
    
        
    ' Generate the property to access the ToggleAll1 control.
    ' This property permits manipulation of the control by a user-defined class.
        
    Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
      Get
        Return DirectCast(Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    
  

        Public overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as boolean) As String
          Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
                ' A URL with "{" placeholders needs a selected row; without placeholders it is
                ' evaluated with rec Nothing.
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

   Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, includeSession as boolean) As String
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
                ' Only a False includeSession is passed on; True uses the overload's default.
                if (includeSession) then 
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
                End If
            End If
            Return url
        End Function

    
        Public Overridable Function GetSelectedRecordIndex() As Integer 
            Dim counter As Integer = 0
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return counter
                End If
                counter += 1
            Next
            ' Counts rows in GetRecordControls order; -1 when none is checked.
            Return -1
        End Function

        Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
            Dim selectedList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            ' With several rows checked, only the first is returned.
            Return selectedList(0)
          
        End Function

         
        Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()
        
            Dim recControl As UserRoleTableControlRow
            Dim selectedList As ArrayList = New ArrayList(25) 
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())
        End Function

        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
            Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            ' The exception reaches DeleteButton_Click, which shows it as an alert.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            Dim recCtl As UserRoleTableControlRow
            For Each recCtl In recList
                ' Deferred: rows are hidden and existing ids recorded, and SaveData does the
                ' delete. New rows are only hidden, so they vanish without a database call.
                ' Unchecking stops a hidden row from counting as selected later.
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then
                
                        Me.AddToDeletedRecordIds(recCtl)
                
                    End If
                    recCtl.Visible = False
        
                    recCtl.SelectRow1.Checked = False
        
                Else
        
                    recCtl.Delete()
        
                    ' Set DataChanged to True so that the data will be refreshed from the database
                    ' when the page is refreshed.
                    Me.DataChanged = True
                    ' ResetData makes the next load discard typed-in new rows.
                    Me.ResetData = True
                End If
            Next
        End Sub

        ' Create an array of UserRoleTableControlRow based on the contents of the UserRoleTableControlRepeater control.
           
        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
            Dim recList As New Generic.List(Of UserRoleTableControlRow)()
            ' Rows are found by id anywhere below this control, in control-tree order;
            ' GetSelectedRecordIndex counts in this order.
            Dim recControls() As System.Web.UI.Control = Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
            Dim recControl As UserRoleTableControlRow
            For Each recControl In recControls
                recList.Add(recControl)
            Next
            Return recList.ToArray()
        End Function


        Public ReadOnly Property Page() As BaseApplicationPage
      Get
        Return DirectCast(MyBase.Page, BaseApplicationPage)

      End Get
    End Property


    

#Region "User Methods"

#End Region

  
End Class

 
End Namespace
