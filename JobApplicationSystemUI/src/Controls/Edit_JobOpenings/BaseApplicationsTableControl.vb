#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_JobOpenings

#Region "Section 1: Do not modify this section."

''' <summary>
''' Table control that lists the applications for the job opening shown on the same page. Sort
''' order, page index, page size and pending deletions are kept between requests in view state and
''' session.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' Points at whichever EvaluateFormula overload matches the delegate's signature.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

  
#End Region

  
#Region "Section 3: Do not modify this section."


        Protected Overridable  Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            
            ' Setup the filter and search events.
        
            If Not Me.Page.IsPostBack Then
        
                Dim formulaValue As String = ""

                If InSession(Me.OrderSort1) Then
                    formulaValue = GetFromSession(Me.OrderSort1)
                End If
            
                ' The search placeholder text, literal or localized, counts as no value, so it is
                ' never added as a sort item.
                If StringUtils.InvariantEquals(formulaValue,"Search for",True) Or StringUtils.InvariantEquals(formulaValue,BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis",Nothing),True) Then
                    formulaValue = ""
                End If

                If formulaValue <> "" Then
                    ' The stored value is added as an item first so that SelectedValue has a
                    ' matching entry to select.
                    Me.OrderSort1.Items.Add(new ListItem(formulaValue, formulaValue))
                    Me.OrderSort1.SelectedValue = formulaValue
                End If

            End If
            
            ' Init runs on every request. These session values are used until view state, when
            ' present, replaces them.
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
                    
            ' The defaults are page size 10 and first page. A stored value that is not a number
            ' makes CInt throw.
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub
        
        ''' <summary>
        ''' Handlers added with AddHandler are not kept between requests, so they are wired on every
        ''' Load. Load runs before postback events are raised.
        ''' </summary>
        Protected Overridable  Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
                
            ' Show confirmation message on Click
            Me.SaveControlsToSession_Ajax()
            ' Returning False from confirm cancels the postback, so nothing is marked for
            ' deletion.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirm", "JobApplicationSystem") & """));")
          
            ' Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

        
  
            ' Setup the button events.
          
            Dim javaScript As String = ""
          
                  javaScript = ""
          
            AddHandler Me.AddButton.Click, AddressOf AddButton_Click
          
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click

         
            AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click

            AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click

            AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged
        
        End Sub

        Public Overridable  Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            Try
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                
                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause
                ' RunQuery is False when there is no saved parent job opening. The table then
                ' shows no records and zero pages, and only rows being added appear.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As new ArrayList(0)
                    Me.DataSource = DirectCast(alist.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
                    ' Add records to the list if needed.
                    Me.AddNewRecords()
                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Return
                End If

                ' Call OrderBy to determine the order in which data is retrieved from the database. This returns an object of the OrderBy class based on
                ' the selections the user makes at runtime. This object should be passed as an argument in your call to GetRecords.
                Dim sortOrder As OrderBy = CreateOrderBy
                
   
                
                ' Get the pagesize from the pagesize control.
                Me.GetPageSize()

                ' The page count is worked out here because the Last button does not know the
                ' total. Example: 23 records with page size 10 gives Ceiling(2.3) = 3 pages, so
                ' PageIndex becomes 2. With 0 records PageIndex becomes -1, which the next check
                ' raises to 0.
                If Me.DisplayLastPage Then
                    Dim recordCount As Integer = Me._TotalRecords
                    If recordCount < 0 Then recordCount = Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause)
                    Dim pageCount As Integer = Math.Ceiling(recordCount / Me.PageSize)
                    Me.PageIndex = pageCount - 1
                End If
                
                ' Make we have set the PageIndex correctly.
                If Me.PageIndex < 0 Then Me.PageIndex = 0
                
                ' Check if the PageSize is a non-positive number. If so, set it to a positive number.
                If Me.PageSize <= 0 Then Me.PageSize = 1

                ' Since we are showing a new record, we want to make sure we have
                ' all the current data so that we don't loose what the user
                ' has entered...
                
                If Me.AddNewRecord > 0 Then
                    ' When a row is being added, the existing rows are rebuilt from what was
                    ' posted instead of requeried, so unsaved edits survive. UIData is filled in
                    ' the same order as the records, so row n pairs with UIData(n).
                    Dim postdata As New ArrayList()
                    
                    Dim rc As ApplicationsTableControlRow
                
                    For Each rc In Me.GetRecordControls()
                    
                        If Not rc.IsNewRecord() Then
                            rc.DataSource = rc.GetRecord()
                            rc.GetUIData()
                            postdata.Add(rc.DataSource)
                            
                            UIData.Add(rc.PreservedUIData())
                            
                        End If
                    
                    Next
                
                    ' No database query happens on this path, so the page shows the posted values
                    ' exactly as typed.
                    DataSource = postdata.ToArray(GetType(ApplicationsRecord))
                Else
                    ' Get the records from the database
                    Me.DataSource = Me.GetRecords(joinFilter, wc, sortOrder, Me.PageIndex, Me.PageSize)
                End If
                
                ' An empty page here usually means the page index points past the end, for example
                ' after rows were deleted. LoadData runs once more with DisplayLastPage set. The
                ' flag being True stops a second retry, so an empty table ends after one extra
                ' pass.
                If Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    LoadData()
                    Return
                End If
      
                ' Add records to the list if needed.
                Me.AddNewRecords()
                
            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If
                Throw New Exception(msg, ex.InnerException)
            End Try

        End Sub


        Public Overridable  Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
            'Needed only in the formatJson method: adding foreignKeyFields to a single record
            Dim selectedColumns As New ColumnList()
            If selectedColumns.Count = 0 Then
                Return ApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
            Else
                Dim table As ApplicationsTable = New ApplicationsTable
                table.SelectedColumns.Clear()
                table.SelectedColumns.AddRange(selectedColumns)
                orderBy.ExpandForeignKeyColums = False
                Dim pList As ArrayList = table.GetRecordList(join, where.GetFilter, Nothing, orderBy, pageIndex, pageSize)
                Return pList.ToArray(GetType(ApplicationsRecord))
            End If
        End Function
        Public Overridable  Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
            'Needed only in the formatJson method: adding foreignKeyFields to a single record
            Dim selectedColumns As New ColumnList()
            If selectedColumns.Count = 0 Then
                Return ApplicationsTable.GetRecordCount(join, where)
            Else
                Dim table As ApplicationsTable = New ApplicationsTable
                table.SelectedColumns.Clear()
                table.SelectedColumns.AddRange(selectedColumns)
                Return table.GetRecordListCount(join, where.GetFilter, Nothing, Nothing)
            End If
        End Function

        ''' <summary>
        ''' The session values are cleared right after binding, so they carry state into one bind
        ''' only.
        ''' </summary>
        Public Overrides  Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record for each row in the table.
            ' To do this, it calls the BindRecord method for each ApplicationsTableControlRow control in the table.
            ' It also manages the pagination control.
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Exit Sub
            End If

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Bind the repeater with the list of records.
            Dim rIndex As Integer
            Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
            If rep Is Nothing Then
                Exit Sub
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' Call the Set methods for each controls on the panel
            rIndex = 0
            Dim rc As ApplicationsTableControlRow
            Dim repItem As RepeaterItem
            ' Loop though all the rows in the table, set the properties and bind the data
            For Each repItem In rep.Items
                rc = CType(repItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                rc.DataSource = Me.DataSource(rIndex)
                ' UIData can be shorter than DataSource. Rows past its end bind from the record
                ' alone.
                If Me.UIData.Count > rIndex Then
                    rc.PreviousUIData = Me.UIData(rIndex)
                End If
                rc.DataBind()

                ' Rows marked for deletion are hidden, not removed. They stay in the control tree,
                ' so SaveData still finds them through GetRecordControls and deletes them.
                rc.Visible = Not Me.InDeletedRecordIds(rc)

                rIndex += 1
            Next
        
            Me.SetOrderSort1()
            Me.SetSortByLabel1()
      
            Me.SetAddButton()
        
            Me.SetDeleteButton()
        
            Me.SetActions1Button()
      
            Me.SetFilters1Button()
            Me.SetFormulaControls()
            ' This allows the parent page to override the setting here
            SetFilters1Button()
        End Sub

        Public Overridable  Sub SetFormulaControls()
            'This method is called when any event occurs.
        End Sub
        
        Public Overridable  Sub RegisterPostback()
            'This method is called any event occurs 
        End Sub
        
        ''' <summary>
        ''' Variables are cleared first, so a reused evaluator keeps nothing from a previous call. A
        ''' Nothing result becomes "".
        ''' </summary>
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            e.Variables.Clear()
            
            If variables IsNot Nothing Then
                Dim enumerator As Global.System.Collections.Generic.IEnumerator(Of Global.System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
               Do While enumerator.MoveNext = True
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                Loop

            End If
                
                e.DataSource = dataSourceForEvaluate
                e.CallingControl = Me
            Dim val As Object = e.Evaluate(formula)
              If val Is Nothing Then
                  Return ""
              End If
              
              ' The format is applied only when the formula does not call Format( itself, so a
              ' value is not formatted twice.
              If Not String.IsNullOrEmpty(format) Then
                  If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                      Return BaseFormulaUtils.Format(val, format)
                  End If
              End If
              Return val.ToString
        End Function

        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        
        Public Overridable  Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        

        ''' <summary>
        ''' Clears the sort choice and returns to the first page, then reloads the sort order from
        ''' session or falls back to the default.
        ''' </summary>
        Public Overridable  Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            Me.CurrentSortOrder.Reset
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            Me.PageIndex = 0

        End Sub
    
        Public Overridable  Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub
    
        ''' <summary>
        ''' _TotalPages below 0 means the count is not known yet, so Next and Last stay enabled. 0
        ''' means there are no records, so both are disabled.
        ''' </summary>
        Protected Overridable  Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for ApplicationsTableControl pagination.

            If (Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
                ' CurrentPage is 1-based: PageIndex 0 shows "1". An empty page shows "0".
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else
                Me.Pagination.CurrentPage.Text = "0"
            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString
            
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)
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
        ''' Rows in DeletedRecordIds are deleted and visible rows are saved. Hidden rows that are
        ''' not in the list, such as new rows removed by a deferred delete, are skipped.
        ''' </summary>
        Public Overridable  Sub SaveData()
            ' The data is saved to the database through the individual ApplicationsTableControlRow
            ' controls. This method simply calls SaveData for each row.

            ' Save the records on each row.
            Dim rc As ApplicationsTableControlRow
            For Each rc In Me.GetRecordControls()
                If InDeletedRecordIds(rc) Then
                    rc.Delete()
                ElseIf rc.Visible Then
                    rc.SaveData()
                End If
            Next rc

            ' ResetData makes the PreRender reload take rows from the database. AddNewRecords then
            ' drops the new rows that were posted, so saved rows are not added twice.
            Me.DataChanged = True
            Me.ResetData = True

        
            ' Mark the record as being old
            Dim rec As ApplicationsTableControlRow
            For Each rec in Me.GetRecordControls
                rec.IsNewRecord = False
            Next
        
            ' Reset the deleted record IDs
            Me.DeletedRecordIds = Nothing


      End Sub


        Public Overridable  Function CreateCompoundJoinFilter() As CompoundFilter
            
            ' Create a new compound join filter.
            Dim filter As New CompoundFilter()
            

            Return filter
        End Function
        
        Public Overridable  Function CreateOrderBy() As OrderBy
        
            Return CurrentSortOrder
        End Function

        ''' <summary>
        ''' Limits the list to applications of the JobOpeningsRecordControl record on the page. The
        ''' parent key is also stored in session for the lookup overload below.
        ''' </summary>
        Public Overridable  Function CreateWhereClause() As WhereClause
        
            ' This CreateWhereClause is used for loading the data.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()
  
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            Dim parentRecordHasValue As Boolean = False
            Dim parentRecordIsNew As Boolean = False
            Dim parentControl As JobOpeningsRecordControl
            Dim whereKey As New KeyValue
        
            ' Get the record from the parent table
            parentControl = CType(MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsRecordControl"), JobOpeningsRecordControl)
            ' The parent record must already exist in the database and have an ID0. A new, unsaved
            ' opening has nothing to filter by, so the query is turned off.
            If Not IsNothing(parentControl) AndAlso Not IsNothing(parentControl.GetRecord()) AndAlso parentControl.GetRecord().IsCreated AndAlso Not IsNothing(parentControl.GetRecord().ID0) Then
                wc.iAND(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, parentControl.GetRecord().ID0.ToString)
                whereKey.AddElement(ApplicationsTable.JobOpeningID.InternalName, parentControl.GetRecord().ID0.ToString)
            Else
                wc.RunQuery = False
                Return wc
            End If
            HttpContext.Current.Session("ApplicationsTableControlWhereClause") = whereKey.ToXmlString
            Return wc
        End Function
        
        ''' <summary>
        ''' Used for lookup lists. It rebuilds the JobOpeningID filter from the key that the other
        ''' overload stored in session, not from the parent control. Without a stored key the clause
        ''' has no conditions.
        ''' </summary>
        Public Overridable  Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
            ' This CreateWhereClause is used for loading lookup list content.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()

            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected filter criteria.

            ' 1. Add static WHERE clause defined at design time.
          
            ' 2. Add the search criteria.
                     
            ' 3. Add the filter criteria.
        
            Dim parentKey As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))   ' Value like "~/Edit_Attendee.aspx"
            Dim parentCriterias As String = DirectCast(HttpContext.Current.Session("ApplicationsTableControlWhereClause"), String)
            If parentCriterias IsNot Nothing AndAlso KeyValue.IsXmlKey(parentCriterias) Then
                Dim masterkey As KeyValue = KeyValue.XmlToKey(parentCriterias)
                If Not IsNothing(masterkey) AndAlso masterkey.ContainsColumn(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID) Then
                    wc.iAND(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, masterkey.GetColumnValue(JobApplicationSystem.Business.ApplicationsTable.JobOpeningID).ToString())
                End If
            End If
            Return wc
        End Function
  
        ''' <summary>
        ''' Builds display text for a lookup suggestion from resultItem around the match for
        ''' prefixText. It adds the text to resultList only when it is not empty and not already
        ''' listed, and returns True only when it adds it.
        ''' </summary>
        Public Overridable  Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
        
        Public Overridable  Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' The match ignores case under the current culture. -1 means prefixText is not in
            ' resultItem.
            Dim substringIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim appendPeriods As Boolean = False
            Dim substring As String = ""
            Dim matchFoundFirstWord As Boolean = False
            Dim matchFound As Boolean = False
            
            'The substring index should be at the beginning of string, beginning of a word or clicking any where should return result based on  Auto Search Type 
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And substringIndex <> 0 Then
                'Search with in the characters "space", "-", "," 
                Dim wordRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordRegex.IsMatch(resultItem) Then
                    substringIndex = wordRegex.Match(resultItem).Index
                    matchFoundFirstWord = True
                End If
                If substringIndex >= 0 AndAlso Not resultItem.Chars(substringIndex).ToString = " " Then
                    'Search if the prefix is joined with string just like in French. (eg: l'animateur)
                    Dim regexSpace As New Regex("" & "\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regexSpace.IsMatch(resultItem) Then
                        substringIndex = regexSpace.Match(resultItem).Index
                        matchFoundFirstWord = True
                    End If
                End If
            End If
      
            ' A suggestion is built only for a match at the very start, at a word start, or in
            ' "anywhereinstring" mode.
            If (substringIndex = 0 Or matchFoundFirstWord = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' Return a substring beginning with the first complete word that contains the prefix text.
                    Dim regexPattern As New Regex("" & "\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexPattern.IsMatch(resultItem) Then
                        substringIndex = regexPattern.Match(resultItem).Index
                        matchFoundFirstWord = True
                    End If
                    
                    ' Example: item length 40, match at 10, column 30. The remaining 30 characters
                    ' fit, so the rest of the string is returned from the match.
                    If Len(resultItem) - substringIndex <= columnLength Then
                        ' The entire rest of the string is minimally the length of the column, so we can just find the beginning
                        ' of the first whole word that contains the prefix text.
                        If substringIndex = 0 Then
                            substring = resultItem
                        Else
                            substring = resultItem.Substring(substringIndex)
                        End If
                    Else
                        ' The rest of the string, beginning with the first whole word containing the prefix, is longer than the length
                        ' of the column, so return a full column's length, or the rest of the string, whichever comes first.
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex, substringIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Return a substring with the first complete word that contains the prefix text in the middle.    
                    Dim halfOfColumn As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        ' The whole string is shorter than the length of the column, so just return the whole string.
                        substring = resultItem
                    ElseIf substringIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - substringIndex) < halfOfColumn Then
                        ' The text is close to the end of the string, so stuff the string to the left maximally to fill up the column.
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf substringIndex <= halfOfColumn Then
                        ' The text is close to the beginning of the string, so just return the first full column.
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        ' Return substring that should fit all the way to the end of the string.
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex - halfOfColumn, substringIndex - halfOfColumn + columnLength, StringUtils.Direction.Both)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Return a substring ending with the complete word that contains the prefix text.                
                    Dim regex3 As New Regex("\s", RegexOptions.IgnoreCase)
                    ' The end is moved to the first whitespace after the end of the match, so the word
                    ' holding the match ends the text. With no whitespace it is the end of the
                    ' string.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(substringIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), substringIndex + 1) Else endOfMatch = substringIndex + 1
                    If regex3.IsMatch(resultItem, endOfMatch) Then
                        substringIndex = regex3.Match(resultItem, endOfMatch).Index
                    Else
                        substringIndex = resultItem.Length
                    End If
                    If substringIndex > Len(resultItem) Then
                        substringIndex = Len(resultItem)
                    End If
                    
                    If substringIndex <= columnLength Then
                        ' The entire beginning of the string is minimally the length of the column, so we can just return the 
                        ' beginning of the string up to the beginning of the word containing the prefix text.
                        substring = resultItem.Substring(0, substringIndex)
                    Else
                        ' The beginning part of the string before the first whole word containing the prefix is longer than the length
                        ' of the column, so find out the substring from the reverse order
                        substring = StringUtils.GetSubstringWithWholeWords(resultItem, substringIndex - columnLength, substringIndex, StringUtils.Direction.Backward)
                    End If
                End If
                
                'To avoid string repetition in case of Auto Search Type =2
                Dim matchIndex As Integer = substring.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' If the chosen window no longer contains the prefix, no suggestion is added.
                If matchIndex < 0 Then
                    Return False
                End If
                'Check in case of line breaks
                Dim lineBreakRegex As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
                Dim firstMatch As Integer = -1
                ' The text is cut to the single line holding the match. Example: "ab" & vbLf &
                ' "xyz pre" & vbLf & "q" gives "xyz pre". The forward cut falls after matchIndex,
                ' so matchIndex is still valid for the backward search.
                If lineBreakRegex.IsMatch(substring, matchIndex) Then
                    firstMatch = lineBreakRegex.Match(substring, matchIndex).Index
                End If
                If firstMatch > -1 Then
                    substring = substring.Substring(0, firstMatch)
                End If
                Dim lineBreakReverseRegex As New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim lastMatch As Integer = -1
                If lineBreakReverseRegex.IsMatch(substring, matchIndex) Then
                    lastMatch = lineBreakReverseRegex.Match(substring, matchIndex).Index
                End If
                If lastMatch > -1 Then
                    ' Adding the break's length skips the break itself: 2 characters for CrLf, 1
                    ' for Lf.
                    substring = substring.Substring(lastMatch + lineBreakReverseRegex.Match(substring, matchIndex).Length)
                End If
                ' Add the substring if it is not empty and not in the result list
                If (Not String.IsNullOrEmpty(substring)) AndAlso (Not resultList.Contains(substring)) Then
                    resultList.Add(substring)
                    matchFound = True
                End If
            End If
            Return matchFound
        End Function
   
        Protected Overridable  Sub GetPageSize()
            ' This function is called to get the page size from the PageSize
            ' control (this is typically a dropdown list) on the
            ' ApplicationsTableControl.  The Page Size
            ' control is not created until the BubbleEvent for the control is called
            ' which will happen after the InitComponents, LoadComplete and PreRender events.
            ' This function is called in the LoadData method which happens after the BubbleEvent event.
            ' Make sure we have a valid pagesize
            If Not Me.Pagination.PageSize.Text.Trim = "" Then
                Try
                Catch ex As Exception
                    ' Leave the PageSize set to the default pagesize.
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Unsaved new rows are rebuilt from their posted text unless ResetData is set. Then
        ''' AddNewRecord blank records are inserted at index 0, and all new records go ahead of the
        ''' database records.
        ''' </summary>
        Protected Overridable  Sub AddNewRecords()
            
            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)

          
            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim parent As Repeater = CType(MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater)
                If parent Is Nothing Then
                    Return
                End If
                
                Dim rc As ApplicationsTableControlRow
                Dim repeaterCtl As RepeaterItem
                For Each repeaterCtl In parent.Items
                
                    rc = DirectCast(repeaterCtl.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
                
                    ' Only visible new rows are carried over. A new row hidden by a deferred
                    ' delete disappears here.
                    If rc.Visible AndAlso rc.IsNewRecord() Then
                    
                        Dim rec As ApplicationsRecord = New ApplicationsRecord()
                        
                        ' Empty fields are skipped, so those record fields are left unset rather
                        ' than parsed from an empty string.
                        If rc.Address.Text <> "" Then
                            rec.Parse(rc.Address.Text, ApplicationsTable.Address)
                        End If
                        If rc.AvaliableToStart.Text <> "" Then
                            rec.Parse(rc.AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
                        End If
                        If rc.City.Text <> "" Then
                            rec.Parse(rc.City.Text, ApplicationsTable.City)
                        End If
                        If rc.EmailAddress.Text <> "" Then
                            rec.Parse(rc.EmailAddress.Text, ApplicationsTable.EmailAddress)
                        End If
                        If rc.FirstName.Text <> "" Then
                            rec.Parse(rc.FirstName.Text, ApplicationsTable.FirstName)
                        End If
                        If rc.HomePhone.Text <> "" Then
                            rec.Parse(rc.HomePhone.Text, ApplicationsTable.HomePhone)
                        End If
                        If rc.LastName.Text <> "" Then
                            rec.Parse(rc.LastName.Text, ApplicationsTable.LastName)
                        End If
                        If rc.SSN.Text <> "" Then
                            rec.Parse(rc.SSN.Text, ApplicationsTable.SSN)
                        End If
                        If MiscUtils.IsValueSelected(rc.State) Then
                            rec.Parse(rc.State.SelectedItem.Value, ApplicationsTable.State)
                        End If
                        If rc.WorkPhone.Text <> "" Then
                            rec.Parse(rc.WorkPhone.Text, ApplicationsTable.WorkPhone)
                        End If
                        If rc.ZIP.Text <> "" Then
                            rec.Parse(rc.ZIP.Text, ApplicationsTable.ZIP)
                        End If
                        newUIDataList.Add(rc.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If
 
            ' Add any new record to the list.
            Dim index As Integer = 0
            For index = 1 To Me.AddNewRecord
                
                ' Blank records are inserted at index 0, ahead of the carried-over new rows.
                ' SetFocusToAddedRow relies on the newest row being first.
                newRecordList.Insert(0, New ApplicationsRecord())
                newUIDataList.Insert(0, New Hashtable())
                
            Next
            ' AddNewRecord is a one-shot request. Clearing it stops the next reload from adding
            ' another blank row.
            Me.AddNewRecord = 0

            
            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
            End If

            ' Inserting at index 0 keeps UIData lined up index for index with DataSource, which
            ' DataBind depends on.
            If newUIDataList.Count > 0 Then
                ' Add the existing UI data to this hash table.
                UIData.InsertRange(0, newUIDataList)
            End If
            
        End Sub
    
        ' Create the delete records array
        Public Sub AddToDeletedRecordIds(ByVal rec As ApplicationsTableControlRow)
            ' New rows have no database record yet, so there is nothing to delete later.
            If rec.IsNewRecord() Then
                Return
            End If

            ' The comma goes only between entries, never before the first one.
            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' Ids are kept as "[id1],[id2]". The brackets make the lookup in InDeletedRecordIds
            ' exact, so "[1]" is not found inside "[11]".
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable  Function InDeletedRecordIds(ByVal rec As ApplicationsTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If
            
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId() & "]") >= 0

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

   
  
        Public Overridable  Sub SetSortByLabel1()
        
        End Sub
      
  
        Public Overridable  Sub SetOrderSort1()
            PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)

         
        End Sub
      
        ''' <summary>
        ''' Item values must keep the form "Column Asc" or "Column Desc", because
        ''' OrderSort1_SelectedIndexChanged parses them. "--PLEASE_SELECT--" stands for no chosen
        ''' sort.
        ''' </summary>
        Protected Overridable  Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            Me.OrderSort1.Items.Clear()

            ' Add the first item.
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
            
            ' Add the regular items.
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Address {Txt:Ascending}"), "Address Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Address {Txt:Descending}"), "Address Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Avaliable To Start {Txt:Ascending}"), "AvaliableToStart Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Avaliable To Start {Txt:Descending}"), "AvaliableToStart Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("City {Txt:Ascending}"), "City Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("City {Txt:Descending}"), "City Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("First Name {Txt:Ascending}"), "FirstName Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("First Name {Txt:Descending}"), "FirstName Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Home Phone {Txt:Ascending}"), "HomePhone Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Home Phone {Txt:Descending}"), "HomePhone Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Last Name {Txt:Ascending}"), "LastName Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Last Name {Txt:Descending}"), "LastName Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Social Security Number {Txt:Ascending}"), "SSN Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Social Security Number {Txt:Descending}"), "SSN Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("State {Txt:Ascending}"), "State Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("State {Txt:Descending}"), "State Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Work Phone {Txt:Ascending}"), "WorkPhone Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("Work Phone {Txt:Descending}"), "WorkPhone Desc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("ZIP {Txt:Ascending}"), "ZIP Asc"))
            Me.OrderSort1.Items.Add(new ListItem(Me.Page.ExpandResourceValue("ZIP {Txt:Descending}"), "ZIP Desc"))
            ' An exception from selecting the stored value is ignored, so the list still renders.
            Try
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)
            Catch ex As Exception
            End Try
            ' Select last value if no row is selected.
            If Me.OrderSort1.SelectedValue IsNot Nothing AndAlso Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) is Nothing Then
               Me.OrderSort1.SelectedValue = nothing
            End If
        End Sub
      
      
    Protected Overridable  Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender event is raised just before the containing page is 
        ' rendered.
        Try
            DbUtils.StartTransaction
            
            Me.RegisterPostback()

            ' The reload happens in PreRender because the pagination, sort, add and delete
            ' handlers run after Load and only set flags. Skipping the reload when ErrorOnPage is
            ' set keeps the posted input on screen next to the error.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data from the database when a post back or refresh happens.
                ' This is done in PreRender since the sub-control event may change the values
                ' that will be displayed.
                
                Dim requeryForNewRecord As Boolean = Me.AddNewRecord > 0
                ' AddNewRecord is read before LoadData because AddNewRecords sets it back to 0.
                ' Reading it afterwards would never move focus to the new row.
                Me.LoadData()
                Me.DataBind()
                If requeryForNewRecord Then
                    SetFocusToAddedRow
                End If
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub


    ''' <summary>
    ''' Focus goes to the first row that is still new, which is the blank row just inserted at the
    ''' top. Only the row's direct child controls are searched.
    ''' </summary>
    Protected Overridable  Sub SetFocusToAddedRow()
      Dim rowToFocus As ApplicationsTableControlRow = Nothing
      Dim parent As Repeater = CType(Me.FindControl("ApplicationsTableControlRepeater"), Repeater)

      If parent Is Nothing Then
        Return
      End If

      If parent.Items.Count = 0 Then
        Return
      End If

      ' Find the row of the newest added record
      Dim repeaterItem As RepeaterItem
      Dim rowCtl As ApplicationsTableControlRow
      For Each repeaterItem In parent.Items
        rowCtl = CType(repeaterItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow)
        If rowCtl.IsNewRecord() Then
          rowToFocus = rowCtl
          Exit For
        End If
      Next
      
      If rowToFocus Is Nothing Then
        Return
      End If

      ' Find the textbox or listbox to focus
      Dim ctl As Control
      For Each ctl In rowToFocus.Controls
        If ctl.Visible AndAlso Page.IsControlEditable(ctl, False) Then
          ctl.Focus
          ' Tell AJAX the Update Panel that contains this control if rendered using RenderControl() method.
          Dim ajaxPanel As UpdatePanel = CType(Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
          if ajaxPanel IsNot Nothing Then
            ' In a partial postback the panel has to be updated for the focus call to take effect
            ' in the browser.
            ajaxPanel.Update
          End If
          Exit For
        End If
      Next
  
    End Sub

     
        ''' <summary>
        ''' Writes the sort order with the other state that Control_Init restores.
        ''' </summary>
        Protected Overrides  Sub SaveControlsToSession()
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
        
        ''' <summary>
        ''' Runs on every Load. It keeps the sort choice and the page path in session for code that
        ''' reads "AppRelativeVirtualPath".
        ''' </summary>
        Protected Sub SaveControlsToSession_Ajax()
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)
            HttpContext.Current.Session("AppRelativeVirtualPath") = CType(Me.Page,System.Web.UI.TemplateControl).AppRelativeVirtualPath
        End Sub

        Protected Overrides  Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            Me.RemoveFromSession(Me.OrderSort1)
          
            Me.RemoveFromSession(Me, "Order_By")
                        
            Me.RemoveFromSession(Me, "Page_Index")
                        
            Me.RemoveFromSession(Me, "Page_Size")
                        
            Me.RemoveFromSession(Me, "DeletedRecordIds")

        End Sub
        
        ''' <summary>
        ''' On a postback this runs after Control_Init, so the sort order, page index and page size
        ''' read from view state replace the ones restored from session.
        ''' </summary>
        Protected Overrides  Sub LoadViewState(ByVal savedState As Object) 
            MyBase.LoadViewState(savedState)
            
              Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)
              
                  If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                      Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
                  Else
                      Me.CurrentSortOrder = New OrderBy(true, false)
                  End If
              
            Dim pageIndexValue As String
                    
              Dim Pagination__Summary as string = ""
          
            Dim Pagination As Control= Me.FindControl("Pagination")
            if not Pagination Is  nothing
                Dim Pagination_state as Control = Pagination.FindControl("_Summary")
                if not Pagination_state is nothing
                      If CType(Pagination_state,TextBox).Text.Equals("Infinite Pagination") Then
                        Pagination__Summary = "Infinite Pagination"
        
                      End If
                      If CType(Pagination_state,TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        Pagination__Summary = "Infinite Pagination Mobile"
        
                      End If
                End If
            End If
            
             ' With "Infinite Pagination" the page index is not restored from view state. With
             ' "Infinite Pagination Mobile" it is forced to 0 unless the query string contains
             ' "InfiIframe".
             If Not Pagination__Summary.Equals("Infinite Pagination") Then
                If Not Me.Page.ClientQueryString.Contains("InfiIframe") AndAlso Pagination__Summary.Equals("Infinite Pagination Mobile") Then
                    ViewState("Page_Index") = 0
                End If
                pageIndexValue = CType(ViewState("Page_Index"), String)
                If pageIndexValue IsNot Nothing Then
                    ' SaveViewState stores the index as an Integer. CType turns it back into text
                    ' and CInt turns that into a number.
                    Me.PageIndex = CInt(pageIndexValue)
                End If
            End If
            
            Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)
            If pageSizeValue IsNot Nothing Then
                Me.PageSize = CInt(pageSizeValue)
            End If
            
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' The values have to be written into ViewState before MyBase.SaveViewState runs, or they
        ''' are left out of the saved state.
        ''' </summary>
        Protected Overrides  Function SaveViewState() As Object
            ' Create an object array with the contents of all of the items in the view state array
            ' and add the Order By (stored in its data structure form) to that array. 
 
            If Not Me.CurrentSortOrder Is Nothing Then
                ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
              
            ViewState("Page_Index") = Me.PageIndex
            
            ViewState("Page_Size") = Me.PageSize
            
            ViewState("DeletedRecordIds") = Me.DeletedRecordIds

            
            Return MyBase.SaveViewState
        End Function

      
        Public Overridable  Sub SetAddButton()
            
        End Sub

      
        Public Overridable  Sub SetDeleteButton()
            
        End Sub

      
        Public Overridable  Sub SetActions1Button()
           
        End Sub

      
        ''' <summary>
        ''' The arrow image URL is relative to the page's folder.
        ''' </summary>
        Public Overridable  Sub SetFilters1Button()
            Dim Filters1Button As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            Filters1Button.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        End Sub

        Public Overridable  Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
                
                Me.PageIndex = 0
                
                Me.DataChanged = True
                
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub
        
        Public Overridable  Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
                
                ' The last page index is worked out in LoadData, which counts the records.
                Me.DisplayLastPage = True
                Me.DataChanged = True
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub
        
        ''' <summary>
        ''' No upper bound is checked here. Next is disabled on the last known page, and LoadData
        ''' falls back to the last page when the index is past the end.
        ''' </summary>
        Public Overridable  Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
                
                Me.PageIndex = Me.PageIndex + 1
                
                Me.DataChanged = True
                
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub
        
        ''' <summary>
        ''' CurrentPage is 1-based, so "3" gives PageIndex 2. Text that is not a number throws,
        ''' which is caught and shown as an alert. "0" gives -1, which LoadData raises to 0.
        ''' </summary>
        Public Overridable  Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
            Try
                
                Me.DataChanged = True
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                Me.PageIndex = Int32.Parse(Me.Pagination.CurrentPage.Text) - 1
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub
        
        Public Overridable  Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Try
                
                ' On the first page nothing changes and no reload is requested.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    
                    Me.DataChanged = True
                    
                End If
                
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub


   
        Public Overridable  Sub AddButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
   
            Try
                DbUtils.StartTransaction
                
                ' PreRender turns this into one blank row at the top of the list and moves focus
                ' to it.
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
      
        Public Overridable  Sub DeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
   
            Try
                DbUtils.StartTransaction
                ' A page refresh would post the same delete again, so it is ignored.
                If Not Me.Page.IsPageRefresh Then
                        ' Loop though all the record controls and delete the selected ones.
                        DeleteSelectedRecords(True) ' Defer deletion.
                        SetFormulaControls()
                End If
        
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        
        End Sub
      
        Public Overridable  Sub Actions1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
            Try
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub

        Public Overridable  Sub Filters1Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
            Try
                
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Code that always gets executed when an exception occours or not.
            End Try
        
        End Sub

        ''' <summary>
        ''' The value is split on spaces, and the last token gives the direction. Example:
        ''' "FirstName Asc" becomes "FIRSTNAME ASC", so the column is "FIRSTNAME" and the token is
        ''' "ASC". The column's Name is then swapped for its InternalName.
        ''' </summary>
        Protected Overridable  Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
            ' The DropDownList OrderBy control can set the sort on multiple columns. We 
            ' support this by taking the selected value and breaking it into column names 
            ' and ascending or descending. For example, the string "Account_Id Asc" is 
            ' broken into the column "Account_Id" and the sort direction "Asc".
          
            Dim item As OrderByItem
            
            Dim selectedVal As String = Me.OrderSort1.SelectedValue.ToUpper
            Dim strArray() As String = Split(selectedVal," ", -1 , Microsoft.VisualBasic.CompareMethod.Binary)   
            ' This is done to remove spaces in the value passed to GetColumnFromName function.
            If Not selectedVal = "" Then
               selectedVal = selectedVal.Replace(strArray(strArray.Length - 1), "").TrimEnd()
               ' The for loop is used to replace Name by InternalName in order by code.
               Dim column As BaseColumn
               For Each column in ApplicationsTable.GetColumns()
                  If column.Name.ToUpper = selectedVal then
                     selectedVal = column.InternalName.ToString
                  End If
               Next 
            End If 
            item = CurrentSortOrder.Find(ApplicationsTable.GetColumnByName(selectedVal))
            If item Is Nothing Or Not CurrentSortOrder.Items Is Nothing  Then
               If Not ApplicationsTable.GetColumnByName(selectedVal) Is Nothing Then    
                  CurrentSortOrder.Reset
               End If   
               ' A GeoOrderBy sort order is replaced by a plain OrderBy before a column is added.
               If TypeOf(CurrentSortOrder) is GeoOrderBy then
                  CurrentSortOrder = New OrderBy(true,false)
               End if
               If selectedVal <> "--PLEASE_SELECT--" Then
                  If Not ApplicationsTable.GetColumnByName(selectedVal) is Nothing Then
                     ' "ASC" is checked first. "DESC" does not contain "ASC", so the two tokens
                     ' cannot be confused.
                     If strArray(strArray.Length - 1).Contains("ASC") Then
                        CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(selectedVal), OrderByItem.OrderDir.Asc)   
                     ElseIf strArray(strArray.Length - 1).Contains("DESC") Then
                        CurrentSortOrder.Add(ApplicationsTable.GetColumnByName(selectedVal), OrderByItem.OrderDir.Desc)  
                     End If
                  End If   
               End If    
            End If   
          
            DataChanged = True
        
        End Sub

    ''' <summary>
    ''' -1 means not counted yet, and the getter queries the count on first use. The setter also
    ''' sets TotalPages when PageSize is positive. Example: 23 records with page size 10 gives 3
    ''' pages.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            If (Me._TotalRecords < 0) Then
                Me._TotalRecords = ApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
            End If
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = Value
        End Set
    End Property
    Protected _TotalRecords As Integer = -1
        
    ''' <summary>
    ''' Worked out from TotalRecords on first use. Example: 41 records with page size 20 gives
    ''' Ceiling(2.05) = 3.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            If Me._TotalPages < 0 Then
                Me.TotalPages = CInt(Math.Ceiling(TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = Value
        End Set
    End Property
    Protected _TotalPages As Integer = -1
        
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = Value
        End Set
    End Property
    Protected _DisplayLastPage As Boolean
        
        
  
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return Me._CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                Me._CurrentSortOrder = Value
            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing
        
   
        Public Property DataSource() As ApplicationsRecord()
            Get
                Return CType(Me._DataSource,ApplicationsRecord())
            End Get
            Set(ByVal value() As ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property
        
        
      
        ''' <summary>
        ''' These properties search the control tree again on every access.
        ''' </summary>
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property
      
        Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AddButton"), ImageButton)
            End Get
        End Property
      
        Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
            End Get
        End Property
      
        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property
      
      
        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort1"), DropDownList)
            End Get
        End Property
     
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel1"), Label)
            End Get
        End Property

        Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ToggleAll1"), CheckBox)
            End Get
        End Property

  
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' A URL with "{" placeholders needs a checked row and throws the localized error without
        ''' one. The first checked row supplies the values.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return url
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
            If (needToProcess) Then
                Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As ApplicationsRecord = Nothing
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
        ''' Counts over all row controls, hidden ones included. -1 means no row is checked.
        ''' </summary>
        Public Overridable  Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer
            Dim recControl As ApplicationsTableControlRow
            counter = 0
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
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

        ''' <summary>
        ''' Rows without a SelectRow1 checkbox are skipped.
        ''' </summary>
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

        ''' <summary>
        ''' Throws the localized no-record error when no row is checked. A deferred delete only
        ''' hides rows and records their ids; SaveData deletes them. Otherwise the rows are deleted
        ''' now and the list is reloaded.
        ''' </summary>
        Public Overridable  Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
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
                
                    ' Unchecking stops hidden rows from counting as selected in
                    ' GetSelectedRecordControls.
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
      
        ''' <summary>
        ''' Includes hidden rows, in control tree order.
        ''' </summary>
        Public Overridable  Function GetRecordControls() As ApplicationsTableControlRow()
            Dim recList As ArrayList = New ArrayList()
            Dim recControl As ApplicationsTableControlRow
            For Each recControl In MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
                recList.Add(recControl)
            Next
            
            Return DirectCast(recList.ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())
        End Function


        ''' <summary>
        ''' Returns the page typed as BaseApplicationPage. DirectCast throws if the page is any
        ''' other type.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region
        
End Class

End Namespace
