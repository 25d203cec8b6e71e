#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_JobOpenings

''' <summary>
''' This grid lists Applications rows for the job opening shown on the same page, with each row
''' handled by ApplicationsTableControlRow. Sort, page, size and pending deletes are kept in
''' ViewState and briefly in session.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

#Region "Skinnable controls"

        ' Use the template files (.ascx files) in order to modify their content/behavior.

        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                ' Each read repeats the recursive control search.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property
        Public ReadOnly Property AddButton() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), ImageButton)
            End Get
        End Property
        Public ReadOnly Property DeleteButton() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
            End Get
        End Property

        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property
        Public ReadOnly Property OrderSort1() As DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OrderSort1"), DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        Public ReadOnly Property SortByLabel1() As Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Label)
            End Get
        End Property

        Public ReadOnly Property ToggleAll1() As CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ToggleAll1"), CheckBox)
            End Get
        End Property
#End Region

        Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#Region "Event Handlers"

        ' This control displays and manages the data for the "Applications" table.
        ' Each row is handled by ApplicationsTableControlRow.
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
            If Not Page.IsPostBack Then
                
                ' Determine the Search Text value
                Dim OrderSortValue As String = ""
                If InSession(OrderSort1) Then
                    OrderSortValue = GetFromSession(OrderSort1)
                End If

                ' The search-box placeholder text is treated as no value.
                If StringUtils.InvariantEquals(OrderSortValue, "Search for", True) Or StringUtils.InvariantEquals(OrderSortValue, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then
                    OrderSortValue = ""
                End If

                ' The saved sort choice is added as a single item so it can be selected during
                ' Init. PopulateOrderSort1 rebuilds the full list in DataBind and reselects it
                ' from session.
                If OrderSortValue <> "" Then
                    ' Add this singleton item to the target list control.
                    OrderSort1.Items.Add(New ListItem(OrderSortValue, OrderSortValue))
                    ' Set the value selected.
                    OrderSort1.SelectedValue = OrderSortValue
                End If

            End If
            

            ' Set the sort order variables.
            If InSession(Me, "Order_By") Then
               CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
               CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Setup default pagination settings.
            
                Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
                ' These session values apply on the first request. On postback, LoadViewState
                ' overwrites them with the ViewState values.
                Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
            

        End Sub 'Control_Init

        ''' <summary>
        ''' Handlers are attached on every request, before postback events are raised after Load.
        ''' Without this, clicks on these buttons would not reach their handlers.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            ' Show confirmation message on Click
            Me.SaveControlsToSession_Ajax() ' Saves Ajax field data to allow for QueryStringIN filtering on Ajax fields
                  
            ' The resource text goes into a double-quoted script string as it is. Returning False
            ' from confirm stops the postback, so Cancel deletes nothing.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
            Dim txt As String = ""
            txt = ""
            
        'Setup the event handlers
        AddHandler AddButton.Click, AddressOf AddButton_Click
        AddHandler DeleteButton.Click, AddressOf DeleteButton_Click
        AddHandler Actions1Button.Button.Click, AddressOf Actions1Button_Click
        AddHandler Filters1Button.Button.Click, AddressOf Filters1Button_Click
        AddHandler OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

        End Sub
    
        ''' Loads the records displayed in the grid.
        Public Overridable Sub LoadData()
            ' ---------------------------------------------------------
            '
            '   The CurrentSortOrder property contains the sort order for the grid.
            '   When overriding this method, make sure to use this variable to sort your grid.
            '
            ' ---------------------------------------------------------
            
            Try
            ' Create Filter (JoinClause)
                    
                Dim join As CompoundFilter = CreateCompoundJoinFilter()
        
                ' Create Where clause ( WhereClause )
                ' This call is only necessary if the Dynamic Filter on the page is used.
                ' Default implementation is SearchClause.
                ' The Default implementation is to use 'Search Clause'
                ' If 'Search Clause' is not used define simple and multiple where clauses in SearchClause and MultipleSearchClause parameters
                Dim whereFilter As WhereClause = CreateWhereClause()
        
                ' RunQuery False means no rows should be fetched. Setting _TotalRecords and
                ' _TotalPages to 0, not -1, makes BindPaginationControls disable Next and Last
                ' instead of treating the count as unknown.
                If whereFilter IsNot Nothing AndAlso whereFilter.RunQuery = False Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    ' when user chooses the blank item, nothing is displayed.
                    Me.DataSource = DirectCast(alist.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If
    
                ' Create Sort Order (OrderBy class)
                Dim sortOrder As OrderBy = CreateOrderBy()
                ' This should be called just before GetRecords because GetPageSize
                ' can cause a postback in some cases - losing any changes to the page.
                GetPageSize()

                ' Get the total number of records to be queried
                If Me.DisplayLastPage Then
                    ' The cached total is reused when known, and counted only when _TotalRecords
                    ' is still -1. With 23 records and a page size of 10, Math.Ceiling(2.3) gives
                    ' 3 pages and PageIndex becomes 2. With 0 records, pagecount is 0 and
                    ' PageIndex becomes -1, which the bounds check below resets to 0.
                    Dim slimit As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                    Dim pagecount As Integer = CInt(Math.Ceiling((CDbl(slimit)) / Me.PageSize))
                    Me.PageIndex = (pagecount - 1)
                End If
                
                ' Make sure PageIndex (current page) is within bounds
                If Me.PageIndex < 0  Then
                    ' These bounds keep a negative index or a zero size from reaching GetRecords.
                    Me.PageIndex = 0
                End If

                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

            
            ' Get the records
                If Me.AddNewRecord > 0 Then
                    ' Get the currently created records for the data grid.
                    Dim newDataSource As New ArrayList()
        
                    For Each rc As ApplicationsTableControlRow In Me.GetRecordControls()
                        If Not rc.IsNewRecord Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            newDataSource.Add(rc.DataSource)
                            Me.UIData.Add(rc.PreservedUIData())
                        End If
                    Next rc
                    Me.DataSource = DirectCast(newDataSource.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                Else
                    ' Get the records from the DB for the current page
                    Me.DataSource = Me.GetRecords(join, whereFilter, sortOrder, Me.PageIndex, Me.PageSize)
                End If

                ' Code to change the last page to display and to call LoadData if necessary
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    LoadData()
                    Return
                End If

                ' Add Records from the cache
                Me.AddNewRecords()
        
            Catch ex As Exception
                Dim str As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    str = str & " InnerException: " & ex.InnerException.Message
                End If
                ' Only the messages are combined. The new exception keeps ex.InnerException as its
                ' inner exception, not ex itself.
                Throw New Exception(str, ex.InnerException)
            End Try

        End Sub
    
        ''' The Get Records call accessor method.
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal [where] As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
            Dim cols As New ColumnList()
            ' There are no join columns, use the generated call
            If cols.Count = 0 Then
                Return BaseApplicationsTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
            End If
    
            ' We have lookup columns, so we need to create a new table and define the joins there.
            Dim t As New ApplicationsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(cols)
            ' Now get the filters out of the 'where' that is passed in (this where will have only the filters.)
            ' and move them to the 'join' filter so that we only get run one join.
            
            'Adjust the sortorder to not expand columns when the table is the base table, but expand them when he is joining
            'to some other table from a different page.
    
            orderBy.ExpandForeignKeyColums = False

            
            Dim recordList As ArrayList = t.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
            Return DirectCast(recordList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
        End Function
    
        ''' The Get Record Count call accessor method.
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal [where] As WhereClause) As Integer
            Dim cols As New ColumnList()
            ' There are no join columns, use the generated call
            If cols.Count = 0 Then
                Return BaseApplicationsTable.GetRecordCount(join, [where])
            End If
    
            ' We have lookup columns, so we need to create a new table and define the joins there.
            Dim t As New ApplicationsTable()
            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(cols)
        
            ' Now get the filters out of the 'where' that is passed in (this where will have only the filters.)
            ' and move them to the 'join' filter so that we only get run one join.
        
            Return CInt(t.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing))
        End Function
    
        Public Overrides Sub DataBind()
            ' --------------------------------------------------
            '
            '        DataBind.
            '
            ' --------------------------------------------------
            MyBase.DataBind()

            ' Session values saved for the next Init are cleared once the grid has been bound, so
            ' they carry over one step only.
            ClearControlsFromSession()
            ' The header is always visible.
            ' If no items are in the table, no repeater items should be displayed.

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
        
            ' Setup outer pagination controls on this table control

            Me.BindPaginationControls()

            Dim rep As Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
    
            ' Make sure you actually have a repeater for this rowset in the template.
            If rep Is Nothing Then
                Return
            End If
    
            rep.DataSource = Me.DataSource
            rep.DataBind()
    
            Dim index As Integer = 0
            Dim repItem As RepeaterItem
            For Each repItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                ' Repeater items and DataSource share one index. UIData can be shorter, because
                ' blank added rows or freshly loaded rows may have no preserved data, so its index
                ' is checked first.
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows marked for deferred deletion stay in the repeater but are hidden. They
                ' still post back, so SaveData can delete them later.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next repItem

            Me.SetOrderSort1()
            Me.SetSortByLabel1()
            
            ' Load table level button, rows and other non row based columns.
            Me.SetAddButton()
            Me.SetDeleteButton()
            
            Me.SetActions1Button()
            
            Me.SetFilters1Button()
            Me.SetFormulaControls()
            Me.SetFilters1Button()
        End Sub
        
        Public Overridable Sub SetFormulaControls()
        End Sub
    
        
        Public Overridable Sub RegisterPostback()
                       
        End Sub
    
        ''' Evaluates the passed formula in the formula
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Variables are cleared first so a reused evaluator does not carry values from an
            ' earlier formula.
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim entry As KeyValuePair(Of String, Object)
                For Each entry In variables
                    e.Variables.Add(entry.Key, entry.Value)
                Next entry
            End If

            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me
            Dim Result As Object = e.Evaluate(formula)


            ' A null result is shown as an empty string.
            If Result Is Nothing Then
                Return ""
            End If
        
            If Not String.IsNullOrEmpty(format) Then
                ' The format argument is applied only when the formula has no Format( call of its
                ' own, so the formula's own formatting wins.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    ' If the format is passed in then just use that
                    Return BaseFormulaUtilsGEN.Format(Result, format)
                End If
            End If

            ' Return the default formmatting
            Return Result.ToString()
        End Function
            
        ''' <summary>
        ''' These overloads fill in defaults: includeDS True and no evaluator, so a new
        ''' FormulaEvaluator is created.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing) 'pass through with changed signature
            
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing) 'pass through with changed signature
            
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing) 'pass through with changed signature
            
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e) 'pass through with changed signature

        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            'calls default DS formula
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing) 'pass through with changed signature

        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            'calls default DS formula
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing) 'pass through with changed signature

        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing) 'pass through with changed signature
            
        End Function
    
        ''' This function can be used to reset the control to its initial state.
        Public Overridable Sub ResetControl()
          
            Me.OrderSort1.ClearSelection()
            ' Reset column sorting.
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
               Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
               Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Reset to first page.
            Me.PageIndex = 0
    
        End Sub
        ''' This function can be used to reset the control from the first page.
        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub
    
        Protected Overridable Sub BindPaginationControls()
            
            ' Setup the pagination controls.
          
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' The page number is shown 1-based, and shown as "0" when the page holds no stored
                ' records.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If

            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

          
            ' Enable First/Previous buttons.
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

            ' Enable Last/Next buttons.
            If Me._TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            Else
                If Me._TotalPages = 0 Then
                    Me.Pagination.LastPage.Enabled = False
                Else
                    Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
                End If
            End If

            ' Update the Next button
            If Me._TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            Else
                If Me._TotalPages = 0 Then
                    Me.Pagination.NextPage.Enabled = False
                Else
                    Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = Me.TotalPages - 1)
                End If
            End If

            ' Enable Previous button
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)
        End Sub
    

        ''' Save data from the controls, but don't add or remove records.
        Public Overridable Sub SaveData()
        
            Dim rc As ApplicationsTableControlRow
            For Each rc In Me.GetRecordControls()
                ' Deferred-deleted rows are hidden, so this check must come before the Visible
                ' check or they would be skipped. Hidden rows that are not in the list are neither
                ' saved nor deleted.
                If Me.InDeletedRecordIds(rc) Then
                    rc.Delete()
                ElseIf rc.Visible Then
                    rc.SaveData()
                End If
            Next rc
            ' These flags make PreRender reload from the database. Clearing IsNewRecord and
            ' DeletedRecordIds afterwards stops the next postback from treating saved rows as new
            ' or deleting them again.
            Me.DataChanged = True
            Me.ResetData = True
            
            For Each rc In Me.GetRecordControls()
                rc.IsNewRecord = False
            Next rc
            Me.DeletedRecordIds = Nothing
        
        End Sub
    
        ''' Event handler for the Table-Level Event Before Tabble Filter Create.
        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
          
            Dim join As New CompoundFilter()
            Return join
        
        End Function
    
        ''' Event handler for the Table-Level Event.Before Order By Create.
        Public Overridable Function CreateOrderBy() As OrderBy
            ' To provide initial sort order(s), change the arguments of
            ' the default constructor of the OrderBy class
            Return Me.CurrentSortOrder
        End Function
    
    
        ''' Event handler for the Table-Level Event.Before Where Clause Create.
        Public Overridable Function CreateWhereClause() As WhereClause
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' Create Where clause for each column with a filter.
            Dim AndSearch As Boolean = False
            Dim OrSearch As Boolean = False
            ' Variables for Search Fields
            Dim kSearch As New KeyValue
            
            Dim pageObject As JobOpeningsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "JobOpeningsRecordControl"), JobOpeningsRecordControl)
                
                   If Not IsNothing(pageObject) AndAlso Not IsNothing(pageObject.GetRecord()) _
                                AndAlso pageObject.GetRecord().IsCreated AndAlso Not IsNothing(CType(pageObject.GetRecord, JobOpeningsRecord).ID0) Then
                    ' The grid shows only applications whose JobOpeningID equals the ID0 of the
                    ' job opening record on the same page. The same key is written to session so
                    ' the search-text overload of CreateWhereClause can rebuild this filter.
                    wc.iAND(ApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, CType(pageObject.GetRecord, JobOpeningsRecord).ID0.ToString())
                    kSearch.AddElement(ApplicationsTable.JobOpeningID.InternalName, CType(pageObject.GetRecord, JobOpeningsRecord).ID0.ToString())
                Else
                     ' When there is no job opening record, or it is not yet stored, no query
                     ' runs. LoadData then binds an empty array plus any added rows and sets both
                     ' totals to 0.
                     wc.RunQuery = False  
                     Return wc
                End If
            
            System.Web.HttpContext.Current.Session("ApplicationsTableControlWhereClause") = kSearch.ToXmlString()

            Return wc
        End Function
    
        ''' Event handler for the Table-Level Event.Before Where Clause Create.
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' Create Where clause for each column with a filter.
            Dim AndSearch As Boolean = False
            Dim OrSearch As Boolean = False
            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"),String)
            Dim sessionWhereClause As String = DirectCast(HttpContext.Current.Session("ApplicationsTableControlWhereClause"),String)

            ' The filter comes only from the session key written by the other overload. Without
            ' it, the clause has no conditions.
            If sessionWhereClause IsNot Nothing AndAlso KeyValue.IsXmlKey(sessionWhereClause) Then
                Dim selectedRecordKey As KeyValue = KeyValue.XmlToKey(sessionWhereClause)
                If Not IsNothing(selectedRecordKey) AndAlso selectedRecordKey.ContainsColumn(ApplicationsTable.JobOpeningID) Then
                    
                    wc.iAND(ApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, selectedRecordKey.GetColumnValue(ApplicationsTable.JobOpeningID).ToString())
                    
                End If
            End If
                
            Return wc
        End Function
        
        ''' Gets called for every row in the grid while returning the recordset 
        ''' of records matching the search keyword.
        ''' The developer can choose to add this row to the grid 'resultList' 
        ''' by returning a true. 'prefixText' is the search keyword.
        ''' 'resultItem' is the suggestion item text corresponding to one of the 
        ''' columns in the database. If the same database column is to be used to 
        ''' populate the suggestions, dev can directly use the 'resultItem' string.
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
                        ByVal resultItem As String, _
                        ByVal columnLength As Integer, _
                        ByVal AutoTypeAheadDisplayFoundText As String, _
                        ByVal autoTypeAheadSearch As String, _
                        ByVal AutoTypeAheadWordSeparators As String, _
                        ByVal resultList As ArrayList) As Boolean
                        Return FormatSuggestions(prefixText,resultItem,columnLength,AutoTypeAheadDisplayFoundText,autoTypeAheadSearch,AutoTypeAheadWordSeparators,resultList,False)
                        End Function
        
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
                        ByVal resultItem As String, _
                        ByVal columnLength As Integer, _
                        ByVal AutoTypeAheadDisplayFoundText As String, _
                        ByVal autoTypeAheadSearch As String, _
                        ByVal AutoTypeAheadWordSeparators As String, _
                        ByVal resultList As ArrayList, _
                        ByVal stripHTML As Boolean) As Boolean
            
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
           
            ' This is a case-insensitive position under the current culture, and -1 when the
            ' prefix is not found.
            Dim iIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim formattedString As String = ""
            Dim bWordsStartingWith As Boolean = False
            Dim bUsersSearchAdded As Boolean = False

            ' Create a regex for finding the word separator.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And iIndex <> 0 Then
                ' The separator text is placed into the pattern unescaped, so any regex characters
                ' in it act as pattern syntax.
                Dim wordSepRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                ' Find the match near a word separator
                If wordSepRegex.IsMatch(resultItem) Then
                    iIndex = wordSepRegex.Match(resultItem).Index
                    bWordsStartingWith = True
                End If
                ' If there but no match at the word separator, find it elsewhere
                If iIndex >= 0 AndAlso Not resultItem(iIndex).ToString() = " " Then
                    Dim restOfWordsRegex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If restOfWordsRegex.IsMatch(resultItem) Then
                        iIndex = restOfWordsRegex.Match(resultItem).Index
                        bWordsStartingWith = True
                    End If
                End If
            End If
          
            ' The item is kept when the prefix starts the text, starts a word, or when matches
            ' anywhere are allowed.
            If iIndex = 0 Or bWordsStartingWith Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' generates first diaplay text
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' If the match is found in an entire word, find the beginning of the word
                    Dim wordSepRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If wordSepRegex.IsMatch(resultItem) Then
                            iIndex = wordSepRegex.Match(resultItem).Index
                            bWordsStartingWith = True
                        End If
                    End If

                    ' Get the substring with whole words
                    If Len(resultItem) - iIndex <= columnLength Then
                        If iIndex = 0 Then
                            formattedString = resultItem
                        Else
                            formattedString = resultItem.Substring(iIndex)
                        End If
                    Else
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex, iIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CType rounds half to even, so a columnLength of 25 gives 12 and 15 gives 8.
                    Dim prefixWordLenHalved As Integer = CType(columnLength / 2, Integer)
                    ' Short text is shown whole. A match near the end shows the last columnLength
                    ' characters, and a match near the start shows the first ones. Otherwise the
                    ' window is centred on the match. For example, with columnLength 20 and iIndex
                    ' 35 the window is 25 to 45.
                    If Len(resultItem) <= columnLength Then
                        formattedString = resultItem
                    ElseIf iIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - iIndex < prefixWordLenHalved Then
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf iIndex <= prefixWordLenHalved Then
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex - prefixWordLenHalved, iIndex - prefixWordLenHalved + columnLength, StringUtils.Direction.Both)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' The end is pushed to the first whitespace after the end of the match, or to the
                    ' end of the text. Then at most columnLength characters before it are kept.
                    Dim wordSepRegex As New Regex("\s", RegexOptions.IgnoreCase)
                    ' If the match is found in an entire word, find the end of the word
                
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(iIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), iIndex + 1) Else endOfMatch = iIndex + 1
                    If wordSepRegex.IsMatch(resultItem, endOfMatch) Then
                        iIndex = wordSepRegex.Match(resultItem, endOfMatch).Index
                    Else
                        iIndex = resultItem.Length
                    End If
                    ' limit the end iIndex of the substring if above logic fails
                    If iIndex > Len(resultItem) Then
                        iIndex = Len(resultItem)
                    End If
                    If iIndex <= columnLength Then
                        formattedString = resultItem.Substring(0, iIndex)
                    Else
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex - columnLength, iIndex, StringUtils.Direction.Backward)
                    End If
                End If

                ' Get the index of the prefixTest inside the formatted substring
                Dim sIndex As Integer = formattedString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' If prefixText is not there in the substring, then avoid showing this item in the list.
                If sIndex < 0 Then
                    Return False
                End If
                Dim regexBeginCarriageReturn As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim iBeginIndex As Integer = -1
                Dim iEndIndex As Integer = -1
                
                ' The text is cut to the single line that holds the match. Everything from the
                ' first line break after the match is dropped, and sIndex stays valid because the
                ' cut lies after it.
                If regexBeginCarriageReturn.IsMatch(formattedString, sIndex) Then
                    iBeginIndex = regexBeginCarriageReturn.Match(formattedString, sIndex).Index
                End If
            
                If iBeginIndex > -1 Then
                    formattedString = formattedString.Substring(0, iBeginIndex)
                End If
            
                ' RightToLeft starting at sIndex finds the line break just before the match. The
                ' text up to and including that break is removed.
                Dim regexEndCarriageReturn As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            
                If regexEndCarriageReturn.IsMatch(formattedString, sIndex) Then
                    iEndIndex = regexEndCarriageReturn.Match(formattedString, sIndex).Index
                End If
                
                If iEndIndex > -1 Then
                    formattedString = formattedString.Substring(iEndIndex + regexEndCarriageReturn.Match(formattedString, sIndex).Length)
                End If
            
                If Not String.IsNullOrEmpty(formattedString) Then
                    ' Duplicate suggestions are skipped, and True is returned only when an item
                    ' was added.
                    If Not resultList.Contains(formattedString) Then
                        ' add this row to the grid for display
                        resultList.Add(formattedString)
                        bUsersSearchAdded = True
                    End If
                End If
            End If
            Return bUsersSearchAdded
        End Function
    
        ''' Gets the value returned by the Page Size control.
        Protected Overridable Sub GetPageSize()
            If Not Me.Pagination.PageSize.Text.Trim() = "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub
    
        ''' Add any newly created records to this dataset.
        Protected Overridable Sub AddNewRecords()
        
            Dim newRecordList As New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
        
                Dim rep As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
                If rep Is Nothing Then
                  Return
                End If
                Dim repItem As RepeaterItem
                For Each repItem In rep.Items
                    Dim recControl As ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
              
                    If recControl.Visible AndAlso recControl.IsNewRecord Then
                
                ' Create a new record and add it to the list.
                        Dim rec As New ApplicationsRecord()
            
                        
                        If recControl.Address.Text <> "" Then
                            rec.Parse(recControl.Address.Text, Business.ApplicationsTable.Address)
                        End If
                        If recControl.AvaliableToStart.Text <> "" Then
                            rec.Parse(recControl.AvaliableToStart.Text, Business.ApplicationsTable.AvaliableToStart)
                        End If
                        If recControl.City.Text <> "" Then
                            rec.Parse(recControl.City.Text, Business.ApplicationsTable.City)
                        End If
                        If recControl.EmailAddress.Text <> "" Then
                            rec.Parse(recControl.EmailAddress.Text, Business.ApplicationsTable.EmailAddress)
                        End If
                        If recControl.FirstName.Text <> "" Then
                            rec.Parse(recControl.FirstName.Text, Business.ApplicationsTable.FirstName)
                        End If
                        If recControl.HomePhone.Text <> "" Then
                            rec.Parse(recControl.HomePhone.Text, Business.ApplicationsTable.HomePhone)
                        End If
                        If recControl.Image.Text <> "" Then
                            rec.Parse(recControl.Image.Text, Business.ApplicationsTable.Image)
                        End If
                        If recControl.LastName.Text <> "" Then
                            rec.Parse(recControl.LastName.Text, Business.ApplicationsTable.LastName)
                        End If
                        If recControl.SSN.Text <> "" Then
                            rec.Parse(recControl.SSN.Text, Business.ApplicationsTable.SSN)
                        End If
                        If MiscUtils.IsValueSelected(recControl.State) Then
                            rec.Parse(recControl.State.SelectedItem.Value, Business.ApplicationsTable.State)
                        End If
                        If recControl.WorkPhone.Text <> "" Then
                            rec.Parse(recControl.WorkPhone.Text, Business.ApplicationsTable.WorkPhone)
                        End If
                        If recControl.ZIP.Text <> "" Then
                            rec.Parse(recControl.ZIP.Text, Business.ApplicationsTable.ZIP)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next repItem
            End If
                
            ' Add any new record to the list.
            Dim index As Integer = 0
          
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next index
            ' The counter is cleared so a single Add click adds exactly one blank row, even though
            ' LoadData may run more than once.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            End If

            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
            
        End Sub
            
        ''' Create a string with all the deleted record Ids so that they can be deleted on save.
        Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
            ' A new row has no stored record to delete, so it is only hidden and never listed.
            If rec.IsNewRecord() Then 
              Return 
            End If
        
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are wrapped in brackets and joined with commas, such as "[5],[12]". The brackets
            ' make InDeletedRecordIds match whole ids only, so "[1]" is not found inside "[12]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
              Return False
            End If
        
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

        ''' Holds a list of Ids that need to be deleted when the data is saved.
        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set
                Me._DeletedRecordIds = Value
            End Set
        End Property

        Private _DeletedRecordIds As String

        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1

        ''' Get Set Methods for Total Pages.
        Public Property TotalPages() As Integer
            Get
                ' -1 marks "not computed". Reading the value may run a count query through
                ' TotalRecords. For example, 23 records at page size 10 give 3 pages.
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(Me.TotalRecords) / Me.PageSize))
                End If
                Return Me._TotalPages
            End Get
            Set
                Me._TotalPages = Value
            End Set
        End Property

        ''' Get Set Methods for Last page.
        Protected _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set
                Me._DisplayLastPage = Value
            End Set
        End Property

        ''' Get Set Methods for Total records.
        Public Property TotalRecords() As Integer
            Get
                ' If _TotalRecords = -1 then set _TotalRecords to total number of records in the table.
                If Me._TotalRecords < 0 Then
                    Me._TotalRecords = ApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                Return Me._TotalRecords
            End Get
            Set
                ' TotalPages is recalculated only when PageSize is positive, which avoids dividing
                ' by zero.
                If Me.PageSize > 0 Then 
                    Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        
        ''' current sort order for ApplicationsTableControl grid
  
        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set
                Me._CurrentSortOrder = Value
            End Set
        End Property

        ''' <summary>
        ''' This is a typed view over the base class's _DataSource field.
        ''' </summary>
        Public Shadows Property DataSource() As ApplicationsRecord()
            Get
                Return CType(Me._DataSource, ApplicationsRecord())
            End Get
            Set
                Me._DataSource = Value
            End Set
        End Property

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' The grid is rebuilt only when a handler changed data or state and no error was
                ' flagged, so a failed action keeps the user's input on screen.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Reload and rebind the grid when the data has changed.
                    Dim added As Boolean = Me.AddNewRecord > 0
                    Me.LoadData()
                    Me.DataBind()
                    If added Then
                        Me.SetFocusToAddedRow()
                    End If
                End If
            Catch ex As Exception
                ' Errors during reload are shown as an alert instead of being thrown.
                ' EndTransaction runs either way.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        ''' Moves the focus to the first editable control of the newly added row.
        Protected Overridable Sub SetFocusToAddedRow()
            ' New rows are placed at the top, so the first new row found is the one just added.
            ' Focus goes to its first visible editable child control, and UpdatePanel1 is
            ' refreshed when the page has it.
            Dim rep As Repeater = CType(Me.FindControl("ApplicationsTableControlRepeater"), Repeater)
            If rep IsNot Nothing Then
                If rep.Items.Count = 0 Then
                    Return
                End If
                Dim repItem As RepeaterItem
                For Each repItem In rep.Items
                    Dim recControl As ApplicationsTableControlRow = CType(repItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                    If recControl.IsNewRecord Then
                        Dim field As Control
                        For Each field In recControl.Controls
                            If field.Visible AndAlso Me.Page.IsControlEditable(field, False) Then
                                field.Focus()
                                Dim updPan As UpdatePanel = CType(Me.Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                                If updPan IsNot Nothing Then
                                    updPan.Update()
                                End If
                                Return
                            End If
                        Next field
                        Return
                    End If
                Next repItem
            End If
        End Sub
#End Region
        
#Region "Generated Property Setters"

        Public Overridable Sub SetSortByLabel1()
                    
        End Sub
                    
        Public Overridable Sub SetOrderSort1()
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        End Sub
    
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
        
    
            Me.OrderSort1.Items.Clear()
            ' Add the Please Select item.
    
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
            ' Each value is "<column name> Asc|Desc". OrderSort1_SelectedIndexChanged parses this
            ' format, so the names must match ApplicationsTable column names.
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Address {Txt:Ascending}"), "Address Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Address {Txt:Descending}"), "Address Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Ascending}"), "AvaliableToStart Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Avaliable To Start {Txt:Descending}"), "AvaliableToStart Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("City {Txt:Ascending}"), "City Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("City {Txt:Descending}"), "City Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Ascending}"), "FirstName Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("First Name {Txt:Descending}"), "FirstName Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Home Phone {Txt:Ascending}"), "HomePhone Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Home Phone {Txt:Descending}"), "HomePhone Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Ascending}"), "SSN Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Social Security Number {Txt:Descending}"), "SSN Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("State {Txt:Ascending}"), "State Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("State {Txt:Descending}"), "State Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Work Phone {Txt:Ascending}"), "WorkPhone Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("Work Phone {Txt:Descending}"), "WorkPhone Desc"))
            
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("ZIP {Txt:Ascending}"), "ZIP Asc"))
          
            Me.OrderSort1.Items.Add(New ListItem(Page.ExpandResourceValue("ZIP {Txt:Descending}"), "ZIP Desc"))
            ' A saved value that is not in the list is ignored here. The check below then clears
            ' any selection that names a missing item.
            Try
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch
            End Try

            If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing Then
                Me.OrderSort1.SelectedValue = Nothing
            End If
        
        End Sub
                                                           

