#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Show_User_Mobile
Imports JobApplicationSystem.Application
#End Region

''' <summary>
''' Runs a mobile page that shows one user record and a table of that user's roles. Most public and
''' overriding members only pass through to a matching *_Base method, which holds the actual logic.
''' On Init the page clears saved controls from session, stores a fixed geolocation value and
''' injects a script. On Load it removes that script when needed, authorizes the user and, on a
''' first request or certain child postbacks, loads and binds the record and table controls inside a
''' database transaction. Two shared web methods build Object arrays for client popups, and every
''' EvaluateFormula overload ends in EvaluateFormula_Base.
''' </summary>
Public Class Show_User_Mobile
        Inherits JobApplicationSystem.UI.BaseApplicationPage
        
  #Region "Section 1: Do not modify this section."
    
        Public Sub SetPageFocus()
            SetFocusOnLoad()
        End Sub
        
        ''' <summary>
        ''' Page_Load calls this only on a first request or on a postback from a child window or the
        ''' geolocation target; LoadData_Base wraps the work in a database transaction.
        ''' </summary>
        Public Sub LoadData()
                  
        LoadData_Base()
                    
        End Sub
    
        ''' <summary>
        ''' Exposes the private five-argument EvaluateFormula as a delegate, so data-bound code
        ''' outside the class can evaluate formulas against this page.
        ''' </summary>
        Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
                
        ''' <summary>
        ''' All the shorter public and private overloads resolve to this one, so formula handling
        ''' has a single path into EvaluateFormula_Base.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function

        ''' <summary>
        ''' Bound to the base Init event, so it runs before Page_Load. The session cleanup and
        ''' header script in the _Base method are therefore in place before any data is loaded.
        ''' </summary>
        Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
                  
        Page_InitializeEventHandlers_Base(sender, e)

        End Sub

        ' Save the controls to the Session
        Protected Overrides Sub SaveControlsToSession()
            SaveControlsToSession_Base()

        End Sub

        ' Clear the controls from the Session
        Protected Overrides Sub ClearControlsFromSession()
            ClearControlsFromSession_Base()
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)

            LoadViewState_Base(savedState)

        End Sub

        Protected Overrides Function SaveViewState() As Object

            Return SaveViewState_Base()

        End Function
    
        Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
                  
        Page_PreRender_Base(sender, e)

        End Sub

        ''' <summary>
        ''' Only the single-record control is saved. The role table control has no save step on this
        ''' page.
        ''' </summary>
        Public Overrides Sub SaveData()

            SaveData_Base()

        End Sub

        ''' <summary>
        ''' Dispatches by control name to the reload method for that control. Unknown names do
        ''' nothing.
        ''' </summary>
        Public Overrides Sub SetControl(ByVal control as String)

           SetControl_Base(control)

        End Sub

        ''' <summary>
        ''' Language selection runs in PreInit so localized resources are set before controls are
        ''' built. Any exception it raises is caught here and does not stop the request.
        ''' </summary>
        Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
                  
         Try
             
        PreInit_Base()

        Catch ex As Exception
            
        End Try
            
        End Sub


        ''' <summary>
        ''' Marked as a web method, so client script can call it directly without a postback. It
        ''' only forwards to the shared _Base implementation.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, _
                                     ByVal recordID As String, _
                                     ByVal columnName As String, _
                                     ByVal fieldName As String, _
                                     ByVal title As String, _
                                     ByVal closeBtnText As String, _
                                     ByVal persist As Boolean, _
                                     ByVal popupWindowHeight As Integer, _
                                     ByVal popupWindowWidth As Integer, _
                                     ByVal popupWindowScrollBar As Boolean) As Object()

            Return GetRecordFieldValue_Base(tableName, _
                                     recordID, _
                                     columnName, _
                                     fieldName, _
                                     title, _
                                     closeBtnText, _
                                     persist, _
                                     popupWindowHeight, _
                                     popupWindowWidth, _
                                     popupWindowScrollBar)
        End Function
        ''' <summary>
        ''' Client-callable like GetRecordFieldValue. It returns an image tag instead of a text
        ''' value for the same kind of popup.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
            Public Shared Function GetImage(ByVal tableName As String, _
                                    ByVal recordID As String, _
                                    ByVal columnName As String, _
                                    ByVal title As String, _
                                    ByVal closeBtnText As String, _
                                    ByVal persist As Boolean, _
                                    ByVal popupWindowHeight As Integer, _
                                    ByVal popupWindowWidth As Integer, _
                                    ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, _
                                    recordID, _
                                    columnName, _
                                    title, _
                                    closeBtnText, _
                                    persist, _
                                    popupWindowHeight, _
                                    popupWindowWidth, _
                                    popupWindowScrollBar)
        End Function
        ''' <summary>
        ''' The base pre-render work runs first, then this page's postback registration hook.
        ''' </summary>
        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub

        
        ''' <summary>
        ''' Reloads and rebinds the single-record control. LoadData_Base calls it right after the
        ''' page-wide DataBind.
        ''' </summary>
        Public Sub SetUserRecordControl()
                  
        SetUserRecordControl_Base()
                    
        End Sub
        
        ''' <summary>
        ''' Reloads and rebinds the role table control. SetControl_Base reaches it when passed
        ''' "UserRoleTableControl".
        ''' </summary>
        Public Sub SetUserRoleTableControl()
                  
        SetUserRoleTableControl_Base()
                    
        End Sub
        
            
        ''' <summary>
        ''' These WithEvents fields are filled by the page framework from markup controls with
        ''' matching IDs. The names must stay in step with the markup.
        ''' </summary>
        Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents DeleteButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents EditButton As System.Web.UI.WebControls.ImageButton
        
        Public WithEvents Email As System.Web.UI.WebControls.Literal
        
        Public WithEvents EmailLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents Firstname As System.Web.UI.WebControls.Literal
        
        Public WithEvents FirstnameLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents Lastname As System.Web.UI.WebControls.Literal
        
        Public WithEvents LastnameLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
        
        Public WithEvents Pagination As PaginationMobile
        
        Public WithEvents Phone As System.Web.UI.WebControls.Literal
        
        Public WithEvents PhoneLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents UserName0 As System.Web.UI.WebControls.Literal
        
        Public WithEvents UsernameLabel As System.Web.UI.WebControls.Literal
        
        Public WithEvents UserRecordControl As JobApplicationSystem.UI.Controls.Show_User_Mobile.UserRecordControl
        
        Public WithEvents UserRoleTableControl As JobApplicationSystem.UI.Controls.Show_User_Mobile.UserRoleTableControl
            
        Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

#End Region

#Region "Section 2: Event Handlers"

Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs) 
    
    ' The form's encoding type is changed only when the page defines a non-empty Enctype.
    ' Otherwise the form keeps its default.
    If Not String.IsNullOrEmpty(Enctype) Then
        Me.Page.Form.Enctype = Enctype
    End If

    ' Runs on every Init, so each request starts without controls saved in session by an earlier
    ' request.
    ClearControlsFromSession()
    ' Stores a fixed location document in session on each Init, marking geolocation as disabled.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    Dim scriptTag As HtmlControls.HtmlGenericControl = New HtmlControls.HtmlGenericControl("script")
    scriptTag.Attributes.Add("type", "text/javascript")
    ' If the page sits in a frame whose id contains "Infiniteframe", bolea stays "False" and
    ' window.alert becomes a no-op. For example, a frame with id "Infiniteframe1" hides alerts,
    ' while a top-level page (frameElement null, empty name) keeps them.
    scriptTag.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
    ' The fixed ID lets Page_Load find this script tag and remove it again.
    scriptTag.ID = "InfiScript"
    Me.Page.Header.Controls.Add(scriptTag)

End Sub

Private Sub Base_RegisterPostback()

End Sub

Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
   
    ' When no control with ID "Infiniteframe" exists on the page, the alert-suppressing script
    ' added during Init is taken back out of the header.
    If FindControlRecursively("Infiniteframe") Is Nothing Then
        Dim itemToRemove As Control = FindControlRecursively("InfiScript")
        Me.Page.Header.Controls.Remove(itemToRemove)
    End If

    ' Authorization runs before any data is loaded or bound.
    Authorize("")

    ' Localization
    If Not Me.IsPostBack Then
        ' Set only on the first request. View state carries the header text across postbacks.
        ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
    End If

    ' Ordinary button postbacks skip reloading, so controls keep their posted values. Only a first
    ' request or a postback targeting "ChildWindowPostBack" or "isd_geo_location" reloads the
    ' data.
    If Not Me.IsPostBack _
        OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
        OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        LoadData()
    End If
    
    ' The title is reset on every request, including postbacks.
    Me.Page.Title = "User"
    If Not Me.IsPostBack Then
        ' Open the page size popup on the first load.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
    End If
    
End Sub

    ''' <summary>
    ''' Reads one column of one record and packs it with the popup settings into an array the client
    ''' script unpacks by position.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As string, _
                                     ByVal recordID As string, _
                                     ByVal columnName As string, _
                                     ByVal fieldName As string, _
                                     ByVal title As String, _
                                     ByVal closeBtnText As String, _
                                     ByVal persist As Boolean, _
                                     ByVal popupWindowHeight As Integer, _
                                     ByVal popupWindowWidth As Integer, _
                                     ByVal popupWindowScrollBar As Boolean) As Object()
        
        ' The record id arrives URL-encoded from the client. For example, "12%2034" becomes "12
        ' 34" before the lookup.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        ' When security is enabled, a caller whose user status comes back as an empty string is
        ' refused before any data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim RecordValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field value is HTML-encoded so the client can insert it into the popup as markup.
        RecordValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(RecordValue)
        ' Seven slots, indexes 0 to 6. Width goes in slot 4 and height in slot 5, the reverse of
        ' the parameter order.
        Dim param(6) As Object

        param(0) = title
        param(1) = closeBtnText

        param(2) =  RecordValue
        param(3) = persist
        param(4) = popupWindowWidth
        param(5) = popupWindowHeight
        param(6) = popupWindowScrollBar
        Return param
    End Function
    ''' <summary>
    ''' Returns the same array layout as GetRecordFieldValue_Base, but slot 2 holds an image tag
    ''' whose source is the shared field-export page.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As string, _
                                     ByVal recordID As string, _
                                     ByVal columnName As string, _
                                     ByVal title As String, _
                                     ByVal closeBtnText As String, _
                                     ByVal persist As Boolean, _
                                     ByVal popupWindowHeight As Integer, _
                                     ByVal popupWindowWidth As Integer, _
                                     ByVal popupWindowScrollBar As Boolean) As Object()
        
       ' Table, field and record id are passed as query values, so the image itself is fetched by
       ' a separate request to ExportFieldValue.aspx.
       Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" + tableName + "&Field=" + columnName + "&Record=" + recordID
       ' Both the title and the URL are attribute-encoded because they are placed inside quoted
       ' HTML attributes.
       Dim RecordValue As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""" + System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) + """/>"

        ' Eight slots are allocated, but only indexes 0 to 6 are filled. Index 7 stays Nothing.
        Dim param(7) As Object

        param(0) = title
        param(1) = closeBtnText

        param(2) = RecordValue
        param(3) = persist
        param(4) = popupWindowWidth
        param(5) = popupWindowHeight
        param(6) = popupWindowScrollBar

        Return param
    End Function
    ''' <summary>
    ''' The match is on the exact control name. Any other string leaves both controls untouched.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control as String)

                If control = "UserRecordControl" Then
                    SetUserRecordControl()
                ElseIf control = "UserRoleTableControl" Then
                    SetUserRoleTableControl()
                End If

        
    End Sub

''' <summary>
''' Saving goes only through the record control. The role table is display-only here.
''' </summary>
Public Sub SaveData_Base()
        
    Me.UserRecordControl.SaveData()
            
