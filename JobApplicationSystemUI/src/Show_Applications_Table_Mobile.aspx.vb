#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

#End Region

''' <summary>
''' Runs a mobile page that lists applications through an ApplicationsTableControl, and keeps its
''' logic in *_Base methods behind thin lifecycle overrides. On Init it sets the form encoding,
''' clears controls held in session, seeds a geolocation session value and adds a header script. On
''' Load it authorizes the user and then loads data only on the first request or on postbacks aimed
''' at "ChildWindowPostBack" or "isd_geo_location". That load is wrapped in a database transaction
''' that starts and ends under the same condition. Shared web methods supply popup field values,
''' image markup and search autocompletion to client script, and every EvaluateFormula overload ends
''' in EvaluateFormula_Base.
''' </summary>
Public Class Show_Applications_Table_Mobile
  Inherits BaseApplicationPage


#Region "Event Handlers"

  ''' <summary>
  ''' Wraps the private five-argument EvaluateFormula in a DataSource delegate, so code holding this
  ''' field can evaluate formulas in this page's context even though the method itself is private.
  ''' </summary>
  Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#Region "Funtions"

#Region "Declarations Part"
      
        Public Sub SetPageFocus()
          Me.SetFocusOnLoad()
        End Sub
      
        ''' <summary>
        ''' Page_Load calls this only on the first request or on the two named postback targets.
        ''' </summary>
        Public Sub LoadData()
          Me.LoadData_Base()
        End Sub
      
        ''' <summary>
        ''' Every other EvaluateFormula overload resolves to this five-argument version and so
        ''' reaches EvaluateFormula_Base.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
          Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function
      
        
        ''' <summary>
        ''' Runs on Init, before Load, so the header script and the session reset are in place
        ''' before Page_Load inspects them.
        ''' </summary>
        Public Sub Page_InitializeEventHandlers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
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
      
        Public Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
          Me.Page_PreRender_Base(sender, e)
        End Sub
      
        ''' <summary>
        ''' Saving the page means saving the table control; the page has no other editable controls.
        ''' </summary>
        Public Overloads Overrides Sub SaveData()
          Me.SaveData_Base()
        End Sub

        ''' <summary>
        ''' Only the name "ApplicationsTableControl" is acted on; any other name is silently
        ''' ignored.
        ''' </summary>
        Public Overloads Overrides Sub SetControl(ByVal control As String)
          Me.SetControl_Base(control)
        End Sub
      
      ''' <summary>
      ''' Selects the language before controls are built; any exception from it is discarded and the
      ''' request continues.
      ''' </summary>
      Public Sub Page_PreInit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
          Try
            Me.PreInit_Base()
          Catch ex As Exception
          End Try
          
      End Sub

    ''' <summary>
    ''' Called by client script for a field-value popup; the returned array puts width before
    ''' height, the reverse of the parameter order.
    ''' </summary>
    <System.Web.Services.WebMethod()>  
Public Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
          Return Show_Applications_Table_Mobile.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function
<System.Web.Services.WebMethod()>
    Public Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
          Return Show_Applications_Table_Mobile.GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function 
      
  ''' <summary>
  ''' Supplies suggestions for the SearchText box as the user types.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
          Return Show_Applications_Table_Mobile.GetAutoCompletionList_SearchText_Base(prefixText , count)
  End Function
#End Region


  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Base_RegisterPostback()
  End Sub

      
        Public Sub SetApplicationsTableControl()
          Me.SetApplicationsTableControl_Base()
        End Sub
      
#Region "Helper Functions"
      
      ''' <summary>
      ''' These fields are bound by ID to the controls declared in the page markup.
      ''' </summary>
      Public WithEvents ApplicationsTableControl As JobApplicationSystem.UI.Controls.Show_Applications_Table_Mobile.ApplicationsTableControl
      Public WithEvents FilterButton As ThemeButtonMobile
      Public WithEvents LastNameLabel As System.Web.UI.WebControls.Literal
      Public WithEvents MenuButton As ThemeButtonMobile
      Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton
      Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
      Public WithEvents Pagination As InfinitePaginationMobile
      Public WithEvents SearchButton As ThemeButtonMobile
      Public WithEvents SearchText As System.Web.UI.WebControls.TextBox
      Public WithEvents SortByLabel As System.Web.UI.WebControls.Label
      Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
      
