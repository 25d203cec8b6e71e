' Backs one row of the role quick-selector table, where each row wraps a single RoleRecord. The
' record is loaded by the unique id kept in view state and bound to a display text built from a
' formula. The row's HTML table rows get a client click handler that sends a key and description
' to the page's "QSSelection" quick selector. On PreRender the row reloads and rebinds inside a
' database transaction when the page is refreshed or the DataChanged or ResetData flag is set.
' SaveData and Delete write through BaseRoleTable and flag the parent SelectorTableControl to
' reload, and every EvaluateFormula overload ends in the six-argument version.
#Region "Imports statements"

Option Strict Off
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
#End Region

  
Namespace Controls.Role_QuickSelector

#Region "Section 3: Do not modify this section."

Public Class BaseSelectorTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Exposes this row's formula evaluation as a DataSource delegate, bound to whichever
        ''' EvaluateFormula overload matches the delegate's signature, so code holding such a
        ''' delegate evaluates in this row's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

        ''' <summary>
        ''' Backing store for PreviousUIData; it starts as an empty Hashtable, so it is Nothing only
        ''' if a caller assigns Nothing.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()
        ''' <summary>
        ''' Backing field for CheckSum, written into view state by SaveViewState and read back by
        ''' LoadViewState.
        ''' </summary>
        Private _checkSum As String

        Public Sub New()

        End Sub

#Region "ControlEventHandler.vb"


        ''' <summary>
        ''' Empty Init hook; subclasses override it to add setup before loading.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        ' To customize, override this method in SelectorTableControlRow.
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        End Sub

#End Region

#Region "LoadData.vb"



        ' To customize, override this method in base class SelectorTableControlRow.
#Region "Do not modify this method."

        ''' <summary>
        ''' Fetches the stored role by RecordUniqueId; a Nothing, empty or whitespace-only id gives
        ''' a fresh unsaved RoleRecord, so DataSource is always assigned after this call.
        ''' </summary>
        Public Overridable Sub LoadData()

            If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseRoleTable.GetRecord(RecordUniqueId, True)
            Else
                Me.DataSource = New RoleRecord()
            End If

        End Sub

#End Region

#End Region


#Region "DataBinding.vb"


        ' To customize, override this method in SelectorTableControlRow.
#Region "Do not modify this method."

        ''' <summary>
        ''' The order matters: base binding, then session cleanup, then the display text, the
        ''' new-record state and finally the click wiring, which reads the bound DataSource.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Drops control values held in session before fresh data is shown.
            Me.ClearControlsFromSession()

            'Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without a record there is nothing to show, so IsNewRecord is left unchanged and
                ' no selection handler is registered.
                Exit Sub
            End If

            Me.SetQuickSelectorItem()

            ' Setting the IsNewRecord property
            
            Me.IsNewRecord = True
            ' A record that already exists in the store is not new; its key is kept as an XML
            ' string so that LoadData, GetRecord and Delete (through KeyValue.XmlToKey) can find
            ' it on later postbacks.
            If (Me.DataSource.IsCreated) Then
                Me.IsNewRecord = False
                
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If
            Dim shouldSetFields As Boolean = False
           
            ' Runs last because it reads values from the bound DataSource.
            Me.RegisterRowForSelection()
        End Sub

#End Region

   
#End Region

