' Shows one JobOpenings record as a row of a quick-selector table and makes clicking the row pick
' that record on the client. PreRender drives each cycle inside a database transaction: on page
' refresh, or when DataChanged or ResetData is set, LoadData rebuilds the record from
' RecordUniqueId and DataBind fills the display text. DataBind then has RegisterRowForSelection
' read the selector settings from request parameters and set each table row's onclick script and
' selected style. RecordUniqueId, IsNewRecord and CheckSum survive postbacks through ViewState,
' while the record itself is rebuilt each time. SaveData and Delete flag both this row and the
' parent SelectorTableControl so their next PreRender reloads.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections

Imports System.Collections.Generic
Imports System.ComponentModel


Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region


Namespace Controls.JobOpenings_QuickSelector

#Region "Section 1: Do not modify this section."

Public Class BaseSelectorTableControlRow
        Inherits BaseApplicationRecordControl

  ''' <summary>
  ''' Binds EvaluateFormula to the data layer's delegate type so data-source code can call back into
  ''' this row's formula evaluation; the overload bound is the one whose signature matches that
  ''' delegate.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Section 2: There are no user accessible properties above this line."


#End Region

#Region "Page_Load event"

  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    
  End Sub


  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
     
  End Sub

#End Region

#Region "Load data from database"

  ''' <summary>
  ''' A blank or whitespace-only id counts as no id, so the row gets a new, unsaved record instead
  ''' of a lookup.
  ''' </summary>
  Public Overridable Sub LoadData()
    If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
      Me.DataSource = BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      Return
    End If

    ' Create a new record if necessary.
    Me.DataSource = new JobOpeningsRecord()
  End Sub

#End Region

#Region "Populate the UI controls"

  ''' <summary>
  ''' Rebinds the row from DataSource; the early return below keeps RegisterRowForSelection from
  ''' ever running without a record.
  ''' </summary>
  Public Overrides Sub DataBind()
    MyBase.DataBind()
    ClearControlsFromSession()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Return
    End If

    ' Call the Set methods for each controls on the panel
    SetQuickSelectorItem()
    ' A record not yet created in storage stays new; for a stored one the id is rewritten as XML,
    ' the form Delete parses back with KeyValue.XmlToKey.
    Me.IsNewRecord = True
    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False
      If Me.DataSource.GetID IsNot Nothing Then
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If
    Dim selected As Boolean = False
    
    RegisterRowForSelection()

  End Sub

  Public Overridable Sub SetQuickSelectorItem()


    ' The formula names the parent table and this row; a formula that yields Nothing leaves the
    ' literal empty, because EvaluateFormula returns "" for it.
    Me.QuickSelectorItem.Text = System.Convert.ToString(Me.EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)"))
    
  End Sub

  ''' <summary>
  ''' Builds the client-side click handler for this row from the selector's request parameters and
  ''' the record's values.
  ''' </summary>
  Public Overridable Sub RegisterRowForSelection()
    Dim strTargetControl As String = ""
    Dim strIndexField As String = ""
    Dim strFormula As String = ""
    Dim strKeyAttribute As String = ""
    Dim bIsMultiSelect As Boolean = False

    ' Each setting is read only when the raw request value is non-empty, so absent parameters keep
    ' their defaults; multi-select needs Mode to equal "FieldFilterMultiSelection" exactly.
    If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then strTargetControl = CStr(Me.Page.GetDecryptedURLParameter("Target"))
    If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then strIndexField = CStr(Me.Page.GetDecryptedURLParameter("IndexField"))
    If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then strFormula = CStr(Me.Page.GetDecryptedURLParameter("Formula"))
    If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then strKeyAttribute = CStr(Me.Page.GetDecryptedURLParameter("DFKA"))
    If Not String.IsNullOrEmpty(Me.Page.Request("Mode")) Then bIsMultiSelect = (CStr(Me.Page.GetDecryptedURLParameter("Mode")) = "FieldFilterMultiSelection")

    ' Without a target control or an index field no row gets a click handler.
    If strTargetControl = "" Then Exit Sub
    If strIndexField = "" Then Exit Sub
    Dim strIndexValue As String
    Dim strDisplayValue As String
    Dim colIndexField As BaseClasses.Data.BaseColumn
    Dim colKeyAttribute As BaseClasses.Data.BaseColumn

    ' The index column is looked up by any of its names, and its value becomes the key sent to the
    ' client.
    colIndexField = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(strIndexField)
    strIndexValue = Me.DataSource.GetValue(colIndexField).ToString()

    strDisplayValue = ""
    ' Display text precedence: the Formula parameter, then the DFKA column, then the key itself;
    ' with neither given, a key of "17" is also shown as "17".
    If strFormula <> "" Then
      Dim exprVariables As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
      ' The record is exposed to the formula under its table's code name, alongside the DataSource
      ' passed in.
      exprVariables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, CType(Me.DataSource, Object))
      strDisplayValue = Me.EvaluateFormula(strFormula, Me.DataSource, "", exprVariables)
    ElseIf strKeyAttribute <> "" Then
      colKeyAttribute = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(strKeyAttribute)
      strDisplayValue = Me.DataSource.GetValue(colKeyAttribute).ToString()
    Else
      strDisplayValue = strIndexValue
    End If

    ' Nothing values fall back so the script strings below can always be built; a missing display
    ' text reuses the key.
    If strIndexValue Is Nothing Then strIndexValue = ""
    If strDisplayValue Is Nothing Then strDisplayValue = strIndexValue
    Dim qsSelect As BaseClasses.Web.UI.WebControls.QuickSelector = CType(Page.FindControlRecursively("QSSelection"), BaseClasses.Web.UI.WebControls.QuickSelector)
    Dim foundSelected As Boolean = False
    Dim scItems As ListItemCollection = qsSelect.Items
    ' The row counts as already selected when the selector holds an item with the same text and
    ' value.
    If scItems.Contains(New ListItem(strDisplayValue, strIndexValue)) Then foundSelected = True
    Dim ctl As Control
    ' Only direct children of this control whose type is exactly HtmlTableRow are wired;
    ' subclasses are skipped by the exact type comparison.
    For Each ctl In Me.Controls
      If ctl.GetType Is GetType(HtmlControls.HtmlTableRow) Then
        Dim r As HtmlControls.HtmlTableRow = CType(ctl, HtmlControls.HtmlTableRow)
         ' Backslashes are escaped first so the escapes added later are not doubled; single quotes
         ' become \' so the quoted JavaScript arguments stay intact, e.g. O'Brien becomes
         ' O\'Brien. Line breaks become \r and \n in the key but spaces in the display text.
         r.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" + qsSelect.ClientID + "', '" + strIndexValue.Replace("\", "\\").Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n").Replace("'", "\'") + "', '" + strDisplayValue.Replace("\", "\\").Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ").Replace("'", "\'") + "', '');"
        ' In single-select mode a click also commits at once; in multi-select mode the user
        ' commits separately.
        If Not bIsMultiSelect Then r.Attributes("onclick") &= "CommitSelection();"
        If foundSelected Then r.Attributes("class") = "QStrSelected"
      End If
    Next
  End Sub

