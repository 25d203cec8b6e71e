Option Strict Off
Imports System.Collections.Generic
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.Services
Imports BaseClasses.Data
Imports JobApplicationSystem.Business

''' <summary>
''' Page that shows one user role record. Most of its event handlers and overrides only forward to a
''' matching _Base method further down, so the page behaviour itself lives in those _Base methods.
''' </summary>
Public Class Show_UserRole_Mobile
  Inherits BaseApplicationPage

''' <summary>
''' AddressOf binds to the five-argument EvaluateFormula overload, the only one whose signature
''' matches the delegate. Data-source code can then evaluate formulas with this page as the calling
''' control.
''' </summary>
Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

  Public Sub SetPageFocus()
    
    Me.SetFocusOnLoad()
    
  End Sub

Public Sub LoadData()
Me.LoadData_Base()
End Sub

Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
End Function

Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
Me.Page_InitializeEventHandlers_Base(sender, e)
End Sub

Protected Overrides Sub SaveControlsToSession()
Me.SaveControlsToSession_Base()
End Sub

Protected Overrides Sub ClearControlsFromSession()
Me.ClearControlsFromSession_Base()
End Sub

Protected Overrides Sub LoadViewState(ByVal savedState As Object)
Me.LoadViewState_Base(savedState)
End Sub

Protected Overrides Function SaveViewState() As Object
Return Me.SaveViewState_Base()
End Function

Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
Me.Page_PreRender_Base(sender, e)
End Sub

Public Overrides Sub SaveData()
Me.SaveData_Base()
End Sub

Public Overrides Sub SetControl(ByVal [control] As String)
Me.SetControl_Base([control])
End Sub

''' <summary>
''' Any exception from selecting the language is caught and dropped, so page setup goes on either
''' way.
''' </summary>
Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
Try
	Me.PreInit_Base()
Catch ex As Exception
End Try
End Sub

''' <summary>
''' Shared page method that client script calls for a field-value popup; the work is done in
''' GetRecordFieldValue_Base.
''' </summary>
<WebMethod()> _
Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
Return Show_UserRole_Mobile.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function

<WebMethod()> _
Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
Return Show_UserRole_Mobile.GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function

''' <summary>
''' Runs the base class's pre-render first, then Base_RegisterPostback, in that order.
''' </summary>
Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
MyBase.BasePage_PreRender(sender, e)
Me.Base_RegisterPostback()
End Sub

Public Sub SetUserRoleRecordControl()
Me.SetUserRoleRecordControl_Base()
End Sub

#Region "Page controls"

Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

Public WithEvents DeleteButton As System.Web.UI.WebControls.ImageButton

Public WithEvents EditButton As System.Web.UI.WebControls.ImageButton

Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

Public WithEvents RoleID As System.Web.UI.WebControls.LinkButton

Public WithEvents RoleIDLabel As System.Web.UI.WebControls.Literal

Public WithEvents UserId0 As System.Web.UI.WebControls.LinkButton

Public WithEvents UserIDLabel As System.Web.UI.WebControls.Literal

Public WithEvents UserRoleRecordControl As JobApplicationSystem.UI.Controls.Show_UserRole_Mobile.UserRoleRecordControl

Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Page event handling"

''' <summary>
''' Init handler: it copies any Enctype onto the form, clears saved controls from session and
''' injects the frame-detection script before Load runs.
''' </summary>
Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)
If Not String.IsNullOrEmpty(Me.Enctype) Then
	Me.Page.Form.Enctype = Me.Enctype
End If

Me.ClearControlsFromSession()

' Reset on every Init, so the session's geo-location value always starts as the disabled-location
' error until something posts a new one.
System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

Dim scriptControl As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
scriptControl.Attributes.Add("type", "text/javascript")
' Script: bolea becomes "True" when the page is not framed, or is framed by an element whose id
' lacks "Infiniteframe". Only inside an "Infiniteframe" frame does it stay "False" and replace
' window.alert with a no-op.
scriptControl.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
scriptControl.ID = "InfiScript"
Me.Page.Header.Controls.Add(scriptControl)
End Sub

Private Sub Base_RegisterPostback()

End Sub

Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
' When the page has no control with the id "Infiniteframe", the InfiScript added during Init is
' removed from the header again.
If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
	Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
	Me.Page.Header.Controls.Remove(scriptControl)
End If

Me.Authorize("")

If Not Me.IsPostBack Then
	Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
End If

' Data is loaded on the first request and on postbacks whose __EVENTTARGET is
' "ChildWindowPostBack" or "isd_geo_location"; other postbacks keep the view-state values.
If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
	Me.LoadData()
End If

Me.Page.Title = "User Role"

If Not Me.IsPostBack Then
	' Registered only on the first request, so the popup script runs once per page visit and not
	' on each postback.
	System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
End If
End Sub

