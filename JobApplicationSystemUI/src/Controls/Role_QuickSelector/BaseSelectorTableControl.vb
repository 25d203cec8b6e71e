#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Text.RegularExpressions
Imports BaseClasses.Web.UI

#End Region

Namespace Controls.Role_QuickSelector

#Region "SelectorTableControl Class"

  '
  ' Base class for the RoleTableControl control on the Add-Role.aspx page.
  ' Do not put code here.
  '
  Public Class BaseSelectorTableControl
      Inherits JobApplicationSystem.UI.BaseApplicationTableControl

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      ' Setup the filter and search events.
      If Not Me.Page.IsPostBack Then
        Dim initialVal As String = ""
        If Me.InSession(Me.Search) Then
          initialVal = Me.GetFromSession(Me.Search)
        End If

        ' A stored value equal to the hint text, in either wording, is treated as no search.
        If StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
          initialVal = ""
        End If

        If initialVal <> "" Then
          Me.Search.Text = initialVal
        End If
      End If

      ' Control Initializations.
      ' Initialize the table's current sort order.
      If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New OrderBy(True, False)

        If Me.CurrentSortOrder.Items.Length = 0 Then
          ' Without a stored sort, rows are sorted ascending by the Formula or DFKA columns. The
          ' IndexField column is used when those give none. Very large string and password columns
          ' are never added.
          Dim columns As BaseClasses.Data.ColumnList = GetColumnListFromURLParameters(False, True)
          If (columns.Count() = 0) Then
            columns = GetColumnListFromURLParameters(True, False)
          End If

          For Each column As BaseClasses.Data.BaseColumn In columns
            If column.ColumnType.ToString() <> "Very_Large_String" AndAlso column.ColumnType.ToString() <> "Password" Then
              Me.CurrentSortOrder.Add(column, OrderByItem.OrderDir.Asc)
            End If
          Next
        End If
      End If

      ' Setup default pagination settings.
      Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
      ' Session values are parsed with CInt, so a non-numeric stored value throws here. The
      ' defaults are 10 rows and page 0.
      Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' This runs before the handlers are wired, so the search text and page path are in session
      ' for later AJAX calls.
      SaveControlsToSession_Ajax()

      ' Setup the pagination events.
      AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
      AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
      AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
      AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
      AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

      Dim url As String = ""
      url = ""

      ' Setup the button events.
      AddHandler Me.SearchButton.Click, AddressOf SearchButton_Click
      AddHandler Me.AddButton.Button.Click, AddressOf AddButton_Click
      AddHandler Me.ClearButton.Button.Click, AddressOf ClearButton_Click
      AddHandler Me.CommitButton.Button.Click, AddressOf CommitButton_Click

      ' Show the search hint text in the search box.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Search.ClientID & """);", True)
    End Sub

    '
    ' Read data from database. Returns an array of records that can be assigned
    ' to the DataSource table control property.
    '
    Public Overridable Sub LoadData()

      ' The WhereClause and the Joins are components of this select statement:
      '     SELECT [SelectColumns] FROM [Joins] WHERE [WhereClause] 
      '         GROUP BY {GroupBy} HAVING {Having}
      '         ORDER BY [OrderBy] 
      ' where [] are optional and {} are not allowed.
      '

      Try

        ' The CompoundFilter defines the list of joins.
        Dim join As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()

        ' If filters are added to this where clause, then modify the Page.GetFilterDescription
        ' method so that the page subtitle reflects these filters.
        Dim where As WhereClause = CreateWhereClause()
        ' A where clause that must not run gives an empty table with zero counts, and no query is
        ' sent. Pending new rows are still added.
        If Not where Is Nothing AndAlso Not where.RunQuery Then
          Dim list1 As New ArrayList(0)
          Me.DataSource = DirectCast(list1.ToArray(GetType(JobApplicationSystem.Business.RoleRecord)), JobApplicationSystem.Business.RoleRecord())
          AddNewRecords()
          _TotalRecords = 0
          _TotalPages = 0
          Return
        End If
        Dim orderBy As OrderBy = CreateOrderBy()

        Me.GetPageSize()
        Dim last As Integer
        If Me.DisplayLastPage Then
          ' Records are counted only when no total is cached (-1). The last page index is
          ' ceiling(records / PageSize) - 1: 23 records at 10 per page gives 3 pages and index 2.
          ' With 0 records this gives -1, which the check below lifts to 0.
          last = If(_TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
          last = CInt(Math.Ceiling(last / (PageSize)))
          PageIndex = last - 1
        End If
        ' [Comments] {Exclude the following if statement if you want negative page indexes}
        If (PageIndex < 0) Then
          PageIndex = 0
        End If

        ' [Comments] {Exclude the following if statement if you want negative page sizes}
        If PageSize < 1 Then
          PageSize = 1
        End If

        ' While rows are being added, the table is rebuilt from the existing row controls instead
        ' of the database, so unsaved edits survive. UIData is filled in the same order as
        ' DataSource, because DataBind pairs them by index.
        If (AddNewRecord > 0) Then

          Dim oldList As New ArrayList()

          For Each rc As SelectorTableControlRow In GetRecordControls()
            If Not rc.IsNewRecord Then
              rc.DataSource = rc.GetRecord()
              rc.GetUIData()
              oldList.Add(rc.DataSource)
              Me.UIData.Add(rc.PreservedUIData())
            End If
          Next

          Me.DataSource = CType(oldList.ToArray(GetType(JobApplicationSystem.Business.RoleRecord)), JobApplicationSystem.Business.RoleRecord())

        Else
          ' Read the records from the database
          Me.DataSource = Me.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End If

        ' An empty page, for example past the end after rows were deleted or the search narrowed,
        ' is retried once at the last page. The recursion stops because DisplayLastPage is already
        ' True on the second call.
        If DbUtils.GetCreatedRecords(DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
          Me.DisplayLastPage = True
          LoadData()
          Exit Sub
        End If

        ' Now add any new pending records.
        AddNewRecords()

      Catch ex As Exception
        Dim msg As String = ex.Message
        If (Not (ex.InnerException) Is Nothing) Then
          msg = msg & " InnerException: " & ex.InnerException.Message
        End If

        ' The new exception carries the inner exception of the caught one, not the caught
        ' exception itself, so its own stack trace is not kept.
        Throw New Exception(msg, ex.InnerException)
      End Try

    End Sub


    Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As JobApplicationSystem.Business.RoleRecord()

      Dim selectedList As New BaseClasses.Data.ColumnList()

      selectedList = GetColumnListFromURLParameters(True, True)

      ' Full records are read when no column subset is requested or when the subset includes the
      ' primary key. Otherwise only the listed columns are fetched.
      If selectedList.Count() = 0 OrElse selectedList.HasPrimaryKey() Then
        Return JobApplicationSystem.Business.BaseRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
      End If

      ' here, we handle the condition where we can specify a small list of columns to be used in the various list operations
      Dim table As JobApplicationSystem.Business.RoleTable = New JobApplicationSystem.Business.RoleTable()
      table.SelectedColumns.Clear()
      table.SelectedColumns.AddRange(selectedList)
      orderBy.ExpandForeignKeyColums = False
      Dim list As ArrayList = table.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
      Return DirectCast(list.ToArray(GetType(JobApplicationSystem.Business.RoleRecord)), JobApplicationSystem.Business.RoleRecord())
    End Function

    Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As WhereClause) As Integer

      Dim selectedList As New BaseClasses.Data.ColumnList()

      selectedList = GetColumnListFromURLParameters(True, True)

      ' This test must match the one in GetRecords, so the count and the paged rows come from the
      ' same kind of query.
      If selectedList.Count() = 0 OrElse selectedList.HasPrimaryKey() Then
        Return JobApplicationSystem.Business.BaseRoleTable.GetRecordCount(join, where)
      Else

        ' here, we handle the condition where we can specify a small list of columns to be used in the various list operations
        Dim table As JobApplicationSystem.Business.RoleTable = New JobApplicationSystem.Business.RoleTable()
        table.SelectedColumns.Clear()
        table.SelectedColumns.AddRange(selectedList)
        Return CInt(table.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))

      End If

    End Function

    Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As BaseClasses.Data.ColumnList
      Dim indexFieldName As String = ""
      Dim formulaText As String = ""
      Dim DFKAFilter As String = ""

      Dim selectedList As New BaseClasses.Data.ColumnList()

      ' The raw request value is checked for presence; only the decrypted value is used.
      If Not (String.IsNullOrEmpty(Page.Request("IndexField"))) Then
        indexFieldName = Page.GetDecryptedURLParameter("IndexField")
      End If

      If Not (String.IsNullOrEmpty(Page.Request("Formula"))) Then
        formulaText = Page.GetDecryptedURLParameter("Formula")
      End If

      If Not (String.IsNullOrEmpty(Page.Request("DFKA"))) Then
        DFKAFilter = Page.GetDecryptedURLParameter("DFKA")
      End If

      ' we want to make sure we include the fields included in Formula and DFKA parameters
      If includeIndexFieldParameter AndAlso indexFieldName <> "" Then
        Dim column As BaseClasses.Data.BaseColumn = JobApplicationSystem.Business.BaseRoleTable.GetColumnByName(indexFieldName)
        ' Names that do not resolve to a column are ignored, and each column is added only once.
        If column IsNot Nothing Then

          If (Not selectedList.Contains(column)) Then
            selectedList.Add(column)
          End If
        End If

      End If

      ' Formula takes precedence: DFKA columns are used only when no Formula is given.
      If includeFormulaAndDFKAParameter Then
        If formulaText <> "" Then
          Dim columnList As BaseClasses.Data.BaseColumn() = MiscUtils.GetFormulaFieldList(formulaText, JobApplicationSystem.Business.RoleTable.Instance.TableDefinition)
          For i As Integer = 0 To columnList.Length - 1
            Dim column As BaseClasses.Data.BaseColumn = columnList(i)
            If (Not column Is Nothing) AndAlso (Not selectedList.Contains(column)) Then
              selectedList.Add(column)
            End If
          Next i
        ElseIf DFKAFilter <> "" Then
          Dim column As BaseClasses.Data.BaseColumn = JobApplicationSystem.Business.BaseRoleTable.GetColumnByName(DFKAFilter)
          If column IsNot Nothing AndAlso Not selectedList.Contains(column) Then
            selectedList.Add(column)
          End If
        End If
      End If
      Return selectedList
    End Function

    Public Overrides Sub DataBind()
      ' The DataBind method binds the user interface controls to the values
      ' from the database record for each row in the table.  To do this, it calls the
      ' DataBind for each of the rows.
      MyBase.DataBind()

      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        Exit Sub
      End If

      ' The session copies of search, sort, paging and deleted ids are removed once data is bound.
      ' They carry state only until the next bind.
      Me.ClearControlsFromSession()

      ' Setup the pagination controls.
      BindPaginationControls()

      ' Bind the repeater with the list of records to expand the UI.
      Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
      If rep Is Nothing Then
        Exit Sub
      End If
      rep.DataSource = DataSource
      rep.DataBind()

      Dim index As Integer = 0
      For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
        ' Loop through all rows in the table, set its DataSource and call DataBind().
        Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)

        ' Repeater items and DataSource entries are paired by position. This relies on the
        ' repeater creating one item per record in DataSource order.
        recControl.DataSource = Me.DataSource(index)
        If Me.UIData.Count > index Then
          recControl.PreviousUIData = Me.UIData(index)
        End If
        recControl.DataBind()
        ' Rows marked for deferred deletion are still bound but hidden, so their controls remain
        ' for SaveData to delete.
        recControl.Visible = Not Me.InDeletedRecordIds(recControl)
        index += 1
      Next

      Me.SetSearch()

      ' The following code sets the client script associated with buttons.
      Me.SetFormulaControls()
      Me.SetSearchButton()
      Me.SetAddButton()
      Me.SetClearButton()
      Me.SetCommitButton()

      ' The Commit button is shown only in FieldFilterMultiSelection mode, and the Add button only
      ' in FieldValueSingleSelection mode.
      If Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then
        CommitButton.Visible = False
      End If
      If Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then
        AddButton.Visible = False
      End If
      Me.RegisterJSClearSelection()
      Me.RegisterJSCommitSelection()

    End Sub

    Public Overridable Sub SetFormulaControls()
    End Sub

    Public Overridable Sub RegisterPostback()

    End Sub

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.  Variables are in a dictionary, each variable name is serving as the key and 
    ''' its value is the Dictionary's value.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    ''' The string is formatted using the _format_ parameter if it is not null or empty 
    ''' and formatting has not been done by a Format function present inside the formula.
    ''' 'e' represents the Evaluator object, we pass this so that user defined functions can use
    ''' this object for nested formula evaluation.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.  Variables are in a dictionary, each variable name is serving as the key and 
    ''' its value is the Dictionary's value.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    ''' The string is formatted using the _format_ parameter if it is not null or empty 
    ''' and formatting has not been done by a Format function present inside the formula.
    ''' 'e' represents the Evaluator object, we pass this so that user defined functions can use
    ''' this object for nested formula evaluation.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If

      ' A passed-in evaluator loses its earlier variables here, and only the supplied ones are
      ' set.
      e.Variables.Clear()

      If (Not variables Is Nothing) Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If

      e.DataSource = dataSourceForEvaluate
      e.CallingControl = Me

      Dim o As Object = e.Evaluate(formula)

      ' A formula that yields Nothing gives an empty string, never Nothing.
      If (o Is Nothing) Then
        Return ""
      End If

      ' If the 'format' parameter is filled then
      ' we have to format the result unless a 'Format(' function
      ' is present in the formula.
      If (Not String.IsNullOrEmpty(format)) Then
        ' The "Format(" test is case-sensitive. A formula written with "format(" still has the
        ' format applied on top.
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
        End If
      End If

      Return o.ToString()
    End Function

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.  Variables are in a dictionary, each variable name is serving as the key and 
    ''' its value is the Dictionary's value.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    ''' The string is formatted using the _format_ parameter if it is not null or empty 
    ''' and formatting has not been done by a Format function present inside the formula.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.  Variables are in a dictionary, each variable name is serving as the key and 
    ''' its value is the Dictionary's value.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    ''' The string is formatted using the _format_ parameter if it is not null or empty 
    ''' and formatting has not been done by a Format function present inside the formula.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    ''' <summary>
    ''' Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.
    ''' The string is formatted using the _format_ parameter if it is not null or empty 
    ''' and formatting has not been done by a Format function present inside the formula.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.  Variables are in a dictionary, each variable name is serving as the key and 
    ''' its value is the Dictionary's value.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    ''' 'e' represents the Evaluator object, we pass this so that user defined functions can use
    ''' this object for nested formula evaluation.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function


    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.
    ''' 'DataSourceForEvaluate' represents the record to be used as the DataSource for evaluating field names
    ''' in the formula.  If fields are not expected to be present in the formula then DataSourceForEvaluate
    ''' should be passed as null.
    '''  </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.
    ''' <param name="formula">The formula that needs to be evaluated.</param>
    ''' <param name="includeDS">Passed on to the full overload of EvaluateFormula.</param>
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    ''' <summary>
    '''  Returns a string which represents the Formula that was passed in evaluated as required in the
    ''' the context of this control.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Sub ResetControl()
      ' The sort order is restored from session or reset to the default, and paging returns to the
      ' first page.
      Me.CurrentSortOrder.Reset()

      ' restore the SortOrder
      If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
      Else
        Me.CurrentSortOrder = New OrderBy(True, False)
      End If

      ' return to the first page
      Me.PageIndex = 0

    End Sub

    Public Overridable Sub ResetPageControl()

      ' return to the first page
      Me.PageIndex = 0

    End Sub

    Protected Overridable Sub BindPaginationControls()
      ' Setup the pagination controls.

      ' Bind the buttons for SelectorTableControl pagination.

      If DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
        ' The page number shown is one-based, and 0 means no records.
        Me.Pagination.CurrentPage.Text = (PageIndex + 1).ToString()
      Else
        Me.Pagination.CurrentPage.Text = "0"
      End If
      Me.Pagination.PageSize.Text = Me.PageSize.ToString()


      ' FirstPage button
      Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

      ' LastPage button
      If _TotalPages < 0 Then
        Me.Pagination.LastPage.Enabled = True
      ElseIf _TotalPages = 0 Then
        Me.Pagination.LastPage.Enabled = False
      Else
        Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If
      ' Next Page Button
      If _TotalPages < 0 Then
        Me.Pagination.NextPage.Enabled = True
      ElseIf _TotalPages = 0 Then
        Me.Pagination.NextPage.Enabled = False
      Else
        Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
      End If
      ' Previous Page Button
      Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

    End Sub

    Public Overridable Sub SaveData()
      ' For each row - if the row is in the deleted records list, delete it.
      ' Database records are not actually deleted until SaveData gets called on the table.
      ' Call Delete() for each of the deleted records.
      ' Iterate pending deletes
      For Each rc As SelectorTableControlRow In GetRecordControls()
        ' A deleted row is removed and never saved, even if it is visible.
        If InDeletedRecordIds(rc) Then
          rc.Delete()
        Else
          ' Test to see if the row is visible before saving the data.  
          ' For example, the row may not be visible because the user does not have permission to see the record.
          If rc.Visible Then
            rc.SaveData()
          End If
        End If
      Next

      ' These flags make PreRender reload from the database and make AddNewRecords drop pending
      ' new rows.
      Me.DataChanged = True
      Me.ResetData = True

      For Each rc As SelectorTableControlRow In GetRecordControls()
        ' Saved rows are no longer new, so later adds or deletes treat them as existing records.
        rc.IsNewRecord = False
      Next
      ' Deletions are done, so the pending id list starts empty.
      Me.DeletedRecordIds = Nothing

    End Sub

