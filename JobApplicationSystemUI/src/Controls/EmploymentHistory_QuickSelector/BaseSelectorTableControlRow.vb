' Shows one employment history record as a row of a quick-selector table. The row loads its record
' from a key kept in view state, or builds a new record when there is no key. It sets the row's
' display text from a formula. When the request carries selection parameters, it gives each table
' row a click handler that sends the record's key and display value to the page's quick selector.
' PreRender drives the cycle: inside a database transaction it reloads and rebinds when the page
' is refreshed or DataChanged or ResetData is set. SaveData and Delete write through the business
' table and flag the enclosing SelectorTableControl so it refreshes too.
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business

Namespace Controls.EmploymentHistory_QuickSelector

''' <summary>
''' Only IsNewRecord, CheckSum and the record key go into this class's view state, so after a
''' postback LoadData must rebuild DataSource before anything reads it.
''' </summary>
Public Class BaseSelectorTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Points at this instance's EvaluateFormula, with the overload chosen by the delegate
        ''' type's signature, so code that holds only the delegate evaluates formulas in this row's
        ''' context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
			
			' To customize, override this method in SelectorTableControlRow.
        End Sub
	
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
                        
			' To customize, override this method in SelectorTableControlRow.
        End Sub

        Public Overridable Sub LoadData()
                   
            ' A blank or whitespace-only key counts as missing, so such a row gets a fresh,
            ' unsaved record instead of a lookup.
            If Not RecordUniqueId Is Nothing AndAlso Not RecordUniqueId.Trim() = "" Then
                ' Load the record based on the record id stored in the hidden column.
                Me.DataSource = BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
                Return
            Else
                ' There is no hidden column with a record id, perhaps the hidden column control
                ' could not be found.

			        ' Create a new record.
                Me.DataSource = New EmploymentHistoryRecord()                
            End If

        End Sub
 
        ''' <summary>
        ''' Order matters here: the base binding runs first, then session values are cleared, then
        ''' the display text, new/edit mode and stored key are set, and selection wiring runs last.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to values from the database record.
            ' It is generated so that any calculated field will be refreshed from its formula when the
            ' page is reloaded.

            ' To customize, override this method in SelectorTableControlRow.
            MyBase.DataBind()

            ' This runs before the null check, so stale session values are dropped even when there
            ' is nothing to bind.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If
                                    ' The display text depends only on the formula and the record,
                                    ' so it can be set before new/edit mode is known.
                                    Call SetQuickSelectorItem()
            ' Determine whether this record should be in the control's new mode or edit mode.
            Me.IsNewRecord = True

            ' IsCreated separates stored records from ones made with New in LoadData; only stored
            ' records write their key back, so a later postback fetches them instead of building a
            ' blank record.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

				' Set the record id into a hidden field.
                If Not (Me.DataSource.GetID() Is Nothing) Then
                    ' LoadData and GetRecord pass this string back to the table lookup, and Delete
                    ' parses it with KeyValue.XmlToKey, so all three depend on this format.
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString
                End If

            End If

            Dim selected As Boolean = False


                ' Runs after the null check above, so RegisterRowForSelection can read DataSource.
                Call RegisterRowForSelection()
                    End Sub

        ''' <summary>
        ''' No data source is passed, so the core EvaluateFormula falls back to this row's
        ''' DataSource; CallingControl makes this row available to the formula.
        ''' </summary>
        Public Overridable Sub SetQuickSelectorItem()
            ' To customize, override this method in SelectorTableControlRow.
            Me.QuickSelectorItem.Text = Me.EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
        End Sub

        ''' <summary>
        ''' Each parameter is decrypted only when it is present in the raw request; absent ones stay
        ''' empty. Any Mode other than FieldFilterMultiSelection, or no Mode at all, means single
        ''' selection.
        ''' </summary>
        Public Overridable Sub RegisterRowForSelection()
            Dim retUrl As String = ""
            Dim indexField As String = ""
            Dim formula As String = ""
            Dim dfka As String = ""
            Dim multiSelect As Boolean = False

            If Not String.IsNullOrEmpty(Page.Request("Target")) Then
                retUrl = Page.GetDecryptedURLParameter("Target")
            End If

            If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
                indexField = Page.GetDecryptedURLParameter("IndexField")
            End If

            If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
                formula = Page.GetDecryptedURLParameter("Formula")
            End If

            If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
                dfka = Page.GetDecryptedURLParameter("DFKA")
            End If

            If Not String.IsNullOrEmpty(Page.Request("Mode")) Then
                multiSelect = (Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection")
            End If

            ' Without Target the row is not in selection mode and gets no click handler; with
            ' Target but no IndexField there is no key column to report, so it stops as well.
            If retUrl <> "" Then
                If indexField = "" Then
                    Exit Sub
                    End If
                
                Dim indexCol As BaseColumn = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)
                ' The key sent to the selector is the text form of the IndexField column's value.
                Dim index As String = Me.DataSource.GetValue(indexCol).ToString()
                Dim value As String = ""

                ' The display value is chosen in this order: Formula first, then the DFKA column,
                ' then the key itself. For example, with neither given, a row whose key column
                ' holds 42 sends index "42" and value "42".
                If formula <> "" Then
                    ' Use formula.
                    Dim variables As New Dictionary(Of String, Object)
                    ' The record is also registered under the table's code name, so a formula can
                    ' refer to it by that name as well as through the evaluator's DataSource.
                    variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
                    value = Me.EvaluateFormula(formula, Me.DataSource, "", variables)

                ElseIf dfka <> "" Then
                    ' Get field value.
                    Dim valueCol As BaseColumn = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(dfka)
                    value = Me.DataSource.GetValue(valueCol).ToString()

                Else
                    ' Non DropDownList field type.
                    value = index

                End If

                If index Is Nothing Then index = ""
                ' If the chosen value is Nothing, the key is shown instead.
                If value Is Nothing Then value = index

                ' The row counts as already selected only when QSSelection holds a ListItem with
                ' the same text and value, because ListItem equality compares both.
                Dim qsSelection As BaseClasses.Web.UI.WebControls.QuickSelector = Me.Page.FindControlRecursively("QSSelection")
                Dim selected As Boolean = False

                Dim items As ListItemCollection = qsSelection.Items
                If items.Contains(New ListItem(value, index)) Then
                    selected = True
                End If

                ' GetType Is matches the exact type, so only direct children that are exactly
                ' HtmlTableRow get the handler.
                For Each c As Control In Me.Controls
                    If c.GetType Is GetType(HtmlTableRow) Then
                        Dim row As HtmlTableRow = c
                        ' Backslashes are escaped first so later escapes are not doubled, and
                        ' single quotes are escaped so the text stays inside the JavaScript string
                        ' literal. The key keeps line breaks as \r and \n escapes, while the
                        ' display value turns them into spaces. For example, O'Neil becomes
                        ' O\'Neil and a\b becomes a\\b.
                        row.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" & qsSelection.ClientID & "', '" & index.Replace("\", "\\").Replace(ChrW(13), "\r").Replace(ChrW(10), "\n").Replace("'", "\'") & "', '" & value.Replace("\", "\\").Replace(ChrW(13), " ").Replace(ChrW(10), " ").Replace("'", "\'") & "', '');"
                        ' In single-select mode a click also commits, so picking one row ends the
                        ' selection; in multi-select mode a click only toggles the row.
                        If Not multiSelect Then
                            row.Attributes("onclick") += "CommitSelection();"
                        End If

                        If selected Then
                            ' This overwrites any class the row already had.
                            row.Attributes("class") = "QStrSelected"
                        End If
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' A caller-supplied evaluator is reused, but its variables are cleared first so values
        ''' from an earlier evaluation do not carry over into this one.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' Create an evaluator instance if necessary.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()

            Dim value As Object

            If Not variables Is Nothing Then
                Dim varsEnum As Generic.IEnumerator(Of Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While varsEnum.MoveNext
                    e.Variables.Add(varsEnum.Current.Key, varsEnum.Current.Value)
                End While
            End If

            ' A Nothing data source falls back to this row's record, which is how the short
            ' overloads evaluate against the current row.
            If dataSourceForEvaluate Is Nothing Then
                ' Set the DataSource variable for the formula.
                e.DataSource = Me.DataSource
            Else
                ' Set the DataSource variable for the formula.
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            ' Evaluate the formula.
            value = e.Evaluate(formula)

            ' A Nothing result becomes an empty string. A format is applied only when one is given
            ' and the formula does not call Format( itself, so a value is never formatted twice.
            ' With format empty, the plain ToString result is returned.
            If value Is Nothing Then
                Return ""
            ElseIf Not System.String.IsNullOrEmpty(format) Then
                ' This is a plain case-sensitive substring test, so any occurrence of "Format(" in
                ' the formula text skips formatting.
                If System.String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    ' Format the returned value.
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If

            ' Return the string value of the returned value.
            Return value.ToString()

        End Function

        ''' <summary>
        ''' Each shorter overload fills in the missing arguments and forwards to the six-argument
        ''' version: no evaluator, and includeDS True unless given.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Passes Nothing as the format, so results from this overload are never formatted.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
 
        ''' <summary>
        ''' Empty hook that PreRender calls before any reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub


        ' To customize, override this method in SelectorTableControlRow.
        Public Overridable Sub SaveData()


        ' Reloads the record by its stored key, or builds a new one, so UI values are applied to
        ' current data and not to a stale object.
        Me.LoadData()
                
                Me.Validate()

    ' Get the data from UI.
                Me.GetUIData()
                
                ' Save the record unless it is specified that it should not be.

                If Me.DataSource.IsAnyValueChanged Then
                    ' Save runs only when some field changed, so an unchanged row makes no
                    ' database write and does not flag its parent.
                    Me.DataSource.Save()

                    ' DataChanged and ResetData on the enclosing SelectorTableControl make that
                    ' table reload in its own PreRender.
                    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
                    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
                End If


            ' Since data was changed on this form, set the form's DataChanged property 
            ' to True to reload the data before subsequent operations for this row are performed
            Me.DataChanged = True
	     ' These row flags are set whether or not anything was saved, so this row's PreRender
	     ' always reloads and rebinds after SaveData.
	     Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()

        End Sub
 
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

            Dim hasFilters As Boolean = False
			
            ' A row adds no filter of its own.
            Return Nothing

        End Function

        ' To customize, override this method in SelectorTableControlRow.
        Public Overridable Sub Validate()
        
        End Sub
		
        ' To customize, override this method in SelectorTableControlRow.
        Public Overridable Sub Delete()

            ' A new record was never stored, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If

            ' Rebuilds the key from the XML string that DataBind stored in RecordUniqueId.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            JobApplicationSystem.Business.BaseEmploymentHistoryTable.DeleteRecord(pk)

            ' if we are connected to a data table in the drill-down
            ' notify it that the data has been modified
            ' the connection is automatically set up if the selector record
            '  table is a parent or a child of data table
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
            ' Flags the parent table the same way SaveData does, so the deleted row vanishes on
            ' its next reload.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True    

        End Sub
		
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' The PreRender method contains code that applies the user interface (UI) business rules.
            Try
                ' EndTransaction sits in Finally, so the transaction is closed even when reload or
                ' binding throws.
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                
                ' When there is an error on the page, no reload happens, so the current control
                ' values are not overwritten by fresh data.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Reload data from middle-tier.
                    Me.LoadData()

                    ' Rebind data to controls.
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Exceptions do not propagate; they are shown as a browser alert under the key
                ' BUTTON_CLICK_MESSAGE.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Restores the values SaveViewState wrote; a missing or blank entry leaves the current
        ''' value unchanged. Boolean.Parse reads the "True"/"False" text that Boolean.ToString
        ''' produces.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
        
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These entries are written before the base call, so they are part of the state that
            ' base call returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts empty and is not kept in view state, so it holds data only for the current
        ''' request.
        ''' </summary>
        Private _PreviousUIData As New Hashtable
	

        ' Holds the key column values identifying the record.
        ''' <summary>
        ''' Uniquely identifies the Record associated with this control.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                ' Kept in view state, so the key survives postbacks while the record object does
                ' not.
                Return CType(ViewState("BaseSelectorTableControlRow_Rec"), String)
            End Get
            Set(ByVal Value As String)
                ViewState("BaseSelectorTableControlRow_Rec") = Value
            End Set
        End Property

        Public Shadows Property DataSource() As EmploymentHistoryRecord
            Get
                ' A typed view over the base class's _DataSource field; CType raises an error if
                ' that field holds a record of another type.
                Return CType(Me._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
                Me._DataSource = value
            End Set
        End Property
	
	

        ''' <summary>
        ''' Round-trips through view state via SaveViewState and LoadViewState.
        ''' </summary>
        Private _checkSum As String

        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
		
        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields, not kept in view state, so
        ''' they reset on each request.
        ''' </summary>
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

	
	
	
	

        Public ReadOnly Property QuickSelectorItem() As Global.System.Web.UI.WebControls.Literal
            Get
                ' Looked up by a recursive search under this row on every access, not cached.
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem")
            End Get
        End Property 

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' The page expands the URL's expressions, with this row as the context that supplies
        ' record values.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            ' A failed record fetch is ignored here; it matters only if the URL needs record data.
            rec = Me.GetRecord()
        Catch
        End Try
        ' A "{" marks an expression that needs record data. For example, "Page.aspx" passes with
        ' no record, but "Page.aspx?Id={...}" raises the localized error.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' With includeSession True the four-argument overload is used; otherwise False is passed
        ' explicitly.
        If includeSession Then
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
    
    Public Overridable Function GetRecord() As EmploymentHistoryRecord

        ' Prefers the loaded DataSource and fetches by key only when none is loaded. Unlike
        ' LoadData, only a Nothing key is rejected, so a blank key still reaches the table lookup.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
                 Return JobApplicationSystem.Business.BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
        End If

        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))


    End Function

	' Code for the property Page 
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Narrows Page to BaseApplicationPage, so members such as GetDecryptedURLParameter,
            ' ErrorOnPage and EvaluateExpressions can be reached.
            Return MyBase.Page
        End Get
    End Property

End Class
	
End Namespace