#Region "SetInUIControls.vb"

        ''' <summary>
        ''' The display text comes from a formula that is evaluated against this row's DataSource; a
        ''' Nothing result becomes an empty string.
        ''' </summary>
        Public Overridable Sub SetQuickSelectorItem()
            Me.QuickSelectorItem.Text = Me.EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
        End Sub

        ''' <summary>
        ''' Reads the selector's settings from encrypted URL parameters and does work only when
        ''' Target is present and IndexField is present.
        ''' </summary>
        Public Overridable Sub RegisterRowForSelection()

            'Register table rows for selection
            Dim target As String = ""
            Dim targetIndexField As String = ""
            Dim formula As String = ""
            Dim dataFldKeyAlias As String = ""
            Dim fieldFilterMultiSelection As Boolean = False

            ' Each parameter is decrypted only when the raw request value is present, so a missing
            ' parameter keeps its empty default.
            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                target = Me.Page.GetDecryptedURLParameter("Target")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                targetIndexField = Me.Page.GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = Me.Page.GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                dataFldKeyAlias = Me.Page.GetDecryptedURLParameter("DFKA")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Mode")) Then
                ' Only the exact value "FieldFilterMultiSelection" turns on filter
                ' multi-selection; any other Mode value leaves it False.
                fieldFilterMultiSelection = Me.Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection"
            End If

            Dim keyValue As String
            Dim descValue As String
            If target IsNot Nothing AndAlso target <> "" Then
                ' A target without an index field cannot produce a key, so the rows are left
                ' without click handlers.
                If targetIndexField = "" Then
                    Return
                End If

                ' Get the index value
                Dim indexColumn As BaseClasses.Data.BaseColumn
                ' Looks up the index column in the role table's definition by any of its names;
                ' its value becomes the selection key.
                indexColumn = CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(targetIndexField)
                keyValue = Me.DataSource.GetValue(indexColumn).ToString()
                descValue = ""
                ' The description is chosen in order: the Formula result, then the DFKA column's
                ' value, then the key itself. For example, with no Formula or DFKA and a key of
                ' "7", the description is "7".
                If formula <> "" Then
                    ' Get the selected value
                    
                    Dim variables As New System.Collections.Generic.Dictionary(Of String, Object)
                    ' The record is registered under its table code name, so the formula can refer
                    ' to it by that name.
                    variables.Add(CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.TableCodeName, Me.DataSource)
                    descValue = Me.EvaluateFormula(formula, Me.DataSource, "", variables)
                Else
                    If dataFldKeyAlias <> "" Then
                        Dim dataFieldKeyColumn As BaseClasses.Data.BaseColumn = CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(dataFldKeyAlias)
                        descValue = Me.DataSource.GetValue(dataFieldKeyColumn).ToString()
                    Else
                        descValue = keyValue
                    End If
                End If

                ' Keeps the string escaping below from running on Nothing; a missing description
                ' falls back to the key.
                If keyValue Is Nothing Then
                    keyValue = ""
                End If
                If descValue Is Nothing Then
                    descValue = keyValue
                End If

                ' Searches the whole page for the selection list; it is cast to QuickSelector to
                ' read the items already chosen.
                Dim multiSelector As Control = Me.Page.FindControlRecursively("QSSelection")

                Dim selected As Boolean = False
                Dim listitems As ListItemCollection = CType(multiSelector, QuickSelector).Items
                ' The row counts as already chosen when an item with this same text and value is
                ' in the list.
                If listitems.Contains(New ListItem(descValue, keyValue)) Then
                    selected = True
                End If
          
                Dim row As Control
                ' Only direct child controls whose type is exactly HtmlTableRow get the handler;
                ' subclasses and nested rows are skipped.
                For Each row In Me.Controls
                    If row.GetType() Is GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
                        With CType(row, System.Web.UI.HtmlControls.HtmlTableRow)
                            ' Both values go inside single-quoted JavaScript strings. Backslashes
                            ' are doubled first so that later escapes are not doubled again, and
                            ' apostrophes are escaped, so a key of O'Neil becomes O\'Neil. Line
                            ' breaks in the key become \r and \n; in the description they become
                            ' spaces.
                            .Attributes("onclick") = "selectorMultiSelectRowClick(this, '" + multiSelector.ClientID + "', '" + keyValue.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("'", "\'") + "', '" + descValue.Replace("\", "\\").Replace(vbCr, " ").Replace(vbLf, " ").Replace("'", "\'") + "', '');"

                            ' Outside filter multi-selection a click also commits at once; in
                            ' filter mode clicks keep adding to the list until the user commits.
                            If Not fieldFilterMultiSelection Then
                                .Attributes("onclick") &= "CommitSelection();"
                            End If

                            If selected Then
                                ' Replaces any class already on the row so it shows as selected.
                                .Attributes("class") = "QStrSelected"
                            End If
                        End With
                    End If
                Next
            End If

        End Sub

