#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Group_By_JobOpenings_Table

''' <summary>
''' Base class for the job openings table control. It restores filters, sort and paging from session
''' on the first request and from ViewState on postback. It loads and binds data in PreRender only
''' when a handler set DataChanged or ResetData, and it handles the autocomplete and the exports.
''' </summary>
Public Class BaseJobOpeningsTableControl
        Inherits BaseApplicationTableControl



#Region "Delegates"

    ''' <summary>
    ''' Exposes EvaluateFormula as a delegate so data-source code can evaluate formulas in this
    ''' control's context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

#Region "Event handler delegates"

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' -1 means not yet counted; 0 means counted and empty. The pagination code and the lazy
    ''' getters tell the two apart.
    ''' </summary>
    Protected _TotalRecords As Integer = -1
    Protected _TotalPages As  Integer = -1
    Protected _DisplayLastPage As  Boolean
    ''' <summary>
    ''' This stays Nothing until Control_Init runs, and ResetControl and ResetButton_Click call
    ''' Reset on it, so neither may run before Init.
    ''' </summary>
    Private _CurrentSortOrder As OrderBy = Nothing
    Private _DeletedRecordIds As String

#End Region

#Region "ICopyable Properties Code"

#End Region

#Region "Public Methods"

    ' Must be called for the base control only!!!

    Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init


        ' Setup the filter and search events.
        
        If Not (Page.IsPostBack)

            ' Filter values are restored from session only on the first request; on postback the
            ' controls keep their posted state. The OrderSort item added here only carries the
            ' value until DataBind repopulates the list through SetOrderSort.
            Dim initialVal As String = ""
            If (Me.InSession(Me.OrderSort))
                initialVal = Me.GetFromSession(Me.OrderSort)
            
            End If
            ' The watermark text, literal or localized, is not a real value and must never become
            ' a filter.
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                Me.OrderSort.Items.Add(New ListItem(initialVal, initialVal))
                Me.OrderSort.SelectedValue = initialVal
                
            End If
            
        End If

        
        If Not (Page.IsPostBack)

            Dim initialVal As String = ""
            If (Me.InSession(Me.DepartmentIDFilter))
                initialVal = Me.GetFromSession(Me.DepartmentIDFilter)
            
            Else
            
                ' With nothing in session, the DepartmentID query-string parameter preselects
                ' departments.
                initialVal = Me.EvaluateFormula("URL(""DepartmentID"")")
            
            End If
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                ' The session value uses the leading-comma format written by
                ' SaveControlsToSession. ",3,7" splits into "", "3" and "7", and the empty first
                ' entry is skipped. Only an empty entry in first position is skipped; a later
                ' empty entry is added as an item. Items(valueArrayCount) assumes the selector had
                ' no items before this loop, so each added item is found at the same index as its
                ' count.
                Dim valueArray As String() = initialVal.Split(","c)
                Dim valueArrayCount As Integer = 0
                For Each arrayValue As String In valueArray
                    If valueArrayCount = 0 AndAlso arrayValue.ToString.Equals("") Then
                        Continue For
                    Else
                        Me.DepartmentIDFilter.Items.Add(arrayValue)
                        Me.DepartmentIDFilter.Items(valueArrayCount).Selected = True
                        valueArrayCount += 1
                    End If
                Next

                ' The selector holds only chosen values, so every restored item is a selection.
                For Each contextItem As ListItem In Me.DepartmentIDFilter.Items
                        contextItem.Selected = True
                Next
            
            End If
            
        End If

        
        If Not (Page.IsPostBack)

            Dim initialVal As String = ""
            If (Me.InSession(Me.JobPositionFilter))
                initialVal = Me.GetFromSession(Me.JobPositionFilter)
            
            Else
            
                initialVal = Me.EvaluateFormula("URL(""JobPosition"")")
            
            End If
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                Dim valueArray As String() = initialVal.Split(","c)
                Dim valueArrayCount As Integer = 0
                For Each arrayValue As String In valueArray
                    If valueArrayCount = 0 AndAlso arrayValue.ToString.Equals("") Then
                        Continue For
                    Else
                        Me.JobPositionFilter.Items.Add(arrayValue)
                        Me.JobPositionFilter.Items(valueArrayCount).Selected = True
                        valueArrayCount += 1
                    End If
                Next

                For Each contactItem As ListItem In Me.JobPositionFilter.Items
                        contactItem.Selected = True
                Next
            
            End If
            
        End If

        
        If Not (Page.IsPostBack)

            Dim initialVal As String = ""
            If (Me.InSession(Me.OpenDateFromFilter))
                initialVal = Me.GetFromSession(Me.OpenDateFromFilter)
            
            Else
            
                initialVal = Me.EvaluateFormula("URL(""OpenDateFrom"")")
            
            End If
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                Me.OpenDateFromFilter.Text = initialVal
            
            End If
            
        End If

        
        If Not (Page.IsPostBack)

            Dim initialVal As String = ""
            If (Me.InSession(Me.OpenDateToFilter))
                initialVal = Me.GetFromSession(Me.OpenDateToFilter)
            
            Else
            
                initialVal = Me.EvaluateFormula("URL(""OpenDateTo"")")
            
            End If
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                Me.OpenDateToFilter.Text = initialVal
            
            End If
            
        End If

        
        If Not (Page.IsPostBack)

            Dim initialVal As String = ""
            If (Me.InSession(Me.SearchText))
                initialVal = Me.GetFromSession(Me.SearchText)
            
            End If
            If (StringUtils.InvariantEquals(initialVal, "Search for", True) Or StringUtils.InvariantEquals(initialVal, BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), True)) Then
                initialVal = ""
            End If
            If (initialVal <> "")
            
                Me.SearchText.Text = initialVal
            
            End If
            
        End If


        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(CStr(Me.GetFromSession(Me, "Order_By", Nothing)))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        ' Session values are used when present, and the defaults are 10 rows and page 0. On
        ' postback, LoadViewState overwrites both from ViewState.
        Me.PageSize = CInt(Me.GetFromSession(Me, "Page_Size", "10"))
        Me.PageIndex = CInt(Me.GetFromSession(Me, "Page_Index", "0"))

    End Sub

    ''' <summary>
    ''' The *_Ajax session copies are refreshed on every Load so the autocomplete sees the current
    ''' filters. Handlers are attached here on every request because AddHandler wiring does not
    ''' carry over between requests, and postback events are raised after Load.
    ''' </summary>
    Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        
        ' Setup default pagination settings
        Me.SaveControlsToSession_Ajax()
        
        AddHandler Pagination.FirstPage.Click, AddressOf Pagination_FirstPage_Click
        
        
        AddHandler Pagination.LastPage.Click, AddressOf Pagination_LastPage_Click
        
        
        AddHandler Pagination.NextPage.Click, AddressOf Pagination_NextPage_Click
        
        
        AddHandler Pagination.PageSizeButton.Click, AddressOf Pagination_PageSizeButton_Click
        
        
        AddHandler Pagination.PreviousPage.Click, AddressOf Pagination_PreviousPage_Click
        
        
        ' Setup the button events.
        
        AddHandler ExcelButton.Click, AddressOf ExcelButton_Click
        
        
        AddHandler ImportButton.Click, AddressOf ImportButton_Click
        
        
        AddHandler NewButton.Click, AddressOf NewButton_Click
        
        
        AddHandler PDFButton.Click, AddressOf PDFButton_Click
        
        
        AddHandler ResetButton.Click, AddressOf ResetButton_Click
        
        
        AddHandler SearchButton.Click, AddressOf SearchButton_Click
        
        
        AddHandler WordButton.Click, AddressOf WordButton_Click
        
        
        AddHandler ActionsButton.Button.Click, AddressOf ActionsButton_Click
        AddHandler FilterButton.Button.Click, AddressOf FilterButton_Click
        AddHandler FiltersButton.Button.Click, AddressOf FiltersButton_Click
        
        ' Setup events for filters.
         
        AddHandler OrderSort.SelectedIndexChanged, AddressOf OrderSort_SelectedIndexChanged
        AddHandler DepartmentIDFilter.SelectedIndexChanged, AddressOf DepartmentIDFilter_SelectedIndexChanged
        AddHandler JobPositionFilter.SelectedIndexChanged, AddressOf JobPositionFilter_SelectedIndexChanged
                
        ' The script puts the watermark text into the search box on the client.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SearchTextSearchBoxText", String.Concat("setSearchBoxText(""", BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing), """, """ & SearchText.ClientID & """);"), True)
        
    End Sub

    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control property.
        Try
        
            ' Call FetchData to make a pass at the database to fetch Ids based on the values in the filters.
            Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()

            ' The WHERE clause will be empty when displaying all records in table.
            Dim wc As WhereClause = CreateWhereClause()
            ' A clause with RunQuery False means no row can match. The list is emptied without a
            ' query, and both totals are set to 0 so Next and Last are disabled.
            If Not wc Is Nothing AndAlso Not wc.RunQuery Then
                ' Initialize an empty array of records
                Dim alist As New ArrayList(0)
                Me.DataSource = DirectCast(alist.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
                ' Add records to the list if needed.
                Me.AddNewRecords()

                ' Set the TotalRecords to zero.
                Me._TotalRecords = 0
                Me._TotalPages = 0
                
                Return
            End If

            ' Call OrderBy to determine sort order qString and build the order-by clause
            Dim orderBy As OrderBy = CreateOrderBy()

            ' Get the pagesize from the pagesize control.
            Me.GetPageSize()

            ' The index is derived from the record count. For 23 records and PageSize 10,
            ' Ceiling(2.3) = 3 pages, so PageIndex is 2. With zero records, pages is 0 and
            ' PageIndex becomes -1; the next check clamps it to 0. An already computed
            ' _TotalRecords is reused to avoid a second count query.
            If Me.DisplayLastPage Then
                Dim _recordCount As Integer = If(_TotalRecords < 0, Me.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause()), _TotalRecords)
                Dim pages As Integer = CInt(Math.Ceiling(_recordCount / Me.PageSize))
                Me.PageIndex = pages - 1
            End If

            ' Make sure PageIndex and PageSize are within bounds.
            If (Me.PageIndex < 0) Then Me.PageIndex = 0
            If (Me.PageSize < 1) Then Me.PageSize = 1 

            ' Get the Data from the database by calling the GetRecords method.
            ' This method takes the current JoinClause, WhereClause, OrderBy, PageIndex and PageSize to fetch the data.
            
            If Me.AddNewRecord > 0 Then
                ' While new rows are being added, the list is rebuilt from the rows already on
                ' screen, keeping their edited values in UIData. New rows are skipped here because
                ' AddNewRecords puts them back.
                Dim recList As New ArrayList()
                ' When adding new records during postback processing
                ' get the previously fetched data and add uncommitted records.
                For Each rec As JobOpeningsTableControlRow In Me.GetRecordControls()
                    If Not rec.IsNewRecord Then
                        rec.DataSource = rec.GetRecord()
                        rec.GetUIData()
                        recList.Add(rec.DataSource)
                        Me.UIData.Add(rec.PreservedUIData())
                    End If
                Next
                Me.DataSource = DirectCast(recList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())

            Else
                Me.DataSource = Me.GetRecords(joinFilter, wc, orderBy, Me.PageIndex, Me.PageSize)
            End If

            ' If no records were returned for the current page, re-run the
            ' query by setting displayLastPage = true for viewing the last page of records.
            If DbUtils.GetCreatedRecords(Me.DataSource).Length = 0 AndAlso Not Me.DisplayLastPage Then
                ' An empty page happens after paging past the end, deleting the last rows of the
                ' final page, or narrowing a filter while on a high page. The reload runs with
                ' DisplayLastPage set to True, and the guard above stops a third pass, so there is
                ' at most one recursive call.
                Me.DisplayLastPage = True
                Me.LoadData()
                Return
            End If

            ' Add any new records created
            Me.AddNewRecords()
           
        Catch e As Exception
            ' Report the error message to the end user
            Dim errMsg As String = e.Message
            If e.InnerException IsNot Nothing Then
                errMsg &= " InnerException: " & e.InnerException.Message
            End If
            ' The new exception carries the message of e plus that of its inner exception. Its
            ' inner exception is e.InnerException, so e itself is not attached. Control_PreRender
            ' shows the message as an alert.
            Throw New Exception(errMsg, e.InnerException)
          End Try
    End Sub

    Public Overridable Function GetRecords(join As BaseFilter, [where] As WhereClause, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As JobApplicationSystem.Business.JobOpeningsRecord()
        ' Build custom where clause and/or join filter to get the data
        Dim selectColumns As New ColumnList

        If selectColumns.Count = 0 Then
            ' The control's own PageIndex and PageSize are passed, so callers must set them before
            ' calling.
            Return BaseJobOpeningsTable.GetRecords(join, [where], orderBy, Me.PageIndex, Me.PageSize)
        End If

        Dim query As JobOpeningsTable = New JobOpeningsTable
            
        ' Select the columns needed for the query.
        query.SelectedColumns.Clear()
        query.SelectedColumns.AddRange(selectColumns)

        orderBy.ExpandForeignKeyColums = False

        ' Get the records from the database.
        Dim recList As System.Collections.ArrayList = _
            query.GetRecordList(join, [where].GetFilter(), Nothing, orderBy, pageIndex, pageSize)
        Return CType(recList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
    End Function

    Public Overridable Function GetRecordCount(join As BaseFilter, [where] As WhereClause) As Integer
        ' Build custom where clause and/or join filter to get the data
        Dim selectColumns As New ColumnList

        If selectColumns.Count = 0 Then
            Return BaseJobOpeningsTable.GetRecordCount(join, [where])
        End If

        Dim query As JobOpeningsTable = New JobOpeningsTable
            
        ' Select the columns needed for the query.
        query.SelectedColumns.Clear()
        query.SelectedColumns.AddRange(selectColumns)

        ' Get the total number of records to be displayed.
        Return CInt(query.GetRecordListCount(join, [where].GetFilter(), Nothing, Nothing))
    End Function

    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the record.
        ' By calling the DataBind method for each of the Record controls.  The DataBind
        ' method of the Record control sets the value of the user interface controls
        ' based on the values from that record.
        ' For example, if JobOpeningsTableControlRow is the Record control then you can find the
        ' call to the JobOpeningsTableControlRow's DataBind method in JobOpeningsTableControlRow_DataBind() method..

      MyBase.DataBind()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Associates each column to its data value.
        Me.ClearControlsFromSession()

        
        Me.PreFetchForeignKeyValues() ' Pre-fetch all the foreign key values in a single database call for each foreign key.
        ' Setup the pagination controls.
        BindPaginationControls()

        ' Call the Set methods for each controls on the panel

        Dim recCtl As JobOpeningsTableControlRow
        
        Dim repeater As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
        If repeater Is Nothing Then Return
                
        repeater.DataSource = DataSource
        repeater.DataBind()

        Dim index As Integer = 0
        For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In repeater.Items
            ' Loop through all rows in the table, setting the primary key hidden field in each row.
            recCtl = CType(repeaterItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
            ' Repeater items and DataSource are in the same order, so the index pairs each row
            ' with its record. UIData is aligned the same way, with entries for new rows at the
            ' front.
            recCtl.DataSource = Me.DataSource(index)
            If Me.UIData.Count > index Then recCtl.PreviousUIData = Me.UIData(index)
            recCtl.DataBind()
            ' Rows queued for deletion stay bound but hidden until SaveData runs.
            recCtl.Visible = Not Me.InDeletedRecordIds(recCtl)
            index += 1
        Next

        ' setup other web server controls that are not part of the
        ' JobOpeningsTableControlRow control.

        
        Me.SetDepartmentIDFilter()
        Me.SetDepartmentIDLabel1()
        Me.SetJobPositionFilter()
        Me.SetJobPositionLabel1()
        Me.SetOpenDateLabel1()
        Me.SetOrderSort()
        Me.SetSearchText()
        Me.SetSortByLabel()
        Me.SetExcelButton()
        Me.SetImportButton()
        Me.SetNewButton()
        Me.SetPDFButton()
        Me.SetResetButton()
        Me.SetSearchButton()
        Me.SetWordButton()
        Me.SetActionsButton()
        Me.SetFilterButton()
        Me.SetFiltersButton()

        ' Show or hide the AltRow row of the table, based on preference.

        Dim altRowHidden As Boolean = True
        Dim recControls() As JobOpeningsTableControlRow = Me.GetRecordControls()

        ' altRowHidden never changes. So only row 0, when it has an alt row, starts expanded with
        ' the first icon set; every other row is collapsed with the "2" icon set.
        For index = 0 To recControls.Length - 1
            Dim row As System.Web.UI.Control = MiscUtils.FindControlRecursively(recControls(index), "JobOpeningsTableControlAltRow")
            If (row IsNot Nothing) Then
                If altRowHidden AndAlso index = 0 Then
                    row.Visible = True
                    recControls(index).ExpandRowButton.ImageUrl = "~/Images/icon_expandcollapserow.gif"
                    recControls(index).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
                    recControls(index).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
                Else
                    row.Visible = False
                    recControls(index).ExpandRowButton.ImageUrl = "~/Images/icon_expandcollapserow2.gif"
                    recControls(index).ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
                    recControls(index).ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
                End If
            End If
        Next
        ' Call PopulateControls on all formula controls
        Me.SetFormulaControls()
        Me.SetFiltersButton()
    End Sub

        ' SetFormulaControls function handles formula controls that are not part of the
        ' JobOpeningsTableControlRow control and will be handled in this function rather than
        ' in SetControlsValue function.
    Public Overridable Sub SetFormulaControls()
        ' Place holder
    End Sub

    
    
    Public Sub PreFetchForeignKeyValues()
    
        If IsNothing(Me.DataSource) Then
            Return
        End If
        Me.Page.PregetDfkaRecords(BaseJobOpeningsTable.DepartmentID, Me.DataSource)
        Me.Page.PregetDfkaRecords(BaseJobOpeningsTable.JobPosition, Me.DataSource)
    End Sub

 

    Public Overridable Sub RegisterPostback()
    
        ' The export handlers write a file into the response. A partial (asynchronous) postback
        ' cannot deliver a download, so these three buttons are registered for full postbacks.
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "ExcelButton"))
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "PDFButton"))
        Page.RegisterPostBackTrigger(MiscUtils.FindControlRecursively(Me, "WordButton"))
    End Sub

    ' Overload for EvaluateFormula.
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                        ByVal dataSourceForEvaluate As BaseRecord, _
                        ByVal format As String, _
                        ByVal variables As IDictionary(Of String, Object), _
                        ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        Dim value As Object
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        ' A reused evaluator is cleared so variables from an earlier call do not carry over.
        e.Variables.Clear()
        
        If (Not variables Is Nothing) Then
            Dim key As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While (key.MoveNext)
                e.Variables.Add(key.Current.Key, key.Current.Value)
            End While
        End If

        e.DataSource = dataSourceForEvaluate
        e.CallingControl = Me

        value = e.Evaluate(formula)
        If (value Is Nothing) Then
            Return ""
        End If

        If (Not String.IsNullOrEmpty(format)) Then
            ' The format is applied only when the formula does not call Format( itself, so a value
            ' is never formatted twice.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If

        Return value.ToString
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                        ByVal dataSourceForEvaluate As BaseRecord, _
                        ByVal format As String, _
                        ByVal variables As IDictionary(Of String, Object), _
                        ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    ' Overload for EvaluateFormula that defaults includeDS to True
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                            ByVal dataSourceForEvaluate As BaseRecord, _
                            ByVal format As String, _
                            ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    ' Overload for EvaluateFormula that defaults variables to Nothing
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                ByVal dataSourceForEvaluate As BaseRecord, _
                                ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    ' Overload for EvaluateFormula that allows the caller to cache a FormulaEvaluator for greater efficiency
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                ByVal dataSourceForEvaluate As BaseRecord, _
                                ByVal variables As IDictionary(Of String, Object), _
                                ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    ' Overload for EvaluateFormula that defaults format and variables to Nothing
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    ' Overload for EvaluateFormula that defaults includeDS to True
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    ' Overload for EvaluateFormula that defaults format, variables and includeDS to their default values
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ' Reset the filters, search criteria and sort order
    Public Overridable Sub ResetControl()
            
        Me.DepartmentIDFilter.ClearSelection()
        Me.JobPositionFilter.ClearSelection()
        Me.OrderSort.ClearSelection()
        Me.OpenDateFromFilter.Text = ""
        Me.OpenDateToFilter.Text = ""
        Me.SearchText.Text = ""
        ' Reset is called before the order is replaced, so CurrentSortOrder must already be set.
        ' Control_Init always sets it.
        Me.CurrentSortOrder.Reset()
        If Me.InSession(Me, "Order_By") Then
            Me.CurrentSortOrder = OrderBy.FromXmlString(CStr(Me.GetFromSession(Me, "Order_By", Nothing)))
        Else
            Me.CurrentSortOrder = New OrderBy(True, False)
        End If
        
        Me.PageIndex = 0
    End Sub

    ' Reset the current page index.
    
    Public Overridable Sub ResetPageControl()
        Me.PageIndex = 0

    End Sub

    ' Bind pagination controls (buttons and labels) to the number of pages of data.
    Protected Overridable Sub BindPaginationControls()
        ' Setup the pagination controls.

        If (DbUtils.GetCreatedRecords(Me.DataSource).Length > 0) Then
            ' "0" is shown when the page has no records.
            Me.Pagination.CurrentPage.Text = (Me.PageIndex + 1).ToString()
        Else
            Me.Pagination.CurrentPage.Text = "0"
        End If
        Me.Pagination.PageSize.Text = Me.PageSize.ToString
        
        Me.Pagination.FirstPage.Enabled = Not (PageIndex = 0)
        ' A negative _TotalPages means the count has not been computed. Last stays enabled rather
        ' than reading TotalPages, whose getter would run a count query. Zero means the count ran
        ' and found nothing, so Last is disabled.
        If Me._TotalPages < 0 Then
            Me.Pagination.LastPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.LastPage.Enabled = False
        Else
            ' This branch runs only when _TotalPages is already positive, so reading TotalPages
            ' here never queries. For 3 pages, PageIndex 2 disables Last and Next.
            Me.Pagination.LastPage.Enabled = Not (PageIndex = TotalPages - 1)
        End If
        
        If _TotalPages < 0 Then
            Me.Pagination.NextPage.Enabled = True
        ElseIf Me._TotalPages = 0 Then
            Me.Pagination.NextPage.Enabled = False
        Else
            Me.Pagination.NextPage.Enabled = Not (PageIndex = TotalPages - 1)
        End If

        Me.Pagination.PreviousPage.Enabled = Not (PageIndex = 0)
        
        
    End Sub
    
    

    ' Save all the data from the current row onto the database.
    Public Overridable Sub SaveData()
        
        
        Dim recCtl As JobOpeningsTableControlRow ' Get each row from the table and save it.
        For Each recCtl In Me.GetRecordControls()
            ' Queued deletes run first. Visible rows are saved. Hidden rows that are not queued,
            ' such as new rows removed before saving, are neither saved nor deleted.
            If Me.InDeletedRecordIds(recCtl) Then
                ' Delete any pending deletes and don't save any of the 
                ' records marked for deletion.
                recCtl.Delete()
            ElseIf recCtl.Visible Then
                ' Save the record if not marked for deletion and visible.
                recCtl.SaveData()
            End If
        Next

        ' Note that the record has been updated in the database.
        Me.DataChanged = True
        ' ResetData makes the next PreRender reload from the database. It also stops AddNewRecords
        ' from carrying over rows that were just saved.
        Me.ResetData = True

        ' Set IsNewRecord to false for all records after save is complete.
        For Each recCtl In Me.GetRecordControls()
            recCtl.IsNewRecord = False
        Next
        ' Reset the deleted record id list back to empty.
        Me.DeletedRecordIds = Nothing
    
    End Sub
    
    ' Create a join filter to be used for the distinct Ids query or GetRecords query.
    Public Overridable Function CreateCompoundJoinFilter() As CompoundFilter
        Dim joinFilter As New CompoundFilter()

        Return joinFilter
    End Function
    
    ' Create the order by to be used for the GetRecords query.
    Public Overridable Function CreateOrderBy() As OrderBy
        ' Create the order by.
        Return Me.CurrentSortOrder
    
    End Function
        
    ' This function builds the where clause based on the values selected or entered in the
    ' filter and search controls.
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Any related-table filter left on JobOpeningsTable.Instance is cleared before a new
        ' clause is built.
        JobOpeningsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        ' Create a where clause for the filter DepartmentID.
         
        If MiscUtils.IsValueSelected(Me.DepartmentIDFilter) Then
            
            Dim count2 As Integer = 0
            
            
                For Each li As ListItem In Me.DepartmentIDFilter.Items
                    If li.Selected Then
                        count2 += 1
                    End If
                Next
            
            Dim filter2 As WhereClause = New WhereClause()
        
                    For Each li As ListItem In Me.DepartmentIDFilter.Items
                        If li.Selected Then
                    
                            
                                ' A placeholder ("--ANY--" or "--PLEASE_SELECT--") is deselected
                                ' when real values are selected with it, so "All" plus department
                                ' 3 filters on 3 alone. This changes the control's own selection,
                                ' and the change persists into the rendered page. A placeholder
                                ' selected alone is left selected.
                                If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
                                    If count2 > 1 Then
                                        li.Selected = False
                                    End If
                                End If
                        End if
                        
                            
                            If li.Selected Then     
                                ' Selected values are ORed together. The resulting group is then
                                ' ANDed with the other filters.
                                filter2.iOR(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                            End If
                        
                    Next
                    wc.iAND(filter2)
        
        End If
        
        ' Create a where clause for the filter JobPosition.
         
        If MiscUtils.IsValueSelected(Me.JobPositionFilter) Then
            
            Dim count2 As Integer = 0
            
            
                For Each li As ListItem In Me.JobPositionFilter.Items
                    If li.Selected Then
                        count2 += 1
                    End If
                Next
            
            Dim filter2 As WhereClause = New WhereClause()
        
                    For Each li As ListItem In Me.JobPositionFilter.Items
                        If li.Selected Then
                    
                            
                                If li.Value = "--ANY--" OrElse li.Value = "--PLEASE_SELECT--" Then
                                    If count2 > 1 Then
                                        li.Selected = False
                                    End If
                                End If
                        End if
                        
                            
                            If li.Selected Then     
                                filter2.iOR(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, li.Value, False, False)
                            End If
                        
                    Next
                    wc.iAND(filter2)
        
        End If
        
        ' Create a where clause for the filter OpenDateFrom.
         
        If MiscUtils.IsValueSelected(Me.OpenDateFromFilter) Then
      
                
            Dim formatString As String = MiscUtils.GetSelectedValue(OpenDateFromFilter, "")
            Dim parsedValue As DateTime = DateParser.ParseDate(formatString, "O")
            ' The From date is reduced to its date part and compared from 00:00:00, so the whole
            ' first day is included. The text is built with ToShortDateString, so its format
            ' follows the current culture.
            formatString = parsedValue.ToShortDateString &  " 00:00:00"
          
            wc.iAND(JobOpeningsTable.OpenDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, formatString, False, False)
        
        End If
    
        ' Create a where clause for the filter OpenDateTo.
         
        If MiscUtils.IsValueSelected(Me.OpenDateToFilter) Then
      
                
            Dim formatString As String = MiscUtils.GetSelectedValue(OpenDateToFilter, "")
            Dim parsedValue As DateTime = DateParser.ParseDate(formatString, "O")
            ' The To date is compared up to 23:59:59 of that day, so openings on the last day are
            ' included.
            formatString = parsedValue.ToShortDateString &  " 23:59:59"
          
            wc.iAND(JobOpeningsTable.OpenDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, formatString, False, False)
        
        End If
    
        ' Create a where clause for the filter SearchText.
        ' Create the Columns list and set Where Clause for SearchText. 
         
        If MiscUtils.IsValueSelected(Me.SearchText) Then 
            ' The watermark text, or anything starting with it, means no search. The cleaned text
            ' is written back into SearchText, so the user sees it after the postback.
            If Me.SearchText.Text = BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) Then
                    Me.SearchText.Text = ""
                ElseIf Me.SearchText.Text.StartsWith(BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing)) Then
                    Me.SearchText.Text = ""
                Else
                    ' A leading "..." comes from picking a suggestion shown in the middle of a
                    ' longer value, and it is dropped.
                    If Me.SearchText.Text.StartsWith("...") Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(3, Me.SearchText.Text.Length - 3)
                    End If
                    ' A trailing "..." marks a cut suggestion. After removing it, the text is cut
                    ' back to its last whitespace to drop the partial word: "senior devel..."
                    ' becomes "senior". If no whitespace is found after position 0, the stripped
                    ' text is kept whole.
                    If Me.SearchText.Text.EndsWith("...") Then
                        Me.SearchText.Text = Me.SearchText.Text.Substring(0, Me.SearchText.Text.Length - 3)
                        Dim spaceIndex As Integer = Me.SearchText.Text.Length - 1

                        While spaceIndex > 0 AndAlso Not Char.IsWhiteSpace(Me.SearchText.Text.Chars(spaceIndex))
                            spaceIndex = spaceIndex - 1
                        End While

                        If spaceIndex > 0 Then
                            Me.SearchText.Text = Me.SearchText.Text.Substring(0, spaceIndex)
                        End If
                    End If
                End If
            Dim searchTextText As String = Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)) 
      
            If MiscUtils.IsValueSelected(Me.SearchText) Then
                'Create the fts expression. 
                 
                Dim fltExpr As WhereClause = New WhereClause()
                Dim selectColumns As New ColumnList()
                selectColumns.Add(JobOpeningsTable.JobPosition, True)
                selectColumns.Add(JobOpeningsTable.DepartmentID, True)

                For Each col as BaseColumn In selectColumns

                   ' The full-text condition is ORed across JobPosition and DepartmentID, so a hit
                   ' in either column keeps the row.
                   fltExpr.iOR(col, BaseFilter.ComparisonOperator.Contains, Utils.MiscUtils.GetSelectedValue(Me.SearchText, Me.GetFromSession(Me.SearchText)), True, False)

                Next
                wc.iAND(fltExpr)
            End If
              
        End If
      
        Return wc
    End Function 
    
    
    
    ' Create the where clause used by the auto-completion of the search box.
    Public Overridable Function CreateWhereClause(ByVal searchText as string, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch As string, ByVal AutoTypeAheadWordSeparators As string) As WhereClause	
        
        ' By default, we clear the filters based on related tables and set the JobOpeningsTable's InnerFilter to Nothing
        JobOpeningsTable.Instance.InnerFilter = Nothing
    
        Dim wc As WhereClause = New WhereClause()
        Dim fromFilter As Boolean = False
        Dim fltrValueFound As Boolean = False
        ' This overload serves the autocomplete call and reads the filter state from session, not
        ' from the controls. It uses keys built from SessionID, the stored page path and the
        ' *_Ajax names that SaveControlsToSession_Ajax writes on every Load. Date filters are
        ' normalized exactly as in the other overload.
        Dim sessionPrefix As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
        Dim filterDepartmentIDsqvalue As string = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & sessionPrefix &"DepartmentIDFilter_Ajax"))
        
        If MiscUtils.IsValueSelected(filterDepartmentIDsqvalue) Then
            fltrValueFound = True
            If Not IsNothing(filterDepartmentIDsqvalue) Then
                Dim valueArray As String() = filterDepartmentIDsqvalue.Split(","c)
                Dim valueArrayCount As Integer = 0
                Dim wcComplexFilter As WhereClause = New WhereClause()
                For Each arrayValue As String In valueArray
                    If valueArrayCount = 0 AndAlso arrayValue.ToString.Equals("") Then
                        Continue For
                    Else
                        wcComplexFilter.iOR(JobOpeningsTable.DepartmentID, BaseFilter.ComparisonOperator.EqualsTo, arrayValue, false, false)
                        valueArrayCount += 1
                    End If
                Next
                wc.iAND(wcComplexFilter)
            End If
        End If
        Dim filterJobPositionsqvalue As string = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & sessionPrefix &"JobPositionFilter_Ajax"))
        
        If MiscUtils.IsValueSelected(filterJobPositionsqvalue) Then
            fltrValueFound = True
            If Not IsNothing(filterJobPositionsqvalue) Then
                Dim valueArray As String() = filterJobPositionsqvalue.Split(","c)
                Dim valueArrayCount As Integer = 0
                Dim wcComplexFilter As WhereClause = New WhereClause()
                For Each arrayValue As String In valueArray
                    If valueArrayCount = 0 AndAlso arrayValue.ToString.Equals("") Then
                        Continue For
                    Else
                        wcComplexFilter.iOR(JobOpeningsTable.JobPosition, BaseFilter.ComparisonOperator.EqualsTo, arrayValue, false, false)
                        valueArrayCount += 1
                    End If
                Next
                wc.iAND(wcComplexFilter)
            End If
        End If
        Dim filterOpenDateFromSqlval as string = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & sessionPrefix & "OpenDateFromFilter_Ajax"))
        If MiscUtils.IsValueSelected(filterOpenDateFromSqlval) Then
            fltrValueFound = True
            
            Dim parsedValue As DateTime = DateParser.ParseDate(filterOpenDateFromSqlval, "O")
            filterOpenDateFromSqlval = parsedValue.ToShortDateString &  " 00:00:00"
          
            wc.iAND(JobOpeningsTable.OpenDate, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, filterOpenDateFromSqlval, False, False)
        End If
        Dim filterOpenDateToSqlval as string = CStr(System.Web.HttpContext.Current.Session(System.Web.HttpContext.Current.Session.SessionID & sessionPrefix & "OpenDateToFilter_Ajax"))
        If MiscUtils.IsValueSelected(filterOpenDateToSqlval) Then
            fltrValueFound = True
            
            Dim parsedValue As DateTime = DateParser.ParseDate(filterOpenDateToSqlval, "O")
            filterOpenDateToSqlval = parsedValue.ToShortDateString &  " 23:59:59"
          
            wc.iAND(JobOpeningsTable.OpenDate, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, filterOpenDateToSqlval, False, False)
        End If
        If MiscUtils.IsValueSelected(searchText) And fromSearchControl = "SearchText" Then
            Dim searchTextText As String = searchText
            If searchText.StartsWith("...") Then
                searchTextText = searchText.Substring(3, searchText.Length - 3)
            End If
            If searchTextText.EndsWith("...") Then
                searchTextText = searchTextText.Substring(0, searchTextText.Length - 3)
                Dim spaceIndex As Integer = searchTextText.Length - 1
                While spaceIndex > 0 AndAlso Not Char.IsWhiteSpace(searchTextText.Chars(spaceIndex))
                    spaceIndex = spaceIndex - 1
                End While
                If spaceIndex > 0 Then
                    searchTextText = searchTextText.Substring(0, spaceIndex)
                End If
            End If
            
            searchTextText = searchTextText.Trim
        
            If MiscUtils.IsValueSelected(searchTextText) Then
                Dim fltExpr As WhereClause = New WhereClause()
                
                ' In word-start mode each column gets two ORed conditions: STARTS_WITH on the
                ' whole value, and full-text on the separator pattern followed by the text. For
                ' "dev" the full-text term is "[^a-zA-Z0-9]dev".
                If StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring") Then
                    Dim selectColumns As New ColumnList()
                    selectColumns.Add(JobOpeningsTable.JobPosition, True)
                    selectColumns.Add(JobOpeningsTable.DepartmentID, True)

                    For Each col as BaseColumn In selectColumns

                       fltExpr.iOR(col, BaseFilter.ComparisonOperator.STARTS_WITH, searchTextText, True, False)
                       fltExpr.iOR(col, BaseFilter.ComparisonOperator.Contains, AutoTypeAheadWordSeparators & searchTextText, True, False)

                    Next
                Else
                    Dim selectColumns As New ColumnList()
                    selectColumns.Add(JobOpeningsTable.JobPosition, True)
                    selectColumns.Add(JobOpeningsTable.DepartmentID, True)

                    For Each col as BaseColumn In selectColumns

                       fltExpr.iOR(col, BaseFilter.ComparisonOperator.Contains, searchTextText, True, False)

                    Next    
                End If 
            
                wc.iAND(fltExpr)
            End If
        End If
                                                            
        Return wc
    End Function

        Public Overridable Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
    
    Dim wordsList As New ArrayList()
    
    ' get the value for the columns which are part of search and maintain distinct list
    ' Call FetchData to make a pass at the database to fetch Ids based on the values in the filters.

    Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
    ' A count of 0 means the default of 10. The same number caps both the records fetched and the
    ' suggestions returned.
    If count = 0 Then
        count = 10
    End If
  
    Dim list_distinctData_AllRecords As New ArrayList

    Dim whereClause As WhereClause
    ' Change the prefixText
    
    ' In case of Auto completion on the basis of multiple words,the input text can be the last word or two words in sequence.
    ' In order to cover the above stated cases, a "fts" expression is formed.{ Filter1 = "st*" and Filter2 = "st" and Filter3= "st re" }.
    ' Using Filter1 and Filter2 we get all the records where any word starts with the input text or full text is present in a text with multiple words
    '  Using Filter3 we get all the records which has last two words equal to the input text.
    whereClause = CreateWhereClause(prefixText, "SearchText", "WordsStartingWithSearchString", "[^a-zA-Z0-9]")

    ' Call GetRecords directly to fetch values for the autocompletion list.

    
    Dim result As JobApplicationSystem.Business.JobOpeningsRecord() = JobOpeningsTable.GetRecords(joinFilter, whereClause, Nothing, 0, count, count)  
  
    Dim record As JobApplicationSystem.Business.JobOpeningsRecord = Nothing

    Dim data As String = ""
    
        For Each record In result
            ' limit the number of results
            If (wordsList.Count >= count) Then
                Exit For
            End If
            
            data = record.Format(JobOpeningsTable.JobPosition)
                
            If Not data Is Nothing Then
                    
                Dim prefixTextInFullTextColumn As String = prefixText
                If JobOpeningsTable.JobPosition.IsFullTextSearchable Then
                    Dim exp As New FullTextExpression()
                    ' For a full-text column, the term matched is whatever GetFirstNonExcludedTerm
                    ' returns from the typed text. An empty result skips the column for this
                    ' record.
                    prefixTextInFullTextColumn = exp.GetFirstNonExcludedTerm(prefixTextInFullTextColumn)
                End If
                    
                If Not String.IsNullOrEmpty(prefixTextInFullTextColumn) AndAlso DirectCast(data, String).ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixTextInFullTextColumn.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                    
                        
                    ' 50 is the display window length in characters. Suggestions show the match in
                    ' the middle of the text, with words found at separator boundaries.
                    Dim isAdded As Boolean = FormatSuggestions(prefixTextInFullTextColumn, data, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", wordsList, JobOpeningsTable.JobPosition.IsFullTextSearchable)
                        
                    If isAdded Then
                        Continue For
                    End If
                    
                End If
                    
            End If
            
            data = record.Format(JobOpeningsTable.DepartmentID)
                
            If Not data Is Nothing Then
                    
                Dim prefixTextInFullTextColumn As String = prefixText
                If JobOpeningsTable.DepartmentID.IsFullTextSearchable Then
                    Dim exp As New FullTextExpression()
                    prefixTextInFullTextColumn = exp.GetFirstNonExcludedTerm(prefixTextInFullTextColumn)
                End If
                    
                If Not String.IsNullOrEmpty(prefixTextInFullTextColumn) AndAlso DirectCast(data, String).ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).Contains(prefixTextInFullTextColumn.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) Then
                    
                        
                    Dim isAdded As Boolean = FormatSuggestions(prefixTextInFullTextColumn, data, 50, "InMiddleOfMatchedString", "WordsStartingWithSearchString", "[^a-zA-Z0-9]", wordsList, JobOpeningsTable.DepartmentID.IsFullTextSearchable)
                        
                    If isAdded Then
                    
                    End If
                    
                End If
                    
            End If
                
        Next
        
        ' Suggestions are returned sorted alphabetically, not in database order.
        wordsList.Sort()
        
        ' convert arrayList to array of strings
        Dim wordsArray(wordsList.Count - 1) As String
    
        ' When no suggestion was found, the array above is declared with an upper bound of -1. It
        ' is therefore empty, and an empty array is returned.
        Array.Copy(wordsList.ToArray(), wordsArray, wordsList.Count)
    
        Return wordsArray
        
    End Function
    
    
        
     ' Utility function used to format the strings depending on the AutoTypeAheadDisplayFoundText and AutoTypeAheadDisplayFoundText properties. 
    Public Overridable Function FormatSuggestions(prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList as ArrayList) As Boolean
        Return Me.FormatSuggestions(prefixText,resultItem,columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    Public Overridable Function FormatSuggestions(prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList as ArrayList, ByVal stripHTML as Boolean) As Boolean
            ' if stripHTML is true, strip the HTML tags from the input
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
        
            Dim k as Integer
        
            ' The comparison is case-insensitive under the current thread culture, the same
            ' culture the caller used for its Contains test.
            Dim startPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).indexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim itemToAdd As String = ""
            Dim foundWordsStartingWithPrefixText As Boolean = False
            Dim retVal As Boolean = False
            
            ' When the match is not at position 0, word-start mode looks for a separator followed
            ' by the prefix. With "[^a-zA-Z0-9]" and "dev", "Senior Developer" matches " Dev" at
            ' 6, and startPosition then points at the separator, not the word. prefixText is
            ' escaped before it is inserted into the pattern, so it is matched as literal text.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startPosition <> 0 Then
                
                ' Regular expression to find words starting with the prefix text.
                Dim regEx As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                
                If  regEx.IsMatch(resultItem) Then
                    startPosition = regEx.Match(resultItem).Index
                    foundWordsStartingWithPrefixText = True
                End if

                
                ' If the first occurrence of prefixText is within a word, find the next word starting with prefixText
                If startPosition >= 0 AndAlso Not resultItem(startPosition).ToString() = " " Then
                    Dim regEx2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                        
                    If  regEx2.IsMatch(resultItem) Then
                        startPosition = regEx2.Match(resultItem).Index
                        foundWordsStartingWithPrefixText = True
                    End if                   
                End If
            End If
            
            
            ' Items are formatted only when the match is at the start, a word start was found, or
            ' the mode is "anywhereinstring". Any other item returns False and adds nothing.
            If startPosition = 0 Or foundWordsStartingWithPrefixText Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' Cases for displaying the complete word: 
                ' Display in the middle of word Depending on the autoTypeAheadSearch,If it is "anywhereinstring", we display a complete word 
                ' even if the prefix Text matches with the middle of the word. We find the previous space and the next space to find the boundaries of the word. 
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' Display at beginning of matched string: we find a complete word if the prefix text does not occur at the beginning.
                    ' Previous word is searched in the forward expression. 
                    
                    Dim regEx As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText) , System.Text.RegularExpressions.RegexOptions.IgnoreCase)                  
                    If  StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regEx.IsMatch(resultItem) Then
                        startPosition = regEx.Match(resultItem).Index
                        foundWordsStartingWithPrefixText = True
                    End if
                    If  (Len(resultItem) - startPosition) <= columnLength Then 
                        If startPosition = 0 Then 
                            itemToAdd = resultItem
                        Else
                            itemToAdd = resultItem.Substring(startPosition) 
                        End If
                    Else
                        
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition, startPosition + columnLength, StringUtils.Direction.Forward)
                        
                    End If
                        
                Else
                    ' In this mode a long item is cut to a window around the match. k is half the
                    ' column length; for 50 it is 25, and for 51 CInt(25.5) rounds to even, giving
                    ' 26.
                    If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                        ' Display in the middle of the matched String:we show the text such that prefix text occurs in the middle. Previous words are searched in 
                        ' backward expression. 
                        ' Subtract the search string from the total column length and divide it by 2 to display characters before and after the search string
                        
                        k = CInt(columnLength/2)
                        ' Display the entire item name if it is shorter than the column length
                        If Len(resultItem) <= columnLength Then 
                            itemToAdd = resultItem
                        Else
                            ' Take a 120-character item with columnLength 50. A match at 110
                            ' leaves fewer than 25 characters after it, so the last 50 characters
                            ' are shown. A match at 10 lies within the first 25, so the first 50
                            ' are shown. A match at 60 gives a window from 35 to 85.
                            ' GetSubstringWithWholeWords then adjusts the bounds to whole words.
                            If startPosition + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - startPosition < k Then
                                ' Display as many characters to the left of the end of the item name as possible
                                
                                itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) -1 - columnLength, Len(resultItem) -1 , StringUtils.Direction.Backward)
                                
                            Else
                                If startPosition <= k Then
                                    ' Display as many characters to the right of the beginning of the item name as possible
                                    
                                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                                    
                                Else
                                    ' Display half of the column length to the left and half to the right of the matched string
                                    
                                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - k, startPosition - k + columnLength, StringUtils.Direction.Both)
                                    
                                End If
                            End If
                        End If
                        
                        
                    Else
                        ' Display at the end of the name       
                        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then  
                            ' For "atendofmatchedstring", the cut extends to the next whitespace
                            ' after the match, or to the end of the item. Text longer than the
                            ' column length is taken backward from that point.
                            Dim regEx As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startPosition, 0), StringComparison.CurrentCultureIgnoreCase)
                            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startPosition + 1) Else endOfMatch = startPosition + 1
                            If regEx.IsMatch(resultItem,endOfMatch) Then 
                                startPosition = regEx.Match(resultItem, endOfMatch).Index
                            Else
                                startPosition = resultItem.Length
                            End if         
                                    
                            If startPosition > Len(resultItem) Then
                                startPosition = Len(resultItem)
                            End If
                            
                            If startPosition <= columnLength Then
                                itemToAdd = resultItem.Substring(0,startPosition)
                            Else
                                itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - columnLength, startPosition,StringUtils.Direction.Backward)
                            End If
                        End If 
                    End If
                End If
            
                
                ' Trimming to whole words can push the match out of the window. An item that no
                ' longer contains the prefix is rejected, so every suggestion shows the typed
                ' text.
                k = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' If the prefix is not present in the item then skip this item
                If k < 0 Then
                    Return False 
                End If
                
                ' Strip anything from a newline
                Dim regEx2 As New System.Text.RegularExpressions.Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Only the line holding the match is kept. The first regex cuts at the first line
                ' break after k. The right-to-left regex then searches leftward from k for the
                ' nearest earlier break, and everything up to and including that break is removed.
                ' For "One\r\nSenior Dev role\r\nMore" and "dev", the result is "Senior Dev role".
                ' The first cut lies after k, so k is still valid for the second search.
                Dim m as Integer = -1
                If regEx2.IsMatch(itemToAdd, k) Then 
                    m = regEx2.Match(itemToAdd, k).Index
                End If
                If m > -1 Then
                    itemToAdd = itemToAdd.Substring(0, m)
                End If
                
                ' Strip anything before a newline
                Dim regEx3 As New System.Text.RegularExpressions.Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim i2 as Integer = -1
                If regEx3.IsMatch(itemToAdd, k) Then 
                    i2 = regEx3.Match(itemToAdd, k).Index
                End If
                If i2 > -1 Then
                    itemToAdd = itemToAdd.Substring(Ctype(i2 + regEx3.Match(itemToAdd, k).Length, Integer))
                End If
                
                ' Empty results and duplicates are not added. The return value is True only when
                ' something was actually added; the caller uses that to skip the next column for
                ' the same record.
                If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    retVal = True
                End If

            End If
            
            Return retVal
        
    End Function

    ' Retrieve the page size from the pagesize control.
    Protected Overridable Sub GetPageSize()
        
        If Not Me.Pagination.PageSize.Text.Trim = "" Then
            Try
              
            Catch ex As Exception
                ' Handle invalid page size values.
            End Try
        End If
    End Sub

    ' Appends new empty records to the list of data records returned from the database.
    ' To setup new rows for input, first the database records are retrieved from the
    ' database and appended with empty rows for adding a new record. The GetRecords() does
    ' the retrieval of data and bind it to the repeater control. This function is called
    ' after GetRecords and before the binding in the DataBind() method.
    Protected Overridable Sub AddNewRecords()

        Dim newRecordList As New ArrayList()
        Dim newUIDataList As New List(Of Hashtable)

        ' Loop though all the record controls and if the record control
        ' does not have a unique record id set, then create a record
        ' and add to the list.
        If Not Me.ResetData Then
            ' Unsaved new rows are rebuilt from their text boxes so typed input survives a
            ' postback that reloads data. This is skipped when ResetData is set, for example after
            ' SaveData or an immediate delete, so rows already saved are not duplicated.
            Dim repeater As System.Web.UI.WebControls.Repeater = CType(MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControlRepeater"), System.Web.UI.WebControls.Repeater)
            If repeater Is Nothing Then Return
            
            For Each repeaterItem As System.Web.UI.WebControls.RepeaterItem In repeater.Items
                ' Loop through all rows in the table, set its DataSource and call DataBind().
                Dim recControl As JobOpeningsTableControlRow = CType(repeaterItem.FindControl("JobOpeningsTableControlRow"), JobOpeningsTableControlRow)
                

                ' Hidden new rows are dropped. DeleteSelectedRecords hides new rows without
                ' queuing an id, so hiding is the only way such a row is removed. Only non-empty
                ' text boxes are parsed; empty ones leave the field unset.
                If recControl.Visible AndAlso recControl.IsNewRecord() Then
 
                    Dim rec As JobOpeningsRecord = New JobOpeningsRecord()

                    If recControl.DepartmentID.Text <> "" Then
                        rec.Parse(recControl.DepartmentID.Text, JobOpeningsTable.DepartmentID)
                    End If
                    
                    If recControl.Description.Text <> "" Then
                        rec.Parse(recControl.Description.Text, JobOpeningsTable.Description)
                    End If
                    
                    If recControl.ExpirationDate.Text <> "" Then
                        rec.Parse(recControl.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
                    End If
                    
                    If recControl.JobPosition.Text <> "" Then
                        rec.Parse(recControl.JobPosition.Text, JobOpeningsTable.JobPosition)
                    End If
                    
                    If recControl.OpenDate.Text <> "" Then
                        rec.Parse(recControl.OpenDate.Text, JobOpeningsTable.OpenDate)
                    End If
 
                    newUIDataList.Add(recControl.PreservedUIData())
                    newRecordList.Add(rec)
                End If
            Next
        End If

        ' Add any new record to the list.
        Dim index As Integer = 0
        
        ' Each blank record is inserted at position 0. The resulting order is: blank rows, then
        ' the carried-over unsaved rows, then the database rows. UIData receives a matching empty
        ' Hashtable per blank row, so DataBind can pair DataSource(i) with UIData(i) by index.
        For index = 1 To Me.AddNewRecord
            newRecordList.Insert(0, New JobOpeningsRecord())
            newUIDataList.Insert(0, New System.Collections.Hashtable())
        Next
        ' The counter is cleared so the same blank rows are not added again on the next bind.
        Me.AddNewRecord = 0

        ' Finally, add any new records to the DataSource.
        If newRecordList.Count > 0 Then
            ' DataSource must already be set here. LoadData assigns it on every path before
            ' calling this.
            Dim finalList As New ArrayList(Me.DataSource)
            finalList.InsertRange(0, newRecordList)

            Me.DataSource = DirectCast(finalList.ToArray(GetType(JobOpeningsRecord)), JobOpeningsRecord())
        End If

        ' Add the existing UI data if necessary.
        If newUIDataList.Count > 0 Then
            Me.UIData.InsertRange(0, newUIDataList)
        End If

    End Sub

    ' Get the rows that need to be deleted from the table.
    ' The DeletedRecordIds property stores the row ids for 
    ' the rows to be deleted on Save.
    Public Sub AddToDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow)
        ' New rows have no database row, so there is nothing to queue.
        If rec.IsNewRecord() Then
            Return
        End If

        If Not Me.DeletedRecordIds Is Nothing AndAlso Me.DeletedRecordIds.Trim <> "" Then
            Me.DeletedRecordIds &= ","
        End If

        ' Each id is wrapped in brackets and joined with commas, for example "[12],[15]".
        ' InDeletedRecordIds looks for the bracketed form, so a search for "[1]" cannot match
        ' inside "[12]". Keep the brackets if the format changes.
        Me.DeletedRecordIds &= "[" & rec.RecordUniqueId & "]"
    End Sub
    
    ' Checks to see if the row is marked for deletion
    Protected Overridable Function InDeletedRecordIds(ByVal rec As JobOpeningsTableControlRow) As Boolean

        If Me.DeletedRecordIds Is Nothing OrElse Me.DeletedRecordIds.Trim = "" Then
            Return False
        End If

        ' This is a substring test on the bracketed id; see AddToDeletedRecordIds.
        Return Me.DeletedRecordIds.IndexOf("[" & rec.RecordUniqueId & "]") >= 0
    End Function


    ' Property to get/set the row ids marked for deletion. They are stored in ViewState.
    Public Property DeletedRecordIds() As String
        Get
            Return Me._DeletedRecordIds
        End Get
        Set(value As String)
            Me._DeletedRecordIds = value
        End Set
    End Property

        
    ' Setup the filter, search events, and other functionality for each UI control.
    
    Public Overridable Sub SetDepartmentIDLabel1()
    End Sub
            
    Public Overridable Sub SetJobPositionLabel1()
    End Sub
            
    Public Overridable Sub SetOpenDateLabel1()
    End Sub
       
    Public Overridable Sub SetOrderSort()
        ' Populate the Order By list with the selected value.
        Me.PopulateOrderSort(Utils.MiscUtils.GetSelectedValue(Me.OrderSort, Me.GetFromSession(Me.OrderSort)), 500)
    End Sub
    
    Public Overridable Sub SetDepartmentIDFilter()
        Dim selectedValuesList As New ArrayList
        Dim selectedValues As String = Nothing
        If Me.InSession(Me.DepartmentIDFilter)
            selectedValues = CStr(Me.GetFromSession(Me.DepartmentIDFilter))
        End If
        If Not selectedValues Is Nothing Then
            Dim selectedValuesArray As String() = selectedValues.Split(","c)
            For Each value As String In selectedValuesArray
                selectedValuesList.Add(value)
            Next
        End If

        Me.PopulateDepartmentIDFilter(Utils.MiscUtils.GetSelectedValueList(Me.DepartmentIDFilter, selectedValuesList), 500)
                        
        Dim redirectUrl As String
        redirectUrl = ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
        ' The onClick script below opens the quick-select popup. It passes encrypted field names
        ' and "--ANY--" as the empty value, and it returns false so the click does not post back.
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", true)
        
        ' Hook up this field to Quick Pick
        DepartmentIDFilter.Attributes("onClick") = "initializePopupPage(this, '" + redirectUrl & "?Target=" & Me.DepartmentIDFilter.ClientID & "&DFKA=" & Page.Encrypt("Name",True) & "&IndexField=" & Page.Encrypt("ID",True) & "&EmptyValue=" & Page.Encrypt("--ANY--",True) & "&EmptyDisplayText=" & Page.Encrypt( Page.GetResourceValue("Txt:All"),True) & "&RedirectStyle=" & Page.Encrypt( "Popup",True) & "', " & Convert.ToString(Me.DepartmentIDFilter.AutoPostBack).ToLower & ", event); return false;"
    End Sub
    
    Public Overridable Sub SetJobPositionFilter()
        Dim selectedValuesList As New ArrayList
        Dim selectedValues As String = Nothing
        If Me.InSession(Me.JobPositionFilter)
            selectedValues = CStr(Me.GetFromSession(Me.JobPositionFilter))
        End If
        If Not selectedValues Is Nothing Then
            Dim selectedValuesArray As String() = selectedValues.Split(","c)
            For Each value As String In selectedValuesArray
                selectedValuesList.Add(value)
            Next
        End If

        Me.PopulateJobPositionFilter(Utils.MiscUtils.GetSelectedValueList(Me.JobPositionFilter, selectedValuesList), 500)
                        
        Dim redirectUrl As String
        redirectUrl = ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", true)
        
        ' Hook up this field to Quick Pick
        JobPositionFilter.Attributes("onClick") = "initializePopupPage(this, '" + redirectUrl & "?Target=" & Me.JobPositionFilter.ClientID & "&DFKA=" & Page.Encrypt("Title",True) & "&IndexField=" & Page.Encrypt("ID",True) & "&EmptyValue=" & Page.Encrypt("--ANY--",True) & "&EmptyDisplayText=" & Page.Encrypt( Page.GetResourceValue("Txt:All"),True) & "&RedirectStyle=" & Page.Encrypt( "Popup",True) & "', " & Convert.ToString(Me.JobPositionFilter.AutoPostBack).ToLower & ", event); return false;"
    End Sub
    
    Public Overridable Sub SetSearchText()
       
        ' add the watermark to the search text
        Me.SearchText.Attributes.Add("onfocus", "if(this.value=='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "') {this.value='';this.className='Search_Input';}")

        ' The watermark text is placed inside single-quoted script literals, so the resource text
        ' must not contain a single quote.
        Me.SearchText.Attributes.Add("onblur", "if(this.value=='') {this.value='" + BaseClasses.Resources.AppResources.GetResourceValue("Txt:SearchForEllipsis", Nothing) + "';this.className='Search_InputHint';}")
        
    End Sub
    
    Public Overridable Sub SetSortByLabel()
    End Sub
    
    ' Functions to set the values of Dropdown controls.
    
    
    Protected Overridable Sub PopulateOrderSort(ByVal selectedValue As String, ByVal maxItems as Integer)
        Me.OrderSort.Items.Clear()
        
        ' Add the special nodes

        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("{Txt:PleaseSelect}"), "--PLEASE_SELECT--"))
        ' Each value is "<column name> Asc" or "<column name> Desc".
        ' OrderSort_SelectedIndexChanged splits on the space, so the name part must match a
        ' JobOpeningsTable column Name.
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Department {Txt:Ascending}"), "DepartmentID Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Department {Txt:Descending}"), "DepartmentID Desc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Expiration Date {Txt:Ascending}"), "ExpirationDate Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Expiration Date {Txt:Descending}"), "ExpirationDate Desc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Job Position {Txt:Ascending}"), "JobPosition Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Job Position {Txt:Descending}"), "JobPosition Desc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Open Date {Txt:Ascending}"), "OpenDate Asc"))
        Me.OrderSort.Items.Add(New ListItem(Page.ExpandResourceValue("Open Date {Txt:Descending}"), "OpenDate Desc"))

    Try
        ' A value that is no longer in the list is ignored, and the check below clears it.
        Utils.MiscUtils.SetSelectedValue(OrderSort, selectedValue)
        Catch ex As Exception
    End Try
        ' If the selected value is not in the database then set it to null 
        If Not (Me.OrderSort.SelectedValue Is Nothing) AndAlso Me.OrderSort.Items.FindByValue(Me.OrderSort.SelectedValue) Is Nothing Then
            Me.OrderSort.SelectedValue = Nothing
        End If

    End Sub
    
    Protected Overridable Sub PopulateDepartmentIDFilter(ByVal selectedValue As ArrayList, ByVal maxItems as Integer)
        
        ' The where clause matches only the IDs already selected. The selector therefore lists the
        ' chosen departments, not every department. With nothing selected, RunQuery is False, no
        ' query runs, and only the "All" item is added.
        Dim wc As WhereClause = CreateWhereClause_DepartmentIDFilter()


        Me.DepartmentIDFilter.Items.Clear()
                
        Dim orderBy As OrderBy = New OrderBy(False, False)
        
        Const nullCaption As String = "Txt:Other"

        Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
        
        Dim nullValueCaption As String = Page.GetResourceValue(nullCaption, "JobApplicationSystem")
        Dim dataValues As DepartmentsRecord() = Nothing

        
        ' If the wc will result in non-empty record set.    
        If wc.RunQuery Then
            Dim pageSize As Integer = 0
            ' Create the filter for the DropDownList.

            Dim pageIndexval As Integer = 0
            Dim tempEvaluator As FormulaEvaluator = New FormulaEvaluator()
            Dim uniqueText As New ArrayList()
            Dim value As String, displayText As String

            ' Records are fetched in pages of maxItems (500) until a short page arrives or 500
            ' items have been added. pageSize counts added items, not rows fetched. Records
            ' without a specified ID are skipped.
            Do
            dataValues = BaseDepartmentsTable.GetRecords(wc, orderBy, pageIndexval, maxItems)
        
            Dim record As DepartmentsRecord
            For Each record In dataValues
                value = Nothing
                displayText = Nothing

                If record.ID0Specified Then
                    value = record.ID0.ToString
                    
                
                    ' Make sure that the lookup table's ID does not exceed the maximum items limit.
                    If pageSize < maxItems Then
                        
                        If Me.DepartmentIDFilter.Items.FindByValue(value) Is Nothing Then
                            Dim defaultToDisplayAs As Boolean = _
                                JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)

                            ' Configure the ListItem to display the ID and Name values in the ImageQuickSelector.
                            ' The ID value is stored as the ListItem's value. The formatted Name field
                            ' is stored as the display text.
                                                
                            If defaultToDisplayAs AndAlso BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                                displayText = BaseJobOpeningsTable.GetDFKA(record, BaseJobOpeningsTable.DepartmentID)
                            End If
                            If Not defaultToDisplayAs Or String.IsNullOrEmpty(displayText) Then
                                displayText = record.Format(BaseDepartmentsTable.Name)
                            End If
                            If displayText Is Nothing OrElse String.IsNullOrEmpty(displayText.Trim) Then
                                displayText = value
                            End If

                            If displayText Is Nothing Then displayText = ""
                            
                            displayText = displayText.Trim()

                            
                            ' Long names are cut to 50 characters plus "...". The cut text is also
                            ' the key for the duplicate check below.
                            If (displayText.Length > 50) Then
                                displayText = displayText.Substring(0, 50) & "..."
                            End If
                            

                            ' Check if the displayText already exists, append the ID value to make it unique
                            Dim foundItem As ListItem = Me.DepartmentIDFilter.Items.FindByText(displayText)
                            ' Duplicate display texts get the ID appended, cut to at most 38
                            ' characters. Two departments named "Sales" with IDs 4 and 9 become
                            ' "Sales (ID 4)" and "Sales (ID 9)". The text is remembered in
                            ' uniqueText, so a third "Sales" also gets a suffix even though the
                            ' earlier items were renamed.
                            If Not IsNothing(foundItem) Then
                                uniqueText.Add(displayText)
                                If Not String.IsNullOrEmpty(foundItem.Value) Then
                                    foundItem.Text = displayText & " (ID " & (foundItem.Value).Substring(0, Math.Min((foundItem.Value).Length, 38)) & ")"
                                End If
                            End If

                            Dim listItemToAdd As ListItem = New ListItem(displayText, value)
                            Me.DepartmentIDFilter.Items.Add(listItemToAdd)

                            ' This catches the second and later items whose text has already been
                            ' seen.
                            If uniqueText.Contains(displayText) AndAlso Not String.IsNullOrEmpty(value) Then
                                listItemToAdd.Text = displayText & " (ID " & (value).Substring(0, Math.Min(value.Length, 38)) & ")"
                            End If

                            pageSize = pageSize + 1
                        End If
                    End If
                
                End If
            Next
            pageIndexval = pageIndexval + 1
            Loop While dataValues.Length = maxItems AndAlso pageSize < maxItems
        End If

        Try
            
        Catch ex As Exception
            ' Setting the DropDownList component's SelectedValue in PopulateDropDownList may raise an
            ' exception if the data value saved in the database is invalid. Ignore the error and
            ' let the Validator catch it.
        End Try


        ' If the list is empty then add the All item.
        Me.DepartmentIDFilter.SetFieldMaxLength(50)
        If Me.DepartmentIDFilter.Items.Count = 0 Then
            Me.DepartmentIDFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If

        ' Every item is a current selection, so all are marked selected. Otherwise the next
        ' postback would read back fewer values.
        For Each contextItem As ListItem In Me.DepartmentIDFilter.Items
            contextItem.Selected = True
        Next
        
    End Sub
    
    Protected Overridable Sub PopulateJobPositionFilter(ByVal selectedValue As ArrayList, ByVal maxItems as Integer)
        
        Dim wc As WhereClause = CreateWhereClause_JobPositionFilter()


        Me.JobPositionFilter.Items.Clear()
                
        Dim orderBy As OrderBy = New OrderBy(False, False)
        
        Const nullCaption As String = "Txt:Other"

        Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
        
        Dim nullValueCaption As String = Page.GetResourceValue(nullCaption, "JobApplicationSystem")
        Dim dataValues As PositionsRecord() = Nothing

        
        ' If the wc will result in non-empty record set.    
        If wc.RunQuery Then
            Dim pageSize As Integer = 0
            ' Create the filter for the DropDownList.

            Dim pageIndexval As Integer = 0
            Dim tempEvaluator As FormulaEvaluator = New FormulaEvaluator()
            Dim uniqueText As New ArrayList()
            Dim value As String, displayText As String

            Do
            dataValues = BasePositionsTable.GetRecords(wc, orderBy, pageIndexval, maxItems)
        
            Dim record As PositionsRecord
            For Each record In dataValues
                value = Nothing
                displayText = Nothing

                If record.ID0Specified Then
                    value = record.ID0.ToString
                    
                
                    ' Make sure that the lookup table's ID does not exceed the maximum items limit.
                    If pageSize < maxItems Then
                        
                        If Me.JobPositionFilter.Items.FindByValue(value) Is Nothing Then
                            Dim defaultToDisplayAs As Boolean = _
                                JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)

                            ' Configure the ListItem to display the ID and Title values in the ImageQuickSelector.
                            ' The ID value is stored as the ListItem's value. The formatted Title field
                            ' is stored as the display text.
                                                
                            If defaultToDisplayAs AndAlso BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                                displayText = BaseJobOpeningsTable.GetDFKA(record, BaseJobOpeningsTable.JobPosition)
                            End If
                            If Not defaultToDisplayAs Or String.IsNullOrEmpty(displayText) Then
                                displayText = record.Format(BasePositionsTable.Title0)
                            End If
                            If displayText Is Nothing OrElse String.IsNullOrEmpty(displayText.Trim) Then
                                displayText = value
                            End If

                            If displayText Is Nothing Then displayText = ""
                            
                            displayText = displayText.Trim()

                            
                            If (displayText.Length > 50) Then
                                displayText = displayText.Substring(0, 50) & "..."
                            End If
                            

                            ' Check if the displayText already exists, append the ID value to make it unique
                            Dim foundItem As ListItem = Me.JobPositionFilter.Items.FindByText(displayText)
                            If Not IsNothing(foundItem) Then
                                uniqueText.Add(displayText)
                                If Not String.IsNullOrEmpty(foundItem.Value) Then
                                    foundItem.Text = displayText & " (ID " & (foundItem.Value).Substring(0, Math.Min((foundItem.Value).Length, 38)) & ")"
                                End If
                            End If

                            Dim listItemToAdd As ListItem = New ListItem(displayText, value)
                            Me.JobPositionFilter.Items.Add(listItemToAdd)

                            If uniqueText.Contains(displayText) AndAlso Not String.IsNullOrEmpty(value) Then
                                listItemToAdd.Text = displayText & " (ID " & (value).Substring(0, Math.Min(value.Length, 38)) & ")"
                            End If

                            pageSize = pageSize + 1
                        End If
                    End If
                
                End If
            Next
            pageIndexval = pageIndexval + 1
            Loop While dataValues.Length = maxItems AndAlso pageSize < maxItems
        End If

        Try
            
        Catch ex As Exception
            ' Setting the DropDownList component's SelectedValue in PopulateDropDownList may raise an
            ' exception if the data value saved in the database is invalid. Ignore the error and
            ' let the Validator catch it.
        End Try


        ' If the list is empty then add the All item.
        Me.JobPositionFilter.SetFieldMaxLength(50)
        If Me.JobPositionFilter.Items.Count = 0 Then
            Me.JobPositionFilter.Items.Add(New ListItem(Page.GetResourceValue("Txt:All", "JobApplicationSystem"), "--ANY--"))
        End If

        For Each contextItem As ListItem In Me.JobPositionFilter.Items
            contextItem.Selected = True
        Next
        
    End Sub
            
    
    ' Create where clause for DepartmentIDFilter of type ImageQuickSelector in Advanced filters list for JobOpenings table.
    Public Overridable Function CreateWhereClause_DepartmentIDFilter() As WhereClause
        Dim hasFilters As Boolean = False
        Dim fromFilter as Boolean = False

        
        Dim selectedValuesList As New ArrayList
        Dim selectedValues As String = Nothing
        If Me.InSession(Me.DepartmentIDFilter)
            selectedValues = CStr(Me.GetFromSession(Me.DepartmentIDFilter))
        End If
        If Not selectedValues Is Nothing Then
            Dim selectedValuesArray As String() = selectedValues.Split(","c)
            For Each selectedValuesArrayItem As String In selectedValuesArray
                selectedValuesList.Add(selectedValuesArrayItem)
            Next
        End If

            
        selectedValuesList = Utils.MiscUtils.GetSelectedValueList(Me.DepartmentIDFilter, selectedValuesList)
        
        Dim whereClause As New WhereClause()

        
        If selectedValuesList Is Nothing OrElse selectedValuesList.Count = 0 Then
            ' An empty selection must not run a query. The caller checks RunQuery and skips the
            ' lookup.
            whereClause.RunQuery = False
        Else
            For Each filterValue As String In selectedValuesList
                whereClause.iOR(BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, filterValue)
            Next
        End If
        

        ' By default assume that the created where clause is applied to the JobOpeningsTable table directly 
        ' or via optimized or full innerjoin to a related table.

        Return whereClause
    End Function
    
    ' Create where clause for JobPositionFilter of type ImageQuickSelector in Advanced filters list for JobOpenings table.
    Public Overridable Function CreateWhereClause_JobPositionFilter() As WhereClause
        Dim hasFilters As Boolean = False
        Dim fromFilter as Boolean = False
        
        Dim selectedValuesList As New ArrayList
        Dim selectedValues As String = Nothing
        If Me.InSession(Me.JobPositionFilter)
            selectedValues = CStr(Me.GetFromSession(Me.JobPositionFilter))
        End If
        If Not selectedValues Is Nothing Then
            Dim selectedValuesArray As String() = selectedValues.Split(","c)
            For Each selectedValuesArrayItem As String In selectedValuesArray
                selectedValuesList.Add(selectedValuesArrayItem)
            Next
        End If

            
        selectedValuesList = Utils.MiscUtils.GetSelectedValueList(Me.JobPositionFilter, selectedValuesList)
        
        Dim whereClause As New WhereClause()

        
        If selectedValuesList Is Nothing OrElse selectedValuesList.Count = 0 Then
            whereClause.RunQuery = False
        Else
            For Each filterValue As String In selectedValuesList
                whereClause.iOR(BasePositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, filterValue)
            Next
        End If
        

        ' By default assume that the created where clause is applied to the JobOpeningsTable table directly 
        ' or via optimized or full innerjoin to a related table.

        Return whereClause
    End Function
    


#End Region

#Region "Helper Properties"

        
     Public Property TotalRecords() _
         As Integer    
        Get
            If Me._TotalRecords < 0 Then
                Me._TotalRecords = JobOpeningsTable.GetRecordCount(CreateCompoundJoinFilter(), CreateWhereClause())
            End If
            Return Me._TotalRecords
        
        End Get
        Set (Value As Integer)
            ' A PageSize of 0 or less leaves TotalPages unchanged. Otherwise 45 records at
            ' PageSize 10 give Ceiling(4.5) = 5 pages.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            
            Me._TotalRecords = Value
        End Set
    End Property

    Public Property TotalPages() _
    As Integer
        Get
            ' Reading TotalPages can trigger the TotalRecords count query when neither value has
            ' been computed yet.
            If Me._TotalPages < 0 Then
                Me.TotalPages = CInt(Math.Ceiling(Me.TotalRecords / Me.PageSize))
            End If
            Return Me._TotalPages
        End Get
        Set
            Me._TotalPages = Value
        End Set
    End Property

    Public Property DisplayLastPage() _
        As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set
            Me._DisplayLastPage = Value
        End Set
    End Property

    ' Store the order by in the view state
    Public Property CurrentSortOrder() As OrderBy
        Get
            Return Me._CurrentSortOrder
        End Get
        Set
            Me._CurrentSortOrder = Value
        End Set
    End Property

    Public Shadows Property DataSource() As JobOpeningsRecord()
        Get
            Return CType(Me._DataSource, JobOpeningsRecord())
        End Get
        Set
            Me._DataSource = Value
        End Set
    End Property

    ' Helper properties to access UI controls in the Record UserControls
    Public ReadOnly Property ActionsButton() As IThemeButtonWithArrow 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ActionsButton"), IThemeButtonWithArrow)
        End Get
    End Property       
    Public ReadOnly Property DepartmentIDFilter() As QuickSelector 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "DepartmentIDFilter"), QuickSelector)
             End Get
    End Property       
    Public ReadOnly Property DepartmentIDLabel1() As System.Web.UI.WebControls.Literal 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property       
    Public ReadOnly Property ExcelButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ExcelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property FilterButton() As IThemeButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FilterButton"), IThemeButton)
        End Get
    End Property       
    Public ReadOnly Property FiltersButton() As IThemeButtonWithArrow 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        End Get
    End Property       
    Public ReadOnly Property ImportButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ImportButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property JobPositionFilter() As QuickSelector 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "JobPositionFilter"), QuickSelector)
             End Get
    End Property       
    Public ReadOnly Property JobPositionLabel1() As System.Web.UI.WebControls.Literal 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "JobPositionLabel1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property       
    Public ReadOnly Property NewButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "NewButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property OpenDateFromFilter() As System.Web.UI.WebControls.TextBox 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OpenDateFromFilter"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property       
    Public ReadOnly Property OpenDateLabel1() As System.Web.UI.WebControls.Literal 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OpenDateLabel1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property       
    Public ReadOnly Property OpenDateToFilter() As System.Web.UI.WebControls.TextBox 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OpenDateToFilter"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property       
    Public ReadOnly Property OrderSort() As System.Web.UI.WebControls.DropDownList 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "OrderSort"), System.Web.UI.WebControls.DropDownList)
             End Get
    End Property       
    Public ReadOnly Property Pagination() As IPaginationModern 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Pagination"), IPaginationModern)
             End Get
    End Property       
    Public ReadOnly Property PDFButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PDFButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property ResetButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ResetButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property SearchButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SearchButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
    Public ReadOnly Property SearchText() As System.Web.UI.WebControls.TextBox 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SearchText"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property       
    Public ReadOnly Property SortByLabel() As System.Web.UI.WebControls.Label 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SortByLabel"), System.Web.UI.WebControls.Label)
        End Get
    End Property       
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property       
    Public ReadOnly Property WordButton() As System.Web.UI.WebControls.ImageButton 
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "WordButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property       
       
#End Region

#Region "Helper Functions"
    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, _
        bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, _
        bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, _
        bEncrypt As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
              ' A URL containing "{" needs a selected record to fill its placeholders.
              ' GetSelectedRecordControl returns Nothing unless overridden, so such a URL throws
              ' here unless a subclass supplies the selection.
              If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As JobOpeningsRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return url
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, _
        bEncrypt As Boolean, includeSession As Boolean) As String
        Dim needToProcess As Boolean = AreAnyUrlParametersForMe(url, arg)
        If (needToProcess) Then
            Dim recCtl As JobOpeningsTableControlRow = Me.GetSelectedRecordControl()
              If recCtl Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
            End If
            Dim rec As JobOpeningsRecord = Nothing
            If recCtl IsNot Nothing Then
                rec = recCtl.GetRecord()
            End If
            ' includeSession True uses the four-argument overload; False passes the flag on
            ' explicitly.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                 Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
            End If
        End If
        Return url
    End Function

    Public Overridable Function GetSelectedRecordControl() As JobOpeningsTableControlRow

        Return Nothing
  
    End Function

    Public Overridable Function GetSelectedRecordControls() As JobOpeningsTableControlRow()

        Return CType(New ArrayList().ToArray(GetType(JobOpeningsTableControlRow)), JobOpeningsTableControlRow())
  
    End Function

    Public Overridable Sub DeleteSelectedRecords(deferDeletion As Boolean) 
    
        Dim recList() As JobOpeningsTableControlRow = Me.GetSelectedRecordControls()
        ' GetSelectedRecordControls returns an empty array unless overridden. Without an override,
        ' this method always throws the no-selection message.
        If recList.Length = 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        
        Dim recCtl As JobOpeningsTableControlRow
        For Each recCtl In recList
            If deferDeletion Then
                ' A deferred delete only queues existing rows and hides them; SaveData performs
                ' the delete later. New rows have no database row, so they are just hidden, and
                ' SaveData skips hidden rows.
                If Not recCtl.IsNewRecord Then
                
                    Me.AddToDeletedRecordIds(recCtl)
                    
                End If
                ' Hiding the row keeps it out of AddNewRecords and SaveData.
                recCtl.Visible = False
                
            Else
                
                recCtl.Delete()
                
                ' Tell the page that record or records have been deleted.
                Me.DataChanged = True
                Me.ResetData = True
            End If
        Next
    End Sub
    
    Public Overridable Function GetRecordControls() As JobOpeningsTableControlRow()
        Dim recList As New List(Of JobOpeningsTableControlRow)()
        Dim recCtl As JobOpeningsTableControlRow
        For Each recCtl In MiscUtils.FindControlsRecursively(Me, "JobOpeningsTableControlRow")
            recList.Add(DirectCast(recCtl, JobOpeningsTableControlRow))
        Next
        Return recList.ToArray()
    End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region


    

    Public Overridable Sub SetExcelButton()
        
    End Sub

   ' Set up the popup for ImportButton
    Public Overridable Sub SetImportButton()
        ImportButton.PostBackUrl = "../Shared/SelectFileToImport.aspx?TableName=JobOpenings"
        ' The popup is 700 by 500 and centered on screen. With an available height of 900, top is
        ' (900 - 500) / 2 = 200. Returning false stops the postback.
        ImportButton.Attributes("onClick") = "window.open('" & Page.EncryptUrlParameter(ImportButton.PostBackUrl) & "','importWindow', 'width=700, height=500,top=' +(screen.availHeight-500)/2 + ',left=' + (screen.availWidth-700)/2+ ', resizable=yes, scrollbars=yes,modal=yes'); return false;"
    End Sub

   ' Set up the popup for NewButton
    Public Overridable Sub SetNewButton()
        Try
            Dim redirectUrl As String
            redirectUrl = "../JobOpenings/Add-JobOpenings.aspx?TabVisible=False&SaveAndNewVisible=False"
            redirectUrl = ModifyRedirectUrl(redirectUrl, "", True)
            redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
            ' Target carries the ClientID of the postback tracker, and the same element is passed
            ' to initializePopupPage2.
            redirectUrl &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControl_PostbackTracker").ClientID, True)
            Dim jsString As String = ""
            jsString = "initializePopupPage2(document.getElementById('" + MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControl_PostbackTracker").ClientID + "'), '" & redirectUrl & "', true, event);"
            NewButton.Attributes("onClick") =  jsString + "return false;"
        Catch ex As Exception
            
        End Try
    End Sub

    Public Overridable Sub SetPDFButton()
        
    End Sub

   ' Reset Button for advanced Control
    Public Overridable Sub SetResetButton()

    End Sub

    Public Overridable Sub SetSearchButton()
        
    End Sub

    Public Overridable Sub SetWordButton()
        
    End Sub

    Public Overridable Sub SetActionsButton()
        
    End Sub

    Public Overridable Sub SetFilterButton()
        
    End Sub

   ' Show a checkmark on FiltersButton when a filter is selected
    Public Overridable Sub SetFiltersButton()

        Dim ctrl As IThemeButtonWithArrow = CType(MiscUtils.FindControlRecursively(Me, "FiltersButton"), IThemeButtonWithArrow)
        ctrl.ArrowImage.ImageUrl = "../Images/ButtonExpandArrow.png"
        
        ' Only the two quick selectors turn on the checkmark; the date and search filters do not.
        If MiscUtils.IsValueSelected(Me.DepartmentIDFilter) Then
            ctrl.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
        End If
        
        If MiscUtils.IsValueSelected(Me.JobPositionFilter) Then
            ctrl.ArrowImage.ImageUrl = "../Images/ButtonCheckmark.png"
        End If
        
    End Sub
     
   ' event handler for FirstPage
    Public Overridable Sub Pagination_FirstPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            Me.PageIndex = 0
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for LastPage
    Public Overridable Sub Pagination_LastPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            DisplayLastPage = True
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for NextPage
    Public Overridable Sub Pagination_NextPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            ' There is no upper bound here. Paging past the end gets an empty page, and LoadData
            ' then moves to the last page.
            Me.PageIndex += 1
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

    ' event handler for button with Layout
    Public Overridable Sub Pagination_PageSizeButton_Click(ByVal sender As Object, ByVal args As EventArgs)

        Try
              
            DataChanged = True
            Me.PageSize = Pagination.GetCurrentPageSize()
            ' The page text is 1-based and PageIndex is 0-based, so page "3" becomes index 2.
            ' DataChanged and PageSize are set before parsing. A non-numeric page text still
            ' reloads the list with the new size, and the parse error is shown as an alert.
            Me.PageIndex = Int32.Parse(Pagination.CurrentPage.Text) - 1
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for PreviousPage
    Public Overridable Sub Pagination_PreviousPage_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            ' There is no page before index 0, so nothing is reloaded on the first page.
            If Me.PageIndex > 0 Then
                Me.PageIndex -= 1
                DataChanged = True
                        
            End If
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub


   ' event handler for ExcelButton
    Public Overridable Sub ExcelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
              Try


                DbUtils.StartTransaction

                ' construct the where clause set for the data to be fetched
                Dim wc As WhereClause = CreateWhereClause()

                Dim orderBy As OrderBy = Nothing
                ' construct the orderby clause for this query
                orderBy = CreateOrderBy()


                ' Set to True once all the data has been exported
                Dim asCSV As Boolean = False
                Dim tempObj As Object = "" ' To hold the value retrieved from Query params
                Dim offset As Integer = 0
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                ' The setter also derives TotalPages from PageSize.
                Me.TotalRecords = JobOpeningsTable.GetRecordCount(joinFilter, wc)

                ' Only allow exports larger than 10000 rows to be downloaded in CSV format
                If Me.TotalRecords > 10000 Then
                    ' More than 10000 matching rows switch the export to streamed CSV instead of
                    ' an Excel workbook. The trailing Nothing entry is a column slot for which no
                    ' value is written.
                    Dim selectedCols() As BaseColumn = {JobApplicationSystem.Business.JobOpeningsTable.JobPosition, JobApplicationSystem.Business.JobOpeningsTable.OpenDate, JobApplicationSystem.Business.JobOpeningsTable.ExpirationDate, JobApplicationSystem.Business.JobOpeningsTable.Description, JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, Nothing}
                    Dim export As ExportDataToCSV
                    export = New ExportDataToCSV(JobApplicationSystem.Business.JobOpeningsTable.Instance, wc, orderBy, selectedCols)
                    ' Initialize export to CSV, including columns names
                    export.StartExport(Page.Response, True)
                    Dim printData As New DataForExport(JobApplicationSystem.Business.JobOpeningsTable.Instance, wc, orderBy, selectedCols, joinFilter)
                    ' Get all of the data until it runs out
                    While (Not asCSV)
                        ' Rows are read one page at a time. A page shorter than export.pageSize,
                        ' including an empty one, ends the loop. A final page that is exactly full
                        ' costs one more fetch.
                        Dim records As ArrayList = printData.GetRows(export.pageSize)
                        If records Is Nothing Then
                            Exit While
                        End If
                        offset = records.Count
                        ' Write each row to export file
                        Dim record As BaseRecord
                        For Each record In records
                            Dim col As BaseColumn
                            For Each col In printData.ColumnList
                                If col Is Nothing Then
                                    ' Insert blank column for checkboxes
                                Else
                                    If printData.IncludeInExport(col) = False Then
                                        Continue For
                                    End If
                                    tempObj = record.GetValue(col).ToString()
                                    export.WriteColumnData(tempObj, printData.IsString(col))
                                End If
                            Next
                            export.WriteNewRow()
                        Next
                        ' If we got less data than expected, we're done
                        If offset < export.pageSize Then
                            ' This exit is the same short-page test as the CSV branch, applied to
                            ' printData.pageSize.
                            asCSV = True
                            Exit While
                        End If
                    End While

                    ' Finish up export and quit
                    export.FinishExport(Page.Response)
                Else
                    ' Set up export to Excel

                    ' Construct the category of the file and ensure that the response is not null.
                    Dim printData As New ExportDataToExcel(JobApplicationSystem.Business.JobOpeningsTable.Instance, wc, orderBy)

                    ' Returning here still runs the outer Finally, so the transaction is ended.
                    If Page.Response Is Nothing Then
                        Return
                    End If

                    ' Add the header for the table. Also set the width for each of the column to export.
                    printData.CreateExcelBook()
                    Dim excelColWidth As Integer = 0
                    Dim i As Integer = 0
                    ' Create an element to hold the values of the records to be exported.

                    Dim exportData As New DataForExport(JobApplicationSystem.Business.JobOpeningsTable.Instance, wc, orderBy, Nothing, joinFilter)
                    ' Set the excel column value here. 
                    
                    exportData.ColumnList.Add(New ExcelColumn (JobApplicationSystem.Business.JobOpeningsTable.JobPosition, "Default"))
                                            
                
                    exportData.ColumnList.Add(New ExcelColumn (JobApplicationSystem.Business.JobOpeningsTable.OpenDate, "Short Date"))
                                            
                
                    exportData.ColumnList.Add(New ExcelColumn (JobApplicationSystem.Business.JobOpeningsTable.ExpirationDate, "Short Date"))
                                            
                
                    exportData.ColumnList.Add(New ExcelColumn (JobApplicationSystem.Business.JobOpeningsTable.Description, "Default"))
                                            
                
                    exportData.ColumnList.Add(New ExcelColumn (JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, "Default"))
                                            
                
                  
                    ' i counts only included columns, so header positions have no gaps.
                    For Each exportedColumn As ExcelColumn In exportData.ColumnList
                        'Obtains the width of the excel column 
                        excelColWidth = printData.GetExcelCellWidth(exportedColumn)
                        If exportData.IncludeInExport(exportedColumn) Then
                            ' Add the column caption in the excel file.
                            printData.AddColumnToExcelBook(i, exportedColumn.ToString, printData.GetExcelDataType(exportedColumn), excelColWidth, printData.GetDisplayFormat(exportedColumn))
                            i += 1
                        End If
                    Next

                    ' Add the data for each of the row to export.
                    ' Get all the records by paging through the records.
                    Dim isDfsColumnExist As Boolean
                    Dim appRows As ArrayList
                    While (Not asCSV)
                        appRows = exportData.GetRows(printData.pageSize)
                        If appRows Is Nothing Then
                            Exit While
                        End If
                        offset = appRows.Count
                        Dim appRow As BaseRecord
                        For Each appRow In appRows
                            ' For every row, add the corresponding cell value in the excel sheet.
                            printData.AddRowToExcelBook()
                            
                            ' current column number
                            Dim columnNumber As Integer = 0
                            
                            For Each exportedColumn As ExcelColumn In exportData.ColumnList
                                If (exportData.IncludeInExport(exportedColumn) = False) Then
                                    Continue For
                                End If
                                
                                isDfsColumnExist =  exportedColumn.DisplayColumn.TableDefinition.IsExpandableNonCompositeForeignKey(exportedColumn.DisplayColumn) 
                                ' For foreign key field, get the display as value and use it for
                                ' populating the excel.
                                If isDfsColumnExist AndAlso exportedColumn.DisplayColumn.IsApplyDisplayAs Then
                                    ' A foreign key is exported as its display text. When the
                                    ' lookup returns Nothing, the formatted raw value is used.
                                    tempObj = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(appRow.GetValue(exportedColumn.DisplayColumn).ToString, exportedColumn.DisplayColumn, Nothing)
                                    If tempObj Is Nothing Then
                                        tempObj = appRow.Format(exportedColumn.DisplayColumn)
                                    End If
                                Else
                                    ' Add the cell in the excel sheet corresponding to the column name.
                                    tempObj = printData.GetValueForExcelExport(exportedColumn, appRow)
                                End If
                                ' Adds the value in the particular row to the column.
                                printData.AddCellToExcelRow(columnNumber, printData.GetExcelDataType(exportedColumn), tempObj, exportedColumn.DisplayFormat)
                                ' The cell index also advances only for included columns, which
                                ' keeps cells under the matching headers.
                                columnNumber += 1
                                
                            Next
                             
                        Next
      
                        ' If we got less data than expected, we're done
                        If offset < printData.pageSize Then
                            asCSV = True
                            Exit While
                        End If
                    End While

                    ' Finish up export and quit
                    printData.SaveExcelBook(Page.Response)
                End If
              
              Catch ex As Exception

                ' Report the error message to the end user
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              End Try
            Finally
                DbUtils.EndTransaction
              
            End Try

    End Sub

   ' event handler for ImportButton
    Public Overridable Sub ImportButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            DbUtils.StartTransaction
              
        Catch ex As Exception

           ' Report the error message to the end user
                Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
              
        End Try

    End Sub

   ' event handler for NewButton
    Public Overridable Sub NewButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Dim redirectUrl As String = "../JobOpenings/Add-JobOpenings.aspx?TabVisible=False&SaveAndNewVisible=False"
        If Page.Request("RedirectStyle") <> "" Then
            redirectUrl &= "&RedirectStyle=" & Page.Request("RedirectStyle")
        End If
        ' The flag stays True on success and is cleared in Catch. The popup script is registered
        ' only while it is still True.
        Dim errorOccur As Boolean = True
        Dim addScript As String = ""
        Try
            DbUtils.StartTransaction
            redirectUrl = ModifyRedirectUrl(redirectUrl, "", True)
            redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
            
        Catch ex As Exception

           ' Report the error message to the end user
                Page.RollBackTransaction(sender)
            errorOccur = False
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
              
        End Try
        If (errorOccur) Then
            ' Control state is saved to session so the filters survive the round trip through the
            ' add page.
            Page.ShouldSaveControlsToSession = True
            redirectUrl &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControl_PostbackTracker").ClientID, True)

            Dim jsString As String = ""
            jsString = "initializePopupPage2(document.getElementById('" + MiscUtils.FindControlRecursively(Me, "JobOpeningsTableControl_PostbackTracker").ClientID + "'), '" & System.Web.HttpUtility.JavaScriptStringEncode(redirectUrl) & "', true, event);"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "NewButton_Click", jsString, True)
        End If

    End Sub


   ' event handler for PDFButton
    Public Overridable Sub PDFButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
              Try

                DbUtils.StartTransaction

                
                Dim report As New ReportTools.ReportCreator.PDFReport
            
                report.SpecificReportFileName = Page.Server.MapPath("Group-By-JobOpenings-Table.PDFButton.report")

                report.Title = "JobOpenings"
              
                ' Add Columns to be exported. This method should be called for column to be 
                ' included in the report.
                
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.JobPosition.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${JobPosition}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                            
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.OpenDate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${OpenDate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                            
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.ExpirationDate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ExpirationDate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                            
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.Description.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Description}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                            
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${DepartmentID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                            
                
                ' Get the total number of records to be included in report
                Dim totalPageNumber As Integer = 5000
                ' Rows are fetched 5000 at a time. The count is taken once up front, so 12000 rows
                ' take fetches of 5000, 5000 and 2000. When RunQuery is False, no rows are written
                ' and the loop ends after one pass.
                Dim pageNumber As Integer = 0
                
                ' Set Page text (Page) in the PDF.
                report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                
                report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
                ' Export in PDF all the records, repeating for each page of data retrieved
                Dim wc As WhereClause = CreateWhereClause()
                Dim orderBy As OrderBy = CreateOrderBy()
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                Dim pageIndex As Integer = 0
                Dim _recordCount As Integer = JobOpeningsTable.GetRecordCount(joinFilter, wc)
                Dim _columnList As ColumnList = JobOpeningsTable.GetColumnList
                Dim records As JobApplicationSystem.Business.JobOpeningsRecord() = Nothing
                Dim record As JobApplicationSystem.Business.JobOpeningsRecord
                
                Do
                    records = JobOpeningsTable.GetRecords(joinFilter, wc, orderBy, pageIndex, totalPageNumber)
                    If Not (records Is Nothing) AndAlso records.Length > 0 AndAlso wc.RunQuery Then

                        ' Loop through the records, adding the value for each column in the list of columns to be exported.
                        Dim tableLabelValue As String = ""
                        For Each record In records
                            If MiscUtils.IsNull(record.JobPosition) Then
                                ' Insert blank for empty foreign key column value.
                                report.AddData("${JobPosition}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                tableLabelValue = ""
                                Dim _isDfsColumnExist As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.JobPosition)
                                tableLabelValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(record.JobPosition.ToString, JobOpeningsTable.JobPosition, Nothing)

                                ' Check whether the column is a LOV or a Lookup column.
                                If (_isDfsColumnExist = True) AndAlso tableLabelValue IsNot Nothing AndAlso JobOpeningsTable.JobPosition.IsApplyDisplayAs = True Then
                                    report.AddData("${JobPosition}", tableLabelValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                Else
                                    report.AddData("${JobPosition}", record.Format(JobOpeningsTable.JobPosition), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                End If
                            End If
                            report.AddData("${OpenDate}", record.Format(JobOpeningsTable.OpenDate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            report.AddData("${ExpirationDate}", record.Format(JobOpeningsTable.ExpirationDate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            report.AddData("${Description}", record.Format(JobOpeningsTable.Description), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            If MiscUtils.IsNull(record.DepartmentID) Then
                                ' Insert blank for empty foreign key column value.
                                report.AddData("${DepartmentID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                tableLabelValue = ""
                                Dim _isDfsColumnExist As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.DepartmentID)
                                tableLabelValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(record.DepartmentID.ToString, JobOpeningsTable.DepartmentID, Nothing)

                                ' Check whether the column is a LOV or a Lookup column.
                                If (_isDfsColumnExist = True) AndAlso tableLabelValue IsNot Nothing AndAlso JobOpeningsTable.DepartmentID.IsApplyDisplayAs = True Then
                                    report.AddData("${DepartmentID}", tableLabelValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                Else
                                    report.AddData("${DepartmentID}", record.Format(JobOpeningsTable.DepartmentID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                End If
                            End If
                            report.WriteRow()
                        Next
                        pageIndex += 1
                        pageNumber += records.Length

                    End If
                Loop While (Not (records Is Nothing)) AndAlso pageNumber < _recordCount AndAlso wc.RunQuery
                report.Close()
                ' Page forward result.  
                NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title & ".pdf", report.ReportInByteArray, 0, True)
              
              Catch ex As Exception

                ' Report the error message to the end user
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              End Try
            Finally
                DbUtils.EndTransaction
              
            End Try

    End Sub


   ' event handler for ResetButton
    Public Overridable Sub ResetButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            Me.DepartmentIDFilter.ClearSelection()
            Me.JobPositionFilter.ClearSelection()
            Me.OrderSort.ClearSelection()
            Me.OpenDateFromFilter.Text = ""
            Me.OpenDateToFilter.Text = ""
            Me.SearchText.Text = ""
            ' CurrentSortOrder must not be Nothing here; Control_Init always sets it. Unlike
            ' ResetControl, this handler leaves PageIndex unchanged, and an index that is now past
            ' the end is handled by LoadData's last-page retry.
            Me.CurrentSortOrder.Reset()
            If Me.InSession(Me, "Order_By") Then
                Me.CurrentSortOrder = OrderBy.FromXmlString(CStr(Me.GetFromSession(Me, "Order_By", Nothing)))
            Else
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for SearchButton
    Public Overridable Sub SearchButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
              
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub


   ' event handler for WordButton
    Public Overridable Sub WordButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Try
              Try

                DbUtils.StartTransaction

                
                Dim report As New ReportTools.ReportCreator.WordReport
            
                report.SpecificReportFileName = Page.Server.MapPath("Group-By-JobOpenings-Table.WordButton.word")

                report.Title = "JobOpenings"
              
                ' Add Columns. This method should be called in case of TableControl to be 
                ' included in the report.
                
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.JobPosition.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${JobPosition}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                        
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.OpenDate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${OpenDate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                        
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.ExpirationDate.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${ExpirationDate}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 20)
                        
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.Description.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${Description}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                        
                report.AddColumn(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID.Name, ReportTools.Shared.ReportEnum.Align.LeftAlign, "${DepartmentID}", ReportTools.Shared.ReportEnum.Align.LeftAlign, 28)
                        
                 
                Dim wc As WhereClause = CreateWhereClause()
                Dim orderBy As OrderBy = CreateOrderBy()
                Dim joinFilter As CompoundFilter = CreateCompoundJoinFilter()
                
                ' Get the total number of records to be included in report
                Dim totalPageNumber As Integer = 5000
                Dim pageNumber As Integer = 0
                Dim pageIndex As Integer = 0
                Dim _recordCount As Integer = JobOpeningsTable.GetRecordCount(joinFilter, wc)
                                
                ' Set Page text("Page") in the WORD.
                report.Page = Page.GetResourceValue("Txt:Page", "JobApplicationSystem")
                
                report.ApplicationPath = Page.MapPath(Page.Request.ApplicationPath)
               
                Dim _columnList As ColumnList = JobOpeningsTable.GetColumnList
                
                Dim records As JobApplicationSystem.Business.JobOpeningsRecord() = Nothing
                Dim record As JobApplicationSystem.Business.JobOpeningsRecord
               
                Do
                    records = JobOpeningsTable.GetRecords(joinFilter, wc, orderBy, pageIndex, totalPageNumber)

                    ' Loop through the table, adding the value for each column in the list of columns to be exported.
                    If Not (records Is Nothing) AndAlso records.Length > 0 AndAlso wc.RunQuery Then

                        Dim tableLabelValue As String = ""
                        For Each record In records
                            If MiscUtils.IsNull(record.JobPosition) Then
                                ' Insert blank for empty foreign key column value.
                                report.AddData("${JobPosition}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                tableLabelValue = ""
                                Dim _isDfsColumnExist As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.JobPosition)
                                tableLabelValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(record.JobPosition.ToString, JobOpeningsTable.JobPosition, Nothing)

                                ' Check whether the column is a LOV or a Lookup column.
                                If (_isDfsColumnExist = True) AndAlso tableLabelValue IsNot Nothing AndAlso JobOpeningsTable.JobPosition.IsApplyDisplayAs = True Then
                                    report.AddData("${JobPosition}", tableLabelValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                Else
                                    report.AddData("${JobPosition}", record.Format(JobOpeningsTable.JobPosition), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                End If
                            End If
                            report.AddData("${OpenDate}", record.Format(JobOpeningsTable.OpenDate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            report.AddData("${ExpirationDate}", record.Format(JobOpeningsTable.ExpirationDate), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            report.AddData("${Description}", record.Format(JobOpeningsTable.Description), ReportTools.Shared.ReportEnum.Align.LeftAlign, 300)
                            If MiscUtils.IsNull(record.DepartmentID) Then
                                ' Insert blank for empty foreign key column value.
                                report.AddData("${DepartmentID}", "", ReportTools.Shared.ReportEnum.Align.LeftAlign)
                            Else
                                tableLabelValue = ""
                                Dim _isDfsColumnExist As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.DepartmentID)
                                tableLabelValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(record.DepartmentID.ToString, JobOpeningsTable.DepartmentID, Nothing)

                                ' Check whether the column is a LOV or a Lookup column.
                                If (_isDfsColumnExist = True) AndAlso tableLabelValue IsNot Nothing AndAlso JobOpeningsTable.DepartmentID.IsApplyDisplayAs = True Then
                                    report.AddData("${DepartmentID}", tableLabelValue, ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                Else
                                    report.AddData("${DepartmentID}", record.Format(JobOpeningsTable.DepartmentID), ReportTools.Shared.ReportEnum.Align.LeftAlign)
                                End If
                            End If
                            report.WriteRow()
                        Next
                        pageIndex += 1
                        pageNumber += records.Length
                    End If
                Loop While Not (records Is Nothing) AndAlso pageNumber < _recordCount AndAlso wc.RunQuery
                report.save()
                ' Page forward result.  
                NetUtils.WriteResponseBinaryAttachment(Page.Response, report.Title & ".doc", report.ReportInByteArray, 0, True)
            
              Catch ex As Exception

                ' Report the error message to the end user
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
              End Try
            Finally
                DbUtils.EndTransaction
              
            End Try

    End Sub

   ' event handler for ActionsButton
    
    Public Overridable Sub ActionsButton_Click(ByVal sender As Object, ByVal args As EventArgs)

        Try
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for FilterButton
    
    Public Overridable Sub FilterButton_Click(ByVal sender As Object, ByVal args As EventArgs)

        Try
              
            DataChanged = True
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

   ' event handler for FiltersButton
    
    Public Overridable Sub FiltersButton_Click(ByVal sender As Object, ByVal args As EventArgs)

        Try
            
        Catch ex As Exception

           ' Report the error message to the end user
            Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
              
        End Try

    End Sub

    
    Protected Overridable Sub OrderSort_SelectedIndexChanged(sender As Object, args As EventArgs)
    
        ' set the selected sort item
        
        ' Make sure a valid sort order is selected
        Dim newColumn As String = Me.OrderSort.SelectedValue.ToUpper
                    
        ' The item value is "<column name> <direction>". "JobPosition Desc" becomes "JOBPOSITION
        ' DESC"; the last token "DESC" is removed, and "JOBPOSITION" is matched against each
        ' column Name and replaced by its InternalName. A value with no space splits into one
        ' token, so the whole value is removed and newColumn becomes "".
        Dim selctedSort() As String = Split(newColumn, " ")
        
        If (newColumn <> "") Then
            
            newColumn = newColumn.Replace(selctedSort(selctedSort.Length - 1), "").TrimEnd()
            For Each col As BaseColumn In JobOpeningsTable.GetColumns()
                If col.Name.ToUpper = newColumn Then
                    newColumn = col.InternalName.ToString()
                End If
            Next
            
        End If
        
        Dim item As OrderByItem = Me.CurrentSortOrder.Find(JobOpeningsTable.GetColumnByName(newColumn))

        If item Is Nothing Or (Not Me.CurrentSortOrder.Items Is Nothing) Then
            ' Choosing a known column replaces the whole sort order, so sorting is on one column
            ' at a time.
            If Not JobOpeningsTable.GetColumnByName(newColumn) Is Nothing Then
                ' If ordering on a new column, then clear all the other sort orders.
                Me.CurrentSortOrder.Reset()
            End If
            
            ' A geographic sort cannot take a column sort, so it is replaced by a plain OrderBy.
            If TypeOf Me.CurrentSortOrder Is GeoOrderBy Then
                Me.CurrentSortOrder = New OrderBy(True, False)
            End If

            
            ' Change the orderby in the controls
              
            If Not newColumn = "--PLEASE_SELECT--" AndAlso Not JobOpeningsTable.GetColumnByName(newColumn) Is Nothing Then
                If (selctedSort(selctedSort.Length - 1).Contains("ASC")) Then
                    Me.CurrentSortOrder.Add(JobOpeningsTable.GetColumnByName(newColumn), OrderByItem.OrderDir.Asc)
                ElseIf (selctedSort(selctedSort.Length - 1).Contains("DESC")) Then
                    Me.CurrentSortOrder.Add(JobOpeningsTable.GetColumnByName(newColumn), OrderByItem.OrderDir.Desc)
                End If
            End If

        End If
        
        Me.DataChanged = true
    End Sub
    
    Protected Overridable Sub DepartmentIDFilter_SelectedIndexChanged(sender As Object, args As EventArgs)
        Me.DataChanged = true
    End Sub    
    Protected Overridable Sub JobPositionFilter_SelectedIndexChanged(sender As Object, args As EventArgs)
        Me.DataChanged = true
    End Sub


    Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
    
     ' force it to be visible after the Databind.
                  
        Try
            DbUtils.StartTransaction

            ' This runs on every request so the export buttons always trigger a full postback.
            Me.RegisterPostback()

            ' Data is read once per request, here, after Load and every postback event handler
            ' have adjusted DataChanged, ResetData, PageIndex or the sort. Nothing is reloaded
            ' when a handler set ErrorOnPage, so the user's entries stay on screen beside the
            ' alert. Nothing is reloaded on a page refresh either.
            If (Not Me.Page.ErrorOnPage) AndAlso (Not Me.Page.IsPageRefresh) Then
                ' This page was processed previously, don't change anything. Simply databind.
                If Me.DataChanged OrElse Me.ResetData Then
                    ' Read the data for all controls on the page.
                    ' To change the control's data, override the LoadData() or DataBind() event handlers.
                    Me.LoadData()
                    Me.DataBind()
                End If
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

        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
        Dim selectedDepartmentIDList As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.DepartmentIDFilter, Nothing)
        Dim aCSV As String = ""
        If Not selectedDepartmentIDList Is Nothing Then
            For Each selection As String In selectedDepartmentIDList
                ' The list is saved with a leading comma. Selections 3 and 7 become ",3,7", and an
                ' empty selection becomes "". Every reader splits on "," and skips the first entry
                ' while it is empty, so the leading comma must stay.
                aCSV = aCSV & "," & selection
            Next
        End If
        Me.SaveToSession(Me.DepartmentIDFilter, aCSV)
        Dim selectedJobPositionList As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.JobPositionFilter, Nothing)
        Dim aCSV1 As String = ""
        If Not selectedJobPositionList Is Nothing Then
            For Each selection As String In selectedJobPositionList
                aCSV1 = aCSV1 & "," & selection
            Next
        End If
        Me.SaveToSession(Me.JobPositionFilter, aCSV1)
        Me.SaveToSession(Me.OpenDateFromFilter, Me.OpenDateFromFilter.Text)
        Me.SaveToSession(Me.OpenDateToFilter, Me.OpenDateToFilter.Text)
        Me.SaveToSession(Me.SearchText, Me.SearchText.Text)
        
        If Not Me.CurrentSortOrder Is Nothing Then
            Me.SaveToSession(Me, "Order_By", Me.CurrentSortOrder.ToXmlString())
        End If
        Me.SaveToSession(Me, "Page_Index", Me.PageIndex.ToString())
        Me.SaveToSession(Me, "Page_Size", Me.PageSize.ToString())
        Me.SaveToSession(Me, "DeletedRecordIds", Me.DeletedRecordIds)
       
    End Sub
    
    ' If any Filter is not on an aspx page, save the manual filter in session
    Protected Sub SaveControlsToSession_Ajax()

        Me.SaveToSession(Me.OrderSort, Me.OrderSort.SelectedValue)
        Dim selectedDepartmentIDList As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.DepartmentIDFilter, Nothing)
        Dim aCSV As String = ""
        If Not selectedDepartmentIDList Is Nothing Then
            For Each selection As String In selectedDepartmentIDList
                aCSV = aCSV & "," & selection
            Next
        End If
        Me.SaveToSession("DepartmentIDFilter_Ajax", aCSV)
            
        Dim selectedJobPositionList As ArrayList = Utils.MiscUtils.GetSelectedValueList(Me.JobPositionFilter, Nothing)
        Dim aCSV1 As String = ""
        If Not selectedJobPositionList Is Nothing Then
            For Each selection As String In selectedJobPositionList
                aCSV1 = aCSV1 & "," & selection
            Next
        End If
        Me.SaveToSession("JobPositionFilter_Ajax", aCSV1)
            
        
        Me.SaveToSession("OpenDateFromFilter_Ajax", Me.OpenDateFromFilter.Text)
            
        Me.SaveToSession("OpenDateToFilter_Ajax", Me.OpenDateToFilter.Text)
            
        Me.SaveToSession("SearchText_Ajax", Me.SearchText.Text)
        ' CreateWhereClause builds its session keys from this path. With two pages open in the
        ' same session, the page that loaded last decides which filter set the autocomplete sees.
        System.Web.HttpContext.Current.Session("AppRelativeVirtualPath")=Page.AppRelativeVirtualPath

    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        ' Once bound, the controls carry their values through ViewState, so the session copies are
        ' removed. Control_Init restores only values that are in session.
        Me.RemoveFromSession(Me.OrderSort)
        Me.RemoveFromSession(Me.DepartmentIDFilter)
        Me.RemoveFromSession(Me.JobPositionFilter)
        Me.RemoveFromSession(Me.OpenDateFromFilter)
        Me.RemoveFromSession(Me.OpenDateToFilter)
        Me.RemoveFromSession(Me.SearchText)
        Me.RemoveFromSession(Me, "Order_By")
        Me.RemoveFromSession(Me, "Page_Index")
        Me.RemoveFromSession(Me, "Page_Size")
        Me.RemoveFromSession(Me, "DeletedRecordIds")
   End Sub
  
    Protected Overrides Sub LoadViewState(savedState As Object)
        MyBase.LoadViewState(savedState)

        ' On postback this runs after Control_Init, so the sort stored in ViewState replaces the
        ' one Init took from session. A missing or blank value falls back to the default
        ' OrderBy(True, False).
        Dim orderByStr As String = CStr(ViewState("JobOpeningsTableControl_OrderBy"))

        If orderByStr IsNot Nothing AndAlso orderByStr.Trim <> "" Then
            Me.CurrentSortOrder = BaseClasses.Data.OrderBy.FromXmlString(orderByStr)
        Else
            
            Me.CurrentSortOrder = New OrderBy(True, False)
            
        End If
        Dim pgIndex As String

            Dim paginationCtrl As System.Web.UI.Control = FindControl("Pagination")
            Dim layoutString As String = ""
            If Not paginationCtrl Is Nothing Then
                Dim orientationCtrl As System.Web.UI.Control = paginationCtrl.FindControl("_Summary")
                If Not orientationCtrl Is Nothing Then
                If CType(orientationCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination") 
                    layoutString = "Infinite Pagination"
                End If
                
                If CType(orientationCtrl, System.Web.UI.WebControls.TextBox).Text.Equals("Infinite Pagination Mobile") 
                    layoutString = "Infinite Pagination Mobile"
                End If
                
                End If

            End If
        
            ' For the "Infinite Pagination" layout the page index is not restored from ViewState,
            ' and the value set in Init is kept. For "Infinite Pagination Mobile" outside a
            ' request whose query string contains "InfiIframe", the stored index is forced to 0
            ' before it is read.
            If Not layoutString.Equals("Infinite Pagination") Then
                If Not Page.ClientQueryString.Contains("InfiIframe") AndAlso layoutString.Equals("Infinite Pagination Mobile") Then
                   
                        ViewState("Page_Index") = 0
                    
                End If
            
                pgIndex = CStr(ViewState("Page_Index"))
        
                If pgIndex IsNot Nothing Then
                    Me.PageIndex = CInt(pgIndex)
                End If
            End If

        Dim pgSize As String = CStr(ViewState("Page_Size"))
        
        If pgSize IsNot Nothing Then
            Me.PageSize = CInt(pgSize)
        End If
        
         ' Pending deferred deletes travel in ViewState between postbacks until SaveData deletes
         ' them and clears the list.
         Me.DeletedRecordIds = CType(Me.ViewState("DeletedRecordIds"), String)
       
    End Sub

    Protected Overrides Function SaveViewState() As Object

        ' These values must be written before MyBase.SaveViewState runs, or they are left out of
        ' the serialized state. LoadViewState reads them back under the same keys.
        If Not Me.CurrentSortOrder Is Nothing Then
            Me.ViewState("JobOpeningsTableControl_OrderBy") = Me.CurrentSortOrder.ToXmlString()
        End If
        Me.ViewState("Page_Index") = Me.PageIndex
        Me.ViewState("Page_Size") = Me.PageSize
        Me.ViewState("DeletedRecordIds") = Me.DeletedRecordIds
        
    
        Return MyBase.SaveViewState()
    End Function

       

End Class
  
End Namespace
