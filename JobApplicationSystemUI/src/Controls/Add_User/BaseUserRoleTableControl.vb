#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Namespace Controls.Add_User
#End Region

#Region "Section 1: Do not modify this section."

''' <summary>
''' The BaseUserRoleTableControl implements the user interface logic for the
''' UserRoleTable table.
''' </summary>
Public Class BaseUserRoleTableControl
        Inherits JobApplicationSystem.UI.BaseApplicationTableControl

        ''' <summary>
        ''' This delegate is bound to the EvaluateFormula overload whose signature matches
        ''' DataSource.EvaluateFormulaDelegate.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' Setup the filter and search events.
            If (Not Me.Page.IsPostBack) Then

                Dim userFilterToRemove As String = ""
                If (Me.InSession(Me.OrderSort1)) Then
                    userFilterToRemove = Me.GetFromSession(Me.OrderSort1)
                End If
                ' Text equal to the search prompt counts as no stored value, so the prompt is
                ' never restored as a selection.
                If (BaseClasses.Utils.StringUtils.InvariantEquals(userFilterToRemove, "Search for", True) Or BaseClasses.Utils.StringUtils.InvariantEquals(userFilterToRemove, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                    userFilterToRemove = ""
                End If
                If (userFilterToRemove <> "") Then
                    ' The value is added as an item first, because setting SelectedValue to a
                    ' value not in Items throws in ASP.NET.
                    Me.OrderSort1.Items.Add(New ListItem(userFilterToRemove, userFilterToRemove))
                    Me.OrderSort1.SelectedValue = userFilterToRemove
                End If
            End If


            ' Control Initializations.
            ' Initialize the table's current sort order.
            If Me.InSession(Me, "Order_By") Then
                ' The sort chosen earlier is restored from its XML form in the session.
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)


            End If

            ' Setup default pagination settings.

            Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
            ' Defaults are page size 10 and page 0. CInt throws if the stored session text is not
            ' numeric.
            Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

        End Sub

#Region "Event Handler"

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Runs on every load, including AJAX postbacks.
            SaveControlsToSession_Ajax()
            ' Show confirmation message on Click
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" + CType(Me.Page, BaseApplicationPage).GetResourceValue("DeleteConfirm", "JobApplicationSystem") + """));")
            ' Setup the pagination events.
            AddHandler Me.Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
            AddHandler Me.Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
            AddHandler Me.Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
            AddHandler Me.Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
            AddHandler Me.Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click

            Dim userFilters As String = ""

            userFilters = ""

            ' Setup the button events.
            AddHandler Me.AddButton.Click, AddressOf AddButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.Actions1Button.Button.Click, AddressOf Actions1Button_Click
            AddHandler Me.Filters1Button.Button.Click, AddressOf Filters1Button_Click
            AddHandler Me.OrderSort1.SelectedIndexChanged, AddressOf OrderSort1_SelectedIndexChanged

        End Sub

#End Region

#Region "DataLoad Methods"

        ''' <summary>
        ''' Loads the datasource for the control by getting the data from the database.
        ''' </summary>
        Public Overridable Sub LoadData()

            Try

                ' Read data from database. Returns an array of records that can be assigned
                ' to the DataSource table control property.
                Dim join As CompoundFilter = CreateCompoundJoinFilter()

                ' Check to see if the table control needs to create a master where clause
                Dim where As WhereClause = CreateWhereClause()

                If (where IsNot Nothing) Then

                    ' RunQuery False means there is no parent user to filter by. The list is left
                    ' empty, but rows added with Add are still shown, and both totals are set to
                    ' 0.
                    If (where.RunQuery = False) Then

                        Me.DataSource = New UserRoleRecord(-1) {}
                        Me.AddNewRecords()

                        ' Set total records to 0
                        _TotalRecords = 0
                        _TotalPages = 0
                        Return
                    End If

                End If

                Dim sortOrder As OrderBy = CreateOrderBy()

                ' Get page size and check for "last page" flag
                GetPageSize()

                If (DisplayLastPage) Then
                    ' The page index is derived from the record count. For example, 23 records
                    ' with a page size of 10 gives Ceiling(2.3) = 3 pages, so index 2. With 0
                    ' records the index becomes -1, which the clamp below turns into 0.
                    Dim recCount As Integer = If(_TotalRecords < 0, GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)

                    Dim totalPages As Integer = CInt((Math.Ceiling(CDbl(recCount) / PageSize)))
                    ' The page index is 0-based, so the last of n pages is n - 1.
                    Me.PageIndex = totalPages - 1
                End If

                If Me.PageIndex < 0 Then
                    Me.PageIndex = 0
                End If

                ' A page size below 1 is raised to 1 before the records are fetched.
                If (Me.PageSize < 1) Then
                    Me.PageSize = 1
                End If

                ' Check to see if the user has clicked 'Add' but has not saved and navigated away and returned
                If (Me.AddNewRecord > 0) Then
                    Dim recList As New ArrayList

                    ' Get the controls states within the repeater...
                    Dim rc() As Add_User.UserRoleTableControlRow = Me.GetRecordControls()

                    For Each repItem As Add_User.UserRoleTableControlRow In rc

                        ' New rows are skipped here; AddNewRecords adds them back at the top of
                        ' the list.
                        If Not repItem.IsNewRecord Then
                            repItem.DataSource = repItem.GetRecord()

                            repItem.GetUIData()
                            recList.Add(repItem.DataSource)
                            Me.UIData.Add(repItem.PreservedUIData())
                        End If
                    Next
                    Me.DataSource = CType(recList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())

                Else
                    Me.DataSource = Me.GetRecords(join, where, sortOrder, Me.PageIndex, Me.PageSize)
                End If

                ' With no created records and not yet on the last page, this switches to the last
                ' page and reloads once. The second call sees DisplayLastPage as True and does not
                ' re-enter this branch.
                If (DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage()) Then
                    'special case when we've added a new record but we actually want to stay on the same page (and our new record won't be saved anyway)
                    Me.DisplayLastPage = True
                    Me.LoadData()
                    Return

                End If

                ' New or unsaved rows are put ahead of the rows from the query.
                Me.AddNewRecords()

            Catch ex As Exception
                ' Report the error message to the end user
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg = msg & " InnerException: " & ex.InnerException.Message
                End If

                ' The rethrown exception joins both messages but carries only the original inner
                ' exception, not the original exception itself.
                Throw New System.Exception(msg, ex.InnerException)
            End Try
        End Sub

        ''' <summary>
        ''' Based on the filter, search and sort criteria provided, this method queries the database 
        ''' and returns an array of records to the DataSource table control property.
        ''' </summary>
        ''' <param name="join">The filter, search and internal join data shaping criteria.</param>
        ''' <remarks>This method should be modified carefully. It is called by LoadData() and the settings do not flow through to other methods.</remarks>
        ''' <returns>An array of records that can be assigned to the DataSource table control property.</returns>
        Public Overridable Function GetRecords(ByVal join As BaseFilter, ByVal where As WhereClause, ByVal orderBy As OrderBy, ByVal pageIndex As Integer, ByVal pageSize As Integer) _
                         As UserRoleRecord()

            ' Get the columns selected for this table control.
            Dim selectedColumns As New ColumnList()

            ' Check that there are columns in the ColumnList.
            If selectedColumns.Count = 0 Then

                ' No columns selected. Returning all columns.
                Return UserRoleTable.GetRecords(join, where, orderBy, Me.PageIndex, Me.PageSize)

            End If

            ' Return the rows with the specified columns
            Dim t As New UserRoleTable()

            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(selectedColumns)
            orderBy.ExpandForeignKeyColums = False

            Dim recordList As ArrayList = t.GetRecordList(join, where.GetFilter(), Nothing, orderBy, pageIndex, pageSize)

            Return CType(recordList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
        End Function

        ''' <summary>
        ''' Based on the filter, search and sort criteria provided, this method queries the database 
        ''' and returns the total number of records available to the DataSource table control property.
        ''' </summary>
        ''' <param name="join">The filter, search and internal join data shaping criteria.</param>
        ''' <remarks>This method is called by LoadData()</remarks>
        ''' <returns>The total number of records available to the DataSource table control property.</returns>
        Public Overridable Function GetRecordCount(ByVal join As BaseFilter, ByVal where As WhereClause) As Integer

            ' Get the columns selected for this table control.
            Dim selectedColumns As New ColumnList()

            ' Check that there are columns in the ColumnList.
            If (selectedColumns.Count = 0) Then

                ' No columns selected. Counting all records.
                Return BaseUserRoleTable.GetRecordCount(join, where)

            End If

            ' Return the rows with the specified columns
            Dim t As New UserRoleTable

            t.SelectedColumns.Clear()
            t.SelectedColumns.AddRange(selectedColumns)

            ' The count takes no sort order, since ordering does not change the number of rows.
            Return CInt(t.GetRecordListCount(join, where.GetFilter(), Nothing, Nothing))
        End Function

#End Region

#Region "Displaying Data Methods"

        ''' <summary>
        ''' Binds the current data to the controls.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Session copies of the table state only have to last until the next bind, so they are
            ' cleared here on every DataBind.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no data source, pagination, sort and button setup are all skipped for this
                ' bind.
                Exit Sub
            End If
            ' This prefetches the display values for the foreign keys in the records.
            Me.PreFetchForeignKeyValues()

            ' Setup the pagination controls.
            BindPaginationControls()

            ' Bind the repeater to the records.
            Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
            If rep Is Nothing Then
                Exit Sub
            End If
            rep.DataSource = Me.DataSource
            rep.DataBind()

            ' Loop through all rows in the table, set its DataSource and call DataBind().
            Dim index As Integer = 0

            For Each repItem As RepeaterItem In rep.Items

                Dim recCtl As Add_User.UserRoleTableControlRow = CType(repItem.FindControl("UserRoleTableControlRow"), Add_User.UserRoleTableControlRow)
                ' This relies on the repeater items being in the same order as DataSource, and on
                ' UIData sharing that index when it has an entry.
                recCtl.DataSource = Me.DataSource(index)
                If Me.UIData.Count > index Then
                    recCtl.PreviousUIData = Me.UIData(index)
                End If
                recCtl.DataBind()
                ' Rows marked for deletion are still bound but hidden, so SaveData can find them
                ' and delete them when the user saves.
                recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
                index += 1
            Next

            ' Set Order By and Sort controls    
            Me.SetOrderSort1()
            Me.SetSortByLabel1()

            ' Set Enabled and Visibility properties for the controls.

            Me.SetAddButton()
            Me.SetDeleteButton()
            Me.SetActions1Button()
            Me.SetFilters1Button()
            Me.SetFormulaControls()
            Me.SetFilters1Button()

        End Sub

        ''' <summary>
        ''' This binds all of the Formula controls that are children of this control.  
        ''' </summary>
        Public Overridable Sub SetFormulaControls()

        End Sub



        Public Sub PreFetchForeignKeyValues()
            If IsNothing(Me.DataSource) Then
                Exit Sub
            End If

            ' Display values for RoleID are fetched for all rows in one pass before the rows are
            ' bound.
            Me.Page.PregetDfkaRecords(UserRoleTable.RoleID, Me.DataSource)
        End Sub


#End Region

#Region "Postback Data Handling"

        ''' <summary>
        ''' The LoadData method is called before this method so the current data can be found in the 
        ''' DataSource property.  
        ''' The purpose of this method is to retrieve the new data values (from postback data) and update the the DataSource with these values.
        ''' This method can also be used to handle Raised Events, Validations, etc.
        ''' </summary>
        ''' <remarks>Postback data handling, raising events and validations all happen after the Init event and before the PreRender event</remarks>
        Public Overridable Sub RegisterPostback()
        End Sub

#End Region


#Region "Methods"

#Region "EvaluateFormula"
        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <param name="dataSourceForEvaluate">This data record is bound to the formula in order to return data values.</param>
        ''' <param name="format">A .NET format string that can be passed in to format the result.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        ''' <remarks>There is another overload of this function that accepts a FormulaEvaluator object for
        ''' when this function is called repetitively.</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            ' Variables are cleared on every call, so an evaluator passed in for reuse keeps none
            ' of the variables from the previous call.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each variable As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(variable.Key, variable.Value)
                Next
            End If

            ' The record is bound to the evaluator, so formula values are read from it.
            e.DataSource = dataSourceForEvaluate
            e.CallingControl = Me

            Dim objVal As Object = e.Evaluate(formula)

            ' A formula that evaluates to Nothing yields "", never Nothing.
            If objVal Is Nothing Then
                Return ""
            Else
                If Not String.IsNullOrEmpty(format) Then
                    ' A format is applied only when the formula has no "Format(" call of its own,
                    ' so formatting inside the formula takes precedence.
                    If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(objVal, format)

                    End If
                End If
                Return objVal.ToString()
            End If
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' This function exepects a string format and will format the result accordingly.
        ''' For example, EvaluateFormula("Today is: $Today", "MMM d, yyyy"), would return "Today is Nov 11, 2006".
        ''' Another example, EvaluateFormula("Your cost is: $UnitCost, "c") would return "Your cost is $500.00".
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <param name="dataSourceForEvaluate">This data record is bound to the formula in order to return data values.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <param name="formula">A string containing the formula to be evaluated.</param>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This evaluates a string containing Velocity syntax and returns a string with the evaluate values plugged in.
        ''' For example, EvaluateFormula("Today is: $Now"), would return "Today is 11/11/2006".  
        ''' </summary>
        ''' <returns>A formatted string with the formula values plugged in.</returns>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String

            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

#End Region

#Region "Reset"

        Public Overridable Sub ResetControl()
            Me.OrderSort1.ClearSelection()
            ' The sort is cleared and then replaced by the session copy if one exists, so a reset
            ' can bring back a stored sort rather than the default.
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(Me.GetFromSession(Me, "Order_By", Nothing))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)


            End If
            ' A reset always returns to the first page.
            Me.PageIndex = 0

        End Sub

        Public Overridable Sub ResetPageControl()
            Me.PageIndex = 0
        End Sub

