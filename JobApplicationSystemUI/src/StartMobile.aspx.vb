#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Utils.StringUtils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports System.Web.Services
Imports BaseClasses.Utils

#End Region

  
#Region "Section 1: Page Class"

''' <summary>
''' The page's work runs through the event handlers below, each of which forwards to a matching
''' _Base method. The _Base methods hold the behaviour, so changes go into the _Base method and the
''' thin forwarders can stay as they are.
''' </summary>
Public Class StartMobile
	Inherits BaseApplicationPage

	''' <summary>
	''' MenuV control.
	''' </summary>
	Public WithEvents MenuV As JobApplicationSystem.UI.MenuMobile

	''' <summary>
	''' PageFooter control.
	''' </summary>
	Public WithEvents PageFooter As JobApplicationSystem.UI.FooterMobile

	''' <summary>
	''' PageHeader control.
	''' </summary>
	Public WithEvents PageHeader As JobApplicationSystem.UI.HeaderMobile

	''' <summary>
	''' ValidationSummary1 control.
	''' </summary>
	Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
		
	''' <summary>
	''' Bound to the private five-argument EvaluateFormula, so code holding only the delegate
	''' evaluates formulas with this page as the calling control.
	''' </summary>
	Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
	

#Region "Page Event Handlers"

	Public Sub SetPageFocus()
		Me.SetFocusOnLoad()
	End Sub

	''' <summary>
	''' Reached from Page_Load on the first request, and on postbacks whose __EVENTTARGET is
	''' ChildWindowPostBack or isd_geo_location.
	''' </summary>
	Public Overloads Sub LoadData()
		LoadData_Base()
	End Sub

	Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
	End Function

	
	''' <summary>
	''' Handles Init, which runs before Load, so the form enctype, the session reset and the
	''' InfiScript tag are in place before Page_Load looks for InfiScript.
	''' </summary>
	Public Overloads Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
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

	Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
		Page_PreRender_Base(sender, e)
	End Sub

	Public Overrides Sub SaveData()
		SaveData_Base()
	End Sub

	Public Overrides Sub SetControl(ByVal control As String)
		SetControl_Base(control)
	End Sub

	''' <summary>
	''' Any exception from PreInit_Base is caught and dropped, so a failure while reading the
	''' selected language does not stop the page from reaching Init.
	''' </summary>
	Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
		Try
			PreInit_Base()
		Catch ex As Exception
		End Try
		
	End Sub

	''' <summary>
	''' Exposed to client script as a page web method. It only forwards to GetRecordFieldValue_Base,
	''' which does the decoding, the user check and the HTML encoding.
	''' </summary>
	<WebMethod()> _
	Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

	''' <summary>
	''' Client-callable web method. The HTML it returns comes from GetImage_Base.
	''' </summary>
	<WebMethod()> _
	Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

	''' <summary>
	''' The base pre-render runs first and Base_RegisterPostback runs after it, so anything
	''' registered there sees the state the base left.
	''' </summary>
	Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
		MyBase.BasePage_PreRender(sender, e)
		Base_RegisterPostback()
	End Sub

#End Region

#Region "UI Event Handlers Base"

	Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
		' The form's encoding type is changed only when Enctype has a value, so an empty or null
		' Enctype leaves the form's default in place.
		If Not String.IsNullOrEmpty(Me.Enctype) Then
			Me.Page.Form.Enctype = Me.Enctype
		End If
		' Clears the controls saved in the session before anything on the page is loaded from it.
		Me.ClearControlsFromSession()
		' Every request on this page overwrites the geo-location session value with a fixed
		' location-error document.
		System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

		Dim scriptTag As New HtmlGenericControl("script")
		scriptTag.Attributes.Add("type", "text/javascript")
		' The injected script reads the id of the frame that hosts the page. If the page is inside
		' a frame whose id contains Infiniteframe, window.alert is replaced with an empty
		' function. In every other case alert is left alone.
		scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
		scriptTag.ID = "InfiScript"
		' The InfiScript ID is what Page_Load uses to find this tag and remove it again.
		Me.Page.Header.Controls.Add(scriptTag)
	End Sub

	Private Sub Base_RegisterPostback()

	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' When no control named Infiniteframe exists on the page, the script tag added during Init
		' is taken back out of the header before rendering.
		If FindControlRecursively("Infiniteframe") Is Nothing Then
			Dim scriptControl As Control = FindControlRecursively("InfiScript")
			Me.Page.Header.Controls.Remove(scriptControl)
		End If

		' Authorization runs on every request, postbacks included, before any data is loaded.
		Me.Authorize("")

		If Not Me.IsPostBack Then
			' The validation summary header is read from resources only on the first request, and
			' view state carries it across postbacks.
			Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
		End If

		' The same three-way test as in LoadData_Base. For example, a plain button postback does
		' not reload data, but a ChildWindowPostBack from a child window does.
		If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
			LoadData()
		End If

		If Not Me.IsPostBack Then
			' The openPopupPage('QPageSize') startup script is registered only on the first
			' request, not on postbacks.
			ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
		End If
	End Sub

