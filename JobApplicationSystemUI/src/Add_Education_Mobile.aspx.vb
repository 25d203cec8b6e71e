#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Data.SqlProvider

#End Region

#Region "Section 1: Do not modify this section."


''' <summary>
''' Runs a mobile page for adding an education record: each overridable hook forwards to a matching
''' _Base method, and one EducationRecordControl does the actual loading and saving. On Init the
''' page wires the Save button, clears session-held controls and injects a frame-detection script.
''' On Load it authorizes the user, and on the first request or on a child-window or geolocation
''' postback it loads data inside a database transaction. Saving runs in its own transaction. When a
''' Target URL parameter is present, it then registers a script that hands the saved record's key
''' back to the caller; otherwise it redirects back. Two shared web methods return popup data for a
''' record field or an image.
''' </summary>
Public Class Add_Education_Mobile
        Inherits BaseApplicationPage

      ''' <summary>
      ''' Points at the private five-argument EvaluateFormula, so code that receives this delegate
      ''' can evaluate formulas in this page's context even though that overload is not public.
      ''' </summary>
      Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
      
      Public Sub SetPageFocus()
      
         SetFocusOnLoad()
      End Sub
      
      
      Public Sub LoadData()
         LoadData_Base()
         
      End Sub

      ''' <summary>
      ''' Every other EvaluateFormula overload ends up here, and this hook in turn defers to
      ''' EvaluateFormula_Base.
      ''' </summary>
      Private Function EvaluateFormula(formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
           
         Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
      End Function


      ''- - - - - Page_InitializeEventHandlers - - - - - - - "
   

      Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            Me.Page_InitializeEventHandlers_Base(sender, e)
            
            
         End Sub
      'End of Page_InitializeEventHandlers Method
   
      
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

         Return  SaveViewState_Base()
      End Function

      Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
      
         Page_PreRender_Base(sender, e)
         
      End Sub
      
    
      Public Overrides Sub SaveData()
         
         SaveData_Base()
      End Sub
      
      
      Public Overrides Sub SetControl(ByVal control As String)
            
         SetControl_Base(control)  
      End Sub
      
      'This event fires before the session databag is built.
      
      Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
      
         ' Errors from PreInit_Base, which reads the selected language, are caught and ignored, so
         ' a failure there never stops the request.
         Try
            PreInit_Base()
         Catch ex As System.Exception
            
         End Try
      End Sub
      
      ''' <summary>
      ''' Exposed to client script as a page method; the work, including the login check, is done in
      ''' GetRecordFieldValue_Base.
      ''' </summary>
      <System.Web.Services.WebMethodAttribute()> _
      Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
         Return GetRecordFieldValue_Base(tableName,recordID,columnName,fieldName,title,closeBtnText,persist,popupWindowHeight,popupWindowWidth,popupWindowScrollBar)
      End Function

      <System.Web.Services.WebMethodAttribute()> _
      Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
         Return   GetImage_Base(tableName,recordID,columnName,title,closeBtnText,persist,popupWindowHeight,popupWindowWidth,popupWindowScrollBar)
     End Function
     
      Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, e As EventArgs)
         MyBase.BasePage_PreRender(sender,e)
         
         Base_RegisterPostback()
   
      End Sub
   
      Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
         SaveButton_Click_Base(sender, args)
      End Sub

      Public Sub SetEducationRecordControl()
      
         SetEducationRecordControl_Base()
      End Sub

      Public Sub SetSaveButton()
      
         SetSaveButton_Base()
      End Sub

      ''' <summary>
      ''' Control fields declared WithEvents so handlers can be attached to them; ASP.NET fills them
      ''' from the page's controls with matching IDs.
      ''' </summary>
      Public WithEvents ApplicationID As System.Web.UI.WebControls.DropDownList
      
      Public WithEvents ApplicationIDLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents AttendedFromLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents AttendedToLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton
      
      Public WithEvents CreditHoursCompletedLabel As System.Web.UI.WebControls.Literal
      
      ''' <summary>
      ''' Typed to the page-specific subclass declared at the end of this file; SaveData_Base,
      ''' SetEducationRecordControl_Base and the Save handler all work through it.
      ''' </summary>
      Public WithEvents EducationRecordControl As JobApplicationSystem.UI.Controls.Add_Education_Mobile.EducationRecordControl
      
      Public WithEvents GraduateLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents MajorLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents MinorLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
      
      Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton
      
      Public WithEvents SchoolLocationLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents SchoolNameLabel As System.Web.UI.WebControls.Literal
      
      Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
      
      Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
  
         ' Set Form Encoding Type
         If Not String.IsNullOrEmpty(Me.Enctype) Then
            ' The form's encoding is overridden only when the page supplies one; otherwise the
            ' markup's setting stays.
            Me.Page.Form.Enctype = Me.Enctype
         End If
         'Register event handlers for the navigation buttons at the top and bottom of the table.
         AddHandler SaveButton.Click, AddressOf SaveButton_Click
   
         ' The Save button was wired just above with AddHandler rather than a Handles clause, so
         ' SaveButton_Click runs once per click. Session-held controls are cleared here on every
         ' Init, postbacks included.
         Me.ClearControlsFromSession()
         
         'For location
         HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
         
         Dim infiScript As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
         infiScript.Attributes.Add("type", "text/javascript")
            
         ' The session entry set just before is an XML payload marking location as disabled. This
         ' script replaces window.alert with a no-op only when the page runs inside a frame whose
         ' id contains Infiniteframe; outside such a frame, alerts work normally.
         infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
         infiScript.ID = "InfiScript"
           
         ' The script is added with ID InfiScript so Page_Load can find it and remove it.
         Me.Page.Header.Controls.Add(infiScript)
            
      End Sub
   
      Private Sub Base_RegisterPostback()
      
      End Sub
      Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
         
         ' When no control named Infiniteframe exists on this page, the frame-detection script
         ' added during Init is removed from the header before rendering.
         If(Me.FindControlRecursively("Infiniteframe") Is Nothing) Then
            Dim infiData As Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(infiData)
         End If
         
      
         ' Page Authorization logic to be used if "Page-Level Authorization" is ever unlocked and 
         ' the access of this page needs to be limited to selected roles.
         Me.Authorize("")
         
   
         If Not Me.IsPostBack Then 
            ' set the validation summary header text on the initial page load.
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
         End If
           
         ' Data is loaded on the first request and on postbacks raised by a child window or by the
         ' geolocation callback. Ordinary postbacks, such as a Save click, skip LoadData, so the
         ' controls are not rebound before the event handlers run.
         If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then LoadData()
      
         ' Set the title of the page.
           
         Me.Page.Title = ExpandResourceValue("{Title:Add} Education")
         
      
         If Not Me.IsPostBack Then
            ' Registered only on the first request, so the startup call to openPopupPage runs once
            ' rather than after every postback.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
         End If
      End Sub
      ''' <summary>
      ''' Returns seven elements in the order title, close text, field value, persist, width,
      ''' height, scrollbar. Width comes before height even though the parameters list height first.
      ''' For example, height 300 and width 500 give element 4 = 500 and element 5 = 300.
      ''' </summary>
      Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
         
         If Not IsNothing(recordID) Then
            ' The record ID arrives URL-encoded from the client and is decoded before the lookup;
            ' a Nothing ID is passed through unchanged.
            recordID = HttpUtility.UrlDecode(recordID)
         End If
         ' When security is enabled, a caller whose user status is empty is rejected before any
         ' data is read.
         If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
         Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
         ' The raw field text is HTML-encoded because it is returned for display in a popup.
         fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
         Return New Object(6) {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
      End Function
      
      Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
         
         ' Builds an image tag pointing at ExportFieldValue.aspx, with table, field and record in
         ' the query string. Each value is attribute-encoded, so quotes in a title or ID cannot
         ' end the attribute early.
         Dim imgHTML As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
         
         ' Same layout as GetRecordFieldValue_Base, with the image HTML in the value slot and an
         ' eighth element left as Nothing.
         Return New Object(7) {title, closeBtnText, imgHTML, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
      End Function
      
      ' Loads the controls with data.
      Public Sub SetControl_Base(ByVal control As String)
         ' Only the name EducationRecordControl is recognized; any other name does nothing.
         Select Case control
         
            Case "EducationRecordControl"
               SetEducationRecordControl()
         
         End Select
      End Sub
      
      ' Saves the data in the controls to the database.
      Public Sub SaveData_Base()
            
         Me.EducationRecordControl.SaveData()
         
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
      Public Sub Page_PreRender_Base(ByVal sender As object, ByVal e As EventArgs)
      
         ' RedirectStyle is read as an encrypted URL parameter; when it decrypts to Popup, the
         ' client is told to build a popup header on startup.
         If Me.GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
         
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
         End If
      End Sub
      
      Public Sub LoadData_Base() 
         Try
            ' The transaction is opened only for the same requests on which Page_Load calls
            ' LoadData. The Finally block tests the identical condition, so each StartTransaction
            ' here is matched by an EndTransaction even when loading throws.
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" AndAlso Me.Request("__EVENTTARGET") <> "isd_geo_location" Then
               ' No need to start a new transaction.
               ' No need to start a new transaction.
            Else 
               DbUtils.StartTransaction
     
            End If
            
            ' The page-wide bind comes first; SetEducationRecordControl then loads and binds the
            ' record control again, but only if it is visible.
            Me.DataBind()
            
            ' Load the controls.
            
            'Loading data for EducationRecordControl
            Me.SetEducationRecordControl()
         
         
            Me.SetSaveButton()
                  
            'Set the CurrentTab for the menu component
            Dim mstPg As MasterPage = Me.Page.Master
            If mstPg IsNot Nothing Then
             
               ' The master page's menu is looked up by the fixed ID _MenuV; if the master page or
               ' that control is absent, highlighting is skipped without error.
               Dim mnu As BaseClasses.IMenuComponent = CType(Me.Page.Master.FindControl("_MenuV"),BaseClasses.IMenuComponent)
               If Not mnu Is Nothing Then
                  mnu.HiliteSettings = "EducationMenuItem"
               End If
            End If
            
         Catch ex As Exception
            ' Any load failure is shown to the user as a script alert instead of propagating, and
            ' the Finally block still ends the transaction.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
   
         Finally            
            If Me.IsPostBack AndAlso Me.Request("__EVENTTARGET") <> "ChildWindowPostBack" AndAlso Me.Request("__EVENTTARGET") <> "isd_geo_location" Then
               ' No need to end the transaction.
               ' No need to end the transaction.
            Else 
               DbUtils.EndTransaction
     
            End If
         End Try
   
      End Sub
      
      'Section 3: You can customize EvaluateFormula to change the way formulas are evaluated.
      
      Public Overridable Function EvaluateFormula_Base(formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' A fresh evaluator is built on each call, so variables from one evaluation never
            ' carry into the next.
            Dim evaluator As New FormulaEvaluator()
            If Not variables Is Nothing Then
               Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
               Do While enumerator.MoveNext
                  evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
               Loop
        
            End If
      
            ' The formula gets access to this page and to the record passed in, which is Nothing
            ' for the overloads that omit it.
            evaluator.CallingControl = Me
            evaluator.DataSource = dataSourceForEvaluate
      
            Dim obj As Object = evaluator.Evaluate(formula)
            ' A formula that yields Nothing produces an empty string, never Nothing.
            If obj Is Nothing Then
               Return ""
            Else 
               If Not String.IsNullOrEmpty(format) Then
                  ' The format string is applied only when the formula does not already call
                  ' Format(. For example, with format "C", a formula returning a number goes
                  ' through BaseFormulaUtilsGEN.Format, while a formula written as Format(x, "C")
                  ' is returned through ToString as evaluated.
                  If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                     Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(obj, format)
                  End If
               End If
            End If
      
            Return obj.ToString
            
      End Function
   
      
         ''' <summary>
         ''' Convenience overloads: each fills the missing arguments with Nothing, and includeDS
         ''' with True unless it is given, then calls the five-argument version.
         ''' </summary>
         Public Function EvaluateFormula( formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
               Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
         End Function
         
         Private Function EvaluateFormula(formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
                Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
         End Function
         
         Public Function EvaluateFormula(formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
         End Function
   
         Public Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
         End Function
      #Region "Set Controls" 
      Public Sub SetEducationRecordControl_Base() 
         ' A hidden record control is neither loaded nor bound.
         If Me.EducationRecordControl.Visible Then
            Me.EducationRecordControl.LoadData()
            Me.EducationRecordControl.DataBind()
         End If
      End Sub
      Public Sub SetSaveButton_Base() 
         ' The client-side onclick calls SubmitHRefOnce with the localized Txt:SaveRecord text,
         ' wrapped in double quotes.
         Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, " & ControlChars.Quote & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & ControlChars.Quote & ");")
      End Sub
      #End Region 
      
      Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
   
         ' Redirecting back is the default outcome; it is cancelled when a Target URL is supplied
         ' or when the save fails.
         Dim shouldRedirect As Boolean = True
         Dim url As String = ""
         Try
            DbUtils.StartTransaction        
            ' When IsPageRefresh is set, SaveData is skipped, but the commit and the rest of the
            ' handler, including the redirect logic, still run.
            If Not Me.IsPageRefresh Then
               EducationRecordControl.SaveData()
            End If
            Me.CommitTransaction(sender)
            
            
            'Get url parameters that can be passed from popup window calls
            Dim indexField As String = ""
            Dim formula As String = ""
            Dim DFKA As String = ""
            Dim parmValue As String = ""
            Dim keyValue As String = ""
   
            ' Each popup parameter is decrypted only when it is present in the request; absent
            ' ones stay empty strings.
            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then 
               url = Me.GetDecryptedURLParameter("Target")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then 
               indexField = Me.GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then 
               formula = Me.GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then 
               DFKA = Me.GetDecryptedURLParameter("DFKA")
            End If
         
   
            ' With both Target and IndexField set, the saved record's IndexField column becomes
            ' the key. The display value is the Formula result if there is one, else the DFKA
            ' column, else the key itself. For example, a Target with an IndexField naming the ID
            ' column and no Formula or DFKA gives a key and display value that are equal.
            If Not url = "" AndAlso Not indexField = "" Then
               
   
               If Not Me.EducationRecordControl Is Nothing AndAlso Not Me.EducationRecordControl.DataSource Is Nothing Then
                  
                  keyValue = Me.EducationRecordControl.DataSource.GetValue(EducationRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString
                  If Not formula = "" Then
                     
                     Dim dso As New System.Collections.Generic.Dictionary(Of String, Object)
                     ' The formula can refer to the saved record by its table code name, because
                     ' the dictionary maps that name to the record.
                     dso.Add(EducationRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, EducationRecordControl.DataSource)
                     parmValue = EvaluateFormula(formula, EducationRecordControl.DataSource, Nothing, dso)
                  ElseIf Not DFKA = "" Then
                     parmValue = EducationRecordControl.DataSource.GetValue(EducationRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DFKA)).ToString
                  Else
                     parmValue = keyValue
                  End If
               
               End If
   
               ' Falls back to the key if the chosen display value came back as Nothing.
               If parmValue Is Nothing Then
                  parmValue = keyValue
               End If
               Utils.MiscUtils.RegisterAddButtonScript(Me, url, keyValue, parmValue)
               shouldRedirect = False
            ElseIf Not url = "" Then
               ' With a Target but no IndexField, the add-button script is registered without a
               ' key or a display value.
               Utils.MiscUtils.RegisterAddButtonScript(Me, url, Nothing, Nothing)
               shouldRedirect = False
            End If
    
         Catch ex As Exception
            ' Any failure while saving or building the script rolls back the transaction, flags
            ' the page as in error and shows the message as an alert instead of redirecting.
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
   
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
               
         Finally
            ' Runs whether the save committed or rolled back, closing the transaction opened at
            ' the top.
            DbUtils.EndTransaction
         End Try
         If shouldRedirect Then
            ' Controls are marked to be saved to session before the redirect back to the previous
            ' page.
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
         End If
      End Sub

   
   End Class
#End Region
 
#Region "Section 4: Do not modify this section."

   ' ***********************************************************************
   ' * The following code contains the Education Record Control associated 
   ' * with the Add_Education_Mobile Page.
   ' ***********************************************************************
   Namespace Controls.Add_Education_Mobile

   ''' <summary>
   ''' Page-specific subclass that adds nothing to BaseEducationRecordControl; the page's
   ''' EducationRecordControl field is declared with this type.
   ''' </summary>
   Public Class EducationRecordControl
      Inherits BaseEducationRecordControl
   End Class
   
   End Namespace
#End Region
