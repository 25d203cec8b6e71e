#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports JobApplicationSystem.UI.Controls.Edit_JobOpenings_Mobile

#End Region

  
''' <summary>
''' Edit page for a JobOpenings record. Init wires the save button and adds a frame script, Load
''' authorizes the user and binds data, and a save click writes the record control, commits, and
''' then either redirects back or hands values to an opener script.
''' </summary>
Public Class Edit_JobOpenings_Mobile
        Inherits JobApplicationSystem.UI.BaseApplicationPage

    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton

    Public WithEvents DepartmentID As Global.System.Web.UI.WebControls.DropDownList

    Public WithEvents DepartmentIDLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents DescriptionLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents ExpirationDateLabel As Global.System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' The single record control that LoadData_Base binds and that SaveData_Base and
    ''' SaveButton_Click_Base write to the database.
    ''' </summary>
    Public WithEvents JobOpeningsRecordControl As Global.JobApplicationSystem.UI.Controls.Edit_JobOpenings_Mobile.JobOpeningsRecordControl

    Public WithEvents JobPosition As Global.System.Web.UI.WebControls.DropDownList

    Public WithEvents JobPositionLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents OpenDateLabel As Global.System.Web.UI.WebControls.Literal

    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal

    Public WithEvents SaveButton As Global.System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Its header text is loaded from resources on the first request only and is then kept across
    ''' postbacks by view state.
    ''' </summary>
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
  
#Region "Section 1: Do Not Modify This Section."

    Public Sub SetPageFocus()
        Me.SetFocusOnLoad()
    End Sub

    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Exposes the private five-argument EvaluateFormula as a BaseClasses delegate, so code holding
    ''' this field can evaluate formulas with this page as the calling control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on page Init, before view state is loaded, so handlers and header controls added here
    ''' exist for the rest of the lifecycle.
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
    ''' Any exception from PreInit_Base is caught and dropped, so the page continues its lifecycle
    ''' with whatever language setting was already in effect.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
            PreInit_Base()
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Page method that client script can call without a postback; see GetRecordFieldValue_Base for
    ''' the layout of the returned array.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Page method that client script can call; it returns popup settings plus an image tag rather
    ''' than the field data itself.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Runs the base pre-render first and then the local postback hook, so the hook sees controls
    ''' in their final state.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub

    Public Sub SetJobOpeningsRecordControl()
        SetJobOpeningsRecordControl_Base()
    End Sub

    Public Sub SetSaveButton()
        SetSaveButton_Base()
    End Sub


#End Region