#End Region

#Region "UI Methods Base"

	Public Shared Overloads Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' The record id arrives URL-encoded from the client and is decoded before lookup. A null
		' id is passed through unchanged.
		If Not (IsNothing(recordID)) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
		End If

		' When security is enabled, a caller whose user status is an empty string gets
		' UnauthorizedAccessException before any field data is read.
		If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
		Dim recFldVal As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
		' The field value is HTML-encoded before it goes back, because the client shows it as
		' markup in the popup.
		recFldVal = NetUtils.EncodeStringForHtmlDisplay(recFldVal)

		' The array order is title, close text, content, persist, width, height, scroll bar. Width
		' comes before height here, the reverse of the parameter order, and client code reads the
		' array by position.
		Return New Object() {title, closeBtnText, recFldVal, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
	End Function

	Public Shared Overloads Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' The image is not sent inline. An img tag points at ExportFieldValue.aspx, which is given
		' the table, field and record in its query string.
		Dim imgSrc As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
		' The title and the whole URL are attribute-encoded, so quotes in them cannot end the alt
		' or src attribute.
		Dim img As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """" & " src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imgSrc) & """/>"

		' Same layout as GetRecordFieldValue_Base, plus an eighth slot that is always Nothing.
		Return New Object() {title, closeBtnText, img, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
	End Function

	Public Overloads Sub SetControl_Base(ByVal control As String)
	End Sub

	Public Overloads Sub SaveData_Base()
	End Sub

	Protected Overloads Sub SaveControlsToSession_Base()
		MyBase.SaveControlsToSession()
	End Sub

	Protected Overloads Sub ClearControlsFromSession_Base()
		MyBase.ClearControlsFromSession()
	End Sub

	Protected Overloads Sub LoadViewState_Base(ByVal savedState As Object)
		MyBase.LoadViewState(savedState)
	End Sub

	Protected Overloads Function SaveViewState_Base() As Object
		Return MyBase.SaveViewState()
	End Function

	Public Overloads Sub PreInit_Base()
		Me.GetSelectedLanguage()
	End Sub

	Public Overloads Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
		' Reads RedirectStyle from the page's decrypted URL parameters. Only the exact value Popup
		' adds the QPopupCreateHeader startup script.
		If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
			ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
		End If
	End Sub

	Public Overloads Sub LoadData_Base()
		Try

			' Call StartTransaction only when current page will update the database.
			' If this page does not change the database, remove this call.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				' The transaction is started only under the same condition that ends it in
				' Finally. The condition reads only IsPostBack and the request, so both checks
				' agree and every start has a matching end.
				DbUtils.StartTransaction()
			End If

			Me.DataBind()
		Catch ex As Exception
			' An exception during binding does not propagate. Its message is shown to the user
			' through a registered script alert, and the Finally block still runs.
			Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally

			' Call EndTransaction only if StartTransaction has been called.
			' If Startransaction is not called, remove this call.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				DbUtils.EndTransaction()
			End If
		End Try
	End Sub

	Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

		Dim eval As New FormulaEvaluator(Nothing)

		' When variables is Nothing, no predefined variables are added to the evaluator.
		If (Not variables Is Nothing) Then
			Dim e As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
			While e.MoveNext()
				eval.Variables.Add(e.Current.Key, e.Current.Value)
			End While
		End If

		' The calling control and the data source give the formula the context it is evaluated
		' against. With a null data source the formula runs without a record.
		eval.CallingControl = Me
		eval.DataSource = dataSourceForEvaluate

		Dim value As Object = eval.Evaluate(formula)

		If value Is Nothing Then
			' When the formula yields Nothing, the result is an empty string rather than a null
			' reference.
			Return ""
		End If

		If Not String.IsNullOrEmpty(format) Then
			' The format is applied only when the formula does not already call Format(. For
			' example, with format "C", a formula "=Price" is formatted here, while
			' "=Format(Price, ""C"")" is returned as evaluated so it is not formatted twice.
			If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
			End If
		End If

		Return value.ToString()

	End Function

	Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
		' Shorter overloads fill the missing arguments with Nothing, and includeDS with True, then
		' call the five-argument version.
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
	End Function

	Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
	End Function

	Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
	End Function

	Public Overloads Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
	End Function

#End Region

End Class
#End Region
    