#End Region

#Region "Methods related to sql generation"

  ''' <summary>
  ''' Every overload ends here: the evaluator's variables are cleared and refilled from the
  ''' argument, the record defaults to this row's DataSource, and this row is set as the calling
  ''' control.
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If e Is Nothing Then e = New FormulaEvaluator()
    e.Variables.Clear()
    If variables IsNot Nothing Then
      For Each x As KeyValuePair(Of String, Object) In variables
        e.Variables.Add(x.Key, x.Value)
      Next
    End If
    If dataSourceForEvaluate Is Nothing Then
      e.DataSource = Me.DataSource
    Else
      e.DataSource = dataSourceForEvaluate
    End If
    e.CallingControl = Me
    Dim result As Object = e.Evaluate(formula)

    ' A Nothing result becomes "". A format is applied only when the formula text lacks "Format(":
    ' with format "C" and formula "Salary" the result is formatted, but a formula already calling
    ' Format( returns result.ToString() unchanged.
    If result Is Nothing Then Return ""
    If Not String.IsNullOrEmpty(format) Then
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return BaseFormulaUtilsGEN.Format(result, format)
      End If
    End If
    Return result.ToString()
  End Function

  ''' <summary>
  ''' The shorter overloads below only fill in defaults: no format, no variables, includeDS True,
  ''' and a new evaluator.
  ''' </summary>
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

  Public Overridable Sub RegisterPostback()
  End Sub

  ''' <summary>
  ''' Reloads the stored record before validating and reading UI values, so edits apply to fresh
  ''' data; it saves only when some value changed, and only then flags the parent table, while this
  ''' row is always flagged for reload.
  ''' </summary>
  Public Overridable Sub SaveData()

    LoadData()
    Validate()

    GetUIData()
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()
      ' The parent is found by the name "SelectorTableControl" and cast to that type so its reload
      ' flags can be set.
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.JobOpenings_QuickSelector.SelectorTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.JobOpenings_QuickSelector.SelectorTableControl).ResetData = True
    End If
    DataChanged = True
    ResetData = True
  End Sub

  Public Overridable Sub GetUIData()

  End Sub
  
  ''' <summary>
  ''' Returns Nothing, so this row adds no filter.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
    
    Dim hasFilters As Boolean = False

    Return Nothing
  End Function

  Public Overridable Sub Validate()
  End Sub

  Public Overridable Sub Delete()
    ' A new record was never stored, so there is nothing to delete; otherwise the key comes from
    ' the XML id written in DataBind.
    If Me.IsNewRecord Then Return
    Dim pk As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    JobOpeningsTable.DeleteRecord(pk)
    
    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.JobOpenings_QuickSelector.SelectorTableControl).DataChanged = True
    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.JobOpenings_QuickSelector.SelectorTableControl).ResetData = True
  End Sub

#End Region

#Region "Event handlers."

  ''' <summary>
  ''' Reload runs inside a transaction that the Finally block always ends; any exception is shown to
  ''' the user as a script alert instead of being rethrown.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      ' Reload is skipped when the page reports an error; otherwise it happens on refresh or after
      ' this row was flagged changed or reset.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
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

  End Sub

  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

  End Sub

