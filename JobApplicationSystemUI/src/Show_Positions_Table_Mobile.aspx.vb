Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports BaseClasses.Data
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Web.UI

Partial Public Class Show_Positions_Table_Mobile
  Inherits BaseApplicationPage

  ''' <summary>
  ''' Exposes the private five-argument EvaluateFormula as a delegate, so other code can evaluate
  ''' formulas in this page's context (the page becomes the calling control) without direct access
  ''' to the method.
  ''' </summary>
  Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

  Public Sub SetPageFocus()
    SetFocusOnLoad()
  End Sub

  ''' <summary>
  ''' Forwards to LoadData_Base, which owns the transaction and error handling; Page_Load calls this
  ''' on the first request and on the two postback targets it accepts.
  ''' </summary>
  Public Sub LoadData()
    LoadData_Base()
  End Sub

  ''' <summary>
  ''' Delegate target for EvaluateFormulaDelegate; it forwards all five arguments unchanged to the
  ''' overridable EvaluateFormula_Base.
  ''' </summary>
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function

  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    Page_InitializeEventHandlers_Base(sender, e)
  End Sub

  ''' <summary>
  ''' The session and view-state overrides below each forward to a _Base method that calls MyBase,
  ''' so the base page's persistence still runs through this chain.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    SaveControlsToSession_Base()
  End Sub

  Protected Overrides Sub ClearControlsFromSession()
    ClearControlsFromSession_Base()
  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    LoadViewState_Base(savedState)
  End Sub

  Protected Overrides Function SaveViewState() As Object
    Return SaveViewState_Base()
  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    Page_PreRender_Base(sender, e)
  End Sub

  Public Overrides Sub SaveData()
    SaveData_Base()
  End Sub

  Public Overrides Sub SetControl(ByVal control As String)
    SetControl_Base(control)
  End Sub

  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
    ' Any exception from language selection is swallowed, so a failure in PreInit never stops the
    ' page from rendering.
    Try
      PreInit_Base()
    Catch ex As Exception
    End Try
  End Sub

  <System.Web.Services.WebMethod()>
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' Page method reachable from client script; the work, including the user check and HTML
    ' encoding, happens in GetRecordFieldValue_Base.
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  <System.Web.Services.WebMethod()>
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  <System.Web.Services.WebMethod()>
  Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
    Return GetAutoCompletionList_SearchText_Base(prefixText, count)
  End Function

  ''' <summary>
  ''' MyBase.BasePage_PreRender runs first, then Base_RegisterPostback.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

  Public Sub SetPositionsTableControl()
    SetPositionsTableControl_Base()
  End Sub

#Region "Event Handlers"

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not String.IsNullOrEmpty(Enctype) Then
      Me.Page.Form.Enctype = Enctype
    End If

    ' Clears session-held control state on every Init, including postbacks, and seeds the
    ' geo-location session value with a disabled-location error.
    ClearControlsFromSession()
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim infiScript As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    infiScript.Attributes.Add("type", "text/javascript")
    ' The script checks the page's hosting frame: when the page sits in a frame whose id contains
    ' "Infiniteframe", bolea stays "False" and window.alert is replaced with a no-op; unframed or
    ' otherwise framed pages keep normal alerts.
    infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    infiScript.ID = "InfiScript"
    Me.Page.Header.Controls.Add(infiScript)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' If no control named Infiniteframe exists in this page, the script added during Init is taken
    ' out of the header again.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim pageScript As Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(pageScript)
    End If

    Me.Authorize("")

    ' Following code is used to display a title for the validation summary control.
    ' The title is set in a resource file as "ValidationSummaryHeaderText"
    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Ordinary postbacks skip LoadData entirely; only ChildWindowPostBack and isd_geo_location
    ' reload data. The title and the first-load popup script below still run either way.
    If Me.IsPostBack Then
      If Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
        GoTo done
      End If
    End If

    LoadData()

done:
    Me.Page.Title = "Positions"
    If Not (Me.IsPostBack) Then
      ' Registered only on the first request, so the startup call to openPopupPage('QPageSize')
      ' does not repeat on postbacks.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    If Not IsNothing(recordID) Then
      ' The client sends recordID URL-encoded; it is decoded before the lookup.
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled and the user status comes back empty, the call fails with
    ' UnauthorizedAccessException before any data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim fieldData As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    fieldData = NetUtils.EncodeStringForHtmlDisplay(fieldData)

    ' The array order is title, close text, data, persist, width, height, scrollbar; width comes
    ' before height even though the parameters list height first.
    Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
  End Function

  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' Builds a link to the shared export page from the raw table, field and record values.
    Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" + tableName + "&Field=" + columnName + "&Record=" + recordID
    ' Title and URL are attribute-encoded before being placed in the IMG tag; the returned array
    ' carries an extra trailing Nothing that GetRecordFieldValue_Base does not add.
    Dim fieldData As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""" + System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) + """/>"
    Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function

