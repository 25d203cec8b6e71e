' Binds one positions record to a row of a mobile positions table, showing a photo image and a
' title label and offering a view button that opens the record's page. LoadData picks the record
' using the key kept in view state, or makes a blank record, and DataBind fills the controls and
' writes the stored record's key back into view state. At PreRender, inside a database
' transaction, the row reloads and rebinds when the page was refreshed or the row was flagged as
' changed or reset. SaveData and Delete write through the table class and flag both this row and
' its parent table control to reload. The view button builds a redirect URL whose {PK} token is
' filled from this row's record by the page's expression evaluation.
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
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Positions_Table_Mobile

' To customize, override this PositionsTableControlRow in the UserControlRow.vb class.
' Don't forget to update PositionsTableControlRow.ascx to display your column, or new control.
Public Class BasePositionsTableControlRow
        Inherits BaseApplicationRecordControl
    
#Region "Constructor"
    
  ''' <summary>
  ''' Bound to this row's own EvaluateFormula in the constructor, so any code holding the delegate
  ''' evaluates formulas against this row's record by default.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate
    
  Public Sub New()
    Me.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
    
  End Sub

#End Region

#Region "Event Handlers"
  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
  End Sub

  ''' <summary>
  ''' The click handler is attached on every Load because ASP.NET does not keep handlers added in
  ''' code across postbacks.
  ''' </summary>
  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Setup events for other user interface elements.
    
    AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
  End Sub
  ''' <summary>
  ''' A non-blank RecordUniqueId means the row shows a stored record, fetched by that key; otherwise
  ''' the row gets a new, unsaved PositionsRecord.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' Read data from database.
    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
    
      Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
      
      ' Returning here keeps the blank-record fallback below from replacing the fetched record.
      Return 
    End If
    
    Me.DataSource = New PositionsRecord()
    
  End Sub
  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to
    ' the values from the database record for each table column.
    MyBase.DataBind()
    
    Me.ClearControlsFromSession()
    
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record, the controls keep whatever they already showed and no record key is
            ' written.
            Return
        End If
    
    
    
    'Bind Photo to the data.
     Call Me.SetPhoto()
    'Bind Title to the data.
     Call Me.SetTitle()
    
    'Bind ViewRowButton to the data.
      Call Me.SetViewRowButton()
    ' Set the record identifier
    Me.IsNewRecord = True
    ' Only a record that already exists in storage makes the row not new, and its key is stored as
    ' XML in RecordUniqueId, which LoadData, Delete and GetRecord read on later requests.
    If (TryCast(Me.DataSource, BaseRecord).IsCreated) Then
      Me.IsNewRecord = False
      If (Not Me.DataSource.GetID Is Nothing) Then
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If
    
    Dim shouldSetDisplay As Boolean = False
      
  End Sub
    
  ''' <summary>
  ''' The image URL comes from FormatImageUrl, given the photo column and the encrypted table name,
  ''' column name and record key; without a photo value the image is hidden.
  ''' </summary>
  Public Overridable Sub SetPhoto()

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
  
      Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(BasePositionsTable.Photo, Me.Page.Encrypt("Positions", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
  
   
      Me.Photo.Visible = True
    Else
      Me.Photo.Visible = False
    End If
      
    
  End Sub
  Public Overridable Sub SetTitle()

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
  
            Me.Title.Text = Me.DataSource.Format(BasePositionsTable.Title0)
    
            ' Encoding makes any markup in the title display as text.
            Me.Title.Text = HttpUtility.HtmlEncode(Me.Title.Text)
    
            ' Once the text is encoded it holds no "<", so the break insertion runs for any title
            ' that is not Nothing.
            If Not IsNothing(Me.Title.Text) AndAlso (Me.Title.Text.IndexOf("<") < 0 OrElse Me.Title.Text.IndexOf(">") < 0) Then
                ' Adds a <wbr/> break after each HTML comment, tag or entity, and after every run
                ' of 11 characters with no space, "&", "<" or ">", so long titles can wrap on
                ' narrow screens. Example: "ABCDEFGHIJKLMN" becomes "ABCDEFGHIJK<wbr/>LMN". An
                ' entity such as "&amp;" is matched whole, so no break lands inside it.
                Me.Title.Text = System.Text.RegularExpressions.Regex.Replace(Me.Title.Text, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
            End If
    
   
    Else
      
            ' When the record has no title, the label shows the column's default value, formatted
            ' the same way as a real title.
            Me.Title.Text = BasePositionsTable.Title0.Format(BasePositionsTable.Title0.DefaultValue)
        
    End If
      
    
    
    ' A blank title is replaced by a non-breaking space so the label never renders empty.
    If (Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim = "") Then
      Me.Title.Text = "&nbsp;"
    End If
  End Sub
    
    ''' <summary>
    ''' The other overloads forward here. The evaluator's variables are replaced by the supplied
    ''' ones, and the data source falls back to this row's record. includeDS is not read in this
    ''' body. A Nothing result becomes "". The format is applied only when the formula does not call
    ''' Format( itself. For example, with format "N2", a formula such as Price gets that format
    ''' applied, while Format(Price, "C") is returned unchanged through ToString.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    
        If e Is Nothing Then
            e = New FormulaEvaluator
        End If
    
        ' Clearing first stops variables left from an earlier call on a reused evaluator from
        ' reaching this evaluation.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            ' A dictionary cannot hold duplicate keys, and the collection was just cleared, so Add
            ' cannot meet a key that is already present.
            For Each var As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(var.Key, var.Value)
            Next
        End If
    
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
    
        e.CallingControl = Me
    
        Dim evaluated As Object
        evaluated = e.Evaluate(formula)
    
        If evaluated Is Nothing Then
            Return ""
        End If
    
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(evaluated, format)
            End If
        End If
        Return evaluated.ToString()
    End Function
    
    ''' <summary>
    ''' Each shorter overload fills the arguments it lacks with Nothing, and includeDS with True
    ''' unless it is given, then calls the six-argument form.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
  ''' <summary>
  ''' An empty hook, called at the start of PreRender inside the transaction.
  ''' </summary>
  Public Overridable Sub RegisterPostback()
    
  End Sub
  ''' <summary>
  ''' The order matters. The record is reloaded first, so columns not shown in the UI keep their
  ''' stored values. Validation runs before the UI values are copied into the record.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Save the data from this record. Your code must do
    ' all the work of filling the record with the UI data, then
    ' saving it.

    ' First, load the record to be updated.
    LoadData()  ' Load the record so that we don't accidentally wipe-out other UI changes.

    ' Next, validate the data.
    Validate()

    ' Now, get the data from the user interface (UI) to the record class.
    GetUIData()

    ' Save the record, but only if one of the values has changed.
    If Me.DataSource.IsAnyValueChanged Then
      ' A save happens only when some value changed, and only then is the parent table told to
      ' reload.
      Me.DataSource.Save()
      ' The parent is found by the name "PositionsTableControl", and the lookup runs again for
      ' each flag.
      CType(MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
      CType(MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True
    End If
    ' The row's flags are set even when nothing was saved, so PreRender reloads and rebinds this
    ' row.
    Me.DataChanged = True
    Me.ResetData = True
  End Sub
  
  Public Overridable Sub GetUIData()
    
    Me.GetTitle()
    
  End Sub
      
  Public Overridable Sub GetTitle()
   
  End Sub
 
  
  
  
  ''' <summary>
  ''' Returns Nothing, so this row adds no filter of its own.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    
  
    Dim hasWhereParameter As Boolean = False
    Return Nothing
  End Function

  
  Public Overridable Sub Validate()
    ' Add custom validation here.
  End Sub

  
  ''' <summary>
  ''' A new record has nothing stored, so there is nothing to delete. Otherwise the key is parsed
  ''' back from the XML that DataBind stored, the record is deleted, and the parent table is flagged
  ''' to reload.
  ''' </summary>
  Public Overridable Sub Delete()
    ' Delete the data from this record.

    If Me.IsNewRecord Then
      Return
    End If
    
    Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    BasePositionsTable.DeleteRecord(pk)
    CType(MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
    CType(MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True
  End Sub

  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' Me.DataSource is loaded with data at this time.


    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      ' A reload is skipped when an earlier step set ErrorOnPage, so the data shown is not
      ' replaced after a failed action.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Re-load the data in case there was a change.
        Me.LoadData()
        Me.DataBind()

      End If

    Catch ex As Exception
      ' Any failure during the reload is shown to the user as a JavaScript alert instead of ending
      ' the request with an error.
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Being in Finally, the transaction is ended whether the reload succeeded or failed.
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
  ''' Restores the values written by SaveViewState. A missing or blank entry leaves the current
  ''' value. Boolean.Parse reads the "True" or "False" text that ToString wrote.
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

  ''' <summary>
  ''' The values are put into ViewState before the base call, so they are part of the state that
  ''' call returns.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
  End Function

#End Region

#Region "Helper Functions"
  
  Public Overridable Sub SetViewRowButton()
  
  End Sub
      
  ''' <summary>
  ''' The {PK} token in the URL is replaced by this row's record key while the URL is evaluated, and
  ''' a RedirectStyle request value is carried into the URL.
  ''' </summary>
  Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
  
    Dim url As String = "../Positions/Show-Positions-Mobile.aspx?Positions={PK}"
    If Me.Page.Request("RedirectStyle") <> "" Then
        url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
    
    ' Setup the redirect function.
    Dim actionPerformed As Boolean = True

    Dim buttonArg As String = ""
    
    Try
      DbUtils.StartTransaction
      
      ' The URL is evaluated first by this row and then by the page, both times with encryption
      ' on.
      url = Me.ModifyRedirectUrl(url, buttonArg, True)
          
      ' Call Page Level Redirect function
      url = Page.ModifyRedirectUrl(url, buttonArg, True)  ' Always encrypt in a mobile security context.
            
    Catch ex As Exception
      ' On failure the transaction is rolled back, the page is marked as having an error, the
      ' message is shown as an alert, and no redirect happens.
      Me.Page.RollBackTransaction(sender)
      actionPerformed = False
      Me.Page.ErrorOnPage = True
    
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
    
    if (actionPerformed) Then
      
      ' This needs to be done outside of the transaction because it
      ' results in a Response.Redirect call.
      Me.Page.ShouldSaveControlsToSession = True
       ' ShouldSaveControlsToSession is set before Redirect because Redirect ends the response.
       Me.Page.Response.Redirect(url)
      
    End If
  End Sub

  
  Public Overridable Property PreviousUIData() As Hashtable
    Get
    
      Return _PreviousUIData
    
    End Get
    Set(ByVal value As Hashtable)
      
      _PreviousUIData = value
      
    End Set
  End Property
  ''' <summary>
  ''' Starts as an empty table, so the getter never returns Nothing unless the setter is given
  ''' Nothing.
  ''' </summary>
  Private _PreviousUIData As Hashtable = New Hashtable()

  ''' <summary>
  ''' Kept in view state so the key survives postbacks. It holds the XML key string written by
  ''' DataBind.
  ''' </summary>
  Public Property RecordUniqueId() As String
    Get
      Return CType(Me.ViewState("BasePositionsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
      Me.ViewState("BasePositionsTableControlRow_Rec") = value
    End Set
  End Property

    ''' <summary>
    ''' Reads and writes the base class's untyped _DataSource field, cast to PositionsRecord.
    ''' </summary>
    Public Property DataSource() As PositionsRecord
        Get
            Return CType(Me._DataSource, PositionsRecord)
        End Get
        Set(ByVal value As PositionsRecord)
            Me._DataSource = value
        End Set
    End Property
  
  Public Overridable Property CheckSum() As String
    Get
    
      Return _checkSum
    
    End Get
    Set(ByVal value As String)
      
      _checkSum = value
      
    End Set
  End Property
  Private _checkSum As String
  
  
  
  ''' <summary>
  ''' This and the next two properties are plain fields, not view state, so they start over on each
  ''' request.
  ''' </summary>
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
    

  
  ' Get the Controls
  Public ReadOnly Property Photo() As Global.System.Web.UI.WebControls.Image
    Get
    ' Each control property searches the row's control tree by ID on every access and casts the
    ' result to the expected control type.
    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), Global.System.Web.UI.WebControls.Image)
    End Get
  End Property

  
  Public ReadOnly Property SelectRow() As Global.System.Web.UI.WebControls.CheckBox
    Get
    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), Global.System.Web.UI.WebControls.CheckBox)
    End Get
  End Property

  
  ' Get the Column Names
  Public ReadOnly Property Title() As Global.System.Web.UI.WebControls.Label
    Get
    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), Global.System.Web.UI.WebControls.Label)
    End Get
  End Property

  
  Public ReadOnly Property ViewRowButton() As Global.System.Web.UI.WebControls.ImageButton
    Get
    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), Global.System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

