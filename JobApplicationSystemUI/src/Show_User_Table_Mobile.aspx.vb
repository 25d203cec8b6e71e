Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.BaseFilter
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls

Imports JobApplicationSystem.BusinessLogicLayer
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.UI.Controls
Imports JobApplicationSystem.Data
Imports System.Web.UI

''' <summary>
''' Most public and overridden members here forward to a matching _Base method defined lower in this
''' class. That _Base method holds the actual logic, so behavior changes belong there.
''' </summary>
Public Class Show_User_Table_Mobile
        Inherits BaseApplicationPage




  Public Sub SetPageFocus()

      ' Set the SetFocusOnLoad value of the Control to the value set on the page, by default
      SetFocusOnLoad()

  End Sub

  ''' <summary>
  ''' Page_Load calls this entry point. The transaction, page and table binding, and menu
  ''' highlighting all happen in LoadData_Base.
  ''' </summary>
  Public Sub LoadData()

      LoadData_Base()
  End Sub

  ' Create Overridden Methods

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, 
        ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

    ' Every EvaluateFormula overload ends up here, so EvaluateFormula_Base is the one place that
    ' decides how a result is formatted.
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

  End Function


  ''' <summary>
  ''' Public delegate field set when the page is constructed. It points to the EvaluateFormula
  ''' overload whose signature matches DataSource.EvaluateFormulaDelegate, so data sources can call
  ''' back into this page's formula evaluation.
  ''' </summary>
  Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula


#Region "Event Handlers"

    ''' <summary>
    ''' Runs on Init, before Load. The form enctype, session geolocation value and frame script are
    ''' therefore in place before Page_Load inspects them.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    ' Create Overridden Methods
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

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    ''' <summary>
    ''' Saving goes entirely through UserTableControl.SaveData by way of SaveData_Base.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    Public Overrides Sub SetControl(control As String)
        SetControl_Base(control)
    End Sub


    ''' <summary>
    ''' Any exception from PreInit_Base is caught and discarded, so the request goes on without a
    ''' selected language.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception

        End Try
    End Sub

#Region "Ajax"

    ''' <summary>
    ''' Shared web methods run without a page instance, so they work only from their arguments and
    ''' static helpers. Callers get back the object array in the slot order built by the matching
    ''' _Base method.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

    End Function


    <System.Web.Services.WebMethod()> _
    Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()

        Return GetAutoCompletionList_SearchText_Base(prefixText, count)

    End Function

#End Region


    ''' <summary>
    ''' Runs the inherited pre-render first, then this page's postback registration step.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)

        MyBase.BasePage_PreRender(sender, e)

        Base_RegisterPostback()

    End Sub

#End Region



#Region "Helper Functions"


    Public Sub SetUserTableControl()

            SetUserTableControl_Base()

    End Sub


#End Region

    Public WithEvents FilterButton As ThemeButtonMobile

    Public WithEvents LastnameLabel As System.Web.UI.WebControls.Literal

    Public WithEvents MenuButton As ThemeButtonMobile

    Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents Pagination As InfinitePaginationMobile

    Public WithEvents SearchButton As ThemeButtonMobile

    Public WithEvents SearchText As System.Web.UI.WebControls.TextBox

    Public WithEvents SortByLabel As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' The table that SetUserTableControl_Base loads and binds, SaveData_Base saves, and
    ''' SetControl_Base refreshes by name.
    ''' </summary>
    Public WithEvents UserTableControl As JobApplicationSystem.UI.Controls.Show_User_Table_Mobile.UserTableControl

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' A non-empty Enctype overrides the form's encoding. Otherwise the form keeps its current
        ' value.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If

        ' Clears session-held control state on every Init, postbacks included.
        Me.ClearControlsFromSession()

        ' On every Init, overwrites the session geolocation entry with a fixed XML payload that
        ' reports location as disabled.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        ' Injects a header script that checks the page's enclosing frame. If that frame's id
        ' contains Infiniteframe, the script replaces window.alert with a no-op. Outside such a
        ' frame, and when the page is not framed at all, alerts are left intact.
        Dim infiScript As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        infiScript.Attributes.Add("type", "text/javascript")
        infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        ' Page_Load uses this fixed ID to find the script and remove it.
        infiScript.ID = "InfiScript"
        Me.Page.Header.Controls.Add(infiScript)

    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the page holds no control named Infiniteframe, the InfiScript added during Init is
        ' taken out of the header again. The script is therefore sent only when that control
        ' exists.
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiScript As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(infiScript)
        End If

        ' Authorization is checked before any of the data loading below.
        Me.Authorize("")

        If Not Me.IsPostBack Then
            ' The header text is set only on the first request, and view state carries it across
            ' postbacks.
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Data loads on the first request, or on a postback whose __EVENTTARGET is
        ' ChildWindowPostBack or isd_geo_location. Other postbacks keep the controls' existing
        ' state. This test matches the two in LoadData_Base.
        If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
            LoadData()
        End If

        Me.Page.Title = "User"

        If Not IsPostBack Then
            ' Opens the QPageSize popup through client script, on the first request only.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If

    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' Record IDs arrive URL-encoded, so a value containing %20 decodes to a space. Nothing is
        ' passed through unchanged.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        ' When security is enabled, a caller whose user status is empty is rejected before any
        ' field data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded so that characters such as < and & display as text in the
        ' popup.
        content = NetUtils.EncodeStringForHtmlDisplay(content)

        ' Seven slots. Width goes in slot 4 and height in slot 5, which is the reverse of the
        ' parameter order.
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

        ' Builds an img tag whose src points at ExportFieldValue.aspx with Table, Field and Record
        ' query values. The alt title and the whole URL are attribute-encoded, so a quote in the
        ' title stays inside the attribute.
        Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"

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
        ' Only the name UserTableControl triggers a reload. Any other name does nothing.
        Select Case control
            Case "UserTableControl"
                SetUserTableControl()
        End Select
    End Sub

    Public Sub SaveData_Base()
        Me.UserTableControl.SaveData()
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
        ' Runs during PreInit, before controls initialize. The returned value is not used here.
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' RedirectStyle is read from the decrypted URL parameters. Only the exact value Popup adds
        ' the QPopupCreateHeader call to the response.
        If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method cannot reach the page's own controls, so each call builds a new
        ' UserTableControl to produce the suggestions.
        Dim tableControl As New JobApplicationSystem.UI.Controls.Show_User_Table_Mobile.UserTableControl()
        Return tableControl.GetAutoCompletionList_SearchText(prefixText, count)
    End Function

    Public Sub LoadData_Base()
        Try
            ' A transaction is started only under the same condition Page_Load uses to call
            ' LoadData. The Finally block below tests the same condition, so each start has a
            ' matching end.
            If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.StartTransaction()
            End If

            ' Page-level binding runs first. The table's own LoadData and DataBind follow in
            ' SetUserTableControl.
            Me.DataBind()

            SetUserTableControl()

            If Me.Master IsNot Nothing Then
                ' Highlights UserMenuItem in the master page's _MenuV menu. This is skipped when
                ' there is no master or no control with that ID.
                Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                If menuComponent IsNot Nothing Then
                    menuComponent.HiliteSettings = "UserMenuItem"
                End If
            End If

        Catch ex As Exception
            ' Any failure while loading reaches the browser as a JavaScript alert carrying the
            ' exception message.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' Sits in Finally, so the transaction also ends after an exception has been caught
            ' above.
            If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

        ' Each caller-supplied variable is copied into the evaluator before evaluation. A Nothing
        ' dictionary adds none.
        If variables IsNot Nothing Then
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate

        Dim resultObj As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string rather than an error.
        If resultObj Is Nothing Then
            Return ""
        End If

        ' The format is applied only when one is given and the formula does not already call
        ' Format(. For example, format C with formula =Salary goes through
        ' BaseFormulaUtilsGEN.Format. The formula =Format(Salary,'C') instead returns
        ' resultObj.ToString(). An empty formula with a format also gets formatted.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
        Else
            Return resultObj.ToString()
        End If

    End Function

    ''' <summary>
    ''' These overloads fill in omitted arguments with Nothing and set includeDS to True, then call
    ''' the five-argument form.
    ''' </summary>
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

    Public Sub SetUserTableControl_Base()
        ' A hidden table is neither loaded nor bound. LoadData runs before DataBind so that
        ' binding uses the records LoadData just retrieved.
        If UserTableControl.Visible Then
            UserTableControl.LoadData()
            UserTableControl.DataBind()
        End If
    End Sub

End Class
