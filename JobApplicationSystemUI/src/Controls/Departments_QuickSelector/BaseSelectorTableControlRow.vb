Imports BaseClasses.Data.SqlProvider
Imports System.Collections

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports System.Data.Common
Imports System.Collections.Generic
Imports JobApplicationSystem.Data
Imports BaseClasses.Data.BaseFilter

Namespace Controls.Departments_QuickSelector

#Region "Section 2: Do not modify this section."

Public Class BaseSelectorTableControlRow
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' This delegate is bound to this instance, and EvaluateFormula is overridable, so overrides in
    ''' SelectorTableControlRow are the ones called.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ' To customize, override this method in SelectorTableControlRow.
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Public Overridable Sub LoadData()
    ' Load a record and bind it to the control.
    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        ' Load the Record based on the record id
        Me.DataSource = Business.DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
    Else
        ' Create a new record since we could not find one to load.
        Me.DataSource = New Business.DepartmentsRecord()
    End If
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Public Overrides Sub DataBind() 
    ' The DataBind method binds the data from the record to the user interface.

    ' The following code binds each control to its corresponding 
    ' table field.  Notice that the data binding will only occur for those  
    ' columns whose Selected property has been set to true in the query.
    ' To override any of the default data binding changes, simply 
    ' place all of your modifications after the call to this base method.
    MyBase.DataBind()

    ' Session-held control values are cleared on every bind, even when there is no record to bind.
    Me.ClearControlsFromSession()
    
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
        ' With no record, IsNewRecord, the display text and the row selection are all left
        ' untouched.
        Return
    End If

    ' Configure the getQuickSelectorDisplayText method as the one to use to fill the QuickSelector.
    SetQuickSelectorItem()

    ' Set IsNewRecord to True. This maybe set to false it the databind is successful if the record does exist in the db.
    Me.IsNewRecord = True

    ' IsCreated means the record exists in the database. RecordUniqueId is then refreshed as the
    ' key's XML form, which Delete parses back with XmlToKey.
    If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False

        'set the RecordUniqueId.
        If Not Me.DataSource.GetID() Is Nothing Then
            Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
        End If
    End If
    
    Dim selected As Boolean = False

    'check if row needs to be selected on page load
    RegisterRowForSelection()

End Sub

    'For customization set SelectorTableControlRow.SetQuickSelectorItem
Public Overridable Sub SetQuickSelectorItem()
    ' The display text comes from the parent table control's GetQuickSelectorDisplayText,
    ' evaluated with this row as the argument.
    Me.QuickSelectorItem.Text = EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
    
End Sub

    ' 'To customize, override this method in the SelectorTableControlRow class.
Public Overridable Sub RegisterRowForSelection()
    'check whether the current row is to be selected
    Dim targetField As String = ""
    Dim name As String = ""
    Dim formula As String = ""
    Dim dfka As String = ""
    Dim bIsMultiSelect As Boolean = False

    ' Each parameter is decrypted only when it is present in the request. Missing parameters stay
    ' as empty strings.
    If Not String.IsNullOrEmpty(Page.Request("Target")) Then
        targetField = Page.GetDecryptedURLParameter("Target")
    End If

    If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
        name = Page.GetDecryptedURLParameter("IndexField")
    End If

    If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
        formula = Page.GetDecryptedURLParameter("Formula")
    End If

    If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
        dfka = Page.GetDecryptedURLParameter("DFKA")
    End If

    If Not String.IsNullOrEmpty(Page.Request("Mode")) Then
        ' Multi-select is on only when Mode decrypts to exactly FieldFilterMultiSelection. Any
        ' other value means single select.
        bIsMultiSelect = (Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection")
    End If

    ' Rows are wired for selection only when a Target parameter was passed. Without IndexField
    ' there is no column to match, so no onclick handler is set.
    If targetField <> "" Then
        If name = "" Then
            Return
        End If

        'get ColumnValue to be matched with current row
        Dim ColumnValue As BaseColumn = CType(Me.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(name)

        Dim value As String = CType(Me.DataSource, PrimaryKeyRecord).GetValue(ColumnValue).ToString
        Dim textValue As String = ""

        ' The display text is chosen in this order: the Formula parameter, then the DFKA column,
        ' then the matched column value itself.
        If formula <> "" Then
            Dim variables As New Dictionary(Of String, Object)
            ' The record is exposed to the formula under its table code name, so the formula can
            ' refer to it by that name.
            variables.Add(CType(Me.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.TableCodeName, Me.DataSource)
            textValue = EvaluateFormula(formula, CType(Me.DataSource, PrimaryKeyRecord), "", variables)
        ElseIf dfka <> "" Then
            'get DFKAColumnValue
            Dim DFKAColumnValue As BaseColumn = CType(Me.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(dfka)
            textValue = CType(Me.DataSource, PrimaryKeyRecord).GetValue(DFKAColumnValue).ToString
        Else
            textValue = value
        End If

        If value Is Nothing Then
            value = ""
        End If

        If textValue Is Nothing Then
            textValue = value
        End If
        
        Dim selectionListBox As BaseClasses.Web.UI.WebControls.QuickSelector = DirectCast(Page.FindControlRecursively("QSSelection"), BaseClasses.Web.UI.WebControls.QuickSelector)

        Dim bIsSelected As Boolean = False
        Dim itemList As System.Web.UI.WebControls.ListItemCollection = selectionListBox.Items
        ' ListItem equality compares both Text and Value. The row is marked only when an item in
        ' QSSelection has exactly this display text and this value.
        If (itemList.Contains(New System.Web.UI.WebControls.ListItem(textValue, value))) Then

            bIsSelected = True

        End If

        For Each tr As System.Web.UI.Control In Me.Controls
            ' This is an exact type match, so controls derived from HtmlTableRow are skipped. Only
            ' direct children of this row control are examined.
            If tr.GetType() Is GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
                Dim selectorRow As System.Web.UI.HtmlControls.HtmlTableRow = CType(tr, System.Web.UI.HtmlControls.HtmlTableRow)
                ' Backslashes are doubled first, so the backslashes added by the later
                ' replacements are not doubled again. The value keeps line breaks as \r and \n,
                ' but the display text turns them into spaces. For example, O'Neil becomes O\'Neil
                ' inside the single-quoted JavaScript argument.
                selectorRow.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" & selectionListBox.ClientID & "', '" & value.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("'", "\'") & "', '" & textValue.Replace("\", "\\").Replace(vbCr, " ").Replace(vbLf, " ").Replace("'", "\'") & "', '');"

                If Not bIsMultiSelect Then
                    ' In single-select mode a click also commits the selection at once. In
                    ' multi-select mode the user picks several rows and commits separately.
                    selectorRow.Attributes("onclick") = selectorRow.Attributes("onclick") & "CommitSelection();"
                End If

                If bIsSelected Then
                    selectorRow.Attributes("class") = "QStrSelected"
                End If
            End If
        Next tr
    End If    
End Sub


    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If e Is Nothing Then
        e = New FormulaEvaluator
    End If
    
    ' The evaluator's variables are cleared first, so a caller-supplied evaluator carries nothing
    ' over from an earlier call.
    e.Variables.Clear()

    If Not (variables Is Nothing) Then
        Dim varEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
        While varEnumerator.MoveNext()
            e.Variables.Add(varEnumerator.Current.Key, varEnumerator.Current.Value)
        End While
    End If

    If (dataSourceForEvaluate Is Nothing) Then
        e.DataSource = Me.DataSource
    Else
        e.DataSource = dataSourceForEvaluate
    End If
    
    e.CallingControl = Me
    
    Dim result As Object = e.Evaluate(formula)

    ' A formula that evaluates to nothing yields an empty string, never Nothing.
    If (result Is Nothing) Then
        Return ""
    End If

    If Not String.IsNullOrEmpty(format) Then
        ' The format is applied only when the formula does not call Format( itself, so the result
        ' is not formatted twice.
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
            Return BaseFormulaUtilsGEN.Format(result, format)
        End If
    End If
    
    Return result.ToString()
End Function


    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
End Function

    ' Expression Evaluation method for SelectorTableControlRow
Public Overridable Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
End Function

    ' To customize, override this method in SelectorTableControlRow.
Public Overridable Sub RegisterPostback()
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Public Overridable Sub SaveData()
    ' First we load the data again so that we can check for changes
    Me.LoadData()
    
    ' Validate the data before saving
    Me.Validate()

    ' Get the data from the UI
    Me.GetUIData()

    ' Check to see if any values changes so that we don't save un-necessarily
    If Me.DataSource.IsAnyValueChanged Then
        ' Save the record
        Me.DataSource.Save()
        ' The parent table is flagged only when something was actually saved.
        CType(MiscUtils.GetParentControlObject(Me,"SelectorTableControl"), SelectorTableControl).DataChanged = true
        CType(MiscUtils.GetParentControlObject(Me,"SelectorTableControl"), SelectorTableControl).ResetData = true
    End If

    
    ' The row is always flagged, which forces a reload and rebind in PreRender.
    Me.DataChanged = True
    Me.ResetData = True
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Public Overridable Sub GetUIData()
End Sub

    ' To customize, override this method in SelectorTableControlRow.
Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
    
    Dim bUsingFilterField As Boolean = False

    Return Nothing

End Function

    ' ** Do not modify this method.  Method is for backward compatibility only
Public Overridable Sub Validate()
    
    
End Sub


    ' To Customize, you can override this method in the SelectorTableControlRow class.
Public Overridable Sub Delete()
    ' Delete the data
    If (Me.IsNewRecord) Then
        ' A new record has no database row, so there is nothing to delete.
        Exit Sub
    End If
    Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    
    Business.DepartmentsTable.DeleteRecord(pkVal)

    ' Flagging the parent makes it reload its rows, so the deleted row disappears.
    CType(MiscUtils.GetParentControlObject(Me,"SelectorTableControl"), SelectorTableControl).DataChanged = True
    CType(MiscUtils.GetParentControlObject(Me,"SelectorTableControl"), SelectorTableControl).ResetData = True

End Sub 


#Region "Connectors"


    ' Event handler for the PreRender event of the panel
    ' If certain conditions are met, then force a reloaddata
Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' Determine whether to reload data.
    ' If the event that caused postback was caused by one of the buttons
    '    on this control (or a control within this control) then
    '    do not reload data
    Try
        ' The reload runs inside a transaction. The Finally block always ends it, and any error is
        ' shown to the user as an alert instead of being thrown.
        DbUtils.StartTransaction
    
        ' Register the Postback method for the current Control
        RegisterPostback()

        ' Data is not rebound when the page has an error, or on a refresh where nothing changed.
        ' Otherwise the record is reloaded from the database and bound again.
        If Page.ErrorOnPage OrElse (Page.IsPageRefresh AndAlso Not Me.DataChanged AndAlso Not Me.ResetData) Then
            ' No need to do anything
        Else
            ' Re-load the data
            LoadData()
            DataBind()
        End If
    Catch ex As Exception
        ' Report the error message to the end user
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try


End Sub

    ' Saves the control information that has changed to session
Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    

End Sub

    ' Clears the controls in the UI from the session
Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    
End Sub

#End Region

#Region "Private Members"

    Private _PreviousUIData As New Hashtable

    ' To customize, override this method.
Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    
    MyBase.LoadViewState(savedState)
    
    'Set IsNewRecord from ViewState 
    Dim isNewRec As String = CType(ViewState("IsNewRecord"), String)
    If isNewRec IsNot Nothing AndAlso isNewRec.Trim() <> "" Then
        ' IsNewRecord round-trips through ViewState as "True" or "False", as written by
        ' SaveViewState.
        Me.IsNewRecord = Boolean.Parse(isNewRec)
    End If
    
    'Set checksum
    Dim cs As String = CType(Me.ViewState("CheckSum"), String)
    If cs IsNot Nothing AndAlso cs.Trim() <> "" Then
        Me.CheckSum = cs
    End If
    
    
End Sub

    ' To customize, override this method.
Protected Overrides Function SaveViewState() As Object
    'keep track of  new or existing row
    Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
    ' The checksum is kept in ViewState so it survives postbacks together with IsNewRecord.
    Me.ViewState("CheckSum") = Me.CheckSum
    
    
    Return MyBase.SaveViewState()
End Function

    'private variable for the checksum.
    #Region "DataProperties"
Dim _checkSum As String

    ' To customize, override this property in the SelectorTableControlRow.
Public Overridable Property CheckSum() As String
    Get
        Return _checkSum
    End Get
    Set(ByVal Value As String)
        _checkSum = Value
    End Set
End Property

#End Region


#End Region  
        
#Region "Helper Properties"
    
Public Overridable Property PreviousUIData() As Hashtable
    Get
        Return _PreviousUIData
    End Get
    Set(ByVal value As Hashtable)
        _PreviousUIData = value
    End Set
End Property


Public Property RecordUniqueId() As String
    Get
        ' The record key lives in ViewState, so it survives postbacks even when DataSource is not
        ' reloaded.
        Return CType(Me.ViewState("BaseSelectorTableControlRow_Rec"), String)
    End Get
    Set(ByVal Value As String)
        Me.ViewState("BaseSelectorTableControlRow_Rec") = Value
    End Set
End Property

Public Shadows Property DataSource() As Business.DepartmentsRecord
    Get
        Return CType(Me._DataSource, Business.DepartmentsRecord)
    End Get
    Set(ByVal value As Business.DepartmentsRecord)
        Me._DataSource = value
    End Set
End Property
 'Parent property
Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
        Return CType(MyBase.Page, BaseApplicationPage)
    End Get
End Property

#Region "TotalPages Property"
Dim _TotalPages As Integer
 'TotalPages property
Public Property TotalPages() As Integer
    Get
        Return _TotalPages
    End Get
    Set(ByVal Value As Integer)
        _TotalPages = Value
    End Set
End Property

#End Region

#Region "PageIndex Property"
Dim _PageIndex As Integer
 'PageIndex property
Public Property PageIndex() As Integer
    Get
        Return _PageIndex
    End Get
    Set(ByVal Value As Integer)
        _PageIndex = Value
    End Set
End Property

#End Region

#Region "DisplayLastPage Property"
Dim _DisplayLastPage As Boolean
 'DisplayLastPage property
Public Property DisplayLastPage() As Boolean
    Get
        Return _DisplayLastPage
    End Get
    Set(ByVal Value As Boolean)
        _DisplayLastPage = Value
    End Set
End Property

#End Region

Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
    Get
        ' The literal is looked up by ID on every access. If no control has that ID, the lookup
        ' yields Nothing.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
    End Get
End Property
        
#End Region

#Region "Helper Functions"

        ' To Customize, override this function in SelectorTableControlRow.
Public Overridable Function GetRecord() As Business.DepartmentsRecord
    
        'if current record is available, then return it
        If Not Me.DataSource Is Nothing Then
            ' An already loaded record is returned as is. Only when none is loaded is the record
            ' fetched by RecordUniqueId, and with neither an error is thrown.
            Return Me.DataSource
        End If
        
        'retrieve record if it is not available
        ' Obtain the primary key of the record using 
        ' the RecordUniqueId hidden field.
        If Not Me.RecordUniqueId Is Nothing Then
            Return Business.DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
        End If

        ' Throw an error, the code should not have gotten to this point.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    
End Function

' To customize this functionality, you should override the following overload methods
'    EvaluateExpressions in SelectorTableControlRow
Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    ' The page evaluates the URL's expressions with this row as the context.
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
End Function

' To customize this functionality, you should override the following overload methods
'    EvaluateExpressions in SelectorTableControlRow
Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
End Function

    ' Evaluates the expression and returns the output
Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As Business.DepartmentsRecord = Nothing
    ' A failure to get the record is ignored here. It matters only when the URL contains an
    ' expression in braces; a URL without braces is evaluated with no record.
    Try
        rec = Me.GetRecord()
    Catch
    End Try
        
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        'Indicates that expressions do exist, but cannot be evaluated
         Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
        
    Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    
End Function

    ' Evaluates the expression and returns the output
Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Dim rec As Business.DepartmentsRecord = Nothing
    
    Try
        rec = Me.GetRecord()
    Catch
    End Try
        
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        'Indicates that expressions do exist, but cannot be evaluated
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
        
    ' When includeSession is false, the overload that takes an explicit False flag is used.
    If includeSession Then
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
    
End Function

#End Region

End Class

#End Region
    
End Namespace