''' <summary>
''' recordID arrives URL-encoded and is decoded before lookup; a Nothing recordID is passed on as
''' is.
''' </summary>
Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
If Not IsNothing(recordID) Then
	recordID = System.Web.HttpUtility.UrlDecode(recordID)
End If
' With security enabled, an empty user status from GetUserStatus stops the call with
' UnauthorizedAccessException before any data is read.
If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)
' Dim values(6) gives seven slots. Width goes in slot 4 and height in slot 5, the reverse of their
' parameter order. For example, height 300 and width 500 give values(4)=500 and values(5)=300.
Dim values(6) As Object
values(0) = title
values(1) = closeBtnText
values(2) = content
values(3) = persist
values(4) = popupWindowWidth
values(5) = popupWindowHeight
values(6) = popupWindowScrollBar
Return values
End Function

Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
Dim content As String
Dim values As Object()
' Both the alt text and the whole src URL are attribute-encoded. For example, table UserRole,
' column Photo and record 5 give src
' ../Shared/ExportFieldValue.aspx?Table=UserRole&amp;Field=Photo&amp;Record=5.
content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"
values = New Object(7) {}
' Slots 0 to 6 use the same layout as GetRecordFieldValue_Base, so the client can read both
' replies the same way.
values(0) = title
values(1) = closeBtnText
values(2) = content
values(3) = persist
values(4) = popupWindowWidth
values(5) = popupWindowHeight
values(6) = popupWindowScrollBar
Return values
End Function

''' <summary>
''' Only the name "UserRoleRecordControl" triggers any work; any other name falls through the Select
''' and does nothing.
''' </summary>
Public Sub SetControl_Base(ByVal [control] As String)
Select Case [control]
	Case "UserRoleRecordControl"
		SetUserRoleRecordControl()
End Select
End Sub

''' <summary>
''' Saving goes entirely through the record control; the page keeps no data of its own.
''' </summary>
Public Sub SaveData_Base()
Me.UserRoleRecordControl.SaveData()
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

''' <summary>
''' Language selection runs in PreInit, ahead of Init and Load.
''' </summary>
Public Sub PreInit_Base()
Me.GetSelectedLanguage()
End Sub

Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)
' The RedirectStyle URL parameter is read decrypted; only the value "Popup" adds the popup header
' script.
If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
	System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
End If
End Sub

''' <summary>
''' The transaction start and end use the same condition, so each transaction that is started is
''' also ended in Finally, even when binding throws.
''' </summary>
Public Sub LoadData_Base()
Try
	If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
		BaseClasses.Utils.DbUtils.StartTransaction()
	End If

	' The page's DataBind runs before the record control is loaded and bound in
	' SetUserRoleRecordControl.
	Me.DataBind()

	SetUserRoleRecordControl()

	Dim masterPage As System.Web.UI.MasterPage = Me.Master
	If masterPage IsNot Nothing Then
		' Highlights the user-role menu item when the master page has a "_MenuV" control; without
		' a master page or that control, nothing is highlighted.
		Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
		If menuComponent IsNot Nothing Then
			menuComponent.HiliteSettings = "UserRoleMenuItem"
		End If
	End If

Catch ex As Exception
	' Errors do not propagate; the message is shown to the user as a JavaScript alert.
	BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
Finally
	If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
		BaseClasses.Utils.DbUtils.EndTransaction()
	End If
End Try
End Sub

''' <summary>
''' The variables are copied into a new evaluator, and this page plus the given record become its
''' context.
''' </summary>
Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
Dim evaluator As New FormulaEvaluator(Nothing)
Dim resultObj As Object

If variables IsNot Nothing Then
	For Each kvp As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
		evaluator.Variables.Add(kvp.Key, kvp.Value)
	Next
End If

evaluator.CallingControl = Me
evaluator.DataSource = dataSourceForEvaluate

resultObj = evaluator.Evaluate(formula)
' A formula that evaluates to Nothing yields an empty string rather than an exception.
If resultObj Is Nothing Then
	Return ""
End If

If Not String.IsNullOrEmpty(format) Then
	' Format is applied only when a format is given and the formula has no "Format(" call. For
	' example, format "C" with formula "=Salary" is formatted here, "=Format(Salary,\"C\")" is
	' returned as evaluated, and an empty formula with a format is still formatted.
	If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
		Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
	End If
End If

Return resultObj.ToString()
End Function

''' <summary>
''' This overload and the three below fill missing arguments with Nothing; all except the includeDS
''' overload pass True for includeDS.
''' </summary>
Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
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

''' <summary>
''' A hidden record control is neither loaded nor bound. The DataBind call is made through
''' BaseUserRoleRecordControl.
''' </summary>
Public Sub SetUserRoleRecordControl_Base()
If Me.UserRoleRecordControl.Visible Then
	Me.UserRoleRecordControl.LoadData()
	CType(Me.UserRoleRecordControl, JobApplicationSystem.UI.Controls.Show_UserRole_Mobile.BaseUserRoleRecordControl).DataBind()
End If
End Sub

#End Region

End Class