End Sub

Protected Sub SaveControlsToSession_Base()
      
    MyBase.SaveControlsToSession()
        
End Sub

'''<summary>
''' Used to clear the record controls etc from session.
'''</summary>
Protected Sub ClearControlsFromSession_Base()
        
    MyBase.ClearControlsFromSession()

End Sub

Protected Sub LoadViewState_Base(ByVal savedState As Object)

    MyBase.LoadViewState(savedState)

End Sub

Protected Function SaveViewState_Base() As Object

    Return MyBase.SaveViewState()

End Function

'''<summary>
''' This event handler is invoked before the page's load event is invoked.
''' </summary>
Public Sub PreInit_Base()

    GetSelectedLanguage()

End Sub

''' <summary>
''' A decrypted RedirectStyle URL parameter of "Popup" makes the client build a popup header after
''' the page loads. Any other value adds nothing.
''' </summary>
Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)        
    
    If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
    End If
    
End Sub ' Page_PreRender

''' <summary>
''' Loading order matters: the page-wide DataBind runs before the record control reloads, so the
''' record control's security treatment is applied last.
''' </summary>
Public Sub LoadData_Base()
      
    ' Load data for each record and table UI control.
    ' Ordering is important because child tables can have TableControl or RecordControl components
    ' which tie in with a parent RecordControl
    Try

        ' This condition must stay identical to the one in the Finally block. Otherwise a
        ' transaction could start without ending, or end without starting.
        If Not Me.IsPostBack _
            OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
            OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            BaseClasses.Utils.DbUtils.StartTransaction()
        End If

        ' Binds the whole page first. SetUserRecordControl then reloads the record control on top
        ' of that binding.
        Me.DataBind()

        ' do this to make sure secondary controls on the UserRecordControl record control get the right security treatment applied.
        SetUserRecordControl()

        ' Highlight the menu item of this page
        Dim masterPage As System.Web.UI.MasterPage = Me.Master
        ' The menu is highlighted only when the page has a master page that contains a "_MenuV"
        ' menu component. Without either, the step is skipped.
        If masterPage IsNot Nothing Then
            Dim MenuV As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
            If MenuV IsNot Nothing Then
            MenuV.HiliteSettings = "UserMenuItem"
            End If
        End If
        
    Catch ex As Exception
        ' A load failure is shown to the user as a script alert carrying the exception message,
        ' instead of ending the request with an error.
        MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        
    Finally
        If Not Me.IsPostBack _
            OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" _
            OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' Placed in Finally so the transaction started above is closed even when loading
            ' throws.
            BaseClasses.Utils.DbUtils.EndTransaction()
        End If
        
    End Try

             
