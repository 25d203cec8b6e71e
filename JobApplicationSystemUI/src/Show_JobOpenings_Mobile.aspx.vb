#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

#Region "Section 1: Do not modify this section."
	
Partial Public Class Show_JobOpenings_Mobile
   Inherits BaseApplicationPage

	''' <summary>
	''' The delegate is bound when the page is built and targets the five-argument EvaluateFormula.
	''' </summary>
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#End Region

#Region "Section 2: You may safely modify the code in this section."
	
	''' <summary>
	''' You can use this method to do any initialization for the Page.
	''' </summary>
	Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		Page_InitializeEventHandlers_Base(sender, e)

	End Sub
	
	''' <summary>
	''' Save page parameters to the session.
	''' </summary>
	Protected Overrides Sub SaveControlsToSession()
		
		' ------------- Do not remove this line ----------------
		SaveControlsToSession_Base()
		' ------------------------------------------------------

	End Sub

	''' <summary>
	''' Clears stored control fields like grid, grid structure etc.
	''' </summary>
	Protected Overrides Sub ClearControlsFromSession()
		
		' ------------- Do not remove following lines ----------------
		ClearControlsFromSession_Base()
		' ------------------------------------------------------------
	End Sub

	Protected Overrides Sub LoadViewState(ByVal savedState As Object)

		' ------------- Do not remove following line ----------------
		LoadViewState_Base(savedState)
		'----------------------------------------------------------
	End Sub

	Protected Overrides Function SaveViewState() As Object

		' ------------- Do not remove following line ----------------
		' Note this this SaveViewState Method has a call to base. If this is not required, remove the below line
		Return SaveViewState_Base()
		'----------------------------------------------------------
	End Function
	
	''' <summary>
	''' Page_PreRender event occurs just before page is about to render other UI code. You can use this method to do
	''' any preparation specific to this page before it is rendered to the browser.
	''' </summary>
	Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
		Page_PreRender_Base(sender, e)

	End Sub

	''' <summary>
	''' Save data for all data entry controls in all tables on this page. If all data is not valid, none of
	''' the data is saved.
	''' This method is used when  user clicks on the button that submits the page to the server.
	''' </summary>
	Public Overrides Sub SaveData()
		
		' ------------- Do not remove this line ----------------
		SaveData_Base()
		' ------------------------------------------------------
	End Sub

	''' <summary>
	''' This function sets appropriate control on this page.
	''' </summary>
	Public Overrides Sub SetControl(ByVal control As String)
		
		' ------------- Do not remove this line ----------------
		SetControl_Base(control)
		' ------------------------------------------------------
	End Sub
	
#End Region
	
