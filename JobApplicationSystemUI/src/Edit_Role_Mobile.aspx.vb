#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports BaseClasses.Resources.BaseApplicationResources

#End Region

''' <summary>
'''  This class is the "Page" class for the Edit_Role_Mobile.aspx page.
''' </summary>
''' <remarks>
'''  The Edit_Role_Mobile aspx page is used to edit a record in the Role table.
'''  
''' </remarks>
  
Public Class Edit_Role_Mobile
        Inherits BaseApplicationPage
        

    #Region "Public Properties"
  ''' <summary>
  ''' Points at the private five-argument EvaluateFormula, so code holding this delegate evaluates
  ''' formulas with this page as the calling control.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
     
    ''' <summary>
    ''' Relies on SetFocusOnLoad from the base page to choose the control that gets focus when the
    ''' page loads.
    ''' </summary>
    Public Sub SetPageFocus()
      Me.SetFocusOnLoad()
    End Sub


    ''' <summary>
    ''' Page_Load calls this on the first request and on the two special postback targets; it
    ''' forwards to LoadData_Base, which binds the page and the record control inside a transaction.
    ''' </summary>
    Public Sub LoadData()
      Me.LoadData_Base()
    End Sub

    ''' <summary>
    ''' The includeDS flag is passed through unchanged; EvaluateFormula_Base does the actual work.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on Init, so the Save click handler and the header script are in place before Load and
    ''' before postback events are raised.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(sender As Object, e As System.EventArgs) Handles MyBase.Init
      Me.Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    ''' <summary>
    ''' Each override below forwards to its _Base method, which in turn calls the MyBase
    ''' implementation, so session and view-state behaviour stays that of the base page.
    ''' </summary>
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

    Public Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
      Me.Page_PreRender_Base(sender, e)
    End Sub

    ''' <summary>
    ''' Saving is delegated to the record control through SaveData_Base.
    ''' </summary>
    Public Overrides Sub SaveData()
      Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' Given a control name, re-runs that control's loading; unknown names do nothing.
    ''' </summary>
    Public Overrides Sub SetControl(ByVal control As String)
      Me.SetControl_Base(control)
    End Sub
    
    ''' <summary>
    ''' The selected language is applied in PreInit, before controls are built; any exception from
    ''' it is caught here and page processing continues.
    ''' </summary>
    Public Sub Page_PreInit(sender As Object, e As System.EventArgs) Handles MyBase.PreInit
      Try
        Me.PreInit_Base()
      Catch exc As Exception
      End Try
    End Sub
    
    
  ''' <summary>
  ''' Page method callable from client script; it only forwards to GetRecordFieldValue_Base.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, _
                                   ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function
    ''' <summary>
    ''' Page method callable from client script; it only forwards to GetImage_Base, which builds an
    ''' image tag rather than reading the field.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
                        ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

    ''' <summary>
    ''' Runs the base PreRender first, then Base_RegisterPostback.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
      MyBase.BasePage_PreRender(sender, e)
      Base_RegisterPostback()
    End Sub

    ''' <summary>
    '''  Page Event Handler for the Load event.
    ''' </summary>
    ''' <param name="sender">The Page object</param>
    ''' <param name="e">The arguments for this event</param>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      
      ' The "InfiScript" block added during Init is removed again from the header when the page
      ' has no control named "Infiniteframe".
      If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
        Dim control As System.Web.UI.Control = FindControlRecursively("InfiScript")
        Me.Page.Header.Controls.Remove(control)
      End If
        ' Authorization runs on every request, including postbacks, before any data is loaded.
        Me.Authorize("")
      
      ' Set only on the first request; the validation summary keeps the text across postbacks in
      ' its view state.
      If Not Me.IsPostBack Then
        Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem") ' Localize the summary error message
      End If
      ' Data is reloaded on the first request, and also on postbacks whose __EVENTTARGET is
      ' "ChildWindowPostBack" or "isd_geo_location"; ordinary postbacks such as a Save click keep
      ' the posted values instead.
      If Not Me.IsPostBack OrElse _
         Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse _
         Me.Request("__EVENTTARGET") = "isd_geo_location" Then
      Me.LoadData()
      End If

      
      ' ExpandResourceValue resolves the {Title:Edit} token, and " Role" is appended to the
      ' result.
      Me.Page.Title = Me.ExpandResourceValue("{Title:Edit} Role")
      
      ' The popup script is registered only on the first request, not on postbacks.
      If (Not IsPostBack) Then
       Call System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If  
    End Sub
    
    
     ''' <summary>
     ''' Returns the data for a field popup as an array: title, close text, HTML-encoded value,
     ''' persist, width, height, scroll flag. Width comes before height, unlike the parameter order.
     ''' </summary>
     Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, _
                                   ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    Dim results As String
    ' The client sends the record id URL-encoded, so it is decoded before lookup; a Nothing id is
    ' passed on as is.
    If Not IsNothing(recordID) Then
      recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    ' When security is enabled and GetUserStatus returns an empty string, the call is refused with
    ' UnauthorizedAccessException before any data is read.
    If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
    results = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
    ' The raw field value is encoded for HTML display before the client script puts it into the
    ' popup.
    results = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(results)
    Return New Object() {title, closeBtnText, results, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
  End Function
      
    ''' <summary>
    ''' Unlike GetRecordFieldValue_Base, no data is read and no user check is made; the image is
    ''' fetched later by the browser from ExportFieldValue.aspx.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, _
                             ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    ' Each value placed in the tag is HTML-attribute encoded; for example, table "Role", column
    ' "Logo", record "5" yields src
    ' ="../Shared/ExportFieldValue.aspx?Table=Role&Field=Logo&Record=5".
    Dim result As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"
    ' The array has eight elements, ending with Nothing, one more than GetRecordFieldValue_Base
    ' returns; the width/height order is the same.
    Return New Object() {title, closeBtnText, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function

    Public Sub SetControl_Base(ByVal control As String)
      
            
        ' Only "RoleRecordControl" is recognised; it reloads and rebinds that control through
        ' SetRoleRecordControl.
        Select Case control
        
          Case "RoleRecordControl"
            Me.SetRoleRecordControl() 
     
          Case Else
            Return

        End Select  
    
    End Sub 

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

    ''' <summary>
    ''' Chooses the page language from the user's selection; PreInit calls it so that resources load
    ''' in that language.
    ''' </summary>
    Public Sub PreInit_Base()
      Me.GetSelectedLanguage()
    End Sub

    ''' <summary>
    ''' On every PreRender, if the decrypted RedirectStyle URL parameter is "Popup", a startup
    ''' script adds the popup header.
    ''' </summary>
    Public Sub Page_PreRender_Base(sender As Object, e As System.EventArgs)
      If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
      End If
    End Sub

    ''' <summary>
    ''' Binds the page, loads the record control, sets up the Save button and highlights the menu
    ''' item; errors are shown to the user as an alert rather than thrown.
    ''' </summary>
    Public Sub LoadData_Base()
      Try
        ' Same condition as in Page_Load; the identical test in Finally ensures a transaction is
        ' ended only when one was started here.
        If Not Me.IsPostBack OrElse _
           Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse _
           Me.Request("__EVENTTARGET") = "isd_geo_location" Then
          BaseClasses.Utils.DbUtils.StartTransaction()
        End If

        ' DataBind runs before the record control loads, so that control is bound again by
        ' SetRoleRecordControl afterwards.
        Me.DataBind()

        Me.SetRoleRecordControl()
        Me.SetSaveButton()

        ' The menu is looked up only when a master page exists; a missing "_MenuV" control is
        ' skipped. A control that is not an IMenuComponent makes CType throw, and the Catch below
        ' reports it.
        Dim pageMaster As System.Web.UI.MasterPage = Me.Master
        If pageMaster IsNot Nothing Then
          Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
          If menuComponent IsNot Nothing Then
            menuComponent.HiliteSettings = "RoleMenuItem"
          End If
        End If

      Catch ex As Exception
        ' Any failure, for example while loading the record, becomes a JavaScript alert; Finally
        ' still ends the transaction.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

      Finally
        If Not Me.IsPostBack OrElse _
           Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse _
           Me.Request("__EVENTTARGET") = "isd_geo_location" Then
          BaseClasses.Utils.DbUtils.EndTransaction()
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Copies the caller's variables into a new FormulaEvaluator, evaluates with this page and the
    ''' given record as context, and returns "" when the result is Nothing.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Dim e As FormulaEvaluator = New FormulaEvaluator(Nothing)
      Dim resultObj As Object

      ' A Nothing dictionary means no extra variables; a key that is added twice would raise an
      ' error from Add.
      If variables IsNot Nothing Then
        For Each pair As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(pair.Key, pair.Value)
        Next
      End If

      e.CallingControl = Me
      e.DataSource = dataSourceForEvaluate

      resultObj = e.Evaluate(formula)
      If resultObj Is Nothing Then
        Return ""
      End If

      ' The format is applied only when the formula has no Format( call of its own. Example:
      ' formula "=Salary" with format "C" goes through BaseFormulaUtilsGEN.Format, while
      ' "=Format(Salary, ""C"")" with the same format returns the result's ToString.
      If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        Return BaseFormulaUtilsGEN.Format(resultObj, format)
      Else
        Return resultObj.ToString()
      End If
    End Function

    ''' <summary>
    ''' This overload and the three below fill the missing arguments with Nothing, and fill
    ''' includeDS with True unless it is given.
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

    ''' <summary>
    ''' A hidden record control is neither loaded nor bound, so it keeps no data for this request.
    ''' </summary>
    Public Sub SetRoleRecordControl_Base()
      If Me.RoleRecordControl.Visible Then
        Me.RoleRecordControl.LoadData()
        Me.RoleRecordControl.DataBind()
      End If
    End Sub

    ''' <summary>
    ''' The click handler calls SubmitHRefOnce with the localized "Txt:SaveRecord" text, placed
    ''' inside double quotes in the script.
    ''' </summary>
    Public Sub SetSaveButton_Base()
      Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
    End Sub

    ''' <summary>
    ''' Saves inside a transaction, then either tells the opener about the new record through script
    ''' or redirects back; any failure rolls back and keeps the user on the page.
    ''' </summary>
    Public Sub SaveButton_Click_Base(sender As Object, args As System.Web.UI.ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim target As String = ""

      Try
        BaseClasses.Utils.DbUtils.StartTransaction()

        ' A post detected as a page refresh is not saved again, but the transaction is still
        ' committed and the redirect logic still runs.
        If Not Me.IsPageRefresh Then
          Me.RoleRecordControl.SaveData()
        End If

        ' The commit happens before the URL parameters are read, so a failure in the lookup code
        ' below still reaches the Catch and rolls back.
        Me.CommitTransaction(sender)

        Dim field As String = ""
        Dim formula As String = ""
        Dim displayFieldName As String = ""
        Dim value As String = ""
        Dim id As String = ""

        ' Each parameter is decrypted only when its raw query value is non-empty; otherwise it
        ' stays "".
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

        ' With a Target and an IndexField set, the id comes from the column named by IndexField.
        ' The shown value is the Formula result when one is set, else the id when DFKA is empty,
        ' else the DFKA column. Example: IndexField "RoleID", no Formula, no DFKA gives value =
        ' id.
        If target <> "" AndAlso field <> "" Then
          If Me.RoleRecordControl IsNot Nothing AndAlso Me.RoleRecordControl.DataSource IsNot Nothing Then
            id = Me.RoleRecordControl.DataSource.GetValue(Me.RoleRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(field)).ToString()
            If formula <> "" Then
              Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
              ' The record is exposed to the formula under its table code name, as well as being
              ' passed as the data source.
              variables.Add(Me.RoleRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.RoleRecordControl.DataSource)
              value = EvaluateFormula(formula, Me.RoleRecordControl.DataSource, Nothing, variables)
            ElseIf displayFieldName = "" Then
              value = id
            Else
              value = Me.RoleRecordControl.DataSource.GetValue(Me.RoleRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
            End If
          End If
          ' If value is Nothing, the id is used as the display text.
          If value Is Nothing Then
            value = id
          End If
          ' The add-button script passes id and value back to the target; no redirect follows.
          BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
          shouldRedirect = False
        ElseIf target <> "" Then
          ' A Target without an IndexField still gets the script, with no id and no value.
          BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
          shouldRedirect = False
        End If

      Catch ex As Exception
        ' The rollback, the error flag and the alert replace the redirect, so the user stays on
        ' the page with the entered values.
        Me.RollBackTransaction(sender)
        shouldRedirect = False
        Me.ErrorOnPage = True
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

      Finally
        ' Runs on success and on failure, pairing with StartTransaction at the top of the Try.
        BaseClasses.Utils.DbUtils.EndTransaction()
      End Try

      ' The controls are saved to session before RedirectBack, as ShouldSaveControlsToSession
      ' asks.
      If shouldRedirect Then
        Me.ShouldSaveControlsToSession = True
        Me.RedirectBack()
      End If
    End Sub
    
    Private Sub Base_RegisterPostback()
       
    End Sub
    
    
    Protected Sub Page_InitializeEventHandlers_Base(sender As Object, e As System.EventArgs)
       ' The form's Enctype is overridden only when this page defines one.
       If Not String.IsNullOrEmpty(Me.Enctype) Then
        Me.Page.Form.Enctype = Me.Enctype
       End If
       
      AddHandler Me.SaveButton.Click, AddressOf Me.SaveButton_Click
      
         ' Runs on every Init, postbacks included, through the override that reaches
         ' MyBase.ClearControlsFromSession.
         Me.ClearControlsFromSession()
      
      
    ' The session entry uses the same key, "isd_geo_location", that Page_Load checks as a postback
    ' event target; here it holds a location element carrying the LOCATION_ERROR_DISABLED error.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location>" & "<error>LOCATION_ERROR_DISABLED</error>" & "" & "</location>"
    
    ' The script replaces window.alert with an empty function only when the page runs inside a
    ' frame whose id contains "Infiniteframe"; anywhere else alerts still appear.
    Dim inficontrol As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
    inficontrol.Attributes.Add("type", "text/javascript")
    inficontrol.InnerHtml = "var iframeName = """";var bolea = ""False"";" & _
      "if(window.frameElement != null){iframeName =window.frameElement.id;}" & _
          "if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}" & _
    "if (bolea == ""False"") {window.alert = function() {};}"
    ' Page_Load finds the script by this ID and removes it when the page has no "Infiniteframe"
    ' control, so Init must add it before Load runs.
    inficontrol.ID = "InfiScript"
    Me.Page.Header.Controls.Add(inficontrol)
  
    End Sub

    
    Public WithEvents CancelButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents PageTitle As Global.System.Web.UI.WebControls.Literal
    
    Public WithEvents RoleNameLabel As Global.System.Web.UI.WebControls.Literal
    
    ''' <summary>
    ''' The record control behind every load, bind and save on this page; its DataSource supplies
    ''' the values read after a save.
    ''' </summary>
    Public WithEvents RoleRecordControl As Global.JobApplicationSystem.UI.Controls.Edit_Role_Mobile.RoleRecordControl
    
    Public WithEvents SaveButton As Global.System.Web.UI.WebControls.ImageButton
    
    Public WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    
    
    #End Region

    
    ''' <summary>
    ''' Wired up in Page_InitializeEventHandlers_Base and forwards to SaveButton_Click_Base.
    ''' </summary>
    Public Sub SaveButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)

        Me.SaveButton_Click_Base(sender, args)

    End Sub
    ''' <summary>
    ''' Called by LoadData_Base and by SetControl for "RoleRecordControl".
    ''' </summary>
    Public Sub SetRoleRecordControl()

        Me.SetRoleRecordControl_Base()

    End Sub
    ''' <summary>
    ''' Called from LoadData_Base, so the click script is set again on each load.
    ''' </summary>
    Public Sub SetSaveButton()

        Me.SetSaveButton_Base()

    End Sub
End Class
  
