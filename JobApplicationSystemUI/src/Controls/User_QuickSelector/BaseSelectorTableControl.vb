#Region "Imports statements"

Option Explicit On

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq

Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Controls.User_QuickSelector

Public Class BaseSelectorTableControl
        Inherits BaseApplicationTableControl

#Region "Event handlers"

        ''' <summary>
        ''' This delegate lets data-source code evaluate formulas through this control's
        ''' EvaluateFormula.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#End Region

#Region "Declarations"
        
        ''' <summary>
        ''' Bracketed, comma-separated ids of rows waiting for deferred deletion. Nothing or blank
        ''' means none.
        ''' </summary>
        Private _DeletedRecordIds As String
        
        '--------- Pagination declarations -------
        
        Protected _TotalRecords As Integer = -1
        ''' <summary>
        ''' -1 means not yet computed; 0 means there is definitely nothing to show.
        ''' </summary>
        Protected _TotalPages As Integer = -1
        Protected _DisplayLastPage As Boolean 
        Private _CurrentSortOrder As BaseClasses.Data.OrderBy = Nothing
        '--------- End Pagination declarations -------
        
#End Region

#Region "Page_Init and Page_load"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            If Not Me.Page.IsPostBack Then
            
                'Restore controls' values to Session value if exists
                
				Dim searchSessInitVal As String = ""
				If InSession(Me.Search) Then searchSessInitVal = GetFromSession(Me.Search)
				' The hint text is treated as empty so that it is never restored into the box or
				' used as a search filter.
				If StringUtils.InvariantEquals(searchSessInitVal, "Search for", True) Or StringUtils.InvariantEquals(searchSessInitVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True) Then searchSessInitVal = ""
                If searchSessInitVal <> "" Then Me.Search.Text = searchSessInitVal
            End If
            
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
                ' When no sort is configured, sort ascending on the URL columns. Very_Large_String
                ' and Password columns are left out of the sort.
                If Me.CurrentSortOrder.Items.Length = 0 Then

				Dim col As BaseClasses.Data.ColumnList = GetColumnListFromURLParameters(False, True)

				If col.Count = 0 Then
					col = GetColumnListFromURLParameters(True, False)
				End If
				For Each aCol As BaseClasses.Data.BaseColumn In col
					If Not aCol.ColumnType.ToString = "Very_Large_String" AndAlso Not aCol.ColumnType.ToString = "Password" Then
						Me.CurrentSortOrder.Add(aCol, OrderByItem.OrderDir.Asc)
					End If
				Next


                End If
            End If
            
            ' These default to 10 rows on page 0. CInt throws if the stored value is not numeric.
            Me.PageSize = CInt(GetFromSession(Me, "Page_Size", "10"))
            Me.PageIndex = CInt(GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
			' save controls's values to Session value - used by auto complete feature 
			SaveControlsToSession_Ajax() 

            ' Setup the event handlers
		
                AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
                AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
                AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
				AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
                AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
            
			Dim AutoTypeAheadSearch As String = ""
			Dim AutoTypeAheadWordSeparators As String = ""

            
                AddHandler SearchButton.Click, AddressOf SearchButton_Click
            
            
            
            
                AddHandler AddButton.Button.Click, AddressOf AddButton_Click
            
        
            
                AddHandler ClearButton.Button.Click, AddressOf ClearButton_Click
            
        
            
                AddHandler CommitButton.Button.Click, AddressOf CommitButton_Click
            
        
        
            ' This passes the localized hint text to the client script that shows it in the empty
            ' search box.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(),"SearchSearchBoxText", "setSearchBoxText(""" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & """, """ & Search.ClientID & """);", True)
        End Sub

        Public Overridable Sub LoadData()
            '
            'This routine retrieves the data satisfying the current URL parameters, sort order and search 
            'criteria.
            '
            ' Create a join to join this table to all the tables needed to retrieve
            ' the columns in the column list. Pass that Join object to the query.
            Try
                Dim formulaJoin As BaseClasses.Data.CompoundFilter = Me.CreateCompoundJoinFilter()
                Dim formulaOrderBy As BaseClasses.Data.OrderBy = Nothing
                Dim formulaWhere As BaseClasses.Data.WhereClause = Me.CreateWhereClause()

                ' A where clause that says not to run the query gives an empty page. The totals
                ' are set to 0 rather than -1 so that Next and Last are disabled instead of
                ' treated as unknown.
                If formulaWhere IsNot Nothing AndAlso formulaWhere.RunQuery = False Then
                    Dim records As New ArrayList(0)
                    Me.DataSource = CType(records.ToArray(GetType(Business.UserRecord)), Business.UserRecord())
                    AddNewRecords()

                    Me._TotalRecords = 0
                    Me._TotalPages = 0
                    Exit Sub
                End If

                formulaOrderBy = Me.CreateOrderBy() 

				Me.GetPageSize()

				Dim pageCount As Integer
				If Me.DisplayLastPage Then
					Dim total As Integer
					If Me._TotalRecords < 0 Then
						total = GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
					Else
						total = Me._TotalRecords
					End If
					' Worked example: 23 records with PageSize 10 gives Ceiling(2.3) = 3 pages, so
					' PageIndex becomes 2. With 0 records pageCount is 0 and PageIndex becomes -1,
					' which the clamp below corrects.
					pageCount = CInt(Math.Ceiling(total / Me.PageSize))
					Me.PageIndex = pageCount - 1
				End If
				' This must stay after the last-page calculation, which can yield -1 when there
				' are no records.
				If Me.PageIndex < 0 Then
					Me.PageIndex = 0
				End If
				If Me.PageSize < 1 Then
					Me.PageSize = 1
				End If
                ' While blank rows are being added, the current rows are rebuilt from their
                ' controls instead of querying again. This keeps the user's unsaved edits, and
                ' their UI data is carried along in the same order. New rows are skipped here
                ' because AddNewRecords re-adds them.
                If Me.AddNewRecord > 0 Then
					Dim mainRecs As ArrayList = New ArrayList()
					For Each srtc As SelectorTableControlRow In Me.GetRecordControls()
						If Not srtc.IsNewRecord Then
	                        srtc.DataSource = srtc.GetRecord()
	                        srtc.GetUIData()
							mainRecs.Add(srtc.DataSource)
							Me.UIData.Add(srtc.PreservedUIData())
						End If
					Next

					Me.DataSource = CType(mainRecs.ToArray(GetType(Business.UserRecord)), Business.UserRecord())
				else
					Me.DataSource = GetRecords(formulaJoin, formulaWhere, formulaOrderBy, Me.PageIndex, Me.PageSize)
				End If
                ' An empty page while not already on the last page means the index ran past the
                ' end, for example after Next or after deletions. Reload once showing the last
                ' page. DisplayLastPage is True on that second pass, so the recursion stops there.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
					Me.DisplayLastPage = True
					Me.LoadData()
                    Exit Sub
				End If

                Me.AddNewRecords() 
            Catch ex As Exception
                Dim newMessage As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    newMessage &= " InnerException: " & ex.InnerException.Message
                End If
                ' The outer and inner messages are merged so that the single alert shown by
                ' Control_PreRender carries both.
                Throw New Exception(newMessage, ex.InnerException)
            End Try
        End Sub
'
'		Returns JobApplicationSystem.Business.UserRecord() containing the records retrieved 
'		from the database based on the current values of the URL parameters, what was typed 
'		in the search controls, what was configured as sort order and the column list
'		
		

		Public Overridable Function GetRecords(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause, _
				ByVal orderBy As BaseClasses.Data.OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As Business.UserRecord()

            

			Dim columns As ColumnList = New BaseClasses.Data.ColumnList()
			
				columns = Me.GetColumnListFromURLParameters(True, True)
			
            
				' When the URL names columns but none of them is the primary key, query a fresh
				' table limited to those columns. Otherwise use the full-table query.
				If columns.Count <> 0 AndAlso Not columns.HasPrimaryKey() Then
					Dim tmpTable As New Business.UserTable()

					tmpTable.SelectedColumns.Clear()
					tmpTable.SelectedColumns.AddRange(columns)
					' In the woc we've already added the fields needed to resolve the dfka fields
					' so resolveDFKA here is set to false
					orderBy.ExpandForeignKeyColums = False
					Dim recordList As ArrayList = tmpTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)
					Return CType(recordList.ToArray(GetType(Business.UserRecord)), Business.UserRecord()) 
				End If
			


            Return BaseUserTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
        End Function

'
'		Returns the total number of records that satisfy the current value of the URL parameters,
'		what was typed in the search controls and the column list
'		
		Public Overridable Function GetRecordCount(ByVal join As BaseClasses.Data.BaseFilter, ByVal where As BaseClasses.Data.WhereClause) As Integer


			Dim columns As ColumnList = New BaseClasses.Data.ColumnList()
			
				columns = Me.GetColumnListFromURLParameters(True, True)
			
            
				If columns.Count <> 0 AndAlso Not columns.HasPrimaryKey() Then
					Dim tmpTable As New Business.UserTable()
		
					tmpTable.SelectedColumns.Clear()
					tmpTable.SelectedColumns.AddRange(columns)
		 
					Return CInt(tmpTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
				End If
			


			Return Business.BaseUserTable.GetRecordCount(join, where)
        End Function

		Public Overridable Function GetColumnListFromURLParameters(ByVal includeIndexFieldParameter As Boolean, ByVal includeFormulaAndDFKAParameter As Boolean) As BaseClasses.Data.ColumnList
			Dim indexFieldColumn As BaseClasses.Data.BaseColumn 
			Dim indexFieldColumnName As String = ""
			Dim formulaText As String = ""
			Dim dfkaColumnName As String = ""
			Dim formulaColumn As BaseClasses.Data.BaseColumn
			Dim dfkaColumn As BaseClasses.Data.BaseColumn
			Dim columns As BaseClasses.Data.ColumnList 
			columns = New BaseClasses.Data.ColumnList()

			If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
				indexFieldColumnName = Me.Page.GetDecryptedURLParameter("IndexField")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
				formulaText = Me.Page.GetDecryptedURLParameter("Formula")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
				dfkaColumnName = Me.Page.GetDecryptedURLParameter("DFKA")
			End If

			' If we have an IndexField parameter we need to add it to the ColumnList
			' so that we can look for an iterate throw the list of records and find
			' the one that maches the IndexField parameter. 
			' In the case where we have a Foreign Display Column (DFKA) parameter but we don't
			' we need to add the fields in the DFKA to column list so that we can sort on them 
			' if needed.
			' In the case where we have a formula parameter all we need to do is to add the columns
			' in the formula to the column list to be able to sort on them 
			' we use the same list to find the recrods that are requested.
			If includeIndexFieldParameter AndAlso indexFieldColumnName <> "" Then
				indexFieldColumn = BaseUserTable.GetColumnByName(indexFieldColumnName)
				If indexFieldColumn IsNot Nothing AndAlso Not columns.Contains(indexFieldColumn) Then
					columns.Add(indexFieldColumn)
				End If
			End If
			If includeFormulaAndDFKAParameter Then
				If formulaText <> "" Then
					For Each formulaColumn In BaseClasses.Utils.MiscUtils.GetFormulaFieldList(formulaText, UserTable.Instance.TableDefinition)
						If formulaColumn IsNot Nothing AndAlso Not columns.Contains(formulaColumn) Then
							columns.Add(formulaColumn)
						End If
					Next
				ElseIf dfkaColumnName <> "" Then
					dfkaColumn = BaseUserTable.GetColumnByName(dfkaColumnName)
					If dfkaColumn IsNot Nothing AndAlso Not columns.Contains(dfkaColumn) Then
						columns.Add(dfkaColumn)
					End If
				End If
			End If

			Return columns
		End Function

        Public Overrides Sub DataBind()
            MyBase.DataBind()
            
			' Clear all the viewstate and session variables 
            Me.ClearControlsFromSession()

			If Me.DataSource Is Nothing Then
				Exit Sub
			End If

			
            ' Setup the pagination controls.
            BindPaginationControls() 
			
			Dim recCtl As SelectorTableControlRow
			' Bind the repeater with the list of records to expand the row instances.
		    Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
			if rep Is Nothing Then Exit Sub
			rep.DataSource = Me.DataSource
			rep.DataBind()

			Dim index As Integer = 0
			For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
				
				' Loop through all rows in the table, set its DataSource and call DataBind().
				recCtl = CType(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
				' Rows, DataSource and UIData are matched by index. UIData can be shorter than the
				' list, in which case later rows get no previous UI data.
				recCtl.DataSource = Me.DataSource(index)  
				If Me.UIData.Count > index Then
					recCtl.PreviousUIData = Me.UIData(index)
				End If
				recCtl.DataBind()
				' Rows waiting for deferred deletion are still bound, so their state survives, but
				' they are hidden.
				recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
				index += 1
			Next

            Me.SetSearch() 
            Me.SetSearchButton() 
            Me.SetAddButton() 
            Me.SetClearButton() 
            Me.SetCommitButton() 
            Me.SetFormulaControls()
            ' The Commit button appears only in multi-selection filter mode, and the Add button
            ' only in single-value selection mode.
            If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldFilterMultiSelection" Then Me.CommitButton.Visible = False
            If Me.Page.GetDecryptedURLParameter("Mode") <> "FieldValueSingleSelection" Then Me.AddButton.Visible = False

            RegisterJSClearSelection()
            RegisterJSCommitSelection()

		End Sub

        Public Overridable Sub SetFormulaControls()
        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub
        
		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then
                e = New FormulaEvaluator
            End If

			' The evaluator may be reused, so earlier variables are cleared before the new ones
			' are copied in.
			e.Variables.Clear()
			If variables IsNot Nothing Then
				For Each key As KeyValuePair(Of String, Object) In variables
					e.Variables.Add(key.Key, key.Value)
				Next
			End If
			e.DataSource = dataSourceForEvaluate
			e.CallingControl = Me

			Dim value As Object = e.Evaluate(formula)

			' A null result becomes an empty string, never Nothing.
			If value Is Nothing Then
				Return ""
			End If

			If Not String.IsNullOrEmpty(format) Then
				
				' When the formula does its own Format(), the format argument is not applied again
				' and the plain ToString result is returned.
				If Not String.IsNullOrEmpty(formula) AndAlso formula.IndexOf("Format(") >= 0 Then
					
				Else
					Return BaseFormulaUtilsGEN.Format(value, format)
				End If
			End If

			Return value.ToString()
				
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
			 Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
			 Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
			 Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
			 Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
			 Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
			 Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

		Public Overridable Function EvaluateFormula(ByVal formula As String) As String
			 Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

#End Region

#Region "Helper functions"

        Public Overridable Sub ResetControl()
            ' The current order is reset first, then replaced by the session order if there is
            ' one, or by a new default.
            Me.CurrentSortOrder.Reset()
            If InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If
            Me.PageIndex = 0
        End Sub

        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub


#Region "Pagination Functions"

        Protected Overridable Sub BindPaginationControls()
            ' Setup the pagination controls.

            ' Bind the buttons for JobApplicationSystem.Business.UserTableControlModule.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length > 0 Then
                ' The page number is shown 1-based, and as 0 when the page holds no records.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
            Else 
                Me.Pagination.CurrentPage.Text = "0"
            End If

            ' Bind the label for JobApplicationSystem.Business.UserTableControlModule.
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' Set the First Button to either enabled or disabled
            Me.Pagination.FirstPage.Enabled = Not (Me.PageIndex = 0)

            ' _TotalPages is read directly so that binding never starts a count query. A value
            ' below 0 means the total is unknown, so Last stays enabled.
            If Me._TotalPages < 0 Then
				Me.Pagination.LastPage.Enabled = True
			elseIf Me._TotalPages = 0  Then
				Me.Pagination.LastPage.Enabled = False
			Else 
				Me.Pagination.LastPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
			End If
            
			
            If Me._TotalPages < 0 Then
				Me.Pagination.NextPage.Enabled = True
			elseIf Me._TotalPages = 0  Then
				Me.Pagination.NextPage.Enabled = False
			Else 
				Me.Pagination.NextPage.Enabled = Not (Me.PageIndex = (Me.TotalPages - 1))
			End If
                    
            ' Set the Previous Button to either enabled or disabled
            Me.Pagination.PreviousPage.Enabled = Not (Me.PageIndex = 0)

        End Sub


#End Region

#Region "Tab Functions"


#End Region

        Public Overridable Sub SaveData()
			For Each recCtl As SelectorTableControlRow In GetRecordControls()
				' A row marked for deletion is deleted even if it is also new or hidden. Hidden
				' rows that are not marked are not saved.
				If Me.InDeletedRecordIds(recCtl) Then
					' Whether the record is new or old, if it was deleted and then it doesn't matter 
					' just delete it for real.
					recCtl.Delete()
				Else
					If recCtl.Visible Then
						recCtl.SaveData()
					End If
				End If
			Next
			' These flags make Control_PreRender reload from the database. After that, no row
			' counts as new and the deletion list is emptied.
			Me.DataChanged = True
			Me.ResetData = True

			For Each recCtl As SelectorTableControlRow In GetRecordControls()
				recCtl.IsNewRecord = False
			Next
			Me.DeletedRecordIds = Nothing
		End Sub

		Public Overridable Function CreateCompoundJoinFilter() As BaseClasses.Data.CompoundFilter
			Dim join As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter() 
			Return join
		End Function

        Public Overridable Function CreateOrderBy() As BaseClasses.Data.OrderBy
            Return Me.CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
			' Create a where clause for the filters in the column list and 
			' the search expression and return it.
			 
			UserTable.Instance.InnerFilter = Nothing
			Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
			Dim hasCriteria As Boolean = false

			' This code is repeated in the SetFilterAndSearchText Method. Please keep both changes in sync.
			' can't use control.IsValid - this is polluted by validators from the base classes, regardless
			' of whether they are active in this view state or not. So we do this instead.
			If MiscUtils.IsValueSelected(Me.Search) Then
				' do the trimming here because this is a spam risk, so make sure you get rid of any
				' cruft from the phrase.Text before you search for it.
				' if phrase.Text is pure cruft, just blank it out before proceeding.

				If Me.Search.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
					Me.Search.Text = ""
				Elseif Me.Search.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
					Me.Search.Text = ""
				Else
					' if the phrase begins with "...", remove it
					If Me.Search.Text.StartsWith("...") Then
						' Strip a leading "..." left over from a truncated suggestion.
						Me.Search.Text = Me.Search.Text.Substring(3, Me.Search.Text.Length - 3)
					End If

					' Now check also to see if phrase.Text ends with '...'. If so, show the surrounding words that match.
					If Me.Search.Text.EndsWith("...") Then
						' A trailing "..." marks a cut-off suggestion, so drop it and then back up
						' to the last whitespace to discard the partial word. For example, "john
						' smith..." becomes "john smith" and then "john". Text with no whitespace
						' is kept whole.
						Me.Search.Text = Me.Search.Text.Substring(0, Me.Search.Text.Length - 3)

						'Trim whitespace.
						Dim lastPosition As Integer = Me.Search.Text.Length - 1 
						While(lastPosition > 0 AndAlso Not Char.IsWhiteSpace(Me.Search.Text.Chars(lastPosition)))
							lastPosition = lastPosition - 1
						End While
						If lastPosition > 0
							Me.Search.Text = Me.Search.Text.Substring(0, lastPosition)
						End If
					End If

				End If

				Dim searchText As String = MiscUtils.GetSelectedValue(Me.Search, GetFromSession(Me.Search))
				If MiscUtils.IsValueSelected(Me.Search) Then

					Dim colFilters As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()

					' The moment where all the data comes together.  Search is a user entered string,
					' columnlist is a list of data columns that we are going to match the SearchString
					' against, all within the url parameters.  This functionality is not using
					' any javascript and is totally html and database driven.
					'
					Dim columnList As ColumnList = GetColumnListFromURLParameters(False, True)
					' Formula or DFKA columns are preferred as search targets. The IndexField
					' column is searched only when neither yields a column.
					If columnList.Count = 0 Then
						columnList = GetColumnListFromURLParameters(True, False)
					End If
					For Each logCol As BaseClasses.Data.BaseColumn In columnList
                        ' Every column is ORed with a case-insensitive Contains test, so a record
                        ' matches if any listed column contains the text.
                        colFilters.iOR(logCol, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, MiscUtils.GetSelectedValue(Me.Search, GetFromSession(Me.Search)), True, False)
                    Next

					' Here we tie the pieces all together as a where clause.  Since above we use
					' Contains field in the SearchString, the .iOR() below will match
					'
                    wc.iAND(colFilters)
				End If
			End If
			
			' The dependent-field filter needs both parameters. An unknown column name is ignored
			' rather than raising an error. It is ANDed with the search filter.
			If Not string.IsNullOrEmpty(Page.Request("dependOnField")) AndAlso Page.Request("dependOnVal") IsNot Nothing Then
				Dim dependOnColumn As BaseClasses.Data.BaseColumn = Business.BaseUserTable.GetColumnByName(Page.GetDecryptedURLParameter("dependOnField"))
				If dependOnColumn IsNot Nothing Then
					Dim dependOnWc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause(dependOnColumn, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, Page.GetDecryptedURLParameter("dependOnVal"))
					wc.iAND(dependOnWc)
				End If
			End If

			Return wc 
        End Function

		''' <summary>
		''' This overload is used by auto-completion and works from the text passed in rather than
		''' the Search control. It filters only when fromSearchControl is "Search".
		''' </summary>
		Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
			 
			UserTable.Instance.InnerFilter = Nothing
			Dim wc As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()
			Dim hasCriteria As Boolean = false

			Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")

			' This code is repeated in the SetFilterAndSearchText Method. Please keep both changes in sync.
			' can't use control.IsValid - this is polluted by validators from the base classes, regardless
			' of whether they are active in this view state or not. So we do this instead.
			If (MiscUtils.IsValueSelected(searchText) And fromSearchControl = "Search") Then 
				Dim searchExpression As String = searchText
				If searchText.StartsWith("...")
					searchExpression = searchText.Substring(3, searchText.Length - 3)
				End If

				If searchExpression.EndsWith("...") Then
					searchExpression = searchExpression.Substring(0, searchExpression.Length - 3)
					'Trim whitespace.
					Dim lastPosition As Integer = searchExpression.Length - 1 
					While(lastPosition > 0 AndAlso Not Char.IsWhiteSpace(searchExpression.Chars(lastPosition)))
						lastPosition = lastPosition - 1
					End While
					If lastPosition > 0
						searchExpression = searchExpression.Substring(0, lastPosition)
					End If
				End If
				searchExpression = searchExpression.Trim()

				If MiscUtils.IsValueSelected(searchExpression) Then

					Dim colFilters As BaseClasses.Data.WhereClause = New BaseClasses.Data.WhereClause()

					'If Auto type ahead is set to "word starts with search string" or "word ends with search string"  or undefined (both), search for text at 
					'beginning or end of words.  Otherwise, search column for matching substring.
					If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
						Dim columnList As ColumnList = GetColumnListFromURLParameters(False, True)
						If columnList.Count = 0 Then
							columnList = GetColumnListFromURLParameters(True, False)
						End If
						For Each logCol As BaseClasses.Data.BaseColumn In columnList
							'iOR means that the filters are ORed together.
							colFilters.iOR(logCol, BaseClasses.Data.BaseFilter.ComparisonOperator.Starts_With, searchExpression, True, False)
							colFilters.iOR(logCol, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchExpression, True, False)
						Next
					Else
						Dim columnList As ColumnList = GetColumnListFromURLParameters(False, True)
						If columnList.Count = 0 Then
							columnList = GetColumnListFromURLParameters(True, False)
						End If
						For Each logCol As BaseClasses.Data.BaseColumn In columnList
							'iOR means that the filters are ORed together.
							colFilters.iOR(logCol, BaseClasses.Data.BaseFilter.ComparisonOperator.Contains, searchExpression, True, False)
						Next
					End If
					wc.iAND(colFilters)
				End If
			End If

			Return wc 
        End Function

		Public Overridable Function GetAutoCompletionList_Search(ByVal prefixText As System.String, ByVal count As System.Int32) As System.String()
			Dim records As Business.UserRecord()
			Dim join As CompoundFilter
			Dim where As WhereClause

			Dim resultList As ArrayList = new ArrayList()
			Dim resultItemList As ArrayList = new ArrayList()

			join = CreateCompoundJoinFilter()

			' A count of 0 means the caller gave no limit, so 10 is used.
			If count = 0 Then
				count = 10
			End If

			where = CreateWhereClause(prefixText,"Search", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

			records = BaseUserTable.GetRecords(join, where, CType( Nothing, OrderBy), 0, count, count)

			Dim record As Business.UserRecord = Nothing
			Dim foundText As String = ""
			For Each record In records

				If resultList.Count >= count Then
					Exit For
				End If

			Next 'for each record

			resultList.Sort()

			' With an empty result list this declares a zero-length array, so callers always get
			' an array, never Nothing.
			Dim res(resultList.Count - 1) As System.String
			Array.Copy(resultList.ToArray(), res, resultList.Count )

			Return res
        End Function
'
'       Builds the list of items that match the prefix for the specified column.
'
		Public Overridable Function FormatSuggestions(ByVal prefixText As System.String, ByVal resultItem As String, ByVal columnLength As System.Int32, ByVal AutoTypeAheadDisplayFoundText As String,
		ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

			Return FormatSuggestions(prefixText,resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
		End Function

		Public Overridable Function FormatSuggestions(ByVal prefixText As System.String, ByVal resultItem As String, ByVal columnLength As System.Int32, ByVal AutoTypeAheadDisplayFoundText As String,
		ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            if stripHTML
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
			' This is the position of the prefix, ignoring case under the current culture, or -1
			' when it is absent. Later branches move it to a word boundary.
			Dim words As Integer = resultItem.ToUpper(Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Thread.CurrentThread.CurrentCulture))
			Dim displayText As String = ""
			Dim prefixFound As Boolean = false
			Dim itemAdded As Boolean = false

			Dim wordStartsWith As Regex
			Dim wordEndsWith As Regex

			'If Auto type ahead is set to "word starts with search string" and the string begins with the prefix, display full string (beginning at 1st character in string).
			'Otherwise, look at the index where the prefix appears (words variable) and try to show words before and after that.
			If  (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And Not (words = 0) Then
				wordStartsWith = New Regex( AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
				If wordStartsWith.IsMatch(resultItem) Then
					words = wordStartsWith.Match(resultItem).Index
					prefixFound = true
				End If

				'If search string is joined to a white space delimited word with a punctuation mark, break up the two words
				If words >= 0 AndAlso Not resultItem.Chars(words).ToString() = " " Then
					wordEndsWith = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
					If wordEndsWith.IsMatch(resultItem) Then
						words = wordEndsWith.Match(resultItem).Index
						prefixFound = true
					End If
				End If
			End If

			' Build a suggestion only when the prefix is at the very start, was found at a word
			' boundary, or any position is allowed.
			If (words = 0) Or prefixFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                'Check the "Display Found Text in TextBox To" value. 
                'If "Begining of matched String", show the column text which begins with the search string.  Max length of characters displayed cannot exceed width of column (defined in columnLength)
                'If "Matched String", show the column text which contains the search string approximately centered on the search string. Max length of characters displayed cannot exceed width of column (defined in columnLength)
                'If "End of matched string", show the column text which ends just after the first word after the search string.  
                'To preserve "whole words", cut off any beginning letters before the end of previous word. Display starting at the first whole word acheived. Max length of characters
                'displayed cannot exceed width of column (defined in columnLength)
				If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
					Dim wordStartsWithRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
					If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordStartsWithRegex.IsMatch(resultItem) Then
						words = wordStartsWithRegex.Match(resultItem).Index
						prefixFound = true
					End If

					' For example, with a 50-character item, a match at 40 and columnLength 20,
					' only 10 characters remain, so the tail from 40 is shown whole. Otherwise a
					' whole-word slice starting at the match is shown.
					If (Len(resultItem) - words) <= columnLength Then
						If words = 0 Then
							displayText = resultItem
						Else
                            displayText = resultItem.SubString(words)
						End If
					Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, words, words + columnLength, 0)
					End If
				ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
					' For example, columnLength 20 gives an offset of 10, so the match sits about
					' 10 characters into the shown window. Matches near either end of the item are
					' shown against that end instead.
					Dim displayOffset As Integer = CInt(columnLength / 2)
					If Len(resultItem) <= columnLength Then
						displayText = resultItem
					ElseIf (words + Len(prefixText) >= Len(resultItem) - 1) OrElse Len(resultItem) - words < displayOffset Then
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, 1)
					ElseIf words <= displayOffset Then
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, 0)
					Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, words - displayOffset, words - displayOffset + columnLength, 2)
					End If
				ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
					Dim nextWhiteSpace As Regex = New Regex("\s", RegexOptions.IgnoreCase)
					' Extend to the first whitespace after the match so the matched word is shown
					' in full. For example, "Anna Maria Lee" with prefix "Mar" and the match at 5
					' ends at 10, giving "Anna Maria".
					Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(words, 0), StringComparison.CurrentCultureIgnoreCase)
					If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), words + 1) Else endOfMatch = words + 1
					If nextWhiteSpace.IsMatch(resultItem, endOfMatch) Then
						words = nextWhiteSpace.Match(resultItem, endOfMatch).Index
					Else
						words = resultItem.Length
					End If

					If words > Len(resultItem) Then
						words = Len(resultItem)
					End If

					If words <= columnLength Then
						displayText = resultItem.Substring(0, words)
					Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, words - columnLength, words, 1)
					End If
				End If

				'Now trim the beginning if the search string is inside.
				Dim index As Integer = displayText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
				' Trimming to whole words can cut the prefix off. Such an item is not offered.
				If index < 0 Then
					Return false
				End If

				'Make sure there's no newline in the result.
				Dim posNewLineBefore As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
				Dim indexOfNewLine As Integer = -1

				If posNewLineBefore.IsMatch(displayText, index) Then
					indexOfNewLine = posNewLineBefore.Match(displayText, index).Index
				End If

				If indexOfNewLine > -1 Then
					displayText = displayText.Substring(0, indexOfNewLine)
				End If

				'If so, start the string after the carriage return / line feed.
				Dim reverseNewLineSearch As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
				Dim indexOfLastNewLine As Integer = -1


				If reverseNewLineSearch.IsMatch(displayText, index) Then
					' Starting at the end of displayText and moving backward, find the
					' first newline.
					indexOfLastNewLine = reverseNewLineSearch.Match(displayText, index).Index
				End If

				If indexOfLastNewLine > -1 Then
					' The match length skips the whole break, 2 characters for CR LF and 1 for LF.
					displayText = displayText.Substring(indexOfLastNewLine + reverseNewLineSearch.Match(displayText, index).Length )
				End If

				If Not string.IsNullOrEmpty(displayText) Then
					' Empty and repeated texts are not added. The return value is True only when
					' this call added an item.
					If (Not resultList.Contains(displayText)) Then
						resultList.Add(displayText)
						itemAdded = True
					End If
				End If
				
			End If

			Return itemAdded
		End Function ' FormatSuggestions
		
		Protected Overridable Sub GetPageSize()
			' Retrieve the user-entered Page Size value.
			If Me.Pagination.PageSize.Text.Trim() <> "" Then
                Try
                Catch ex As Exception
                End Try
            End If
        End Sub

        Protected Overridable Sub AddNewRecords() 
            Dim newRecordList As ArrayList = New ArrayList()
			Dim newUIDataList As New List(Of Hashtable)

			' Loop though all the record controls and if the record control
			' does not have a unique record id set, then create a record
			' and add to the list.
			If Not Me.ResetData Then
                Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "SelectorTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then Exit Sub
                Dim recCtl As SelectorTableControlRow
                For Each repItem As System.Web.UI.WebControls.RepeaterItem In rep.Items
                    recCtl = CType(repItem.FindControl("SelectorTableControlRow"), SelectorTableControlRow)
                    If Not recCtl.Visible Then
                        Continue For
                    End If

                    If recCtl.IsNewRecord Then
                        Dim rec As Business.UserRecord = New Business.UserRecord()

                        newUIDataList.Add(recCtl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

			' Add any new record to the list.
			Dim index As Integer = 0
			' Each requested blank row is inserted at the front. AddNewRecord is then reset to 0
			' so the rows are not added again on the next load.
			For index = 1 To Me.AddNewRecord
				newRecordList.Insert(0, New Business.UserRecord())

				newUIDataList.Insert(0, New Hashtable())
			Next 
			Me.AddNewRecord = 0

			' Finally, add any new records to the DataSource.
			If newRecordList.Count > 0 Then
				' New records go in front of the loaded ones. Their UI data goes in front in the
				' same order, because DataBind pairs rows and UIData by position.
				Dim finalList As ArrayList = New ArrayList(Me.DataSource)
				finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(Business.UserRecord)),Business.UserRecord())
			End If

            'Now add the new UIData to the UIData list
            If newUIDataList.Count > 0 Then
                Me.UIData.InsertRange(0, newUIDataList)
            End If
        End Sub

		Public Sub AddToDeletedRecordIds(ByVal rec As SelectorTableControlRow)
			If rec.IsNewRecord() Then
				Return
			End If

			If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
				Me.DeletedRecordIds &= ","
			End If

			' Ids are kept bracketed and comma-separated, as in "[12],[7]". The brackets stop a
			' lookup for "[1]" from matching inside "[12]". New records have no id and are never
			' tracked.
			Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
		End Sub

		Protected Overridable Function InDeletedRecordIds(ByVal rec As SelectorTableControlRow) As Boolean
			If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
				Return False
			End If

			Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
		End Function

		Public Property DeletedRecordIds() As String
			Get
				return Me._DeletedRecordIds
			End Get
			Set(ByVal value As String)
				Me._DeletedRecordIds = value
			End Set
		End Property

        Public Overridable Sub SetSearch()
			' On focus the hint text is cleared, and on blur an empty box gets the hint back. The
			' CSS class is switched to match.
			Me.Search.Attributes.Add("onfocus", "if(this.value=='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "') {this.value='';this.className='Search_Input';}")
			Me.Search.Attributes.Add("onblur", "if(this.value=='') {this.value='" & BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) & "';this.className='Search_InputHint';}")
        End Sub


        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Load data for each record and table UI control.
            ' Ordering is important because child controls get 
            ' their parent ids from their parent UI controls.
      
			
            Try
                'Inititalizes the database connection as well
                DbUtils.StartTransaction

				Me.RegisterPostback() ' kind of a hack, but this is necessary for some controls

				' Reload only when something changed and no handler flagged an error. The whole
				' load runs inside one transaction, which is always closed in Finally.
				If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
				End If

            Catch ex As Exception
                ' Failures during load are shown as a script alert rather than thrown to the page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            
			Me.SaveToSession(Me.Search, Me.Search.Text)
			
            
            ' The sort order is written to session only when it is a GeoOrderBy. Other sort orders
            ' persist through view state alone.
            If Me.CurrentSortOrder IsNot Nothing AndAlso TypeOf(Me.CurrentSortOrder) Is BaseClasses.Data.GeoOrderBy Then
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
            End If
	        
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
            	        
            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
  	    End Sub
  	    
        ' save controls's values to Session value - used by auto complete feature 
		protected Sub SaveControlsToSession_Ajax()
			' The search text and the page path are put in session for the auto-completion
			' request, which reads them without this control's state.
			Me.SaveToSession("Search_Ajax", Me.Search.Text)
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
		End Sub


        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
			
            Me.RemoveFromSession(Me.Search)
			 
            
            Me.RemoveFromSession(Me, "Order_By")
	        
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")
            	        
            Me.RemoveFromSession(Me, "DeletedRecordIds")
            
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("SelectorTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New BaseClasses.Data.OrderBy(True, False)
            End If

       
            Dim strPage_Index As String

            ' Figure out weather the pagination setting is infinite Pagination and skip setting the page Index value if it is . 
            Dim paginationControl As System.Web.UI.Control = FindControl("Pagination") 
            Dim paginationSetting As String = ""
		    if(paginationControl IsNot Nothing)
		       Dim summaryControl As System.Web.UI.Control = paginationControl.FindControl("_Summary") 
                if(summaryControl IsNot Nothing)
                    ' The summary text box holds the pagination mode. Only these two exact values
                    ' change how view state is restored.
                    if(CType(summaryControl,System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination"))
                        paginationSetting= "Infinite Pagination"
                    End If
                    if(CType(summaryControl,System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile"))
                        paginationSetting = "Infinite Pagination Mobile"
                    End If
                End If
            End If
		    	 
			' With Infinite Pagination the page index from view state is not restored. In the
			' mobile variant it is reset to 0 unless the request comes from the "InfiIframe"
			' frame.
			If Not (paginationSetting.Equals("Infinite Pagination")) Then
				If Not 	Page.ClientQueryString.Contains("InfiIframe")  AndAlso paginationSetting.Equals("Infinite Pagination Mobile") Then
			      ViewState("Page_Index") = 0
				End If

                strPage_Index = CType(ViewState("Page_Index"), String)
                If strPage_Index IsNot Nothing Then
                    Me.PageIndex = CInt(strPage_Index)
                End If
			End If
		   

            Dim strPage_Size As String
            strPage_Size = CType(ViewState("Page_Size"), String)
            If strPage_Size IsNot Nothing Then
                Me.PageSize = CInt(strPage_Size)
            End If
    	    
			Me.DeletedRecordIds = CStr(ViewState("DeletedRecordIds"))
        End Sub

	    

        Protected Overrides Function SaveViewState() As Object
            If (Me.CurrentSortOrder IsNot Nothing) Then
                ViewState("SelectorTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If
            
            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize
            	    
			ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Function that set the properties of each control"

        Public Overridable Sub SetSearchButton() 
        End Sub
        Public Overridable Sub SetAddButton() 
        End Sub
        Public Overridable Sub SetClearButton() 
        End Sub
        Public Overridable Sub SetCommitButton() 
        End Sub

#End Region

#Region "Event functions for Pagination"

        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Enter your code here.
                Me.PageIndex = 0
                Me.DataChanged = True
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Enter your code here.
				Me.DisplayLastPage = True
                Me.DataChanged = True
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Enter your code here.
                Me.PageIndex = Me.PageIndex + 1
                Me.DataChanged = True
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

		Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' Enter your code here.
                Me.DataChanged = True
				Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' The shown page is 1-based. Non-numeric text throws and is reported through the
                ' alert below.
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Enter your code here.
                If Me.PageIndex > 0 Then
                    Me.PageIndex = Me.PageIndex - 1
                    DataChanged = True
                End If
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

#End Region

#Region "Event functions for SearchBox"

        Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Enter your code here.
				Me.DataChanged = True
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

#End Region

#Region "Event function for Add Button."
		
        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As EventArgs)
			Dim url As String = "../User/Add-User.aspx?TabVisible=" & "False" & "&" & "SaveAndNewVisible=" & "False"
			If Me.Page.Request("RedirectStyle") <> "" Then 
				url &= "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
			End If
			Dim bClear As Boolean = True
			Dim returnPage As String = ""
				
			Try
				DbUtils.StartTransaction
				url = ModifyRedirectUrl(url, "",  true)
				url = Me.Page.ModifyRedirectUrl(url, "",  true)
				' These parameters are passed through to the add page so it can return a value the
				' same way. Split on a comma; the leading "&" is trimmed before joining.
				Const paramNames As String = "Target,IndexField,Formula,DFKA"
				Dim params() As String = paramNames.Split(Chr(44))
				Dim paramValues As String = ""
				
                If params.Length > 0 Then
					Dim paramItem As String
					For Each paramItem In params
						If Page.Request(paramItem) <> "" Then
							paramValues = paramValues & "&" & paramItem & "=" & Page.Request(paramItem)
						End If
					Next paramItem
					paramValues = paramValues.TrimStart(Chr(38))
					' Append to the existing query string if there is one, otherwise start one.
					If url.Contains("?") Then
						
						url = url + "&" + paramValues
					Else
						url = url + "?" + paramValues
					End If
				End If
			Catch ex As Exception
				Me.Page.RollBackTransaction(sender)
				bClear = False
				Me.Page.ErrorOnPage = True

    
				Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
			Finally
				DbUtils.EndTransaction
			End Try
			' Response.Redirect ends the request by throwing. It sits outside the Try so that this
			' exception is not reported as an error. After a failure, bClear is False and no
			' redirect happens.
			If bClear Then
				Me.Page.ShouldSaveControlsToSession = True 
				Me.Page.Response.Redirect(url)
			End If
        End Sub
        
#End Region

#Region "Event function for Clear Button."

        Public Overridable Sub ClearButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' Enter your code here.
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

#End Region

#Region "Event function for Commit Button."

        Public Overridable Sub CommitButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' Enter your code here.
            Catch ex as Exception
                Me.Page.ErrorOnPage = True

    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                ' Enter your code here.
            End Try
        End Sub

#End Region

#Region "Get and set total record and page numbers."


		Public Property TotalRecords() As Integer
			Get
			    ' The count is queried once and cached. -1 marks it as not yet known.
			    If Me._TotalRecords < 0 Then
					Me._TotalRecords = Business.BaseUserTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
				End If
				Return Me._TotalRecords
			End Get
			Set
				' For example, setting 23 with PageSize 10 sets TotalPages to Ceiling(2.3) = 3.
				' When PageSize is 0, TotalPages is left unchanged.
				If Me.PageSize > 0 Then
					Me.TotalPages = CInt(Math.Ceiling(CDbl(value)/Me.PageSize))
				End If
				Me._TotalRecords = value
			End Set
		End Property

		Public Property TotalPages() As Integer
			Get
                ' A negative value means not yet computed, so it is derived from TotalRecords,
                ' which may run the count query.
                If Me._TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(CDbl (Me.TotalRecords) / CDbl(Me.PageSize)))
                End If
				Return Me._TotalPages
			End Get
			Set
				Me._TotalPages = value
			End Set
		End Property

		Public Property DisplayLastPage() As Boolean
			Get
				Return Me._DisplayLastPage
			End Get
			Set(value As Boolean)
				Me._DisplayLastPage = Value
			End Set
		End Property
#End Region

		Public Property CurrentSortOrder() As BaseClasses.Data.OrderBy
			Get
				return Me._CurrentSortOrder
			End Get
			Set
				Me._CurrentSortOrder = Value
			End Set
		End Property
    
               
        Public Property DataSource() As Business.UserRecord()
            Get
                Return CType(Me._DataSource, Business.UserRecord())
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property
        
		Public ReadOnly Property AddButton() As IThemeButton
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property ClearButton() As IThemeButton
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ClearButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property CommitButton() As IThemeButton
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CommitButton"), IThemeButton)
            End Get
        End Property
        
        Public ReadOnly Property Pagination() As IPaginationModern
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property
        
        Public ReadOnly Property Search() As System.Web.UI.WebControls.TextBox
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Search"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton
            Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

		Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) _
				As String
			Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
				' A URL holding "{" needs a selected record to fill it. With
				' GetSelectedRecordControl returning Nothing, as it does here, such a URL raises
				' the localized error unless a subclass overrides it.
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
					' Localization.
				End If
				Dim rec As Business.UserRecord = Nothing
				If recCtl IsNot Nothing Then
					rec = recCtl.GetRecord()
				End If
				Return EvaluateExpressions(url, arg, rec, bEncrypt)
			End If
			Return url
        End Function

    	Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean,  includeSession As Boolean) _
			As String
		   	Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
			If (needToProcess) Then
				Dim recCtl As SelectorTableControlRow = Me.GetSelectedRecordControl()
				' The same rule as the three-argument overload. includeSession picks which
				' evaluation overload is used.
				If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
					' Localization.
				End If
				Dim rec As Business.UserRecord = Nothing
				If recCtl IsNot Nothing Then
					rec = recCtl.GetRecord()
				End If
				If includeSession Then
					Return EvaluateExpressions(url, arg, rec, bEncrypt)
				Else
					Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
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
			Dim recCtls() As SelectorTableControlRow = Me.GetSelectedRecordControls()
			' An empty selection is an error, not a no-op.
			If recCtls.Length = 0 Then
				' Localization.
				Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
				' Localization.
			End If
			For Each recCtl As SelectorTableControlRow In recCtls
				' Deferred deletion only records and hides the rows; SaveData performs the actual
				' delete. Immediate deletion deletes now and forces a reload.
				If deferDeletion Then
					If Not recCtl.IsNewRecord
	                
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

		
		Public Overridable Function GetRecordControls() As SelectorTableControlRow()
			Dim recList As List(Of SelectorTableControlRow) = New List(Of SelectorTableControlRow)
			Dim recCtl As SelectorTableControlRow
			For Each recCtl In MiscUtils.FindControlsRecursively(Me, "SelectorTableControlRow")

				recList.Add(recCtl)
			Next
			Return recList.ToArray()
		End Function

		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return DirectCast(MyBase.Page, BaseApplicationPage)
			End Get
		End Property
		 
	
		Public Shadows Function GetQuickSelectorDisplayText(ByVal row As SelectorTableControlRow) As String

            ' Display texts are built once for the whole page and cached, then looked up per row.
            ' Formula wins over DFKA, and IndexField is the fallback only when neither gives text.
            ' When IndexField is present, rows sharing a display text all get the index value
            ' appended. For example, two rows showing "Smith" with index values 4 and 9 become
            ' "Smith (4)" and "Smith (9)".
            If _QuickSelectorDisplayText Is Nothing Then
				_QuickSelectorDisplayText = New Generic.Dictionary(Of Integer, String)
				Dim quickSelectorDisplayText As String = "" 
                Dim uniqueDisplayTexts As Generic.List(Of String) = New Generic.List(Of String)
				Dim duplicateEntries As Generic.Dictionary(Of Integer, String) = New Generic.Dictionary(Of Integer, String)

                For dataSourceRowIndex As Integer = 0 To Me.DataSource.Length - 1
               
					Dim dataItem As Business.UserRecord = DataSource(dataSourceRowIndex)

                    quickSelectorDisplayText = ""
                    If Page.Request("Formula") <> "" Then
                        quickSelectorDisplayText = BaseFormulaUtilsGEN.EvaluateFormula(Page.GetDecryptedURLParameter("Formula"), dataItem)
                    ElseIf Page.Request("DFKA") <> "" Then
                        Dim col As BaseColumn = dataItem.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("DFKA"))
                        quickSelectorDisplayText = dataItem.GetValue(col).ToString()
                    End If

                    If quickSelectorDisplayText = "" AndAlso Page.Request("IndexField") <> "" Then
                        Dim col As BaseColumn = dataItem.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))
                        quickSelectorDisplayText = dataItem.GetValue(col).ToString()
                    End If
                    _QuickSelectorDisplayText.Add(dataSourceRowIndex, quickSelectorDisplayText)


                    Dim indexFieldValue As String
                    If Page.Request("IndexField") <> "" Then
                        If Not uniqueDisplayTexts.Contains(quickSelectorDisplayText) Then
                            uniqueDisplayTexts.Add(quickSelectorDisplayText)
                        Else 'Otherwise, set the appropriate values in the duplicate list and add an index value to the duplicate Entries list.  Later on, we'll cycle through that list and 
                            'set the appropriate values in the display text dictionary.
                            Dim displayTextEnum As Generic.Dictionary(Of Integer, String).Enumerator = _QuickSelectorDisplayText.GetEnumerator
                            While displayTextEnum.MoveNext
                                If displayTextEnum.Current.Value = quickSelectorDisplayText Then
                                    Dim isCol As BaseColumn = dataItem.TableAccess.TableDefinition.ColumnList.GetByAnyName(Page.GetDecryptedURLParameter("IndexField"))
                                    indexFieldValue = CType(DataSource(displayTextEnum.Current.Key), Business.UserRecord).GetValue(isCol).ToString()
                                    If indexFieldValue <> "" Then
                                        If duplicateEntries.ContainsKey(displayTextEnum.Current.Key) Then
                                            duplicateEntries(displayTextEnum.Current.Key) = displayTextEnum.Current.Value & " (" & indexFieldValue & ")"
                                        Else
                                            duplicateEntries.Add(displayTextEnum.Current.Key, displayTextEnum.Current.Value & " (" & indexFieldValue & ")")
                                        End If
                                    End If
                                End If
                            End While
                        End If
                    End If
                Next

                ' Apply the collected suffixes only after the enumeration above has finished.
                Dim duplicateEntriesEnum As Generic.Dictionary(Of Integer, String).Enumerator = duplicateEntries.GetEnumerator
                While duplicateEntriesEnum.MoveNext
                    _QuickSelectorDisplayText(duplicateEntriesEnum.Current.Key) = duplicateEntriesEnum.Current.Value
                End While
            End If

            Dim indexToDisplayText As Int32 = 0
            ' The row is matched to its data item by reference, not by value. If no item matches,
            ' index 0 is used.
            For index As Int32 = 0 To Me.DataSource.Length - 1
                If Me.DataSource(index) Is row.DataSource Then
                    indexToDisplayText = index
                End If
            Next
            Return _QuickSelectorDisplayText(indexToDisplayText)
			
        End Function

        Private _QuickSelectorDisplayText As Generic.Dictionary(Of Integer,String)

End Class

End Namespace