#End Region

#End Region

#End Region


Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)
  'Put user code to initialize the page here
  If (Not String.IsNullOrEmpty(Me.Enctype)) Then
    Me.Page.Form.Enctype = Me.Enctype
  End If
  ' Session-held control state is cleared on every Init, including postbacks.
  Me.ClearControlsFromSession()   
  ' Used in GetLocation() to check if Location data has arrived.
  ' This can interfere with other postback evets. Therefore setting
  ' it here so that it is set to some predefined value.
  System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
  
  
  ' In the script, window.alert becomes a no-op only when the page sits in a frame whose id
  ' contains "Infiniteframe". A top-level page has a null frameElement, so iframeName stays "",
  ' indexOf returns -1, bolea becomes "True" and alert is left alone.
  Dim Script As HtmlControls.HtmlGenericControl
  Script = New HtmlControls.HtmlGenericControl("script")
  Script.Attributes.Add("type", "text/javascript")
  Script.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
  ' The fixed ID lets Page_Load find this script and remove it.
  Script.ID = "InfiScript"
  Me.Page.Header.Controls.Add(Script)
End Sub



  Private Sub Base_RegisterPostback()

  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
   ' If no server control named "Infiniteframe" exists, the alert-suppressing script is taken out
   ' of the header, so it is only sent when that control is present.
   If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
          Dim Script As Control = Me.FindControlRecursively("InfiScript")
          Me.Page.Header.Controls.Remove(Script)
      End If
  
   ' Authorization runs before any data is loaded.
   Me.Authorize("")
  If Not Page.IsPostBack Then
    
              ' The header text is set only on the first request.
              Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
            
  End If
  
  
    
      ' Ordinary postbacks such as button clicks skip the reload; only a first request or a
      ' postback whose __EVENTTARGET is one of the two strings rebinds data. LoadData_Base repeats
      ' this exact test to pair its transaction start and end.
      If Not Page.IsPostBack OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
        Me.LoadData()
      End If
      
  ' This script needs to be executed on Page load for QPopup to function in IE10.
  Page.Title = "Applications"
  If Not Page.IsPostBack Then
    ' The page-size popup is opened once, on the first request only.
    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
  End If
