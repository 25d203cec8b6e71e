#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI    
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports JobApplicationSystem.UI.Controls.Add_Role_Mobile
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region


  
Partial Public Class Add_Role_Mobile
  Inherits BaseApplicationPage

#Region "ClientScript Functions"

   Public Sub SetPageFocus()

      SetFocusOnLoad()

    End Sub
	
#End Region

	
#Region "Declarations"


#End Region
    
#Region "Methods"

	
  ''' <summary>
  ''' Page_Load calls this on the first request and on the ChildWindowPostBack and isd_geo_location
  ''' postbacks. The base version opens and closes a transaction around the binding.
  ''' </summary>
  Public Sub LoadData()
  
    Call LoadData_Base()
    
  End Sub

  'The inner workings of this method rely on base class versions
  'which you'll override to define your formula evaluation behaviors.
  
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula 
  
  ''' <summary>
  ''' Target of EvaluateFormulaDelegate. The public EvaluateFormula overloads below route through
  ''' this five-argument form to EvaluateFormula_Base.
  ''' </summary>
  Private Function EvaluateFormula(formula As String,dataSourceForEvaluate as BaseClasses.Data.BaseRecord,format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) as String 

    Return EvaluateFormula_Base(formula,dataSourceForEvaluate,format, variables, includeDS)

  End Function
  

  ''' <summary>
  ''' Bound to Init, so the save-button handler and the frame script exist before Load runs.
  ''' </summary>
  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
  
  	Call Page_InitializeEventHandlers_Base(sender, e)
	
  End Sub

  Protected Overrides Sub SaveControlsToSession()
  
     Call SaveControlsToSession_Base()

  End Sub

  Protected Overrides Sub ClearControlsFromSession()

	Call ClearControlsFromSession_Base()
	
  End Sub
  
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
 
    LoadViewState_Base(savedState)
    
  End Sub
  
  Protected Overrides Function SaveViewState() As Object
  
    Return SaveViewState_Base()
    
  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

	Call Page_PreRender_Base(sender, e)
	
  End Sub
  
  Public Overrides Sub SaveData()
  
    Call SaveData_Base()

  End Sub

  Public Overrides Sub SetControl(control As String)
    
    Call SetControl_Base(control)

  End Sub

  ''' <summary>
  ''' Runs at PreInit so the selected language is resolved before controls are created and resources
  ''' are read.
  ''' </summary>
  Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

    Try
      Call PreInit_Base()
    Catch ex As Exception

    End Try
  End Sub
  
	   ''' <summary>
	   ''' Page method called from client script. It returns the popup settings plus the field's
	   ''' HTML-encoded content as an array.
	   ''' </summary>
	   <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
  
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, 	fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    
  End Function
	
	<System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
  
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    
  End Function

  ''' <summary>
  ''' Calls the inherited handler first, then this page's postback registration hook.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    
    Call Base_RegisterPostback()
    
  End Sub
  
  ''' <summary>
  ''' Attached to SaveButton.Click in Page_InitializeEventHandlers_Base rather than through a
  ''' Handles clause.
  ''' </summary>
  Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
  
    Call SaveButton_Click_Base(sender, args)
   
  End Sub
  
  Public Sub SetRoleRecordControl()

    Call SetRoleRecordControl_Base()
    
  End Sub
  Public Sub SetSaveButton()

    Call SetSaveButton_Base()
    
  End Sub
  


#End Region

#Region "Base Methods"

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

    ' Copies the page's Enctype onto the form only when one is set; otherwise the form keeps its
    ' default encoding.
    If Not String.IsNullOrEmpty(Me.Enctype) Then
      Me.Page.Form.Enctype = Me.Enctype
    End If

    ' Wiring the handler at Init means the click event is raised on the postback that carries it.
    AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

    ' Delegates to the base class's session clearing on every Init, before any control loads data.
    Me.ClearControlsFromSession()

    ' Seeds the session location value with an error payload saying location is disabled; a
    ' postback whose target is isd_geo_location makes Page_Load reload the data.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    ' The injected script reads the id of the enclosing frame. When the page sits in a frame whose
    ' id contains "Infiniteframe", window.alert is replaced with an empty function, so alerts are
    ' silenced there. Page_Load removes this tag again when no Infiniteframe control is found.
    Dim scriptTag As New HtmlGenericControl("script")
    scriptTag.Attributes.Add("type", "text/javascript")
    scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    scriptTag.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptTag)

  End Sub

  Private Sub Base_RegisterPostback()

  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' Drops the InfiScript tag added at Init unless a control named Infiniteframe exists in the
    ' page tree.
    If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
      Dim scriptControl As Control = Me.FindControlRecursively("InfiScript")
      Me.Page.Header.Controls.Remove(scriptControl)
    End If

    ' The authorization check runs before any data loading.
    Me.Authorize("")

    If Not Me.IsPostBack Then
      ' The header text is set only on the first request; view state keeps it on postbacks.
      Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Data is bound on the first request and when a child window or the geolocation script posts
    ' back. Ordinary postbacks keep control values from view state, so user edits survive.
    If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
    End If

    ' ExpandResourceValue resolves the {Title:Add} token into text before it joins " Role".
    Me.Page.Title = ExpandResourceValue("{Title:Add} Role")

    If Not Me.IsPostBack Then
      ' Runs the client function openPopupPage with 'QPageSize' once, on first load.
      ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If

  End Sub

  ''' <summary>
  ''' Decodes the URL-encoded record id first. When security is on and no user status is found, the
  ''' call is refused with UnauthorizedAccessException. The field text is then HTML-encoded so it
  ''' displays as text in the popup.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

    ' Slot order read by the client popup: 0 title, 1 close text, 2 content, 3 persist, 4 width, 5
    ' height, 6 scroll bar. Width comes before height even though the parameters list height
    ' first.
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

  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    ' Builds an IMG tag whose src points at ExportFieldValue.aspx, with the table, field and
    ' record in the query string. The title and the whole URL are attribute-encoded.
    Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"

    ' Same slot order as GetRecordFieldValue_Base, with content holding the IMG markup.
    Dim values(7) As Object
    values(0) = title
    values(1) = closeBtnText
    values(2) = content
    values(3) = persist
    values(4) = popupWindowWidth
    values(5) = popupWindowHeight
    values(6) = popupWindowScrollBar
    Return values

  End Function

  Public Sub SetControl_Base(control As String)

    ' Only "RoleRecordControl" is recognised; any other name does nothing.
    Select Case control
      Case "RoleRecordControl"
        SetRoleRecordControl()
    End Select

  End Sub

  ''' <summary>
  ''' Saves through the record control without opening its own transaction; SaveButton_Click_Base
  ''' wraps its save in one.
  ''' </summary>
  Public Sub SaveData_Base()

    Me.RoleRecordControl.SaveData()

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

    ' The header script is registered only when the decrypted RedirectStyle URL parameter is
    ' Popup.
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
      ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If

  End Sub

  Public Sub LoadData_Base()

    Try
      ' Opens a transaction under the same condition Page_Load uses to call LoadData. The Finally
      ' block repeats the test so the start and end stay paired.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        BaseClasses.Utils.DbUtils.StartTransaction()
      End If

      ' The page binds first, then the record control loads and binds its own data, then the save
      ' button gets its click script.
      Me.DataBind()

      SetRoleRecordControl()
      SetSaveButton()

      Dim pageMaster As MasterPage = Me.Master
      If Not pageMaster Is Nothing Then
        ' Highlights the Role entry in the master page's _MenuV menu when both the master and the
        ' menu are present.
        Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If Not menuComponent Is Nothing Then
          menuComponent.HiliteSettings = "RoleMenuItem"
        End If
      End If

    Catch ex As Exception
      ' Load failures are shown to the user as a JavaScript alert carrying the exception message,
      ' not as an error page.
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        BaseClasses.Utils.DbUtils.EndTransaction()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Copies the caller's variables into a fresh evaluator, sets this page as the calling control
  ''' and the record as the data source, then evaluates.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    Dim resultObj As Object

    If Not variables Is Nothing Then
      For Each kvp As KeyValuePair(Of String, Object) In variables
        evaluator.Variables.Add(kvp.Key, kvp.Value)
      Next
    End If

    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate

    resultObj = evaluator.Evaluate(formula)

    ' A null result becomes an empty string, so callers receive no Nothing from this path.
    If resultObj Is Nothing Then
      Return ""
    End If

    ' Format is applied only when the formula does not format itself. With format "c" and formula
    ' "=Salary", the result goes through BaseFormulaUtilsGEN.Format. With "=Format(Salary, ...)",
    ' the evaluated result's ToString is returned and format is ignored.
    If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return BaseFormulaUtilsGEN.Format(resultObj, format)
    End If

    Return resultObj.ToString()

  End Function

  ''' <summary>
  ''' The convenience overloads fill omitted arguments with Nothing and pass includeDS as True,
  ''' except the Boolean overload, which forwards its own value.
  ''' </summary>
  Public Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, ByVal variables As IDictionary(Of String, Object)) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)

  End Function

  Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)

  End Function

  Public Function EvaluateFormula(formula As String, ByVal includeDS As Boolean) As String

    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)

  End Function

  Public Function EvaluateFormula(formula As String) As String

    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)

  End Function

  Public Sub SetRoleRecordControl_Base()

    ' A hidden record control is neither loaded nor bound.
    If Me.RoleRecordControl.Visible Then
      Me.RoleRecordControl.LoadData()
      Me.RoleRecordControl.DataBind()
    End If

  End Sub

  Public Sub SetSaveButton_Base()

    ' The client click handler passes the localized Txt:SaveRecord text to SubmitHRefOnce.
    Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")

  End Sub

  Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

    ' Redirecting back is the default outcome. It is cancelled when a Target script is registered
    ' or when the save fails.
    Dim shouldRedirect As Boolean = True
    Dim target As String = ""

    Try
      BaseClasses.Utils.DbUtils.StartTransaction()

      ' A browser refresh of an earlier post skips the save but still commits and runs the Target
      ' logic below.
      If Not Me.IsPageRefresh Then
        Me.RoleRecordControl.SaveData()
      End If

      ' The commit happens before the key is read below, so id and value come from the record just
      ' saved.
      Me.CommitTransaction(sender)

      Dim displayFieldName As String
      Dim field As String = ""
      Dim formula As String = ""
      displayFieldName = ""
      Dim id As String
      Dim value As String = ""
      id = ""

      ' Each parameter is read in decrypted form only when its raw query value is present;
      ' otherwise the empty default stands.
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

      ' With both Target and IndexField given, id is the IndexField column of the saved record.
      ' Value is the Formula result if one was passed, else the DFKA column, else id itself. Both
      ' go to the opener through RegisterAddButtonScript instead of a redirect.
      If target <> "" AndAlso field <> "" Then
        If Not Me.RoleRecordControl Is Nothing AndAlso Not Me.RoleRecordControl.DataSource Is Nothing Then
          id = CType(Me.RoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.RoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(field)).ToString()
          If formula <> "" Then
            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' The formula can refer to the saved record by its table code name.
            variables.Add(CType(CType(Me.RoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.TableCodeName, Me.RoleRecordControl.DataSource)
            value = EvaluateFormula(formula, Me.RoleRecordControl.DataSource, Nothing, variables)
          ElseIf displayFieldName = "" Then
            value = id
          Else
            value = CType(Me.RoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetValue(CType(CType(Me.RoleRecordControl.DataSource, BaseClasses.Data.PrimaryKeyRecord).TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
          End If
        End If
        ' Falls back to id when no value was produced.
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
      ' Rolls back, marks the page as errored and shows the message as an alert; no redirect
      ' follows.
      Me.RollBackTransaction(sender)
      shouldRedirect = False
      Me.ErrorOnPage = True
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      ' Runs on both success and failure, so the transaction opened at the start is closed.
      BaseClasses.Utils.DbUtils.EndTransaction()
    End Try

    If shouldRedirect Then
      ' Requests that control values be kept in session before returning to the previous page.
      Me.ShouldSaveControlsToSession = True
      Me.RedirectBack()
    End If

  End Sub

#End Region


End Class
