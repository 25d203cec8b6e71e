Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls

''' <summary>
''' Edit page for a single Applications record. Thin public and overridable members forward to the
''' matching *_Base methods further down, so their behaviour lives in one place. The Save button and
''' the optional popup or "add" return path decide what happens after a save.
''' </summary>
Public Class Edit_Applications_Mobile
  Inherits BaseApplicationPage

  Public Sub SetPageFocus()
    SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()
  End Sub

  ''' <summary>
  ''' Wraps the private five-argument EvaluateFormula as a DataSource.EvaluateFormulaDelegate, so
  ''' code that holds only the delegate can still evaluate formulas in this page's context.
  ''' </summary>
  Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

  Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function

  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    Page_InitializeEventHandlers_Base(sender, e)
  End Sub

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

  Public Overrides Sub SetControl(control As String)
    SetControl_Base(control)
  End Sub

  Public Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
    ' Language selection runs in PreInit, ahead of Init and Load. Any exception it raises is
    ' caught here and the page goes on without a selected language.
    Try
      PreInit_Base()
    Catch ex As Exception
    End Try
  End Sub

  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist,popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist,popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  Protected Overrides Sub BasePage_PreRender(sender As Object, e As EventArgs)
    ' The base PreRender runs first, then the page-level postback registration hook.
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

  Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    SaveButton_Click_Base(sender, args)
  End Sub

  Public Sub SetApplicationsRecordControl()
    SetApplicationsRecordControl_Base()
  End Sub

  Public Sub SetSaveButton()
    SetSaveButton_Base()
  End Sub

#Region "Section 1"

  #Region "Control Properties"

  ' Declaration of AddressLabel control.
  Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal

  ' Declaration of ApplicationsRecordControl control.
  Public WithEvents ApplicationsRecordControl As JobApplicationSystem.UI.Controls.Edit_Applications_Mobile.ApplicationsRecordControl

  ' Declaration of AvaliableToStartLabel control.
  Public WithEvents AvaliableToStartLabel As System.Web.UI.WebControls.Literal

  ' Declaration of CancelButton control.
  Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

  ' Declaration of CityLabel control.
  Public WithEvents CityLabel As System.Web.UI.WebControls.Literal

  ' Declaration of EmailAddressLabel control.
  Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.Literal

  ' Declaration of FirstNameLabel control.
  Public WithEvents FirstNameLabel As System.Web.UI.WebControls.Literal

  ' Declaration of HomePhoneLabel control.
  Public WithEvents HomePhoneLabel As System.Web.UI.WebControls.Literal

  ' Declaration of ImageLabel control.
  Public WithEvents ImageLabel As System.Web.UI.WebControls.Literal

  ' Declaration of JobOpeningID control.
  Public WithEvents JobOpeningID As System.Web.UI.WebControls.DropDownList

  ' Declaration of JobOpeningIDLabel control.
  Public WithEvents JobOpeningIDLabel As System.Web.UI.WebControls.Literal

  ' Declaration of LastNameLabel control.
  Public WithEvents LastNameLabel As System.Web.UI.WebControls.Literal

  ' Declaration of PageTitle control.
  Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

  ' Declaration of Photo control.
  Public WithEvents Photo As System.Web.UI.WebControls.Image

  ' Declaration of PhotoLabel control.
  Public WithEvents PhotoLabel As System.Web.UI.WebControls.Literal

  ' Declaration of SaveButton control.
  Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton

  ' Declaration of SSNLabel control.
  Public WithEvents SSNLabel As System.Web.UI.WebControls.Literal

  ' Declaration of State control.
  Public WithEvents State As System.Web.UI.WebControls.DropDownList

  ' Declaration of StateLabel control.
  Public WithEvents StateLabel As System.Web.UI.WebControls.Literal

  ' Declaration of WorkPhoneLabel control.
  Public WithEvents WorkPhoneLabel As System.Web.UI.WebControls.Literal

  ' Declaration of ZIPLabel control.
  Public WithEvents ZIPLabel As System.Web.UI.WebControls.Literal

  ' Declaration of ValidationSummary1 control.
  Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

  #End Region

#End Region

#Region "Section 2"

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The form's encoding type is copied only when the page sets one. An empty Enctype leaves the
    ' form's own setting untouched.
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    ' The Save button is wired in code at Init rather than by a Handles clause, so the click event
    ' reaches SaveButton_Click on every request, postbacks included.
    AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

    ' Session-held control state is cleared on every Init. SaveButton_Click_Base can set
    ' ShouldSaveControlsToSession before redirecting back, which lets the next page restore that
    ' state.
    Me.ClearControlsFromSession()

    ' Stores a fixed location-error document under "isd_geo_location". Page_Load and LoadData_Base
    ' treat a postback targeted at that same name as a reason to reload data.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim scriptTag As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    scriptTag.Attributes.Add("type", "text/javascript")
    ' Client-side logic: if the page sits inside a frame whose id contains "Infiniteframe",
    ' window.alert is replaced with an empty function. In every other case, a top-level window or
    ' another frame id, alerts are left alone.
    scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    scriptTag.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptTag)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' When no server control named "Infiniteframe" exists, the alert-suppressing script added
    ' during Init is taken out of the header before rendering.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(scriptControl)
    End If

    ' An empty role list is passed, so the authorization applied is whatever the base page does
    ' for that case.
    Me.Authorize("")

    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Data is reloaded on the first request and on two named postbacks: a child window posting
    ' back, or the location event. Ordinary postbacks such as Save keep the values already posted
    ' in the controls.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    Me.Page.Title = ExpandResourceValue("{Title:Edit} Applications")

    If Not Me.IsPostBack Then
      ' Runs only on the first load. It asks the client-side popup helper to open 'QPageSize'.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    ' The record id arrives URL-encoded from the client and is decoded before lookup. A null id is
    ' passed through unchanged.
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled, a caller with an empty user status gets
    ' UnauthorizedAccessException before any data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

    ' The field text is HTML-encoded because the client inserts it into the popup as markup.
    content = NetUtils.EncodeStringForHtmlDisplay(content)

    ' The seven-slot result order (title, close text, content, persist, width, height, scrollbar)
    ' is what the client reads. Note that width comes before height, the reverse of the parameter
    ' order.
    Dim objResult(6) As Object
    objResult(0) = title
    objResult(1) = closeBtnText
    objResult(2) = content
    objResult(3) = persist
    objResult(4) = popupWindowWidth
    objResult(5) = popupWindowHeight
    objResult(6) = popupWindowScrollBar
    Return objResult
  End Function

  Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    ' The image is not embedded. The popup gets an IMG tag that points at the shared
    ' ExportFieldValue page with table, field and record in the query string.
    Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
    ' Both the title and the URL are attribute-encoded, so quotes or ampersands cannot break out
    ' of the alt and src attributes.
    Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
    Dim objResult(7) As Object
    objResult(0) = title
    objResult(1) = closeBtnText
    objResult(2) = content
    objResult(3) = persist
    objResult(4) = popupWindowWidth
    objResult(5) = popupWindowHeight
    objResult(6) = popupWindowScrollBar
    Return objResult
  End Function

  Public Sub SetControl_Base(control As String)
    ' Only the name "ApplicationsRecordControl" is recognized. Any other control name is silently
    ' ignored.
    Select Case control
      Case "ApplicationsRecordControl"
        SetApplicationsRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.ApplicationsRecordControl.SaveData()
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
    ' The RedirectStyle parameter is read from the encrypted URL. Only the value "Popup" adds the
    ' startup script that builds the popup header.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      ' This reuses the same condition as Page_Load's reload test and the Finally block below.
      ' That keeps StartTransaction and EndTransaction paired: both run or neither does.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      ' The page binds first, then the record control loads and binds, then the Save button gets
      ' its client click handler.
      Me.DataBind()

      SetApplicationsRecordControl()
      SetSaveButton()

      Dim masterPage As System.Web.UI.MasterPage = Me.Master
      If masterPage IsNot Nothing Then
        ' The master page may lack a "_MenuV" control. In that case no menu item is highlighted,
        ' and no error is raised.
        Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "ApplicationsMenuItem"
        End If
      End If

    Catch ex As Exception
      ' Load errors are shown to the user as a JavaScript alert rather than an error page, so the
      ' page still renders.
      MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  Public Overridable Function EvaluateFormula_Base(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean) As String
    ' A new evaluator is built on each call. The caller's variables are copied in and the
    ' evaluator is bound to this page and to the given record.
    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    If variables IsNot Nothing Then
      Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
      While enumerator.MoveNext()
        evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
      End While
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate

    resultObj = evaluator.Evaluate(formula)
    ' A null formula result becomes an empty string, and the format argument is ignored.
    If resultObj Is Nothing Then
      Return ""
    End If

    ' The format is applied only when the formula does not already call Format(). For example,
    ' format "C" on formula "=Salary" is applied. For "=Format(Salary, ""C"")" the raw ToString
    ' result is returned instead, to avoid formatting twice.
    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return BaseFormulaUtilsGEN.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function

  ''' <summary>
  ''' These overloads default the missing pieces: no record, no format, no variables, and includeDS
  ''' True unless given.
  ''' </summary>
  Public Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(formula As String, includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  Public Sub SetApplicationsRecordControl_Base()
    ' A hidden record control is neither loaded nor bound, so its data source stays as it was.
    If ApplicationsRecordControl.Visible Then
      ApplicationsRecordControl.LoadData()
      ApplicationsRecordControl.DataBind()
    End If
  End Sub

  Public Sub SetSaveButton_Base()
    ' The click handler passes a localized "saving" text to SubmitHRefOnce, which is used to stop
    ' the button from being submitted twice.
    Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
  End Sub

  Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    Dim shouldRedirect As Boolean = True
    Dim target As String = ""

    Try
      DbUtils.StartTransaction()

      ' On a detected page refresh the save is skipped, but the transaction is still committed and
      ' the redirect logic still runs.
      If Not Me.IsPageRefresh Then
        Me.ApplicationsRecordControl.SaveData()
      End If

      Me.CommitTransaction(sender)

      Dim field As String = ""
      Dim formula As String = ""
      Dim displayFieldName As String = ""
      Dim value As String = ""
      Dim id As String = ""

      ' Each return parameter is decrypted only if the raw request actually carries it. Missing
      ' ones stay as empty strings.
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

      ' With both Target and IndexField, the saved record's IndexField column gives the id. The
      ' display value comes from Formula if given, else from the DFKA column, else the id itself.
      ' For example, IndexField=ApplicationID with no Formula or DFKA sends the id as both id and
      ' value.
      If target <> "" AndAlso field <> "" Then
        If Me.ApplicationsRecordControl IsNot Nothing AndAlso Me.ApplicationsRecordControl.DataSource IsNot Nothing Then
          id = Me.ApplicationsRecordControl.DataSource.GetValue(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(field)).ToString()
          If formula <> "" Then
            Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
            ' The record is exposed to the formula under its table code name, as well as being set
            ' as the formula's data source.
            variables.Add(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.ApplicationsRecordControl.DataSource)
            value = EvaluateFormula(formula, Me.ApplicationsRecordControl.DataSource, Nothing, variables)
          ElseIf displayFieldName = "" Then
            value = id
          Else
            value = Me.ApplicationsRecordControl.DataSource.GetValue(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
          End If
        End If
        If value Is Nothing Then
          value = id
        End If
        ' The script hands id and value back to the Target on the client. The page stays put
        ' instead of redirecting.
        MiscUtils.RegisterAddButtonScript(Me, target, id, value)
        shouldRedirect = False
      ElseIf target <> "" Then
        ' With a Target but no IndexField, the add-button script runs with no id or value, and
        ' there is still no redirect.
        MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
        shouldRedirect = False
      End If

    Catch ex As Exception
      ' On any failure the transaction is rolled back, the redirect is cancelled, the page is
      ' flagged as in error and the message is shown as an alert. The posted values remain on
      ' screen.
      Me.RollBackTransaction(sender)
      shouldRedirect = False
      Me.ErrorOnPage = True
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' EndTransaction runs on success and failure alike, after either the commit or the rollback.
      DbUtils.EndTransaction()
    End Try

    If shouldRedirect Then
      ' The redirect back happens only after a save with no Target. Control state is kept in
      ' session first for the page being returned to.
      Me.ShouldSaveControlsToSession = True
      Me.RedirectBack()
    End If
  End Sub

#End Region

End Class

Namespace Controls.Edit_Applications_Mobile

#Region "Section 1"
  ''' <summary>
  ''' Concrete record control type used by the page's ApplicationsRecordControl field. It adds
  ''' nothing to BaseApplicationsRecordControl, whose LoadData, DataBind and SaveData the page
  ''' calls.
  ''' </summary>
  Public Class ApplicationsRecordControl
    Inherits BaseApplicationsRecordControl
  End Class

#End Region

End Namespace