End Sub
 
''' <summary>
''' Builds a new evaluator for each call, copies the caller's variables into it, and binds it to
''' this page and the given record before evaluating.
''' </summary>
Public Overridable Function EvaluateFormula_Base(ByVal formula As string, _
                                    ByVal dataSourceForEvaluate As BaseRecord, _
                                    ByVal format As string, _
                                    ByVal variables As IDictionary(Of String, Object), _
                                    ByVal includeDS As Boolean) As String

    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    If variables IsNot Nothing Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
            evaluator.Variables.Add(kvp.Key, kvp.Value)
        Next kvp
    End If
    
    evaluator.CallingControl = Me
    evaluator.DataSource = dataSourceForEvaluate
    Dim result As Object = evaluator.Evaluate(formula)

    ' Check for null/empty. Can also handle arrays if required in the future
    If result Is Nothing Then
        ' A formula that evaluates to Nothing renders as an empty string, not as an error.
        Return ""
    End If
    
    If Not String.IsNullOrEmpty(format) Then
        ' C-style format string passed with the "format=" in the binding expression
        ' If the result object implements the "ToString(string)" method, that's used.
        ' Otherwise, if the result object implements IFormattable, then the IFormattable.ToString(formatString, null) method is used.

        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
            ' The format is applied only when the formula does not format its own result. For
            ' example, formula "x" with format "N2" is formatted here, but "Format(x, ...)" falls
            ' through to ToString.
            Return BaseFormulaUtilsGEN.Format(result, format)
        End If
    End If
    
    ' Reached when there is no format string, or when the formula already contains Format(.
    Return result.ToString()
                                    