#End Region

#Region "GetFromControls.vb"
        
#End Region

#Region "SaveData.vb"

#Region "Do not modify this method."

        ''' <summary>
        ''' Core evaluator that all the other overloads call. When no evaluator is passed it creates
        ''' one; either way the evaluator's variables are cleared and refilled from the argument.
        ''' The formula runs against the given record, or against this row's DataSource when none is
        ''' given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String, _
                                                    ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                                                    ByVal includeDS As Boolean, _
                                                    ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each variable As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(variable.Key, variable.Value)
                Next
            End If

            
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim resultObj As Object = e.Evaluate(formula)
            ' A formula that yields Nothing shows as an empty string instead of failing on
            ' ToString.
            If resultObj Is Nothing Then
                Return ""
            End If

            ' A format is applied only when one is given and the formula does not contain
            ' "Format(". With format "c", a plain field formula is formatted, while "Format(X,
            ' 'c')" is returned as its ToString.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(resultObj, format)
            End If

            Return resultObj.ToString()

        End Function

        ''' <summary>
        ''' Uses a new evaluator for each call.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String, _
                                                    ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                                                    ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Uses includeDS True and a new evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String, _
                                                    ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        ''' <summary>
        ''' Without variables, the evaluator sees only the record and this calling control.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Lets the caller reuse an evaluator; its existing variables are cleared by the core
        ''' overload.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                                                    ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        ''' <summary>
        ''' Formats nothing and adds no variables.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Passes no record, so this row's own DataSource is used.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Shortest form: this row's DataSource, no format, no variables.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Registers the postback base.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub

        ''' <summary>
        ''' Reloads the record from the store, then validates and copies UI values into it, both of
        ''' which are empty hooks here. It saves only when a value changed, and only then tells the
        ''' parent table to reload.
        ''' </summary>
        Public Overridable Sub SaveData()
            
            Me.LoadData()
            Me.Validate()
            Me.GetUIData()
            If Me.DataSource.IsAnyValueChanged() Then
                Me.DataSource.Save()
               
                ' Finds the enclosing SelectorTableControl by name; its flags make it reload and
                ' rebind its rows.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
            End If
          
            ' Set whether or not anything was saved, so this row reloads in PreRender.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
        
        End Sub

        ''' <summary>
        ''' Always returns Nothing, so this row adds no filter to any query.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Dim hasFiltersSelected As Boolean = False
            Return Nothing
        End Function

        Public Overridable Sub Validate()
        
        End Sub

#End Region

        ''' <summary>
        ''' A new, unsaved record has no stored key, so only existing rows are deleted.
        ''' </summary>
        Public Overridable Sub Delete()

            ' Delete only when the record already exists.

            If Me.IsNewRecord = False Then

                ' Turns the XML key stored at bind time back into a key value for BaseRoleTable.
                Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
                BaseRoleTable.DeleteRecord(pkValue)

                'Setup the DataChanged and ResetData flags in the table control so the that data gets reloaded on the page
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
            End If
        
        End Sub

#End Region
 
#Region "Base Class Data Members"

        ''' <summary>
        ''' Holds UI values from an earlier request for comparison by derived code; it is not read
        ''' anywhere in this class.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property

        ''' <summary>
        ''' Kept in view state under a key specific to this class, so the record id survives
        ''' postbacks. DataBind sets it, and LoadData and GetRecord read it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseSelectorTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseSelectorTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' RegisterPostback and any reload run between StartTransaction and EndTransaction, and
        ''' EndTransaction runs in Finally on both success and failure. An exception is shown to the
        ''' user as a script alert under the key BUTTON_CLICK_MESSAGE instead of failing the page.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            Try

                BaseClasses.Utils.DbUtils.StartTransaction()
                Me.RegisterPostback()

                ' The row reloads only when no error is flagged on the page and a refresh,
                ' DataChanged or ResetData calls for it.
                If Me.Page.ErrorOnPage = False AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the web page if necessary.
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try

        End Sub

