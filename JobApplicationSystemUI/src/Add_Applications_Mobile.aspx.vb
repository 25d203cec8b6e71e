''' <summary>
''' Code-behind for a page that adds one Applications record through the ApplicationsRecordControl,
''' with most public members passing straight to a matching _Base method. On Init it wires the save
''' button, clears saved control state and adds a frame-detection script. On Load it authorizes the
''' user and, on the first request or on a ChildWindowPostBack or isd_geo_location postback, runs
''' LoadData inside a transaction to bind the page and the record control. A save click runs the
''' record control's save in its own transaction and commits it. It then either registers a return
''' script for a decrypted Target URL parameter, or saves controls to session and redirects back.
''' </summary>
Public Class Add_Applications_Mobile
    Inherits BaseApplicationPage

    ''' <summary>
    ''' These controls are declared WithEvents, so ASP.NET assigns each field to the markup control
    ''' with the same ID when the page is built.
    ''' </summary>
    Public WithEvents AddressLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ApplicationsRecordControl As Global.JobApplicationSystem.UI.Controls.Add_Applications_Mobile.ApplicationsRecordControl
    Public WithEvents AvaliableToStartLabel As System.Web.UI.WebControls.Literal
    Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents CityLabel As System.Web.UI.WebControls.Literal
    Public WithEvents EmailAddressLabel As System.Web.UI.WebControls.Literal
    Public WithEvents FirstNameLabel As System.Web.UI.WebControls.Literal
    Public WithEvents HomePhoneLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ImageLabel As System.Web.UI.WebControls.Literal
    Public WithEvents JobOpeningID As System.Web.UI.WebControls.DropDownList
    Public WithEvents JobOpeningIDLabel As System.Web.UI.WebControls.Literal
    Public WithEvents LastNameLabel As System.Web.UI.WebControls.Literal
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal
    Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton
    Public WithEvents SSNLabel As System.Web.UI.WebControls.Literal
    Public WithEvents State As System.Web.UI.WebControls.DropDownList
    Public WithEvents StateLabel As System.Web.UI.WebControls.Literal
    Public WithEvents WorkPhoneLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ZIPLabel As System.Web.UI.WebControls.Literal
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

    ''' <summary>
    ''' Wraps the private five-argument EvaluateFormula so that data source code can evaluate
    ''' formulas against this page without calling the private method directly.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    Public Overloads Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub


    ''' <summary>
    ''' Called from Page_Load only on a first request or on the two named postback targets, so
    ''' ordinary postbacks keep their bound values.
    ''' </summary>
    Public Overloads Sub LoadData()
        Me.LoadData_Base()

    End Sub

    ''' <summary>
    ''' Every other EvaluateFormula overload below funnels into this one, which hands all five
    ''' arguments to EvaluateFormula_Base.
    ''' </summary>
    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula_Base(formula,dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Bound to the page's Init event, so the save click handler is attached before ASP.NET raises
    ''' postback events later in the lifecycle.
    ''' </summary>
    Public Overloads Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        Me.Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        Me.SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        Me.ClearControlsFromSession_Base()
    End Sub

    ''' <summary>
    ''' View state loading and saving pass unchanged to the base page.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Me.LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return Me.SaveViewState_Base()
    End Function

    ''' <summary>
    ''' Bound to PreRender; it adds the popup header script when the page was opened as a popup.
    ''' </summary>
    Public Overloads Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Me.Page_PreRender_Base(sender,e)
    End Sub

    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    ''' <summary>
    ''' Dispatches by control name; only "ApplicationsRecordControl" triggers a reload, and any
    ''' other name does nothing.
    ''' </summary>
    Public Overrides Sub SetControl(ByVal control as String)
        Me.SetControl_Base(control)
    End Sub

    ''' <summary>
    ''' Any exception thrown while selecting the language is caught and discarded, so the request
    ''' goes on.
    ''' </summary>
    Public Overloads Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
        Try
            Me.PreInit_Base
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A shared WebMethod, so client script can call it as a page method; it returns a popup
    ''' description array rather than HTML for the whole page.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Like GetRecordFieldValue, but the returned content is an image tag pointing at the shared
    ''' export page instead of field text.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Runs the base pre-render first, then this page's postback registration.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Has no Handles clause; Page_InitializeEventHandlers_Base attaches it to SaveButton.Click
    ''' with AddHandler.
    ''' </summary>
    Public Overloads Sub SaveButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub

    Public Overloads Sub SetApplicationsRecordControl()
        Me.SetApplicationsRecordControl_Base
    End Sub

    Public Overloads Sub SetSaveButton()
        Me.SetSaveButton_Base
    End Sub

#Region "Section 3"

#Region "Helper Functions"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form's encoding type is replaced only when Enctype holds a value; otherwise the form
        ' keeps its markup setting.
        If(Not String.IsNullOrEmpty(Enctype)) Then Page.Form.Enctype = Enctype
        
        AddHandler SaveButton.Click, AddressOf SaveButton_Click

        ' Controls saved to session by an earlier save are cleared on every Init, before any data
        ' is loaded.
        ClearControlsFromSession()
        ' Marks geo-location as disabled in session; a postback whose event target is
        ' isd_geo_location still causes a data reload in Page_Load.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        ' Builds a header script that replaces window.alert with an empty function when the page
        ' runs inside a frame whose id contains "Infiniteframe"; outside such a frame, alerts work
        ' normally.
        Dim infiScript As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        infiScript.Attributes.Add("type", "text/javascript")
        infiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        infiScript.ID = "InfiScript"
        Page.Header.Controls.Add(infiScript)
    End Sub
    Private Sub Base_RegisterPostback()
    End Sub
    

#End Region

#Region "Event Handlers"

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When no control with ID "Infiniteframe" is found on the page, the script added at Init
        ' is taken out of the header again.
        If FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiscript = FindControlRecursively("InfiScript")
            Page.Header.Controls.Remove(infiscript)
        End If
        ' Authorization runs before any data is loaded or bound.
        Authorize("")

        If (Not Me.IsPostBack) Then
            ' Set only on the first request; on postbacks the header text is restored from view
            ' state.
            ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem") 
        End If

        ' Data is reloaded on the first request and on postbacks raised by a child window or the
        ' geo-location target; other postbacks, such as a save click, keep the posted values.
        If (Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location") Then
            Me.LoadData()
        End If

        ' The title is recomputed on every request, including postbacks.
        Me.Page.Title = Me.ExpandResourceValue("{Title:Add} Applications")

        If (Not Me.IsPostBack) Then
            ' Registered only on the first request, so the page-size popup script is not run again
            ' on postbacks.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If

    End Sub
    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID reaches this method URL-encoded; a Nothing ID is passed on without
        ' decoding.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        ' When security is enabled and the user status is empty, the call is rejected before any
        ' field data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field value is HTML-encoded because the client shows it as popup content.
        value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)
        ' The array order differs from the parameter order: width comes before height, so a call
        ' with height 300 and width 500 returns 500 at index 4 and 300 at index 5.
        Return New Object () {title, closeBtnText, value, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Table, field and record are joined into the query string as given, and the whole URL is
        ' then attribute-encoded once, together with the title in alt.
        Dim imageSrc = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"
        ' Returns eight elements, one more than GetRecordFieldValue_Base, with Nothing in the last
        ' slot.
        Return New Object() {title, closeBtnText, imageSrc, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function
    Public Sub SetControl_Base(ByVal control as String)
        If control = "ApplicationsRecordControl" Then
            Me.SetApplicationsRecordControl()
        End If
    End Sub
    Public Sub SaveData_Base()
        ' The page itself holds no data; saving is entirely delegated to the record control.
        Me.ApplicationsRecordControl.SaveData()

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
    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)
        ' We only do the popup stuff when it is a popup (not a popcalendar, etc)
        If (CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup") Then
            ' The script key keeps the header script from being registered twice for one response.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader","QPopupCreateHeader();", True)
        End If
    End Sub

#End Region


#End Region

#Region "Section 4"

#Region "Helper Functions"
    Public Sub LoadData_Base()
        Try
            ' The transaction opens under the same condition that Page_Load uses to call LoadData,
            ' and the Finally block closes it under that same condition, so every start is matched
            ' by an end.
            If (Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location") Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If

            ' The page is bound before the record control loads, so the control's own LoadData and
            ' DataBind run after the page-level binding.
            Me.DataBind()

            Me.SetApplicationsRecordControl()
            Me.SetSaveButton()

            ' Control Initializations.
            Dim masterPage As System.Web.UI.MasterPage = Page.Master
            If (Not masterPage Is Nothing) Then
                ' When the master page has a menu named _MenuV, the Applications item is
                ' highlighted; pages without a master or menu skip this.
                Dim menu As BaseClasses.IMenuComponent = Page.Master.FindControl("_MenuV")
                If (Not menu Is Nothing) Then
                    menu.HiliteSettings = "ApplicationsMenuItem"
                End If
            End If
        Catch ex As Exception
            ' Load errors are shown to the user as a script alert instead of being rethrown, and
            ' the transaction is still ended in Finally.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If (Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location") Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Dim fe As New FormulaEvaluator
        ' Every caller-supplied variable is copied into the evaluator; a duplicate key would make
        ' Add throw.
        If (Not variables Is Nothing) Then
            Dim variableEnumerator As System.Collections.Generic.IEnumerator(Of  System.Collections.Generic.KeyValuePair(Of String,Object)) = variables.GetEnumerator
            Do While (variableEnumerator.MoveNext())
                fe.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
            Loop
        End If
        fe.CallingControl = Me
        fe.DataSource = dataSourceForEvaluate
        Dim resultObj As Object = fe.Evaluate(formula)
        ' A Nothing result becomes an empty string rather than an exception.
        If (resultObj Is Nothing) Then
            Return ""
        ElseIf (Not String.IsNullOrEmpty(format)) then
            ' The format is applied only when the formula does not call Format itself; for
            ' example, with format "c" and a formula containing "Format(", the result is returned
            ' through ToString unformatted.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
        End If
        Return resultObj.ToString()
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String 
        ' Defaults includeDS to true when the caller gives no value.
        Return EvaluateFormula(Formula, dataSourceForEvaluate, format, variables, true)
    End Function

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String 
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true)
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(Formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(Formula, Nothing, Nothing, Nothing, true)
    End Function

    Public Sub SetApplicationsRecordControl_Base()
        ' A hidden record control is neither loaded nor bound.
        If Me.ApplicationsRecordControl.Visible Then
            Me.ApplicationsRecordControl.LoadData()
            Me.ApplicationsRecordControl.DataBind()
        End If
    End Sub
    
    Public Sub SetSaveButton_Base()
        ' The onclick handler calls SubmitHRefOnce with the localized save text, which runs before
        ' the click posts back.
        SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
    End Sub
    
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        ' Stays true unless a Target return script is registered or the save fails.
        Dim shouldRedirect As Boolean = True    ' Should redirect at all save?
        Dim nextPage As String = ""
            
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()

            ' On a page refresh the save is skipped, but the transaction is still committed and
            ' the redirect logic still runs.
            If Not IsPageRefresh Then
                ApplicationsRecordControl.SaveData()
            End If

            CommitTransaction(sender)
            
            Dim dfkaCol As String = ""  ' Determine which column
            Dim returnType As String = ""   ' Determine by what?
            Dim formula As String = ""
            
            Dim returnValue As String = ""
            Dim colValue As String = ""
            
            ' Target, IndexField, Formula and DFKA are read from the URL only when present and are
            ' decrypted before use.
            If (Not String.IsNullOrEmpty(Me.Page.Request("Target"))) Then
                nextPage = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If
            If (Not String.IsNullOrEmpty(Me.Page.Request("IndexField"))) Then
                returnType = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
            End If
            If (Not String.IsNullOrEmpty(Me.Page.Request("Formula"))) Then
                formula = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
            End If
            If (Not String.IsNullOrEmpty(Me.Page.Request("DFKA"))) Then
                dfkaCol = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
            End If
            ' Both Target and IndexField are needed for return-value mode; Target alone only
            ' registers the add-button script with no values.
            If (nextPage <> "" AndAlso returnType <> "") Then

                If (Not Me.ApplicationsRecordControl Is Nothing AndAlso Not Me.ApplicationsRecordControl.DataSource Is Nothing) Then
                    ' colValue is the saved record's IndexField column, looked up by any of its
                    ' names.
                    colValue = Me.ApplicationsRecordControl.DataSource.GetValue(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(returnType)).ToString
                    If (formula <> "") Then
                        ' Use the formula
                        Dim vars As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                        ' The record is exposed to the formula under its table code name, so the
                        ' formula can refer to the table by that name.
                        vars.Add(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.ApplicationsRecordControl.DataSource)
                        returnValue = EvaluateFormula(formula, Me.ApplicationsRecordControl.DataSource, Nothing, vars)
                    
                    Else
                        ' Without DFKA the returned value equals the index value; with DFKA it is
                        ' that other column's value.
                        If DFKACol = "" Then
                            returnValue = colValue
                        Else
                            returnValue = Me.ApplicationsRecordControl.DataSource.GetValue(Me.ApplicationsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DFKACol)).ToString
                        End If
                    End If
                End If
                ' Falls back to the index value when no return value was set.
                If returnValue Is Nothing Then
                    returnValue = colValue
                End If
                ' Registers the return script in place of redirecting, which is why shouldRedirect
                ' is cleared.
                BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, nextPage, colValue, returnValue)
                shouldRedirect = False
            Else
                If (nextPage <> "") Then
                    BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, nextPage, Nothing, Nothing)
                    shouldRedirect = False
                End If
            End If
        Catch ex As Exception            
            ' Any failure, including one in the commit, rolls back, suppresses the redirect and
            ' marks the page as errored before alerting the message.
            RollBackTransaction(sender)
            shouldRedirect = False
            ErrorOnPage = True
            
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Runs after either commit or rollback, so the transaction opened at the top of the
            ' method is always ended.
            BaseClasses.Utils.DbUtils.EndTransaction()        
        End Try
            
        ' Controls are saved to session before redirecting back, so the previous page can read
        ' them.
        If shouldRedirect Then
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If
                
    End Sub

#End Region

  
#End Region

End Class
    