#Region "Section 2: Modifications to this section are preserved."

    '-- Event handlers for the page are defined here
    'Page_InitializeEventHandlers Event is called by the page Init Event.
    'This event is called as soon as you enter the page. 
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Switches the form encoding only when a value is set, so the default form encoding is
        ' kept otherwise.
        If Not String.IsNullOrEmpty(Enctype) Then
            Me.Page.Form.Enctype = Enctype
        End If

        ' Wired by hand because SaveButton_Click has no Handles clause.
        AddHandler SaveButton.Click, AddressOf SaveButton_Click

        ' Session copies of controls are cleared on every Init, so state saved by an earlier
        ' request does not leak into this one.
        ClearControlsFromSession()
        ' Seeds the session with a fixed location error document, so location lookups read an
        ' error state instead of a missing value.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim ScriptAddition As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        ScriptAddition.Attributes.Add("type", "text/javascript")
        ' The script leaves alert alone at top level and in any frame whose id lacks
        ' "Infiniteframe"; only inside a frame whose id contains "Infiniteframe" does bolea stay
        ' "False", and alert is then replaced with an empty function.
        ScriptAddition.InnerHtml = "var iframeName = """";" & "var bolea = ""False"";" & "if(window.frameElement != null)" & "{iframeName =window.frameElement.id;}" & "if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}" & "if (bolea == ""False"") {window.alert = function() {};}"
        ' The fixed ID lets Page_Load find this script and remove it again.
        ScriptAddition.ID = "InfiScript"
        Me.Page.Header.Controls.Add(ScriptAddition)

    End Sub
    ''' <summary>
    ''' Has an empty body, so the call from BasePage_PreRender adds nothing after the base
    ''' pre-render.
    ''' </summary>
    Private Sub Base_RegisterPostback()
    End Sub
    'Page_Load event is called by the ASP.NET runtime after the Init event.  

    Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


      ' The frame script added during Init is kept only when the page contains a control named
      ' "Infiniteframe"; otherwise it is taken out of the header again.
      If FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim tempScript As System.Web.UI.Control = FindControlRecursively("InfiScript")
         Me.Page.Header.Controls.Remove(tempScript)
        End If

      Authorize("")

        If Not IsPostBack Then
          ' Set on the first request only, since view state carries the text on postbacks.
          Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Load data only when the page is displayed for the first time or on a postback from a child window.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' Also reloads on postbacks raised by a child window or by the location target, so
            ' their changes show up; ordinary postbacks keep their posted values instead.
            LoadData()
        End If

      'This code section formats your page title.
      ' Do not modify this piece of code
      ' If you wish to modify the page Title,do not change this code. 
      'Instead, replace the {Title:Edit} tag in
      'the SF Resouces file with the title string that you desire.
      Me.Page.Title = ExpandResourceValue("{Title:Edit} Job Openings")
      If Not (Me.IsPostBack) Then
        ' Registered only on the first request, so the popup script is not run again on each
        ' postback.
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
      End If


    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
      ' The record id arrives URL-encoded from the client, so it is decoded before the lookup; a
      ' null id is passed on unchanged.
      If Not IsNothing(recordID) Then
        recordID = HttpUtility.UrlDecode(recordID)
      End If

      ' When security is enabled, a caller whose user status is empty is refused before any data
      ' is read.
      If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
      Dim strData As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
      ' The field value is HTML-encoded because the client places it straight into popup markup.
      strData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(strData)
      ' Seven slots in a fixed order that the client reads by position: title, close text, data,
      ' persist, then width at 4 and height at 5 (the reverse of the parameter order), then the
      ' scroll bar flag.
      Dim returnValue As Object() = New Object(6) {}
      returnValue(0) = title
      returnValue(1) = closeBtnText
      returnValue(2) = strData
      returnValue(3) = persist
      returnValue(4) = popupWindowWidth
      returnValue(5) = popupWindowHeight
      returnValue(6) = popupWindowScrollBar
      Return returnValue
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

      ' Builds an img tag that loads the field through ExportFieldValue.aspx; table and column
      ' names are URL-encoded and then attribute-encoded, while the record id is only
      ' attribute-encoded.
      Dim strImage As String = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(tableName)) & "&Field=" & HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(columnName)) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"

      ' Eight slots are allocated but only 0 to 6 are filled, in the same order as
      ' GetRecordFieldValue_Base, so slot 7 stays Nothing.
      Dim returnValue As Object() = New Object(7) {}
      returnValue(0) = title
      returnValue(1) = closeBtnText
      returnValue(2) = strImage
      returnValue(3) = persist
      returnValue(4) = popupWindowWidth
      returnValue(5) = popupWindowHeight
      returnValue(6) = popupWindowScrollBar
      Return returnValue
    End Function

    ''' <summary>
    ''' Only the name "JobOpeningsRecordControl" is handled; any other name, null included, matches
    ''' no case and does nothing.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)
      Select Case control
        Case "JobOpeningsRecordControl"
          SetJobOpeningsRecordControl()

      End Select
    End Sub

    Public Sub SaveData_Base()
      Me.JobOpeningsRecordControl.SaveData()  ' Save to the database through the base table record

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
    ''' Runs at PreInit, before any controls are created, so the language selection is in place
    ''' before resources are read.
    ''' </summary>
    Public Sub PreInit_Base()
      Me.GetSelectedLanguage()

    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
      ' Add code here to execute when the page's PreRender event is called.
      ' Use this event to modify control attributes and other properties.

      If (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
      End If
    End Sub

    ''' <summary>
    ''' Binds the whole page and then the record control, so the record control's own LoadData and
    ''' DataBind run after the page-wide bind and take precedence.
    ''' </summary>
    Public Sub LoadData_Base()
      Try
        ' Uses the same condition as Page_Load, so a transaction is opened only on the requests
        ' that load data; on other postbacks the queries run without one.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' Open a transaction so the same data is used for all queries in this page load.
            DbUtils.StartTransaction()
        End If

        ' Call DataBind() on the entire page so that all record controls get bound to the database data.
        Me.DataBind()

        ' Set the data source for the JobOpeningsRecordControl and call DataBind() on it so its record controls get bound data.
        SetJobOpeningsRecordControl()

         SetSaveButton()


        ' The master page and its "_MenuV" control are both optional, so each is checked for
        ' Nothing before the menu item is highlighted.
        Dim masterPage As MasterPage = Master
        If (Not masterPage Is Nothing) Then
          Dim menu As IMenuComponent = CType(Master.FindControl("_MenuV"), IMenuComponent)
          If (Not menu Is Nothing) Then
            menu.HiliteSettings = "JobOpeningsMenuItem"
          End If
        End If

      Catch ex As Exception
        ' Load errors do not escape the page; the message is registered as a client alert and the
        ' page renders without the rest of the binding.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
      Finally
        ' Repeats the opening condition so that EndTransaction runs exactly when StartTransaction
        ' did, even after an exception.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' Close the transaction.
            DbUtils.EndTransaction()
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Copies the caller's variables into a fresh evaluator, binds it to this page and the given
    ''' record, and evaluates; a Nothing result becomes an empty string.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Dim evaluator As New FormulaEvaluator(Nothing)
      If Not variables Is Nothing Then
        Dim i As IEnumerator(Of Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
        While i.MoveNext
          evaluator.Variables.Add(i.Current.Key, i.Current.Value)
        End While
      End If

      evaluator.CallingControl = Me

      evaluator.DataSource = dataSourceForEvaluate

      Dim formulaResult As Object = evaluator.Evaluate(formula)
      If (formulaResult Is Nothing) Then
        Return ""
      End If
      ' The format is applied only when one is given and the formula does not format itself; with
      ' format "C", a formula without "Format(" is formatted, while one containing "Format(" is
      ' returned through ToString unchanged.
      If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        Return BaseFormulaUtilsGEN.Format(formulaResult, format)
      End If

      Return formulaResult.ToString()
    End Function

    ''' <summary>
    ''' Every public and private overload funnels into the five-argument EvaluateFormula, which
    ''' calls EvaluateFormula_Base; this one fixes includeDS to True.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' The only overload that lets the caller choose includeDS; the record, format and variables
    ''' are all passed as Nothing.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function


    ''' <summary>
    ''' A hidden record control is neither loaded nor bound, so its data stays whatever it held
    ''' before.
    ''' </summary>
    Public Sub SetJobOpeningsRecordControl_Base()
      If Me.JobOpeningsRecordControl.Visible Then
        Me.JobOpeningsRecordControl.LoadData()
        Me.JobOpeningsRecordControl.DataBind()
       
      End If
    End Sub

    Public Sub SetSaveButton_Base()
      ' The onclick script passes the localized "Txt:SaveRecord" text to SubmitHRefOnce before the
      ' postback.
      SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")

    End Sub

    ''' <summary>
    ''' Saves inside one transaction, then reads optional encrypted URL parameters to decide between
    ''' redirecting back and registering a script that returns values to the calling page.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim targetURL As String = ""

      Try
        ' Open a transaction so the same data is used for all updates and queries in this data change.
          DbUtils.StartTransaction()


        ' On a page refresh the save is skipped, but the commit and the target handling below
        ' still run.
        If Not (IsPageRefresh) Then


            Me.JobOpeningsRecordControl.SaveData()

        End If
        ' Commit all the changes to the database.
        Me.CommitTransaction(sender)


        Dim indexfield As String = ""
        Dim formula As String = ""
        Dim DFKA As String = ""
        Dim newValue As String = ""
        Dim oldValue As String = ""
        ' Each parameter is decrypted only when the raw request value is present; otherwise its
        ' local keeps its empty default.
        If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
          targetURL = (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("Target")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
          indexfield = (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
          formula = (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
          DFKA = (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("DFKA")
        End If

        ' With both Target and IndexField set, the opener receives the old and new values; with
        ' only Target set, it receives Nothing for both; in both cases the redirect is cancelled.
        If targetURL <> "" AndAlso indexfield <> "" Then
          If Not Me.JobOpeningsRecordControl Is Nothing AndAlso Not Me.JobOpeningsRecordControl.DataSource Is Nothing Then
            ' oldValue is the saved record's value in the column named by IndexField, matched by
            ' any of its names.
            oldValue = Me.JobOpeningsRecordControl.DataSource().GetValue(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexfield)).ToString
            If formula <> "" Then
              Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
              ' The record is exposed to the formula under its table code name, so the formula can
              ' refer to the table by that name.
              variables.Add(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.JobOpeningsRecordControl.DataSource)
              newValue = EvaluateFormula(formula, Me.JobOpeningsRecordControl.DataSource, Nothing, variables)
            Else
              ' Without a formula, newValue is the IndexField value when DFKA is empty, and
              ' otherwise the value of the column named by DFKA.
              If DFKA = "" Then
                newValue = oldValue
              Else
                newValue = Me.JobOpeningsRecordControl.DataSource().GetValue(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DFKA)).ToString
              End If
            End If
          End If
          If newValue Is Nothing Then
            newValue = oldValue
          End If
          Utils.MiscUtils.RegisterAddButtonScript(Me, targetURL, oldValue, newValue)
          shouldRedirect = False
        ElseIf targetURL <> "" Then
          Utils.MiscUtils.RegisterAddButtonScript(Me, targetURL, Nothing, Nothing)
          shouldRedirect = False
        End If

      Catch ex As Exception
        ' Rollback transaction in case of error.
        RollBackTransaction(sender)
        ' Any failure rolls back, flags the page as in error and keeps the user on the page with
        ' an alert instead of redirecting.
        shouldRedirect = False
        Me.ErrorOnPage = True

        ' Report the error message to the end user
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        ' Runs on success and failure alike, so the transaction opened at the start of the click
        ' is always closed.
        DbUtils.EndTransaction()
      End Try
      If shouldRedirect Then
        ' Controls are saved to session just before redirecting, so the page returned to can read
        ' them.
        Me.ShouldSaveControlsToSession = True
        Me.RedirectBack()
      End If

    End Sub

 

#End Region

End Class
  