#End Region


#Region "Current Page Properties"
  ' Get the Current Page
  Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
    Get
        ' The cast gives access to the application page's members used here, such as Encrypt,
        ' ErrorOnPage and EvaluateExpressions.
        Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
    End Get
  End Property
#End Region
#Region "Redirect Url Modification Functions"
  ' This method allows derived classes to modify the Redirect Url used in a control.
  Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    ' Base clases will override this to modify the url.
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
   Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    ' Same as the three-argument form, with includeSession passed through to the page's
    ' evaluation.
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
   End Function

    ''' <summary>
    ''' Errors from GetRecord are swallowed, so a missing record is a problem only when the URL
    ''' holds a "{" token to fill. For example,
    ''' "../Positions/Show-Positions-Mobile.aspx?Positions={PK}" with no record throws the localized
    ''' error, while a URL without braces is evaluated with no record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' Add Params Handling.
        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord
        Catch
        End Try
    
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
   Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        ' Add Params Handling.
        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord
        Catch
        End Try
    
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' includeSession False selects the five-argument base overload with False as its last
        ' argument, and True uses the four-argument one.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
    
  ''' <summary>
  ''' Prefers the bound record, then reloads by the stored key. When neither is available it throws
  ''' a localized error, which the EvaluateExpressions overloads catch.
  ''' </summary>
  Public Overridable Function GetRecord() As PositionsRecord
    ' Return a PositionsRecord object that this control can use to populate the redirect Url.
    
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If
      
    If (Not Me.RecordUniqueId Is Nothing) Then
      Return BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
    End If
    
    ' Localization.
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    
  End Function
#End Region

End Class
    
End Namespace
