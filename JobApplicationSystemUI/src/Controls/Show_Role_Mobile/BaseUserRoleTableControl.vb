Imports BaseClasses.Data.SqlProvider
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Resources

Imports JobApplicationSystem.UI.Controls

Namespace Controls.Show_Role_Mobile


''' <summary>
''' This table lists the UserRole records for the role shown by the RoleRecordControl on the page.
''' It keeps sort order, page index, page size and deferred deletions across requests through
''' session and view state.
''' </summary>
Public Class BaseUserRoleTableControl
        Inherits BaseApplicationTableControl

        ''' <summary>
        ''' The delegate is bound to the EvaluateFormula overload whose signature matches it.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup default pagination settings.

            If (Me.InSession(Me, "Order_By")) Then
                ' The sort order is restored from session, where SaveControlsToSession may have
                ' stored it.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(true, false)
            End If
            ' Session values are strings. The defaults are page size 20 and page index 0.
            PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "20"))
            PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The page path is saved to session so the type-ahead code can read it from session.
            Me.SaveControlsToSession_Ajax()

            ' Setup the pagination events.

              AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click

              ' Handlers are attached on every load because they are not kept between requests.
              ' Load runs before postback click events, so they are attached in time.
              AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click

              AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click

              AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click

              AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            Dim strPageName As String = ""
            strPageName = ""
        End Sub

#Region "Event Handlers"

    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try

          ' DataChanged makes PreRender reload the data with the new index.
          Me.PageIndex = 0

        Me.DataChanged = True
        ' Note: implicit ShowDataChanged = false is used when ResetData = true;

      Catch ex As Exception
        Me.Page.ErrorOnPage = True


        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try

          ' LoadData turns this flag into the index of the last page.
          Me.DisplayLastPage = True

        Me.DataChanged = True
        ' Note: implicit ShowDataChanged = false is used when ResetData = true;

      Catch ex As Exception
        Me.Page.ErrorOnPage = True


        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try

          ' There is no upper bound here. Running past the end is caught in LoadData.
          Me.PageIndex += 1

        Me.DataChanged = True
        ' Note: implicit ShowDataChanged = false is used when ResetData = true;

      Catch ex As Exception
        Me.Page.ErrorOnPage = True


        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As System.EventArgs)
      Try

          Me.DataChanged = True
          ' The page box is 1-based. Non-numeric text throws and is shown as an alert. A negative
          ' result is clamped to 0 in LoadData.
          Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

      Catch ex As Exception
        Me.Page.ErrorOnPage = True


        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub

    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Try

          If Me.PageIndex > 0 Then
            Me.PageIndex -= 1
            Me.DataChanged = True
            ' Note: implicit ShowDataChanged = false is used when ResetData = true;
          End If

      Catch ex As Exception
        Me.Page.ErrorOnPage = True


        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
      End Try
    End Sub


#End Region

#Region "Methods"

        Public Overridable Sub LoadData()
            ' This sub is called from the OnPreRender event. This is done because when a nested inner usercontrol
            ' deletes a row, the deletion should be reflected in the UI of this usercontrol.
            ' To ensure that this usercontrol sees the delete, the InnerUserControl.PreRender should fire before Me.PreRender
            ' This will happen automatically if the InnerUserControl is Me.Parent. Otherwise, the button click which cause the
            ' delete will first fire the OnPreRender event of the page before a cascade-firing (top-down) of OnPreRender starts.

            Try
                ' Read data from database. Returns an array of records that can be assigned
                ' to the DataSource table control property.

                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

                ' The WHERE clause will be empty when displaying all records in table.
                Dim wc As WhereClause = CreateWhereClause()
                ' The filter is cleared when no role is available. The list is then shown empty
                ' without querying the database.
                If wc IsNot Nothing AndAlso Not wc.RunQuery Then
                    ' Initialize an empty array of records
                    Dim alist As New ArrayList(0)
                    DataSource = DirectCast(alist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
                    AddNewRecords()
                    _TotalRecords = 0
                    _TotalPages = 0
                    Return
                End If

                ' Call OrderBy to determine the order that data should be returned
                Dim orderByClause As OrderBy = CreateOrderBy()

                ' Get the pagesize from the pagesize control.
                GetPageSize()

                ' Call to update the GUI based on the number of total pages.
                If Me.DisplayLastPage Then
                    ' The cached total is used when known, otherwise a fresh count. Example: 45
                    ' records at page size 20 gives Ceiling(2.25) = 3 pages, so PageIndex becomes
                    ' 2. With 0 records the index becomes -1, which the clamp below turns into 0,
                    ' so the clamp must stay after this step.
                    Dim iRecCount As Integer = If(Me._TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), Me._TotalRecords)
                    Dim iNumberOfPages As Integer = System.Math.Ceiling(iRecCount / Me.PageSize)
                    Me.PageIndex = iNumberOfPages - 1
                End If

                ' Set the PageIndex and PageSize to boundary values if necessary.
                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If

                ' The page size is kept at 1 or more for the paging query.
                If Me.PageSize < 1 Then
                    Me.PageSize = 1
                End If

            ' When blank rows are being added, the list is rebuilt from the rows already on screen
            ' rather than from the database, so unsaved edits survive. New rows are skipped here;
            ' AddNewRecords adds them again at the top.
            If Me.AddNewRecord > 0 Then
            Dim recList As System.Collections.ArrayList = New System.Collections.ArrayList()
            Dim rc As UserRoleTableControlRow
            For Each rc In Me.GetRecordControls()
                If Not rc.IsNewRecord Then
                    rc.DataSource = rc.GetRecord()
                    rc.GetUIData()
                    recList.Add(rc.DataSource)
                    Me.UIData.Add(rc.PreservedUIData())
                End If
            Next

            Me.DataSource = DirectCast(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            Else
                    ' Get the data
                    Me.DataSource = Me.GetRecords(joinFilter, wc, orderByClause, Me.PageIndex, Me.PageSize)
                    End If

                ' An empty page that was not already a last-page request is treated as running
                ' past the end, for example after Next on the final page or after deleting its
                ' last rows. The load is retried once with DisplayLastPage set. The retry cannot
                ' recurse again because the flag is then True, so a role with no users stops after
                ' the second pass.
                If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return
                End If

            ' Unsaved and blank rows are added after the records are loaded.
            AddNewRecords()

            Catch ex As Exception
                Dim Msg As String = ex.Message

                If Not ex.InnerException Is Nothing Then
                    Msg = Msg & " InnerException: " & ex.InnerException.Message

                End If
                ' The new exception carries the combined message, and its inner exception is
                ' ex.InnerException, not ex.
                Throw New Exception(Msg, ex.InnerException)
            End Try
        End Sub

        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause , ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) As UserRoleRecord()

            ' Set the column names to a local variable

          Dim SelectColumns As ColumnList = New ColumnList()

          If SelectColumns.Count = 0 Then
            ' Get the records from the database
            ' Return the records
            Return UserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)
          Else
            ' Get the records from the database
            Dim tmpTable As UserRoleTable = New UserRoleTable()
            tmpTable.SelectedColumns.Clear()
            tmpTable.SelectedColumns.AddRange(SelectColumns)

            ' This changes the OrderBy passed in, which from LoadData is CurrentSortOrder itself,
            ' so the setting stays on the control's sort order.
            orderBy.ExpandForeignKeyColums = False
            ' where must not be Nothing here, since GetFilter is called on it.
            Dim reclist As ArrayList = tmpTable.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

            ' Return the records
            Return DirectCast(reclist.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
          End If

        End Function


        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause ) As Integer

            ' Set the column names to a local variable

          Dim SelectColumns As ColumnList = New ColumnList()

          If SelectColumns.Count = 0 Then
            ' Get the count from the database
            ' Return the count
            Return UserRoleTable.GetRecordCount(join, where )
          Else
            ' Get the count from the database
            Dim tmpTable As UserRoleTable = New UserRoleTable()
            tmpTable.SelectedColumns.Clear()
            tmpTable.SelectedColumns.AddRange(SelectColumns)

            ' Return the count
            Return tmpTable.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing)
          End If
        End Function

        Public Overrides Sub DataBind()

            ' The DataBind method binds the user interface controls to the values from the record for each row in
            ' the table. The BaseUserRoleTableControlRow.DataBind method performs the actual binding for each row
            ' and is called later in this function.

            Call MyBase.DataBind()
            ' Sort, page and deletion values read from session in Init are removed once data is
            ' bound, so they apply to one request only.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without data nothing is bound, and the pagination controls are left as they
                ' were.
                Return
            End If

            ' Call PreFetchForeignKey() to create a cached copy of all LookupRecord referenced
            ' by the foreign key fields in all of the records that will be bound to this control.
            Me.PreFetchForeignKeyValues()

            ' Setup the pagination controls.
            BindPaginationControls()

            Dim index As Integer
            Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If rep Is Nothing Then
                Return
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            index = 0

            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim recCtl As UserRoleTableControlRow
            Dim repItem As RepeaterItem
            For Each repItem In rep.Items

                ' Loop through all records and bind each record to a row in the list table.


                recCtl = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)
                ' Rows are matched to records by position. This relies on the repeater items being
                ' in DataSource order.
                recCtl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recCtl.PreviousUIData = Me.UIData(index)
                End If
                recCtl.DataBind()
                ' Rows listed in DeletedRecordIds are bound but hidden, so a deferred delete stays
                ' hidden across reloads until SaveData runs.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                index = index + 1
            Next


            ' The following code sets the Formula control values when button controls are used for rows,
            ' and cause a post-back to update the client.
            Me.SetFormulaControls()

        End Sub

        Public Overridable Sub SetFormulaControls()
            ' This function is used to set the values of controls in the GUI that
            ' are based on the Formula property. Examples include static formulas, in
            ' which case they are set once and not again, or Dependant formulas, in which
            ' case they are reset after every postback. This function is called during
            '  Page_Load to cover the static formulas, but will not set the Dependant
            '  formulas.

        End Sub

        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' This loads the records referenced by UserId0 for every row in one step rather than
            ' once per row.
            Page.PregetDfkaRecords(UserRoleTable.UserId0, Me.DataSource)

        End Sub

        Public Overridable Sub RegisterPostback()
        End Sub

        Public Overridable Overloads Function EvaluateFormula( _
            ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean, _
            ByVal e As FormulaEvaluator _
        ) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If


            ' Variables are cleared first because a passed-in evaluator may still hold entries
            ' from an earlier call.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim iter As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While iter.MoveNext()
                    e.Variables.Add(iter.Current.Key, iter.Current.Value)
                End While
            End If

            'Set the FormulaEvaluator DataSource and callingControl to the current record being processed by this Formula.
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            Dim result As Object = e.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            ElseIf Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String, _
                ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String, _
                ByVal variables As IDictionary(Of String, Object), _
                ByVal includeDS As Boolean _
            ) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String, _
                ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String, _
                ByVal variables As IDictionary(Of String, Object) _
            ) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String, _
                ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String _
            ) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, true, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula( _
            ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseRecord, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal e As FormulaEvaluator _
        ) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String, _
                ByVal dataSourceForEvaluate As BaseRecord _
            ) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String, _
                ByVal includeDS As Boolean _
            ) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula _
            ( _
                ByVal formula As String _
            ) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub ResetControl()
            ' The sort order is rebuilt from session or the default, and paging returns to the
            ' first page.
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
        ' The displayed page number is 1-based. It shows 0 when the page holds no saved records.
        If DbUtils.GetCreatedRecords(DataSource).Length > 0 Then
            ' Setup the pagination controls.

            ' Bind the buttons for UserRoleTableControl pagination.

            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If

        If Me.PageIndex = 0 Then
            Me.Pagination.FirstPage.Enabled = false
        Else 
            Me.Pagination.FirstPage.Enabled = true
        End If

        ' A negative _TotalPages means the count was not taken. Last stays enabled rather than
        ' forcing a count query. The field is read directly for the same reason.
        If (Me._TotalPages < 0) Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf (Me._TotalPages = 0) Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' Example: 3 pages at index 2 disables Last. The TotalPages property is safe to read
            ' here because the value is already known.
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

    Public Overridable Sub SaveData()
            ' Save the data from the dataset by calling the UpdateRecord method of
            ' the contained UserRoleTableControlRow controls.
            ' Each row deletes record(if any) in DeletedRecordIds

            For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
                ' Rows marked for deferred deletion are deleted. Other rows are saved only if
                ' visible.
                If Me.InDeletedRecordIds(recCtl) Then
                    recCtl.Delete()
                Else
                    ' If this record's display property is False, then don't save the data.
                    If(recCtl.Visible) Then
                        recCtl.SaveData()
                    End If

                End If
            Next

            ' Set the both ResetData and DataChanged property to True.
            ' This will cause the page to reload the data from the database.
            Me.DataChanged = True
            ' ResetData makes AddNewRecords skip reading rows back, because the saved rows are no
            ' longer new.
            Me.ResetData = True

            For Each recCtl As UserRoleTableControlRow In Me.GetRecordControls()
              recCtl.IsNewRecord = False
            Next


     		' The list is cleared so saved deletions are not applied again on a later save.
     		Me.DeletedRecordIds = Nothing
        End Sub


        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter

            ' CreateCompoundJoinFilter creates a compound filter for all of the search and filter
            ' search criteria entered. It first determines which fields have search specified
            ' and if more than one type of search, it combines the searches using the AND operator.

            Dim filter As CompoundFilter = new CompoundFilter()

            return filter

        End Function

        Public Overridable Function CreateOrderBy() As OrderBy  

            ' Return any previously applied order
            Return Me.CurrentSortOrder


        End Function

        Public Overridable Function CreateWhereClause() As WhereClause

          ' InnerFilter lives on the shared table instance, so it is cleared before each filter is
          ' built.
          UserRoleTable.Instance.InnerFilter = Nothing

            ' CreateWhereClause creates a where clause for all of the search and filter
            ' search criteria entered. It first determines which fields have search specified
            ' and if more than one type of search, it combines the searches using the AND operator.
            Dim wc As WhereClause = new WhereClause()
            ' Get a reference to the RoleRecordControl on this page
            Dim recordCtrl As RoleRecordControl

            Dim filterFound As Boolean = False
            Dim whereFound As Boolean = False

            Dim urlKeyValues As KeyValue = New KeyValue()

            ' The role is taken from the RoleRecordControl found anywhere on the page.
            recordCtrl = CType(MiscUtils.FindControlRecursively(Me.Page, "RoleRecordControl"), RoleRecordControl)
            If Not IsNothing(recordCtrl) AndAlso Not IsNothing(recordCtrl.GetRecord()) _
                AndAlso recordCtrl.GetRecord().IsCreated  _
                AndAlso Not IsNothing(recordCtrl.GetRecord().RoleID) Then

                wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, recordCtrl.GetRecord().RoleID.ToString)
                urlKeyValues.AddElement(UserRoleTable.RoleID.InternalName, recordCtrl.GetRecord().RoleID.ToString)

            Else
                ' With no saved role record on the page, RunQuery False makes LoadData show an
                ' empty list with zero totals and run no query.
                wc.RunQuery = False
                Return wc
            End If

            ' The role key is kept in session for the type-ahead overload, which builds its filter
            ' without the page's controls. The key is written only when a role was found, so
            ' otherwise any earlier value stays in session.
            System.Web.HttpContext.Current.Session("UserRoleTableControlWhereClause") = urlKeyValues.ToXmlString

            Return wc

        End Function



        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

          UserRoleTable.Instance.InnerFilter = Nothing

            ' CreateWhereClause creates a where clause for getting the suggestions based on the input prefix. 
            Dim wc As WhereClause = new WhereClause()

            Dim filterFound As Boolean = False
            Dim whereFound As Boolean = False

            ' Make a copy of the AppRelativeVirtualPath variable needed to avoid accessing non-threadsafe HttpContext.Current.Session object in methods
            Dim tableName As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' If the session has no key, or the value is not a key in XML form, the suggestion
            ' filter has no role condition.
            Dim keys As String = DirectCast(System.Web.HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)
            If Not keys Is Nothing AndAlso BaseClasses.Data.KeyValue.IsXmlKey(keys) Then
                Dim kv As KeyValue = KeyValue.XmlToKey(keys)

                If Not IsNothing(kv) AndAlso kv.ContainsColumn(UserRoleTable.RoleID) Then
                    wc.iAND(UserRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValue(UserRoleTable.RoleID).ToString)
                End If
            End If
            Return wc

        End Function

        Public Overridable Overloads Function FormatSuggestions( _
                ByVal prefixText As String, _
                ByVal resultItem As String, _
                ByVal columnLength As Integer, _
                ByVal AutoTypeAheadDisplayFoundText As String, _
                ByVal autoTypeAheadSearch As String, _
            ByVal AutoTypeAheadWordSeparators As String, _
                ByVal resultList As ArrayList _
         ) As Boolean
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, AutoTypeAheadSearch , AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Overloads Function FormatSuggestions( _
         ByVal prefixText As String, _
         ByVal resultItem As String, _
         ByVal columnLength As Integer, _
         ByVal AutoTypeAheadDisplayFoundText As String, _
         ByVal autoTypeAheadSearch As String, _
     ByVal AutoTypeAheadWordSeparators As String, _
         ByVal resultList As ArrayList, _
           ByVal stripHTML As Boolean _
   ) As Boolean

            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' We want to match entities with words that begin with the search string first.
            Dim searchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

            Dim formattedResultItem As String = String.Empty
            Dim wordsstartwithsearchstringFound As Boolean = false
            Dim anywhereinstringFound As Boolean = false
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchIndex <> 0 Then
                ' AutoTypeAheadWordSeparators is read here as regex syntax, while prefixText is
                ' matched as literal text.
                Dim regWordsStartingWithPrefix As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                If (regWordsStartingWithPrefix.IsMatch(resultItem)) Then
                    searchIndex = regWordsStartingWithPrefix.Match(resultItem).Index
                    wordsstartwithsearchstringFound = True
                End If

                ' To handle the " #GE#12" case, if index is pointing to an empty space then search for "#GE#"
                If (searchIndex >= 0 AndAlso resultItem(searchIndex).ToString() <> " ") Then
                    Dim regWordsStartingWithPrefixAfterHash As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (regWordsStartingWithPrefixAfterHash.IsMatch(resultItem)) Then
                        searchIndex = regWordsStartingWithPrefixAfterHash.Match(resultItem).Index
                        wordsstartwithsearchstringFound = True
                    End If
                End If
            End If

            ' searchIndex=0 indicates prefix match
            If (searchIndex = 0 Or wordsstartwithsearchstringFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

                ' The string can be split on word boundaries, so we need a little bit of math to get the string.
                ' Define the start and end of the resultItem based on the searchIndex and the end of the result based on columnLength.

                ' If the found text should be at the beginning of the matched string simply view to the end of the string.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' Handle the scenario where the search string is not at the beginning of a word.

                    Dim regprefixatwordstart As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regprefixatwordstart.IsMatch(resultItem)) Then
                        searchIndex = regprefixatwordstart.Match(resultItem).Index
                        wordsstartwithsearchstringFound = True
                    End If
                    ' Example: text of length 30 with the match at 5 and columnLength 40 leaves 25
                    ' characters, which fit, so the text from index 5 is shown whole.
                    If (Len(resultItem) - searchIndex <= columnLength) Then
                        If searchIndex = 0 Then
                            formattedResultItem = resultItem
                        Else
                            formattedResultItem = resultItem.Substring(searchIndex)
                        End If
                    Else
                        formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, searchIndex, searchIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' This is half the column length, rounded half to even. Example: 20 gives 10,
                    ' 15 gives 8, 5 gives 2.
                    Dim preLength As Integer = System.Math.Round(columnLength/2)
                    If Len(resultItem) <= columnLength Then
                        formattedResultItem = resultItem
                    ElseIf (searchIndex + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - searchIndex < preLength) Then
                            formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        ElseIf (searchIndex <= preLength) Then
                            formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, searchIndex - preLength, searchIndex - preLength + columnLength, StringUtils.Direction.Both)
                        End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' We want the found text to be at the end of the matched string. So get the substring that starts prior to the found string and matches the column length.

                    Dim regwhitespace As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' searchIndex moves to the first whitespace after the matched word, or to the
                    ' end of the text, so the shown window ends on that word.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchIndex + 1) Else endOfMatch = searchIndex + 1
                    If (regwhitespace.IsMatch(resultItem, endOfMatch)) Then
                        searchIndex = regwhitespace.Match(resultItem, endOfMatch).Index
                    Else
                        searchIndex = resultItem.Length
                    End If

                    If searchIndex > Len(resultItem) Then
                        searchIndex = Len(resultItem)
                    End If
                    ' Example: the word ends at 12 and columnLength is 20, so the first 12
                    ' characters are shown. If it ended at 50, a window of about 20 characters
                    ' ending at 50 would be cut on whole words.
                    If searchIndex <= columnLength Then
                        formattedResultItem = resultItem.Substring(0, searchIndex)
                    Else
                        formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, searchIndex - columnLength, searchIndex, StringUtils.Direction.Backward)
                    End If
                End If

                ' The window may have cut the prefix off. In that case nothing is added and False
                ' is returned.
                Dim index As Integer = formattedResultItem.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                If index < 0 Then
                    Return False
                End If

                ' Make sure that the formattedResultItem doesn't contain carriage returns
                ' Grab the text between the beginning of the field's text and the first carriage return that occurs 
                ' after the beginning of the found search text.
                Dim regexObj As Regex = New Regex("(" & ChrW(13) + ChrW(10) & "|" & ChrW(10) & ")", RegexOptions.IgnoreCase)
                Dim tempIndex As Integer = -1
                If (regexObj.IsMatch(formattedResultItem, index)) Then
                    tempIndex = regexObj.Match(formattedResultItem, index).Index
                End If

                If tempIndex > -1 Then
                    formattedResultItem = formattedResultItem.Substring(0, tempIndex)
                End If

                ' Make sure that the formattedResultItem doesn't contain carriage returns
                ' Grab the text between the beginning of the field's text and the last carriage return that occurs 
                ' "Before" the beginning of the found search text.

                Dim regexObjBefore As Regex = New Regex("(" & ChrW(13) + ChrW(10) & "|" & ChrW(10) & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                tempIndex = -1
                ' The text after the first line break past the match was cut first. That cut
                ' removed only characters after index, so index still points at the match for this
                ' backward search. Trimming the head first would shift it.
                If (regexObjBefore.IsMatch(formattedResultItem, index)) Then
                    tempIndex = regexObjBefore.Match(formattedResultItem, index).Index
                End If

                If tempIndex > -1 Then
                    formattedResultItem = formattedResultItem.Substring(tempIndex +  regexObjBefore.Match(formattedResultItem, index).Length)
                End If

                ' Empty and duplicate suggestions are not added. True is returned only when this
                ' call added one.
                If Not String.IsNullOrEmpty(formattedResultItem) AndAlso Not resultList.Contains(formattedResultItem) Then
                    resultList.Add(formattedResultItem)
                    anywhereinstringFound = True
                End If
            End If
            Return anywhereinstringFound


        End Function

        Protected Overridable Sub GetPageSize()

        End Sub

        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()

            Dim newUIDataList As System.Collections.Generic.List(Of Hashtable) = New System.Collections.Generic.List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not Me.ResetData Then
                Dim rep As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), System.Web.UI.WebControls.Repeater)
                If rep Is Nothing Then
                    Return
                End If

                Dim repItem As RepeaterItem

                Dim recControl As UserRoleTableControlRow
                For Each repItem In rep.Items

                    ' Loop through all rows in the table and pick up the new rows.
                    recControl = DirectCast(repItem.FindControl("UserRoleTableControlRow"), UserRoleTableControlRow)

                    ' Rows hidden by a deferred delete are skipped, so they are not carried
                    ' forward as new records.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As UserRoleRecord = New UserRoleRecord()

                        If recControl.UserId0.Text <> "" Then
                            rec.Parse(recControl.UserId0.Text, UserRoleTable.UserId0)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each blank record is inserted at position 0, so new rows appear at the top of the
            ' list.
            For index = 1 To Me.AddNewRecord
                newRecordList.Insert(0, New UserRoleRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' The counter is reset so that a second LoadData in the same request, such as the
            ' empty-page retry, adds no more blank rows.
            Me.AddNewRecord = 0

            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = new ArrayList(Me.DataSource)
                ' Blank rows from AddNewRecord end up first, followed by the unsaved rows read
                ' from the screen, then the loaded records.
                finalList.InsertRange(0, newRecordList)

                Me.DataSource = DirectCast(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            End If

            ' Add any new record to the list.
            If newUIDataList.Count > 0 Then
                ' UIData gets the same front inserts as DataSource, so entry i still belongs to
                ' record i when DataBind pairs them by index.
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        Public Sub AddToDeletedRecordIds(ByVal rec As UserRoleTableControlRow)
            ' New rows have no stored id and are simply hidden by the caller.
            If (rec.IsNewRecord()) Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As UserRoleTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                    Return False
                End If

                ' Ids are wrapped in brackets so that id 1 does not match inside [12]. The stored
                ' form is "[a],[b]", built by AddToDeletedRecordIds.
                Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

    Private _DeletedRecordIds As String
    Public Property DeletedRecordIds() As String
      Get
        Return _DeletedRecordIds
      End Get
      Set(ByVal value As String)
        _DeletedRecordIds = value
      End Set
    End Property


        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' Loading runs inside a transaction. EndTransaction in Finally always runs, even
                ' when loading fails.
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' Data is reloaded only when there is no error and the page was refreshed or the
                ' data changed. Otherwise rows are rebuilt from view state.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the web page if needed.
                    ' This is typically done during a postback (filter, search button, sort, pagination button).

                    ' Update the web page with the loaded data.
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save sort order and pagination values to session.

            If Not Me.CurrentSortOrder Is Nothing AndAlso TypeOf Me.CurrentSortOrder Is GeoOrderBy Then 
                ' The sort order is written only when it is a GeoOrderBy. Otherwise Init falls
                ' back to the default order.
                Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())

            End If
            Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
            Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())

            Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)

        End Sub

        Protected Sub SaveControlsToSession_Ajax()
           ' Save the page path to session.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Page.AppRelativeVirtualPath
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear sort order and pagination values from the session.

            RemoveFromSession(Me, "Order_By")
            RemoveFromSession(Me, "Page_Index")
            RemoveFromSession(Me, "Page_Size")

            RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                CurrentSortOrder = New BaseClasses.Data.OrderBy(true, false)
            End If

            ' Load ViewState for pagination properties. Get the pagination type first.
            Dim ctrl As Control = FindControl("Pagination")
            Dim paginationType As String = ""
            If Not ctrl Is Nothing Then
                Dim lblPaginationType As Control = ctrl.FindControl("_Summary")
                If Not lblPaginationType Is Nothing Then
                    If CType(lblPaginationType, TextBox).Text.Equals("Infinite Pagination") Then
                        paginationType = "Infinite Pagination"
                    End If

                    If CType(lblPaginationType, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        paginationType = "Infinite Pagination Mobile"
                    End If

                End If
            End If

            ' In (Infinite Pagination) or mobile pagination the Page Index property is calculated dynamically based on the number of rows displayed.
            If Not paginationType.Equals("Infinite Pagination") Then
                ' In the case of AjaxTabbed mode, the ViewState is only intact until the tab is open, but the child (Infinite Pagination) within the tab is not 'viewstate intact' as it is enclosed within inside panel. Hence as a work around
                ' we allow the Page_Index session value to be retained when the page is accessed for the first time. When the page is accessed on its own (normal mode) or the tab holding (Infinite Pagination) is active, the Page_Index viewstate is retrieved and set.
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso paginationType.Equals("Infinite Pagination Mobile") Then
                    ' In mobile infinite pagination outside the InfiIframe request, the page index
                    ' restarts at 0.
                    ViewState("Page_Index") = 0
                End If

                Dim pageIndexValue As String = CType(ViewState("Page_Index"), String)

                If pageIndexValue IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndexValue)
                End If

            End If

            Dim pageSizeValue As String = CType(ViewState("Page_Size"), String)

            If pageSizeValue IsNot Nothing Then
                Me.PageSize = CInt(pageSizeValue)
            End If


            ' Deferred deletions survive postbacks through view state until SaveData clears them.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)

        End Sub

        Protected Overrides Function SaveViewState() As Object
            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If



            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            ViewState("DeletedRecordIds") = Me.DeletedRecordIds

            Return MyBase.SaveViewState()
        End Function

        ' Properties
        Protected _TotalRecords As Integer = -1
        Public Property TotalRecords() As Integer
            Get
                ' The count is taken lazily on first read and then cached in _TotalRecords.
                If _TotalRecords < 0 Then
                    _TotalRecords = UserRoleTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
                End If
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    ' Example: setting 45 records at page size 20 sets TotalPages to 3. Pages are
                    ' not updated while PageSize is 0.
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property

        Protected _TotalPages As Integer = -1
        Public Property TotalPages() As Integer
            Get
                If _TotalPages < 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
                End If
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property

        Protected _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

        Private _CurrentSortOrder As OrderBy = Nothing
        Public Property CurrentSortOrder() As OrderBy
            Get
                Return _CurrentSortOrder
          End Get
            Set(ByVal value As OrderBy)
                _CurrentSortOrder = value
            End Set
        End Property

        ''' <summary>
        ''' This data source contains the list of records that are used 
    ''' when databinding this control to its data. 
    ''' </summary>
        ''' <value>The list of records returned by the Get method of the UserRoleTable table class.</value>
        Public Shadows Property DataSource() As UserRoleRecord()
          Get
            Return MyBase._DataSource
          End Get
          Set
            MyBase._DataSource = value
          End Set
        End Property


    ' The pagination control of this table.
    Public ReadOnly Property Pagination() As IPaginationMobile
        Get
            ' The pager is looked up by id on every access.
            Return MiscUtils.FindControlRecursively(Me, "Pagination")
        End Get
    End Property