#End Region

#Region " Preserving and retrieving page state"

        ''' Restores the page state that was saved in the ViewState.
        
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            ' Load the Order By information with this ViewState. 
            Dim orderByXml As String = CType(Me.ViewState("ApplicationsTableControl_OrderBy"), String)
            If orderByXml IsNot Nothing AndAlso orderByXml.Trim() <> "" Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(orderByXml)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Dim pageIndex As String
            
            ' get the Pagination control for the control
            Dim pageNumberControl As Control = Me.FindControl("Pagination")
            Dim PaginationTypeValue As String = ""
            If Not pageNumberControl Is Nothing Then
                Dim PaginationSummary As Control = pageNumberControl.FindControl("_Summary")
            
                If Not PaginationSummary Is Nothing Then
                    If CType(PaginationSummary, TextBox).Text.Equals("Infinite Pagination") Then
                        PaginationTypeValue = "Infinite Pagination"
                    End If
                    If CType(PaginationSummary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        PaginationTypeValue = "Infinite Pagination Mobile" 
                    End If
                End If
            End If
        
            ' Infinite pagination keeps its own position, so the page index is not restored from
            ' ViewState. On the mobile variant, the index is reset to 0 unless the query string
            ' contains "InfiIframe".
            If Not PaginationTypeValue.Equals("Infinite Pagination") Then 
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso PaginationTypeValue.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                        
                pageIndex = CType(ViewState("Page_Index"), String)
                If pageIndex IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndex)
                End If
            End If

            Dim pageSize As String = CType(ViewState("Page_Size"), String)
            If pageSize IsNot Nothing Then
                Me.PageSize = CInt(pageSize)
            End If
            
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
          
        End Sub

        ''' Save the state information in a ViewState control
        ''' object before sending a page to the client.
        
        Protected Overrides Function SaveViewState() As Object
            
            ' ViewState is written before MyBase.SaveViewState so these values are part of the
            ' state it returns.
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            Me.ViewState("Page_Index") = Me.PageIndex
        
            Me.ViewState("Page_Size") = Me.PageSize
            Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function
    
#End Region

#Region "Set Button Properties"

        Public Overridable Sub SetAddButton()
            
        End Sub
        Public Overridable Sub SetDeleteButton()
            
        End Sub
        
        Public Overridable Sub SetActions1Button()
            
        End Sub
        
        Public Overridable Sub SetFilters1Button()
            ' The arrow image path is relative to the page folder.
            Dim FiltersButton As IThemeButtonWithArrow = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            FiltersButton.ArrowImage.ImageUrl="../Images/ButtonExpandArrow.png"
        End Sub

#End Region

#Region "Process Button Click functions"

        ''' Button Click functions, these functions are called when the
        ''' event is triggered by the control, either in the grid or other button
        ''' clicks etc in the page UI.

        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
            Me.PageIndex = 0
            Me.DataChanged = True
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
            ' Only the flag is set here. LoadData works out the last page index from the record
            ' count.
            Me.DisplayLastPage = True
            Me.DataChanged = True
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
            ' There is no upper bound here. If this passes the last page, LoadData finds no rows
            ' and switches to the last page.
            Me.PageIndex += 1
            Me.DataChanged = True
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                
            Me.DataChanged = True
            Me.PageSize = Me.Pagination.GetCurrentPageSize()
            ' The shown page number is 1-based, so 1 is subtracted. Text that is not a number
            ' throws, and the error is shown as an alert. A shown "0" gives -1, which LoadData
            ' resets to 0.
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                Me.DataChanged = True
            End If
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
                
            ' 'Call Datachanged and increase the addnew record by 1.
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

        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
                ' A refreshed form post is ignored, so resubmitting the page does not mark rows a
                ' second time.
                If Not Me.Page.IsPageRefresh Then
            
                    ' Passing True only hides the selected rows and records their ids. The
                    ' database delete happens in SaveData.
                    Me.DeleteSelectedRecords(True)
                    Me.SetFormulaControls()
                    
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

        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
            
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub
    