#Region "Section 3: Do not modify this section."
	
	''' <summary>
	''' This method selects the language of the page as early as possible in the page's processing.
	''' </summary>
	Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
		' Any exception from language selection is discarded and the page goes on loading.
		Try	
			PreInit_Base()
			
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' This method returns the popup settings and the HTML encoded value of a record's field.
	''' </summary>
	<System.Web.Services.WebMethod()> _
	Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String _
						, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
						, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

		Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

	End Function

	<System.Web.Services.WebMethod()> _
	Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String _
						, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
						, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

		Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

	End Function

	''' <summary>
	''' Sets focus on the page to a specified control.
	''' </summary>
	Public Sub SetPageFocus()
		
		SetFocusOnLoad()

	End Sub

	''' <summary>
	''' This function loads data from database tables for this page. It calls LoadData 
	''' function for all data containers on this page. This page usually has more than one
	''' data container (such as, grid, one or more record containers, and lookup containers).
	''' </summary>
	Public Sub LoadData()
		
		LoadData_Base()
		
	End Sub
	
	''' <summary>
	''' This function evaluates the formula, given a formula and the dataSourceForEvaluate. Optionally
	''' a format can be specified to format the string returned as per the format specifier. You can also
	''' specify any variable references in the formula in the Variable's parameter.
	''' </summary>
	''' <remarks>Calls to this function are auto-generated - do not directly call this function. This function
	''' is conditionally rendered, depending on the presence of formula columns and/or formatting in the application.</remarks>
	Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
	End Function
	
#End Region

#Region "Log Entries"
	
#End Region
	
#Region "Section 4: You may safely modify the code in this section."
	
	Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
		
		MyBase.BasePage_PreRender(sender, e)
		Base_RegisterPostback()
	End Sub

	''' <summary>
	''' This method is conditionally called, after rendering is done, when there are formula columns in 
	''' the grid or record (or one of its multi-record containers on this page). This method is responsible
	''' for re-evaluation of all the formula columns on the page, both in grids or the record (and
	''' its multi-record containers)
	''' </summary>
	Public Sub SetApplicationsTableControl()
		SetApplicationsTableControl_Base()
		
	End Sub

	''' <summary>
	''' This method is conditionally called, after rendering is done, when there are formula columns in 
	''' the record (or one of its multi-record containers on this page). This method is responsible
	''' for re-evaluation of all the formula columns on the page, both in grids or the record (and
	''' its multi-record containers)
	''' </summary>
	Public Sub SetJobOpeningsRecordControl()
		SetJobOpeningsRecordControl_Base()
		
	End Sub

#End Region

#Region "Section 5: Do not modify this section."

	Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
		' The form keeps its own encoding type unless Enctype is set.
		If Not String.IsNullOrEmpty(Me.Enctype) Then
			Me.Page.Form.Enctype = Me.Enctype
		End If
		' Session-stored control state is cleared on every Init, postbacks included.
		Me.ClearControlsFromSession()
		' This is overwritten on every request, so any location stored in the session earlier does
		' not survive to Load.
		System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
		Dim script As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
		script.Attributes.Add("type", "text/javascript")
		' Top-level windows have no frameElement, so iframeName stays empty and alerts are kept.
		' Only inside a frame whose id contains "Infiniteframe" is window.alert replaced with a
		' no-op.
		script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
		script.ID = "InfiScript"
		Me.Page.Header.Controls.Add(script)
	End Sub

	Private Sub Base_RegisterPostback()

	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The script added during Init is taken out again when the page holds no control named
		' "Infiniteframe".
		If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
			Dim scriptControl As Control = Me.FindControlRecursively("InfiScript")
			Me.Page.Header.Controls.Remove(scriptControl)
		End If

		' Authorization runs before any data is loaded or any script is registered.
		Me.Authorize("")

		If Not Me.IsPostBack Then
			' This is set only on the first request and is kept on postbacks through view state.
			Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
		End If

		' Data is reloaded on the first request and on the two postback targets named here. Any
		' other postback keeps the values restored from view state.
		If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
			Me.LoadData()
		End If

		Me.Page.Title = "Job Openings"

		If Not Me.IsPostBack Then
			' The popup script is registered on the first request only, so it does not run again
			' on postbacks.
			ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
		End If
	End Sub

	Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String _
						, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
						, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' The record id arrives URL-encoded. Nothing is passed through as is.
		If Not IsNothing(recordID) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
		End If
		If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
		Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
		' Field data is encoded for HTML display before it is returned to the popup.
		content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

		' The client reads these by position: title, close text, content, persist, width, height,
		' scroll bar. Width comes before height here, the reverse of the parameter order.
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

	Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String _
						, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
						, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' The path is relative to this page's folder.
		Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
		' Both the title and the whole image URL are attribute-encoded, since they sit inside
		' quoted attributes.
		Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"

		Dim values(7) As Object
		values(0) = title
		values(1) = closeBtnText
		values(2) = content
		values(3) = persist
		values(4) = popupWindowWidth
		values(5) = popupWindowHeight
		values(6) = popupWindowScrollBar
		Return values
	End Function

	Public Sub SetControl_Base(ByVal control As String)
		' Any other control name is ignored.
		Select Case control
			Case "ApplicationsTableControl"
				SetApplicationsTableControl()
			Case "JobOpeningsRecordControl"
				SetJobOpeningsRecordControl()
		End Select
	End Sub

	Public Sub SaveData_Base()
		' Only the job opening record is saved. The applications table is not saved from this
		' page.
		Me.JobOpeningsRecordControl.SaveData()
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
		' this code helps maintain appearance for QPopup links
		If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
			' This runs only when the decrypted RedirectStyle parameter is exactly "Popup".
			ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
		End If
	End Sub

	Public Sub LoadData_Base()
		Try
			' StartTransaction and the EndTransaction in the Finally block test the same
			' condition, and it matches the test in Page_Load. If one of the three changes, the
			' others must change too, or a transaction is opened without being ended, or ended
			' without being opened.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				BaseClasses.Utils.DbUtils.StartTransaction()
			End If

			Me.DataBind()

			' Only the job opening record is reloaded here. The applications table is reloaded
			' through SetControl.
			SetJobOpeningsRecordControl()

			If Me.Master IsNot Nothing Then
				' When the master page has no "_MenuV" control, no item is highlighted.
				Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
				If menuComponent IsNot Nothing Then
					menuComponent.HiliteSettings = "JobOpeningsMenuItem"
				End If
			End If
		Catch ex As Exception
			' Errors are shown to the user as a script alert instead of being thrown.
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			' This runs even when loading throws, so a transaction opened above is always ended.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				BaseClasses.Utils.DbUtils.EndTransaction()
			End If
		End Try
	End Sub

	Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		' A new evaluator is made on each call, so variables from one call never reach the next.
		Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
		Dim result As Object

		If variables IsNot Nothing Then
			For Each pair As KeyValuePair(Of String, Object) In variables
				evaluator.Variables.Add(pair.Key, pair.Value)
			Next
		End If

		evaluator.CallingControl = Me
		evaluator.DataSource = dataSourceForEvaluate

		result = evaluator.Evaluate(formula)

		' A Nothing result becomes an empty string, never Nothing.
		If result Is Nothing Then
			Return ""
		End If

		' A format is applied only when the formula has no Format( call of its own, so a value is
		' never formatted twice. For example, formula "Format(Salary, ""c"")" with format "c"
		' returns result.ToString() unchanged. An empty formula counts as having no Format call.
		If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
			Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
		End If

		Return result.ToString()
	End Function

	Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
		' The shorter overloads all pass includeDS as True, except the one that takes it as an
		' argument.
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
	End Function

	Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
	End Function

	''' <summary>
	''' No data source is given, so the formula sees only the calling page.
	''' </summary>
	Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
	End Function

	Public Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
	End Function

	Public Sub SetApplicationsTableControl_Base()
		' A hidden table is neither loaded nor bound.
		If Me.ApplicationsTableControl.Visible Then
			Me.ApplicationsTableControl.LoadData()
			Me.ApplicationsTableControl.DataBind()
		End If
	End Sub

	Public Sub SetJobOpeningsRecordControl_Base()
		' A hidden record control is neither loaded nor bound.
		If Me.JobOpeningsRecordControl.Visible Then
			Me.JobOpeningsRecordControl.LoadData()
			Me.JobOpeningsRecordControl.DataBind()
		End If
	End Sub

#End Region
	
End Class
    