' The following code is used to expand className (e.g. ~/MyPath/MyPage.aspx) and Singleton
' (e.g. {UserTable.Instance.TableName} tags in the URLs entered in the Properties tab.
Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    ' get a reference to the current Page and pass that to EvaluateExpressions
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
End Function

Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean ) As String
    ' get a reference to the current Page and pass that to EvaluateExpressions
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
End Function

Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
    If (needToProcess) Then
        Dim recCtl As UserRoleTableControlRow = Me.GetSelectedRecordControl()

        ' A URL with { placeholders needs a selected row. One without placeholders is evaluated
        ' with no record.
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

Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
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
        ' Only a False includeSession is passed on. True uses the overload without that argument.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
               Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End If
    Return url
End Function


        ''' <summary>
        ''' Get the index of the first row that contains a selected record.
        ''' </summary>
        ''' <returns>
        ''' The index of the first row that contains a selected record.  If no records
        ''' are selected, the return value will be -1.
        ''' </returns>
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim counter As Integer
            counter = 0
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    return counter
                End If
              counter += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns the first record control that has been selected in this table.
        ''' </summary>
        ''' <remarks>
        ''' This only returns the first selected record control. If no row is selected it will 
        ''' return nothing.
        ''' </remarks>
        ''' <returns>
        ''' The first selected record control or Nothing if no record control is selected.
        ''' </returns>
        ''' <seealso cref="UserRoleTableControlRow"></seealso>
        ''' <seealso cref="GetSelectedRecordControls"></seealso>
        Public Overridable Function GetSelectedRecordControl() As UserRoleTableControlRow
            Dim selectedList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
            If selectedList.Length = 0 Then
                Return Nothing
            End If
            Return selectedList(0)

        End Function

        ''' <summary>
        ''' Returns an array of all the record controls that have been selected i.e. whose corresponding
        ''' checkbox has been checked in this table.
        ''' </summary>
        ''' <remarks>
        ''' If no record is selected (i.e. the user has not selected any of the checkboxes on the records in the list) 
        ''' then this method will return an empty array. 
        ''' </remarks>
        ''' <example>
        ''' Here is an example of how you could use this method in the event handler of an event (e.g. button click)
        ''' to get the list of selected records:
        '''	<code>
        ''' 	Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
        '''		If recList.Length = 0 Then
        '''			Throw New Exception("Please select records to delete.")
        '''		End If
        ''' </code>
        ''' </example>
        ''' <returns>
        ''' An array of record controls which correspond to the selected records in the table.
        ''' </returns>
        ''' <seealso cref="UserRoleTableControlRow"></seealso>
        ''' <seealso cref="GetSelectedRecordControl"></seealso>
        Public Overridable Function GetSelectedRecordControls() As UserRoleTableControlRow()

            ' 25 is only the starting capacity. The list grows as needed.
            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                If recControl.SelectRow1 IsNot Nothing AndAlso recControl.SelectRow1.Checked Then

                    selectedList.Add(recControl)
                End If
            Next
            Return DirectCast(selectedList.ToArray(GetType(UserRoleTableControlRow)), UserRoleTableControlRow())

        End Function

    ''' <summary>
    ''' Deletes the selected records from this table.
    ''' </summary>
    ''' <remarks>
    ''' When deferDeletion is True the selected rows are hidden and deleted when the data is saved;
    ''' otherwise they are deleted at once.
    ''' </remarks>
    ''' <example>
    '''	<code>
    ''' 	UserRoleTableControl.DeleteSelectedRecords(True)
    ''' </code>
    ''' </example>
    ''' <exception cref="Exception">Thrown when no record is selected.</exception>
    Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

        Dim recList() As UserRoleTableControlRow = Me.GetSelectedRecordControls()
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If


        Dim recCtl As UserRoleTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
              ' New rows have no stored record, so they are only hidden. Hidden rows are skipped
              ' by SaveData and AddNewRecords.
              If Not recCtl.IsNewRecord Then

                    Me.AddToDeletedRecordIds(recCtl)

              End If
              recCtl.Visible = False

                ' The row is unchecked so that later selection lookups do not return it.
                recCtl.SelectRow1.Checked = False

            Else

                ' Immediate deletion goes to the database now. The flags below make PreRender
                ' reload the current page.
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
        ''' Returns an array of all the UserRoleTableControlRows included in this table.
        ''' </summary>
        ''' <remarks>
        ''' The order of the rows in the array is the order in which they are rendered in the browser.
        ''' </remarks>
        ''' <example>
        ''' Here is an example of how you can use this method to change the state of the text box for all rows in 
        ''' this table.
        '''	<code>
        ''' 	Dim rowList() As UserRoleTableControlRow = Me.GetRecordControls()
        '''		For Each rowCtl As UserRoleTableControlRow In rowList
        '''			rowCtl.MyTextBox.Enabled = False
        ''' 	Next
        ''' </code>
        ''' </example>
        ''' <returns>An array of UserRoleTableControlRow objects.</returns>
        Public Overridable Function GetRecordControls() As UserRoleTableControlRow()
            Dim recList() As Control = MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")
            Dim recCtlList As System.Collections.Generic.List(Of UserRoleTableControlRow) = New System.Collections.Generic.List(Of UserRoleTableControlRow)()
            Dim rec As UserRoleTableControlRow


            For Each rec In recList

                recCtlList.Add(rec)

            Next
            Return recCtlList.ToArray()
        End Function


    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

    End Class


End Namespace
