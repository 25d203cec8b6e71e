#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
''' <summary>
''' Page class for the mobile employment history list; most public or overridden members just
''' forward to a matching _Base method further down, so changes in behavior belong in those _Base
''' methods.
''' </summary>
Public Class Show_EmploymentHistory_Table_Mobile
        Inherits BaseApplicationPage

#Region "Section 2: Do not modify this section."

    Public Sub SetPageFocus()
        MyBase.SetFocusOnLoad()
    End Sub


    ''' <summary>
    ''' Runs LoadData_Base, which opens and closes a transaction around binding only on first load
    ''' or on the child-window and geo-location postbacks.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub
#End Region

#Region "Evaluate Formula Delegate Method"

    ' This method provides an implementation for the EvaluateFormulaDelegate
    ' delegate, which is required in order to evaluate formulas at the base
    ' class.

    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ''' <summary>
    ''' Bound by EvaluateFormulaDelegate; passes all five arguments unchanged to
    ''' EvaluateFormula_Base.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

#End Region

#Region "Page Event Handlers."

    ''' <summary>
    ''' Runs at Init, so the form enctype, the session reset and the InfiScript header tag are in
    ''' place before Page_Load decides whether to remove that tag.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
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

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

#End Region

#Region "Helper Functions"

    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    ''' <summary>
    ''' Runs PreInit_Base during PreInit, ahead of Init and Load; any exception it raises is caught
    ''' here and page processing continues.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Helper Properties"

    ''' <summary>
    ''' Static page method callable from client script; see GetRecordFieldValue_Base for the layout
    ''' of the returned array.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


    ''' <summary>
    ''' Static, so there is no page instance or view state here; the base version answers from a
    ''' newly constructed table control.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_SearchText_Base(prefixText, count)
    End Function

#End Region

#Region "2.1: Uncomment the following code to enable data validation"

    ''' <summary>
    ''' The base pre-render runs first, then Base_RegisterPostback.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

#End Region

#Region "Setting the control in session"
    ''' <summary>
    ''' Called from LoadData_Base, and from SetControl_Base when the requested name matches.
    ''' </summary>
    Public Sub SetEmploymentHistoryTableControl()
        SetEmploymentHistoryTableControl_Base()
    End Sub

#End Region
   