#End Region

#Region "Section: aspx setup"

  Public Sub SetControl_Base(ByVal control As String)
    ' Only "PositionsTableControl" is recognized; any other name is silently ignored.
    Select Case control
      Case "PositionsTableControl"
        SetPositionsTableControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.PositionsTableControl.SaveData()
  End Sub

#End Region

#Region "Section: Persistence Handling"

  Protected Sub SaveControlsToSession_Base()
    MyBase.SaveControlsToSession()
  End Sub

  Protected Sub ClearControlsFromSession_Base()
    MyBase.ClearControlsFromSession()
  End Sub

  Protected Sub LoadViewState_Base(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
  End Sub

  Protected Function SaveViewState_Base() As Object
    Return MyBase.SaveViewState
  End Function

#End Region

#Region "Section: Preinitialization"

  Public Sub PreInit_Base()
    Me.GetSelectedLanguage()
  End Sub

#End Region

#Region "Section: Page Life-cycle"

  Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Reads the encrypted RedirectStyle URL parameter; only the value "Popup" adds the
    ' QPopupCreateHeader startup script.
    Dim RedirectionStyle As String = CType(Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle")
    If RedirectionStyle = "Popup" Then
      ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

#End Region

#Region "Auto Completion List Functions"

  ' Following function is used for auto completing SearchText input field on Show_Positions_Table_Mobile page.
  Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
    ' A shared page method has no page instance, so a new PositionsTableControl is created just to
    ' run its completion lookup.
    Dim control As JobApplicationSystem.UI.Controls.Show_Positions_Table_Mobile.PositionsTableControl = New JobApplicationSystem.UI.Controls.Show_Positions_Table_Mobile.PositionsTableControl()
    Return control.GetAutoCompletionList_SearchText(prefixText, count)
  End Function

#End Region

#Region "Main Function"

  Public Sub LoadData_Base()
    Try
      ' A transaction is started only on the first request or on the two accepted postback
      ' targets. The Finally block repeats the same test, so EndTransaction runs exactly when
      ' StartTransaction did.
      If Me.IsPostBack Then
        If Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
          GoTo done_no_start_transaction
        End If
      End If

      DbUtils.StartTransaction()
done_no_start_transaction:

      ' Page-level binding runs before the table loads its rows.
      Me.DataBind()
      SetPositionsTableControl()

      Dim omaster As MasterPage = Me.Master
      If Not omaster Is Nothing Then
        ' Highlights the Positions entry in the master page's _MenuV menu when both the master and
        ' the menu are present.
        Dim mainMenu As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If Not mainMenu Is Nothing Then
          mainMenu.HiliteSettings = "PositionsMenuItem"
        End If
      End If
    Catch ex As Exception
      ' Load errors are shown to the user as a script alert instead of propagating, and the
      ' Finally block still closes any open transaction.
      Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Me.IsPostBack Then
        If Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
          GoTo done_no_end_transaction
        End If
      End If

      DbUtils.EndTransaction()
done_no_end_transaction:

    End Try

  End Sub

  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' Variables are copied one by one into a new evaluator. A duplicate key fails inside Add, and
    ' a null dictionary adds nothing.
    Dim evaluator As New FormulaEvaluator(Nothing)
    If Not variables Is Nothing Then
      For Each var As KeyValuePair(Of String, Object) In variables
        evaluator.Variables.Add(var.Key, var.Value)
      Next
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate
    Dim evaluationResult As Object = evaluator.Evaluate(formula)
    ' A formula that yields Nothing renders as an empty string rather than failing on ToString.
    If evaluationResult Is Nothing Then
      Return ""
    End If
    If Not String.IsNullOrEmpty(format) Then
      ' The format is applied only when the formula does not format itself. "Salary" with format
      ' "C" goes through BaseFormulaUtilsGEN.Format, but a formula containing "Format(" returns
      ' its result as is, so it is never formatted twice.
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(evaluationResult, format)
      End If
    End If
    Return evaluationResult.ToString()
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    ' The shorter overloads fill missing arguments with Nothing and includeDS with True, unless
    ' the caller passes includeDS.
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  Public Sub SetPositionsTableControl_Base()
    ' A hidden table is neither loaded nor bound, so its data source is not queried.
    If Me.PositionsTableControl.Visible Then
      Me.PositionsTableControl.LoadData()
      Me.PositionsTableControl.DataBind()
    End If
  End Sub

#End Region

End Class
