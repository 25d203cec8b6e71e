Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Data

Partial Public Class Add_EmploymentHistory_Mobile
    ''' <summary>
    ''' Runs during page initialization. It applies any form encoding type, wires the save button,
    ''' clears saved control state from the session and stores a fixed location XML reporting that
    ''' location is disabled. It then adds a header script that the load step may remove again.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
    
        ' The click handler is attached here rather than declaratively, so every request,
        ' including postbacks, wires SaveButton_Click before events are raised.
        AddHandler Me.SaveButton.Click, AddressOf Me.SaveButton_Click
    
        ' Clear controls from Session on request
        Me.ClearControlsFromSession()
    
        ' Any later read of the isd_geo_location session entry in this request sees this error
        ' document, because it is overwritten on each initialization.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        Dim infiScript As New HtmlControls.HtmlGenericControl("script")
        infiScript.Attributes.Add("type", "text/javascript")
        ' Tracing the script: outside a frame, iframeName stays empty, indexOf returns -1 and
        ' bolea becomes "True". The same happens inside a frame whose id lacks "Infiniteframe".
        ' Only inside a frame whose id contains "Infiniteframe" does bolea stay "False", and then
        ' window.alert is replaced with a function that does nothing.
        infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        infiScript.ID = "InfiScript"
        Page.Header.Controls.Add(infiScript)
    
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The alert-suppressing script added during initialization is removed from the header when
        ' the page holds no control with the id Infiniteframe.
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiScript As Control = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(infiScript)
        End If
    
        ' Authorization runs before LoadData, so the data access below always comes after this
        ' check in the page order.
        Me.Authorize("")
    
        ' Put user code to initialize the page here
        If Page.IsPostBack = False Then
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If
        ' The same three-way condition guards the transaction start and end inside LoadData_Base.
        ' Data is loaded on the first request, or when a postback targets ChildWindowPostBack or
        ' isd_geo_location. Other postbacks keep the control values restored from view state.
        If Me.IsPostBack = False OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
            Me.LoadData()
        End If
    
        Me.Page.Title = ExpandResourceValue("{Title:Add} Employment History")
    
        If Not (IsPostBack) Then
            ' This startup script is registered only on the first request, so postbacks do not
            ' reopen the popup.
            ScriptManager.RegisterStartupScript(Page, Page.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If
    
    End Sub

    ''' <summary>
    ''' Returns popup data for one field. The record id is URL-decoded, and an empty user status
    ''' throws UnauthorizedAccessException unless security is disabled in application settings. The
    ''' value is HTML-encoded before return. The array puts popupWindowWidth before
    ''' popupWindowHeight, the reverse of the parameter order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim returnValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        returnValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(returnValue)
        Return New Object() {title, closeBtnText, returnValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Each value placed in the tag is attribute-encoded, so quotes or angle brackets in the
        ' title or ids cannot close the alt or src attribute early.
        Dim returnValue As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """" & " src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' This array has eight elements, one more than GetRecordFieldValue_Base, with the last
        ' left as Nothing.
        Return New Object() {title, closeBtnText, returnValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    Public Sub SetControl_Base(ByVal control As String)
    
        ' Only the name EmploymentHistoryRecordControl is dispatched; any other control name is
        ' silently ignored.
        Select Case control
            Case "EmploymentHistoryRecordControl"
                Me.SetEmploymentHistoryRecordControl()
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
    ''' Reads the selected language before controls are built, so later resource lookups such as the
    ''' title and validation header use it.
    ''' </summary>
    Public Sub PreInit_Base()
        ' Initialize the Global Variables for Translation variables
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The startup script is registered only when the decrypted RedirectStyle URL parameter
        ' equals "Popup".
        If (CType(Me.Page, BaseApplicationPage)).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            ScriptManager.RegisterStartupScript(Page, Page.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Sub LoadData_Base()
    
        ' setup the data-bound controls
        Try
        
            ' NOTE: If this page offers the possibility for users to edit and save data,
            ' consider implementing row-locking for multi-user applications.
            ' If applicable to your application, this logic would be added in
            ' the SaveData() method of this Page.
            ' Use the DbUtils.StartTransaction() function to lock the data at the
            ' beginning of the page lifecycle and set the page's CommitAllTransactions property to false.
    
            If Me.IsPostBack = False OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' The transaction is opened under exactly the condition used in the Finally block,
                ' so every StartTransaction here is matched by one EndTransaction.
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
        
            ' The page binds first and the record control binds again in
            ' SetEmploymentHistoryRecordControl, so the control's own LoadData results are what
            ' get displayed.
            Me.DataBind()
        
            ' Call the Set methods for each controller (these methods are in the Logic Tier)
            Me.SetEmploymentHistoryRecordControl()
            Me.SetSaveButton()
        
            ' Hilite the current menu item(s), if any.
            If Me.Page.Master IsNot Nothing Then
                ' CType throws if the master's _MenuV control is not an IMenuComponent. That
                ' exception lands in the Catch below and is shown as an alert rather than failing
                ' the page.
                Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Page.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                If menuComponent IsNot Nothing Then
                    menuComponent.HiliteSettings = "EmploymentHistoryMenuItem"
                End If
            End If
        
        
        Catch ex As Exception
            ' Errors are reported through a client-side alert, and the page still renders with
            ' whatever was bound before the failure.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
        
            If Me.IsPostBack = False OrElse Page.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Page.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' Cleanup: commit or rollback any open transactions
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh evaluator per call, copies in any caller variables and sets this page and the
    ''' record as context. A Nothing result yields "". A format is applied only when one is given
    ''' and the formula is empty or lacks "Format(". For example, format "C" with formula "=Salary"
    ''' gets formatted, but a formula already containing "Format(" returns r.ToString unchanged.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    
        Dim fev As FormulaEvaluator = New FormulaEvaluator(Nothing)
        If variables IsNot Nothing Then
            Dim variablesEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While variablesEnumerator.MoveNext
                fev.Variables.Add(variablesEnumerator.Current.Key, variablesEnumerator.Current.Value)
            Loop
        End If
    
        fev.CallingControl = Me
        fev.DataSource = dataSourceForEvaluate
    
        Dim r As Object = fev.Evaluate(formula)
        If r Is Nothing Then
            Return ""
        ElseIf Not (String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(r, format)
        End If
        Return r.ToString
    
    End Function

    ''' <summary>
    ''' These overloads forward to the five-argument EvaluateFormula. They fill in Nothing for any
    ''' omitted data source, format or variables, and True for includeDS unless it is given.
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

    Public Sub SetEmploymentHistoryRecordControl_Base()
        ' A hidden record control is neither loaded nor bound, so its fields keep whatever state
        ' they already had.
        If Me.EmploymentHistoryRecordControl.Visible Then
            Me.EmploymentHistoryRecordControl.LoadData()
            Me.EmploymentHistoryRecordControl.DataBind()
        End If
    End Sub

    Public Sub SetSaveButton_Base()
        ' The client onclick passes a localized save message to SubmitHRefOnce.
        Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
    End Sub

    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Dim shouldRedirect As Boolean = True
        
        Try
            '  Perform the data-bound DataSource saves
            '  If you need to Insert or Update any related records that are not Data-bound to the Record, you should do so in
            '  the SaveData method on the Logic Tier.
    
            ' Start transaction.
            BaseClasses.Utils.DbUtils.StartTransaction()
            
            ' On a browser refresh the save is skipped, but the commit and the Target handling
            ' below still run.
            If Not Me.IsPageRefresh Then
                Me.EmploymentHistoryRecordControl.SaveData()
            End If
    
            ' The commit happens before any index value is read, so a caller receives values from
            ' the committed record.
            Me.CommitTransaction(sender)
            
            Dim target As String = ""
            Dim indexField As String = ""
            Dim formulaV As String = ""
            Dim formatV As String = ""
            
            Dim indexFieldValue As String = ""
            Dim targetValue As String = ""
            
            ' Presence is tested on the raw request value, and the usable value is then taken from
            ' the decrypted URL parameter. The same two-step pattern applies to IndexField,
            ' Formula and DFKA.
            If Not String.IsNullOrEmpty(Page.Request("Target")) Then
                target = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If
            
            If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
                indexField = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
            End If
            
            If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
                formulaV = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
            End If
            
            If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
                formatV = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
            End If
            
            ' With both Target and IndexField set, the value comes from the column matched by
            ' IndexField. For the display value, a Formula is evaluated with the record registered
            ' under its table code name. Without a formula or DFKA, the index value is reused.
            ' Otherwise the DFKA column is read, for example an id column for the index and a name
            ' column for display.
            If target <> "" AndAlso indexField <> "" Then
                
                If Not Me.EmploymentHistoryRecordControl Is Nothing AndAlso Not Me.EmploymentHistoryRecordControl.DataSource Is Nothing Then
                    indexFieldValue = Me.EmploymentHistoryRecordControl.DataSource.GetValue((Me.EmploymentHistoryRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField))).ToString()
                    If formulaV <> "" Then
                        Dim localVariables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                        localVariables.Add(Me.EmploymentHistoryRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.EmploymentHistoryRecordControl.DataSource)
                        targetValue = EvaluateFormula(formulaV, Me.EmploymentHistoryRecordControl.DataSource, Nothing, localVariables)
                    ElseIf formatV = "" Then
                        targetValue = indexFieldValue
                    Else
                        targetValue = Me.EmploymentHistoryRecordControl.DataSource.GetValue((Me.EmploymentHistoryRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(formatV))).ToString()
                    End If
                End If
    
                ' Only Nothing triggers this fallback; an empty string produced above is passed on
                ' unchanged.
                If targetValue Is Nothing Then
                    targetValue = indexFieldValue
                End If
                BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, indexFieldValue, targetValue)
                ' Setting shouldRedirect to False means the registered script, not RedirectBack,
                ' decides where the user goes next.
                shouldRedirect = False
                
            ElseIf target <> "" Then
                ' With a Target but no IndexField, the script is registered with no values.
                BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                shouldRedirect = False
            End If
        
        Catch ex As Exception
            ' Any failure, including one from StartTransaction or the parameter handling, rolls
            ' back and marks the page as errored. It also cancels the redirect, so the alert is
            ' shown on this page.
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
        
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' EndTransaction runs on both success and failure, closing the transaction opened at
            ' the top of the Try.
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
        
        If shouldRedirect Then
            ' Control state is flagged for saving to the session before leaving, which only
            ' happens after a successful save with no Target parameter.
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If
    End Sub


End Class