End Sub


  Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
      ' A present recordID is URL-decoded before lookup; Nothing passes through unchanged.
      If Not IsNothing(recordID) Then
          recordID = System.Web.HttpUtility.UrlDecode(recordID)
      End If
      ' Unless security is disabled in configuration, an empty user status throws
      ' UnauthorizedAccessException before any data is read.
      If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
      Dim result As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
      ' The raw field value is HTML-encoded so it shows as text inside the popup.
      result = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(result)
      Return New Object() {title, closeBtnText, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
  End Function
  Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
          ' The image is served by ExportFieldValue.aspx, with table, field and record passed as
          ' query parameters.
          Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
          ' Both the title and the URL are attribute-encoded before going into the IMG tag.
          Dim result As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
          ' Same layout as GetRecordFieldValue_Base, with an eighth element that is always
          ' Nothing.
          Return New Object() {title, closeBtnText, result, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
  End Function
        
      Public Sub SetControl_Base(ByVal control As String)
          Select Case control
            Case "ApplicationsTableControl"
              SetApplicationsTableControl()
          End Select
      End Sub
      
      Public Sub SaveData_Base()
          Me.ApplicationsTableControl.SaveData()
          
      End Sub


      ' Generated by ASPX page template
      Protected Sub SaveControlsToSession_Base()
          MyBase.SaveControlsToSession()
              
      
      End Sub
      
      ' Generated by ASPX page template
      Protected Sub ClearControlsFromSession_Base()
          MyBase.ClearControlsFromSession()
              
      
      End Sub
      
      ' Generated by ASPX page template
      Protected Sub LoadViewState_Base(ByVal savedState As Object)
          MyBase.LoadViewState(savedState)
          
      End Sub
      
      ' Generated by ASPX page template
      Protected Function SaveViewState_Base() As Object
          Return MyBase.SaveViewState()
              
      End Function
      

        Public Sub PreInit_Base()
          GetSelectedLanguage()
        End Sub

        ''' <summary>
        ''' The popup header script is registered only when the decrypted RedirectStyle URL
        ''' parameter equals "Popup".
        ''' </summary>
        Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs) 
          If ctype(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
          End If
              
        End Sub

        Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' A shared method has no page instance, so a fresh table control is created just to answer
        ' the request.
        Dim tableControl As New  JobApplicationSystem.UI.Controls.Show_Applications_Table_Mobile.ApplicationsTableControl()
        Return tableControl.GetAutoCompletionList_SearchText(prefixText, count)
        End Function
      
#Region "Helper Functions"

  Public Sub LoadData_Base()
      ' Load data from the database for each of the web controls.
      ' The LoadData() method sets the data in the user interface controls
      ' in each user control on the page.  For information on the
      ' setting of data in the user interface, see the LoadData() 
      ' method in the user controls.
    Try

          
      ' The transaction is started under the same condition that ends it in the Finally block, so
      ' each start has a matching end.
      If Not Page.IsPostBack OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
      ' Start transaction is being called here.
        BaseClasses.Utils.DbUtils.StartTransaction()
      End If
      ' Page-level binding runs before the table control loads and binds its own data.
      Me.DataBind()
      
     
      
     Me.SetApplicationsTableControl()
            
    
     

     ' Get the selected item from the Master Menu
     Dim _Master As MasterPage = Page.Master
     If (_Master IsNot Nothing) Then
        Dim _MenuV As BaseClasses.IMenuComponent 
        ' The master page's "_MenuV" control, if it exists and implements IMenuComponent, gets the
        ' Applications item highlighted; a page without a master or menu skips this.
        _MenuV = CType(Page.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
        If (_MenuV IsNot Nothing)
          _MenuV.HiliteSettings = "ApplicationsMenuItem"
        End If
     End If

      Catch ex As Exception
        ' Load errors are shown to the user as a JavaScript alert instead of propagating; the
        ' Finally block still ends the transaction.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
      Finally
        If Not Page.IsPostBack OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
          ' End transaction is being called here.
          BaseClasses.Utils.DbUtils.EndTransaction()
        End If
      End Try
  End Sub
  
  ''' <summary>
  ''' Copies the caller's variables into a new FormulaEvaluator, sets this page as the calling
  ''' control and the given record as the data source, then evaluates.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
  Dim evaluator As New FormulaEvaluator()
  If variables IsNot Nothing Then
    Dim VariableEnumerator As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
    Do While (VariableEnumerator.MoveNext())
     evaluator.Variables.Add(VariableEnumerator.Current.Key, VariableEnumerator.Current.Value)
    Loop
  End If
  evaluator.CallingControl = Me
  evaluator.DataSource = dataSourceForEvaluate
  Dim result As Object = evaluator.Evaluate(formula)
  ' A null result becomes an empty string, and no format is applied to it.
  If result Is Nothing Then
    Return ""
  End If
  ' The format is applied only when the formula does not already contain "Format(". With formula
  ' "=Amount" and format "c" the result is formatted. With "Format(Amount, 'c')" it is returned
  ' through ToString unchanged. An empty formula with a format also gets formatted.
  If Not String.IsNullOrEmpty(format)
    If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)
      Return Data.BaseFormulaUtilsGEN.Format(result, format) ' This was unformatted. Use the format passed in.
    End If
  End If

  Return result.ToString()
End Function

''' <summary>
''' The shorter overloads fill in Nothing for data source, format and variables, and True for
''' includeDS, where those are not given.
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
      
      ''' <summary>
      ''' The lookup must find the control, because its Visible property is read directly. A hidden
      ''' table is neither loaded nor bound. When visible, data is loaded through the
      ''' ApplicationsTableControl field and bound through the instance found here.
      ''' </summary>
      Public Sub SetApplicationsTableControl_Base()
      
          'Customize the ApplicationsTableControl control.
          Dim control As JobApplicationSystem.UI.Controls.Show_Applications_Table_Mobile.BaseApplicationsTableControl = _
              CType(Me.FindControlRecursively("ApplicationsTableControl"), JobApplicationSystem.UI.Controls.Show_Applications_Table_Mobile.BaseApplicationsTableControl)
                   
          If control.Visible Then
              Me.ApplicationsTableControl.LoadData()
              control.DataBind()
          End If
      
      End Sub
      
#End Region

End Class
