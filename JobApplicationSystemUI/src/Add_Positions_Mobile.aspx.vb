Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.UI.Controls.Add_Positions_Mobile

  
''' <summary>
''' Serves a mobile form for adding one Positions record; the page is a thin shell that forwards
''' each lifecycle hook to a matching _Base method. On Init it wires the save button and injects a
''' frame-detection script. On Load it authorizes the user, then calls LoadData on the first request
''' or on a ChildWindowPostBack or isd_geo_location postback, which binds PositionsRecordControl
''' inside a transaction. Clicking Save writes the record in its own transaction, then either hands
''' the new key to a caller named by the Target URL parameter or redirects back. Formula evaluation
''' goes through EvaluateFormula_Base, which the save path uses to build the value it returns to
''' that caller.
''' </summary>
Public Class Add_Positions_Mobile
        Inherits BaseApplicationPage

    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents ImageLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    Public WithEvents PositionsRecordControl As Global.JobApplicationSystem.UI.Controls.Add_Positions_Mobile.PositionsRecordControl

    Public WithEvents SaveButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents Title1 As Global.System.Web.UI.WebControls.Literal

    Public WithEvents TitleLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    ''' <summary>
    ''' Exposes this page's formula evaluation as a delegate; AddressOf resolves to the
    ''' EvaluateFormula overload whose parameter list matches the delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handler"

  Public Sub SetPageFocus()
    Me.SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()
  End Sub

  ''' <summary>
  ''' This method dynamically evaluates the formula field.
  ''' </summary>
  ''' <param name="formula">Supplied formula.</param>
  ''' <param name="dataSourceForEvaluate">'this' object for the formula.</param>
  ''' <param name="format">Expected format of the return value.</param>
  ''' <param name="variables">Additional variables to be used during formula computation.</param>
  ''' <param name="includeDS">Add current datasource as a variable.</param>
  ''' <returns>Computed value of the formula.</returns>
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function

  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    Page_InitializeEventHandlers_Base(sender, e)
  End Sub

  Protected Overrides Sub SaveControlsToSession()
    SaveControlsToSession_Base()
  End Sub

  Protected Overrides Sub ClearControlsFromSession()
    ClearControlsFromSession_Base()
  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    Me.LoadViewState_Base(savedState)
  End Sub

  Protected Overrides Function SaveViewState() As Object
    Return SaveViewState_Base()
  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    Me.Page_PreRender_Base(sender, e)
  End Sub

  Public Overrides Sub SaveData()
    Me.SaveData_Base()
  End Sub

  Public Overrides Sub SetControl(ByVal control As String)
    Me.SetControl_Base(control)
  End Sub

  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
    Try
      Me.PreInit_Base()
    Catch ex As Exception
    End Try
  End Sub

  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

  Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    SaveButton_Click_Base(sender, args)
  End Sub

  Public Sub SetPositionsRecordControl()
    SetPositionsRecordControl_Base()
  End Sub

  Public Sub SetSaveButton()
    SetSaveButton_Base()
  End Sub