#End Region
 
#Region "State Management"

        ''' <summary>
        ''' Adds nothing to the base session handling; override here to save extra control values.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
        
            MyBase.SaveControlsToSession()

        
        End Sub

        ''' <summary>
        ''' Called from DataBind before new values are shown.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
        
            MyBase.ClearControlsFromSession()

            
        End Sub

        ''' <summary>
        ''' Restores IsNewRecord and CheckSum from the strings that SaveViewState wrote. A missing
        ''' or blank value keeps the current setting, and Boolean.Parse reads back the "True" or
        ''' "False" text written by ToString.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim newRecordFlag As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not newRecordFlag Is Nothing AndAlso newRecordFlag.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(newRecordFlag)
            End If
         
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim() <> "" Then
                Me.CheckSum = myCheckSum
            End If

        
        End Sub

        ''' <summary>
        ''' Both values are written before the base save so they are included in the saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ' Save the IsNewRecord property  
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Public Properties"

       
        ''' <summary>
        ''' Typed view of the base _DataSource; the cast fails if the base field holds something
        ''' other than a RoleRecord.
        ''' </summary>
        Public Property DataSource() As RoleRecord
            Get
                Return CType(Me._DataSource, RoleRecord)
            End Get
            Set(ByVal value As RoleRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Typed access to the hosting page, which supplies URL decryption, resource strings and
        ''' the error and refresh flags.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

        ''' <summary>
        ''' Round-trips through view state, so the value survives postbacks.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

   
  
        Private _TotalPages As Integer
        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not persisted and
        ''' are not read inside this class.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
#End Region
  
#Region "Get data from Session"

        ''' <summary>
        ''' Searched below this row on each access; the cast expects a Literal with the id
        ''' "QuickSelectorItem".
        ''' </summary>
        Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

#End Region

        
#Region "Get the Record of the Current Row"

        ''' <summary>
        ''' Lets the page resolve expressions in the URL with this row as the context.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function        
        
        ''' <summary>
        ''' Errors from GetRecord are ignored. A missing record is an error only when the URL
        ''' contains "{", so "Page.aspx?x=1" still works when there is no record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            Dim currentRecord As RoleRecord = Nothing
            Try
                currentRecord = Me.GetRecord()
            Catch ex As Exception
                ' Do nothing
            End Try

            If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Throw an error otherwise
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return Me.EvaluateExpressions(url, arg, CType(currentRecord, BaseClasses.IRecord), bEncrypt)
        End Function
        
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

            Dim currentRecord As RoleRecord = Nothing
            Try
                currentRecord = Me.GetRecord()
            Catch ex As Exception
                ' Do nothing
            End Try

            If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Throw an error otherwise
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            ' When includeSession is False, an extra False argument is passed to the base
            ' evaluation.
            If includeSession Then
                Return Me.EvaluateExpressions(url, arg, CType(currentRecord, BaseClasses.IRecord), bEncrypt)
            Else
                Return Me.EvaluateExpressions(url, arg, CType(currentRecord, BaseClasses.IRecord), bEncrypt, False)
            End If
        End Function

        ''' <summary>
        ''' Returns the rowwise instance of RoleRecord for this control (when iterating over a list of rows).
        ''' </summary>
        Public Overridable Function GetRecord() As RoleRecord
            ' Uses the loaded DataSource first, then fetches the record by its stored id, and
            ' throws a localized error when neither is available.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
#End Region

End Class

#End Region

  
End Namespace
