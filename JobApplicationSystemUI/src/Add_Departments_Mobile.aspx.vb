#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports JobApplicationSystem.UI.Controls.Add_Departments_Mobile

#End Region


Public Partial Class Add_Departments_Mobile
  Inherits BaseApplicationPage


  ''' <summary>
  ''' Wraps the private five-argument EvaluateFormula overload in a delegate so data-source code can
  ''' evaluate formulas in this page's context; AddressOf binds to the overload whose signature
  ''' matches the delegate type.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
  
  #Region "Public Functions"

  Public Sub SetPageFocus()
      SetFocusOnLoad()
  End Sub

  Public Sub LoadData()
    LoadData_Base()
  End Sub

  #End Region

  ''' <summary>
  ''' Every public EvaluateFormula overload below funnels into this one, filling in Nothing for
  ''' format and variables and True for includeDS when the caller leaves them out.
  ''' </summary>
  Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function

#Region "Event Handlers"

  ' Button event handler
  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
      ' Runs on Init, so the Save click handler is attached before postback events are raised.
      Page_InitializeEventHandlers_Base(sender, e)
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

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
    Me.Page_PreRender_Base(sender, e)
  End Sub

  Public Overrides Sub SaveData()
      SaveData_Base()
  End Sub

  Public Overrides Sub SetControl(control As String)
    SetControl_Base(control)
  End Sub
  
  Public Sub Page_PreInit(sender As Object, e As EventArgs) Handles MyBase.PreInit
    ' Any exception from language selection is caught and discarded, so page initialization goes
    ' on with whatever language is already in effect.
    Try
      PreInit_Base()
    Catch ex As Exception
    End Try
  End Sub
      
  ''' <summary>
  ''' Shared page methods marked WebMethod can be called from client script without a full postback,
  ''' so they cannot use page instance state.
  ''' </summary>
  <System.Web.Services.WebMethod()>
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

  <System.Web.Services.WebMethod()>
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

  End Function
  
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    ' The page's own post-render step runs after the base class's.
    Base_RegisterPostback()
  End Sub
  
  Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    SaveButton_Click_Base(sender, args)
  End Sub
  
  Public Sub SetDepartmentsRecordControl()
    SetDepartmentsRecordControl_Base()
  End Sub

  Public Sub SetSaveButton()
    SetSaveButton_Base()
  End Sub


