#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business

Imports BaseClasses.Web.UI
Imports System.Collections.Generic

Imports BaseClasses.Utils

Imports JobApplicationSystem.Data
Imports System
Imports System.Web

#End Region


#Region "Page class"
Public Class Show_Education_Mobile
        Inherits BaseApplicationPage


#Region "Web Form Designer Generated Code"

#Region "Control Tree"

		'The Control Tree for this page
		'	EducationRecordControl (EducationRecordControl)
		'		CancelButton (CancelButton)
		'		DeleteButton (DeleteButton)
		'		EditButton (EditButton)
		'		Graduate (Graduate)
		'		GraduateLabel (GraduateLabel)
		'		ApplicationID (ApplicationID)
		'		ApplicationIDLabel (ApplicationIDLabel)
		'		MajorLabel (MajorLabel)
		'		Major (Major)
		'		MinorLabel (MinorLabel)
		'		Minor (Minor)
		'		CreditHoursCompletedLabel (CreditHoursCompletedLabel)
		'		CreditHoursCompleted (CreditHoursCompleted)
		'		SchoolLocationLabel (SchoolLocationLabel)
		'		SchoolLocation (SchoolLocation)
		'		SchoolNameLabel (SchoolNameLabel)
		'		SchoolName (SchoolName)
		'		AttendedFromLabel (AttendedFromLabel)
		'		AttendedFrom (AttendedFrom)
		'		AttendedToLabel (AttendedToLabel)
		'		AttendedTo (AttendedTo)
		'	PageTitle (PageTitle)
		'	ValidationSummary1 (ValidationSummary1)

#End Region

  
  Public WithEvents EducationRecordControl As JobApplicationSystem.UI.Controls.Show_Education_Mobile.EducationRecordControl
  
  Public WithEvents ApplicationID As System.Web.UI.WebControls.LinkButton

  
  Public WithEvents ApplicationIDLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents AttendedFrom As System.Web.UI.WebControls.Literal

  
  Public WithEvents AttendedFromLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents AttendedTo As System.Web.UI.WebControls.Literal

  
  Public WithEvents AttendedToLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

  
  Public WithEvents CreditHoursCompleted As System.Web.UI.WebControls.Literal

  
  Public WithEvents CreditHoursCompletedLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents DeleteButton As System.Web.UI.WebControls.ImageButton

  
  Public WithEvents EditButton As System.Web.UI.WebControls.ImageButton

  
  Public WithEvents Graduate As System.Web.UI.WebControls.Literal

  
  Public WithEvents GraduateLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents Major As System.Web.UI.WebControls.Literal

  
  Public WithEvents MajorLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents Minor As System.Web.UI.WebControls.Literal

  
  Public WithEvents MinorLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

  
  Public WithEvents SchoolLocation As System.Web.UI.WebControls.Literal

  
  Public WithEvents SchoolLocationLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents SchoolName As System.Web.UI.WebControls.Literal

  
  Public WithEvents SchoolNameLabel As System.Web.UI.WebControls.Literal

  
  Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

  Public Sub New()

    Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula

  End Sub

  Public Sub SetPageFocus()
    SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()

  End Sub

	Private Function EvaluateFormula(ByVal formula As String, _
				ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
    	ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
			ByVal includeDS as Boolean) As String

    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

	End Function

    Public Sub Page_InitializeEventHandlers(sender As Object, e As System.EventArgs) Handles Me.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

	Protected Overrides Sub SaveControlsToSession()
		SaveControlsToSession_Base()
	End Sub

	Protected Overrides Sub ClearControlsFromSession()
		ClearControlsFromSession_Base()
	End Sub

	Protected Overrides Sub LoadViewState(savedState As Object)
		LoadViewState_Base(savedState)
	End Sub

	Protected Overrides Function SaveViewState() As Object
		Return SaveViewState_Base()
	End Function

   Public Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
   End Sub

  Public Overrides Sub SaveData()
    SaveData_Base()
  End Sub

  Public Overrides Sub SetControl(control as String)
    SetControl_Base(control)
  End Sub

   Public Sub Page_PreInit(sender As Object, e As System.EventArgs) Handles Me.PreInit

      Try

        PreInit_Base()

      Catch ex As Exception

      End Try


  End Sub

	''' <summary>
	''' Handles the WebMethod calls from JavaScript to Get a specific cell value (for popup) 
	''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As System.String, ByVal recordID As System.String, ByVal columnName As System.String, _
      ByVal fieldName As System.String, ByVal title As System.String, ByVal closeBtnText As System.String, _
      ByVal persist As System.Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, _
      ByVal popupWindowScrollBar As System.Boolean) As Object()

    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, _
          popupWindowWidth, popupWindowScrollBar)
 
  End Function

	''' <summary>
    ''' Handles the WebMethod calls from JavaScript to Get the Image html
	''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As System.String, ByVal recordID As System.String, ByVal columnName As System.String, _
      ByVal title As System.String, ByVal closeBtnText As System.String, _
      ByVal persist As System.Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, _
      ByVal popupWindowScrollBar As Boolean) As Object()

    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, _
          popupWindowWidth, popupWindowScrollBar)

  End Function

	  
	''' <summary>
    ''' Handles the PreRender event of the Page control.
	''' </summary>
  Protected Overrides Sub BasePage_PreRender(sender As Object, e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

  Public Sub SetEducationRecordControl()
    SetEducationRecordControl_Base()

  End Sub


#Region "Section 2"

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    Me.ClearControlsFromSession()

    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim scriptTag As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    scriptTag.Attributes.Add("type", "text/javascript")
    scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    scriptTag.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptTag)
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

    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    Me.Page.Title = "Education"

    If Not Me.IsPostBack Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As System.String, ByVal recordID As System.String, ByVal columnName As System.String, _
      ByVal fieldName As System.String, ByVal title As System.String, ByVal closeBtnText As System.String, _
      ByVal persist As System.Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, _
      ByVal popupWindowScrollBar As System.Boolean) As Object()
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

  Public Shared Function GetImage_Base(ByVal tableName As System.String, ByVal recordID As System.String, ByVal columnName As System.String, _
      ByVal title As System.String, ByVal closeBtnText As System.String, _
      ByVal persist As System.Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, _
      ByVal popupWindowScrollBar As Boolean) As Object()
    Dim content As String
    Dim values() As Object

    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & _
        System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.UrlEncode(tableName) & _
        "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & "&Record=" & recordID) & """/>"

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

  Public Sub SetControl_Base(ByVal control As String)
    Select Case control
      Case "EducationRecordControl"
        SetEducationRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.EducationRecordControl.SaveData()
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
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      Me.DataBind()

      SetEducationRecordControl()

      If Me.Master IsNot Nothing Then
        Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "EducationMenuItem"
        End If
      End If

    Catch ex As Exception
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
        ByVal includeDS As Boolean) As String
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
    If resultObj Is Nothing Then
      Return ""
    End If

    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return BaseFormulaUtilsGEN.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function

  Public Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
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

  Public Sub SetEducationRecordControl_Base()
    If EducationRecordControl.Visible Then
      EducationRecordControl.LoadData()
      EducationRecordControl.DataBind()
    End If
  End Sub

#End Region


End Class
#End Region