#End Region

#Region "Pagination"

        ''' <summary>
        ''' Binds the Pagination controls to the current data.
        ''' </summary>
        Protected Overridable Sub BindPaginationControls()

            ' Setup the pagination controls.

            ' Bind the buttons for UserRoleTableControlRepeater pagination.

            If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then

                ' The shown page number is 1-based; "0" is shown when the data source holds no
                ' created records.
                Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()


            Else

                Me.Pagination.CurrentPage.Text = "0"


            End If
            Me.Pagination.PageSize.Text = Me.PageSize.ToString()

            ' Set the enabled property of the first page button.

            Me.Pagination.FirstPage.Enabled = If(Me.PageIndex = 0, False, True)


            ' Set the enabled property of lastpage buttons.
            'Note: If _TotalPages is -1 then enable the last page button
            'otherwise check if PageIndex is the last page
            If _TotalPages < 0 Then
                Me.Pagination.LastPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.LastPage.Enabled = False
            Else
                Me.Pagination.LastPage.Enabled = If(Me.PageIndex = TotalPages - 1, False, True)
            End If

            ' Set the enabled property of next page buttons.
            'Note: If _TotalPages is -1 then enable the next page button
            'otherwise check if PageIndex is the last page
            If _TotalPages < 0 Then
                Me.Pagination.NextPage.Enabled = True
            ElseIf _TotalPages = 0 Then
                Me.Pagination.NextPage.Enabled = False
            Else
                Me.Pagination.NextPage.Enabled = If(Me.PageIndex = TotalPages - 1, False, True)
            End If
            Me.Pagination.PreviousPage.Enabled = If(Me.PageIndex = 0, False, True)
        End Sub

#End Region

#Region "Save Data"

        ''' <summary>
        ''' This function is used for updating the data source with the changes
        ''' made by the end user.
        ''' The SaveData function is predefined to automatically save the following
        ''' data types: arrays of database records, a single database record or
        ''' session data.
        ''' </summary>
        ''' <remarks>Any additional data that needs to be saved should be done in this method.</remarks>
        Public Overridable Sub SaveData()

            'Save the data for each record.
            Dim recCtl As Add_User.UserRoleTableControlRow

            For Each recCtl In Me.GetRecordControls()

                ' The deletion check must come before the Visible check, because rows marked for
                ' deletion are hidden and would otherwise be skipped and never deleted.
                If InDeletedRecordIds(recCtl) Then

                    recCtl.Delete()

                ElseIf recCtl.Visible Then
                    recCtl.SaveData()
                End If
            Next

            ' DataChanged forces a reload in PreRender. ResetData stops AddNewRecords from
            ' carrying the just-saved rows over as new ones.
            Me.DataChanged = True
            Me.ResetData = True

            ' set IsNewRecord to False
            Dim rc As Add_User.UserRoleTableControlRow

            For Each rc In Me.GetRecordControls()

                ' After saving, every row, including blank rows that were added, is treated as an
                ' existing row.
                rc.IsNewRecord = False
            Next

            ' The pending deletions have been carried out, so the list starts empty again.
            Me.DeletedRecordIds = Nothing

        End Sub

#End Region

#Region "Create Filters"

        Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
            Dim compoundFilter As CompoundFilter = New CompoundFilter()
            Return compoundFilter
        End Function

        Public Overridable Function CreateOrderBy() As OrderBy
            Return Me.CurrentSortOrder
        End Function

        Public Overridable Function CreateWhereClause() As WhereClause
            ' The shared table instance's InnerFilter is cleared first, so a filter left from an
            ' earlier query is not combined with this one.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause Start

            ' Create a where clause for the filter UserID.
            ' This applies the filter set from the containing user control.
            ' 
            Dim isChildRecord As Boolean = False
            Dim isSubquery As Boolean = False
            Dim filterKey As New KeyValue()

            Dim parentRecordControl As UserRecordControl = CType(MiscUtils.FindControlRecursively(Me.Page, "UserRecordControl"), UserRecordControl)

            ' The table is filtered only when the parent UserRecordControl has a created record
            ' with a UserId0. Otherwise RunQuery is False and LoadData shows an empty list; any
            ' new rows are still added.
            If (Not IsNothing(parentRecordControl) AndAlso Not IsNothing(parentRecordControl.GetRecord()) AndAlso parentRecordControl.GetRecord().IsCreated AndAlso Not IsNothing(parentRecordControl.GetRecord().UserId0)) Then
                wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, parentRecordControl.GetRecord().UserId0.ToString())
                filterKey.AddElement(UserRoleTable.UserId0.InternalName, parentRecordControl.GetRecord().UserId0.ToString())
            Else
                wc.RunQuery = False
                Return wc
            End If


            ' The key is stored under one fixed session name, so the search overload below can
            ' rebuild the same user filter. Any other instance of this control in the same session
            ' overwrites it.
            HttpContext.Current.Session("UserRoleTableControlWhereClause") = filterKey.ToXmlString()

            ' CreateWhereClause End
            Return wc

        End Function

        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause(), appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            ' CreateSearchWhereClause Start

            Dim isChildRecord As Boolean = False
            Dim isSubquery As Boolean = False

            ' Apply the filter stored by CreateWhereClause in the session.
            Dim keyValueXML As String = DirectCast(HttpContext.Current.Session("UserRoleTableControlWhereClause"), String)


            ' This does not look for the parent control. If no key was saved, or the key lacks
            ' UserId0, the clause carries no condition.
            If keyValueXML IsNot Nothing AndAlso KeyValue.IsXmlKey(keyValueXML) Then
                Dim key As KeyValue = KeyValue.XmlToKey(keyValueXML)

                If Not IsNothing(key) AndAlso key.ContainsColumn(UserRoleTable.UserId0) Then
                    wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValue(UserRoleTable.UserId0).ToString())

                End If
            End If


            ' CreateSearchWhereClause End
            Return wc

        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            If stripHTML = True Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Matching uses the current culture's upper-casing; startIndex is -1 when the prefix
            ' is absent.
            Dim startIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

            Dim itemToAdd As String = ""
            Dim wordStartsWithSearchStringPattern As Boolean = False
            Dim matchFound As Boolean = False

            ' Word-start search is tried only when the prefix is not already at position 0.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startIndex <> 0) Then

                'match start of word
                Dim re As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (re.IsMatch(resultItem)) Then

                    startIndex = re.Match(resultItem).Index
                    wordStartsWithSearchStringPattern = True
                End If

                If startIndex >= 0 AndAlso resultItem.Chars(startIndex).ToString() <> " " Then
                    'keyword search
                    Dim re2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (re2.IsMatch(resultItem)) Then
                        startIndex = re2.Match(resultItem).Index
                        wordStartsWithSearchStringPattern = True
                    End If
                End If

            End If

            'if match found we either extract a matched string from the beginning of resultItem or a part of the result item containing the search string
            ' Find starting location of the search string in resultItem
            If (startIndex = 0 Or wordStartsWithSearchStringPattern Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") = True) Then

                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") = True) Then

                    Dim re As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") = True AndAlso re.IsMatch(resultItem)) Then
                        startIndex = re.Match(resultItem).Index
                        wordStartsWithSearchStringPattern = True
                    End If

                    ' If the text from the match onward fits in columnLength it is taken whole.
                    ' Otherwise it is cut to whole words. For example, columnLength 20 with a
                    ' match at 10 in a 50-character item gives about 10..30.
                    If (Len(resultItem) - startIndex <= columnLength) Then
                        If (startIndex = 0) Then
                            itemToAdd = resultItem
                        Else
                            itemToAdd = resultItem.Substring(startIndex)
                        End If
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex, startIndex + columnLength, StringUtils.Direction.forward)
                    End If

                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") = True) Then
                    ' CInt rounds halves to even: a columnLength of 25 gives 12.5, which becomes
                    ' 12, while 27 gives 13.5, which becomes 14.
                    Dim halfOfLength As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        itemToAdd = resultItem
                    ElseIf (startIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - startIndex) < halfOfLength) Then
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                    ElseIf (startIndex <= halfOfLength) Then
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - halfOfLength, startIndex - halfOfLength + columnLength, StringUtils.Direction.both)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") = True) Then
                    Dim re As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The match is extended to the next whitespace after the end of the match, or to
                    ' the end of the text if there is none.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startIndex + 1) Else endOfMatch = startIndex + 1
                    If (re.IsMatch(resultItem, endOfMatch)) Then
                        startIndex = re.Match(resultItem, endOfMatch).Index
                    Else
                        startIndex = resultItem.Length
                    End If

                    If startIndex > Len(resultItem) Then
                        startIndex = Len(resultItem)
                    End If

                    If startIndex <= columnLength Then
                        itemToAdd = resultItem.Substring(0, startIndex)
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - columnLength, startIndex, StringUtils.Direction.backward)
                    End If
                End If


                Dim index As Integer
                index = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' Trimming to the display window can cut the match off; such a suggestion is not
                ' added.
                If (index < 0) Then
                    ' searchString is not really in the itemToAdd, hence suggestion is not to be added
                    Return False
                End If

                ' The text is cut at the first line break after the match and after the last line
                ' break before it, so a suggestion never spans lines.
                Dim carriageReturnRegex As Regex = New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase)
                'check whether itemToAdd contains little forward of the search string 
                Dim nextCarriageReturnIndex As Integer = -1
                If (carriageReturnRegex.IsMatch(itemToAdd, index) = True) Then
                    nextCarriageReturnIndex = carriageReturnRegex.Match(itemToAdd, index).Index
                End If

                If nextCarriageReturnIndex > -1 Then
                    itemToAdd = itemToAdd.Substring(0, nextCarriageReturnIndex)
                End If

                'check whether itemToAdd contains text before search string
                Dim previousCarriageReturnRegex As Regex = New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim previousCarriageReturnIndex As Integer = -1
                If (previousCarriageReturnRegex.IsMatch(itemToAdd, index) = True) Then
                    previousCarriageReturnIndex = previousCarriageReturnRegex.Match(itemToAdd, index).Index
                End If

                If previousCarriageReturnIndex > -1 Then
                    itemToAdd = itemToAdd.Substring(previousCarriageReturnIndex + previousCarriageReturnRegex.Match(itemToAdd, index).Length)
                End If

                ' Add the Item to resultList if its not already added
                If (Not [String].IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd)) Then
                    resultList.Add(itemToAdd)
                    matchFound = True
                End If

            End If

            Return matchFound

        End Function


#End Region

#Region "Get Page Size"

        ''' <summary>
        ''' PageSize is left unchanged here; a size typed into the pager is applied by
        ''' Pagination_PageSizeButton_Click.
        ''' </summary>
        Protected Overridable Sub GetPageSize()

            If (Me.Pagination.PageSize.Text.Trim() <> "") Then
                Try
                Catch ex As Exception
                    'DO nothing
                End Try
            End If
        End Sub

#End Region

#Region "Add Records"

        Protected Overridable Sub AddNewRecords()

            Dim newRecordList As ArrayList = New ArrayList()
            Dim newUIDataList As New List(Of Hashtable)()

            ' Loop though all the record controls and if the record control
            ' does not have a unique record id set, then create a record
            ' and add to the list.
            If Not ResetData Then

                Dim rep As Repeater = CType(MiscUtils.FindControlRecursively(Me, "UserRoleTableControlRepeater"), Repeater)
                If rep Is Nothing Then
                    Return
                End If

                ' Loop through all rows in the table.
                For Each repItem As RepeaterItem In rep.Items

                    Dim recControl As Add_User.UserRoleTableControlRow = CType(repItem.FindControl("UserRoleTableControlRow"), Add_User.UserRoleTableControlRow)
                    ' Hidden new rows, which were deleted before saving, are dropped. Of each kept
                    ' row only the RoleID selection is copied into the fresh record.
                    If recControl.Visible AndAlso recControl.IsNewRecord() Then

                        Dim rec As UserRoleRecord = New UserRoleRecord()
                        If MiscUtils.IsValueSelected(recControl.RoleID) Then
                            rec.Parse(CType(recControl.RoleID.SelectedItem.Value, String), UserRoleTable.RoleID)
                        End If
                        newUIDataList.Add(recControl.PreservedUIData())
                        newRecordList.Add(rec)
                    End If
                Next
            End If

            ' Add any new record to the list.
            Dim index As Integer = 0
            ' Each requested blank row is inserted at position 0. For example, AddNewRecord = 1
            ' with two unsaved rows on screen gives [blank, row1, row2], so the newest row comes
            ' first.
            For index = 1 To Me.AddNewRecord

                newRecordList.Insert(0, New UserRoleRecord())
                newUIDataList.Insert(0, New Hashtable())
            Next
            ' This is reset so that later loads in the same request do not add the blank rows a
            ' second time.
            Me.AddNewRecord = 0


            ' Finally, add any new records to the DataSource.
            If newRecordList.Count > 0 Then
                Dim finalList As ArrayList = New ArrayList(Me.DataSource)

                finalList.InsertRange(0, newRecordList)

                Me.DataSource = CType(finalList.ToArray(GetType(UserRoleRecord)), UserRoleRecord())
            End If
            If newUIDataList.Count > 0 Then
                ' UIData gets the same entries at the same positions as DataSource, because
                ' DataBind pairs them by index.
                Me.UIData.InsertRange(0, newUIDataList)
            End If

        End Sub

        Public Sub AddToDeletedRecordIds(ByVal rec As Add_User.UserRoleTableControlRow)
            ' New rows have no stored record yet, so they are never listed; hiding them is enough
            ' for AddNewRecords to drop them.
            If rec.IsNewRecord() Then
                Return
            End If

            If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
                Me.DeletedRecordIds &= ","
            End If

            ' DeletedRecordIds builds up as "[id],[id]" with one entry per row marked for
            ' deletion, for example "[5],[12]" after two deletions.
            Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
        End Sub

        Protected Overridable Function InDeletedRecordIds(ByVal rec As Add_User.UserRoleTableControlRow) As Boolean
            If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
                Return False
            End If

            ' Ids are stored wrapped in brackets, so looking up "[1]" does not match inside "[12]"
            ' in a list like "[5],[12]".
            Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
        End Function

#End Region

#Region "Properties"

        Public Property DeletedRecordIds() As String
            Get
                Return Me._DeletedRecordIds
            End Get
            Set(ByVal value As String)
                Me._DeletedRecordIds = value
            End Set
        End Property
        Private _DeletedRecordIds As String


#End Region


#End Region

#Region "Helper Functions"

        'Sort functions
        Public Overridable Sub SetSortByLabel1()
        End Sub

        Public Overridable Sub SetOrderSort1()
            ' This method creates the sort list.
            Me.PopulateOrderSort1(MiscUtils.GetSelectedValue(Me.OrderSort1, Me.GetFromSession(Me.OrderSort1)), 500)
        End Sub

        ''' <summary>
        ''' Item values use the "ColumnName Asc|Desc" form that OrderSort1_SelectedIndexChanged
        ''' splits apart. maxItems is not used in building this list.
        ''' </summary>
        Protected Overridable Sub PopulateOrderSort1(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Setup the properties of the Order/Sort list control.
            Me.OrderSort1.Items.Clear()

            ' Add the default item.
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))


            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Ascending}"), "RoleID Asc"))
            Me.OrderSort1.Items.Add(New ListItem(Me.Page.ExpandResourceValue("Role {Txt:Descending}"), "RoleID Desc"))


            ' Set the selected value.
            Try

                ' A failure to select is ignored; the check below clears a selection that is not
                ' among the items.
                MiscUtils.SetSelectedValue(Me.OrderSort1, selectedValue)

            Catch ex As Exception
                ' Do Nothing.
            End Try

            ' Set the selected value to an empty string if the value is not in the list. 
            If (Not Me.OrderSort1.SelectedValue Is Nothing) AndAlso (Me.OrderSort1.Items.FindByValue(Me.OrderSort1.SelectedValue) Is Nothing) Then
                Me.OrderSort1.SelectedValue = Nothing
            End If

        End Sub

#End Region

#Region "Event Handlers"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Register the event so the client knows how to submit to server on postback..
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' Data is reloaded only if no handler reported an error and something asked for
                ' fresh data: a page refresh, DataChanged or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                    ' Re-load the data because of the postback
                    Dim setFocus As Boolean = Me.AddNewRecord > 0

                    Me.LoadData()

                    Me.DataBind()

                    If setFocus Then Me.SetFocusToAddedRow()

                End If
            Catch ex As Exception
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                ' The transaction is ended even when loading or binding fails; the failure is
                ' shown as a script alert instead of being rethrown.
                DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overridable Sub SetFocusToAddedRow()

            Dim rep As Repeater = CType(Me.FindControl("UserRoleTableControlRepeater"), Repeater)
            If (rep Is Nothing) Then
                Return
            End If

            If (rep.Items.Count = 0) Then
                Return
            End If

            For Each repItem As RepeaterItem In rep.Items

                Dim recControl As Add_User.UserRoleTableControlRow = CType(repItem.FindControl("UserRoleTableControlRow"), Add_User.UserRoleTableControlRow)
                If recControl.IsNewRecord Then

                    For Each ctrl As Control In recControl.Controls

                        ' Only the first new row is considered. Its first visible, editable child
                        ' control gets the focus.
                        If ctrl.Visible AndAlso Page.IsControlEditable(ctrl, False) Then
                            ctrl.Focus()
                            Dim updatePanel As UpdatePanel = CType(Page.FindControlRecursively("UpdatePanel1"), UpdatePanel)
                            If Not updatePanel Is Nothing Then
                                ' Calling Update makes UpdatePanel1 re-render in a partial
                                ' postback, so the focus takes effect.
                                updatePanel.Update()
                            End If
                            Return
                        End If
                    Next
                    ' The loop stops after the first new row, whether or not a control could be
                    ' focused.
                    Return
                End If
            Next

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.
            Me.SaveToSession(Me.OrderSort1, Me.OrderSort1.SelectedValue)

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
            ' This records the current page's path in the session on every load.
            HttpContext.Current.Session("AppRelativeVirtualPath") = Me.Page.AppRelativeVirtualPath
        End Sub


        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.
            Me.RemoveFromSession(Me.OrderSort1)


            ' Clear table properties from the session.
            Me.RemoveFromSession(Me, "Order_By")
            Me.RemoveFromSession(Me, "Page_Index")
            Me.RemoveFromSession(Me, "Page_Size")

            Me.RemoveFromSession(Me, "DeletedRecordIds")
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)

            MyBase.LoadViewState(savedState)

            Dim orderByStr As String = CType(ViewState("UserRoleTableControl_OrderBy"), String)

            ' Without a stored sort, the default OrderBy(True, False) is used, the same default as
            ' Control_Init and ResetControl.
            If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
                Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            Dim pageSizeText As String

            Dim outerTableControl As Control = Me.FindControl("Pagination")
            Dim strTemplate As String = ""

            If outerTableControl IsNot Nothing Then
                Dim Summary As Control = outerTableControl.FindControl("_Summary")
                If Summary IsNot Nothing Then

                    ' With an "Infinite Pagination" summary the page index is not restored from
                    ' ViewState. The mobile variant restarts at page 0 unless the query string
                    ' contains InfiIframe.
                    If CType(Summary, TextBox).Text.Equals("Infinite Pagination") Then
                        strTemplate = "Infinite Pagination"
                    End If
                    If CType(Summary, TextBox).Text.Equals("Infinite Pagination Mobile") Then
                        strTemplate = "Infinite Pagination Mobile"
                    End If

                End If
            End If


            ' In the mobile infinite template, PageIndex is taken from the ViewState value just
            ' reset to 0.
            If Not strTemplate.Equals("Infinite Pagination") Then
                If (Not Page.ClientQueryString.Contains("InfiIframe") AndAlso strTemplate.Equals("Infinite Pagination Mobile")) Then
                    ViewState("Page_Index") = 0
                End If

                Dim pageIndexText As String = CType(ViewState("Page_Index"), String)

                If pageIndexText IsNot Nothing Then
                    Me.PageIndex = CInt(pageIndexText)
                End If
            End If


            pageSizeText = CType(ViewState("Page_Size"), String)

            If pageSizeText IsNot Nothing Then
                Me.PageSize = CInt(pageSizeText)
            End If

            ' Rows marked for deletion survive postbacks through ViewState until SaveData runs and
            ' clears the list.
            Me.DeletedRecordIds = CType(ViewState("DeletedRecordIds"), String)
        End Sub

        ''' <summary>
        ''' The values are written into ViewState before MyBase.SaveViewState runs, so they are
        ''' included in the state that gets saved.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            If Me.CurrentSortOrder IsNot Nothing Then
                ViewState("UserRoleTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
            End If

            ViewState("Page_Index") = Me.PageIndex
            ViewState("Page_Size") = Me.PageSize

            ViewState("DeletedRecordIds") = Me.DeletedRecordIds
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Button Handlers"
        ''' <summary>
        ''' This method is called by the DataBind method and sets some properties/attributes of the control. 
        ''' </summary>
        ''' <remarks>This method can be modified. You can write custom code in this method. If you change the name of this function then it will no longer be automatically called by the 
        ''' DataBind() method.</remarks>
        Public Overridable Sub SetAddButton()

        End Sub
        ''' <summary>
        ''' This method is called by the DataBind method and sets some properties/attributes of the control. 
        ''' </summary>
        ''' <remarks>This method can be modified. You can write custom code in this method. If you change the name of this function then it will no longer be automatically called by the 
        ''' DataBind() method.</remarks>
        Public Overridable Sub SetDeleteButton()

        End Sub
        ''' <summary>
        ''' This method is called by the DataBind method and sets some properties/attributes of the control. 
        ''' </summary>
        ''' <remarks>This method can be modified. You can write custom code in this method. If you change the name of this function then it will no longer be automatically called by the 
        ''' DataBind() method.</remarks>
        Public Overridable Sub SetActions1Button()

        End Sub
        ''' <summary>
        ''' This method is called by the DataBind method and sets some properties/attributes of the control. 
        ''' </summary>
        ''' <remarks>This method can be modified. You can write custom code in this method. If you change the name of this function then it will no longer be automatically called by the 
        ''' DataBind() method.</remarks>
        Public Overridable Sub SetFilters1Button()

            Dim search As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            search.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"

        End Sub

        ''' <summary>
        ''' This event handler is invoked when the first page button is clicked on the Pagination control.
        ''' </summary>
        Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Page buttons only change the paging state and set DataChanged; the data is reloaded
            ' later, in PreRender.
            Try
                ' Move to first page
                Me.PageIndex = 0

                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the last page button is clicked on the Pagination control.
        ''' </summary>
        Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Move to last page
                Me.DisplayLastPage = True

                Me.DataChanged = True
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the next page button is clicked on the Pagination control.
        ''' </summary>
        Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Move to the next page
                Me.PageIndex = Me.PageIndex + 1


                Me.DataChanged = True

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the page size button is clicked on the Pagination control.
        ''' </summary>
        Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try
                ' Change the page size.
                Me.DataChanged = True

                ' The pager's current page box is 1-based and PageIndex is 0-based, so typing 3
                ' gives index 2. Text that is not a number throws, the catch sets ErrorOnPage, and
                ' PreRender then skips the reload even though DataChanged is already True.
                Me.PageSize = Me.Pagination.GetCurrentPageSize()
                ' Move to the entered page
                Me.PageIndex = Integer.Parse(Me.Pagination.CurrentPage.Text) - 1

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the previous page button is clicked on the Pagination control.
        ''' </summary>
        Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                ' Move to the previous page.
                If (Me.PageIndex > 0) Then

                    Me.PageIndex = Me.PageIndex - 1
                    Me.DataChanged = True

                End If

            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the add button is clicked. 
        ''' </summary>
        Public Overridable Sub AddButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                ' Shortcut to adding a record.
                Me.AddNewRecord = 1
                Me.DataChanged = True

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)

                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the delete button is clicked. 
        ''' </summary>
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()
                ' A browser refresh that re-posts the delete click does not mark rows again.
                If Not Me.Page.IsPageRefresh Then
                    ' With deferred deletion, rows are only hidden and their ids recorded; the
                    ' database rows are deleted later by SaveData.
                    Me.DeleteSelectedRecords(True)
                    Me.SetFormulaControls()
                End If

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)

                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the actions button is clicked. 
        ''' </summary>
        Public Overridable Sub Actions1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try


            Catch ex As Exception

                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try

        End Sub
        ''' <summary>
        ''' This event handler is invoked when the filters button is clicked. 
        ''' </summary>
        Public Overridable Sub Filters1Button_Click(ByVal sender As Object, ByVal args As EventArgs)
            Try


            Catch ex As Exception

                ' Report the error message to the end user
                Me.Page.ErrorOnPage = True

                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally

            End Try

        End Sub
#End Region

#Region "Label Handlers"
#End Region

#Region "Sort Event Handler"


        Protected Overridable Sub OrderSort1_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Sort by the given expression.
            Dim sortItem As OrderByItem
            ' A value such as "RoleID Asc" is upper-cased to "ROLEID ASC" and split on spaces. The
            ' last token gives the direction, and the rest is matched case-insensitively against
            ' column names to get the internal name. For "--PLEASE_SELECT--" the only token is
            ' removed, leaving "".
            Dim sortExpression As String = Me.OrderSort1.SelectedValue.ToUpper()
            Dim sortExpressionItems() As String = Split(sortExpression)
            If sortExpression <> "" Then
                sortExpression = sortExpression.Replace(sortExpressionItems(sortExpressionItems.Length - 1), "").TrimEnd()
                For Each item As BaseClasses.Data.BaseColumn In UserRoleTable.GetColumns()
                    If item.Name.ToUpper() = sortExpression Then
                        sortExpression = item.InternalName.ToString()
                    End If
                Next
            End If
            sortItem = Me.CurrentSortOrder.Find(UserRoleTable.GetColumnByName(sortExpression))
            If sortItem Is Nothing Or Me.CurrentSortOrder.Items IsNot Nothing Then
                If UserRoleTable.GetColumnByName(sortExpression) IsNot Nothing Then
                    ' The sort is reset only when a column was resolved, so choosing an entry
                    ' replaces the previous sort rather than adding a second key.
                    Me.CurrentSortOrder.Reset()
                End If
                ' A GeoOrderBy is replaced by a plain OrderBy before a column is added.
                If TypeOf Me.CurrentSortOrder Is BaseClasses.Data.GeoOrderBy Then
                    Me.CurrentSortOrder = New OrderBy(True, False)
                End If
                If sortExpression <> "--PLEASE_SELECT--" AndAlso UserRoleTable.GetColumnByName(sortExpression) IsNot Nothing Then
                    If sortExpressionItems(sortExpressionItems.Length - 1).Contains("ASC") Then
                        Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(sortExpression), OrderByItem.OrderDir.Asc)
                    Else
                        If sortExpressionItems(sortExpressionItems.Length - 1).Contains("DESC") Then
                            Me.CurrentSortOrder.Add(UserRoleTable.GetColumnByName(sortExpression), OrderByItem.OrderDir.Desc)
                        End If
                    End If
                End If
            End If

            Me.DataChanged = True
        End Sub

#End Region

#Region "Public Properties"
        ' Get record count
        Public Property TotalRecords() As Integer
            Get
                ' Get the total number of records based on the filter
                If _TotalRecords < 0 Then
                    ' The count uses the same join and where clause as LoadData. With no parent
                    ' user, RunQuery is False on that clause.
                    _TotalRecords = UserRoleTable.GetRecordCount(Me.CreateCompoundJoinFilter(), Me.CreateWhereClause())
                End If
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)

                ' "/" is floating-point division here. For example, 23 records with a page size of
                ' 10 sets TotalPages to Ceiling(2.3) = 3. With PageSize 0 or less, TotalPages is
                ' left unchanged.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property

        ''' <summary>
        ''' -1 means the total has not been counted yet; the getter then counts it on first use.
        ''' </summary>
        Protected _TotalRecords As Integer = -1

        Public Property TotalPages() As Integer
            Get
                ' Get the total number of pages based on the filter
                If _TotalPages < 0 Then

                    ' The page count is derived from TotalRecords, which may run a count query the
                    ' first time it is read.
                    Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / PageSize))
                End If
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)

                _TotalPages = value
            End Set
        End Property

        ''' <summary>
        ''' -1 means unknown; the pager leaves Next and Last enabled in that case.
        ''' </summary>
        Protected _TotalPages As Integer = -1


        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
        Protected _DisplayLastPage As Boolean

        ''' <summary>
        ''' The current order by for the datasource.
        ''' </summary>
        Public Overloads Property CurrentSortOrder() As OrderBy
            Get
                Return _CurrentSortOrder
            End Get
            Set(ByVal value As OrderBy)
                _CurrentSortOrder = value

            End Set
        End Property
        Private _CurrentSortOrder As OrderBy = Nothing

        ''' <summary>
        ''' Returns the data store for the table control.  Setting this value can be used in LoadData() to override
        ''' the default loading behavior.
        ''' </summary>        
        Public Overloads Property DataSource() As UserRoleRecord()
            Get
                Return DirectCast(_DataSource, UserRoleRecord())
            End Get
            Set(ByVal value As UserRoleRecord())
                _DataSource = value
            End Set
        End Property

