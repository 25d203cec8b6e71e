''' <summary>
''' Code-behind for a mobile page that shows a department record and its job openings table; most
''' overrides and event handlers just forward to a matching _Base method that holds the logic.
''' During Init a script named "InfiScript" is added to the header, and Page_Load removes it again
''' when no "Infiniteframe" control is found. Page_Load calls LoadData on the first request, or on a
''' postback whose __EVENTTARGET is "ChildWindowPostBack" or "isd_geo_location". LoadData then wraps
''' binding in a database transaction. Two shared web methods return object arrays that describe
''' popups showing a field's value or its image.
''' </summary>
Public Class Show_Departments_Mobile
  Inherits BaseApplicationPage

  ''' <summary>
  ''' Delegate over the private five-argument EvaluateFormula, so data-source code can evaluate
  ''' formulas in this page's context.
  ''' </summary>
  Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)



  Public Sub SetPageFocus()
    SetFocusOnLoad()
  End Sub

  Public Sub LoadData()

    LoadData_Base()
  End Sub

  Private Function EvaluateFormula(formula As String _
        , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , format As String _
        , variables As IDictionary(Of String, Object) _
        , includeDS As Boolean) As String

    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function

  ''' <summary>
  ''' Runs on Init, before Page_Load, so the header script and the cleared session state are in
  ''' place before loading.
  ''' </summary>
  Sub Page_InitializeEventHandlers(sender As Object, e As EventArgs) Handles Me.Init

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

  Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    Page_PreRender_Base(sender, e)
  End Sub

  Public Overrides Sub SaveData()

    SaveData_Base()
  End Sub

  Public Overrides Sub SetControl(control As String)

    SetControl_Base(control)
  End Sub

  ''' <summary>
  ''' Any exception from PreInit_Base (language selection) is caught and discarded, so the page
  ''' still goes on to Init.
  ''' </summary>
  Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
    Try

      PreInit_Base()
    Catch ex As Exception

    End Try

  End Sub


  ''' <summary>
  ''' Client-callable; the whole lookup and the array layout are in GetRecordFieldValue_Base.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(tableName As String _
        , recordID As String _
        , columnName As String _
        , fieldName As String _
        , title As String _
        , closeBtnText As String _
        , persist As Boolean _
        , popupWindowHeight As Integer _
        , popupWindowWidth As Integer _
        , popupWindowScrollBar As Boolean) As Object()

    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function


  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(tableName As String _
        , recordID As String _
        , columnName As String _
        , title As String _
        , closeBtnText As String _
        , persist As Boolean _
        , popupWindowHeight As Integer _
        , popupWindowWidth As Integer _
        , popupWindowScrollBar As Boolean) As Object()

    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function


  ''' <summary>
  ''' The base pre-render runs first, then Base_RegisterPostback.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(sender As Object, e As EventArgs)

    MyBase.BasePage_PreRender(sender, e)

    Base_RegisterPostback()
  End Sub


  Public Sub SetDepartmentsRecordControl()
    SetDepartmentsRecordControl_Base()
  End Sub


  Public Sub SetJobOpeningsTableControl()
    SetJobOpeningsTableControl_Base()
  End Sub


#Region "Event Handlers"


  ''' <summary>
  ''' Order matters: the script cleanup and Authorize run before any data is loaded, and the title
  ''' and popup script are set afterwards.
  ''' </summary>
  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    ' The InfiScript block added during Init is dropped from the header unless a control named
    ' "Infiniteframe" exists on the page.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim sc As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(sc)
    End If
    Me.Authorize("")

    If Not IsPostBack Then
      ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' The same three-way condition guards the transaction in LoadData_Base, so data is loaded only
    ' on the first request or on these two named postback targets.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    Me.Page.Title = "Departments"

    If Not IsPostBack Then
      ' Registered only on the first request, so postbacks do not reopen the page-size popup.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('" & "QPageSize" & "');", True)
    End If
  End Sub


#End Region


#Region "Helper Properties"

  Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

  Public WithEvents DeleteButton As Global.System.Web.UI.WebControls.ImageButton

  ''' <summary>
  ''' Record control holding the department fields; SaveData_Base saves through it.
  ''' </summary>
  Public WithEvents DepartmentsRecordControl As Global.JobApplicationSystem.UI.Controls.Show_Departments_Mobile.DepartmentsRecordControl

  Public WithEvents EditButton As Global.System.Web.UI.WebControls.ImageButton

  ''' <summary>
  ''' Job openings table; it is loaded only through SetControl or SetJobOpeningsTableControl,
  ''' because LoadData_Base does not call it.
  ''' </summary>
  Public WithEvents JobOpeningsTableControl As Global.JobApplicationSystem.UI.Controls.Show_Departments_Mobile.JobOpeningsTableControl

  Public WithEvents Name As Global.System.Web.UI.WebControls.Literal

  Public WithEvents NameLabel As Global.System.Web.UI.WebControls.Literal

  Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

  Public WithEvents Pagination As Global.JobApplicationSystem.UI.PaginationMobile

  Public WithEvents Photo As Global.System.Web.UI.WebControls.Image

  Public WithEvents PhotoLabel As Global.System.Web.UI.WebControls.Literal

  Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

