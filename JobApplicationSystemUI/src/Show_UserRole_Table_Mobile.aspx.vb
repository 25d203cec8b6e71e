Option Strict On
Option Explicit On

Imports System
Imports System.Web.UI
Imports System.Web

Partial Public Class Show_UserRole_Table_Mobile
        Inherits BaseApplicationPage
   
	  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)


        Public Sub SetPageFocus()
			SetFocusOnLoad()
        End Sub

	
		Public Sub LoadData()
			LoadData_Base()
		End Sub


		Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
			Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
		End Function

        Public Sub Page_InitializeEventHandlers(Byval sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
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


        Public  Sub Page_PreInit(Byval sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
             Try
                PreInit_Base()

             Catch ex As System.Exception
             End Try
        End Sub

		<System.Web.Services.WebMethod()>
		Public Shared Function GetRecordFieldValue(Byval tableName as String, Byval recordID as String, Byval columnName as String, Byval fieldName as String, Byval title As String, Byval closeBtnText As String, Byval persist As Boolean, Byval popupWindowHeight As Integer, Byval popupWindowWidth As Integer, Byval popupWindowScrollBar As Boolean) As Object()
			Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
		End Function

		<System.Web.Services.WebMethod()>
		Public Shared Function GetImage(Byval tableName as String, Byval recordID as String, Byval columnName as String, Byval title As String, Byval closeBtnText As String, Byval persist As Boolean, Byval popupWindowHeight As Integer, Byval popupWindowWidth As Integer, Byval popupWindowScrollBar As Boolean) As Object()
			Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
		End Function


        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub

        Public Sub SetUserRoleTableControl()
            SetUserRoleTableControl_Base()
        End Sub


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

        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
                Dim scriptControl As Control = Me.FindControlRecursively("InfiScript")
                Me.Page.Header.Controls.Remove(scriptControl)
            End If
            Me.Authorize("")
            If Not Me.IsPostBack Then
                Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
            End If
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                Me.LoadData()
            End If
            Me.Page.Title = "User Role"
            If Not Me.IsPostBack Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
            End If
        End Sub

        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
            Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)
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
            Dim returnValue As Object()
            content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
            ReDim returnValue(7)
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
            Select Case control
                Case "UserRoleTableControl"
                    SetUserRoleTableControl()
            End Select
        End Sub

        Public Sub SaveData_Base()
            Me.UserRoleTableControl.SaveData()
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
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
            End If
        End Sub

        Public Sub LoadData_Base()
            Try
                If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                    BaseClasses.Utils.DbUtils.StartTransaction()
                End If
                Me.DataBind()
                SetUserRoleTableControl()
                Dim masterPage As System.Web.UI.MasterPage = Me.Master
                If masterPage IsNot Nothing Then
                    Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                    If menuComponent IsNot Nothing Then
                        menuComponent.HiliteSettings = "UserRoleMenuItem"
                    End If
                End If
            Catch ex As System.Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                    BaseClasses.Utils.DbUtils.EndTransaction()
                End If
            End Try
        End Sub

        Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Dim evaluator As New FormulaEvaluator(Nothing)
            Dim resultObj As Object
            If variables IsNot Nothing Then
                For Each variable As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                    evaluator.Variables.Add(variable.Key, variable.Value)
                Next
            End If
            evaluator.CallingControl = Me
            evaluator.DataSource = dataSourceForEvaluate
            resultObj = evaluator.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
            Return resultObj.ToString()
        End Function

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

        Public Sub SetUserRoleTableControl_Base()
            If Me.UserRoleTableControl.Visible Then
                Me.UserRoleTableControl.LoadData()
                Me.UserRoleTableControl.DataBind()
            End If
        End Sub

End Class