#Region "Actions1"
        ''' <summary>
        ''' Control accessors look the control up on each access; nothing is cached.
        ''' </summary>
        Public ReadOnly Property Actions1Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Actions1Button"), IThemeButtonWithArrow)
            End Get
        End Property

#End Region

#Region "Add"
        Public ReadOnly Property AddButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AddButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

#End Region

#Region "Footer"
        Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
#End Region

#Region "Filters1"
        Public ReadOnly Property Filters1Button() As IThemeButtonWithArrow
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Filters1Button"), IThemeButtonWithArrow)
            End Get
        End Property

#End Region

#Region "Sort and Search controls, Pagination controls."

        Public ReadOnly Property OrderSort1() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort1"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property Pagination() As IPaginationModern
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
            End Get
        End Property

        Public ReadOnly Property SortByLabel1() As System.Web.UI.WebControls.Label
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel1"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public ReadOnly Property ToggleAll1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ToggleAll1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
#End Region


        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function


        ' Based on a transformation URL, build a URL for this page.
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            ' Find out if there are any expressions that need to be evaluated
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

            If (needToProcess) Then
                Dim recCtl As Add_User.UserRoleTableControlRow = Me.GetSelectedRecordControl()
                ' A URL containing "{" needs a record to fill in its expressions, so with no row
                ' selected this throws the localized NoRecSelected message.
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

            ' Find out if there are any expressions that need to be evaluated
            Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)

            If (needToProcess) Then
                Dim recCtl As Add_User.UserRoleTableControlRow = Me.GetSelectedRecordControl()
                If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Dim rec As UserRoleRecord = Nothing
                If recCtl IsNot Nothing Then
                    rec = recCtl.GetRecord()
                End If
                ' When includeSession is False, the overload with the extra False argument is
                ' used.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End If

            Return url
        End Function

        ' Get the index of the selected record.
        Public Overridable Function GetSelectedRecordIndex() As Integer
            Dim index As Integer = 0
            ' The index counts all row controls, hidden ones included; -1 means no row is checked.
            For Each recControl As Add_User.UserRoleTableControlRow In Me.GetRecordControls()
                If recControl.SelectRow1.Checked Then
                    Return index
                End If
                index += 1
            Next

            Return -1
        End Function

        ' Get the selected record control.
        Public Overridable Function GetSelectedRecordControl() As Add_User.UserRoleTableControlRow

            Dim selectedList() As Add_User.UserRoleTableControlRow = Me.GetSelectedRecordControls()

            If selectedList.Length = 0 Then
                Return Nothing
            End If

            ' Only the first checked row is used when several are selected.
            Return selectedList(0)

        End Function

        ' Get the list of selected record controls.
        Public Overridable Function GetSelectedRecordControls() As Add_User.UserRoleTableControlRow()

            Dim selectedList As ArrayList = New ArrayList(25)
            Dim recControl As Add_User.UserRoleTableControlRow
            For Each recControl In Me.GetRecordControls()
                ' A row without a SelectRow1 checkbox is never counted as selected.
                If recControl.SelectRow1 IsNot Nothing AndAlso _
                    recControl.SelectRow1.Checked Then

                    selectedList.Add(recControl)
                End If
            Next
            Return CType(selectedList.ToArray(GetType(Add_User.UserRoleTableControlRow)), Add_User.UserRoleTableControlRow())
        End Function

        ' Delete the selected records.
        Public Overridable Sub DeleteSelectedRecords(ByVal deferDeletion As Boolean)

            Dim recList() As Add_User.UserRoleTableControlRow = Me.GetSelectedRecordControls()

            ' Deleting with nothing selected throws the localized NoRecSelected message, which the
            ' click handler shows as an alert.
            If recList.Length = 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If

            For Each recCtl As JobApplicationSystem.UI.Controls.Add_User.UserRoleTableControlRow In recList
                If deferDeletion Then
                    If Not recCtl.IsNewRecord Then

                        Me.AddToDeletedRecordIds(recCtl)
                    End If
                    ' Unchecking the box keeps a hidden row from counting as selected on the next
                    ' delete or URL evaluation.
                    recCtl.Visible = False

                    recCtl.SelectRow1.Checked = False
                Else

                    ' Immediate mode deletes each row at once and forces a full reload from the
                    ' database in PreRender.
                    recCtl.Delete()

                    ' Setting the DataChanged to True results in the page being refreshed with the
                    ' most recent data from the database. This happens in PreRender event based
                    ' on the current sort, search and filter criteria.
                    Me.DataChanged = True
                    Me.ResetData = True
                End If
            Next

        End Sub

        Public Overridable Function GetRecordControls() As Add_User.UserRoleTableControlRow()
            Dim recList() As Control = MiscUtils.FindControlsRecursively(Me, "UserRoleTableControlRow")

            Dim recCtlList As New List(Of UI.Controls.Add_User.UserRoleTableControlRow)()

            ' Every control found is cast to the row type, so the array keeps the order in which
            ' the rows were found.
            For Each recCtl As Add_User.UserRoleTableControlRow In recList
                recCtlList.Add(recCtl)
            Next

            Return recCtlList.ToArray()
        End Function

        ''' <summary>
        ''' The cast throws if the page is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
