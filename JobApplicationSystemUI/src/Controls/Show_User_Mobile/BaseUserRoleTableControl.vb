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
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_User_Mobile

#Region "Section 1: System generated code. Do not modify."
Public Class BaseUserRoleTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' DirectCast throws InvalidCastException if the control is placed on a page that
                ' does not derive from BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#Region "Event Handlers"
        
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        ' Setup the sorting order.
        If InSession(Me, "Order_By") Then
            ' Sort, page size and page index come from session if SaveControlsToSession stored
            ' them. Otherwise the defaults are a page size of 20 and the first page.
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If

        ' Setup default pagination settings.
            
        PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
        PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        
    End Sub
    
    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SaveControlsToSession_Ajax()
          
        ' Setup the pagination events.
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        
        ' Control Initializations.
        
        Dim js As String = ""
        js = ""
        
    End Sub

    Public Overridable Sub LoadData()

        Try

            ' Read Data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            ' The returned records can be modified in the DataSource event handler.
        
            Dim joinClause As CompoundFilter = CreateCompoundJoinFilter()
            Dim whereClause As WhereClause = CreateWhereClause()
                                    
            ' RunQuery is False when no created parent user record is on the page. The list is
            ' then shown empty, without a query. Totals are set to 0 so the Next and Last buttons
            ' are disabled.
            If Not whereClause Is Nothing AndAlso Not whereClause.RunQuery Then
                Dim alist As ArrayList = New ArrayList(0)
                Me.DataSource = CType(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

                Me.AddNewRecords()
                
                Me._TotalRecords = 0
                Me._TotalPages = 0
            
                Return
            End If
            
            Dim orderBy As OrderBy = CreateOrderBy()
            
            Me.GetPageSize()
                
            ' When repeater is used, we have to check if the last page is to be selected.
            ' This is done here because we have to know the total number of records matching the criteria
            If Me.DisplayLastPage Then
                ' Gives the last page index from the record count. For example, 45 records at
                ' PageSize 20 gives Ceiling(2.25) = 3 pages, so index 2. With 0 records the result
                ' is -1, which the check below clamps to 0.
                Dim totalRecords As Integer = If(Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
                Dim lastPage As Integer = CType(Math.Ceiling(totalRecords / CDbl(Me.PageSize)), Integer)
                Me.PageIndex = lastPage - 1
             End If
            
            ' These clamps run after the last-page calculation, so an empty result or an
            ' out-of-range index typed by the user still ends up at a valid page.
            If(Me.PageIndex < 0)
                Me.PageIndex = 0
            End if
            
            If (Me.PageSize < 1)
                Me.PageSize = 1
            End If
            
            ' When blank rows are being added, the table is not queried again. Existing rows are
            ' rebuilt from their controls so unsaved edits survive, and UIData is filled in the
            ' same order as DataSource.
            If (Me.AddNewRecord > 0) Then
                
                Dim newRecordList As ArrayList = New ArrayList()
    
                ' Get the pre-existing records
                Dim ctrl As UserRoleTableControlRow
                For Each ctrl In  Me.GetRecordControls()
                    If Not ctrl.IsNewRecord Then
                        ctrl.DataSource = ctrl.GetRecord()
                        ctrl.GetUIData()
                        newRecordList.Add(ctrl.DataSource)
                    
                        Me.UIData.Add(ctrl.PreservedUIData())
                    End If
                Next ctrl
                
                ' Convert the arraylist to the array that the data source expects
                Me.DataSource = CType((newRecordList.ToArray(GetType(UserRoleRecord))), UserRoleRecord())
              
        
            Else
                ' Get the records from the database to display on the current page
                Me.DataSource = Me.GetRecords(joinClause, whereClause, orderBy, Me.PageIndex, Me.PageSize) 
            End If
            
            ' An empty page that is not already the last-page view usually means PageIndex is past
            ' the end, for example after deletes. The method then reloads once with
            ' DisplayLastPage set. The second call cannot recurse, because DisplayLastPage is now
            ' True, so AddNewRecords runs in that call instead.
            If BaseClasses.Utils.DbUtils.GetCreatedRecords(DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                Me.DisplayLastPage = True
                LoadData()
            Else
                Me.AddNewRecords()
            End If
            
        Catch ex As Exception
            ' Report the error message to the end user
        
            Dim msg As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                msg = msg & " InnerException: " & ex.InnerException.Message
            End If
                
            ' Rethrows with the inner message added. The new exception wraps ex.InnerException,
            ' not ex itself.
            Throw New Exception(msg, ex.InnerException)
        End Try
        
    End Sub
      
''' <summary>
''' Gets the data from the database for the current page
''' </summary>
Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

    ' Modify to use additional columns as required

    Dim selectColumns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

    ' As written, the column list is new and empty, so the default table query is always used. The
    ' code below runs only if columns are added to the list.
    If selectColumns.Count = 0 Then
        ' return the default array of records
        
        Return BaseUserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
       
    End If
        
    ' Create an instance of the table class. This instance will be used to 
    ' query the database.
    Dim DataTable As New UserRoleTable()
        
    '  Add the required columns
    DataTable.SelectedColumns.Clear()
    DataTable.SelectedColumns.AddRange(selectColumns)
    
 
    orderBy.ExpandForeignKeyColums = False
    
    Dim alist As ArrayList = DataTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
               
    Return CType(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
      
End Function

''' <summary>
''' Gets the total number of records matching given criteria
''' </summary>
Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer

    ' Modify to use additional columns as required

    Dim selectColumns As BaseClasses.Data.ColumnList = New BaseClasses.Data.ColumnList()

    If selectColumns.Count = 0
        ' Return result of query of default table
        Return BaseUserRoleTable.GetRecordCount(join, where)
    End If
              
    ' Create an instance of the table class. This instance will be used to 
    ' query the database.
    Dim dataTable As New UserRoleTable()
    
    
    '  Add the required columns
    dataTable.SelectedColumns.Clear()
    dataTable.SelectedColumns.AddRange(selectColumns)
        
    Return CInt(dataTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
      
End Function
        
    
    Public Overrides Sub DataBind()
    '
	' Load data from the database. After this method is called data is available in the 
	' DataSource property in the form of array of business records (e.g. USerRoleRecord[]).
    ' These records can be used to control what gets bound to the presentation. 

	' The DataSource property is an array of record business object that provides 
	' strongly typed access to the columns. To bind any custom controls or override
	' the populating of the pre-defined controls add handlers to the DataSource events
	' for the child table control (UserRoleTableControlRow).
	'  
		' Call the Base method
		MyBase.DataBind()
        
        ' Values restored from session in Control_Init are used only once. They are removed here,
        ' and later postbacks rely on ViewState instead.
        Me.ClearControlsFromSession()
        
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
        
        ' RoleID lookups are requested for the whole page in one call before any row binds.
        Me.PreFetchForeignKeyValues()
        
        ' Setup the pagination controls.
        BindPaginationControls()
	    
            ' Bind the repeater with the list of records to expand the UI.
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If
            
            
            rep.DataSource = Me.DataSource
            rep.DataBind()
            
            Dim index As Integer = 0
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem In rep.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserRoleTableControlRow = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                
                ' DataSource and UIData are parallel lists: UIData entry n belongs to row n.
                ' AddNewRecords inserts at the front of both to keep them aligned.
                recControl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recControl.PreviousUIData = Me.UIData(index)
                End If
                recControl.DataBind()
                ' Rows whose IDs were deferred for deletion stay hidden after every rebind until
                ' SaveData deletes them.
                recControl.Visible = Not Me.InDeletedRecordIds(recControl)
                index += 1
            Next
                
        Me.SetFormulaControls()
        
    End Sub

    
    Public Overridable Sub SetFormulaControls()
        'Override this method in UserRoleTableControl to set formula controls
    End Sub
    
    Public Sub PreFetchForeignKeyValues()
        If IsNothing(Me.DataSource) Then
            Return
        End If
        Page.PregetDfkaRecords(UserRoleTable.RoleID, Me.DataSource)
        
    End Sub

    

    Public Overridable Sub RegisterPostback()
    
        
    
    End Sub
    
    
' New formula evaluation code (no session code)

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
    End If
    ' Variables are cleared first, so a reused evaluator does not keep values from an earlier
    ' call.
    e.Variables.Clear()
    If Not variables Is Nothing Then
        Dim entry As KeyValuePair(Of String, Object)
        For Each entry In variables
            e.Variables.Add(entry.Key, entry.Value)
        Next
    End If
    
    e.DataSource = dataSourceForEvaluate
    e.CallingControl = Me
    
    Dim val As Object = e.Evaluate(formula)
    ' A formula that evaluates to Nothing is shown as an empty string.
    If val Is Nothing Then
        Return ""
    
    End If
    If Not String.IsNullOrEmpty(format) Then
        ' The format is applied here only when the formula does not call Format( itself, so the
        ' value is not formatted twice.
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
            Return Data.BaseFormulaUtilsGEN.Format(val, format)
        End If
    End If
    
    Return val.ToString()

End Function
    
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
End Function
    
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
End Function

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        
    Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    
End Function

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
    Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

End Function

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
End Function
    
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
End Function
    
Public Overridable Function EvaluateFormula(ByVal formula As String) As String
    Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
End Function
   
    Public Overridable Sub ResetControl()
    
        ' The sort is reset, then restored from session if one was saved there. The page index
        ' always returns to the first page.
        Me.CurrentSortOrder.Reset()
          
                   
        If InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        
        
        ' Setup default pagination settings.
                
        Me.PageIndex = 0
        
    End Sub

    Public Overridable Sub ResetPageControl()
    
        Me.PageIndex = 0
        
    End Sub
            
    
    ' bind the pagination controls
    Protected Overridable Sub BindPaginationControls()
        
      
        ' Setup the pagination controls.

        ' Bind the buttons for UserRoleTableControl pagination.

        Me.Pagination.CurrentPage.Text = If(BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0, (Me.PageIndex + 1).ToString(), "0")
    
        If Me.PageIndex = 0 
            Me.Pagination.FirstPage.Enabled = false
        Else
            Me.Pagination.FirstPage.Enabled = true
        End If
    
        
        ' A negative _TotalPages means the count has not been taken, so Last and Next stay
        ' enabled. 0 means no records, so both are disabled.
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = true
        
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            If Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = True
            End If
        End If
    
        If Me._TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = true
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            If Me.PageIndex = Me.TotalPages - 1 Then
                Me.Pagination.NextPage.Enabled = false
            Else
                Me.Pagination.NextPage.Enabled = true
            End If
        End If
        
        If Me.PageIndex = 0 Then
            Me.Pagination.PreviousPage.Enabled = false
        Else
            Me.Pagination.PreviousPage.Enabled = true
        End If
    
        
    End Sub

    Public Overridable Sub SaveData()

        ' Programmer can override to perform custom processing such as setting values in other controls

        ' For update and insert just loop through each row and save
        Dim rc As UserRoleTableControlRow
        For Each rc In  Me.GetRecordControls()
            
            ' Deferred deletes are carried out here. Hidden rows that are not in the deleted list
            ' are skipped rather than saved.
            If Me.InDeletedRecordIds(rc) Then
                ' For deleted rows,delete on the button click event to avoid 
                '  unnecessary database trip.
                
                rc.Delete()
                
            ElseIf rc.Visible Then
                ' No need to update rows that are not visible
                rc.SaveData()
            End If
        Next rc
        ' Set flags to ensure that the page reacts appropriately to the change in data.
        Me.DataChanged = True
        Me.ResetData = True
        ' After saving, no row counts as new. Because ResetData is True, AddNewRecords will not
        ' rebuild pending blank rows from the old controls.
        For Each rc In  Me.GetRecordControls()
            rc.IsNewRecord = False
        Next 
        ' Reset the deleted record list once the data is saved.
        Me.DeletedRecordIds = Nothing
        
    End Sub
    
Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
    Dim compoundFilter As CompoundFilter = New CompoundFilter()

   
        
    Return compoundFilter

End Function
         

   
    
    Public Overridable Function CreateOrderBy() As OrderBy
        ' You can create a dynamic SQL query by creating different Sort By expressions
        ' based on user selections, and return a different OrderBy object
        ' based on the user's selection.
        
        Return Me.CurrentSortOrder
    
    End Function

    
    Public Overridable Function CreateWhereClause() As WhereClause
        
        ' The shared table instance's inner filter is cleared so a filter left from earlier use
        ' does not combine with this one.
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim selectedOnly As Boolean = False
        Dim hasFilters As Boolean = False
        
        Dim keys As New KeyValue()
           Dim UserRecordControlObj As UserRecordControl = DirectCast(Utils.MiscUtils.FindControlRecursively(Page, "UserRecordControl"), UserRecordControl)    
           ' The role list is filtered by UserId0 only when the parent user record exists, is
           ' created and has a UserId0. Otherwise RunQuery is set to False, so LoadData skips the
           ' query.
           If Not IsNothing(UserRecordControlObj) AndAlso Not IsNothing(UserRecordControlObj.GetRecord()) AndAlso UserRecordControlObj.GetRecord().IsCreated AndAlso Not IsNothing(UserRecordControlObj.GetRecord().UserId0) Then
                wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, UserRecordControlObj.GetRecord().UserId0.ToString())
                
                ' The same key is written to session below, so the search overload can rebuild
                ' this filter without the parent control.
                keys.AddElement(UserRoleTable.UserId0.InternalName, UserRecordControlObj.GetRecord().UserId0.ToString())

           Else
                wc.RunQuery = false
                Return wc

           End If
           
        ' Save current UserRoleControl search criteria in session.
        System.Web.HttpContext.Current.Session("UserRoleTableControlWhereClause") = keys.ToXmlString()
    
        
        Return wc
    End Function
    
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
 
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        
        Dim selectedOnly As Boolean = False
        Dim hasFilters As Boolean = False
       
        Dim prevUrl As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"),String)
        ' If Master-Detail relationship exists between tables then
        ' retrieve related records of "Show_User" page
        
        Dim UserRoleTableControlWhereClause As String = DirectCast(System.Web.HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)
        ' If the session key is missing or is not valid key XML, the where clause is returned with
        ' no user filter.
        If Not UserRoleTableControlWhereClause Is Nothing AndAlso KeyValue.IsXmlKey(UserRoleTableControlWhereClause) Then
            Dim whereClauseKey As KeyValue = KeyValue.XmlToKey(UserRoleTableControlWhereClause)
            If Not IsNothing(whereClauseKey) AndAlso whereClauseKey.ContainsColumn(UserRoleTable.UserId0) Then

                wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, whereClauseKey.GetColumnValue(UserRoleTable.UserId0).ToString())

            End If
        End If
        
        Return wc
    End Function
 
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function

    
    ' common method to format the suggestions/results of a search that enables 
    ' auto-completion. This code should be called by classes that 
    ' override UserRoleTableControl code.
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        If stripHTML Then
            prefixText = Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        
        ' Finding the index of the first occurrence of the search-key depending on auto-completion setting i.e. whether string 
        ' should start with the search-key or all words in the string should start with the search-key.

        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

        Dim foundResult As Boolean = False
        Dim itemWithBold As String = ""
        Dim found As Boolean = False
        Dim lenStr As Integer = 0
        Dim lenEndStr As Integer = 0
               
        ' In words-starting mode, a match that is not at position 0 counts only if the separator
        ' pattern followed by the prefix matches. The index then moves to that match.
        If (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0) Then
            ' Find all words that start with search key
            Dim regExMatchStartWithPrefixText As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If regExMatchStartWithPrefixText.IsMatch(resultItem) Then
                ' Extracts all words that start with prefix text
                index = regExMatchStartWithPrefixText.Match(resultItem).Index()
                found = True
            End If
            If index >= 0 AndAlso resultItem.Chars(index).ToString() <> " " Then
                ' Match for word boundary
                Dim regExMatchWordBoundary As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regExMatchWordBoundary.IsMatch(resultItem) Then
                    index = regExMatchWordBoundary.Match(resultItem).Index()
                    found = True
                End If
            End If
                        
        End If
        
        ' The match is kept if it is at the start, was found at a word boundary, or the mode
        ' accepts matches anywhere.
        If index = 0 Or found = True Or (Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            'Set result length to be displayed
            If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                'Match first word that includes search key
                Dim regExMatchFromSearchTerm As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If regExMatchFromSearchTerm.IsMatch(resultItem) Then
                        index = regExMatchFromSearchTerm.Match(resultItem).Index()
                        found = True
                    End If
                End If

                ' If String length from Search Key to end of String is less than columnLength,result
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        itemWithBold = resultItem
                    Else
                        itemWithBold = resultItem.Substring(index)
                    End If
                Else
                    ' If String length from Search Key to end of String is greater than columnLength, display
                    ' substring minus 15 characters
                    itemWithBold = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, (index + columnLength), Utils.StringUtils.Direction.Forward)
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                'Get substring before and after Search Key appears
                lenStr = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemWithBold = resultItem
                ElseIf (index + Len(prefixText) >= Len(resultItem) - 1) OrElse Len(resultItem) - index < lenStr Then

                    ' If search key is between end of string and half result length (50 char) from end of string,
                    ' string minus 50 char will be displayed 
                    itemWithBold = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                ElseIf index <= lenStr Then

                    ' If search key is between start of string and half result length (50 char) from start of string,
                    ' First 100 char of string will be displayed
                    itemWithBold = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                Else
                    ' If Search Key index is anywhere else rather than start or end of string,
                    ' 50 chars before and after search key will be displayed
                    itemWithBold = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, (index - lenStr), (index - lenStr) + columnLength, Utils.StringUtils.Direction.Both)
                End If
            ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                'Match the first word ending with search key
     
                Dim regExMatchEndWithPrefixText As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Extends to the first whitespace after the matched text, or to the end of the
                ' text. The text is then cut to the last columnLength characters ending there.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If regExMatchEndWithPrefixText.IsMatch(resultItem, endOfMatch) Then
                    index = regExMatchEndWithPrefixText.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemWithBold = resultItem.Substring(0, index)
                Else
                    itemWithBold = Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, Utils.StringUtils.Direction.Backward)
                End If
                
            End If

            ' Trimming can drop the prefix itself. In that case no suggestion is produced and the
            ' result is False.
            lenEndStr = itemWithBold.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If lenEndStr < 0 Then
                Return false
            End If
                    
            ' Find start of sentence beginning with last index of full stop before search keyword 
            Dim regExSentenceStart As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim sentenceStart As Integer = -1
            If regExSentenceStart.IsMatch(itemWithBold, lenEndStr) Then
               sentenceStart = regExSentenceStart.Match(itemWithBold, lenEndStr).Index
            End If
            If sentenceStart > -1 Then
                itemWithBold = itemWithBold.Substring(0, sentenceStart)
            End If
                
            ' Find end of sentence beginning with first index of full stop after search keyword
            Dim regExSentenceEnd As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim sentenceEnd As Integer = -1
            If regExSentenceEnd.IsMatch(itemWithBold, lenEndStr) Then
                sentenceEnd = regExSentenceEnd.Match(itemWithBold, lenEndStr).Index()
            End If
            If sentenceEnd > -1 Then
                itemWithBold = itemWithBold.Substring(sentenceEnd + regExSentenceEnd.Match(itemWithBold, lenEndStr).Length)
            End If
                
            ' Empty or duplicate suggestions are not added. True is returned only when a new entry
            ' is added.
            If Not String.IsNullOrEmpty(itemWithBold) AndAlso Not resultList.Contains(itemWithBold) Then
                resultList.Add(itemWithBold)
                foundResult = True
            End If
        End If
        Return foundResult
    End Function
    
    Protected Overridable Sub GetPageSize()
        
    End Sub
    
    Protected Overridable Sub AddNewRecords()
    
        Dim newRecordList As ArrayList = New ArrayList()
        Dim newUIDataList As New List(Of Hashtable)
        
        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            Dim rep As System.Web.UI.WebControls.Repeater = CType(Utils.MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If
            
            Dim repItem As System.Web.UI.WebControls.RepeaterItem
            For Each repItem In rep.Items
            
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As UserRoleTableControlRow = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                
                If recControl.Visible AndAlso recControl.IsNewRecord Then
                
                    Dim rec As UserRoleRecord = New UserRoleRecord()
    
                
                    If recControl.RoleID.Text <> "" Then
                        rec.Parse(recControl.RoleID.Text, UserRoleTable.RoleID)
                    End If
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            
            Next
        End If
        
        ' Add any new empty records to the list. 
        Dim index As Integer = 0
        ' Blank records go to the front, so they show above existing rows. AddNewRecord is then
        ' reset to 0, so the request to add rows is used only once.
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New UserRoleRecord())
            newUIDataList.Insert(0, New Hashtable())
        Next
        ' Finally, add any new records to the DataSource.
        Me.AddNewRecord = 0
            
        If newRecordList.Count > 0 Then
            Dim finalList As ArrayList = New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)
           
            Me.DataSource = CType(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
          
        End If
        
        If newUIDataList.Count > 0 Then
            ' UI data is inserted at the front in the same order as the records, keeping the
            ' row-to-UIData alignment used in DataBind.
            Me.UIData.InsertRange(0, newUIDataList)
        End If
        
    End Sub
    
    
    
    Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
        ' New rows have no database record, so there is nothing to delete later. Hiding them is
        ' enough.
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' IDs are stored as "[id1],[id2]". The brackets make the IndexOf check match whole IDs
        ' only, so "[1]" is not found inside "[12]".
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub
    
    Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function

    Private _DeletedRecordIds As String
    
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(ByVal value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property
    
        
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        Try
            ' Loading and binding run inside one transaction. EndTransaction in Finally runs on
            ' both success and failure, and errors appear as an alert instead of propagating.
            DbUtils.StartTransaction
            
            Me.RegisterPostback()
            
            ' Data is reloaded only when no error was raised this request. This keeps the user's
            ' input on screen after a failed action.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                ' Make sure that the data is loaded
                ' Always reload the data to get the updated data since last when page was refreshed.
                
                Me.LoadData()
                Me.DataBind()
            End If
        
        Catch ex As Exception
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        
        ' The sort order is written to session only when it is a GeoOrderBy. Otherwise
        ' Control_Init falls back to the default order.
        If Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
    
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
    
    End Sub

    
    Protected Sub SaveControlsToSession_Ajax()
        ' Stores the page's app-relative path under a session key shared by every control that
        ' writes it. The search overload of CreateWhereClause reads it back.
        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        
        
        Me.RemoveFromSession(Me, "DeletedRecordIds")
       
        
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)
        
        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
                  
        ' Getting the url pagination type value. Default is Numeric.
        Dim paginationType As System.Web.UI.Control = Me.FindControl("Pagination")
        Dim paginationTypeValue As String = ""
        If (paginationType IsNot Nothing) Then
            Dim summary As System.Web.UI.Control = paginationType.FindControl("_Summary")
            If (summary IsNot Nothing) Then 
                ' For "Infinite Pagination" the restored page index is not applied. For "Infinite
                ' Pagination Mobile" it is reset to 0 unless the query string contains
                ' "InfiIframe".
                If (DirectCast(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination")) Then
                    paginationTypeValue = "Infinite Pagination"
                End If
				If (DirectCast(summary, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile")) Then
                    paginationTypeValue = "Infinite Pagination Mobile"
                End If
            End If
        End If
        ' Do not reset the page index for Infinite Pagination
        If(Not paginationTypeValue.Equals("Infinite Pagination"))
			
			If(Not (CType(Page, System.Web.UI.Page)).ClientQueryString.Contains("InfiIframe") AndAlso paginationTypeValue.Equals("Infinite Pagination Mobile"))
				ViewState("Page_Index") = 0
			End If
            Dim index As String = CType(ViewState("Page_Index"), String)
            If index IsNot Nothing Then
                Me.PageIndex = CInt(index)
            End If
        End If
    
        Dim size As String = CType(ViewState("Page_Size"), String)
        If size IsNot Nothing Then
            Me.PageSize = CInt(size)
        End If
    
      
        Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
       
    End Sub

    Protected Overrides Function SaveViewState() As Object
   
        If Not Me.CurrentSortOrder Is Nothing Then
            ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
            
        ViewState("Page_Index") = Me.PageIndex
        ViewState("Page_Size") = Me.PageSize
    
        ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        Return MyBase.SaveViewState()
    End Function

   
       ' Generate the event handling functions for pagination events.
        
    
    ' event handler for ImageButton 
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
       
        Try
            
            Me.PageIndex = 0
            Me.DataChanged = True
            
        Catch ex As Exception
            Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        
    End Sub
        
        
    ' event handler for ImageButton 
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
       
        Try
            
            ' LoadData works out the actual last page index from the record count when this flag
            ' is set.
            Me.DisplayLastPage = True
            Me.DataChanged = True
            
        Catch ex As Exception
            Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        
    End Sub
        
        
    ' event handler for ImageButton 
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
       
        Try
            
            ' There is no upper bound here. Moving past the end gives an empty page, and LoadData
            ' then falls back to the last page.
            Me.PageIndex += 1
            Me.DataChanged = True
            
        Catch ex As Exception
            Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        
    End Sub
        
        
    ' event handler for LinkButton 
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
       
        Try
            
            Me.DataChanged = True
            ' The typed page number is 1-based, so "3" gives index 2. Non-numeric text throws and
            ' is shown as an alert. Values out of range are corrected in LoadData.
            Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            
        Catch ex As Exception
            Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        
    End Sub
        
        
    ' event handler for ImageButton 
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
       
        Try
            
            If Me.PageIndex > 0 Then
                Me.PageIndex = Me.PageIndex - 1
                Me.DataChanged = True
                
            End If
        
        Catch ex As Exception
            Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        
    End Sub
         

#End Region

#Region "Helper Properties"
    
    Public Property TotalRecords() As Integer
        Get
            ' -1 marks the count as not yet fetched. It is queried lazily with the current join
            ' and where clauses.
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = UserRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If
        
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' Keeps TotalPages consistent with the count. For example, 41 records at PageSize 20
            ' gives 3 pages. This is skipped when PageSize is 0.
            If Me.PageSize > 0 Then
                Me.TotalPages = CType(Math.Ceiling(value / CDbl(Me.PageSize)), Integer)
            End If
            Me._TotalRecords = value
        End Set
    End Property
    
    Protected _TotalRecords As Integer = -1
    
    Public Property TotalPages() As Integer
        Get
            If Me._TotalPages < 0 Then
                Me.TotalPages = CType(Math.Ceiling(Me.TotalRecords / CDbl(Me.PageSize)), Integer)
        
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    
    Protected _TotalPages As Integer = -1
    
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    Protected _DisplayLastPage As Boolean
    
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set(ByVal value As OrderBy)
            Me._CurrentSortOrder = value
        End Set
    End Property
    
    Private _CurrentSortOrder As OrderBy = Nothing

   
    ' Get or Set the list of records for the FirstLastInput table. The DataSource 
    '  along with formatting and business rules displayed on the table is controled 
    ' by the Data Source.
    '
    ' Setting the DataSource will effect the repeated records in the UI
    '
	Public Shadows Property DataSource() As UserRoleRecord()
		Get
			Return CType(Me._DataSource, UserRoleRecord())
		End Get
		Set
			Me._DataSource = Value
		End Set
	End Property

	Public ReadOnly Property Pagination() As IPaginationMobile
		Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationMobile)
		End Get
	End Property
#End Region

#Region "Helper Functions"
         
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()
            ' The exception is thrown only when the URL has a "{" placeholder and no row is
            ' selected. Otherwise rec may be Nothing.
            if recCtl Is Nothing AndAlso url.IndexOf("{") >= 0
              ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As UserRoleRecord = Nothing
            if recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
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
        Dim recControl As UserRoleTableControlRow
        For Each recControl In  Me.GetRecordControls()
            ' The counter includes hidden rows, so the index is a position among all row controls.
            If recControl.SelectRow1.Checked Then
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
        Return selectedList(0)
        
    End Function

    Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()

        Dim selectedList As ArrayList = New ArrayList(25)
        Dim recControl As UserRoleTableControlRow
        For Each recControl In  Me.GetRecordControls()
            If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then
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
            ' Deferred deletion only hides the row and records its ID. The database delete happens
            ' in SaveData. Unchecking stops the hidden row from counting as selected later.
            If deferDeletion Then 
                If Not recCtl.IsNewRecord
                    
                    Me.AddToDeletedRecordIds(recCtl)
                
                End If
                recCtl.Visible = False
                
                recCtl.SelectRow1.Checked = False
                
            Else
                
                ' Immediate deletion goes to the database per row. The flags make PreRender reload
                ' from the database.
                recCtl.Delete()
                
                ' Setting the DataChanged to True results in page being refreshed with
                ' the most recent data from the database. This happens in PreRender event
                ' based on the current sort, search and filter criteria.
                Me.DataChanged = True
                Me.ResetData = True
                
            End If
        Next
        
    End Sub

    
    Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
        Dim recList() As System.Web.UI.Control = Utils.MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
        
        Dim list As List(Of UserRoleTableControlRow) = New List(Of UserRoleTableControlRow)()
        
        Dim recCtl As UserRoleTableControlRow
        ' The typed loop variable casts each control found. A control with this ID of another type
        ' would throw InvalidCastException.
        For Each recCtl In  recList
            list.Add(recCtl)
        Next
        Return list.ToArray()
        
    End Function

#End Region

End Class

#End Region
    
  
End Namespace
