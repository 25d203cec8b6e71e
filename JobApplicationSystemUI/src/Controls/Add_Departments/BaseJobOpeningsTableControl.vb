#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Utils.StringUtils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

Namespace Controls.Add_Departments


#Region "Section 1: Do not modify this section."

Public Class BaseJobOpeningsTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        ''' <summary>
        ''' Lets data source code call back into this control's EvaluateFormula. Because the method
        ''' is Overridable, a derived override is the one called.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
        ' Control Initializations.
        ' Initialize the table's current sort order.
             
            If Not Me.Page.IsPostBack Then
                
                    Dim tempOrderSortText As String = ""
                    If Me.InSession(OrderSort1) Then
                        tempOrderSortText = Me.GetFromSession(OrderSort1)
                    End If
                    ' The search box placeholder text, plain or from resources, counts as no
                    ' stored value.
                    If StringUtils.InvariantEquals(tempOrderSortText, "Search for", true) Or StringUtils.InvariantEquals(tempOrderSortText, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                        tempOrderSortText = ""
                    End If
                    If (tempOrderSortText <> "") Then
                        OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(tempOrderSortText, tempOrderSortText))
                        OrderSort1.SelectedValue = tempOrderSortText
                    End If
                
            End If

            ' The sort order from session wins. Otherwise a default OrderBy is created.
            If (Me.InSession(Me, "Order_By")) Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If

            ' Defaults are page size 10 and the first page. A non-numeric stored value makes CInt
            ' throw.
            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(sender As Object,e As System.EventArgs) Handles MyBase.Load
        
            ' Runs on every load so the current sort choice and page path are in session before
            ' any suggestion request reads them.
            SaveControlsToSession_Ajax()
        
            ' The resource text is placed inside a double-quoted script string, so it must not
            ' contain a double quote.
            DeleteButton.Attributes.Add("onClick", "return (confirm(""" + Me.Page.GetResourceValue("DeleteConfirm", "JobApplicationSystem") + """));")
        

        ' Setup the pagination events.
        
            AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            
            AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            
            AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            
            AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            
            AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
            
        
            ' Create URL for NewDepartmentsWindow button.
            Dim NewDepartmentsWindowButton_NavigateUrl As String = ""
            NewDepartmentsWindowButton_NavigateUrl = ""

        ' Setup the button events.
        
            AddHandler AddButton.Click, AddressOf AddButton_Click
            
            AddHandler DeleteButton.Click, AddressOf DeleteButton_Click
            
            AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click
            
            AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click
            
            AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
        
        End Sub

      Public Overridable Sub LoadData()
           ' Read data from database. Returns an array of records that can be assigned
           ' to the DataSource table control property.
           Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wClause As WhereClause = CreateWhereClause()
                ' No parent department record means nothing can match. Totals are set to 0 so
                ' pagination disables Next and Last, but rows being added are still shown.
                If wClause IsNot Nothing AndAlso Not wClause.RunQuery
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                     'Add records to the list if needed.
                    Me.AddNewRecords()
                    'No need to do anything more since there are no records to be displayed.
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Exit Sub
                End If

                ' Call OrderBy() to get the default sort order, either set in the query panel or
                ' by sorting on a column.
                Dim orderBy As OrderBy = CreateOrderBy()

                ' DatabaseGrid reads pagesize for the table control each time it displays
                ' the table control. Page size is remembered in the sessions state.
                GetPageSize()
                'Set the PageIndex to display the last page if DisplayLastPage is true.
                If DisplayLastPage Then
                    Dim totalPages As Integer
                    Dim totalRecords As Integer
                    ' -1 means not counted yet, so a count query runs. Otherwise the cached total
                    ' is reused.
                    If (Me._TotalRecords < 0) Then
                        totalRecords = Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                    Else
                        totalRecords = Me._TotalRecords
                    End If
                    ' The number of pages is the total divided by page size, rounded up. For
                    ' example, 25 records at 10 per page gives 3 pages and PageIndex 2. With 0
                    ' records the result is 0 pages, so PageIndex becomes -1 and is raised to 0
                    ' below.
                    totalPages = CInt(Math.Ceiling(totalRecords / Me.PageSize))
                    PageIndex = totalPages - 1
                End If

                ' If PageIndex was set to a negative number because there are no records
                ' bypass the rest of the logic. PageIndex is set to -1 when there are
                ' no records and Pagination is not visible.
                If (Me.PageIndex < 0) Then
                    ' -1 appears when there are no records. Index 0 is used instead so the query
                    ' stays valid.
                    Me.PageIndex = 0
                End If
            
                ' Page size is at least 1.
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
                End If
            
                 ' In the process of adding records upon page refresh set 
                 ' PageSize to AddNewRecords.
                If (Me.AddNewRecord > 0) Then
                    ' Expand the existing records list with added rows to the page
                    Dim existingRecords As New ArrayList
                    For Each rc As JobOpeningsTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            existingRecords.Add(rc.DataSource)
                            UIData.Add(rc.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = DirectCast(existingRecords.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                Else
                    Me.DataSource = Me.GetRecords(joinFilter, wClause, orderBy, Me.PageIndex, Me.PageSize)
                End If

                ' A page with no saved records, for example after deletions or after Next runs
                ' past the end, is reloaded once as the last page. The recursive call sees
                ' DisplayLastPage set, so it cannot recurse again. With 12 records, page size 10
                ' and PageIndex 2, the reload shows PageIndex 1.
                If DbUtils.GetCreatedRecords(DataSource).Length = 0 AndAlso Not DisplayLastPage Then
                    DisplayLastPage = True
                    LoadData()
                Else
                    ' Add any added records that were created on previous iterations.
                    Me.AddNewRecords()
                End If
            Catch ex As Exception              
                ' The new exception's message joins the outer and inner messages, so the alert in
                ' Control_PreRender shows both.
                Dim msg as String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg += " InnerException: " + ex.InnerException.Message
                End If
                
                Throw New Exception(msg, ex.InnerException)
            End Try
        End Sub

        'simplified version of GetRecords method in base table for optimized query
        Public Overridable Function GetRecords(join As BaseFilter, where As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As JobOpeningsRecord()
            'prepare list of columns to be used in query
            Dim selectedColumns As New ColumnList
            ' An empty column list falls back to the table's full query.
            If (selectedColumns.Count = 0) Then
                Return BaseJobOpeningsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)                
            End If
            
            'run the query with selected columns clause
            Dim instance As JobOpeningsTable = New JobOpeningsTable
            instance.SelectedColumns.Clear()
            instance.SelectedColumns.AddRange(selectedColumns)
            orderBy.ExpandForeignKeyColums = False
            Dim list As ArrayList = instance.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
                Return DirectCast(list.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End Function

         'simplified version of GetRecordCount method in base table for optimized query
         public Overridable Function GetRecordCount(join As BaseFilter, where As WhereClause) As Integer
            'prepare list of columns to be used in query
            Dim selectedColumns As New ColumnList
            If (selectedColumns.Count = 0) Then
                Return BaseJobOpeningsTable.GetRecordCount(join, where)
            End If
            
            'run the count query with selected columns clause
            Dim instance As JobOpeningsTable = New JobOpeningsTable
            instance.SelectedColumns.Clear()
            instance.SelectedColumns.AddRange(selectedColumns)
            Return CInt(instance.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
         End Function
         

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls on the webpage to the data.
            ' Any code that you add before  or after the call to MyBase.DataBind will run either
            ' before or after the code in the Base class.
            '
            ' To prevent the default code from executing, don't call the base class's method.  To
            ' call the base class's code, call MyBase.DataBind where you want it to run in your
            ' code.
            MyBase.DataBind()
            
            
            ' Session copies of the control state are used only until the first bind and are
            ' cleared once bound.
            Me.ClearControlsFromSession()
        
            if (Me.DataSource Is Nothing)
                Return
            End If

            
            ' Setup the pagination controls.
            BindPaginationControls()
        
            ' Call the Set methods for each controls on the panel
            Dim recCtl As JobOpeningsTableControlRow
            Dim rowIndex As Integer
            
            ' Job position lookups for all rows are fetched in one batch before the rows bind,
            ' rather than one per row.
            PreFetchForeignKeyValues()

            Dim JobOpeningsTableControlRepeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If JobOpeningsTableControlRepeater Is Nothing Then
                Return
            End If
         
            ' The repeater creates one item per record. Each row then gets its record by the same
            ' index.
            JobOpeningsTableControlRepeater.DataSource = Me.DataSource
            JobOpeningsTableControlRepeater.DataBind()
            rowIndex = 0

            For Each repItem As System.Web.UI.WebControls.RepeaterItem In JobOpeningsTableControlRepeater.Items
                
                recCtl = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
                recCtl.DataSource = Me.DataSource(rowIndex)
                ' UIData can be shorter than DataSource. Rows without an entry bind from the
                ' record alone.
                If Me.UIData.Count > rowIndex Then
                    recCtl.PreviousUIData = Me.UIData(rowIndex)
                End If
                recCtl.DataBind()

                ' Rows marked for deletion stay in the repeater but are hidden. The actual delete
                ' happens only in SaveData.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)

                rowIndex += 1
            Next

             
            SetOrderSort1()
         
            SetSortByLabel1()
         
            SetAddButton()
         
            SetDeleteButton()
         
            SetActions1Button()
            
                SetFilters1Button()
            
        SetFormulaControls()
        SetFilters1Button()
        End Sub

        Public Overridable Sub SetFormulaControls()
        
        End Sub

        Public Sub PreFetchForeignKeyValues()
            
            ' Return if there are no records returned.
            If IsNothing(Me.DataSource)
                Return
            End If

            ' Prefetch Foreign Key Lookup values grouped by foreign key.
            
            Me.Page.PregetDfkaRecords(BaseJobOpeningsTable.JobPosition, Me.DataSource)
        
        End Sub
      
      
         public Overridable Sub RegisterPostback()

         End Sub

         Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator
            End If
            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(kvp.Key, kvp.Value)
                Next
            End If
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            Dim value As Object = e.Evaluate(formula)
            ' A formula that yields Nothing renders as an empty string.
            If (value Is Nothing)
                Return ""
            End If

            If Not (String.IsNullOrEmpty(format))
                ' Formatting is skipped when the formula already calls Format(, so the value is
                ' not formatted twice.
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)
                    Return BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If

            Return value.ToString()
         End Function
          
         public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
            return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
         End Function  

         public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
            return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
         End Function  

         Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
            return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
         End Function
   
         Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
         End Function

         Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
         End Function

         public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
         End Function    

         public Overridable Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
         End Function   

      Public Overridable Sub ResetControl()
         
            ' The sort choice is cleared, the sort is taken from session or reset to the default,
            ' and the table returns to the first page.
            Me.OrderSort1.ClearSelection()
            
                Me.CurrentSortOrder.Reset()
                If (Me.InSession(Me, "Order_By")) Then
                    Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
                Else
                    Me.CurrentSortOrder = New OrderBy(true, false)
                End If
            Me.PageIndex = 0
      
      End Sub

      
      Public Overridable Sub ResetPageControl()
         Me.PageIndex = 0
      End Sub

      Protected Overridable Sub BindPaginationControls()
         ' Setup the pagination controls.

         ' Bind the buttons for JobOpeningsTableControl pagination.

        
            ' Are we at the first page?
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
            Me.Pagination.CurrentPage.Text  = "0"
            End If
        
        Me.Pagination.PageSize.Text = Me.PageSize.ToString() 

        Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
        
        ' The field is read instead of the property so no count query runs here. -1 (unknown)
        ' keeps Next and Last enabled, and 0 pages disables them.
        If (_TotalPages < 0) Then
        Me.Pagination.LastPage.Enabled = True
        ElseIf (_TotalPages = 0) Then
        Me.Pagination.LastPage.Enabled = False
        Else
        Me.Pagination.LastPage.Enabled = Not (Me.PageIndex =  Me.TotalPages - 1)
        End If
        
        
        If (_TotalPages < 0) Then
        Me.Pagination.NextPage.Enabled = True
        ElseIf (_TotalPages = 0) Then
        Me.Pagination.NextPage.Enabled = False
        Else
        Me.Pagination.NextPage.Enabled = Not (Me.PageIndex =  Me.TotalPages - 1)
        End If
        
        Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
      End Sub
      
      Public Overridable Sub SaveData()
      ' Save each record in the JobOpeningsTableControl to the database.
      ' This function calls SaveData for each JobOpeningsTableControlRow.
      ' SaveData() won't save the row if the record has not changed.
      ' When a record is saved, SaveData will return the primary key of the record.
      ' This key is stored in JobOpeningsTableControlRow.RecordUniqueId
      ' and used in subsequent requests to identify the record that needs
      ' to be deleted, updated, or have details displayed.
      For Each recCtl As JobOpeningsTableControlRow In Me.GetRecordControls()
         ' Marked rows are deleted and hidden rows are skipped. A new row hidden by Delete
         ' therefore is neither inserted nor deleted.
         If Me.InDeletedRecordIds(recCtl) Then
            recCtl.Delete()
         ElseIf recCtl.Visible
            ' The checks for dupicate records and has parent access should be done 
            ' before the first call to recCtl.SaveData().
            recCtl.SaveData()
         End If
      Next

      ' After all of the records are saved, remove them from the session state.
      Me.DataChanged = True
      ' ResetData makes the PreRender reload drop unsaved-row carry-over. Clearing IsNewRecord and
      ' DeletedRecordIds below stops the same rows from being inserted or deleted twice.
      Me.ResetData = True

      For Each recCtl As JobOpeningsTableControlRow In Me.GetRecordControls()
          recCtl.IsNewRecord = False
      Next
      
      Me.DeletedRecordIds = Nothing

   End Sub

    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        Dim joinFilter As New CompoundFilter()
        Return joinFilter
    End Function

    Public Overridable Function CreateOrderBy() As OrderBy
        ' OrderBy is used primarily in the pagination logic. It is called before
        ' calls to GetRecords.
        Return Me.CurrentSortOrder
    End Function

          Public Overridable Function CreateWhereClause() As WhereClause
      
      ' The shared table instance's inner filter is cleared so a filter set elsewhere does not
      ' narrow this query.
      JobOpeningsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.
      Dim keyset As KeyValue = new KeyValue()
      Dim DepartmentsRecord As DepartmentsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "DepartmentsRecordControl"), DepartmentsRecordControl)
      ' Openings are limited to the department shown by DepartmentsRecordControl on the same page.
      ' This happens only when that record already exists in the database and has an ID0.
      ' Otherwise RunQuery is False, and LoadData shows an empty table without querying.
      If Not IsNothing(DepartmentsRecord) AndAlso Not IsNothing(DepartmentsRecord.GetRecord()) AndAlso DepartmentsRecord.GetRecord().IsCreated AndAlso Not IsNothing(DepartmentsRecord.GetRecord().ID0) Then
         wc.iAND(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, DepartmentsRecord.GetRecord().ID0.ToString())
         keyset.AddElement(JobOpeningsTable.DepartmentID.InternalName, DepartmentsRecord.GetRecord().ID0.ToString())
      Else
         wc.RunQuery = false
         Return wc 
      End If
      ' Save where keys in current session.
      System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause") = _
         keyset.ToXmlString()
      
      Return wc
    End Function
         
            Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl as string, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String ) As WhereClause
               JobOpeningsTable.Instance.InnerFilter = nothing
            Dim wc As WhereClause = New WhereClause()
               ' Compose the WHERE clause consiting of:
               ' 1. Static clause defined at design time.
               ' 2. User selected search criteria.
               ' 3. User selected filter criteria.

                
               Dim appRelativeVirtualPath as string = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
            
			' Retrieve the record id from the session object.
            ' This key was stored at the end of CreateWhereClause()
            ' when the JobOpeningsTableControl was displayed or edited.
            Dim selectedRecordId As String = DirectCast(System.Web.HttpContext.Current.Session("JobOpeningsTableControlWhereClause"), String)
            ' With no stored key, or a key without DepartmentID, the returned clause has no
            ' department condition.
            If (Not selectedRecordId Is Nothing) AndAlso KeyValue.IsXmlKey(selectedRecordId) Then
                Dim keys As KeyValue = KeyValue.XmlToKey(selectedRecordId)
                If (Not IsNothing(keys)) AndAlso keys.ContainsColumn(JobOpeningsTable.DepartmentID) Then
                    wc.iAND(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, keys.GetColumnValue(JobOpeningsTable.DepartmentID).ToString())
                End If
            End If

            
                Return wc
            End Function

                public overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList) As Boolean
                    Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
                End Function           
    
                Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As System.Collections.ArrayList, stripHTML As Boolean) As Boolean
                if (stripHTML) then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
                End If
                ' The match is case-insensitive in the current culture. The result is -1 when the
                ' prefix is absent and 0 when the item starts with it.
                Dim finalMatchIndex As Integer=resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
                Dim returnResult As String = ""
                Dim wordsFound As Boolean = False
                Dim returnValue As Boolean = False

                ' In word-start mode, a match that is not at the start is retried as a separator
                ' followed by the prefix, so only matches at a word boundary count.
                If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And finalMatchIndex <> 0)

                    Dim regWordMatch As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (regWordMatch.IsMatch(resultItem))
                        finalMatchIndex = regWordMatch.Match(resultItem).Index
                        
                        wordsFound = True
                    End If

                    If finalMatchIndex >= 0 AndAlso (resultItem.Chars(finalMatchIndex).ToString() <> " ")
                        Dim wordMatch As New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If (wordMatch.IsMatch(resultItem))
                            finalMatchIndex = wordMatch.Match(resultItem).Index
                            
                            wordsFound = True
                        End If
                    End If
                End If

                ' The entry is formatted only when the prefix starts the item, starts a word, or
                ' anywhere-in-string mode is set. Otherwise the method returns False and adds
                ' nothing.
                If (finalMatchIndex = 0 Or wordsFound Or (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")))
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring"))
                        Dim regAnywhereInString as new System.Text.RegularExpressions.Regex("\S*"+ System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                        If (regAnywhereInString.IsMatch(resultItem))
                            finalMatchIndex=regAnywhereInString.Match(resultItem).Index
                            wordsFound=True
                        End If
                    End If
                        ' The whole tail from the match is shown if it fits columnLength. For
                        ' example, with length 50, match at 10 and columnLength 30, the tail of 40
                        ' is too long, so a window from 10 to 40 is cut at whole words.
                        If (Microsoft.VisualBasic.Len(resultItem) - finalMatchIndex) <= columnLength Then
                            If (finalMatchIndex = 0) Then
                                returnResult = resultItem
                            Else
                                returnResult = resultItem.Substring(finalMatchIndex)
                            End If
                        Else
                            returnResult = GetSubstringWithWholeWords(resultItem, finalMatchIndex, finalMatchIndex + columnLength, Direction.Forward)
                        End If
                    ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring"))
                        ' CType rounds half to even. For example, columnLength 25 gives 12 and 27
                        ' gives 14.
                        Dim middleReturnResultLength As Integer = CType(columnLength / 2, Integer)

                        If (Microsoft.VisualBasic.Len(resultItem) <= columnLength) Then
                            returnResult = resultItem
                        ElseIf (finalMatchIndex + Microsoft.VisualBasic.Len(prefixText) >= Microsoft.VisualBasic.Len(resultItem) - 1 OrElse (Microsoft.VisualBasic.Len(resultItem) - finalMatchIndex) < middleReturnResultLength) Then
                            returnResult = GetSubstringWithWholeWords(resultItem, Microsoft.VisualBasic.Len(resultItem) - 1 - columnLength, Microsoft.VisualBasic.Len(resultItem) - 1, Direction.Backward)
                        Else
                            If (finalMatchIndex <= middleReturnResultLength) Then
                                returnResult = GetSubstringWithWholeWords(resultItem, 0, columnLength, Direction.Forward)
                            Else
                                ' The window is centred on the match. For example, with
                                ' columnLength 20, half 10 and the match at 40, the window is 30
                                ' to 50, widened to whole words.
                                returnResult = GetSubstringWithWholeWords(resultItem, finalMatchIndex - middleReturnResultLength, finalMatchIndex - middleReturnResultLength + columnLength, Direction.Both)
                            End If
                        End If
                    ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring"))
                        Dim regEndOfMatchedString As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        ' The display ends at the first whitespace after the end of the match, or at
                        ' the end of the item when there is none.
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(finalMatchIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), finalMatchIndex + 1) Else endOfMatch = finalMatchIndex + 1
                        If (regEndOfMatchedString.IsMatch(resultItem, endOfMatch)) Then
                            finalMatchIndex = regEndOfMatchedString.Match(resultItem, endOfMatch).Index
                        Else
                            finalMatchIndex = resultItem.Length
                        End If
                        If (finalMatchIndex > Microsoft.VisualBasic.Len(resultItem)) Then
                            finalMatchIndex = Microsoft.VisualBasic.Len(resultItem)
                        End If
                        If (finalMatchIndex <= columnLength) Then
                            returnResult = resultItem.Substring(0, finalMatchIndex)
                        Else
                            ' A window ends at that point. For example, an end of 45 with
                            ' columnLength 20 gives 25 to 45.
                            returnResult = GetSubstringWithWholeWords(resultItem, finalMatchIndex - columnLength, finalMatchIndex, Direction.Backward)
                        End If
                    End If
              ' A window may have trimmed the prefix away. Such a suggestion is rejected.
              Dim returnResultPosition As Integer = returnResult.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                    If (returnResultPosition < 0) Then
                        Return False
                    End If
                    Dim singleLinebreak As  New System.Text.RegularExpressions.Regex("(" + vbCr + vbLf + "|" + vbLf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim match As Integer = -1
                    ' The result is cut to the single line holding the prefix. Text from the first
                    ' line break after the prefix is dropped, and so is everything up to the last
                    ' break before it. The position stays valid because this first cut lies at or
                    ' after it.
                    If (singleLinebreak.IsMatch(returnResult,returnResultPosition)) Then
                        match=singleLinebreak.Match(returnResult,returnResultPosition).Index
                    End If
                        If (match > -1) Then
                            returnResult = returnResult.Substring(0, match)
                        End If
                    
                        ' RightToLeft makes Match search backwards from the prefix position, so
                        ' the nearest preceding break is found.
                        Dim LastIndexBeforeTerm As New System.Text.RegularExpressions.Regex("(" + vbCr + vbLf + "|" + vbLf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                    
                    match = -1
                    If (LastIndexBeforeTerm.IsMatch(returnResult,returnResultPosition)) Then
                        match=LastIndexBeforeTerm.Match(returnResult,returnResultPosition).Index
                    End If
                        If (match > -1) Then
                            returnResult = returnResult.Substring(match + LastIndexBeforeTerm.Match(returnResult,returnResultPosition).Length)
                        End If
                        
                    ' Empty or duplicate suggestions are not added. True means a new entry was
                    ' added.
                    If ((String.IsNullOrEmpty(returnResult)=false) AndAlso (resultList.Contains(returnResult) = False)) Then
                        resultList.Add(returnResult)
                        returnValue = True
                    End If
                End If
                Return returnValue
                End Function
             Protected Overridable Sub GetPageSize()
                  
                If Not Me.Pagination.PageSize.Text.Trim() = "" Then
                    Try
                    Catch ex As Exception
                    End Try
                End If
                
            End Sub
         
            Protected Overridable Sub AddNewRecords()

                Dim newRecordList As ArrayList = New ArrayList()
                Dim newUIDataList As New List(Of Hashtable)()

                ' Loop though all the record controls and if the record control
                ' does not have a unique record id set, then create a record
                ' and add to the list.
                If Not Me.ResetData Then
                    ' This is the code that is generated for all other pages.
                    Dim JobOpeningsTableControlRepeater As System.Web.UI.WebControls.Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                    If JobOpeningsTableControlRepeater Is Nothing Then
                        Return
                    End If


                    Dim repItem As System.Web.UI.WebControls.RepeaterItem
                    For Each repItem In JobOpeningsTableControlRepeater.Items

                        ' Loop through all rows in the table, set its DataSource and call DataBind().
                        Dim recControl As JobOpeningsTableControlRow = DirectCast(repItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
                        ' Hidden new rows are rows deleted before they were ever saved. Skipping
                        ' them here, and in SaveData, makes them disappear without any database
                        ' call.
                        If recControl.Visible AndAlso recControl.IsNewRecord() Then

                            Dim rec As JobOpeningsRecord = new JobOpeningsRecord()

                            If (recControl.Description.Text <> "") Then
                                rec.Parse(recControl.Description.Text, JobOpeningsTable.Description)
                            End If
                            If (recControl.ExpirationDate.Text <> "") Then
                                rec.Parse(recControl.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
                            End If
                            If MiscUtils.IsValueSelected(recControl.JobPosition) Then
                                rec.Parse(recControl.JobPosition.SelectedItem.Value, JobOpeningsTable.JobPosition)
                            End If
                            If (recControl.OpenDate.Text <> "") Then
                                rec.Parse(recControl.OpenDate.Text, JobOpeningsTable.OpenDate)
                            End If
                            newUIDataList.Add(recControl.PreservedUIData())
                            newRecordList.Add(rec)
                        End If
                    Next
                End If
                Dim index As Integer = 0
                ' Blank rows are inserted at index 0, ahead of the unsaved rows collected above,
                ' so new rows always appear at the top. AddNewRecord is cleared afterwards so the
                ' next request does not add them again.
                For index = 1 To Me.AddNewRecord
                    newRecordList.Insert(0, New JobOpeningsRecord())
                    newUIDataList.Insert(0, New Hashtable)
                Next
                Me.AddNewRecord = 0

                  'Finally, add any new records to the DataSource.
                If newRecordList.Count > 0 Then
                    Dim finalList As New ArrayList(Me.DataSource)
                    finalList.InsertRange(0, newRecordList)

                    Me.DataSource = DirectCast(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                End If

                   'Add the existing UI data to this hash table. This is needed to preserve 
                   'the state of the UI in the JobOpeningsTableControlRow when new records are being added to the table.
                   If newUIDataList.Count > 0 Then
                        ' UIData is kept index-aligned with DataSource. DataBind pairs UIData(i)
                        ' with DataSource(i), so both lists must receive the new entries in the
                        ' same order and at the same front position.
                        UIData.InsertRange(0, newUIDataList)
                   End If
            End Sub

         Public Sub AddToDeletedRecordIds(rec As JobOpeningsTableControlRow)
            If rec.IsNewRecord() Then
               Return
            End If

            If Not DeletedRecordIds Is Nothing AndAlso DeletedRecordIds.Trim() <> "" Then
               DeletedRecordIds &= ","
            End If

            ' Ids are stored as "[id1],[id2]". The brackets make InDeletedRecordIds match whole
            ' ids only, so id 1 does not match "[12]". New rows have no id and are never added.
            DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
         End Sub


         Protected Overridable Function InDeletedRecordIds(rec As JobOpeningsTableControlRow) as Boolean
            If DeletedRecordIds Is Nothing OrElse DeletedRecordIds.Trim() = "" Then
               Return False
            End If
            
            Return DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
         End Function

         Public Property DeletedRecordIds() As String 
            Get
                Return Me._DeletedRecordIds
            End Get
            Set (ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
         End Property
         Private _DeletedRecordIds As String
          
			
         Public Overridable Sub SetSortByLabel1()

         End Sub

             

          

            
         Public Overridable Sub SetOrderSort1()
            
            ' This example uses the first selected field in the sort order.
            ' If you need multiple order by fields, you need to write your own user interface control code
            ' for specifying the sort order.
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(OrderSort1, Me.GetFromSession(OrderSort1)), 500)
         End Sub

         Protected Overridable Sub PopulateOrderSort1(selectedValue As String, maxItems as Integer)

               Me.OrderSort1.Items.Clear()

               Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
                  ' Each value must stay "ColumnName Asc" or "ColumnName Desc", because
                  ' OrderSort1_SelectedIndexChanged splits it on the last space.
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Expiration Date {Txt:Ascending}"), "ExpirationDate Asc"))
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Expiration Date {Txt:Descending}"), "ExpirationDate Desc"))
               
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Job Position {Txt:Ascending}"), "JobPosition Asc"))
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Job Position {Txt:Descending}"), "JobPosition Desc"))
               
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Ascending}"), "OpenDate Asc"))
                  Me.OrderSort1.Items.Add(New System.Web.UI.WebControls.ListItem(Me.Page.ExpandResourceValue("Open Date {Txt:Descending}"), "OpenDate Desc"))
               

                ' A selection that cannot be applied is ignored and the list keeps its default
                ' item.
                Try
                    MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
                Catch ex As Exception
                End Try

              ' A stored selection that is no longer among the items is cleared rather than left
              ' dangling.
              If (Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing )
                ' The selected item was not populated in the list.
                Me.OrderSort1.SelectedValue = Nothing
              End If


         End Sub

         
         Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
            ' The reload and bind run inside one transaction, which is ended in Finally even on
            ' error. Errors become an alert rather than failing the page.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                
                    ' ErrorOnPage is set when there is an error in the code while the base applcation page is processing
                    ' a postback. If this is the case, this page's code is not processed and we don't want to lose
                    ' the state of the page. Setting DataChanged to True at this point prevents
                    ' the page controls from going into viewstate (regardless of whether they would be on their
                    ' default values.)
                   
                    If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                        ' If Me.DataChanged = false AndAlso Me.ResetData = false, then retrieve data from the database.
                        ' In either case, re-populate all data bound controls with data to reflect any
                        ' changes made. 
                        Dim isAddingARecord As Boolean = (Me.AddNewRecord > 0)
                        LoadData()  'Retrieve data from the database.
                        Me.DataBind()
                        If (isAddingARecord)

                             Me.SetFocusToAddedRow()

                        End If

                    End If
               
            Catch ex As Exception
               ' Report the error message to the end user
               BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
               DbUtils.EndTransaction
            End Try
         End Sub
         ''' <summary>
         ''' New rows are inserted at the top, so the first new row found is the added one. Focus
         ''' goes to its first visible editable direct child, and the method stops at that row even
         ''' when none is editable.
         ''' </summary>
         Protected Overridable Sub SetFocusToAddedRow() 

            Dim rowRepeater As System.Web.UI.WebControls.Repeater = DirectCast(Me.FindControl("JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rowRepeater IsNot Nothing Then
                If rowRepeater.Items.Count = 0 Then
                    Return
                End If
                Dim rowItem As System.Web.UI.WebControls.RepeaterItem
                For Each rowItem In rowRepeater.Items
                    Dim RowControl As JobOpeningsTableControlRow = CType(rowItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)

                    If RowControl.IsNewRecord()
                        'set focus on the first editable control of newly added row
                        Dim ctl As System.Web.UI.Control
                        For Each ctl In RowControl.Controls
                            If ctl.Visible AndAlso Me.Page.IsControlEditable(ctl, False)
                                ctl.Focus()
                                ' Refreshing UpdatePanel1 lets the focus apply during a partial
                                ' postback.
                                Dim updatePanel As System.Web.UI.UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), System.Web.UI.UpdatePanel)
                                If updatePanel IsNot Nothing Then
                                    updatePanel.Update()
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

        
            Me.SaveToSession(OrderSort1, Me.OrderSort1.SelectedValue)
        

    If Me.CurrentSortOrder IsNot Nothing Then
        Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
    End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        
               ' Marked deletions are kept so they survive until SaveData runs.
               Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
            
         End Sub
             
         
           Protected Sub SaveControlsToSession_Ajax()            
            Me.SaveToSession(OrderSort1, Me.OrderSort1.SelectedValue)
             
            ' Read back by the suggestion overload of CreateWhereClause, which runs without the
            ' page.
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
         End Sub         

         
         Protected  Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
            Me.RemoveFromSession(OrderSort1)
            

            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
         
            Me.RemoveFromSession(Me, "DeletedRecordIds")
                   
         End Sub

         Protected Overrides Sub LoadViewState(savedState As Object)
         
            MyBase.LoadViewState(savedState)

               ' Without a stored sort, the default OrderBy is used.
               Dim orderByStr As String = CType(Me.ViewState("JobOpeningsTableControl_OrderBy"), String)

               If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                  Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
               Else
                  Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
               End If
			  

			'we should avoid loading Page_Index value to the control for Infinite Pagination 
			Dim CurrentPagination As System.Web.UI.Control = Me.FindControl("Pagination")
			Dim paginationType As String = ""
		    If Not(CurrentPagination Is Nothing) Then
					Dim tb As System.Web.UI.Control = CurrentPagination.FindControl("_Summary")
					If Not(tb Is Nothing) Then                
					   If DirectCast(tb, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") then
						paginationType = "Infinite Pagination"
					   End If
                       If DirectCast(tb, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") then
                        paginationType = "Infinite Pagination Mobile"
                       End If
					   
					End If
					
			End If
            
            ' With infinite pagination, the page index is not restored from view state. The mobile
            ' variant also starts again at page 0, except for requests made through InfiIframe.
            If (Not paginationType.Equals("Infinite Pagination")) Then
               
                If Me.Page.ClientQueryString.Contains("InfiIframe") = False AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                    Me.ViewState("Page_Index") = 0
                End If

                Dim pageIndex As String = CType(Me.ViewState("Page_Index"), String)
                If pageIndex IsNot Nothing Then
                  Me.PageIndex = CInt(pageIndex)
                End If
            End If
            

            Dim pageSize as String = CType(Me.ViewState("Page_Size"), String)
            If (pageSize IsNot Nothing) Then
               Me.PageSize = CInt(pageSize)
            End If 
            
            ' Marked rows stay marked across postbacks until SaveData clears them.
            Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
           
         End Sub

         ''' <summary>
         ''' Values must be written before MyBase.SaveViewState so they are included in the saved
         ''' state.
         ''' </summary>
         Protected Overrides Function SaveViewState() as Object

            If Me.CurrentSortOrder IsNot Nothing Then
               ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
         End Function
         
            
            Public Overridable Sub SetAddButton()
            	
            End Sub
            
            Public Overridable Sub SetDeleteButton()
            	
            End Sub
            
            Public Overridable Sub SetActions1Button()
            	
            End Sub
            
            Public Overridable Sub SetFilters1Button()
                Dim ThemeButtonControl As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
                ThemeButtonControl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
            End Sub
            

        Public Overridable Sub Pagination_FirstPage_Click(sender As Object,args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the Pagination UI. Replace this code with your own created in the derived class.
            
            Try 
                Me.PageIndex = 0
                ' DataChanged makes Control_PreRender reload and rebind with the new page index.
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub Pagination_LastPage_Click(sender As Object,args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the Pagination UI. Replace this code with your own created in the derived class.
            
            Try 
                ' LoadData turns this flag into the last page index once the record count is
                ' known.
                Me.DisplayLastPage = True
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub Pagination_NextPage_Click(sender As Object,args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the Pagination UI. Replace this code with your own created in the derived class.
            
            Try 
                ' No upper bound is checked. An index past the end yields an empty page, and
                ' LoadData then jumps to the last page.
                Me.PageIndex = Me.PageIndex + 1
                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub Pagination_PageSizeButton_Click(sender As Object,args As System.EventArgs)
            ' Update the state of any UI controls in the Pagination UI. Replace this code with your own created in the derived class.
            
            Try 
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The page typed by the user is 1-based. For example, "3" gives PageIndex 2, and
                ' "0" gives -1, which LoadData raises to 0. Non-numeric text throws and is shown
                ' as an alert.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub Pagination_PreviousPage_Click(sender As Object,args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the Pagination UI. Replace this code with your own created in the derived class.
            
            Try 
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub AddButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the row repeater or detailsTable UI. Replace this code with your own created in the derived class.
            
            Try 
                DbUtils.StartTransaction
                ' One blank row is added at the top during the PreRender reload.
                Me.AddNewRecord = 1
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        
        End Sub
      
        Public Overridable Sub DeleteButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)
            ' Update the state of any UI controls in the row repeater or detailsTable UI. Replace this code with your own created in the derived class.
            
            Try 
                DbUtils.StartTransaction
                ' Skipped on a browser refresh so a repeated postback does not mark rows again.
                If Not Me.Page.IsPageRefresh Then
                    
                    Me.DeleteSelectedRecords(true)
                
                    SetFormulaControls()
                End If
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        
        End Sub
      
        Public Overridable Sub Actions1Button_Click(sender As Object,args As System.EventArgs)
            ' Update the state of any UI controls in the Actions UI. Replace this code with your own created in the derived class.
            
            Try 
                
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        
        End Sub
      
        Public Overridable Sub Filters1Button_Click(sender As Object,args As System.EventArgs)
            ' Update the state of any UI controls in the Filters UI. Replace this code with your own created in the derived class.
            
            Try 
                
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
             
           
        End Sub
      
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(sender As Object, args As System.EventArgs)

            ' Values have the form "Column Dir". For example, "OpenDate Desc" becomes "OPENDATE
            ' DESC". The last token is the direction, and the rest, "OPENDATE", is matched against
            ' upper-cased column names and replaced by the column's internal name.
            Dim param As String = OrderSort1.SelectedValue.ToUpper()
            Dim parameters As String() = Split(param)
            Dim sortIndex As Integer = parameters.length -1
            If(Not(param = "")) Then
                param = param.Replace(parameters(sortIndex), "").TrimEnd()
                Dim col As BaseColumn
                For Each col In JobOpeningsTable.GetColumns()
                    If (col.Name.ToUpper() = param) Then
                        param = col.InternalName.ToString()
                    End If
                Next
            End If

            Dim sortItem As OrderByItem = Me.CurrentSortOrder.Find(JobOpeningsTable.GetColumnByName(param))
            
            
        If (sortItem Is Nothing) or (Not Me.CurrentSortOrder.Items Is Nothing) Then
            ' Reset happens only for a recognised column, so choosing a sort replaces the previous
            ' one instead of adding a second key.
            If Not (JobOpeningsTable.GetColumnByName(param) Is Nothing) Then
                Me.CurrentSortOrder.Reset()
            End If

            ' A GeoOrderBy is replaced by a plain OrderBy before a column sort is added to it.
            If (TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy) Then
            Me.CurrentSortOrder = new OrderBy(True, false)
            End If

            If Not param = "--PLEASE_SELECT--" AndAlso Not (JobOpeningsTable.GetColumnByName(param) Is Nothing) Then
                ' The direction comes from the last token. A token with neither ASC nor DESC adds
                ' no sort item.
                If (parameters(sortIndex).Contains("ASC")) Then
                    Me.CurrentSortOrder.Add(JobOpeningsTable.GetColumnByName(param), OrderByItem.OrderDir.Asc)
                ElseIf (parameters(sortIndex).Contains("DESC")) Then
                    Me.CurrentSortOrder.Add(JobOpeningsTable.GetColumnByName(param), OrderByItem.OrderDir.Desc)
                End If
            End If
        End If

        Me.DataChanged = True
    
         End Sub
         
         ''' <summary>
         ''' -1 means unknown. The getter counts lazily, and LoadData sets 0 when no query runs.
         ''' </summary>
         Protected _TotalRecords As Integer = -1
        Public Property TotalRecords() As Integer
            Get
                If (_TotalRecords < 0) Then
                    _TotalRecords = BaseJobOpeningsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return _TotalRecords
            End Get
            Set (ByVal Value As Integer)
                ' Keeps TotalPages in step with the count. For example, 21 records at 10 per page
                ' gives 3 pages. With PageSize 0, TotalPages keeps its old value.
                If (Me.PageSize > 0) Then
                   TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property
        
        Protected _TotalPages As Integer = -1
        Public Property TotalPages() As Integer
            Get
                ' Computed from TotalRecords on first read, which may run the count query.
                If (_TotalPages < 0) Then
                    TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
                End If
                return _TotalPages
            End Get
            Set (ByVal Value As Integer)
                
                _TotalPages = value
            End Set
        End Property
        
        Protected _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                return _DisplayLastPage
            End Get
            Set (ByVal Value As Boolean)
                
                _DisplayLastPage = value
            End Set
        End Property
        
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set (ByVal Value As BaseClasses.Data.OrderBy)
                
                _CurrentSortOrder = Value
            End Set
        End Property
        
      ''' <summary>
      ''' The typed view of the base class storage. Assigning Nothing makes DataBind return early.
      ''' </summary>
      Public Property DataSource() As JobOpeningsRecord()
         Get
            Return CType(Me._DataSource,JobOpeningsRecord())
         End Get
         Set
            Me._DataSource = Value
         End Set
      End Property
   
      
		
		''' <summary>
		''' Each control property searches by id on every access and returns Nothing when the
		''' control is absent.
		''' </summary>
		Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
			End Get
		End Property
	
    
		Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
	
    
		Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property
	
    
		Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
			End Get
		End Property
	
    
		Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
			End Get
		End Property
	
    
		Public ReadOnly Property Pagination() As JobApplicationSystem.UI.IPaginationModern
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), JobApplicationSystem.UI.IPaginationModern)
			End Get
		End Property
	
    
		Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
			End Get
		End Property
	
    
		Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
			End Get
		End Property
	
    
      Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
         Get
            ' Gives typed access to the application page members used here, such as ErrorOnPage
            ' and IsPageRefresh.
            Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
         End Get
      End Property


      'This method will be used in single mode to retain the search/where clause for nav URlls if this control
     'has a valid record selected(the control has a record visible).
     'All the Next/Previous Urls within the page will be expanded based on this control's record, ignoring the
    'incoming where clause(which would be meaningless for this control).
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String 
    
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
   
    End Function
    
     'This method will be used in single mode to retain the search/where clause for nav URlls if this control
     'has a valid record selected(the control has a record visible).
     'All the Next/Previous Urls within the page will be expanded based on this control's record, ignoring the
    'incoming where clause(which would be meaningless for this control).
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String 
    
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
   
    End Function 
    
    ''' <summary>
    ''' This overloaded method also includes the UI control to evaluate expressions in the URL accurately.
    ''' </summary>
    ''' <param name="url">The url that is being expanded.</param>
    ''' <param name="arg">The arguments from the page</param>
    ''' <param name="bEncrypt">Whether the arguments needs to be encrypted</param>
    Public Overrides Function EvaluateExpressions( url as String,  arg As string,  bEncrypt As Boolean) As String
    
      'Evaluate whether the original query to the page which owns this brc already has 
	  'a record selected for this control to retain that record info within next page links
      Dim HasParams As Boolean = AreAnyUrlParametersForMe(url, arg)
      
      ' URL expressions are expanded only when parameters target this control. Placeholders need a
      ' checked row, otherwise the method throws. Without placeholders, a missing row passes
      ' Nothing.
      If HasParams  then
         Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
         If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
         End If
         Dim rec As JobOpeningsRecord = Nothing
         if recCtl IsNot Nothing   
            rec = recCtl.GetRecord()
         End IF
         Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
         Return url
      End If
        
        
    End Function
	
	 ''' <summary>
    ''' This overloaded method also includes the UI control to evaluate expressions in the URL accurately.
    ''' </summary>
    ''' <param name="url">The url that is being expanded.</param>
    ''' <param name="arg">The arguments from the page</param>
    ''' <param name="bEncrypt">Whether the arguments needs to be encrypted</param>    
    ''' <param name = "includeSession"></param>                       
    Public Overrides Function EvaluateExpressions( url as String,  arg As string,  bEncrypt As Boolean, includeSession As Boolean) As String
    
      'Evaluate whether the original query to the page which owns this brc already has 
	  'a record selected for this control to retain that record info within next page links
      Dim HasParams As Boolean = AreAnyUrlParametersForMe(url, arg)
      
      If HasParams  then
         Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
         If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
         End If
         Dim rec As JobOpeningsRecord = Nothing
         if recCtl IsNot Nothing   
            rec = recCtl.GetRecord()
         End IF
         ' False keeps session values out of the expansion.
         if (includeSession) 
         Return EvaluateExpressions(url, arg, rec, bEncrypt)
         else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
         end if
      Else
         Return url
      End If
        
        
    End Function
    
         ' Based on the action and arguments, identify the record control is 
         ' is selected on the page.
         ' This function assumes that arg is non-null, arg.Length >=2.
         Public Overridable Overloads Function GetSelectedRecordIndex() As Integer
            ' The index counts from 0 in GetRecordControls order. -1 means no row is checked.
            Dim index As Integer = 0
            For Each recControl As JobOpeningsTableControlRow In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return index
                End If
                index += 1
            Next
            Return -1
         End Function

         ''' <summary>
         ''' When several rows are checked, the first one is used.
         ''' </summary>
         Public Overridable Overloads Function GetSelectedRecordControl() As JobOpeningsTableControlRow
            Dim selectedList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)
            
         End Function

         ''' <summary>
         ''' Only checked rows are returned, in page order, including rows hidden for deletion.
         ''' </summary>
         Public Overridable Overloads Function GetSelectedRecordControls() As JobOpeningsTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            For Each recControl As JobOpeningsTableControlRow In Me.GetRecordControls()
                    If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                        selectedList.Add(recControl)
                    End If
                Next
            Return DirectCast(selectedList.ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())
            
         End Function

         Public Overridable Overloads Sub DeleteSelectedRecords(deferDeletion As Boolean)
            Dim recList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
            ' Throwing here reaches the catch in DeleteButton_Click, which shows the message as an
            ' alert and rolls back.
            If recList.Length = 0 Then
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            For Each recCtl As JobOpeningsTableControlRow In  recList
                ' With deferred deletion the row is only hidden and unchecked and its id
                ' remembered. With immediate deletion the row is deleted now and the table reloads
                ' in PreRender.
                if deferDeletion Then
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

         ' Get the rows in the grid.
         Public Overridable Overloads Function GetRecordControls() As JobOpeningsTableControlRow()
            ' Rows are found by control id anywhere below this control. Hidden rows are included.
            Dim recList As New List(Of JobOpeningsTableControlRow)()
            Dim recControls() As System.Web.UI.Control = _
                 BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
            For Each recControl As JobOpeningsTableControlRow In recControls
                recList.Add(recControl)
            Next
            Return recList.ToArray()
         End Function
    End Class

#End Region

End Namespace
