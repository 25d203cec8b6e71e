#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.Serialization
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.UI.Controls

#End Region

  
Namespace Controls.Group_By_JobOpenings_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' Lists the applications of one job opening, with paging, sorting, multi-row entry and deferred
''' deletion. Paging and sort state is kept in session and view state.
''' </summary>
Public Class BaseApplicationsTableControl
        Inherits BaseApplicationTableControl

        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        ''' <summary>
        ''' -1 marks a total that has not been computed yet. The TotalRecords and TotalPages getters
        ''' fill it on first use.
        ''' </summary>
        Protected _TotalRecords As Integer = -1
        Protected _TotalPages As Integer = -1
        Protected _DisplayLastPage As Boolean
        
#End Region

#Region "Section 2: Do not modify this section."

    
#End Region

#Region "Section 3: You may insert additional code here."

    
#End Region

#Region "Section 4: Do not modify this section."

#Region "Event Handlers"

    
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(CStr(GetFromSession(Me, "Order_By", Nothing)))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            ' Missing session values default to page size 10 and page index 0. Non-numeric stored
            ' text makes CInt throw.
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            'setup Pagination events.
            Me.SaveControlsToSession_Ajax()
            AddHandler Pagination1.FirstPage.Click , AddressOf Pagination1_FirstPage_Click
            AddHandler Pagination1.LastPage.Click , AddressOf Pagination1_LastPage_Click
            AddHandler Pagination1.NextPage.Click , AddressOf Pagination1_NextPage_Click
            AddHandler Pagination1.PageSizeButton.Click , AddressOf Pagination1_PageSizeButton_Click
            AddHandler Pagination1.PreviousPage.Click , AddressOf Pagination1_PreviousPage_Click
        End Sub