#End Region

#Region "Process events"

        ' event handler for OrderSort1
        
        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
                       
            ' Get the selected value of the Drop-Down List
            Dim OrderSortCriteria As String = OrderSort1.SelectedValue.ToUpper()
            Dim OrderSortArray As String() = Split(OrderSortCriteria, " ")
            Dim sortItem As OrderByItem
                    
            
            If Not OrderSortCriteria = "" Then          
                
                ' The last word is the sort direction and the rest is the column name. For
                ' example, "FirstName Asc" becomes "FIRSTNAME ASC", which splits into
                ' ["FIRSTNAME", "ASC"] and leaves the criteria "FIRSTNAME". The loop below maps
                ' that upper-cased name to the column's InternalName.
                OrderSortCriteria = OrderSortCriteria.Replace(OrderSortArray(OrderSortArray.Length - 1), "").TrimEnd()
                
                ' We need to get the column name from the displayname
                Dim col As BaseColumn
                For Each col In ApplicationsTable.GetColumns()
                  If col.Name.ToUpper() = OrderSortCriteria Then          	
                      OrderSortCriteria = col.InternalName.ToString()           
                  End If
                Next 
            End If
              
            ' Find existing sort item
            sortItem = Me.CurrentSortOrder.Find(ApplicationsTable.GetColumnByName(OrderSortCriteria))
            If (sortItem Is Nothing) Or (Me.CurrentSortOrder.Items IsNot Nothing) Then
        
                If ApplicationsTable.GetColumnByName(OrderSortCriteria) IsNot Nothing Then
                    ' A new choice replaces the whole sort, so the grid is sorted by one column at
                    ' a time.
                    Me.CurrentSortOrder.Reset()
                End If
        
                ' A GeoOrderBy is swapped for a plain OrderBy before a column sort is added.
                If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                    Me.CurrentSortOrder = new OrderBy(True, False)
                End If
        
                If Not OrderSortCriteria = "--PLEASE_SELECT--" Then
                  If ApplicationsTable.GetColumnByName(OrderSortCriteria) IsNot Nothing Then
                    If OrderSortArray(OrderSortArray.Length - 1).Contains("ASC") Then
                        Me.CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(OrderSortCriteria), OrderByItem.OrderDir.Asc)
                        
                    ElseIf OrderSortArray(OrderSortArray.Length - 1).Contains("DESC") Then
                        Me.CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(OrderSortCriteria), OrderByItem.OrderDir.Desc)
                         
                    End If
                  End If  
                End If
          
            End If
                  
            ' Set DataChanged to True to rebind after sort
            Me.DataChanged = True
          
        End Sub
    
