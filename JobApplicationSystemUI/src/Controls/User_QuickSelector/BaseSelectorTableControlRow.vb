' Renders one selectable row of a quick-selector table backed by a UserRecord, and keeps that
' row's record, display text and client-side click behaviour in step across postbacks. PreRender
' opens a database transaction and, when the page is refreshed or a change or reset flag is set,
' calls LoadData and then DataBind. DataBind sets the row's display text through a formula, then
' calls RegisterRowForSelection, which reads encrypted query-string settings and attaches an
' onclick script that hands the row's index and display values to the page's QuickSelector.
' RecordUniqueId, IsNewRecord and CheckSum survive postbacks through ViewState. SaveData and
' Delete write through BaseUserTable and set DataChanged and ResetData on the parent
' SelectorTableControl so it rebinds.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HTMLControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem

    
#End Region

  
Namespace Controls.User_QuickSelector

#Region "Row Class"
  Public Class BaseSelectorTableControlRow
#Region "Class Constructor"
    Inherits BaseApplicationRecordControl
    ''' <summary>
    ''' Exposes this row's formula evaluation as a DataSource.EvaluateFormulaDelegate; the overload
    ''' bound is the one whose signature matches that delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    Public Sub New() 
      
      ' Starts as an empty Hashtable, so PreviousUIData is never Nothing unless a caller assigns
      ' Nothing through the setter.
      Me._PreviousUIData = New System.Collections.Hashtable
      
    End Sub
    
#End Region    ' Class Constructor

#Region "Control Event Handlers"
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    End Sub
    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub
    
#End Region

#Region "Methods"
    Public Overridable Sub LoadData() 
      ' A key that is Nothing or only whitespace (Trim makes "  " equal "") yields a new unsaved
      ' UserRecord; otherwise the record is fetched by its XML key string.
      If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim.Equals("") = False Then
        Me.DataSource = BaseUserTable.GetRecord(Me.RecordUniqueId, True)
      Else
        Me.DataSource = New UserRecord()
      End If
    End Sub
    
    ''' <summary>
    ''' Order matters: the base bind runs first, session-held control values are cleared, and
    ''' nothing else happens when no DataSource has been loaded.
    ''' </summary>
    Public Overrides Sub DataBind()
    
    
      MyBase.DataBind()

      Me.ClearControlsFromSession()

      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        Return
      End If
    
      ' Set the display text of the Quick Selector item.
      Me.SetQuickSelectorItem()
    
      ' Defaults to new; only a record whose IsCreated is true flips the flag and refreshes
      ' RecordUniqueId from its ID, which Delete and LoadData later rely on.
      Me.IsNewRecord = True
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        
        If Not Me.DataSource.GetID() Is Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
        End If
      End If
      Dim dataChanged as Boolean = false
    
      '
      ' Register this Row's client selection function if in the mode of selecting
      ' rows by calling JavaScript on the client.
      '
      Me.RegisterRowForSelection()
    End Sub
    
    Public Overridable Sub SetQuickSelectorItem()
      ' Uses the single-argument overload, so the formula is evaluated against this row's own
      ' DataSource with no extra variables or format.
      Me.QuickSelectorItem.Text = Me.EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
    End Sub
    
    '
    ' This method sets up the row so that it can be selected correctly.
    ' When the row is clicked, its index value and display value are passed
    ' to the quick selector on the page, and the selection is committed
    ' unless multi-select is active. Rows already in the selector are marked
    ' as selected.
    '
    '   This method does this only if the correct information is supplied via
    '   the query string.
    '
    Public Overridable Sub RegisterRowForSelection()
    
      ' These defaults stand when a query parameter is missing: single-select mode and empty
      ' strings for the target, index column, formula and display column.
      Dim isMultiSelect As Boolean = false
      Dim target As String = ""
      Dim indexColumn As String = ""
      Dim formula As String = ""
      Dim displayedFieldColumn As String = ""
      
      ' Decrypt the target name.
      If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
        target = Me.Page.GetDecryptedURLParameter("Target")
      End If
      
      ' Decrypt the IndexKey - this is used to remember which record is selected when we return.
      If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
        indexColumn = Me.Page.GetDecryptedURLParameter("IndexField")
      End If
      
      ' Decrypt the Formula - this is used to generate the display value for the record.
      If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
        formula = Me.Page.GetDecryptedURLParameter("Formula")
      End If
      
      If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
        displayedFieldColumn = Me.Page.GetDecryptedURLParameter("DFKA")
      End If
      
      If Not String.IsNullOrEmpty(Me.Page.Request("Mode")) Then
        ' Multi-select is on only when the decrypted Mode equals exactly
        ' "FieldFilterMultiSelection"; any other value keeps single-select, which later appends
        ' CommitSelection.
        isMultiSelect = (Me.Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection")
      End If

      ' If the target is not set or the indexColumn is not set then exit this method.
      If target = "" Then
        Return
      End If
    
      If indexColumn = "" Then
        Return
      End If
  
    
      ' Find the column specified by the IndexField querystring value.
      Dim theIndexColumn As BaseColumn = DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexColumn)
      ' The index value is the row's value in the column named by IndexField, looked up by any of
      ' its names, then turned into text.
      Dim indexValue As String = DataSource.GetValue(theIndexColumn).ToString()
      Dim displayValue As String = ""
      
      ' Find the display value - Check for DisplayExpression, DisplayedFieldKeyAlias and value in indexValue. 
      If formula <> "" Then
          Dim newDictionary as new Dictionary(Of String, Object)()
          newDictionary.Add(DataSource.TableAccess.TableDefinition.TableCodeName, DataSource)
        displayValue = Me.EvaluateFormula(formula, CType(DataSource, BaseRecord), "", newDictionary)
      ElseIf displayedFieldColumn <> "" Then
        Dim theDisplayColumn As BaseColumn = DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayedFieldColumn)
        displayValue = DataSource.GetValue(theDisplayColumn).ToString()
      Else
        displayValue = indexValue
      End If
      
      ' Guards keep the script building below from failing on Nothing, with a missing display
      ' value falling back to the index value.
      If indexValue Is Nothing Then
        indexValue = ""
      End If
      If displayValue Is Nothing Then
        displayValue = indexValue
      End If
      
      
      ' Find the selector that this row belongs to.
      Dim mySelector As QuickSelector = CType(Me.Page.FindControlRecursively("QSSelection"), QuickSelector)
      Dim isSelected As Boolean = False
      
      ' Check if this should be set as selected row on the selector.
      Dim selectedList As ListItemCollection = mySelector.Items

      ' ListItem equality compares both text and value, so a row counts as selected only when both
      ' match; an item ("Smith", "42") matches display "Smith" with index "42", but not display
      ' "Smith J." with index "42".
      If selectedList.Contains(New ListItem(displayValue, indexValue)) Then
        isSelected = True
      End If
      
      
       
      ' Iterate through all the row controls that are in this row.
      For Each ctl As System.Web.UI.Control In Controls
        ' The type test is exact and covers only this row's direct child controls, so nested rows
        ' and subclasses of HtmlTableRow are not wired.
        If ctl.GetType() = GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
        
          Dim htmlRow As System.Web.UI.HtmlControls.HtmlTableRow = CType(ctl, System.Web.UI.HtmlControls.HtmlTableRow)

          ' Backslashes are escaped first so the escapes added afterwards are not doubled. The
          ' index keeps line breaks as \r and \n escapes, while the display text turns them into
          ' spaces; apostrophes are escaped for the single-quoted script strings, so O'Neil
          ' becomes O\'Neil.
          htmlRow.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" & mySelector.ClientId & "', '" & indexValue.Replace("\", "\\").Replace(ChrW(13), "\r").Replace(ChrW(10), "\n").Replace("'", "\'") & "', '" _
            & displayValue.Replace("\", "\\").Replace(ChrW(13), " ").Replace(ChrW(10), " ").Replace("'", "\'") _
            & "', '');"
        
          ' Add the selection process to the row so that when it is clicked it is selected
          If Not isMultiSelect Then
            ' In single-select mode a click records the value and commits it at once; in
            ' multi-select mode the click only toggles the row.
            htmlRow.Attributes("onclick") &= "CommitSelection();"
          End If
          
          If isSelected Then
            ' Replaces any class the row already had, so rows already in the selector show with
            ' the selected style.
            htmlRow.Attributes("class") = "QStrSelected"
          End If
          
        End If ' If Control is an HtmlTableRow
      Next ' Controls for this SelectorRowControl
    
    End Sub  'RegisterRowForSelection

    ''' <summary>
    ''' All other overloads funnel into this one. A passed-in evaluator is reused, so its variables
    ''' are cleared first to keep values from an earlier call out of this one.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = new FormulaEvaluator()
      End If

      e.Variables.Clear()

      If Not (variables Is Nothing) Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
            e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If
      
      If dataSourceForEvaluate Is Nothing then
        ' With no record supplied, the formula runs against this row's own DataSource.
        e.DataSource = CType(DataSource, BaseRecord)
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      e.CallingControl = Me
      
      Dim value As Object = e.Evaluate(formula)
        
      ' A formula that evaluates to Nothing renders as an empty string rather than failing on
      ' ToString.
      If value Is Nothing Then
        Return ""
      End If
      
      ' The format is applied only when the formula does not already call Format(, so a formula
      ' such as Format(x, "c") with format "c" is not formatted twice and returns its own text.
      If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then
          Return BaseFormulaUtils.Format(value, format)
        End If
      End If
      
      Return value.ToString()
    End Function
    
    ''' <summary>
    ''' Convenience overloads: unless given, the format and variables are Nothing, includeDS is true
    ''' and a fresh evaluator is created.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, true, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, true, Nothing)
    End Function
    
    Public Overridable Sub RegisterPostback() 
    End Sub
    
    ''' <summary>
    ''' The record is reloaded from RecordUniqueId before Validate and GetUIData, which are empty
    ''' here and left for overrides. The parent table is flagged only when something was saved, but
    ''' this row's own flags are always set so PreRender reloads it.
    ''' </summary>
    Public Overridable Sub SaveData()
      Me.LoadData()
      Me.Validate()
      Me.GetUIData()

      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        ' Setting DataChanged and ResetData on the enclosing SelectorTableControl makes the table
        ' rebind after the save.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
      End If
      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    Public Overridable Sub GetUIData()
    End Sub
    
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        Dim hasAtLeastOneFilter As Boolean = False


      Return Nothing
    End Function
    
    Public Overridable Sub Validate()
    End Sub
    
    ''' <summary>
    ''' A new record has no stored key, so there is nothing to delete; otherwise the XML key written
    ''' during DataBind is parsed back into a key value.
    ''' </summary>
    Public Overridable Sub Delete()
    
      If Me.IsNewRecord = True Then
        Return 
      End If

      Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
      BaseUserTable.DeleteRecord(pkValue)

      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
    End Sub
    
    ''' <summary>
    ''' Reload and rebind run inside one transaction and only when the page has no error and a
    ''' refresh, change or reset is pending. Any exception becomes a client alert with its message,
    ''' and the transaction is ended in either case.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    
      Try
        DbUtils.StartTransaction
        Me.RegisterPostback
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OR Me.DataChanged OR Me.ResetData) Then
          Me.LoadData
          Me.DataBind()
        End If
        
      Catch ex As Exception
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    
    End Sub
    
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

    End Sub
    
    ''' <summary>
    ''' Restores the values that SaveViewState wrote as strings; a missing or blank entry leaves the
    ''' current value, and "True" or "False" parse back into IsNewRecord.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
      If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If

      Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
          Me.CheckSum = myCheckSum
        End If
    End Sub 'LoadViewState
    
    ''' <summary>
    ''' The entries are written before the base call, so they are included in the state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
    
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState
    End Function
    
#End Region
  
#Region "Event Handler Delegators"

#End Region
  
#Region "Helper Properties"

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal value As System.Collections.Hashtable)
        Me._PreviousUIData = value
      End Set
    End Property
    Private _PreviousUIData As System.Collections.Hashtable
    

    ''' <summary>
    ''' Held in ViewState under its own key so the record's identity survives postbacks.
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
    ''' Shadows the base DataSource with a UserRecord-typed view over the same backing field; CType
    ''' throws if that field holds a different record type.
    ''' </summary>
    Public Shadows Property DataSource() As Business.UserRecord
      Get
        Return CType(Me._DataSource, Business.UserRecord)
      End Get
      Set(ByVal value As Business.UserRecord)
        Me._DataSource = value
      End Set
    End Property
  
    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(ByVal value As String)
        Me._checkSum = value
      End Set
    End Property
    Private _checkSum As String
    
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property
    Private _TotalPages As Integer
    
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal value As Integer)
        Me._PageIndex = value
      End Set
    End Property
    Private _PageIndex As Integer
    
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Private _DisplayLastPage As Boolean


    ''' <summary>
    ''' Looked up on every access by the ID "QuickSelectorItem" and cast to a Literal.
    ''' </summary>
    Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    
  
#End Region


#Region "Methods to Access Values from Url"

    ''' <summary>
    ''' Redirect URLs are expanded by the page with this row as the context that supplies record
    ''' values.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, ByVal arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, ByVal arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' A failure to obtain the record is swallowed; a record is required only when the URL contains
    ''' "{", so "Page.aspx" still works with no record while "Page.aspx?id={ID}" throws.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String

        Dim rec As UserRecord = Nothing
        
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            
        End Try
        
        
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If    

        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
      
    End Function
    
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean, includeSession as Boolean) As String
        Dim rec As UserRecord = Nothing
        
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            
        End Try
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
                
        ' When session values are excluded, the five-argument overload is called with false;
        ' otherwise the default overload is used.
        If includeSession Then 
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, false)
        End If
      
    End Function

    ''' <summary>
    ''' Prefers the loaded DataSource, then fetches by RecordUniqueId, and throws a resource-text
    ''' error when neither is available.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRecord
      If Not Me.DataSource Is Nothing Then
           Return CType(Me.DataSource, UserRecord)
      End If
        
      If Not Me.RecordUniqueId Is Nothing Then
           Return BaseUserTable.GetRecord(Me.RecordUniqueId, True)
      End If
        
      Throw new Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
      
    End Function  
  
    ''' <summary>
    ''' Shadows Page with the application page type so its helpers, such as URL decryption and
    ''' resource lookup, can be called directly.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property
    
#End Region

  End Class

#End Region

End Namespace