#End Region

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The form's Enctype is replaced only when the page sets a non-empty value; otherwise the form
    ' keeps its own.
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

    ' Clears control values saved to session, so saved state is not carried into this page's
    ' controls.
    Me.ClearControlsFromSession()

    ' Seeds the session geolocation entry with a "disabled" error result. Page_Load reloads data
    ' when a postback targets "isd_geo_location".
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim infiScript As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    infiScript.Attributes.Add("type", "text/javascript")
    ' The script leaves alert working only when the page is not hosted in a frame whose id
    ' contains "Infiniteframe"; inside such a frame, alert becomes a no-op.
    infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    infiScript.ID = "InfiScript"
    Me.Page.Header.Controls.Add(infiScript)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The injected script is removed again when no "Infiniteframe" control exists in the page's
    ' control tree.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim infiScript As Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(infiScript)
    End If

    ' Authorization is checked before any data is loaded or script registered.
    Me.Authorize("")

    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Data is reloaded on the first request and on postbacks from a child window or the
    ' geolocation callback. Other postbacks, such as Save, keep the values posted by the user.
    If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
      Me.LoadData()
    End If

    Me.Page.Title = ExpandResourceValue("{Title:Add} Departments")

    If Not Me.IsPostBack Then
      ' The popup script is registered only on the first request, not on each postback.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' The record id arrives URL-encoded from the client and is decoded before the lookup; a
    ' Nothing id is passed on as is.
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled and no user status is reported, the call is refused before any
    ' field data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
    ' The field value is HTML-encoded, so markup stored in the column is displayed as text in the
    ' popup.
    content = NetUtils.EncodeStringForHtmlDisplay(content)

    ' Array layout that client script reads by position: title, close text, content, persist, then
    ' width before height, which is the reverse of the parameter order, then the scrollbar flag.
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
    ' Each value is attribute-encoded before it goes into the img tag. The image bytes are then
    ' fetched through ExportFieldValue.aspx by table, field and record.
    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
    returnValue = New Object(7) {}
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
    ' Only "DepartmentsRecordControl" is recognized; any other name does nothing.
    Select Case control
      Case "DepartmentsRecordControl"
        SetDepartmentsRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.DepartmentsRecordControl.SaveData()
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
    ' When the decrypted RedirectStyle URL parameter is "Popup", a client call is registered that
    ' builds the popup header.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      ' The transaction is opened under the same condition that closes it in Finally, so the start
      ' and end always pair up.
      If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
        DbUtils.StartTransaction()
      End If

      ' The page is bound first; the record control is then loaded and bound again through
      ' SetDepartmentsRecordControl.
      Me.DataBind()

      SetDepartmentsRecordControl()
      SetSaveButton()

      Dim pageMaster As System.Web.UI.MasterPage = Me.Master
      If pageMaster IsNot Nothing Then
        ' A missing menu control gives Nothing and is skipped. A control of the wrong type throws
        ' an InvalidCastException, which the Catch below turns into an alert.
        Dim menuComp As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
        If menuComp IsNot Nothing Then
          menuComp.HiliteSettings = "DepartmentsMenuItem"
        End If
      End If
    Catch ex As Exception
      ' Load errors are shown to the user as a script alert instead of being rethrown, so the page
      ' still renders.
      MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If (Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' A fresh evaluator is built for each call, with the caller's variables copied into it and
    ' this page as its calling control.
    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    If variables IsNot Nothing Then
      For Each kvp As KeyValuePair(Of String, Object) In variables
        evaluator.Variables.Add(kvp.Key, kvp.Value)
      Next
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate

    resultObj = evaluator.Evaluate(formula)
    ' A formula that evaluates to Nothing yields an empty string, never Nothing.
    If resultObj Is Nothing Then
      Return ""
    End If

    ' The format is applied only when the formula does not already call Format(. Example: formula
    ' "Salary*2" with format "C" is formatted; "Format(Salary,'C')" returns its own ToString
    ' result.
    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return BaseFormulaUtilsGEN.Format(resultObj, format)
    Else
      Return resultObj.ToString()
    End If
  End Function

  Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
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

  Public Sub SetDepartmentsRecordControl_Base()
    ' A hidden record control is neither loaded nor bound.
    If Me.DepartmentsRecordControl.Visible Then
      Me.DepartmentsRecordControl.LoadData()
      Me.DepartmentsRecordControl.DataBind()
    End If
  End Sub

  Public Sub SetSaveButton_Base()
    ' The client-side SubmitHRefOnce function is given localized "save record" text when the
    ' button is clicked.
    Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
  End Sub

  Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Dim shouldRedirect As Boolean = True
    Dim target As String = ""

    Try
      ' Each click opens a transaction, which is committed, or rolled back in Catch, and always
      ' ended in Finally.
      DbUtils.StartTransaction()

      ' On a page refresh the save is skipped, so resubmitting the same request does not write the
      ' record a second time. The commit and redirect still happen.
      If Not Me.IsPageRefresh Then
        Me.DepartmentsRecordControl.SaveData()
      End If

      Me.CommitTransaction(sender)

      Dim field As String = ""
      Dim formula As String = ""
      Dim displayFieldName As String = ""
      Dim value As String = ""
      Dim id As String = ""

      ' The raw request value is only tested for presence; the value actually used is the
      ' decrypted URL parameter.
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

      ' With Target and IndexField both present, the new record's values are sent back to the
      ' opener instead of redirecting. Example: IndexField=DeptID, no Formula, DFKA=Name gives id
      ' = DeptID's value and value = Name's value.
      If target <> "" AndAlso field <> "" Then
        If Me.DepartmentsRecordControl IsNot Nothing AndAlso Me.DepartmentsRecordControl.DataSource IsNot Nothing Then
          ' The column is looked up by any of its names, and the saved record's value for it is
          ' converted to text as the id.
          id = CType(Me.DepartmentsRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.DepartmentsRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(field)).ToString()
          If formula <> "" Then
            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' The record is registered under its table's code name, so the formula can refer to it
            ' by that name.
            variables.Add(CType(CType(Me.DepartmentsRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.TableCodeName, Me.DepartmentsRecordControl.DataSource)
            value = EvaluateFormula(formula, Me.DepartmentsRecordControl.DataSource, Nothing, variables)
          ElseIf displayFieldName = "" Then
            value = id
          Else
            value = CType(Me.DepartmentsRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.DepartmentsRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
          End If
        End If
        If value Is Nothing Then
          value = id
        End If
        ' Registers client script that hands the id and display value to the target control; this
        ' takes the place of the redirect.
        MiscUtils.RegisterAddButtonScript(Me, target, id, value)
        shouldRedirect = False
      ElseIf target <> "" Then
        ' With a Target but no IndexField, the script is registered without an id or value.
        MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
        shouldRedirect = False
      End If
    Catch ex As Exception
      ' On any failure the transaction is rolled back, the redirect is cancelled and the page is
      ' marked as having an error, so the user stays on the form with their input.
      Me.RollBackTransaction(sender)
      shouldRedirect = False
      Me.ErrorOnPage = True
      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction()
    End Try

    If shouldRedirect Then
      ' Control values are saved to session before RedirectBack, so the page being returned to can
      ' use them.
      Me.ShouldSaveControlsToSession = True
      Me.RedirectBack()
    End If
  End Sub

End Class
