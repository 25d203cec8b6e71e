#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic

Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Show_Positions_Mobile

Imports Recaptcha
Imports System.Web.Services
Imports BaseClasses
Imports BaseClasses.Utils

#End Region

Partial Public Class Show_Positions_Mobile
  Inherits BaseApplicationPage

#Region "Event Handler"
  ''' <summary>
  ''' Sets the focus to the specified Control or, when no Controls are specified,
  ''' it sets the focus to the first enabled, visible data entry field on the page.
  ''' </summary>
  Public Sub SetPageFocus()
    ' Code-behind for a page that shows positions and a job openings table, where each public or
    ' overridden member forwards to a matching _Base routine. During Init it sets the form
    ' encoding, clears session-held controls, seeds a geo-location session value and injects an
    ' alert-suppressing script. Load authorizes the request, then on the first request or on
    ' specific postbacks calls LoadData, which binds the page and the positions record control
    ' inside a database transaction. Formula evaluation, view state, session storage and saving
    ' flow through the same wrapper-to-_Base pairs. Two shared web methods build popup payload
    ' arrays for field values and images.
    SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()
  End Sub

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function
  ''' <summary>
  ''' Public delegate bound to the private five-argument EvaluateFormula overload, so code outside
  ''' the page can run formulas with this page as the calling control.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    Page_InitializeEventHandlers_Base(sender, e)
  End Sub

  ''' <summary>
  ''' This function stores the controls on this page to Session storage.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    SaveControlsToSession_Base()
  End Sub

  ''' <summary>
  ''' This function clears the controls on this page from Session storage.
  ''' </summary>
  Protected Overrides Sub ClearControlsFromSession()
    ClearControlsFromSession_Base()
  End Sub

  ''' <summary>
  ''' This function loads the view state of the page.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    LoadViewState_Base(savedState)

  End Sub

  ''' <summary>
  ''' This function saves the view state of the page.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    Return SaveViewState_Base()

  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    Page_PreRender_Base(sender, e)

  End Sub


  ''' <summary>
  ''' Save the data in the page's controls to the data model.
  ''' </summary>
  Public Overrides Sub SaveData()
    SaveData_Base()
    '  See Components/Record.vb, Components/RecordControl.ascx.vb and pages/Template.aspx.vb
    '  for details on how to add code to save various related collections of data to
    '  the data model.

  End Sub


  ''' <summary>
  ''' This event is raised after the Init event and before the PreRender event.
  ''' If you have custom controls that require setup that is independent of the call to LoadData,
  ''' put that code here.
  ''' </summary>
  Public Overrides Sub SetControl(ByVal control As String)
    ' Dispatches by control name through SetControl_Base; any name other than the two handled
    ' cases does nothing.
    SetControl_Base(control)
  End Sub

  ''' <summary>
  ''' Catch exceptions from the Page so that they can be interpreted and displayed in the user interface.
  ''' </summary>
  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
    Try ' Catch statement added automatically
      ' Runs GetSelectedLanguage during PreInit, before the page's controls are initialized.
      PreInit_Base()
    Catch exc As Exception
      'Handle errors here. 
    End Try
    'This event is raised after the StyleSheetTheme property has been set
  End Sub

  <WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    ' Thin wrapper that keeps the web method signature here, while the work, including the access
    ' check, sits in GetRecordFieldValue_Base.
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

  End Function

  <WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

  End Function


#End Region


#Region "Helper Functions"

  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

  Public Sub SetJobOpeningsTableControl()
    SetJobOpeningsTableControl_Base()
  End Sub

  Public Sub SetPositionsRecordControl()
    SetPositionsRecordControl_Base()
  End Sub

#End Region

#Region "Section 2: Do not modify this section."

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Copies a page-level Enctype onto the form only when one is set, and otherwise leaves the
    ' form's default in place.
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    ' Session-held controls are cleared on every Init, on the first request and on postbacks
    ' alike, before anything is loaded.
    Me.ClearControlsFromSession()

    ' Seeds the session with a location document reporting that location is disabled; Page_Load
    ' and LoadData_Base treat an isd_geo_location postback as a reason to reload.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim scriptControl As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    scriptControl.Attributes.Add("type", "text/javascript")
    ' The script replaces window.alert with a no-op only when the page runs inside a frame whose
    ' id contains Infiniteframe; everywhere else alerts behave normally.
    scriptControl.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    ' The fixed ID lets Page_Load find this script and remove it again.
    scriptControl.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptControl)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' When no server control named Infiniteframe exists on the page, the script added during Init
    ' is removed from the header.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(scriptControl)
    End If

    ' Authorization runs before any data is loaded, on every request.
    Me.Authorize("")

    If Not Me.IsPostBack Then
      ' The header text comes from the JobApplicationSystem resources and is set on the first
      ' request only.
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Data loads on the first request and on postbacks whose event target is ChildWindowPostBack
    ' or isd_geo_location; all other postbacks skip reloading.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    Me.Page.Title = "Positions"

    If Not Me.IsPostBack Then
      ' Queues the openPopupPage('QPageSize') client call on the first request only.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' recordID arrives URL-encoded from the client, so it is decoded here; Nothing is passed
    ' through unchanged.
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' Unless security is disabled in the application settings, a caller whose user status is an
    ' empty string gets UnauthorizedAccessException before any field data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
    ' The field text is encoded for HTML display before it is returned for the popup.
    content = NetUtils.EncodeStringForHtmlDisplay(content)

    ' Seven slots, indices 0 to 6. Width is stored at index 4 and height at index 5, the reverse
    ' of the parameter order, so the client must read them by these positions.
    Dim returnValue(6) As Object
    returnValue(0) = title
    returnValue(1) = closeBtnText
    returnValue(2) = content
    returnValue(3) = persist
    returnValue(4) = popupWindowWidth
    returnValue(5) = popupWindowHeight
    returnValue(6) = popupWindowScrollBar
    Return returnValue
  End Function

  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Dim content As String
    ' Eight slots: indices 0 to 6 mirror GetRecordFieldValue_Base, and index 7 stays Nothing.
    Dim returnValue(7) As Object
    ' Each value is attribute-encoded, and the query separators are written as &amp; because the
    ' URL sits inside an HTML attribute; for example, a title of A"B becomes alt="A&quot;B".
    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&amp;Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&amp;Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
    returnValue(0) = title
    returnValue(1) = closeBtnText
    returnValue(2) = content
    returnValue(3) = persist
    returnValue(4) = popupWindowWidth
    returnValue(5) = popupWindowHeight
    returnValue(6) = popupWindowScrollBar
    Return returnValue
  End Function

  Public Sub SetControl_Base(ByVal control As String)
    ' Matching is exact and case-sensitive under the default binary comparison; an unknown name
    ' falls through with no effect.
    Select Case control
      Case "JobOpeningsTableControl"
        SetJobOpeningsTableControl()
      Case "PositionsRecordControl"
        SetPositionsRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    ' Only the positions record control is saved; the openings table has no save step here.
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
    ' Reads the decrypted RedirectStyle URL parameter; only the exact value Popup triggers the
    ' client-side QPopupCreateHeader call.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      ' The transaction opens under the same condition Page_Load uses, and the Finally block
      ' repeats the identical test, so EndTransaction runs whenever the start condition held, even
      ' if binding throws.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      Me.DataBind()

      ' Only the positions record control is loaded directly here; the openings table loads only
      ' when SetJobOpeningsTableControl is called, for example through SetControl.
      SetPositionsRecordControl()

      Dim masterPage As System.Web.UI.MasterPage = Me.Master
      If masterPage IsNot Nothing Then
        ' Highlighting is skipped when the page has no master page or when FindControl returns
        ' Nothing for _MenuV.
        Dim menuComponent As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "PositionsMenuItem"
        End If
      End If
    Catch ex As Exception
      ' Any failure while binding is shown to the user as a script alert carrying the exception
      ' message, instead of being propagated.
      MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' A new evaluator is created for each call, so variables from one evaluation never carry into
    ' the next.
    Dim evaluator As New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    If variables IsNot Nothing Then
      ' The caller's variables are copied into the evaluator; Nothing means there are none to
      ' copy.
      For Each kvp As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
        evaluator.Variables.Add(kvp.Key, kvp.Value)
      Next
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate

    resultObj = evaluator.Evaluate(formula)
    If resultObj Is Nothing Then
      ' A null result becomes an empty string rather than Nothing.
      Return ""
    End If

    If Not String.IsNullOrEmpty(format) Then
      ' Format is applied only when the formula does not already contain Format(. For example,
      ' formula Salary with format N2 goes through BaseFormulaUtilsGEN.Format, while
      ' Format(Salary, "C") with N2 returns the evaluated text unchanged.
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return BaseFormulaUtilsGEN.Format(resultObj, format)
      End If
    End If

    Return resultObj.ToString()
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
    ' Five arguments bind to the private overload, which forwards to EvaluateFormula_Base; the
    ' shorter overloads below fill the missing arguments with Nothing and includeDS True.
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

  Public Sub SetJobOpeningsTableControl_Base()
    ' Hidden controls are neither loaded nor bound. LoadData runs before DataBind so that binding
    ' uses the just-loaded data.
    If Me.JobOpeningsTableControl.Visible Then
      Me.JobOpeningsTableControl.LoadData()
      Me.JobOpeningsTableControl.DataBind()
    End If
  End Sub

  Public Sub SetPositionsRecordControl_Base()
    ' Follows the same visibility rule and load-then-bind order as
    ' SetJobOpeningsTableControl_Base.
    If Me.PositionsRecordControl.Visible Then
      Me.PositionsRecordControl.LoadData()
      Me.PositionsRecordControl.DataBind()
    End If
  End Sub

#End Region

End Class