#End Region

  ''' <summary>
  ''' Runs on Init, before Load, so the Click handler is attached in time for the postback event to
  ''' be raised.
  ''' </summary>
  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The form's Enctype is only overridden when the page defines one, for example
    ' multipart/form-data for uploads.
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

    Me.ClearControlsFromSession()

    ' Records in session that geolocation is disabled, as an XML error element, before any
    ' isd_geo_location postback can read it.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim script As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    script.Attributes.Add("type", "text/javascript")
    ' In the browser this turns window.alert into a no-op only when the page sits inside a frame
    ' whose id contains Infiniteframe; otherwise bolea becomes True and alerts work normally.
    script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    script.ID = "InfiScript"
    Me.Page.Header.Controls.Add(script)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The injected script is dropped again when the server-side control tree has no Infiniteframe
    ' control.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim infiScript As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(infiScript)
    End If

    Me.Authorize("")

    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' The same three-way condition is repeated in LoadData_Base to start and end the transaction,
    ' so all three checks must stay identical or a transaction could be ended without being
    ' started.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      LoadData()
    End If

    Me.Page.Title = ExpandResourceValue("{Title:Add} Positions")

    If Not Me.IsPostBack Then
      ' Runs once, on the first request, and calls the client function openPopupPage with
      ' QPageSize.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  ''' <summary>
  ''' Serves popup text for one field of one record: the record id is URL-decoded, the field is read
  ''' and HTML-encoded, and the result is packed with the popup settings for the client.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled, a caller with an empty user status gets
    ' UnauthorizedAccessException instead of data.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

    ' Dim result(6) gives seven slots, 0 to 6; width is stored before height, the reverse of the
    ' parameter order, so the client must read slot 4 as width and slot 5 as height.
    Dim result(6) As Object
    result(0) = title
    result(1) = closeBtnText
    result(2) = content
    result(3) = persist
    result(4) = popupWindowWidth
    result(5) = popupWindowHeight
    result(6) = popupWindowScrollBar
    Return result
  End Function

  ''' <summary>
  ''' Builds an image tag whose src points at ExportFieldValue.aspx with the table, field and record
  ''' in the query string; for table T, column C and record 5 the URL is
  ''' ../Shared/ExportFieldValue.aspx?Table=T&amp;Field=C&amp;Record=5.
  ''' </summary>
  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Dim content As String
    Dim result As Object()
    Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
    ' Title and URL are attribute-encoded, so quotes in either cannot end the alt or src attribute
    ' early.
    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
    result = New Object(7) {}
    ' Slots 0 to 6 hold the same values in the same order as GetRecordFieldValue_Base, so one
    ' client handler can read either result.
    result(0) = title
    result(1) = closeBtnText
    result(2) = content
    result(3) = persist
    result(4) = popupWindowWidth
    result(5) = popupWindowHeight
    result(6) = popupWindowScrollBar
    Return result
  End Function

  Public Sub SetControl_Base(ByVal control As String)
    ' Only the name PositionsRecordControl triggers a reload; any other name is ignored.
    Select Case control
      Case "PositionsRecordControl"
        SetPositionsRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.PositionsRecordControl.SaveData()
  End Sub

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
    Return MyBase.SaveViewState()
  End Function

  Public Sub PreInit_Base()
    Me.GetSelectedLanguage()
  End Sub

  Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' When the decrypted RedirectStyle parameter is Popup, the client function QPopupCreateHeader
    ' runs at startup.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      ' Page-level binding runs first, then the record control loads and binds itself in
      ' SetPositionsRecordControl.
      Me.DataBind()

      SetPositionsRecordControl()
      SetSaveButton()

      Dim masterPage As System.Web.UI.MasterPage = Me.Master
      If masterPage IsNot Nothing Then
        ' The master's _MenuV control is asked to highlight PositionsMenuItem; if it is absent
        ' nothing is highlighted, and if it is not an IMenuComponent the cast throws and the error
        ' is shown as an alert.
        Dim menuComponent As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "PositionsMenuItem"
        End If
      End If
    Catch ex As Exception
      ' Any load failure is reported as a browser alert rather than an error page, and the Finally
      ' block still ends the transaction.
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Copies the caller's variables into a new FormulaEvaluator, sets this page as the calling
  ''' control and the given record as the data source, evaluates, and returns an empty string when
  ''' the result is Nothing.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    If variables IsNot Nothing Then
      For Each pair As KeyValuePair(Of String, Object) In variables
        evaluator.Variables.Add(pair.Key, pair.Value)
      Next
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate

    resultObj = evaluator.Evaluate(formula)
    If resultObj Is Nothing Then
      Return ""
    End If

    ' The format is applied only when the formula has no Format( call of its own: with format N2,
    ' =Salary is formatted, while =Format(Salary, "C") is returned as its own text.
    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return Global.JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function

  ''' <summary>
  ''' Each shorter overload fills the missing arguments with Nothing, and includeDS with True unless
  ''' the caller supplies it.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  Public Sub SetPositionsRecordControl_Base()
    ' A hidden record control is neither loaded nor bound.
    If PositionsRecordControl.Visible Then
      PositionsRecordControl.LoadData()
      PositionsRecordControl.DataBind()
    End If
  End Sub

  Public Sub SetSaveButton_Base()
    ' The save text comes from the Txt:SaveRecord resource and is placed inside the double-quoted
    ' string passed to the client function SubmitHRefOnce.
    Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
  End Sub

  Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' Stays True only if the save succeeds and no Target parameter was given; both caller-return
    ' branches and the error path clear it.
    Dim shouldRedirect As Boolean = True
    Dim target As String = ""

    Try
      DbUtils.StartTransaction()

      ' On a page refresh the record is not saved again, but the transaction is still committed
      ' and the return logic still runs.
      If Not Me.IsPageRefresh Then
        Me.PositionsRecordControl.SaveData()
      End If

      Me.CommitTransaction(sender)

      Dim displayFieldName As String
      Dim field As String = ""
      Dim formula As String = ""
      displayFieldName = ""
      Dim id As String
      Dim value As String = ""
      id = ""

      ' Each parameter is decrypted only when its raw value is present in the request; a missing
      ' parameter keeps its empty default.
      If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
        target = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
        field = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
        formula = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
        displayFieldName = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
      End If

      ' With Target and IndexField set, id is the saved record's IndexField column. The value is
      ' the Formula result if given, otherwise id when DFKA is empty, otherwise the DFKA column;
      ' for example Target=X, IndexField=PositionID with no Formula or DFKA gives value = id.
      If target <> "" AndAlso field <> "" Then
        If Me.PositionsRecordControl IsNot Nothing AndAlso Me.PositionsRecordControl.DataSource IsNot Nothing Then
          id = Me.PositionsRecordControl.DataSource.GetValue(Me.PositionsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(field)).ToString()
          If formula <> "" Then
            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' Registers the saved record under its table code name, so the formula can refer to it
            ' by that name.
            variables.Add(Me.PositionsRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.PositionsRecordControl.DataSource)
            value = EvaluateFormula(formula, Me.PositionsRecordControl.DataSource, Nothing, variables)
          ElseIf displayFieldName = "" Then
            value = id
          Else
            value = Me.PositionsRecordControl.DataSource.GetValue(Me.PositionsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
          End If
        End If
        If value Is Nothing Then
          value = id
        End If
        BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
        shouldRedirect = False
      ElseIf target <> "" Then
        ' With a Target but no IndexField, the caller is notified without an id or value.
        BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
        shouldRedirect = False
      End If

    Catch ex As Exception
      ' On failure the transaction is rolled back, the page is marked in error and the message is
      ' shown as an alert, so the user stays on the form with their input.
      Me.RollBackTransaction(sender)
      shouldRedirect = False
      Me.ErrorOnPage = True

      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Runs on success and failure alike, closing the transaction opened at the start of the
      ' click.
      DbUtils.EndTransaction()
    End Try

    If shouldRedirect Then
      ' Control state is flagged for saving in session before returning to the previous page.
      Me.ShouldSaveControlsToSession = True
      Me.RedirectBack()
    End If
  End Sub

    End Class
  