#End Region

    Public Overridable Sub LoadData()
      
      Try
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        
        Dim jc As CompoundFilter = Me.CreateCompoundJoinFilter()
        Dim wc As WhereClause = Me.CreateWhereClause()
        ' RunQuery is False only when there is no parent job opening. The grid then shows just any
        ' requested new rows, and totals of 0 disable the Last and Next buttons.
        If wc IsNot Nothing AndAlso Not wc.RunQuery Then
          ' Initialize an empty array of records
          Dim alist as New ArrayList(0)
          Me.DataSource = DirectCast(alist.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
          ' Add records to the list if needed.
          Me.AddNewRecords()
          
          Me._TotalRecords = 0
          Me._TotalPages = 0
          Return
        End If
        Dim orderByClause As OrderBy = Me.CreateOrderBy()
        
      'Get the pagesize from the pagesize control.
      Me.GetPageSize()
      
        ' Get the total number of records to be displayed.
        
				If Me.DisplayLastPage Then
				  ' For example, 23 records with PageSize 10 gives Ceiling(2.3) = 3 pages, so
				  ' PageIndex becomes 2. With 0 records maxPage is 0 and PageIndex becomes -1,
				  ' which the clamp below resets to 0.
				  Dim rc As Integer = If (Me._TotalRecords < 0, Me.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause()), Me._TotalRecords)
					Dim maxPage As Integer = CInt(Math.Ceiling(CDbl(rc) / CDbl(Me.PageSize)))
					Me.PageIndex = maxPage - 1
				End If
						
				' This must run after the last-page calculation, because an empty result sets
				' PageIndex to -1 there.
				If Me.PageIndex < 0 Then
					Me.PageIndex = 0

				End If

        If Me.PageSize < 1 Then
          Me.PageSize = 1

				End If

		  ' While new rows are being added, the existing rows are rebuilt from the controls on
		  ' screen instead of being queried again, so the user's unsaved edits survive. UIData is
		  ' filled in the same order as DataSource, because DataBind pairs them by index.
		  If Me.AddNewRecord > 0 Then
			Dim recList As New ArrayList
			For Each recCtl As ApplicationsTableControlRow In Me.GetRecordControls()
				If Not recCtl.IsNewRecord Then
					
					recCtl.DataSource = recCtl.GetRecord()
					recCtl.GetUIData()
					recList.Add(recCtl.DataSource)
					Me.UIData.Add(recCtl.PreservedUIData())
					
				End If
			Next

			Me.DataSource = DirectCast(recList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
		  Else
				Me.DataSource = Me.GetRecords(jc, wc, orderByClause, Me.PageIndex, Me.PageSize)
		  End If
		  
      ' When the requested page has no records, for example a page index left past the end after
      ' deletions or a larger page size, the control switches to the last page and loads once
      ' more. The DisplayLastPage guard stops this from recursing a second time.
      If (BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length = 0) AndAlso Not Me.DisplayLastPage Then
        Me.DisplayLastPage = True
        LoadData()
        Return
      End If
      Me.AddNewRecords()
      
      Catch ex As Exception
        ' The outer and inner messages are combined so the alert shown by PreRender includes both.
        Dim errMsg As String = ex.Message
        If ex.InnerException IsNot Nothing Then
          errMsg = errMsg & " InnerException: " & ex.InnerException.Message
        End If
        Throw new Exception(errMsg, ex.InnerException)
      End Try

		End Sub

    Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As ApplicationsRecord()
      Dim cols As New ColumnList()
      
      If cols.Count = 0 Then
        Return BaseApplicationsTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
      End If
      Dim table As New ApplicationsTable
      table.SelectedColumns.Clear()
      table.SelectedColumns.AddRange(CType(cols, ICollection))
      orderBy.ExpandForeignKeyColums = False
      Dim recordList As ArrayList = table.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
      Return DirectCast(recordList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
    End Function

    Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer
      Dim cols As New ColumnList()
      
      If cols.Count = 0 Then
        Return BaseApplicationsTable.GetRecordCount(join, where)
      End If
      Dim table As New ApplicationsTable
      table.SelectedColumns.Clear()
      table.SelectedColumns.AddRange(CType(cols, ICollection))
      Return CInt(table.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
    End Function

    ''' <summary>
    ''' DataBind accepts a filter criteria that will be used to
    ''' retrieve the data that populates the table.
    ''' An ApplicationsTable retrieves the rows that implement the filter.
    ''' Typically a DataBind method accepts search criteria that will be used to
    ''' retrieve the data that the data grid will display.
    ''' </summary>
    Public Overrides Sub DataBind()
      MyBase.DataBind

      ' Setup the pagination controls.
      Me.ClearControlsFromSession()
      ' When no data was loaded, the pagination and rows keep their previous state.
      If Me.DataSource Is Nothing Then
        Return
      End If
      Me.BindPaginationControls()

      Dim ctl As Repeater = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"),Repeater)
      If ctl Is Nothing Then
        Return
      End If
      ctl.DataSource = DataSource
      ctl.DataBind()
      Dim index As Integer = 0
      Dim ctlitem As RepeaterItem
      For Each ctlitem In ctl.Items
        Dim recCtl As ApplicationsTableControlRow = CType(ctlitem.FindControl("ApplicationsTableControlRow"),ApplicationsTableControlRow)
        recCtl.DataSource = Me.DataSource(index)
        ' UIData and DataSource share indexes. Rows past the end of UIData bind without any
        ' previous UI data.
        If Me.UIData.Count > index Then
          recCtl.PreviousUIData = Me.UIData(index)
        End If
        recCtl.DataBind
        ' Rows marked for deferred deletion are still bound but stay hidden until SaveData deletes
        ' them.
        recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
        index += 1
      Next

      Me.SetFormulaControls()
		End Sub

    Public Overridable Sub SetFormulaControls()
      
    End Sub

    Public Overridable Sub RegisterPostback()
      
      
    End Sub

    ''' <summary>
    ''' The evaluator may be reused between calls, so its variables are cleared first to stop values
    ''' leaking from the previous call. A Nothing result becomes an empty string.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
	    If (e Is Nothing) Then
		    e = New FormulaEvaluator(Nothing)
    	End If
      e.Variables.Clear
      If variables IsNot Nothing Then
	      For Each k As KeyValuePair(Of String, Object) In variables
		      e.Variables.Add(k.Key, k.Value)
	      Next
      End If
      e.DataSource = dataSourceForEvaluate
      e.CallingControl = Me
      Dim val As Object = e.Evaluate(formula)
      If val Is Nothing Then
        Return ""
      End If 
      
      ' Apply formating if the formula did not contain a Format method call.
      If Not String.IsNullOrEmpty(format) Then
			  ' The format is applied only when the formula does not already call Format(, so the
			  ' value is not formatted twice. An empty formula with a format still gets formatted.
			  If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(")<0 Then
          return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
        End If
      End If
      Return val.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
		
		
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' This method ensures that the sort order is reset on the first page.
    ''' </summary>
    Public Overridable Sub ResetControl()
      Me.CurrentSortOrder.Reset()

      If InSession(Me, "Order_By") Then
        Me.CurrentSortOrder = OrderBy.FromXmlString(CStr(GetFromSession(Me, "Order_By", Nothing)))
      Else
        Me.CurrentSortOrder = New OrderBy(True, False)
      End If

      ' Resetting the sort order always returns the grid to the first page.
      Me.PageIndex = 0
    End Sub

		Public Overridable Sub ResetPageControl()
			Me.PageIndex = 0
		End Sub

    Protected Overridable Sub BindPaginationControls()
      
      
      ' Setup the pagination controls.
        

      ' Bind the buttons for Pagination1.
      
      If BaseClasses.Utils.DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
        Me.Pagination1.CurrentPage.Text = (Me.PageIndex + 1).ToString()
      Else
        Me.Pagination1.CurrentPage.Text = "0"
      End If
      Me.Pagination1.PageSize.Text = Me.PageSize.ToString()

      If Me.PageIndex = 0 Then
        Me.Pagination1.FirstPage.Enabled = False
      Else
        Me.Pagination1.FirstPage.Enabled = True
      End If
      
			' A negative _TotalPages means the count is not yet known, so Last and Next stay
			' enabled. A value of 0 means there is nothing to page through.
			If Not Me._TotalPages < 0 Then
				If Me._TotalPages = 0 Then
					Me.Pagination1.LastPage.Enabled = False
          
				Else
          Me.Pagination1.LastPage.Enabled = Not(Me.PageIndex = Me.TotalPages - 1)
          
				End If
			Else
        Me.Pagination1.LastPage.Enabled = True
        
			End If
			If Not Me._TotalPages < 0 Then
				If Me._TotalPages = 0 Then
					Me.Pagination1.NextPage.Enabled = False
					
				Else
          Me.Pagination1.NextPage.Enabled = Not(Me.PageIndex = Me.TotalPages - 1)
          
				End If
			Else
        Me.Pagination1.NextPage.Enabled = True
				
			End If
      
      If Me.PageIndex = 0 Then
        Me.Pagination1.PreviousPage.Enabled = False

      Else
        Me.Pagination1.PreviousPage.Enabled = True

      End If

    End Sub


    ''' <summary>
    ''' This function gets called when the user
    ''' clicks on the save or submit button. It saves the user entered data
    ''' to the database. This function assumes that all of the
    ''' records have already been created in the database. If not, use the AddNewRecords
    ''' method.
    ''' </summary>
    Public Overridable Sub SaveData()
      ' Deferred deletions are carried out here. Rows that are hidden but not in the deletion list
      ' are neither saved nor deleted.
      For Each recCtl As ApplicationsTableControlRow In Me.GetRecordControls()
        If Me.InDeletedRecordIds(recCtl) Then
          recCtl.Delete()
        ElseIf recCtl.Visible Then
          recCtl.SaveData()
        End If
      Next
      
      ' These flags make PreRender reload from the database after the save. Only after that are
      ' the rows marked as no longer new and the pending deletion list emptied.
      Me.DataChanged = True
      Me.ResetData = True
      For Each recCtl2 As ApplicationsTableControlRow In Me.GetRecordControls()
        recCtl2.IsNewRecord = false
      Next
      
      ' The list is emptied so the same deletions are not replayed on a later save. SaveViewState
      ' persists this empty value.
      Me.DeletedRecordIds = Nothing
      
    End Sub

    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
      
      ' Create a new compound join filter
      Dim jf As New CompoundFilter()

      Return jf
    End Function

    ''' <summary>
    ''' This function is called by the Datagrid to create the sorting SQL
    ''' </summary>
    Public Overridable Function CreateOrderBy() As OrderBy
      Return CurrentSortOrder
    End Function


    Public Overridable Function CreateWhereClause() As WhereClause

      ApplicationsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.

      Dim hasFilters As Boolean = False
      Dim hasSearch As Boolean = False
    
      Dim keys As New KeyValue()
          

      Dim foreignKey As KeyValue = Nothing
 
      Dim parentRowControl As JobOpeningsTableControlRow = CType(MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControlRow"),JobOpeningsTableControlRow)
      If Not IsNothing(parentRowControl) AndAlso _
         Not IsNothing(parentRowControl.GetRecord()) AndAlso _
         Not IsNothing(CType(parentRowControl.GetRecord(), BaseJobOpeningsRecord).ID0) Then
        
        ' This restricts the list to the applications of the job opening in the enclosing row.
        wc.iAND(BaseApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, CType(parentRowControl.GetRecord(), BaseJobOpeningsRecord).ID0.ToString())
      Else
        ' Without a parent record there is nothing to filter on, so LoadData skips the query
        ' entirely.
        wc.RunQuery = False
        Return wc
      End If
      
			' The text-search overload of CreateWhereClause reads this session entry back.
			System.Web.HttpContext.Current.Session("ApplicationsTableControlWhereClause") = keys.ToXmlString()
			
      Return wc
		End Function

    

    ''' <summary>
    ''' This function is called by the text search event to create the where clause
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

      ApplicationsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"),String)

      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.
			' 4. Base table filter clause set in query string by other pages.

      Dim hasFilters As Boolean = False
      Dim hasSearch As Boolean = False
    
      Dim selectedRecordKeyValue As String = DirectCast(System.Web.HttpContext.Current.Session("ApplicationsTableControlWhereClause"),String)
      ' This check ignores a missing or non-key session value. Only the JobOpeningID column is
      ' carried into the search filter.
      If selectedRecordKeyValue IsNot Nothing AndAlso BaseClasses.Data.KeyValue.IsXmlKey(selectedRecordKeyValue) Then
        Dim keys As KeyValue = KeyValue.XmlToKey(selectedRecordKeyValue) 
        If Not IsNothing(keys) AndAlso keys.ContainsColumn(BaseApplicationsTable.JobOpeningID) Then
          wc.iAND(BaseApplicationsTable.JobOpeningID, BaseFilter.ComparisonOperator.EqualsTo, keys.GetColumnValue(BaseApplicationsTable.JobOpeningID).ToString())
      End If
      End If


      
      return wc
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
     return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText,  autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
      If (stripHTML) Then
        	prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
					resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
				End If
      ' This is the match position, compared case-insensitively under the current culture, or -1
      ' when the prefix does not occur.
      Dim startOfSearchValue As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
     
      Dim textToBeAdded As String = ""
      Dim append As Boolean = False
      Dim returnValue As Boolean = False

      'Add the entire resultItem if searching along words starting with search string ordering of string
      If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not startOfSearchValue = 0 Then
        'Find words in the resultItem containing the prefixText and its location
        Dim matchInstanceOfPrefixText As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If matchInstanceOfPrefixText.IsMatch(resultItem) Then
          startOfSearchValue = matchInstanceOfPrefixText.Match(resultItem).Index
          append = True
        End If
        If startOfSearchValue >= 0 AndAlso Not resultItem(startOfSearchValue).ToString() = " " Then
          Dim matchInstanceOfPrefixTextFromStartOfWord As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If matchInstanceOfPrefixTextFromStartOfWord.IsMatch(resultItem) Then
            startOfSearchValue = matchInstanceOfPrefixTextFromStartOfWord.Match(resultItem).Index
            append = True
          End If
        End If
      End If
	
			' A suggestion is built only when the match is at the start, at the start of a word,
			' or when the search mode is "anywhereinstring".
			If startOfSearchValue = 0 Or append Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

				If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          
          'Searching anywhere in string and start of search value is not at the beginning of the word then start at beginning of word.
          Dim targetWord As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso targetWord.IsMatch(resultItem) Then
          startOfSearchValue = targetWord.Match(resultItem).Index
          append = True
          End If
          
          'Search column English is bound to where clause is set anywhereinstring or words starting with search value
          If (Len(resultItem) - startOfSearchValue) <= columnLength Then
            If startOfSearchValue = 0 Then
              textToBeAdded = resultItem
            Else
              textToBeAdded = resultItem.Substring(startOfSearchValue)
            End If
          Else
            textToBeAdded = StringUtils.GetSubstringWithWholeWords(resultItem, startOfSearchValue, startOfSearchValue + columnLength, StringUtils.Direction.Forward)

          End If
          
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

          'Display word in the middle of the string
          Dim halfwayPointToDisplayFoundText As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then
            textToBeAdded = resultItem
          Else
            ' When the match is near the end, the last columnLength characters are shown instead.
            If startOfSearchValue + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - startOfSearchValue) < halfwayPointToDisplayFoundText Then
              textToBeAdded = (StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward))
            Else

            'Text found near start of result item
            If startOfSearchValue <= halfwayPointToDisplayFoundText Then
              textToBeAdded = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)

            Else
              textToBeAdded = StringUtils.GetSubstringWithWholeWords(resultItem, startOfSearchValue - halfwayPointToDisplayFoundText, startOfSearchValue - halfwayPointToDisplayFoundText + columnLength, StringUtils.Direction.Both)
            End If

            End If
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

          'Display string with the found word at the end of the string
          Dim EndOfFoundTextInResultItem As New Regex("\s", RegexOptions.IgnoreCase)
          ' The end point is moved to the next whitespace after the match, so the shown text ends
          ' at the end of the found word. With no following whitespace it runs to the end of the
          ' string.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startOfSearchValue, 0), StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startOfSearchValue + 1) Else endOfMatch = startOfSearchValue + 1
          If EndOfFoundTextInResultItem.IsMatch(resultItem, endOfMatch) Then
            startOfSearchValue = EndOfFoundTextInResultItem.Match(resultItem, endOfMatch).Index
          Else
            startOfSearchValue = resultItem.Length
          End If

          If startOfSearchValue > Len(resultItem) Then
            startOfSearchValue = Len(resultItem)
          End If

          'Display string with the found word at the end of the string
          If startOfSearchValue <= columnLength Then
            textToBeAdded = resultItem.Substring(0, startOfSearchValue)
          Else

            textToBeAdded = StringUtils.GetSubstringWithWholeWords(resultItem, startOfSearchValue - columnLength, startOfSearchValue, StringUtils.Direction.Backward)
          End If

        End If

        ' The suggestion is dropped when trimming has cut the prefix out of the text.
        Dim foundInTextStartLocation As Integer = textToBeAdded.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

        'Search column English is bound to where clause is set anywhereinstring or words starting with search value  
        If foundInTextStartLocation < 0 Then
          Return False
        End If

        'Find Possible carriage returns and strip them from resultItem 
        Dim leftCarriageReturn As New Regex("(" + Microsoft.VisualBasic.vbCrLf + "|" + Microsoft.VisualBasic.vbLf + ")", RegexOptions.IgnoreCase)
        Dim leftCarriageReturnLocation As Integer = -1
        If leftCarriageReturn.IsMatch(textToBeAdded, foundInTextStartLocation) Then
          leftCarriageReturnLocation = leftCarriageReturn.Match(textToBeAdded, foundInTextStartLocation).Index
        End If
        If leftCarriageReturnLocation > -1 Then
          textToBeAdded = textToBeAdded.Substring(0, leftCarriageReturnLocation)
        End If
        Dim rightCarriageReturn As New Regex("(" + Microsoft.VisualBasic.vbCrLf + "|" + Microsoft.VisualBasic.vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        Dim rightCarriageReturnLocation As Integer = -1
        If rightCarriageReturn.IsMatch(textToBeAdded, foundInTextStartLocation) Then
          rightCarriageReturnLocation = rightCarriageReturn.Match(textToBeAdded, foundInTextStartLocation).Index
        End If
        If rightCarriageReturnLocation > -1 Then
          textToBeAdded = textToBeAdded.Substring(rightCarriageReturnLocation + rightCarriageReturn.Match(textToBeAdded, foundInTextStartLocation).Length)
        End If
        

        'Add Word Items to resultList list based on search results.
        If Not String.IsNullOrEmpty(textToBeAdded) AndAlso Not resultList.Contains(textToBeAdded) Then
          resultList.Add(textToBeAdded)
          returnValue = True
        End If
			End If
      Return returnValue
    End Function

    
    ''' <summary>
    ''' Get the current page size.
    ''' </summary>
    Protected Overridable Sub GetPageSize()
      
        If Me.Pagination1.PageSize.Text.Trim() = "" Then
           Return
				End If

				Try 

        'no code for pagesize textboxes
        Catch ex As Exception
          ' Ignore values that cannot be converted to Integer
        End Try

    End Sub


    ''' <summary>
    ''' Adds records to the DataSource if AddNewRecord has been requested.
    ''' </summary>
    Protected Overridable Sub AddNewRecords()
      Dim newRecordList As New ArrayList()
      Dim newUIDataList As New System.Collections.Generic.List(Of Hashtable)()
      
      ' Loop though all the record controls and if the record control
      ' does not have a unique record id set, then create a record
      ' and add to the list.
      If Not Me.ResetData Then
        Dim RepeaterCtl As Repeater = CType( MiscUtils.FindControlRecursively(Me, "ApplicationsTableControlRepeater"), Repeater ) 
        
        If RepeaterCtl Is Nothing Then
          Return
        End If
        
        For Each repeaterItem As RepeaterItem in RepeaterCtl.Items
          Dim recControl As ApplicationsTableControlRow = CType(repeaterItem.FindControl("ApplicationsTableControlRow"), ApplicationsTableControlRow) 
          
          ' Hidden new rows, which were removed before they were ever saved, are not carried over.
          If Not recControl.Visible OrElse Not recControl.IsNewRecord() Then
            Continue For
          End If
          
          Dim rec As New ApplicationsRecord()

          
          ' Empty boxes are left unset so the field is not parsed from an empty string.
          If recControl.Address.Text <> "" Then
                        rec.Parse(recControl.Address.Text, BaseApplicationsTable.Address)
          End If
          
          If recControl.AvaliableToStart.Text <> "" Then
                        rec.Parse(recControl.AvaliableToStart.Text, BaseApplicationsTable.AvaliableToStart)
          End If
          
          If recControl.City.Text <> "" Then
                        rec.Parse(recControl.City.Text, BaseApplicationsTable.City)
          End If
          
          If recControl.EmailAddress.Text <> "" Then
                        rec.Parse(recControl.EmailAddress.Text, BaseApplicationsTable.EmailAddress)
          End If
          
          If recControl.FirstName.Text <> "" Then
                        rec.Parse(recControl.FirstName.Text, BaseApplicationsTable.FirstName)
          End If
          
          If recControl.HomePhone.Text <> "" Then
                        rec.Parse(recControl.HomePhone.Text, BaseApplicationsTable.HomePhone)
          End If
          
          If recControl.LastName.Text <> "" Then
                        rec.Parse(recControl.LastName.Text, BaseApplicationsTable.LastName)
          End If
          
          If recControl.SSN.Text <> "" Then
                        rec.Parse(recControl.SSN.Text, BaseApplicationsTable.SSN)
          End If
          
          If recControl.State.Text <> "" Then
                        rec.Parse(recControl.State.Text, BaseApplicationsTable.State)
          End If
          
          If recControl.WorkPhone.Text <> "" Then
                        rec.Parse(recControl.WorkPhone.Text, BaseApplicationsTable.WorkPhone)
          End If
          
          If recControl.ZIP.Text <> "" Then
                        rec.Parse(recControl.ZIP.Text, BaseApplicationsTable.ZIP)
          End If
          
          newUIDataList.Add(recControl.PreservedUIData())
          newRecordList.Add(rec)
        Next
      End If
			
      ' Add any new record to the list.
      Dim index As Integer = 0
      
      ' Each requested blank row is inserted at position 0, so blank rows appear above the rows
      ' carried over from the controls. UIData gets an empty Hashtable for each one to keep its
      ' indexes aligned with DataSource.
      For index = 1 To Me.AddNewRecord
        newRecordList.Insert(0, New ApplicationsRecord())
        newUIDataList.Insert(0, New Hashtable())
      Next
      
      ' The request is cleared here so that the next LoadData does not add the same rows again.
      Me.AddNewRecord = 0

      ' Finally, add any new records to the DataSource.
      If newRecordList.Count > 0 Then
        ' DataSource must already be set before this point. LoadData always assigns it before
        ' calling this method.
        Dim finalList As New ArrayList(Me.DataSource)
        
        finalList.InsertRange(0, newRecordList)

        Me.DataSource = DirectCast(finalList.ToArray(GetType(ApplicationsRecord)), ApplicationsRecord())
      End If

      ' Add the existing UI data
      If newUIDataList.Count > 0 Then
        Me.UIData.InsertRange(0, newUIDataList)
      End If
    End Sub
		
		
		Public Sub AddToDeletedRecordIds(rec As ApplicationsTableControlRow)
			' A new row has no database record yet, so it is only hidden and never added to the
			' deletion list.
			If rec.IsNewRecord() Then
				Return
			End If

      If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
				Me.DeletedRecordIds &= ","  
			End If

			' Ids are stored as a comma-separated list of bracketed values, such as "[12],[40]".
			' The brackets make the IndexOf check in InDeletedRecordIds match whole ids, so "[1]"
			' is not found inside "[12]".
			Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"			
    End Sub
		
		Protected Overridable Function InDeletedRecordIds(rec As ApplicationsTableControlRow) as Boolean
			If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
				return False
			End If
			
			Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0 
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

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      'The PreRender event is raised immediately before the page is displayed to the user. This event allows
      'you to make final changes to the contents of the page or its controls before the page and its contents
      'are rendered. The PreRender event and its event data are defined by the EventArgs class.
      Try
        ' The transaction is closed in Finally, so it ends even when loading or binding throws.
        ' Errors are shown as an alert instead of being propagated.
        DbUtils.StartTransaction
        Me.RegisterPostback()
        ' Data is not reloaded when the page already has an error, so the user's input and the
        ' error message stay on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data and update the data source for the next data bind.
          '
          ' The PreRender event occurs just before the output is rendered. By handling
          ' this event, pages and controls can perform any updates before the output
          ' is rendered.
          LoadData()
          DataBind()
        End If
      Catch ex As Exception
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub


    Protected Overrides Sub SaveControlsToSession()
			
      MyBase.SaveControlsToSession()

      ' Save filter controls to values to session.
      
      
      If Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
        SaveToSession(Me,"Order_By", Me.CurrentSortOrder.ToXmlString())
      End If
      SaveToSession(Me,"Page_Index", Me.PageIndex.ToString())
      SaveToSession(Me,"Page_Size", Me.PageSize.ToString())
      
      SaveToSession(Me,"DeletedRecordIds", Me.DeletedRecordIds)
    End Sub

    Protected Sub SaveControlsToSession_Ajax()

      System.Web.HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
      
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

      ' Clear filter controls values from the session.
      
      
      RemoveFromSession(Me, "Order_By")
      RemoveFromSession(Me,"Page_Index")
      RemoveFromSession(Me,"Page_Size")
      
      RemoveFromSession(Me, "DeletedRecordIds")
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.loadViewState(savedState)

      Dim orderByStr As String = CType(ViewState("ApplicationsTableControl_OrderBy"), String)
      
      If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
        Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
      Else
        Me.CurrentSortOrder = New OrderBy(True, False)
      End If
      
      
           'IF any event has caused the infinite pagination to refresh 
      'then it makes the pageindex value to zero. 
      'But, if the page has already been loaded then pageindex was made zero 
      'because of this piece of code executing for the second time.
      'So, this code handles this problem and make infinite pagination work properly without losing pageindex value.
      
			'Checks if the pagination being used is infinite pagination 
			Dim pageCtl As Control = Nothing
			
			Dim infiniteScroll As String = ""
      pageCtl = Me.FindControl("Pagination1")
			If pageCtl IsNot Nothing Then
        Dim SummaryCtrl As Control = pageCtl.FindControl("_Summary")
				If SummaryCtrl IsNot Nothing Then
					If CType(SummaryCtrl, TextBox).Text.Equals("Infinite Pagination") Then
            infiniteScroll = "Infinite Pagination"
					End If
        If CType(SummaryCtrl, TextBox).Text.Equals("Infinite Pagination Mobile") Then
            infiniteScroll = "Infinite Pagination Mobile"
        End If
				End If
			End If
      
			'if the pagination being used is infinite pagination then we don't have to set the pageindex value 
      
			If Not infiniteScroll.Equals("Infinite Pagination") Then
        
        'The code is explicitly checking whether the qstring variable "InfiIframe" has the value "yes". 
        '"InfiIframe" is a variable set in query-string when infinite pagination redirects to same page to get 
        'the records data in its data source. So, if such a postback happens then pageindex should get the value
        'zero. Otherwise through the query-string pagination2 control sets index value and is available
        'in ViewState otherwise set the value to zero.
        'ViewState is used because it stores the value of pageindex during previous request and 
        'it is available to use in the later requests.
        If Not Page.ClientQueryString.Contains("InfiIframe") Then
          If infiniteScroll.Equals("Infinite Pagination Mobile") Then
            ViewState("Page_Index") = 0
          End If
        End If
        Dim pageIndexstr As String = CType(ViewState("Page_Index"), String)
				If pageIndexstr IsNot Nothing Then
					Me.PageIndex = CInt(pageIndexstr)
				  
				End If
        
			End If

      Dim pageSizeStr As String = CType(ViewState("Page_Size"), String)
      If pageSizeStr IsNot Nothing Then
				Me.PageSize = CInt(pageSizeStr)
				
			End If
      
      
      ' Restoring the deletion list from view state keeps deferred deletions across postbacks
      ' until SaveData runs.
      Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
      
    End Sub

    Protected Overrides Function SaveViewState() As Object
      
      If Not Me.CurrentSortOrder Is Nothing Then
        ViewState("ApplicationsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        
      End If
      ' The page index is stored as an Integer. LoadViewState reads it back through a String
      ' conversion.
      ViewState("Page_Index") = Me.PageIndex
      ViewState("Page_Size") = Me.PageSize
      
      ViewState("DeletedRecordIds") = Me.DeletedRecordIds
      
      Return MyBase.SaveViewState
    End Function

    

    ' Generate the event handling functions for pagination events.

    
    ' event handler for ImageButton
    
    Public Overridable Sub Pagination1_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
        
				Me.PageIndex = 0
        Me.DataChanged = True
        

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    
    End Sub
    
    ' event handler for ImageButton
    
    Public Overridable Sub Pagination1_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
        
        ' The last page index is not computed here. LoadData derives it from the record count.
        Me.DisplayLastPage = True
        Me.DataChanged = True
        

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    
    End Sub
    
    ' event handler for ImageButton
    
    Public Overridable Sub Pagination1_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
        
				' This can move past the last page. LoadData then detects the empty page and falls
				' back to the last page.
				Me.PageIndex += 1
        Me.DataChanged = True
        

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    
    End Sub
    
    ' event handler for Button
    
    Public Overridable Sub Pagination1_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
    
        Try
        
        Me.DataChanged = True
        Me.PageSize = Me.Pagination1.GetCurrentPageSize()
        ' The page box is 1-based, so an entry of "3" gives PageIndex 2. Non-numeric text throws,
        ' which sets ErrorOnPage and shows the message in an alert.
        Me.PageIndex = Integer.Parse(Me.Pagination1.CurrentPage.Text) - 1
        

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    
    End Sub
    
    ' event handler for ImageButton
    
    Public Overridable Sub Pagination1_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
        
        ' The index never goes below 0. DataChanged is set only when the page actually moved, so
        ' clicking Previous on the first page causes no reload.
        If Me.PageIndex > 0 Then
					Me.PageIndex -= 1
          Me.DataChanged = True
				End If
        

      Catch ex As Exception
        Me.Page.ErrorOnPage = True
    
        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    
    End Sub
    

    Public Property TotalRecords() As Integer
      Get
        ' The count is computed lazily, once. A value of -1 means it is not yet known.
        If Me._TotalRecords < 0 Then
          Me._TotalRecords = BaseApplicationsTable.GetRecordCount(Me.CreateCompoundJoinFilter, Me.CreateWhereClause)
        End If
        Return Me._TotalRecords
      End Get
      Set(ByVal value As Integer)
        ' Setting the total also updates the page count when PageSize is positive. For example, 23
        ' records at 10 per page gives 3 pages.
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
    
    Public Property DisplayLastPage() As Boolean
         Get
           Return Me._DisplayLastPage
         End Get
         Set(ByVal value As Boolean)
           Me._DisplayLastPage = value
         End Set
    End Property

    Private _CurrentSortOrder As OrderBy = Nothing
    Public Property CurrentSortOrder() As OrderBy
      Get
        Return Me._CurrentSortOrder
      End Get
      Set(ByVal value As OrderBy)
        Me._CurrentSortOrder = value
      End Set
    End Property

    

    Public Property DataSource() As ApplicationsRecord()
        Get
            Return CType(Me._DataSource,ApplicationsRecord())
        End Get
        Set (ByVal value As ApplicationsRecord())
            Me._DataSource = value
        End Set
    End Property
    
#Region "Helper Properties"
    
    Public ReadOnly Property Pagination1() As IPaginationModern
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Pagination1"), IPaginationModern)
      End Get
    End Property
    
#End Region

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		' Tip: Add EvaluateFormula("formula", DirectCast(GetRecord(),DataSourceRecord)) if url has {%TotalPrice%} param.
		' Tip:  where TotalPrice is the alias of computed column. 
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
	
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        ' Tip: Add EvaluateFormula("formula", DirectCast(GetRecord(),DataSourceRecord)) if url has {%TotalPrice%} param.
        ' Tip:  where TotalPrice is the alias of computed column. 
      return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
      If (needToProcess) Then
        Dim recCtl As ApplicationsTableControlRow = Me.GetSelectedRecordControl()
        ' An error is raised only when no row is selected and the URL contains a { placeholder.
        ' Otherwise the URL is evaluated with no record.
        If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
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
          Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Dim rec As ApplicationsRecord = Nothing
        if recCtl IsNot Nothing Then
          rec = recCtl.GetRecord()
        End If
        If (includeSession) Then
					Return EvaluateExpressions(url, arg, rec, bEncrypt)
				Else
					Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
				End If
      End If
      Return url
    End Function
    
    Public Overridable Function GetSelectedRecordControl() As ApplicationsTableControlRow
        
        Return Nothing
    End Function

    Public Overridable Function GetSelectedRecordControls() As ApplicationsTableControlRow()
      
        Return DirectCast((New ArrayList()).ToArray(GetType(ApplicationsTableControlRow)), ApplicationsTableControlRow())
    End Function

    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)
      Dim recList() As ApplicationsTableControlRow = Me.GetSelectedRecordControls()
      ' An empty selection throws before anything is deleted.
      If recList.Length = 0 Then
        Throw new Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
      End If
      
      For Each recCtl As ApplicationsTableControlRow In recList
        ' With deferred deletion the row is only hidden and its id recorded for SaveData.
        ' Otherwise the row is deleted at once and the grid reloads.
        If deferDeletion Then
          If Not recCtl.IsNewRecord Then
            
          Me.AddToDeletedRecordIds(recCtl)
          
            
          End If
          recCtl.Visible = False
        
        Else
        
          recCtl.Delete()
          
          ' Setting the DataChanged to True results in the page being refreshed with
          ' the most recent data from the database. This happens in PreRender event
          ' based on the current sort, search and filter criteria.
          Me.DataChanged = True
          Me.ResetData = True
        
        End If
      Next
    End Sub

    ''' <summary>
    ''' This returns every row control found, including hidden ones.
    ''' </summary>
    Public Overridable Function GetRecordControls() As ApplicationsTableControlRow()
      Dim recList() As Control = Utils.MiscUtils.FindControlsRecursively(Me, "ApplicationsTableControlRow")
    
      Dim recCtlList As New List(Of ApplicationsTableControlRow)()
      Dim recCtl As ApplicationsTableControlRow
      For Each recCtl In recList
        recCtlList.Add(CType(recCtl, ApplicationsTableControlRow))
      Next

      Return recCtlList.ToArray()
    End Function

    ''' <summary>
    ''' DirectCast throws when the control is hosted on a page that is not a BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
          Return DirectCast( MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    
    
#End Region

End Class

  
End Namespace
