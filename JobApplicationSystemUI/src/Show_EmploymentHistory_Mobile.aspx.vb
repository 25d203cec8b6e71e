Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Data.BaseFilter.ComparisonOperator
Imports BaseClasses.Data.OrderByItem.OrderDir
Imports BaseClasses.Web.UI
Imports BaseClasses.Web.UI.WebControls
Imports WebControl = System.Web.UI.WebControls.WebControl

Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Mobile

'  Class to represent the BaseApplicationPage for the Show_EmploymentHistory_Mobile page.
'  
'  This page type renders a single record in Mobile format.
' 
Public Class [Show_EmploymentHistory_Mobile]
    Inherits BaseApplicationPage

#Region "Controls"

	''' <summary>
	''' Controls.ApplicantID
	''' </summary>
	Public WithEvents [ApplicantID] As System.Web.UI.WebControls.LinkButton

	''' <summary>
	''' Controls.ApplicantIDLabel
	''' </summary>
	Public WithEvents [ApplicantIDLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.CancelButton
	''' </summary>
	Public WithEvents [CancelButton] As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' Controls.DateLeft
	''' </summary>
	Public WithEvents [DateLeft] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.DateLeftLabel
	''' </summary>
	Public WithEvents [DateLeftLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.DateStarted
	''' </summary>
	Public WithEvents [DateStarted] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.DateStartedLabel
	''' </summary>
	Public WithEvents [DateStartedLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.DeleteButton
	''' </summary>
	Public WithEvents [DeleteButton] As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' Controls.EditButton
	''' </summary>
	Public WithEvents [EditButton] As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' Controls.EmployerLocation
	''' </summary>
	Public WithEvents [EmployerLocation] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.EmployerLocationLabel
	''' </summary>
	Public WithEvents [EmployerLocationLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.EmployerName
	''' </summary>
	Public WithEvents [EmployerName] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.EmployerNameLabel
	''' </summary>
	Public WithEvents [EmployerNameLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.EmploymentHistoryRecordControl
	''' </summary>
	Public WithEvents [EmploymentHistoryRecordControl] As JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Mobile.EmploymentHistoryRecordControl

	''' <summary>
	''' Controls.JobTitle
	''' </summary>
	Public WithEvents [JobTitle] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.JobTitleLabel
	''' </summary>
	Public WithEvents [JobTitleLabel] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.PageTitle
	''' </summary>
	Public WithEvents [PageTitle] As System.Web.UI.WebControls.Literal

	''' <summary>
	''' Controls.ValidationSummary1
	''' </summary>
	Public WithEvents [ValidationSummary1] As System.Web.UI.WebControls.ValidationSummary

#End Region
	
    
		''' <summary>
		''' This is a helper (a short name alias) for the overloaded FormulaUtils.Evaluate functions.
		''' </summary>
		Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
	 

	''' <summary>
	''' Sets focus to the first user interface element in the page, depending on the page mode.
	''' </summary>
	''' <remarks>If the page mode is 'Search Mode', focus goes to the first filter,
	''' otherwise to the first editable column.
	''' </remarks>
	Public Sub SetPageFocus()
		SetFocusOnLoad()
	End Sub

	Public Sub LoadData()
		Me.LoadData_Base()
	End Sub


	''' <summary>
	''' Evaluates the formula by replacing the expressions with their values found in the data source.
	''' </summary>
	''' <param name="formula">Formula to evaluate</param>
	''' <param name="dataSourceForEvaluate">Record to get the data from</param>
	''' <param name="format">Format of the formula output</param>
	''' <param name="variables">Variables in the formula and their values</param>
	''' <returns>Returns the formula as string </returns>
	Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
	End Function

	''' <summary>
	''' Prepares the page form, the session and the frame script when the page initializes.
	''' </summary>
	Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
		Page_InitializeEventHandlers_Base(sender, e)
	End Sub

	' Save data entry controls to Session.
	Protected Overrides Sub SaveControlsToSession()
		SaveControlsToSession_Base()
	End Sub

	' Clear all data entry controls from Session.
	Protected Overrides Sub ClearControlsFromSession()
		ClearControlsFromSession_Base()
	End Sub

	' Load ViewState data into the page controls
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		LoadViewState_Base(savedState)
	End Sub

	' Save the ViewState data of the page controls
	Protected Overrides Function SaveViewState() As Object
		Return SaveViewState_Base()
	End Function

	' Event handler for Page
	Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
		Page_PreRender_Base(sender, e)
	End Sub

	''' <summary>
	''' Last method called before the page content is saved.
	''' </summary>
	Public Overrides Sub SaveData()
		SaveData_Base()
	End Sub

	''' <summary>
	''' Sets the UI control for the given reference path
	''' </summary>
	''' <param name="control">the control reference path</param>
	Public Overrides Sub SetControl(ByVal [control] As String)
		SetControl_Base([control])
	End Sub

	' First event in the page lifecycle: selects the language for the page.
	Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
		Try
			PreInit_Base()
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

	' Note that the base page method is called first and then your redefined method is called.
	' This makes sure that any code in your method runs after the base page code.
	 Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

	MyBase.BasePage_PreRender(sender, e)
	Base_RegisterPostback() 
End Sub

	Public Sub SetEmploymentHistoryRecordControl()
		SetEmploymentHistoryRecordControl_Base()
	End Sub

	Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
		If Not String.IsNullOrEmpty(Me.Enctype) Then
			Me.Page.Form.Enctype = Me.Enctype
		End If

		Me.ClearControlsFromSession()

		System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

		Dim scriptControl As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
		scriptControl.Attributes.Add("type", "text/javascript")
		scriptControl.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
		scriptControl.ID = "InfiScript"
		Me.Page.Header.Controls.Add(scriptControl)
	End Sub

	Private Sub Base_RegisterPostback()
	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
			Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
			Me.Page.Header.Controls.Remove(scriptControl)
		End If

		Me.Authorize("")

		If Not Me.IsPostBack Then
			Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
		End If

		If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
			Me.LoadData()
		End If

		Me.Page.Title = "Employment History"

		If Not Me.IsPostBack Then
			System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
		End If
	End Sub

	Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		If Not IsNothing(recordID) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
		End If
		If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
		Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
		content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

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
		Dim values() As Object
		Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
		content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
		ReDim values(7)
		values(0) = title
		values(1) = closeBtnText
		values(2) = content
		values(3) = persist
		values(4) = popupWindowWidth
		values(5) = popupWindowHeight
		values(6) = popupWindowScrollBar
		Return values
	End Function

	Public Sub SetControl_Base(ByVal [control] As String)
		Select Case [control]
			Case "EmploymentHistoryRecordControl"
				SetEmploymentHistoryRecordControl()
		End Select
	End Sub

	Public Sub SaveData_Base()
		Me.EmploymentHistoryRecordControl.SaveData()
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
		If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
			System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
		End If
	End Sub

	Public Sub LoadData_Base()
		Try
			If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
				DbUtils.StartTransaction()
			End If

			Me.DataBind()

			SetEmploymentHistoryRecordControl()

			Dim masterPage As System.Web.UI.MasterPage = Me.Master
			If masterPage IsNot Nothing Then
				Dim menuComponent As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
				If menuComponent IsNot Nothing Then
					menuComponent.HiliteSettings = "EmploymentHistoryMenuItem"
				End If
			End If
		Catch ex As Exception
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
				DbUtils.EndTransaction()
			End If
		End Try
	End Sub

	Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
		Dim resultObj As Object

		If variables IsNot Nothing Then
			Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
			While enumerator.MoveNext()
				evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
			End While
		End If

		evaluator.CallingControl = Me
		evaluator.DataSource = dataSourceForEvaluate

		resultObj = evaluator.Evaluate(formula)
		If resultObj Is Nothing Then
			Return ""
		End If

		If Not String.IsNullOrEmpty(format) Then
			If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
			End If
		End If

		Return resultObj.ToString()
	End Function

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

	Public Sub SetEmploymentHistoryRecordControl_Base()
		If Me.EmploymentHistoryRecordControl.Visible Then
			Me.EmploymentHistoryRecordControl.LoadData()
			Me.EmploymentHistoryRecordControl.DataBind()
		End If
	End Sub

End Class
