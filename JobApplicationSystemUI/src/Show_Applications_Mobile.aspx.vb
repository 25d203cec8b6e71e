Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class Show_Applications_Mobile
    Inherits BaseApplicationPage

#Region "Section 1: Do not modify this section."
    ''' <summary>
    ''' Shadows the inherited SetPageFocus, so callers holding a Show_Applications_Mobile reference
    ''' get SetFocusOnLoad, while calls through a base-class reference still reach the base member.
    ''' </summary>
    Public Shadows Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub
    
    Public Sub LoadData()
        LoadData_Base()
    End Sub
    
    
    ''' <summary>
    ''' Public delegate bound to the five-argument EvaluateFormula overload, the only one whose
    ''' signature matches the delegate type, so data-source code can evaluate formulas with this
    ''' page as the calling control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    
    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function
    
    ' WARNING: DO NOT MODIFY the content of this method with the code editor.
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
        LoadViewState_Base(savedState)
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
        Return SaveViewState_Base()
    End Function
    
        
       
    ' WARNING: DO NOT MODIFY the content of this method with the code editor.
    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub
    
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub
    
    Public Overloads Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    ' WARNING: DO NOT MODIFY the content of this method with the code editor.
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        ' Any exception from PreInit_Base, such as one from GetSelectedLanguage, is caught and
        ' dropped here, so page processing continues into Init.
        Try
            PreInit_Base()
        Catch ex As System.Exception
        End Try
    End Sub
    
    ''' <summary>
    ''' Page method for client script: returns one field's HTML-encoded text plus popup settings for
    ''' display in a popup window.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    ''' <summary>
    ''' Page method for client script: returns an IMG tag that streams a stored image field, plus
    ''' the popup settings.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        ' The base PreRender runs first so its work is done before Base_RegisterPostback is
        ' called.
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub
#End Region

#Region "Section 2: The code in this region can be modified."
#Region "populate_details_web_controls @3-50B754B7"
    ''' <summary>
    ''' Called from LoadData_Base on every data load and from SetControl_Base when asked for
    ''' "ApplicationsRecordControl".
    ''' </summary>
    Public Sub SetApplicationsRecordControl()
        SetApplicationsRecordControl_Base()
    End Sub
#End Region