#End Region

#Region " Helper Functions "

    Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter

      Dim join As New BaseClasses.Data.CompoundFilter()

      Return join

    End Function

    Public Overridable Function CreateOrderBy() As OrderBy
      Return Me.CurrentSortOrder
    End Function

    Public Overridable Overloads Function CreateWhereClause() As WhereClause
      ' The shared table instance's InnerFilter is cleared before every query build, so no filter
      ' from an earlier query carries over.
      JobApplicationSystem.Business.RoleTable.Instance.InnerFilter = Nothing

      Dim wc As New WhereClause()
      Dim whereClauseAdded As Boolean = False

      ' Search.Text itself is rewritten here, so the trimmed text is what later reads and the
      ' rendered box see.
      If MiscUtils.IsValueSelected(Search) Then

        ' if the text is the search hint, then search for ""
        If Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
          Search.Text = ""
        ElseIf Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
          Search.Text = ""
        Else
          'cut off the first "...", for example, if input is "...abc", then search "abc"       
          If Search.Text.StartsWith("...") Then
            Search.Text = Search.Text.Substring(3, Search.Text.Length - 3)
          End If

          'cut off the last "..." and search until the last whitespace,
          'for example, if input is "ab cd...", then search "ab"
          If Search.Text.EndsWith("...") Then
            Search.Text = Search.Text.Substring(0, Search.Text.Length - 3)
            Dim i As Integer = Search.Text.Length - 1
            Do While i > 0 AndAlso Not Char.IsWhiteSpace(Search.Text.Chars(i))
              i -= 1
            Loop
            If i > 0 Then
              Search.Text = Search.Text.Substring(0, i)
            End If
          End If
        End If

        Dim searchString As String = MiscUtils.GetSelectedValue(Search, GetFromSession(Search))
        If MiscUtils.IsValueSelected(Search) Then

          ' This where clause is used to limit the rows selected by the user.
          Dim searchWhereClause As New WhereClause()
          Dim columns As BaseClasses.Data.ColumnList = GetColumnListFromURLParameters(False, True)
          If (columns.Count() = 0) Then
            columns = GetColumnListFromURLParameters(True, False)
          End If

          For Each column As BaseClasses.Data.BaseColumn In columns
            ' Each column is matched with Contains and the matches are OR'ed together. The group
            ' is then AND'ed with the other conditions.
            searchWhereClause.iOR(column, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Search, GetFromSession(Search)), True, False)
          Next

          wc.iAND(searchWhereClause)

        End If

      End If

      ' dependOnVal only has to be present; an empty value still filters on equality. A column
      ' name that does not resolve adds no filter.
      If Not String.IsNullOrEmpty(Page.Request("dependOnField")) AndAlso Page.Request("dependOnVal") IsNot Nothing Then
        Dim column As BaseClasses.Data.BaseColumn = JobApplicationSystem.Business.BaseRoleTable.GetColumnByName(Page.GetDecryptedURLParameter("dependOnField"))
        If column IsNot Nothing Then

          Dim wc_dependOn As New WhereClause(column, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, Page.GetDecryptedURLParameter("dependOnVal"))
          wc.iAND(wc_dependOn)
        End If
      End If

      Return wc
    End Function

    Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      JobApplicationSystem.Business.RoleTable.Instance.InnerFilter = Nothing

      Dim wc As New WhereClause()
      Dim whereClauseAdded As Boolean = False
      Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))

      ' This overload serves the type-ahead list and filters only when the caller names the
      ' "Search" control.
      If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search" Then
        Dim sText As String = searchText

        'cut off the first "...", for example, if input is "...abc", then search "abc"
        If searchText.StartsWith("...") Then
          sText = searchText.Substring(3, searchText.Length - 3)
        End If

        'cut off the last "..."
        If sText.EndsWith("...") Then
          sText = sText.Substring(0, sText.Length - 3)
          Dim i As Integer = sText.Length - 1
          Do While i > 0 AndAlso Not Char.IsWhiteSpace(sText.Chars(i))
            i -= 1
          Loop
          If i > 0 Then
            sText = sText.Substring(0, i)
          End If
        End If

        ' Leading and trailing blanks are dropped, so whitespace-only input adds no search
        ' condition.
        sText = sText.Trim()


        If MiscUtils.IsValueSelected(sText) Then

          ' This where clause is used to limit the rows selected by the user.
          Dim searchWhereClause As New WhereClause()


          ' In word-start mode a value matches if it starts with the text or contains it right
          ' after the separator string.
          If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
            Dim columns As BaseClasses.Data.ColumnList = GetColumnListFromURLParameters(False, True)
            If (columns.Count() = 0) Then
              columns = GetColumnListFromURLParameters(True, False)
            End If

            For Each column As BaseClasses.Data.BaseColumn In columns
              searchWhereClause.iOR(column, BaseClasses.Data.BaseFilter.ComparisonOperator.Starts_With, sText, True, False)
              searchWhereClause.iOR(column, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & sText, True, False)
            Next

          Else

            Dim columns As BaseClasses.Data.ColumnList = GetColumnListFromURLParameters(False, True)
            If (columns.Count() = 0) Then
              columns = GetColumnListFromURLParameters(True, False)
            End If

            For Each column As BaseClasses.Data.BaseColumn In columns
              searchWhereClause.iOR(column, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, sText, True, False)
            Next

          End If
          wc.iAND(searchWhereClause)

        End If
      End If

      Return wc
    End Function

    ' Get the list of distinct Search strings as suggestions.
    Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As String, ByVal count As Integer) As String()

      Dim match As New System.Collections.ArrayList()

      ' Create a WhereClause and Join Filter to query the database based on
      ' what the user has entered into the text box.
      Dim join As BaseClasses.Data.CompoundFilter = CreateCompoundJoinFilter()


      Dim lst As New System.Collections.ArrayList()
      ' A count of 0 means the default of 10 suggestions.
      If (count = 0) Then
        count = 10
      End If
      Dim where As WhereClause = Me.CreateWhereClause(prefixText, "Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")
      Dim items As JobApplicationSystem.Business.RoleRecord() = JobApplicationSystem.Business.BaseRoleTable.GetRecords(join, where, Nothing, 0, count, count)
      Dim itemValue As JobApplicationSystem.Business.RoleRecord = Nothing
      Dim itemAsString As String = ""

      ' Iterate through the elements and prepare an Array of strings to be returned.
      For Each itemValue In items
        If (lst.Count >= count) Then
          Exit For
        End If
      Next

      lst.Sort()
      ' With no suggestions, Dim ret(-1) gives a zero-length array, not Nothing.
      Dim ret(lst.Count - 1) As String
      System.Array.Copy(lst.ToArray, ret, lst.Count)
      Return ret

    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
      Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

      If (stripHTML) Then
        prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
      End If

      ' Returns True if a suggestion was added, False otherwise
      Dim indexOfSearchString As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim added As Boolean
      Dim wordBoundary As String = ""
      Dim li As Integer
      Dim NewLine As Integer
      Dim prefixIndex As Integer
      Dim match As Boolean = False
      added = False


      'Split the search string and the result using the word separators i.e. space, underscore
      ' If the search string is present in the result then to display the prefixtext as found we
      'make sure that the split result begins with prefix string
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not indexOfSearchString = 0 Then

        Dim wordSeparators As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If wordSeparators.IsMatch(resultItem) Then
          indexOfSearchString = wordSeparators.Match(resultItem).Index
          match = True
        End If

        If indexOfSearchString >= 0 AndAlso Not resultItem.Chars(indexOfSearchString).ToString() = " " Then
          Dim wordSeparatorsFirst As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If wordSeparatorsFirst.IsMatch(resultItem) Then
            indexOfSearchString = wordSeparatorsFirst.Match(resultItem).Index
            match = True
          End If
        End If
      End If

      ' If the search is anywhere or the display match text as at beginning of match string then
      ' To display the prefix text as found it begins with the first instance of a string
      ' beginning with the search string entered by the user.
      If indexOfSearchString = 0 Or match = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          Dim wordSeparatorsFirst As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If wordSeparatorsFirst.IsMatch(resultItem) Then
              indexOfSearchString = wordSeparatorsFirst.Match(resultItem).Index
              match = True
            End If

          End If
          If Len(resultItem) - indexOfSearchString <= columnLength Then 'Display text ends at last word
            If indexOfSearchString = 0 Then
              wordBoundary = resultItem
            Else
              wordBoundary = resultItem.Substring(indexOfSearchString)
            End If
          Else
            wordBoundary = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSearchString, indexOfSearchString + columnLength, StringUtils.Direction.Forward)
          End If

          ' To display the prefix text appear in the middle of the match string
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' CInt rounds half to even, so a column length of 25 gives 12 and 27 gives 14.
          Dim halfColumnLength As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then 'If Entire string can fit display the complete result string
            wordBoundary = resultItem

            'This condition handles only if result string cannot be shown completely from the point where search string begins.
            'Display text begins at last word of the result.
          ElseIf indexOfSearchString + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - indexOfSearchString < halfColumnLength Then

            wordBoundary = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
          ElseIf indexOfSearchString <= halfColumnLength Then
            wordBoundary = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
          Else
            ' Otherwise the window is centred on the match: it starts half a column length before
            ' it and spans columnLength characters.
            wordBoundary = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSearchString - halfColumnLength, indexOfSearchString - halfColumnLength + columnLength, StringUtils.Direction.Both)
          End If

          ' Display the prefix text as match when prefix text is at the end of the match string
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          ' In end mode the display runs up to the first whitespace after the matched text, or to
          ' the end of the text if there is none.
          Dim wordSeparatorsFirst As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfSearchString, 0), System.StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfSearchString + 1) Else endOfMatch = indexOfSearchString + 1
          If wordSeparatorsFirst.IsMatch(resultItem, endOfMatch) Then
            indexOfSearchString = wordSeparatorsFirst.Match(resultItem, endOfMatch).Index
          Else
            indexOfSearchString = resultItem.Length
          End If

          If Not (indexOfSearchString <= Len(resultItem)) Then
            indexOfSearchString = Len(resultItem)
          End If
          ' If that end point is within columnLength, the text is shown from its start. Otherwise
          ' only the last columnLength characters before it are shown.
          If (indexOfSearchString <= columnLength) Then
            wordBoundary = resultItem.Substring(0, indexOfSearchString)
          Else
            'Display text should begin at last word
            wordBoundary = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSearchString - columnLength, indexOfSearchString, StringUtils.Direction.Backward)
          End If
        End If
        ' The prefix must appear inside the chosen window. If it was cut off, no suggestion is
        ' added.
        prefixIndex = wordBoundary.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
        If prefixIndex < 0 Then
          Return False
        End If
        Dim r2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        li = -1
        ' The text is cut at the first line break after the prefix, so only the prefix's own line
        ' is kept.
        If r2.IsMatch(wordBoundary, prefixIndex) Then
          li = r2.Match(wordBoundary, prefixIndex).Index
        End If
        If li > -1 Then
          wordBoundary = wordBoundary.Substring(0, li)
        End If

        ' Searching right to left from the prefix finds the last line break before it. Only the
        ' text after that break is kept.
        Dim r As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
        NewLine = -1
        If r.IsMatch(wordBoundary, prefixIndex) Then
          NewLine = r.Match(wordBoundary, prefixIndex).Index
        End If

        If NewLine > -1 Then
          wordBoundary = wordBoundary.Substring(NewLine + r.Match(wordBoundary, prefixIndex).Length)
        End If

        ' Empty and already-listed texts are not added, so the list holds no duplicates.
        If Not String.IsNullOrEmpty(wordBoundary) AndAlso Not resultList.Contains(wordBoundary) Then
          resultList.Add(wordBoundary)
          added = True
        End If

      End If

      Return added
    End Function

    Protected Overridable Sub GetPageSize()
      ' Retrieve pagesize
      If Me.Pagination.PageSize.Text.Trim() <> "" Then
        Try
        Catch ex As Exception
          ' Leave PageSize unchanged.
        End Try
      End If

    End Sub

    Protected Overridable Sub AddNewRecords()

      Dim newRecordList As ArrayList = New ArrayList()
      Dim newUidata As New List(Of Hashtable)

      ' Loop though all the record controls and if the record control 
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then

        Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If rep Is Nothing Then
          Return
        End If

        For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
          ' Loop through all rows in the table and collect the new records.
          Dim recControl As SelectorTableControlRow = DirectCast(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)

          If recControl.Visible AndAlso recControl.IsNewRecord() Then
            ' A fresh record stands in for each unsaved row. Its entered values come back through
            ' the preserved UI data, not through the record.
            Dim rec As New JobApplicationSystem.Business.RoleRecord()
            newUidata.Add(recControl.PreservedUIData())
            newRecordList.Add(rec)
          End If
        Next
      End If

      ' Add any new record to the list.

      For index As Integer = 1 To Me.AddNewRecord
        ' Each requested blank row is inserted at the front. The new rows therefore precede the
        ' collected ones, and both precede the database rows.
        newRecordList.Insert(0, New JobApplicationSystem.Business.RoleRecord())
        newUidata.Insert(0, New Hashtable())
      Next
      ' The counter is reset so the blank rows are added only once per request.
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.            
      If newRecordList.Count > 0 Then
        Dim finalList As ArrayList = New ArrayList(Me.DataSource)
        finalList.InsertRange(0, newRecordList)

        Me.DataSource = DirectCast(finalList.ToArray(GetType(JobApplicationSystem.Business.RoleRecord)), JobApplicationSystem.Business.RoleRecord())
      End If

      ' Add the existing UI data
      If newUidata.Count > 0 Then
        ' UI data is inserted at the front in the same order as the records, keeping UIData
        ' index-aligned with DataSource for DataBind.
        Me.UIData.InsertRange(0, newUidata)
      End If

    End Sub

    Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
      ' save the primary key of the record being marked for delete.
      If rec.IsNewRecord Then
        Return
      End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim() <> "" Then
        Me.DeletedRecordIds &= ","
      End If
      ' Ids are stored as a comma list of bracketed values, for example "[3],[17]".
      Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub

    Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean

      If (Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim() = "") Then
        Return False
      End If

      ' The brackets make the substring test exact per id, so "[1]" does not match inside "[12]".
      Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    ''' <summary>
    ''' Gets or sets the deleted record ids.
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

    Public Overridable Sub SetSearch()
      ' The hint text and the Search_Input/Search_InputHint classes are swapped on the client,
      ' matching the server-side hint checks.
      Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
      Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
    End Sub


