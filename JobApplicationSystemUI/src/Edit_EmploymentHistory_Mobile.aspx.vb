#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region


#Region "Begin User Code"
Imports System.Web.Services
#End Region


Partial Public Class Edit_EmploymentHistory_Mobile
      Inherits BaseApplicationPage

#Region "Shared Code"
  
      ''' <summary>
      ''' Code-behind for a mobile page that edits one employment history record through a single
      ''' record control and a save button. Each thin public or overridden member hands off to a
      ''' matching `_Base` method, so the page lifecycle runs `Page_PreInit` (language), then
      ''' `Page_InitializeEventHandlers` (wiring and session setup), then `Page_Load` (authorization
      ''' and loading), then pre-render scripts. `LoadData_Base` and `SaveButton_Click_Base` each
      ''' bracket their database work in a `DbUtils` transaction. Saving either redirects back or,
      ''' when the page was opened to pick a value for a caller, registers a script that hands the
      ''' new record's id and display text to that caller. `EvaluateFormulaDelegate` exposes the
      ''' private evaluator to data sources.
      ''' </summary>
      Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula


      Public Sub SetPageFocus()
        SetFocusOnLoad()
      End Sub

    Public Sub LoadData()
      LoadData_Base()
    End Sub

  Private Function EvaluateFormula(ByVal formula As String,  _
              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
              ByVal format As String, _
              ByVal variables As IDictionary(Of String, Object), _
              ByVal includeDS As Boolean) As String

    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function


  
    Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
      Page_InitializeEventHandlers_Base(sender, e)
    End Sub

  
  Protected Overrides Sub SaveControlsToSession()

    ' Call the base functionality
    SaveControlsToSession_Base()

  End Sub


  Protected Overrides Sub ClearControlsFromSession()

    ' Call the base functionality
    ClearControlsFromSession_Base()

  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)

    ' Load the saved state
    LoadViewState_Base(savedState)

  End Sub

  Protected Overrides Function SaveViewState() As Object

    ' Return the array of states for this page and its controls on the page
    Return SaveViewState_Base()

  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
    ' Call PreRender base class implementation
    Page_PreRender_Base(sender, e)

  End Sub

  Public Overrides Sub SaveData()


    Me.SaveData_Base()

  End Sub

  Public Overrides Sub SetControl(ByVal control As String)
    SetControl_Base(control)      
  End Sub

  ''' <summary>
  ''' Errors from `PreInit_Base`, which selects the display language, are caught and dropped here,
  ''' so the page still proceeds to `Init`.
  ''' </summary>
  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
    Try
      Me.PreInit_Base()
    Catch exp As Exception
    End Try
  End Sub

#Region "Begin WebMethod"
  ''' <summary>
  ''' Page method called from client script to show one field's text in a popup. The work is done by
  ''' `GetRecordFieldValue_Base`.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, _
  ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
    , ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist _
      , popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function
  ''' <summary>
  ''' Page method called from client script to show an image field in a popup. The markup is built
  ''' by `GetImage_Base`.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String _
                                , ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function
#End Region ' End WebMethod


#End Region 'End of Shared Code

#Region "Begin User Code"
#End Region 'End of User Code

#Region "Event Handlers"


  ''' <summary>
  ''' Runs the inherited pre-render before `Base_RegisterPostback`, which has an empty body here.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(
              ByVal sender As Object,
              ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub


  Public Sub SaveButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)
    Me.SaveButton_Click_Base(sender, args)
  End Sub

#Region "Begin User Code"
#End Region 'End of User Code

#End Region 'End of Event Handlers

#Region "Supporting Methods"

    Public Sub SetEmploymentHistoryRecordControl()
      SetEmploymentHistoryRecordControl_Base()
    End Sub


  Public Sub SetSaveButton()
    SetSaveButton_Base()
  End Sub


#Region "Begin User Code"
#End Region 'End of User Code

#End Region 'End of Supporting Methods

#Region "Base Page Methods"

  ''' <summary>
  ''' Runs on `Init`, before `Page_Load`. The `Click` handler must be attached here so the postback
  ''' event is raised for the save button.
  ''' </summary>
  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    ' Register the event handlers.
    AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

    ' Clears session-held control values left from an earlier visit before this request loads
    ' anything.
    Me.ClearControlsFromSession()

    ' Marks geolocation as disabled in the session using the XML error form, so location-aware
    ' code reads an error rather than a position.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    ' Adds a header script that turns `window.alert` into a no-op only when the page runs inside a
    ' frame whose id contains `Infiniteframe`. `Page_Load` removes the script again when no server
    ' control of that name exists.
    Dim scriptTag As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    scriptTag.Attributes.Add("type", "text/javascript")
    scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    scriptTag.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptTag)
  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' `FindControlRecursively` searches for a server control named `Infiniteframe`. When none is
    ' found, the `InfiScript` tag added during `Init` is taken out of the header.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim scriptControl As Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(scriptControl)
    End If

    ' Check if user has access to this page.
    Me.Authorize("")

    If Not Me.IsPostBack Then
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Loads data on the first request and on the two named postback event targets. Ordinary
    ' postbacks keep their view state instead, so posted edits are not overwritten before
    ' `SaveButton_Click` runs.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    Me.Page.Title = ExpandResourceValue("{Title:Edit} Employment History")

    If Not Me.IsPostBack Then
      ' Registered once, on the first request, under the key `PopupScript`. On later postbacks
      ' view state keeps the page as it is.
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
  End Sub

  ''' <summary>
  ''' Returns a seven-slot array for the client popup in the order title, close text, HTML-encoded
  ''' field content, persist, width, height, scrollbar. Note that width comes before height, the
  ''' reverse of the parameter order.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, _
  ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean _
    , ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    ' The client sends the record id URL-encoded, so it is decoded before lookup. A `Nothing` id
    ' is passed through unchanged.
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If

    ' Unless security is disabled in configuration, an empty user status means no signed-in user,
    ' and the call fails with `UnauthorizedAccessException` before any data is read.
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

  ''' <summary>
  ''' Builds an `IMG` tag whose source is `ExportFieldValue.aspx`, with table, field and record as
  ''' query values. Each value and the alt text are attribute-encoded, and the query separators are
  ''' written as `&amp;amp;` because they sit inside HTML. No user check is made here.
  ''' </summary>
  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String _
                                , ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Dim content As String
    Dim values As Object()

    content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&amp;Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&amp;Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"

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
  ''' Refreshes one control chosen by name. Only `EmploymentHistoryRecordControl` is recognized; any
  ''' other name does nothing.
  ''' </summary>
  Public Sub SetControl_Base(ByVal control As String)
    Select Case control
      Case "EmploymentHistoryRecordControl"
        SetEmploymentHistoryRecordControl()
    End Select
  End Sub

  Public Sub SaveData_Base()
    Me.EmploymentHistoryRecordControl.SaveData()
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

  ''' <summary>
  ''' Called from `Page_PreInit`, so the selected language is set before controls are built and
  ''' resources are read.
  ''' </summary>
  Public Sub PreInit_Base()
    Me.GetSelectedLanguage()
  End Sub

  Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' When the decrypted `RedirectStyle` URL parameter is `Popup`, a startup script builds the
    ' popup header on the client.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
  End Sub

  Public Sub LoadData_Base()
    Try
      ' This test must match the one in `Finally`, so that a transaction is ended only when one
      ' was started. It also matches the condition `Page_Load` uses before calling `LoadData`.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      ' Binds the page first, then loads and binds the record control, then sets the save button's
      ' client behaviour.
      Me.DataBind()

      SetEmploymentHistoryRecordControl()
      SetSaveButton()

      If Me.Master IsNot Nothing Then
        ' Highlights `EmploymentHistoryMenuItem` in the master page's `_MenuV` menu when the
        ' master page has one.
        Dim menuComponent As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
        If menuComponent IsNot Nothing Then
          menuComponent.HiliteSettings = "EmploymentHistoryMenuItem"
        End If
      End If

    Catch ex As Exception
      ' An error has occured so display an error message.
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Copies any caller variables into a new evaluator and evaluates against the given record with
  ''' this page as calling control. A `Nothing` result becomes an empty string.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
              ByVal format As String, _
              ByVal variables As IDictionary(Of String, Object), _
              ByVal includeDS As Boolean) As String

    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    ' Add variables for formula evaluation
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

    ' The format is applied only when a format is given and the formula does not already call
    ' `Format(`. For example, format `C` with formula `Salary` is formatted, while `Format(Salary,
    ' "C")` is returned as its own `ToString`.
    If Not String.IsNullOrEmpty(format) Then
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return Global.JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
      End If
    End If

    Return resultObj.ToString()
  End Function

  ''' <summary>
  ''' The overloads below fill missing arguments with `Nothing` and pass `includeDS` as `True`
  ''' unless the caller gives it.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String, _
              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
              ByVal format As String, _
              ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  Private Function EvaluateFormula(ByVal formula As String, _
              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  ''' <summary>
  ''' A hidden record control is skipped entirely. A visible one loads its record, then binds
  ''' through the base control type.
  ''' </summary>
  Public Sub SetEmploymentHistoryRecordControl_Base()
    If EmploymentHistoryRecordControl.Visible Then
      EmploymentHistoryRecordControl.LoadData()
      CType(EmploymentHistoryRecordControl, Global.JobApplicationSystem.UI.Controls.Edit_EmploymentHistory_Mobile.BaseEmploymentHistoryRecordControl).DataBind()
    End If
  End Sub

  Public Sub SetSaveButton_Base()
    ' Client `onclick` calls `SubmitHRefOnce` with the localized `Txt:SaveRecord` text, which the
    ' name indicates guards against a second submit.
    Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
  End Sub

  ''' <summary>
  ''' Saves inside a transaction, then chooses how to leave: by default it redirects back, but a
  ''' caller-supplied `Target` or an error keeps the user on the page.
  ''' </summary>
  Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
    Dim shouldRedirect As Boolean = True
    Dim target As String = ""

    Try
      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction()

      ' On a browser refresh of an earlier post the save is skipped, so the same data is not
      ' written twice. The transaction is still committed.
      If Not Me.IsPageRefresh Then
        Me.EmploymentHistoryRecordControl.SaveData()
      End If

      Me.CommitTransaction(sender)

      Dim displayFieldName As String
      Dim indexField As String = ""
      Dim formulaText As String = ""
      displayFieldName = ""
      Dim recordId As String
      Dim displayValue As String = ""
      recordId = ""

      ' `Target`, `IndexField`, `Formula` and `DFKA` are read decrypted, but only when the raw
      ' request value is present. Otherwise each stays an empty string.
      If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
        target = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
        indexField = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
        formulaText = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
        displayFieldName = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
      End If

      ' With both a target and an index field, the new record's id is the value of the index
      ' column. The display text comes from the formula if one is given, else from the `DFKA`
      ' column, else it is the id itself.
      If target <> "" AndAlso indexField <> "" Then
        If Me.EmploymentHistoryRecordControl IsNot Nothing AndAlso Me.EmploymentHistoryRecordControl.DataSource IsNot Nothing Then
          recordId = CType(Me.EmploymentHistoryRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.EmploymentHistoryRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(indexField)).ToString()
          If formulaText <> "" Then
            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
            ' The record is also exposed to the formula as a variable named after the table's code
            ' name.
            variables.Add(CType(CType(Me.EmploymentHistoryRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.TableCodeName, Me.EmploymentHistoryRecordControl.DataSource)
            displayValue = EvaluateFormula(formulaText, CType(Me.EmploymentHistoryRecordControl.DataSource, BaseRecord), Nothing, variables)
          ElseIf displayFieldName = "" Then
            displayValue = recordId
          Else
            displayValue = CType(Me.EmploymentHistoryRecordControl.DataSource, PrimaryKeyRecord).GetValue(CType(CType(Me.EmploymentHistoryRecordControl.DataSource, PrimaryKeyRecord).TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
          End If
        End If
        If displayValue Is Nothing Then
          displayValue = recordId
        End If
        ' Registers a client script that hands the id and display text back to `target`; the page
        ' then stays put instead of redirecting. With only a target set, the script is registered
        ' with `Nothing` for both values.
        BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, recordId, displayValue)
        shouldRedirect = False
      ElseIf target <> "" Then
        BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
        shouldRedirect = False
      End If

    Catch ex As Exception
      ' Upon error, rollback the transaction
      Me.RollBackTransaction(sender)
      shouldRedirect = False
      Me.ErrorOnPage = True

      ' Report the error message to the end user
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' The transaction is always ended, whether the save committed, rolled back or threw.
      DbUtils.EndTransaction()
    End Try

    If shouldRedirect Then
      ' Setting `ShouldSaveControlsToSession` before redirecting keeps the control values in the
      ' session for the page being returned to.
      Me.ShouldSaveControlsToSession = True
      Me.RedirectBack()
    End If
  End Sub

#End Region 'End of Base Page Methods

#Region "Begin User Code"

#End Region 'End of User Code

End Class


Namespace Controls.Edit_EmploymentHistory_Mobile

  ''' <summary>
  ''' Concrete record control the page uses for the edit form. All of its loading, binding and
  ''' saving comes from `BaseEmploymentHistoryRecordControl`.
  ''' </summary>
  Public Class EmploymentHistoryRecordControl
    Inherits BaseEmploymentHistoryRecordControl

    Public Sub New()
    End Sub
    
End Class


#Region "Begin User Code"


#End Region 'End of User Code

End Namespace
