#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Xml.Serialization
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Add_UserRole_Mobile
Imports System.Data.SqlClient
Imports BaseClasses.Data.SqlProvider


#End Region

  
#Region "Section 1: Do not modify this section."
Partial Public Class Add_UserRole_Mobile
        Inherits BaseApplicationPage

#Region "Control Declarations"

    Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents RoleID As System.Web.UI.WebControls.DropDownList

    Public WithEvents RoleIDLabel As System.Web.UI.WebControls.Literal

    Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents UserId0 As System.Web.UI.WebControls.DropDownList

    Public WithEvents UserIDLabel As System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' Record control that holds the user-role being added; the page never reads or writes fields
    ''' itself, but drives this control's LoadData, DataBind and SaveData.
    ''' </summary>
    Public WithEvents UserRoleRecordControl As JobApplicationSystem.UI.Controls.Add_UserRole_Mobile.UserRoleRecordControl

    ''' <summary>
    ''' Its header text is filled from the "ValidationSummaryHeaderText" resource only on the first
    ''' request; on postbacks the value comes back through view state.
    ''' </summary>
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

  
#Region "Page Event Handlers"

    ''' <summary>
    ''' Exposes the private five-argument EvaluateFormula as a delegate so data-source code can call
    ''' back into this page's formula evaluation.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)


    Public Sub SetPageFocus()
        MyBase.SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' Called from Page_Load only on the first request or on the two special postback targets
    ''' checked there; ordinary postbacks such as Save do not reload data.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub


    
    ''' <summary>
    ''' Every EvaluateFormula overload ends here, and this forwards to the overridable
    ''' EvaluateFormula_Base, so overriding that one method changes evaluation for the whole page.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function


    ''' <summary>
    ''' Runs at Init, before Load, so the Save click handler is attached before postback events are
    ''' raised.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub


    Protected Overrides Sub SaveControlsToSession()
        SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base()
    End Sub

    ''' <summary>
    ''' View state load and save pass straight to the page base class through the _Base methods.
    ''' </summary>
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
    ''' Picks the selected language in PreInit, before controls are built, so resources read later
    ''' in the life cycle use that language.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

        Try
            PreInit_Base()
        Catch ex As Exception
            'Throwing an Exception in this method causes Studio to lose connection with the page.
            'This leads to a "HTTP Request has been blocked." error in the Visual Studio RAD Designer.
            'This small change avoids this problem.
        End Try

    End Sub

#Region "Ajax PageMethods"

    ''' <summary>
    ''' Page method callable from client script; it returns an array whose slot order the caller
    ''' relies on (see GetRecordFieldValue_Base).
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
        ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
        ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


    ''' <summary>
    ''' Page method that returns the same array layout as GetRecordFieldValue, but slot 2 holds an
    ''' image tag instead of field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
            ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function


#End Region

  
#End Region

  

End Class
#End Region

  


#Region "Section 2: Do not modify this section."

Partial Public Class Add_UserRole_Mobile

    '''<summary>
    '''Page_BaseBasePage_PreRender Method.
    '''</summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        ' The base pre-render work runs first; Base_RegisterPostback has an empty body here.
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()

    End Sub

    ''' <summary>
    ''' Not bound with Handles; it is attached by AddHandler in Page_InitializeEventHandlers_Base,
    ''' so removing that line leaves Save doing nothing but a postback.
    ''' </summary>
    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub

    Public Sub SetUserRoleRecordControl()
        SetUserRoleRecordControl_Base()
    End Sub

    Public Sub SetSaveButton()
        SetSaveButton_Base()
    End Sub

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The form encoding is changed only when this page sets one; an empty or null Enctype
        ' keeps the form's default.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If

        AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

        ' Runs on every Init, including postbacks, through the overridable
        ' ClearControlsFromSession, which ends in the base class's version.
        Me.ClearControlsFromSession()

        ' Overwrites the session geo-location entry on every Init with a marker whose error
        ' element reads LOCATION_ERROR_DISABLED.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        Dim scriptControl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        scriptControl.Attributes.Add("type", "text/javascript")
        ' The script first checks whether the page is framed. If it is not framed, or its frame's
        ' id lacks "Infiniteframe", bolea becomes "True" and alerts work. If the frame's id
        ' contains "Infiniteframe", window.alert is replaced by an empty function.
        scriptControl.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        scriptControl.ID = "InfiScript"
        Me.Page.Header.Controls.Add(scriptControl)

    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When no control with ID "Infiniteframe" exists in the page tree, the script added at
        ' Init is taken out of the header so it never renders.
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim scriptControl As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(scriptControl)
        End If

        ' The authorization check runs before any data is loaded or any title is set.
        Me.Authorize("")

        If Not Me.IsPostBack Then
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Data loads on the first request, or when the postback target is "ChildWindowPostBack" or
        ' "isd_geo_location". For any other postback, such as a Save click, the posted control
        ' values are kept instead of being re-read.
        If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
            Me.LoadData()
        End If

        ' ExpandResourceValue resolves the {Title:Add} token, so the title text follows the
        ' selected language.
        Me.Page.Title = Me.ExpandResourceValue("{Title:Add} User Role")

        If Not Me.IsPostBack Then
            ' Registered only on the first request, so the popup call runs once per page visit and
            ' not after each postback.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If

    End Sub

    ''' <summary>
    ''' URL-decodes the record id, checks the user, reads one column of one record, HTML-encodes it,
    ''' and packs it with the display options.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
        ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
        ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' A null record id is skipped here and passed to GetFieldData as Nothing.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        ' When security is enabled and the user status is empty, this throws before any data is
        ' read, and the client call fails.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

        ' Encoding here makes markup stored in the field appear as text in the popup instead of
        ' being rendered.
        content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

        ' Bounds 0 to 6 give seven slots: title, close text, content, persist, width, height and
        ' scroll bar. Width comes before height, the reverse of the parameter order.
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

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
            ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
            ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' Builds an img tag whose source is ExportFieldValue.aspx, with the table, field and
        ' record in the query string. Each value and the alt text is attribute-encoded, so a quote
        ' in the title cannot close the attribute.
        Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        Dim returnValue(7) As Object
        ' Slots 0 to 6 follow the same order as in GetRecordFieldValue_Base, so one client routine
        ' can display either result.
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
        ' Only the exact name "UserRoleRecordControl" triggers a reload; any other name, or
        ' Nothing, is ignored without an error.
        Select Case control
            Case "UserRoleRecordControl"
                SetUserRoleRecordControl()
        End Select
    End Sub

    Public Sub SaveData_Base()
        ' Saving the page means saving only the record control; the caller owns the transaction
        ' around it.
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

    Public Sub PreInit_Base()
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The decrypted "RedirectStyle" URL parameter must equal "Popup" exactly before the
        ' header-building client function is called on load.
        If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Sub LoadData_Base()
        Try
            ' Uses the same condition as Page_Load, so when called from there the transaction
            ' always opens. The Finally block repeats the condition, so each StartTransaction is
            ' paired with one EndTransaction.
            If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If

            ' The order is page DataBind, then record control load and bind, then the Save button
            ' script. The record control is bound again inside SetUserRoleRecordControl.
            Me.DataBind()

            SetUserRoleRecordControl()

            SetSaveButton()

            Dim masterPage As System.Web.UI.MasterPage = Me.Master
            If masterPage IsNot Nothing Then
                ' The master page and the "_MenuV" control are both null-checked, so the page
                ' works without a master or menu. A control that is not an IMenuComponent makes
                ' the cast throw, and the Catch below reports it.
                Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                If menuComponent IsNot Nothing Then
                    menuComponent.HiliteSettings = "UserRoleMenuItem"
                End If
            End If

        Catch ex As Exception
            ' Load errors appear as a script alert on the rendered page instead of an error page;
            ' the Finally block still closes the transaction.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        ' A fresh evaluator is built for each call, and the caller's variables are copied into it,
        ' so nothing carries over from one evaluation to the next.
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
        ' A null result becomes an empty string, and the format is not applied.
        If resultObj Is Nothing Then
            Return ""
        End If

        ' The format is applied only if it is non-empty and the formula does not call Format(
        ' itself. With format "n2", the formula "x" goes through BaseFormulaUtilsGEN.Format, but
        ' "Format(x, 'c')" returns its result's ToString unchanged.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(resultObj, format)
        Else
            Return resultObj.ToString()
        End If
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        ' The overloads fill the missing arguments with Nothing and pass includeDS as True, except
        ' the one that takes includeDS explicitly.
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

    Public Sub SetUserRoleRecordControl_Base()
        ' A hidden record control is neither loaded nor bound, so its controls keep whatever state
        ' they already had.
        If Me.UserRoleRecordControl.Visible Then
            Me.UserRoleRecordControl.LoadData()
            Me.UserRoleRecordControl.DataBind()
        End If
    End Sub

    Public Sub SetSaveButton_Base()
        ' The script passes the localized "Txt:SaveRecord" text to SubmitHRefOnce, a client
        ' function the page's script provides.
        Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
    End Sub

    ''' <summary>
    ''' The sequence is save, commit, then either return values to the window named by Target or
    ''' redirect back; a failure rolls back and stays on the page.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = ""

        Try
            BaseClasses.Utils.DbUtils.StartTransaction()

            ' On a page refresh the save is skipped, but the commit and the Target handling below
            ' still run.
            If Not Me.IsPageRefresh Then
                Me.UserRoleRecordControl.SaveData()
            End If

            ' Commit happens before the URL parameters are read, so the id and display value below
            ' come from the saved record's data source.
            Me.CommitTransaction(sender)

            Dim field As String = ""
            Dim formula As String = ""
            Dim displayFieldName As String = ""
            Dim value As String = ""
            Dim id As String = ""

            ' Each parameter is decrypted only if a raw value is present in the request; otherwise
            ' it stays "".
            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                target = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                field = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                displayFieldName = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
            End If

            ' With both Target and IndexField present, id is read from the IndexField column.
            ' value is chosen in this order: the Formula result, then id when DFKA is empty, then
            ' the DFKA column. Both are sent to Target by script instead of redirecting.
            If target <> "" AndAlso field <> "" Then
                If Me.UserRoleRecordControl IsNot Nothing AndAlso Me.UserRoleRecordControl.DataSource IsNot Nothing Then
                    id = CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(field)).ToString()
                    If formula <> "" Then
                        Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                        variables.Add(CType(CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.TableCodeName, Me.UserRoleRecordControl.DataSource)
                        value = EvaluateFormula(formula, CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.BaseRecord), Nothing, variables)
                    ElseIf displayFieldName = "" Then
                        value = id
                    Else
                        value = CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.UserRoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
                    End If
                End If
                ' Keeps value from being Nothing before it is passed to the script; in that case
                ' it falls back to id.
                If value Is Nothing Then
                    value = id
                End If
                BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                shouldRedirect = False
            ElseIf target <> "" Then
                BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                shouldRedirect = False
            End If

        Catch ex As Exception
            ' Any error rolls back, marks the page in error, blocks the redirect and shows the
            ' message as an alert.
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True

            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally
            ' Runs on success and on failure, so every StartTransaction in this method is paired
            ' with an EndTransaction.
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try

        ' Only a successful save with no Target redirects; control values are flagged for session
        ' saving before RedirectBack.
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If
    End Sub

End Class
#End Region

  

Namespace Controls.Add_UserRole_Mobile


#Region "Section 3: You may modify the following section."

''' <summary>
''' Adds no members, so all behaviour comes from BaseUserRoleRecordControl.
''' </summary>
Public Class UserRoleRecordControl
    Inherits BaseUserRoleRecordControl

End Class


#End Region

  

End Namespace