#End Region

#Region "Public methods."

  ''' <summary>
  ''' State is restored only when a non-blank value was stored; Boolean.Parse accepts the
  ''' "True"/"False" text that SaveViewState writes.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecord As String = CStr(ViewState("IsNewRecord"))
    If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecord)
    End If
    Dim myCheckSum As String = CStr(ViewState("CheckSum"))
    If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If
  End Sub

  Protected Overrides Function SaveViewState() As Object
    ' The values are put into ViewState before the base call so they are part of the state it
    ' returns.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState()
  End Function

  Private _PreviousUIData As New System.Collections.Hashtable
  Public Overridable Property PreviousUIData() As System.Collections.Hashtable
    Get
      Return Me._PreviousUIData
    End Get
    Set(ByVal value As System.Collections.Hashtable)
      Me._PreviousUIData = value
    End Set
  End Property

  ''' <summary>
  ''' The record key lives in ViewState, so it survives postbacks, while DataSource must be rebuilt
  ''' from it by LoadData.
  ''' </summary>
  Public Property RecordUniqueId() As String
    Get
      Return CType(ViewState("BaseSelectorTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As string)
      ViewState("BaseSelectorTableControlRow_Rec") = value
    End Set
  End Property

  ''' <summary>
  ''' A typed view of the base record field; the cast throws if a record of another type was stored
  ''' there.
  ''' </summary>
  Public Shadows Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
    Get
      Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
    End Get
    Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
      Me._DataSource = value
    End Set
  End Property
   
  Dim _checkSum as String
  Public Overridable Property CheckSum() As String
    Get
      Return _checkSum
    End Get
    Set(ByVal value As String)
       _checkSum = value
    End Set
  End Property


  Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean
   
#End Region

#Region "Control Properties."
       
  ''' <summary>
  ''' Searched recursively on each access; Nothing when the row has no such literal.
  ''' </summary>
  Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
    Get
      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
    End Get
  End Property

#End Region

#Region "Helper Functions"

  Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function

  ''' <summary>
  ''' A failure to get the record is swallowed; it only matters when the url contains "{", meaning
  ''' it has expressions that need the record.
  ''' </summary>
  Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch ex As Exception
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      Throw New Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch ex As Exception
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      Throw New Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    ' When session values are excluded, the extra False argument is passed to the base evaluation.
    If includeSession Then
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function

  ''' <summary>
  ''' Prefers the bound DataSource, then a lookup by any non-Nothing id (even a blank one), and
  ''' throws a resource message when neither exists.
  ''' </summary>
  Public Overridable Function GetRecord() As JobApplicationSystem.Business.JobOpeningsRecord
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If

    If Me.RecordUniqueId IsNot Nothing Then
      Return BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
    End If

    Throw New Exception(Me.Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
  End Function

#End Region

#Region " Helper Properties"
  
  ''' <summary>
  ''' A typed Page, so the application page's members such as GetDecryptedURLParameter and
  ''' ErrorOnPage can be reached.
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
