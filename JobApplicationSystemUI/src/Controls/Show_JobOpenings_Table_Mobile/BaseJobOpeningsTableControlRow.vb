' Shows one row of the mobile job openings table: it binds a JobOpeningsRecord to its
' DepartmentID, JobPosition and OpenDate display controls and sends the view button to a detail
' page. In PreRender, inside a transaction, LoadData picks the record by RecordUniqueId or makes a
' new empty one, and DataBind fills each control through its Set method. DataBind then writes the
' record's key back into RecordUniqueId. That key is kept in ViewState, together with IsNewRecord
' and CheckSum, so the row can find its record again on postback. SaveData and Delete use the key
' and flag the parent JobOpeningsTableControl for a refresh, and every EvaluateFormula overload
' ends in one implementation that runs a FormulaEvaluator against the row's record.
Imports BaseClasses
Imports BaseClasses.Utils

Namespace Controls.Show_JobOpenings_Table_Mobile

Public Class BaseJobOpeningsTableControlRow
        Inherits BaseApplicationRecordControl

  ''' <summary>
  ''' Exposes this row's EvaluateFormula as a delegate of the data source's delegate type, so code
  ''' holding the delegate evaluates formulas in this row's context; the overload bound is the one
  ''' whose signature matches that delegate type.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

  Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init



  End Sub

  Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    ' The handler is attached on every Load because the control is rebuilt on each request, and
    ' Load runs before ASP.NET raises the postback click event.
    AddHandler ViewRowButton.Click, AddressOf ViewRowButton_Click

  End Sub

  ''' <summary>
  ''' A non-blank RecordUniqueId reloads the stored record by key; a missing or blank id gives a
  ''' fresh, unsaved JobOpeningsRecord, which DataBind then reports as a new record.
  ''' </summary>
  Public Overridable Sub LoadData()
    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
      Me.DataSource = JobApplicationSystem.Business.JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      Return
    End If
    ' Otherwise,
    Me.DataSource = New JobApplicationSystem.Business.JobOpeningsRecord()

  End Sub

  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to the values from the record.  
    ' To do this, it calls the Set<column-name>() method for each of the columns in the table. 

    MyBase.DataBind()

    Me.ClearControlsFromSession()

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Return
    End If

    ' Each Set method checks DataSource and the field's Specified flag itself and falls back to
    ' the column default, so their order here does not matter.
    Me.SetDepartmentID()
    Me.SetJobPosition()
    Me.SetOpenDate()

    Me.SetViewRowButton()

    ' Setting the state of the rec controls according to what's stored in the database.
    Me.IsNewRecord = True
    ' IsNewRecord stays True unless the record already exists in the store; for example, the empty
    ' record made by LoadData's fallback keeps it True, so Delete later returns without doing
    ' anything.
    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False

      If Not DataSource.GetID Is Nothing Then
        ' The key is stored as an XML string so that LoadData, GetRecord and Delete (through
        ' KeyValue.XmlToKey) can rebuild it on a later request.
        Me.RecordUniqueId = DataSource.GetID.ToXmlString
      End If
    End If

    Dim noRowsFound As Boolean = False

  End Sub


  ''' <summary>
  ''' The value comes from the foreign-key display text when the column is an expandable
  ''' single-column foreign key marked to apply display-as; otherwise it is the raw value as text.
  ''' The value is then HTML-encoded and given word-break points. A missing record or an unspecified
  ''' field shows the column's formatted default instead.
  ''' </summary>
  Public Overridable Sub SetDepartmentID()
    If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.DepartmentIDSpecified) Then

      Dim formattedValue As String = ""
      Dim isExpandableForeignKey As Boolean = JobApplicationSystem.Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID)

      If isExpandableForeignKey AndAlso JobApplicationSystem.Business.JobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
        ' Get the display field expression
        formattedValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(Me.DataSource.DepartmentID.ToString, JobApplicationSystem.Business.BaseJobOpeningsTable.DepartmentID, Nothing)

        If formattedValue Is Nothing Then
          ' GetDFKA returned no display text, so the record's own formatting of the raw key is
          ' shown.
          formattedValue = Me.DataSource.Format(JobApplicationSystem.Business.BaseJobOpeningsTable.DepartmentID)
        End If
      Else
        formattedValue = Me.DataSource.DepartmentID.ToString()
      End If

      ' Encoding comes first, so the only markup left in the text is the <wbr/> tags added below,
      ' while characters from the data appear as entities.
      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

      If Not IsNothing(formattedValue) Then
        ' Adding <wbr> at the end of every 11 characters not interrpted by a space.
        If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
          ' Appends <wbr/> after every match. Comments, tags and entities are matched whole, so a
          ' break never lands inside "&amp;". Runs of 11 characters with no space, &, < or > get a
          ' break after them, so "ABCDEFGHIJKLM" becomes "ABCDEFGHIJK<wbr/>LM".
          formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
        End If
      End If

      Me.DepartmentID.Text = formattedValue
    Else
      ' Used when there is no record or the field was not set; the column default is formatted the
      ' same way a stored value would be.
      Me.DepartmentID.Text = JobApplicationSystem.Business.BaseJobOpeningsTable.DepartmentID.Format(JobApplicationSystem.Business.BaseJobOpeningsTable.DepartmentID.DefaultValue)
    End If

    If Me.DepartmentID.Text Is Nothing OrElse Me.DepartmentID.Text.Trim = "" Then
      ' The Text is rendered as HTML, so "&nbsp;" keeps an empty cell from collapsing.
      Me.DepartmentID.Text = "&nbsp;"
    End If

  End Sub
  ''' <summary>
  ''' Same steps as SetDepartmentID: optional foreign-key display text, HTML encoding, break points,
  ''' then a non-breaking space if empty, but the result goes into a Label.
  ''' </summary>
  Public Overridable Sub SetJobPosition()
    If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.JobPositionSpecified) Then

      Dim formattedValue As String = ""
      Dim isExpandableForeignKey As Boolean = JobApplicationSystem.Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.JobOpeningsTable.JobPosition)

      If isExpandableForeignKey AndAlso JobApplicationSystem.Business.JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
        ' Get the display field expression
        formattedValue = JobApplicationSystem.Business.BaseJobOpeningsTable.GetDFKA(Me.DataSource.JobPosition.ToString, JobApplicationSystem.Business.BaseJobOpeningsTable.JobPosition, Nothing)

        If formattedValue Is Nothing Then
          formattedValue = Me.DataSource.Format(JobApplicationSystem.Business.BaseJobOpeningsTable.JobPosition)
        End If
      Else
        formattedValue = Me.DataSource.JobPosition.ToString()
      End If

      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

      If Not IsNothing(formattedValue) Then
        ' Adding <wbr> at the end of every 11 characters not interrpted by a space.
        If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
          ' Same break insertion as in SetDepartmentID; HtmlEncode has just removed every raw <
          ' and >, so the guard holds and encoded characters are matched whole by the entity
          ' branch.
          formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
        End If
      End If

      Me.JobPosition.Text = formattedValue
    Else
      Me.JobPosition.Text = JobApplicationSystem.Business.BaseJobOpeningsTable.JobPosition.Format(JobApplicationSystem.Business.BaseJobOpeningsTable.JobPosition.DefaultValue)
    End If

    If Me.JobPosition.Text Is Nothing OrElse Me.JobPosition.Text.Trim = "" Then
      Me.JobPosition.Text = "&nbsp;"
    End If

  End Sub
  ''' <summary>
  ''' No foreign-key lookup here: the text comes only from the record's formatting of the OpenDate
  ''' column, then is encoded and broken like the other fields.
  ''' </summary>
  Public Overridable Sub SetOpenDate()
    If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.OpenDateSpecified) Then

      Dim formattedValue As String = Me.DataSource.Format(JobApplicationSystem.Business.JobOpeningsTable.OpenDate)

      formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

      If Not IsNothing(formattedValue) Then
        ' Adding <wbr> at the end of every 11 characters not interrpted by a space.
        If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
          ' Example: a value "A&B" is encoded to "A&amp;B"; the entity branch matches "&amp;" and
          ' appends a break, giving "A&amp;<wbr/>B".
          formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
        End If
      End If

      Me.OpenDate.Text = formattedValue
    Else
      Me.OpenDate.Text = JobApplicationSystem.Business.BaseJobOpeningsTable.OpenDate.Format(JobApplicationSystem.Business.BaseJobOpeningsTable.OpenDate.DefaultValue)
    End If

    If Me.OpenDate.Text Is Nothing OrElse Me.OpenDate.Text.Trim = "" Then
      Me.OpenDate.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  ''' All shorter overloads end here. A caller-supplied evaluator is reused and a new one is made
  ''' only if none is passed. The result is Nothing-safe (empty string), and a format string is
  ''' applied only when the formula does not do its own formatting.
  ''' </summary>
  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
    , format As String _
    , variables As System.Collections.Generic.IDictionary(Of String, Object) _
    , includeDS As Boolean _
    , e As FormulaEvaluator _
  ) As String

    ' Build the formula evaluator

    If e Is Nothing Then
      e = New FormulaEvaluator()
    End If

    ' Clearing first means a reused evaluator carries no variables over from an earlier
    ' evaluation; Add would also throw on a key left over from a previous call.
    e.Variables.Clear()

    ' Load variables into the formula evaluator context

    If Not variables Is Nothing Then
      Dim valueEnumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
      While valueEnumerator.MoveNext()
        e.Variables.Add(valueEnumerator.Current.Key, valueEnumerator.Current.Value)
      End While
    End If

    ' Set context parameters if provided

    If dataSourceForEvaluate Is Nothing Then
      ' With no record passed in, the formula runs against this row's own record.
      e.DataSource = Me.DataSource
    Else
      e.DataSource = dataSourceForEvaluate
    End If
    e.CallingControl = Me

    ' Evaluate the expression

    Dim result As Object = e.Evaluate(formula)

    If result Is Nothing Then
      Return ""
    End If

    ' Format the result

    If (Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return JobApplicationSystem.Data.BaseFormulaUtils.Format(result, format)
    End If

    Return result.ToString()

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
    , format As String _
    , variables As System.Collections.Generic.IDictionary(Of String, Object) _
    , includeDS As Boolean _
  ) As String

    ' Passes Nothing for the evaluator, so the main overload builds a new one.
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
    , format As String _
    , variables As System.Collections.Generic.IDictionary(Of String, Object) _
  ) As String

    ' Defaults includeDS to True and uses a fresh evaluator.
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
    , format As String _
  ) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
    , variables As System.Collections.Generic.IDictionary(Of String, Object) _
    , e As FormulaEvaluator _
  ) As String

    ' Lets a caller reuse its own evaluator; no format string is applied.
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
  ) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
    , includeDS As Boolean _
  ) As String

    ' Evaluates against this row's record, since the record argument is Nothing.
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)

  End Function

  Public Overridable Function EvaluateFormula( _
    formula As String _
  ) As String

    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

  End Function

  ''' <summary>
  ''' Empty hook that PreRender calls first inside its transaction; overrides can register controls
  ''' for postback here.
  ''' </summary>
  Public Overridable Sub RegisterPostback()
  End Sub



  ''' <summary>
  ''' Rebuilds the record from RecordUniqueId, runs validation, then copies UI values into the
  ''' record. It saves only if some value changed. The row is always marked to reload on its next
  ''' PreRender, even when nothing was saved.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Load the Data Row object.


    Me.LoadData()


    ' Call Validate to check for any validators on the current webpage.

    Me.Validate()

    ' Instruct the autocode to read data from the UI.

    Me.GetUIData()

    If Me.DataSource.IsAnyValueChanged Then
      ' Save the record to the database.

      Me.DataSource.Save()

      ' Marks the enclosing JobOpeningsTableControl as changed and to be reset, so the table
      ' refreshes along with this row after the save.
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl).ResetData = True
    End If

    ' Mark the row to refresh from the database.

    Me.DataChanged = True
    Me.ResetData = True

  End Sub

  Public Overridable Sub GetUIData()

    ' All three Get methods do nothing here because the fields are display-only; an override can
    ' read edited values back into DataSource.
    GetDepartmentID()
    GetJobPosition()
    GetOpenDate()

  End Sub

  Public Overridable Sub GetDepartmentID()


    ' no-op
  End Sub
  Public Overridable Sub GetJobPosition()


    ' no-op
  End Sub
  Public Overridable Sub GetOpenDate()


    ' no-op
  End Sub



  ''' <summary>
  ''' Returning Nothing means no filter is applied to this row.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

    Dim needToProcess As Boolean = False

    ' By default, null is returned.  This indicates that all rows should be returned/displayed
    Return Nothing
  End Function

  Public Overridable Sub Validate()

  End Sub



  ''' <summary>
  ''' A row that was never stored has nothing to delete. Otherwise the key is rebuilt from the XML
  ''' string that DataBind saved in RecordUniqueId, the record is deleted, and the parent table is
  ''' flagged to refresh.
  ''' </summary>
  Public Overridable Sub Delete()

    If Me.IsNewRecord Then
      Return
    End If

    Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

    JobApplicationSystem.Business.JobOpeningsTable.DeleteRecord(pkValue)

    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl).DataChanged = True
    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl).ResetData = True
  End Sub

  ''' <summary>
  ''' The load and bind run inside one transaction, and the Finally ends it even on failure. Any
  ''' exception is shown as a JavaScript alert instead of escaping the page. Rebinding happens only
  ''' when the page has no error and a refresh, DataChanged or ResetData asks for it.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
    ' Every time the control tree gets built, any control that is a decendent of the RecordControl gets a call to DataBind (e.g. DataBind gets called a 2nd time). 
    ' After the Page_Load event, the RecordControl's PreRender event occurs. We are handling this event in order to call the RecordControl's DataBind. 

    Try
      DbUtils.StartTransaction

      Me.RegisterPostback()

      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Load the data from the database into the UI controls.
        ' Only load data from the database if the page is not being
        ' refreshed and if the DataChanged is set to True (UI is out
        ' of sync with the database) OR the ResetData is set to True
        ' (data should be refreshed even if the UI is in sync with the
        ' values in the table, typically due to in-memory changes such
        ' as sorting).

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

  ''' <summary>
  ''' Restores the values SaveViewState stored as strings. A missing or blank entry leaves the
  ''' current value, and Boolean.Parse accepts the "True"/"False" text that ToString produced.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
    If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecord)
    End If

    Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
    If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If
  End Sub

  Protected Overrides Function SaveViewState() As Object

    ' These entries are written before MyBase.SaveViewState runs, so they are included in the
    ' state that round-trips to the next request.
    Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()

    Me.ViewState("CheckSum") = Me.CheckSum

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



  Public Overridable Sub SetViewRowButton()
    ' no-op
  End Sub
  ''' <summary>
  ''' Builds the detail-page URL with a {PK} placeholder and carries RedirectStyle along when the
  ''' request has one. The URL is expanded first by this row, then by the page. On failure it rolls
  ''' back, flags the page error and alerts instead of redirecting.
  ''' </summary>
  Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    Dim success As Boolean
    Dim url As String = "../JobOpenings/Show-JobOpenings-Mobile.aspx?JobOpenings={PK}"
    If Me.Page.Request("RedirectStyle") <> "" Then
      url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
    success = True
    Dim message As String = ""

    Try
      DbUtils.StartTransaction

      ' The row expands {PK} from its own record through EvaluateExpressions; this throws if the
      ' URL has a placeholder and no record can be found.
      url = ModifyRedirectUrl(url, "", True)
      url = Me.Page.ModifyRedirectUrl(url, "", True)
    Catch ex As Exception
      Me.Page.RollBackTransaction(sender)
      success = False
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
    If success Then
      Me.Page.ShouldSaveControlsToSession = True
      ' The redirect runs after the Finally, so the transaction has already ended;
      ' ShouldSaveControlsToSession is set first so the page can keep control values in session
      ' across the redirect.
      Me.Page.Response.Redirect(url)
    End If
  End Sub


  ''' <summary>
  ''' Kept in ViewState under a fixed key, so the record's XML key survives postbacks between
  ''' LoadData, DataBind, GetRecord and Delete.
  ''' </summary>
  Public Property RecordUniqueId() As String
    Get
      Return CType(Me.ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
      Me.ViewState("BaseJobOpeningsTableControlRow_Rec") = value
    End Set
  End Property
  
  ''' <summary>
  ''' Typed view of the base class's _DataSource; the cast throws InvalidCastException if the base
  ''' field holds a record of another type.
  ''' </summary>
  Public Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
    Get
      Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
    End Get
    Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
      Me._DataSource = value
    End Set
  End Property
  Private _checkSum As String
  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal value As String)
      Me._checkSum = value
    End Set
  End Property
  Private _TotalPages As Integer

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


  ''' <summary>
  ''' Each control property searches the row's control tree by ID on every access instead of caching
  ''' the control.
  ''' </summary>
  Public ReadOnly Property DepartmentID() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"),System.Web.UI.WebControls.Literal)
    End Get
  End Property

  Public ReadOnly Property JobPosition() As System.Web.UI.WebControls.Label
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"),System.Web.UI.WebControls.Label)
    End Get
  End Property

  Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"),System.Web.UI.WebControls.Literal)
    End Get
  End Property

  Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"),System.Web.UI.WebControls.CheckBox)
    End Get
  End Property

  Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"),System.Web.UI.WebControls.ImageButton)
    End Get
  End Property


  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    ' The three-argument form lets the page expand the URL with this row passed as context; the
    ' four-argument form uses the row's own EvaluateExpressions.
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function


  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    ' Errors from GetRecord are swallowed: a missing record is fatal only when the URL has a "{"
    ' placeholder to fill. For example, "../List.aspx" with no braces passes through even with no
    ' record.
    Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch
    End Try
    If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    Return EvaluateExpressions(url, arg, CType(rec,IRecord), bEncrypt)
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch
    End Try
    If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    ' With includeSession False, the five-argument overload is called with False; otherwise the
    ' four-argument form is used.
    If includeSession Then
      Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)
    End If
    Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt, False)
  End Function


  ''' <summary>
  ''' Prefers the in-memory DataSource and otherwise reloads by RecordUniqueId; with neither, it
  ''' throws the localized "Err:RetrieveRec" message.
  ''' </summary>
  Public Overridable Function GetRecord() As JobApplicationSystem.Business.JobOpeningsRecord
    If DataSource IsNot Nothing Then
      Return DataSource
    End If
    If RecordUniqueId IsNot Nothing Then
      Return JobApplicationSystem.Business.JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
    End If
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
  End Function

  ''' <summary>
  ''' Hides the base Page with a typed cast so members such as ErrorOnPage and EvaluateExpressions
  ''' can be reached; the cast throws if the row sits on a page of another type.
  ''' </summary>
  Public ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
    Get
      Return CType(MyBase.Page,JobApplicationSystem.UI.BaseApplicationPage)
    End Get
  End Property

End Class

End Namespace