#End Region

#Region "Preprocess, Load, Init, PreRender, PreRender complete and Unload methods"

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        DbUtils.StartTransaction()

        Me.RegisterPostback()

        ' Data is reloaded only on refresh, after a change, or on reset, and never after a handler
        ' flagged an error. A failure here becomes a client alert, and the transaction is ended
        ' either way.
        If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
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

      SaveToSession(Me.Search, Me.Search.Text)

      ' Only a GeoOrderBy sort order is written to session. Other sort orders are carried through
      ' view state alone.
      If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
        SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
      End If
      SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
      SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

      SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

    End Sub

    ' Saves the search text for AJAX requests.
    Protected Sub SaveControlsToSession_Ajax()
      ' The search text is stored under a separate key from the one used for full postbacks.
      SaveToSession("Search_Ajax", Me.Search.Text)
      System.Web.HttpContext.Current.Session.Item("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

      RemoveFromSession(Me.Search)
      RemoveFromSession(Me, "Order_By")
      RemoveFromSession(Me, "Page_Index")
      RemoveFromSession(Me, "Page_Size")
      RemoveFromSession(Me, "DeletedRecordIds")

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)

      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        CurrentSortOrder = OrderBy.FromXmlString(orderByStr)
      Else
        ' Without a stored sort order, a new default sort order replaces whatever Control_Init
        ' set.
        CurrentSortOrder = New OrderBy(True, False)
      End If

      Dim pagination As System.Web.UI.Control = Me.FindControl("Pagination")
      Dim styleName As String = ""

      If pagination IsNot Nothing Then
        Dim summary As System.Web.UI.Control = pagination.FindControl("_Summary")
        If summary IsNot Nothing Then
          If DirectCast(summary, TextBox).Text.Equals("Infinite Pagination") Then
            styleName = "Infinite Pagination"
          End If
          If DirectCast(summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
            styleName = "Infinite Pagination Mobile"
          End If
        End If
      End If

      Dim pageIndexStr As String
      ' For "Infinite Pagination" the page index is never restored from view state. For the mobile
      ' style it is reset to 0 unless the query string contains "InfiIframe".
      If Not styleName.Equals("Infinite Pagination") Then
        If Not Page.ClientQueryString.Contains("InfiIframe") Then
          If styleName.Equals("Infinite Pagination Mobile") Then
            ViewState("Page_Index") = 0
          End If
        End If
        ' SaveViewState stores the page index as an Integer. CType converts it back to a string
        ' before CInt.
        pageIndexStr = CType(ViewState("Page_Index"), String)
        If pageIndexStr IsNot Nothing Then
          PageIndex = CInt(pageIndexStr)
        End If
      End If
      Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
      If pageSizeStr IsNot Nothing Then
        PageSize = CInt(pageSizeStr)
      End If


      DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

    End Sub

    Protected Overrides Function SaveViewState() As Object
      ' The sort order is written before the base call, so it is part of the view state the base
      ' returns.
      If Me.CurrentSortOrder IsNot Nothing Then
        Me.ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
      End If

      ViewState("Page_Index") = PageIndex
      ViewState("Page_Size") = PageSize

      ViewState("DeletedRecordIds") = Me.DeletedRecordIds

      Return MyBase.SaveViewState()
    End Function

#End Region

#Region " Methods to set the client side click handlers "


    Public Overridable Sub SetSearchButton()
      ' The following code registers the client click event for the SearchButton button 
      ' control, so that its associated validation controls will be executed when it is clicked.
      ' To add your own client side script, overriding this method is preferred.

    End Sub

    Public Overridable Sub SetAddButton()
      ' The following code registers the client click event for the AddButton button 
      ' control, so that its associated validation controls will be executed when it is clicked.
      ' To add your own client side script, overriding this method is preferred.

    End Sub

    Public Overridable Sub SetClearButton()
      ' The following code registers the client click event for the ClearButton button 
      ' control, so that its associated validation controls will be executed when it is clicked.
      ' To add your own client side script, overriding this method is preferred.

    End Sub


    Public Overridable Sub SetCommitButton()
      ' The following code registers the client click event for the CommitButton button 
      ' control, so that its associated validation controls will be executed when it is clicked.
      ' To add your own client side script, overriding this method is preferred.

    End Sub


#End Region

#Region " Control Event Handlers "


    '
    ' This event handler is invoked when the FirstPage button is clicked
    '
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try

        Me.PageIndex = 0
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the LastPage button is clicked
    '
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Me.DisplayLastPage = True
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the NextPage button is clicked
    '
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try

        Me.PageIndex = Me.PageIndex + 1
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the PageSizeButton button is clicked
    '
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try
        Me.DataChanged = True

        Me.PageSize = Pagination.GetCurrentPageSize()
        ' The typed page number is one-based. Text that is not a number throws and is shown as an
        ' alert, and "0" gives -1, which LoadData lifts to 0.
        Me.PageIndex = Int32.Parse(Pagination.CurrentPage.Text) - 1

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the PreviousPage button is clicked
    '
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try

        ' Nothing changes and no reload is requested on the first page.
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

    '
    ' This event handler is invoked when the SearchButton button is clicked
    '
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Me.DataChanged = True

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the AddButton button is clicked
    '
    Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)

      Dim redirectUrl As String = "../Role/Add-Role.aspx?TabVisible=False&SaveAndNewVisible=False"

      If Not (Page.Request("RedirectStyle") = "") Then
        redirectUrl &= "&RedirectStyle=" & Page.Request("RedirectStyle")
      End If

      ' ****************
      ' * START-TRANSACTION
      ' ****************

      Dim passedSecurityCheck As Boolean = True

      Dim tableName As String = ""
      Try
        DbUtils.StartTransaction()
        ' The control expands expressions first, then the page.
        redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", True)
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)

        ' Target, IndexField, Formula and DFKA are passed through as received, so the add page
        ' gets the same selector parameters.
        Dim URLparamNames() As String = "Target,IndexField,Formula,DFKA".Split(","c)
        Dim paramValues As String = ""
        If URLparamNames.Length > 0 Then
          For Each paramName As String In URLparamNames
            If Page.Request(paramName) <> "" Then
              paramValues &= "&" & paramName & "=" & Page.Request(paramName)
            End If
          Next
          ' The leading "&" is removed so the first value joins with whichever of "?" or "&" the
          ' URL needs.
          paramValues = paramValues.TrimStart("&"c)
          If redirectUrl.Contains("?") Then
            redirectUrl &= "&" & paramValues
          Else
            redirectUrl &= "?" & paramValues
          End If

        End If

      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        passedSecurityCheck = False

        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try

      ' ****************
      ' * END-TRANSACTION
      ' ****************

      If passedSecurityCheck Then
        ' The redirect is outside the try block. The abort that Response.Redirect raises therefore
        ' cannot reach the catch and be reported as an error.
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(redirectUrl)
      End If

    End Sub

    '
    ' This event handler is invoked when the ClearButton button is clicked
    '
    Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    '
    ' This event handler is invoked when the CommitButton button is clicked
    '
    Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs)
      Try

      Catch ex As Exception
        Me.Page.ErrorOnPage = True

        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