#Region "populate_details_web_controls @119-CC23639E"
    ''' <summary>
    ''' Reached only through SetControl_Base; LoadData_Base does not call it directly.
    ''' </summary>
    Public Sub SetEducationTableControl()
        SetEducationTableControl_Base()
    End Sub
#End Region

#Region "populate_details_web_controls @43-7A846640"
    ''' <summary>
    ''' Like SetEducationTableControl, reached only through SetControl_Base with the name
    ''' "EmploymentHistoryTableControl".
    ''' </summary>
    Public Sub SetEmploymentHistoryTableControl()
        SetEmploymentHistoryTableControl_Base()
    End Sub
#End Region

#End Region


    ' All other event handlers must be coded here.

End Class


#Region "Javascript"

#End Region


#Region "Custom Code"

#End Region

' Web Form event handlers must be defined only once. Put them in this file to ensure this.
Partial Public Class Show_Applications_Mobile

#Region "Properties"

    Public WithEvents Address As Literal
    
    Public WithEvents AddressLabel As Literal
    
    Public WithEvents ApplicationsRecordControl As JobApplicationSystem.UI.Controls.Show_Applications_Mobile.ApplicationsRecordControl
    
    Public WithEvents AvaliableToStart As Literal
    
    Public WithEvents AvaliableToStartLabel As Literal
    
    Public WithEvents CancelButton As ImageButton
    
    Public WithEvents City As Literal
    
    Public WithEvents CityLabel As Literal
    
    Public WithEvents DeleteButton As ImageButton
    
    Public WithEvents EditButton As ImageButton
    
    Public WithEvents EducationTableControl As JobApplicationSystem.UI.Controls.Show_Applications_Mobile.EducationTableControl
    
    Public WithEvents EmailAddress As Literal
    
    Public WithEvents EmailAddressLabel As Literal
    
    Public WithEvents EmploymentHistoryTableControl As JobApplicationSystem.UI.Controls.Show_Applications_Mobile.EmploymentHistoryTableControl
    
    Public WithEvents FirstName As Literal
    
    Public WithEvents FirstNameLabel As Literal
    
    Public WithEvents HomePhone As Literal
    
    Public WithEvents HomePhoneLabel As Literal
    
    Public WithEvents JobOpeningID As Literal
    
    Public WithEvents JobOpeningIDLabel As Literal
    
    Public WithEvents LastName As Literal
    
    Public WithEvents LastNameLabel As Literal
    
    Public WithEvents PageTitle As Literal
    
    Public WithEvents Pagination As PaginationMobile
    
    Public WithEvents Pagination1 As PaginationMobile
    
    Public WithEvents Photo As Image
    
    Public WithEvents PhotoLabel As Literal
    
    Public WithEvents SSN As Literal
    
    Public WithEvents SSNLabel As Literal
    
    Public WithEvents State As Literal
    
    Public WithEvents StateLabel As Literal
    
    Public WithEvents WorkPhone As Literal
    
    Public WithEvents WorkPhoneLabel As Literal
    
    Public WithEvents ZIP As Literal
    
    Public WithEvents ZIPLabel As Literal
    
    Public WithEvents ValidationSummary1 As ValidationSummary
#End Region

#Region "Event Handlers"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form's encoding type is overridden only when this page sets Enctype; an empty value
        ' keeps the form's own setting.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        ' Control state kept in session is cleared at every Init, so nothing saved earlier carries
        ' into this request.
        Me.ClearControlsFromSession()
        ' Overwrites any stored location on every Init with an error fragment, so code that reads
        ' this session key sees location as disabled.
        HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim scr As HtmlGenericControl = New HtmlGenericControl("script")
        scr.Attributes.Add("type", "text/javascript")
        ' Builds a header script: bolea becomes "True" unless the page runs inside a frame whose
        ' id contains "Infiniteframe", and only in that framed case window.alert is replaced with
        ' a function that does nothing.
        Dim javaScriptVar As String = "var iframeName = """""
        javaScriptVar = javaScriptVar & ";var bolea = ""False"";"
        javaScriptVar = javaScriptVar & "if(window.frameElement != null){iframeName =window.frameElement.id;}"
        javaScriptVar = javaScriptVar & "if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}"
        javaScriptVar = javaScriptVar & "if (bolea == ""False"") {window.alert = function() {};}"
        scr.InnerHtml = javaScriptVar
        ' The fixed ID lets Page_Load find this script again and remove it.
        scr.ID = "InfiScript"
        Me.Page.Header.Controls.Add(scr)
    End Sub

    Private Sub Base_RegisterPostback()
 
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When no control named "Infiniteframe" is found, the InfiScript block added at Init is
        ' taken back out of the header, so the alert-suppressing script is sent only when such a
        ' control exists.
        If Not Me.FindControlRecursively("Infiniteframe") Is Nothing Then
        Else
            Dim sc As Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(sc)
        End If
        ' The empty string is passed as the role list to Authorize, which runs before any data is
        ' loaded.
        Me.Authorize("")
        If Not Me.IsPostBack Then
            ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Data is loaded on the first request and on postbacks whose target is
        ' "ChildWindowPostBack" or "isd_geo_location"; other postbacks keep the controls' existing
        ' state. LoadData_Base repeats this same test to decide whether to open a transaction.
        If (Me.IsPostBack = False) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            Me.LoadData()
        End If
        Me.Page.Title = "Applications"
        If Not Me.IsPostBack Then
            ' Runs only on the first request; the client-side openPopupPage function is called
            ' with "QPageSize" once the page has loaded.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "PopupScript", "openPopupPage('QPageSize');", True)
        End If
    End Sub
    
#End Region

#Region "Methods"

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID reaches this method URL-encoded, so it is decoded before the lookup; a
        ' Nothing ID is passed through unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        ' When security is on, a caller whose user status is an empty string gets
        ' UnauthorizedAccessException before any data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim contentText As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is encoded for HTML because the client inserts it into the popup as
        ' markup.
        contentText = EncodeStringForHtmlDisplay(contentText)
        ' The array order is what the client script expects: title, close text, content, persist,
        ' then width before height (the reverse of the parameter order), then the scrollbar flag.
        Return New Object() {title, closeBtnText, contentText, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function
    
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Each value is HTML-attribute-encoded before it is placed into the tag. The src points to
        ' ExportFieldValue.aspx with Table, Field and Record query values, so the browser fetches
        ' the image from that page.
        Dim contentText As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""" + "../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        ' Same layout as GetRecordFieldValue_Base, with an eighth element set to Nothing.
        Return New Object() {title, closeBtnText, contentText, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Sub SetControl_Base(ByVal control As String)
        ' Dispatches on the control name; an unrecognized name matches no case and does nothing.
        Select Case control

            Case "ApplicationsRecordControl"
                Me.SetApplicationsRecordControl()

            Case "EducationTableControl"
                Me.SetEducationTableControl()

            Case "EmploymentHistoryTableControl"
                Me.SetEmploymentHistoryTableControl()

        End Select
    End Sub
    
    Public Sub SaveData_Base()
        ' Only the application record control is saved; the education and employment table
        ' controls are not passed to SaveData here.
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
        ' Runs in PreInit, the stage where the page's language choice is read, before controls are
        ' built.
        Me.GetSelectedLanguage()
    End Sub
    
    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The query parameter is read through the decrypting helper. The popup header script is
        ' registered only when RedirectStyle decrypts to exactly "Popup".
        If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub
    
    
    Public Sub LoadData_Base()
        Try
            ' A database transaction is opened only under the same condition Page_Load uses to
            ' call LoadData, so a full data load runs inside a single transaction.
            If (Me.IsPostBack = False) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                Utils.DbUtils.StartTransaction

            End If

            ' Binding the whole page first and then loading the record control lets the record
            ' control's own DataBind see freshly loaded data.
            Me.DataBind()
        
            Me.SetApplicationsRecordControl()

        
            ' Control Initializations.
            
            Dim masterPage As System.Web.UI.MasterPage = Me.Master
            If masterPage IsNot  Nothing Then
                ' Set the master page properties. 
                Dim t As BaseClasses.IMenuComponent = Me.Page.Master.FindControl("_MenuV")
                ' Menu highlighting is set only when a master page exists and contains a "_MenuV"
                ' control that implements IMenuComponent.
                If t IsNot  Nothing Then
        t.HiliteSettings = "ApplicationsMenuItem"
        End If
            End If
        Catch ex As Exception
            ' Errors during loading are shown to the user as a script alert carrying the exception
            ' message, instead of being rethrown.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            
        Finally
            ' Finally repeats the exact start condition, so EndTransaction runs only when
            ' StartTransaction ran, even after an exception.
            If (Me.IsPostBack = False) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                Utils.DbUtils.EndTransaction
            End If
        End Try
    End Sub
    
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        ' A new evaluator is built for each call, so variables from one evaluation never carry
        ' into the next.
        Dim formulaEvaluator As New FormulaEvaluator(Nothing)
        ' Each key/value pair from the caller's dictionary is copied into the evaluator; a Nothing
        ' dictionary adds no variables.
        If Not variables Is Nothing Then
            Dim e As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While e.MoveNext()
                formulaEvaluator.Variables.Add(e.Current.Key, e.Current.Value)
            End While
        End If
        
        formulaEvaluator.CallingControl = Me
        formulaEvaluator.DataSource = dataSourceForEvaluate
        Dim resultObject As Object = formulaEvaluator.Evaluate(formula)

        ' A Nothing result is returned as an empty string, so callers never receive Nothing.
        If resultObject Is Nothing Then
            Return ""
        End If

        ' A format is applied only when the formula does not already contain "Format(". For
        ' example, formula "Salary" with format "0.00" yields a value like "1234.50", while
        ' "Format(Salary, ""0.00"")" with the same format skips this step and returns the result's
        ' ToString.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtils.Format(resultObject, format)
            End If
        End If

        Return resultObject.ToString()
    End Function
    
    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        ' Convenience overloads fill the missing arguments with Nothing and pass includeDS as True
        ' unless it is given, and all of them end in the five-argument overload.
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
    
    Public Sub SetApplicationsRecordControl_Base()
         ' A hidden control is neither loaded nor bound. LoadData runs before DataBind, so the
         ' binding uses the newly read record.
         If Me.ApplicationsRecordControl.Visible Then
   Me.ApplicationsRecordControl.LoadData()
   Me.ApplicationsRecordControl.DataBind()
   End If
    End Sub
    
    Public Sub SetEducationTableControl_Base()
         ' Same pattern for the education table: it is skipped when hidden, otherwise loaded and
         ' then bound.
         If Me.EducationTableControl.Visible Then
   Me.EducationTableControl.LoadData()
   Me.EducationTableControl.DataBind()
   End If
    End Sub
    
    Public Sub SetEmploymentHistoryTableControl_Base()
         ' Same pattern for the employment history table: it is skipped when hidden, otherwise
         ' loaded and then bound.
         If Me.EmploymentHistoryTableControl.Visible Then
   Me.EmploymentHistoryTableControl.LoadData()
   Me.EmploymentHistoryTableControl.DataBind()
   End If
    End Sub

#End Region

End Class  ' End Class