#End Region


  ''' <summary>
  ''' The form enctype is overridden only when the page supplies a non-empty one.
  ''' </summary>
  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    Me.ClearControlsFromSession()

    ' Each Init resets the stored geo location to a "disabled" error, replacing any value kept in
    ' session from earlier.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim script As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    script.Attributes.Add("type", "text/javascript")
    ' When the page is not inside a frame whose id contains "Infiniteframe", bolea becomes "True"
    ' and nothing changes; inside such a frame, window.alert is replaced by a no-op.
    script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    script.ID = "InfiScript"
    Me.Page.Header.Controls.Add(script)
  End Sub

  Private Sub Base_RegisterPostback()

  End Sub

  ''' <summary>
  ''' The result layout is title, close text, HTML-encoded content, persist, width, height,
  ''' scrollbar. Width comes before height even though the parameters take height first. For
  ''' example, a height of 300 and a width of 500 end up at index 4 = 500 and index 5 = 300.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base(tableName As String _
        , recordID As String _
        , columnName As String _
        , fieldName As String _
        , title As String _
        , closeBtnText As String _
        , persist As Boolean _
        , popupWindowHeight As Integer _
        , popupWindowWidth As Integer _
        , popupWindowScrollBar As Boolean) As Object()

    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled and the current user status is empty, an
    ' UnauthorizedAccessException is thrown before any data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

    ' Dim values(6) gives seven slots, indices 0 to 6.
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

  ''' <summary>
  ''' Builds an IMG tag whose src is ExportFieldValue.aspx with the table, field and record. The
  ''' title and the URL are attribute-encoded, and the slot order is the same as in
  ''' GetRecordFieldValue_Base.
  ''' </summary>
  Public Shared Function GetImage_Base(tableName As String _
        , recordID As String _
        , columnName As String _
        , title As String _
        , closeBtnText As String _
        , persist As Boolean _
        , popupWindowHeight As Integer _
        , popupWindowWidth As Integer _
        , popupWindowScrollBar As Boolean) As Object()

    Dim content As String
    Dim values As Object()
    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"
    ' New Object(7) gives eight slots, and only indices 0 to 6 are assigned below.
    values = New Object(7) {}
    values(0) = title
    values(1) = closeBtnText
    values(2) = content
    values(3) = persist
    values(4) = popupWindowWidth
    values(5) = popupWindowHeight
    values(6) = popupWindowScrollBar
    Return values
  End Function

  ''' <summary>
  ''' Any name other than the two listed falls through and does nothing.
  ''' </summary>
  Public Sub SetControl_Base(ByVal control As String)
    Select Case control
      Case "DepartmentsRecordControl"
        SetDepartmentsRecordControl()
      Case "JobOpeningsTableControl"
        SetJobOpeningsTableControl()
    End Select
  End Sub

  ''' <summary>
  ''' Saves only through the department record control; the job openings table is not saved here.
  ''' </summary>
  Public Sub SaveData_Base()
    Me.DepartmentsRecordControl.SaveData()
  End Sub

  Protected Sub SaveControlsToSession_Base()
    MyBase.SaveControlsToSession()
  End Sub

  Protected Sub ClearControlsFromSession_Base()
    MyBase.ClearControlsFromSession()
  End Sub

  Protected Sub LoadViewState_Base(savedState As Object)
    MyBase.LoadViewState(savedState)
  End Sub

  Protected Function SaveViewState_Base() As Object
    Return MyBase.SaveViewState()
  End Function

  Public Sub PreInit_Base()
    Me.GetSelectedLanguage()
  End Sub

  ''' <summary>
  ''' The decrypted RedirectStyle URL parameter decides whether the popup header script is
  ''' registered.
  ''' </summary>
  Public Sub Page_PreRender_Base(sender As Object, e As System.EventArgs)
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      ' Start and end use the same condition, so EndTransaction runs in Finally exactly when
      ' StartTransaction ran, even after an error.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        BaseClasses.Utils.DbUtils.StartTransaction()
      End If

      ' The page is bound before the record control loads and binds its own data.
      Me.DataBind()

      SetDepartmentsRecordControl()

      Dim masterPage As System.Web.UI.MasterPage = Me.Master
      If masterPage IsNot Nothing Then
        ' When the master page has a "_MenuV" menu, the departments entry is highlighted; without
        ' a master or a menu this step is skipped.
        Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "DepartmentsMenuItem"
        End If
      End If

    Catch ex As Exception
      ' Load errors are shown to the user as a JavaScript alert and are not rethrown.
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        BaseClasses.Utils.DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' The caller's variables are copied into a fresh evaluator, which is then given this page and
  ''' the data source before evaluating. A null result becomes an empty string.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(formula As String _
        , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , format As String _
        , variables As IDictionary(Of String, Object) _
        , includeDS As Boolean) As String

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

    ' The format is applied only when it is non-empty and the formula does not call Format(
    ' itself. For example, formula "Format(x,'c')" with format "c" returns resultObj.ToString(),
    ' so the value is not formatted twice.
    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return Global.JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function

  ''' <summary>
  ''' Convenience overloads that fill in Nothing for the missing arguments and True for includeDS,
  ''' then call the five-argument version.
  ''' </summary>
  Public Function EvaluateFormula(formula As String _
        , dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
        , format As String _
        , variables As IDictionary(Of String, Object)) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(formula As String, includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  ''' <summary>
  ''' Both Set methods load and bind their control only while it is visible; a hidden control keeps
  ''' its previous state.
  ''' </summary>
  Public Sub SetDepartmentsRecordControl_Base()
    If DepartmentsRecordControl.Visible Then
      DepartmentsRecordControl.LoadData()
      DepartmentsRecordControl.DataBind()
    End If
  End Sub

  Public Sub SetJobOpeningsTableControl_Base()
    If JobOpeningsTableControl.Visible Then
      JobOpeningsTableControl.LoadData()
      JobOpeningsTableControl.DataBind()
    End If
  End Sub

End Class