#Region "Utility Functions"

    ''' <summary>
    ''' These fields refer to the same-named controls in the page markup; WithEvents lets Handles
    ''' clauses attach to their events.
    ''' </summary>
    Public WithEvents ApplicantIDLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents EmploymentHistoryTableControl As JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Table_Mobile.EmploymentHistoryTableControl

    Public WithEvents FilterButton As ThemeButtonMobile

    Public WithEvents MenuButton As ThemeButtonMobile

    Public WithEvents NewButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    Public WithEvents Pagination As InfinitePaginationMobile

    Public WithEvents SearchButton As ThemeButtonMobile

    Public WithEvents SearchText As Global.System.Web.UI.WebControls.TextBox

    Public WithEvents SortByLabel As Global.System.Web.UI.WebControls.Label

    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Helper Functions"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form's enctype is replaced only when the page supplies one; an empty or Nothing
        ' value leaves the form's current enctype in place.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If

        ' Saved session control state is cleared at every Init, postbacks included.
        Me.ClearControlsFromSession()

        ' Stores a fixed location-error XML marker in session on every Init; a postback whose
        ' target is isd_geo_location makes Page_Load reload data.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        Dim scriptTag As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        scriptTag.Attributes.Add("type", "text/javascript")
        ' The script sets bolea to "True" unless the page sits in a frame whose id contains
        ' "Infiniteframe"; inside such a frame it replaces window.alert with a function that does
        ' nothing.
        scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        ' The ID lets Page_Load find this tag and remove it again.
        scriptTag.ID = "InfiScript"
        Me.Page.Header.Controls.Add(scriptTag)
    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When no Infiniteframe control exists in the page tree, the InfiScript tag added during
        ' Init is taken out of the header so it is not rendered.
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiScript As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(infiScript)
        End If

        Me.Authorize("")

        If Not Me.IsPostBack Then
            ' The header text comes from the JobApplicationSystem resources and is set only on
            ' first load; on postbacks the control restores it from view state.
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Data is reloaded on first load and on postbacks raised by a child window or by the
        ' geo-location target; other postbacks keep the controls' current state. LoadData_Base
        ' repeats this same test twice to pair StartTransaction with EndTransaction.
        If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
            Me.LoadData()
        End If

        Me.Page.Title = "Employment History"

        If Not Me.IsPostBack Then
            ' On first load only, queues a client call to openPopupPage('QPageSize') that runs
            ' once the page has rendered.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record id arrives URL-encoded from the client and is decoded before lookup; a
        ' Nothing id is passed on unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        ' When security is enabled, an empty user status string makes the call throw
        ' UnauthorizedAccessException before any field data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' Field text is HTML-encoded before it is returned for display on the client.
        content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

        ' The slots are title, close text, content and persist, then width before height, then
        ' scrollbar; width and height are swapped relative to the parameter order, so index 4
        ' holds the width.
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
        ' Builds an img tag instead of reading image bytes; its src points at
        ' ExportFieldValue.aspx with table, field and record as query values, and each inserted
        ' value is attribute-encoded, which turns quotes into entities.
        Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' Slots 0 to 6 follow the same layout as in GetRecordFieldValue_Base.
        Dim returnValue(7) As Object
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
        ' Only the name EmploymentHistoryTableControl is recognized; any other value falls through
        ' with no effect.
        Select Case control
            Case "EmploymentHistoryTableControl"
                SetEmploymentHistoryTableControl()
        End Select
    End Sub

    Public Sub SaveData_Base()
        ' Saving is handed entirely to the table control.
        Me.EmploymentHistoryTableControl.SaveData()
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
        ' Called from Page_PreInit, so it runs before Init and Load.
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' RedirectStyle is read from the decrypted URL parameters; only the exact value Popup adds
        ' the QPopupCreateHeader startup script.
        If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A web method has no page instance, so a new table control is created only to answer the
        ' lookup; this instance has not been through LoadData or data binding.
        Dim tableControl As New JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Table_Mobile.EmploymentHistoryTableControl()
        Return tableControl.GetAutoCompletionList_SearchText(prefixText, count)
    End Function

    Public Sub LoadData_Base()
        Try
            ' The transaction opens only for the first-load, child-window and geo-location cases
            ' that Page_Load also tests; the Finally block checks the same condition, so each
            ' StartTransaction is paired with EndTransaction even when binding throws.
            If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.StartTransaction()
            End If
            ' Page-level expressions are bound first; after that the table control is loaded and
            ' bound through SetEmploymentHistoryTableControl.
            Me.DataBind()
            SetEmploymentHistoryTableControl()
            

            ' Code to set the HiliteSettings propery based on the page.
            If (Me.Master IsNot Nothing) Then
                ' A missing _MenuV control yields Nothing and is skipped; a control that does not
                ' implement IMenuComponent makes CType throw, and the Catch below reports that
                ' error.
                Dim menuComp As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                If ((menuComp IsNot Nothing)) Then
                    menuComp.HiliteSettings = "EmploymentHistoryMenuItem"
                End If
            End If

        Catch ex As Exception
            ' Errors do not propagate: the message is shown as a script alert registered under the
            ' key Page_Load_Error_Message, and the page still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub


#End Region


#Region "Evaluating Formulas"

    ' This method is used to evaluate formulas that
    ' are defined at the page and refer fields in
    ' the current data source.
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String


        ' A new evaluator is created for each call; caller variables are copied in by key, and
        ' Nothing means no extra variables.
        Dim expEval As New FormulaEvaluator(Nothing)
        If variables IsNot Nothing Then
            For Each de As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                expEval.Variables.Add(de.Key, de.Value)
            Next
        End If

        ' The page is set as the calling control and the given record, which may be Nothing, as
        ' the data source before evaluation.
        expEval.CallingControl = Me
        expEval.DataSource = dataSourceForEvaluate

        Dim result As Object = expEval.Evaluate(formula)
        ' A Nothing result becomes an empty string, so no format is ever applied to it.
        If result Is Nothing Then
            Return ""
        End If


        If (Not String.IsNullOrEmpty(format)) Then
            ' The format is applied only when the formula does not already call Format(: formula
            ' Salary with format C goes through BaseFormulaUtilsGEN.Format, while Format(Salary,
            ' "C") with format N returns the result's ToString; an empty formula with a format
            ' also takes the Format path.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If

        End If


        Return result.ToString


    End Function

    ''' <summary>
    ''' Public four-argument form; it always passes True for includeDS.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)

    End Function

   
    ''' <summary>
    ''' Passes Nothing for format and variables, so the result is the plain ToString of the
    ''' evaluated value.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Evaluates without a data source record.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)

    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

#End Region


    Public Sub SetEmploymentHistoryTableControl_Base()
        ' A hidden table control is neither loaded nor bound; LoadData runs before DataBind, so
        ' binding follows the load.
        If (Me.EmploymentHistoryTableControl.Visible) Then
            Me.EmploymentHistoryTableControl.LoadData()
            Me.EmploymentHistoryTableControl.DataBind()
        End If
    End Sub

    
End Class