End Function
    
''' <summary>
''' Public overload that defaults includeDS to True.
''' </summary>
Public Function EvaluateFormula(ByVal formula As string, _
                                ByVal dataSourceForEvaluate As BaseRecord, _
                                ByVal format As string, _
                                ByVal variables As IDictionary(Of String, Object)) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)

End Function
    
''' <summary>
''' Evaluates against a record with no format and no variables.
''' </summary>
Private Function EvaluateFormula(ByVal formula As string, _
                            ByVal dataSourceForEvaluate As BaseRecord) As String

    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)

End Function
    
''' <summary>
''' Evaluates without a record. The caller decides includeDS.
''' </summary>
Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)

End Function
    
''' <summary>
''' The simplest form: no record, format or variables, with includeDS True.
''' </summary>
Public Function EvaluateFormula(ByVal formula As string) As String

    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)

End Function
    
''' <summary>
''' A hidden record control is neither loaded nor bound, so no data is read for it.
''' </summary>
Public Sub SetUserRecordControl_Base()
    
    If Me.UserRecordControl.Visible Then
        Me.UserRecordControl.LoadData()
        Me.UserRecordControl.DataBind()
    End If

End Sub

''' <summary>
''' Like the record control, the role table is loaded and bound only while it is visible.
''' </summary>
Public Sub SetUserRoleTableControl_Base()
    
    If Me.UserRoleTableControl.Visible Then
        Me.UserRoleTableControl.LoadData()
        Me.UserRoleTableControl.DataBind()
    End If

End Sub

#End Region

  
End Class


Namespace Controls.Show_User_Mobile

''' <summary>
''' Adds nothing of its own. Each role row's behavior comes from BaseUserRoleTableControlRow.
''' </summary>
Public Class UserRoleTableControlRow
        Inherits BaseUserRoleTableControlRow
        
End Class
    
''' <summary>
''' Adds nothing of its own. All table loading and binding comes from BaseUserRoleTableControl.
''' </summary>
Public Class UserRoleTableControl
        Inherits BaseUserRoleTableControl
        
        
End Class
    
''' <summary>
''' Adds nothing of its own. The LoadData, DataBind and SaveData calls made by the page all resolve
''' in BaseUserRecordControl.
''' </summary>
Public Class UserRecordControl
        Inherits BaseUserRecordControl
        

        
End Class    
End Namespace
