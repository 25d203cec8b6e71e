#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Data.SqlTypes
Imports System.Web.Security
Imports JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile
Imports BaseClasses.Data.BaseFilter
Imports BaseClasses.Data.SqlFilters
Imports JobApplicationSystem.Data.CustomFilters



#End Region

  
  
Public Class Show_JobOpenings_Table_Mobile
        Inherits BaseApplicationPage

    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
    
#Region "Helper Functions"
    
    Public Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub
    
    Public Sub LoadData()
        ' use this to propagate data from the control to its wrapped datasource to the database.
        
        LoadData_Base()
    End Sub

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    'called at the end of Page_init
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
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

        ' Add any additional code here.  The base implementation restores the state of any UI controls 
        ' on this page.  Any member variables that need to be persisted across post-backs must be 
        ' saved manually.        
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' Add any additional code here.  The base implementation saves the state of any UI controls
        ' on this page.  Any member variables that need to be persisted across post-backs must be 
        ' saved manually.

        Return SaveViewState_Base()
    End Function

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub
    
    
    
    ''' <summary>
    ''' SaveData tells the wrapped objects of each control on the page to save themselves.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub
    
    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception

        End Try
    End Sub
    
#End Region
    
#Region "Ajax Methods"
    
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

	<System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

#End Region
    
#Region "GetAutoCompleteList Methods"
    
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_SearchText_Base(prefixText, count)
    End Function
#End Region


    
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    Public Sub SetJobOpeningsTableControl()
        SetJobOpeningsTableControl_Base()
    End Sub

    Public WithEvents DepartmentIDLabel As System.Web.UI.WebControls.Literal
    Public WithEvents FilterButton As ThemeButtonMobile
    Public WithEvents JobOpeningsTableControl As JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl
    Public WithEvents JobPositionLabel As System.Web.UI.WebControls.Literal
    Public WithEvents MenuButton As ThemeButtonMobile
    Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
    Public WithEvents Pagination As InfinitePaginationMobile
    Public WithEvents SearchButton As ThemeButtonMobile
    Public WithEvents SearchText As System.Web.UI.WebControls.TextBox
    Public WithEvents SortByLabel As System.Web.UI.WebControls.Label
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        Me.ClearControlsFromSession()
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim script As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        script.Attributes.Add("type", "text/javascript")
        script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        script.ID = "InfiScript"
        Me.Page.Header.Controls.Add(script)
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    'Retrieves data from database and calls DataBind for all the databound controls to be loaded with data from the database
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		if FindControlRecursively("Infiniteframe") is nothing then 
			Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
			Page.Header.Controls.Remove(scriptControl)
		End If	

        Authorize("")


        'The Page_Load server event handler on this page is used to validate the role of the user and is used to set the 
        ' title of the page.
	    If Not IsPostBack Then
			ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
		End If       
        
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' We need to load the page data on GETs and reload it on PostBacks from Popup pages
            LoadData()
        End If
        
		
		Me.Page.Title = "Job Openings"
        
        If Not Page.IsPostBack Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If
    End Sub
    
    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim strFieldValue As String

        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        strFieldValue = MiscUtils.GetFieldData(tableName, recordID, columnName)

        ' Encode respecting the different line breaks and carraige returns
        strFieldValue = NetUtils.EncodeStringForHtmlDisplay(strFieldValue)
        Return New Object() {title, closeBtnText, strFieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

	Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim strFieldValue As String
		
		Dim src As String = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
		strFieldValue = src
		
        Return New Object() {title, closeBtnText, strFieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function
 
    Public Sub SetControl_Base(ByVal control As String)
        Select Case control
            Case "JobOpeningsTableControl"
                    SetJobOpeningsTableControl()
        End Select
    End Sub

    Public Sub SaveData_Base()
    
        JobOpeningsTableControl.SaveData()
    
    End Sub

    Protected Sub SaveControlsToSession_Base()
        MyBase.SaveControlsToSession()
    End Sub
    
    Protected Sub ClearControlsFromSession_Base()
        MyBase.ClearControlsFromSession()
    End Sub


    Protected Sub LoadViewState_Base(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' Add any additional code here.  The base implementation restores the state of any UI controls
        ' on this page.  Any member variables that need to be persisted across post-backs must be
        ' saved manually.
    End Sub
    
    Protected Function SaveViewState_Base() As Object
        ' Add any additional code here.  The base implementation saves the state of any UI controls
        ' on this page.  Any member variables that need to be persisted across post-backs must be
        ' saved manually.

        Return MyBase.SaveViewState()
    End Function


    Public Sub PreInit_Base() 
        GetSelectedLanguage()
     End Sub

    Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        If (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
              ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If

    End Sub

    Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()

        Return (New JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile.JobOpeningsTableControl()).GetAutoCompletionList_SearchText(prefixText, count)

    End Function


  'Retrieves data from database and calls DataBind for all the databound controls to be loaded with data from the database
    Public Sub LoadData_Base()
    
        Try
            ' Read data here and bind it to the controls. 
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' We need to start our transaction on GETs and on Postbacks from Popup pages
                DbUtils.StartTransaction()
            End If
            Me.DataBind()
            
			SetJobOpeningsTableControl()
			Dim app_page As System.Web.UI.MasterPage = me.Page.Master
			if app_page  IsNot Nothing then 
				Dim menu_component As BaseClasses.IMenuComponent = DirectCast(Me.Page.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
				if menu_component IsNot Nothing then
					menu_component.HiliteSettings = "JobOpeningsMenuItem"
				End If
			End If
		Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' We need to end our transaction on GETs and on PostBacks from Popup pages
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

       Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		    Dim evaluator As New FormulaEvaluator(Nothing)
        If Not (variables Is Nothing) Then
            For Each variable As KeyValuePair(Of String, Object) In variables
                evaluator.Variables.Add(variable.Key, variable.Value)
            Next
        End If
        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate
        
        Dim retobj As Object = evaluator.Evaluate(formula)
        If retobj Is Nothing Then
            Return ""
        ElseIf (Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retobj, format)
        Else
            Return retobj.ToString()
        End If
    End Function


    ''' <summary>
    ''' Evaluates a formula using the given variable list, format, and the given
    ''' record as the DataSource.  This function uses Flee to evaluate the formula.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Evaluates a formula using the Page as the DataSource (unless includeDS is set to false).
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    ''' <summary>
    ''' Evaluates a formula using no variables, the Page as the DataSource, and the default return type.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

    Public Sub SetJobOpeningsTableControl_Base()
    	If Me.JobOpeningsTableControl.Visible Then
            JobOpeningsTableControl.LoadData()
            JobOpeningsTableControl.DataBind()
        End If
    End Sub
    
End Class

Namespace Controls.Show_JobOpenings_Table_Mobile


Public Class JobOpeningsTableControlRow
    Inherits BaseJobOpeningsTableControlRow
    

End Class

Public Class JobOpeningsTableControl
    Inherits BaseJobOpeningsTableControl
    

End Class

End Namespace
