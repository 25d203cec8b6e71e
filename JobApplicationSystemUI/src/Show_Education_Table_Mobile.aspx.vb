#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Services
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

  
  
''' <summary>
''' Mobile page that lists education records in a grid, with each page lifecycle event handed to a
''' matching *_Base method that does the work. On Init it resets session-held control state and adds
''' a header script. On Load it authorizes the user and then runs LoadData, but only on the first
''' request or on a ChildWindowPostBack or isd_geo_location postback. LoadData binds the page and
''' the EducationTableControl inside a database transaction. Shared web methods serve popup field
''' values, image tags and search suggestions without a page instance. Formula evaluation goes
''' through the EvaluateFormula overloads into EvaluateFormula_Base, with this page as the calling
''' control.
''' </summary>
Public Class Show_Education_Table_Mobile
        Inherits BaseApplicationPage

#Region "Controls"

    Public WithEvents ApplicationIDLabel As System.Web.UI.WebControls.Literal

    Public WithEvents EducationTableControl As JobApplicationSystem.UI.Controls.Show_Education_Table_Mobile.EducationTableControl

    Public WithEvents FilterButton As ThemeButtonMobile

    Public WithEvents MenuButton As ThemeButtonMobile

    Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents Pagination As InfinitePaginationMobile

    Public WithEvents SearchButton As ThemeButtonMobile

    Public WithEvents SearchText As System.Web.UI.WebControls.TextBox

    Public WithEvents SortByLabel As System.Web.UI.WebControls.Label

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    ''' <summary>
    ''' Delegate over this page instance's EvaluateFormula, so any formula evaluated through it
    ''' reaches EvaluateFormula_Base with this page as the calling control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#End Region

#Region "Section 1"

Public Sub SetPageFocus()
        SetFocusOnLoad()
End Sub

''' <summary>
''' Page_Load calls this only on the first request or on the two postback targets it checks;
''' LoadData_Base does the binding inside a transaction.
''' </summary>
Public Sub LoadData()
        Me.LoadData_Base()
End Sub

    #End Region 'Section 1
    
#Region "Section 2"

''' <summary>
''' Every other EvaluateFormula overload ends in this five-argument one, and forwarding to the
''' Overridable EvaluateFormula_Base lets a subclass change evaluation in one place.
''' </summary>
Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
End Function

    #End Region 'Section 2

    #Region "Section 5: This region contains the form event handlers."
    
''' <summary>
''' Handles Init, so the session reset and the InfiScript header script are in place before
''' Page_Load, which may remove that script.
''' </summary>
Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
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

Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Me.Page_PreRender_Base(sender, e)
End Sub

''' <summary>
''' Saving goes only to EducationTableControl.SaveData through SaveData_Base; the page itself saves
''' nothing else.
''' </summary>
Public Overrides Sub SaveData()
        Me.SaveData_Base()
End Sub

    Public Overrides Sub SetControl(ByVal control As String)
         Me.SetControl_Base(control)
    End Sub

''' <summary>
''' Any exception from PreInit_Base is caught and dropped, so the request continues past PreInit
''' regardless.
''' </summary>
Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
         Try
            Me.PreInit_Base()
        Catch ex As System.Exception
        End Try
End Sub

    ''' <summary>
    ''' Page method reachable from client script; because it is Shared it has no page instance, and
    ''' all its state comes from its arguments.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

    End Function

    <WebMethod()>
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Returns search suggestions from prefixText and count, both passed unchanged to a table
    ''' control built for the call.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_SearchText_Base(prefixText, count)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Me.Base_RegisterPostback()
    End Sub

    ' Setup the filter and search events for the grid.

Public Sub SetEducationTableControl()
        Me.SetEducationTableControl_Base()
End Sub

    #End Region

#Region "Event Handlers"

  ' Setup the event handlers.

Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' A page-level Enctype, when set, replaces the form's encoding type; an empty value leaves
        ' the form's own setting.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Page.Form.Enctype = Me.Enctype
        End If

        ' Runs on every request, postbacks included, before any data is loaded.
        Me.ClearControlsFromSession()

        ' Overwrites any earlier value under isd_geo_location on each request, marking location as
        ' disabled.
        HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim script As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        script.Attributes.Add("type", "text/javascript")
        ' The script keeps window.alert working unless the page sits in a frame whose id contains
        ' Infiniteframe, in which case alert becomes a no-op. Example: frame id Infiniteframe2
        ' gives indexOf 0, bolea stays False, and alerts are silenced.
        script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        ' Page_Load searches for the fixed id InfiScript when it removes this script.
        script.ID = "InfiScript"
        ' Page.Header is only set when the page's head element runs at server; without one this
        ' line fails.
        Me.Page.Header.Controls.Add(script)

    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

  ' Page Load
  ' This event handler is called every time the page is requested.
  
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When no control named Infiniteframe is found on the page, the InfiScript added at Init
        ' is taken out of the header, so the browser never receives it.
        If FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim script1 As Control = FindControlRecursively("InfiScript")
            Page.Header.Controls.Remove(script1)
        End If

        ' Verify that the user has access to this page.
        Me.Authorize("")

        If Not Page.IsPostBack() Then
            ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        '=== Verify that the data displayed does not need to be refreshed.
        If((Me.IsPostBack = false) OrElse Page.Request("__EVENTTARGET")= "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET")= "isd_geo_location") Then
          ' This uses the same condition as LoadData_Base, so data loads and the transaction opens
          ' together. Other postbacks keep the state already bound.
          Me.LoadData()
        End If

        Me.Page.Title = "Education"
        '=== Start Section 9: Do not modify this section.
        If Not Page.IsPostBack Then
            ' Registered only on the first request, so the page-size popup script runs once and
            ' not after each postback.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('" + "QPageSize" + "');", True)
        End If
        '=== End Section 9

    End Sub 'Page_Load

' Retrieves the value of a field.

Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' The record id arrives URL-encoded from the client and is decoded before lookup; a
        ' Nothing id is passed on as is.
        If Not IsNothing(recordID)
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        ' Unless security is disabled in settings, a caller whose user status is empty gets
        ' UnauthorizedAccessException before any data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim value As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' HTML-encoding makes any markup in the field text display as literal text in the popup.
        value = NetUtils.EncodeStringForHtmlDisplay(value)
        ' Width comes before height here, although the parameters list height first. Example:
        ' height 300 and width 500 return { title, closeBtnText, value, persist, 500, 300,
        ' scrollbar }.
        Return New Object() { title, closeBtnText, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar }
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' Builds an IMG tag with each value attribute-encoded. Example: table Photos, field Image
        ' and record 7 give src
        ' ../Shared/ExportFieldValue.aspx?Table=Photos&amp;Field=Image&amp;Record=7.
        Dim value As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&amp;" + "Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&amp;" + "Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        ' Unlike GetRecordFieldValue_Base, this array has an eighth element, Nothing, after the
        ' same seven values in the same width-then-height order.
        Return New Object() { title, closeBtnText, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing }
    End Function

  ' This function sets up the edit controls.

Public Sub SetControl_Base(ByVal control As String)
    ' Only the name EducationTableControl has an action; any other name falls through and nothing
    ' happens.
    Select Case control
    	Case "EducationTableControl"
    		Me.SetEducationTableControl()
    End Select
End Sub

    Public Sub SaveData_Base()
    
        Me.EducationTableControl.SaveData()
    
    End Sub

  ' This function saves the state of all the controls on the page.

Protected Sub SaveControlsToSession_Base()
    MyBase.SaveControlsToSession()
  End Sub

  ' This function resets the state of all the controls on the page.

Protected Sub ClearControlsFromSession_Base()
    MyBase.ClearControlsFromSession()
  End Sub

  ' This event is raised after the session is retrieved.

Protected Sub LoadViewState_Base(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
  End Sub

  ' This function saves state of the view.

Protected Function SaveViewState_Base() As Object
    Return MyBase.SaveViewState()
  End Function

  ' This function gets the selected language on the page after preinit page event
  
    Public Sub PreInit_Base()
        Me.GetSelectedLanguage()
    End Sub

  ' This event is raised just before rendering the form.

Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)

    '=== Start Section 10: Do not modify the following code.
    If CType(Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
        ' The popup header script is registered only when the decrypted RedirectStyle URL
        ' parameter is exactly Popup.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
    '=== End Section 10: Do not modify the preceding code.

    End Sub 'Page_PreRender

    Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        
        ' A Shared web method has no page instance, so a new table control is built just to run
        ' the lookup; it is separate from this page's grid.
        Dim tableControl As New JobApplicationSystem.UI.Controls.Show_Education_Table_Mobile.EducationTableControl()
        Return tableControl.GetAutoCompletionList_SearchText(prefixText, count)
        
    End Function

  ' Load data only when the page is first loaded.

Public Sub LoadData_Base()
    ' Any exception from binding is caught and shown as a script alert carrying its message,
    ' rather than failing the request.
    Try
    '=== Start Section 7: Do not modify the following code.
    '=== Begin TRANSACTION (if necessary).
    If((Me.IsPostBack = false) OrElse Page.Request("__EVENTTARGET")= "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET")= "isd_geo_location") Then
       ' The transaction opens under the same condition that the Finally block checks, so each
       ' start is matched by an end.
       BaseClasses.Utils.DbUtils.StartTransaction()
    End If
    '=== End Section 7

    Me.DataBind()
    ' Runs after the page-wide DataBind, so the grid's own LoadData and DataBind are the last to
    ' set its contents.
    Me.SetEducationTableControl()

    ' Get the current master page object so we can set the page's menu.

    Dim theMasterPage As System.Web.UI.MasterPage = Page.Master
    ' A page with no master page, or whose master has no _MenuV control, skips menu highlighting.
    If Not theMasterPage Is Nothing Then
        ' Get the menu component from the master page object.
        Dim menu As BaseClasses.IMenuComponent = CType(Page.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)

        ' Hilight the appropriate menu item.

        If Not menu Is Nothing Then
            '=== Start Section 8: Do not modify this section.
            menu.HiliteSettings = "EducationMenuItem"
            '=== End Section 8
        End If
    End If
    Catch ex As Exception
        '=== Start Section 10: Do not modify the following code.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        '=== End Section 10: Do not modify the preceding code.
    Finally
        '=== End TRANSACTION (if necessary).
        
    If((Me.IsPostBack = false) OrElse Page.Request("__EVENTTARGET")= "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET")= "isd_geo_location") Then
       ' Because this sits in Finally under the same condition, the transaction ends even when
       ' binding threw.
       BaseClasses.Utils.DbUtils.EndTransaction()
    End If
        '=== End Section 7
    End Try
  End Sub

' This formula evaluator evaluates formulas based on the given data source record and variables.
Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' A new evaluator is made for each call, so variables added below do not carry over between
    ' evaluations.
    Dim evaluator As New FormulaEvaluator(Nothing)

    Dim var As KeyValuePair(Of String, Object)

    If Not variables Is Nothing Then
        For Each var In variables
            evaluator.Variables.Add(var.Key, var.Value)
        Next
    End If
    evaluator.CallingControl = Me
       ' Evaluate the formula.

    evaluator.DataSource = dataSourceForEvaluate

    Dim o As Object = evaluator.Evaluate(formula)

    ' A null result becomes an empty string, and no format is applied to it.
    If o Is Nothing Then
        Return ""
    End If

    If Not String.IsNullOrEmpty(format) Then
        ' The format is applied only when the formula has no Format( call of its own. Example:
        ' formula Salary with format C returns Format(o, C), while formula Format(Salary, C) with
        ' the same format returns o.ToString(), so the value is never formatted twice.
        If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
        End If
    End If

    ' With no format, or when the formula formats itself, the result is the object's own ToString.
    Return o.ToString()
End Function

    ''' <summary>
    ''' Each overload fills its missing arguments with Nothing and passes includeDS as True, except
    ''' the one that takes includeDS and forwards it.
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

    ' Setup the filter and search events for the education table.

Public Sub SetEducationTableControl_Base()
    ' A hidden grid is neither loaded nor bound, so hiding EducationTableControl also skips its
    ' LoadData.
    If Me.EducationTableControl.Visible Then
        Me.EducationTableControl.LoadData()
        Me.EducationTableControl.DataBind()
    End If
End Sub
#End Region

End Class