#End Region

#Region "Properties"


    ' TotalRecords
    Public Property TotalRecords() As Integer
      Get
        ' -1 marks the count as not yet known. It is then fetched once with the base table count,
        ' not the overridable GetRecordCount.
        If (_TotalRecords < 0) Then
          _TotalRecords = JobApplicationSystem.Business.BaseRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
        End If
        Return _TotalRecords
      End Get
      Set(ByVal value As Integer)
        ' Setting the total also fixes the page count: 23 records at 10 per page gives 3.
        If PageSize > 0 Then
          Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
        End If

        _TotalRecords = value
      End Set
    End Property
    ''' <summary>
    ''' -1 means not counted yet. LoadData sets 0 when the query is skipped.
    ''' </summary>
    Protected _TotalRecords As Integer = -1

    ' TotalPages
    Public Property TotalPages() As Integer
      Get
        If (_TotalPages < 0) Then
          ' An unknown page count is derived from TotalRecords, which may run the count query.
          Me.TotalPages = CInt(Math.Ceiling(TotalRecords / PageSize))
        End If
        Return _TotalPages
      End Get
      Set(ByVal value As Integer)
        _TotalPages = value
      End Set
    End Property
    Protected _TotalPages As Integer = -1

    ' DisplayLastPage
    ' When set to True, LoadData moves the PageIndex to the last page.
    Public Property DisplayLastPage() As Boolean
      Get
        Return _DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        _DisplayLastPage = value
      End Set
    End Property
    Protected _DisplayLastPage As Boolean


    ' Sort Order property

    Public Property CurrentSortOrder() As OrderBy
      Get
        Return _CurrentSortOrder
      End Get
      Set(ByVal value As OrderBy)
        _CurrentSortOrder = value
      End Set
    End Property
    Private _CurrentSortOrder As OrderBy = Nothing

    ' DataSource

    Public Property DataSource() As JobApplicationSystem.Business.RoleRecord()
      Get
        Return CType(Me._DataSource, JobApplicationSystem.Business.RoleRecord())
      End Get
      Set(ByVal value() As JobApplicationSystem.Business.RoleRecord)
        Me._DataSource = value
      End Set
    End Property

    ' Add button
    Public ReadOnly Property AddButton() As IThemeButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
      End Get
    End Property

    ' Clear button
    Public ReadOnly Property ClearButton() As IThemeButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
      End Get
    End Property

    ' Commit button
    Public ReadOnly Property CommitButton() As IThemeButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
      End Get
    End Property

    ' Returns an object of type JobApplicationSystem.UI.IPaginationModern
    Public ReadOnly Property Pagination() As IPaginationModern
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
      End Get
    End Property

    Public ReadOnly Property Search() As TextBox
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Search"), TextBox)
      End Get
    End Property

    Public ReadOnly Property SearchButton() As ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), ImageButton)
      End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' For the current record, pass the field values as URL parameters.
    ''' </summary>
    ''' <param name="url"></param>
    ''' <param name="arg"></param>
    ''' <returns></returns>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
        ' In this class GetSelectedRecordControl always returns Nothing. A URL with "{" that needs
        ' this control therefore raises the error unless a subclass supplies a row.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As JobApplicationSystem.Business.RoleRecord = Nothing
        If recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return url
    End Function

    ''' <summary>
    ''' For the current record, pass the field values as URL parameters.
    ''' </summary>
    ''' <param name="url"></param>
    ''' <param name="arg"></param>
    ''' <returns></returns>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As JobApplicationSystem.Business.RoleRecord = Nothing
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

    Public Overridable Function GetSelectedRecordControl() As SelectorTableControlRow
      Return Nothing
    End Function

    Public Overridable Function GetSelectedRecordControls() As SelectorTableControlRow()
      Return CType(New ArrayList().ToArray(GetType(SelectorTableControlRow)), SelectorTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      Dim recList As SelectorTableControlRow() = Me.GetSelectedRecordControls()
      ' The base GetSelectedRecordControls returns an empty array, so this throws unless a
      ' subclass returns rows.
      If recList.Length = 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      For Each recCtl As SelectorTableControlRow In recList
        ' With deferDeletion set, existing rows are only recorded and hidden. The database delete
        ' waits for SaveData.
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

    Public Overridable Function GetRecordControls() As SelectorTableControlRow()

      Dim recList As New List(Of SelectorTableControlRow)()
      Dim recControls() As Control = MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")

      ' Each control found under this name must be a SelectorTableControlRow, or the loop's cast
      ' fails.
      For Each ctl As SelectorTableControlRow In recControls
        recList.Add(ctl)
      Next

      Return recList.ToArray()
    End Function
#End Region

#Region "Helper Properties"

    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
      Get
        Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
      End Get
    End Property

#End Region

#Region "Dependency Related Properties"
    Private _QuickSelectorDisplayText As Dictionary(Of Integer, String)

    Public Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String
      ' The display texts are built once per control instance from the DataSource as it stands at
      ' the first call. Call this only after LoadData and AddNewRecords have settled the
      ' DataSource, or later rows get stale or missing entries.
      If _QuickSelectorDisplayText Is Nothing Then
        _QuickSelectorDisplayText = New Dictionary(Of Integer, String)()

        Dim currentColValue As String = ""
        Dim duplicates As New List(Of String)()
        Dim finalDisplayTextValues As New Dictionary(Of Integer, String)()
        For index As Integer = 0 To Me.DataSource.Length - 1
          Dim rec As BaseClasses.Data.BaseRecord = Me.DataSource(index)
          currentColValue = ""

          If Page.Request("Formula") <> "" Then
            currentColValue = BaseFormulaUtilsGEN.EvaluateFormula(Page.GetDecryptedURLParameter("Formula"), rec)
          ElseIf Page.Request("DFKA") <> "" Then
            Dim col As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("DFKA"))
            currentColValue = rec.GetValue(col).ToString()
          End If

          ' An empty Formula or DFKA result falls back to the IndexField value. Formula wins over
          ' DFKA when both are present.
          If currentColValue = "" AndAlso Page.Request("IndexField") <> "" Then
            Dim col As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))
            currentColValue = rec.GetValue(col).ToString()
          End If


          _QuickSelectorDisplayText.Add(index, currentColValue)

          ' With an IndexField, a repeated display text is made unique by appending each clashing
          ' row's index value. Two rows showing "Manager" with keys 4 and 9 become "Manager (4)"
          ' and "Manager (9)". The first row is included because the inner loop revisits every
          ' earlier entry.
          If Page.Request("IndexField") <> "" Then
            If duplicates.Contains(currentColValue) Then

              For Each kvp As KeyValuePair(Of Integer, String) In _QuickSelectorDisplayText
                If kvp.Value = currentColValue Then
                  Dim col As BaseColumn = rec.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))
                  Dim primaryKeyText As String = DirectCast(Me.DataSource(kvp.Key), PrimaryKeyRecord).GetValue(col).ToString()

                  If primaryKeyText <> "" Then
                    If finalDisplayTextValues.ContainsKey(kvp.Key) Then
                      finalDisplayTextValues(kvp.Key) = kvp.Value & " (" & primaryKeyText & ")"
                    Else
                      finalDisplayTextValues.Add(kvp.Key, kvp.Value & " (" & primaryKeyText & ")")
                    End If
                  End If
                End If
              Next


            Else
              duplicates.Add(currentColValue)
            End If
          End If
        Next

        ' The suffixed texts are applied only after all rows are scanned, so duplicate detection
        ' always compares the plain values.
        For Each kvp As KeyValuePair(Of Integer, String) In finalDisplayTextValues
          _QuickSelectorDisplayText(kvp.Key) = kvp.Value
        Next
      End If
      Dim selectedRowNumber As Integer = 0
      For index As Integer = 0 To Me.DataSource.Length - 1

        If Me.DataSource(index) Is row.DataSource Then
          selectedRowNumber = index
        End If
      Next

      ' Rows are matched by reference to the record object, not by value. A row whose DataSource
      ' is not in this control's DataSource gets the text of row 0.
      Return _QuickSelectorDisplayText(selectedRowNumber)

    End Function

#End Region

  End Class


#End Region    ' End of SelectorTableControl Class

End Namespace