#End Region

#Region "Helper functions"

        Public Overloads Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overloads Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                ' The first checked row supplies the record. A URL with "{" placeholders and no
                ' checked row raises the localized no-selection error.
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
                if recCtl IsNot Nothing Then
                  rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
                if recCtl IsNot Nothing Then
                  rec = recCtl.GetRecord()
                End If
                ' When includeSession is False, the five-argument overload is called with False so
                ' session values are not used in the URL.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt,false)
        
                End If
            End If
            Return url
        
        End Function

    
        ''' <summary>
        ''' Positions count all rows, hidden ones included, in the order GetRecordControls returns
        ''' them.
        ''' </summary>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer = 0
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked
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
            Return selectedList(0)
            
        End Function

        Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow()
        
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())
        End Function

        ''' Deletes the selected row(s) from database.
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
        
            Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            
            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In recList
                If deferDeletion Then
              
                    If Not recCtl.IsNewRecord Then
                
                        Me.AddToDeletedRecordIds(recCtl)
                
                    End If
                    recCtl.Visible = False
           
                    recCtl.SelectRow1.Checked = False
             
                Else
              
                    recCtl.Delete()
          
                    ' Setting the DataChanged to True results in the page being refreshed with the
                    ' most recent data from the database. This happens in PreRender event based
                    ' on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next
        
        End Sub

        ' Returns all the row controls of this table.
        Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
            
            
            Dim recList() As Control = MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
            Dim recCtlList As New List(Of ApplicationsTableControlRow)()
            Dim recCtl As ApplicationsTableControlRow
            For Each recCtl In recList
                
                recCtlList.Add(recCtl)
            Next
            Return recCtlList.ToArray()
        
        End Function
    
        ''' <summary>
        ''' DirectCast throws when the hosting page is not a BaseApplicationPage.
        ''' </summary>
        Public ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
    
#End Region

#Region "Template Control Setting Methods"

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        
          ' Save filter controls to values to session.
          
            Me.SaveToSession(OrderSort1, OrderSort1.SelectedValue)
            
            If Not Me.CurrentSortOrder Is Nothing Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
        
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
            
        End Sub
        
        ''' <summary>
        ''' This runs on every Load, so the sort choice and page path are in session before any Ajax
        ''' request reads them.
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            
          ' Save filter controls to values to session.
          SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            
            System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
            
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
          ' Clear filter controls values from the session.
          
            Me.RemoveFromSession(OrderSort1)
            
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
        
            Me.RemoveFromSession(Me, "DeletedRecordIds")
            
        End Sub

#End Region
        
End Class

End Namespace
