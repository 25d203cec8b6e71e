#Region "Imports statements"

Option Strict On
Option Explicit On

Imports JobApplicationSystem.UI.Controls.Edit_User_Mobile
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region


#Region "Section 1: Do not modify this section."

Partial Public Class Edit_User_Mobile
    Inherits BaseApplicationPage
    
    ' Constructor, initialize event handling
    
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate
    ''' <summary>
    ''' The delegate is bound to the EvaluateFormula overload that matches its signature, so
    ''' data-source code can call back into this page's formula evaluation, which ends in
    ''' EvaluateFormula_Base.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
    End Sub 
    
    Public Overloads Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Overloads Sub LoadData()
        LoadData_Base
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Private Function EvaluateFormula( ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String,Object), ByVal includeDS As Boolean) As String
        ' This is the five-argument entry point that the shorter EvaluateFormula overloads in
        ' Section 2 all funnel into.
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        ' Handles Init, so the event wiring, the session reset and the script insertion in
        ' Page_InitializeEventHandlers_Base happen before Page_Load runs.
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub
    
    ' Controls
    Public WithEvents CancelButton As ImageButton
    Public WithEvents EmailLabel As Literal
    Public WithEvents FirstnameLabel As Literal
    Public WithEvents LastnameLabel As Literal
    Public WithEvents PageTitle As Literal
    Public WithEvents PasswordLabel As Literal
    Public WithEvents PhoneLabel As Literal
    Public WithEvents SaveButton As ImageButton
    Public WithEvents UsernameLabel As Literal
    ''' <summary>
    ''' This is the only data-bound child of the page: SetControl_Base, SaveData_Base,
    ''' SetUserRecordControl_Base and the save click all act on it.
    ''' </summary>
    Public WithEvents UserRecordControl As JobApplicationSystem.UI.Controls.Edit_User_Mobile.UserRecordControl
    Public WithEvents ValidationSummary1 As ValidationSummary
    
    Protected Overrides Sub SaveControlsToSession()
        SaveControlsToSession_Base
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base
    End Sub
    
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        LoadViewState_Base(savedState)
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
        Return SaveViewState_Base
    End Function
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Overrides Sub SaveData()
        SaveData_Base
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
        ' Any exception thrown by PreInit_Base is caught and discarded, so the page lifecycle
        ' continues with whatever language selection was already in effect.
        Try
            PreInit_Base
        Catch ex As Exception
        End Try
        
    End Sub
    
    ''' <summary>
    ''' This is exposed as a page web method, so client script can call it directly without a full
    ''' postback.
    ''' </summary>
    <System.Web.Services.WebMethodAttribute()> _
    Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    <System.Web.Services.WebMethodAttribute()> _
    Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    
    ''' <summary>
    ''' The base pre-render logic runs first, and the local postback registration hook runs after
    ''' it.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SetUserRecordControl()
        SetUserRecordControl_Base
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SetSaveButton()
        SetSaveButton_Base
    End Sub
    
End Class

#End Region

#Region "Section 2: This section can be modified."

'The following code can be modified.

Partial Public Class Edit_User_Mobile

    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)
        ' The form's Enctype is overwritten only when the page supplies a non-empty value;
        ' otherwise the form keeps its markup setting.
        If Not String.IsNullOrEmpty(Enctype) Then
                Me.Page.Form.Enctype = Enctype 
        End If
        ' SaveButton_Click is not declared with Handles, so this AddHandler is the only thing that
        ' connects a Save click to the save logic.
        AddHandler SaveButton.Click, AddressOf Me.SaveButton_Click
        ' Session-held control state is cleared on every Init, which happens before Page_Load and
        ' before the click handler runs.
        ClearControlsFromSession()

        ' The geolocation session value is reset to an error payload on every request; the same
        ' key is also accepted as an event target that reloads data in Page_Load.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        ' This client script replaces window.alert with a no-op only when the page is hosted in a
        ' frame whose element id contains "Infiniteframe". A page in a plain window, or in a frame
        ' with any other id, keeps its alerts.
        Dim infiScript As HtmlGenericControl = New HtmlGenericControl("script")
        infiScript.Attributes.Add("type", "text/javascript")
        infiScript.InnerHtml = "var iframeName = """";" & _
        "var bolea = ""False"";" & _
        "if(window.frameElement != null){" & _
            "iframeName =window.frameElement.id;" & _
        "}" & _
        "if(iframeName.indexOf(""Infiniteframe"") == -1){" & _
            "bolea = ""True"";" & _
        "}" & _
        "if (bolea == ""False"") {window.alert = function() {};}"
        
        ' The fixed ID lets Page_Load find this script by name and remove it.
        infiScript.ID = "InfiScript"
        Me.Page.Header.Controls.Add(infiScript)
    End Sub
    
    Private Sub Base_RegisterPostback()
    End Sub
        
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Protected Overridable Sub Page_Load( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Load
        ' When no control named "Infiniteframe" exists on this page, the alert-suppressing script
        ' added during Init is taken out of the header again.
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiScript As Control = Me.FindControlRecursively("InfiScript") 
            Me.Page.Header.Controls.Remove(infiScript)
        End If
        
        ' Authorization runs on every request, before any data is loaded or header text is set.
        Me.Authorize("")
        ' Enter your page load logic.
        If Not IsPostBack Then
            ' When the page loads initially set the header text.
            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If
        
        ' Data loads on the first GET, or on a postback whose event target is
        ' "ChildWindowPostBack" or "isd_geo_location". For example, a postback raised by the Save
        ' button skips LoadData, so the values the user typed are not rebound over.
        If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
            LoadData
        End If
        ' The title is reset on every request, including postbacks, after the resource tokens in
        ' the string are expanded.
        Me.Page.Title = ExpandResourceValue("{Title:Edit} User")

        If Not IsPostBack Then
            ' The popup startup script is registered only on the initial load, so it does not run
            ' again after each postback.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If
    End Sub
    
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID arrives URL-encoded from the client; it is decoded only when it is
        ' present.
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
            
        ' When security is enabled and the current user status is an empty string, the call fails
        ' with UnauthorizedAccessException before any field data is read.
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim fieldValue As String = Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        
        ' Encode and display any html
        fieldValue = Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        
        ' The client expects this array order: title, close text, encoded value, persist flag,
        ' then width before height, which reverses the parameter order, and finally the scrollbar
        ' flag.
        Return new Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function
    
    ''' <summary>
    ''' Unlike GetRecordFieldValue_Base, this method makes no user-status check and reads no data.
    ''' It only builds markup that points at the shared export page.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' For example, tableName "User", columnName "Photo" and recordID "5" produce
        ' "../Shared/ExportFieldValue.aspx?Table=User&Field=Photo&Record=5".
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        Dim fieldValue As String = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & """ src =""" & HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
        
        ' This array has the same first seven slots as GetRecordFieldValue_Base, plus an eighth
        ' slot that is always Nothing.
        Return new Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function
    
    ''' <summary>
    ''' Only the name "UserRecordControl" is recognised; any other name, including Nothing, does
    ''' nothing.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)
        Select Case control
            Case "UserRecordControl"
                Me.SetUserRecordControl
        End Select
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SaveData_Base()
        ' Saving is fully delegated to the record control; the page holds no fields of its own to
        ' persist.
        Me.UserRecordControl.SaveData
    End Sub
    
    Protected Sub SaveControlsToSession_Base()
        MyBase.SaveControlsToSession
    End Sub
    
    Protected Sub ClearControlsFromSession_Base()
        MyBase.ClearControlsFromSession
    End Sub
    
    Protected Sub LoadViewState_Base(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
    End Sub
    
    Protected Function SaveViewState_Base() As Object
        Return MyBase.SaveViewState()
    End Function
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub PreInit_Base()
        ' This runs in PreInit, early enough for the language choice to apply before controls are
        ' created.
        GetSelectedLanguage()

    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The popup header script is added only when the decrypted RedirectStyle URL parameter
        ' equals "Popup"; with any other value or no value, nothing is registered.
        If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub LoadData_Base()
        ' This method uses Business Logic classes to retrieve the data to be displayed on this page.
        
        Try
        
            'Start "Services Server" and "Database Server" transactions
            If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                ' This uses the same condition as Page_Load and the Finally block, so
                ' EndTransaction runs exactly when StartTransaction did.
                Utils.DbUtils.StartTransaction
            End If
            
            ' Bind the databound controls to their data.
            Me.DataBind
            
            ' Set the properties on the data repeater controls
            Me.SetUserRecordControl
            
            ' This attaches the click-once client script to Save each time the data loads.
            Me.SetSaveButton
            
            ' Hilite the navigation menu.
            Dim mstPage As MasterPage = Me.Master
            If Not mstPage Is Nothing Then
                ' The menu is looked up on the master page by the ID "_MenuV". A missing master
                ' page, a missing control, or a control that is not a menu component leaves the
                ' menu unhighlighted.
                Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                If Not menuComponent Is Nothing Then
                    menuComponent.HiliteSettings = "UserMenuItem"
                End If
            End If
            
        Catch ex As Exception
            ' A load failure is not rethrown; the user sees its message in a JavaScript alert, and
            ' the page still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
        
            'Close the connection
            
            If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                Utils.DbUtils.EndTransaction
            End If
            
        End Try
    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String,Object), ByVal includeDS As Boolean) As String
        ' A fresh evaluator is created on each call, so variables from earlier calls never carry
        ' over.
        Dim e As New FormulaEvaluator(Nothing)
        If variables IsNot Nothing Then
            ' Each caller-supplied variable is copied into the evaluator. A duplicate key would
            ' make Add throw, but a dictionary source cannot contain one.
            Dim variableEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While variableEnumerator.MoveNext
                e.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
            Loop
        End If
        e.CallingControl = Me
        e.DataSource = dataSourceForEvaluate
        Dim result As Object = e.Evaluate(formula)
        ' A formula that evaluates to Nothing yields an empty string, whatever format was
        ' requested.
        If result Is Nothing Then
            Return ""
        Else
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not already call Format(). For
                ' example, a result of 12.5 with formula "Amount" and format "C" goes through
                ' Format, while the same format with formula "Format(Amount, 'C')" returns
                ' result.ToString unchanged.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(")<0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If
            Return result.ToString
        End If
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String,Object)) As String
        ' This overload always sets includeDS to True.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Format and variables default to Nothing, so the raw ToString of the result is returned.
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true)
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        ' This overload has no data source record, so the formula can use only whatever the
        ' evaluator resolves without one.
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        ' This is the simplest form: no record, no format, no variables, and includeDS set to
        ' True.
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, true)
    End Function

    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SetUserRecordControl_Base()
        
        ' Control 'UserRecordControl' - Set the properties.
        If Me.UserRecordControl.Visible Then
        
            ' The record control is loaded and bound only while it is visible; a hidden control
            ' keeps its previous state.
            Me.UserRecordControl.LoadData
            Me.UserRecordControl.DataBind
        
        End If

    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SetSaveButton_Base()
       ' The button text is taken from the "Txt:SaveRecord" resource and passed to SubmitHRefOnce
       ' in the onclick handler.
       SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")

    End Sub
    
    ' To customize, override this method in Edit_User_Mobile.aspx.vb
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        ' This starts as True and stays True only when the save succeeds and no Target URL was
        ' supplied; only in that case does the user return via RedirectBack.
        Dim shouldRedirect As Boolean = true
        Dim url as String = ""
        
        Try
            ' Enclose all database retrieval/update code within a Transaction boundary
            Utils.DbUtils.StartTransaction
            
            ' On a browser refresh of the same post, the save is skipped, but the transaction is
            ' still committed and navigation still proceeds.
            If (Not Me.IsPageRefresh) Then  
                
                Me.UserRecordControl.SaveData()
                
            End If
            
            ' The commit happens before the navigation parameters are read, so a failure while
            ' building the navigation script still reaches the Catch, which then calls
            ' RollBackTransaction after this commit has already run.
            CommitTransaction(sender)
            
            
            ' Code for ProcedureStep Navigate to URL centered on current pop up window [0005]
            Dim IndexField As String = "" 
            Dim Formula As String = "" 
            Dim ValueField As String = "" 
            Dim theValue As String = "" 
            Dim IndexFieldValue As String = "" 
            ' Each navigation parameter is decrypted only when its raw query value is present;
            ' otherwise it keeps its empty default.
            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                url = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If
            If(Not String.IsNullOrEmpty(Me.Page.Request("IndexField"))) Then
                IndexField = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField") 
            End If
            If(Not String.IsNullOrEmpty(Me.Page.Request("Formula"))) Then
                Formula = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula") 
            End If
            If(Not String.IsNullOrEmpty(Me.Page.Request("DFKA"))) Then
                ValueField = CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA") 
            End If

            ' With both Target and IndexField, the script receives the record's values. With
            ' Target alone, it receives Nothing for both values. With no Target, the page
            ' redirects back.
            If url <> "" AndAlso IndexField <> ""  Then

                           
                ' The record values are read only when the record control and its data source both
                ' exist. If either is missing, IndexFieldValue and theValue stay empty.
                If  Not (Me.UserRecordControl Is Nothing) AndAlso Not (Me.UserRecordControl.DataSource Is Nothing) Then
                
                    ' IndexField is resolved against the record's column list by any of the
                    ' column's names, and the stored value is converted to text.
                    IndexFieldValue = Me.UserRecordControl.DataSource.GetValue(Me.UserRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(IndexField)).ToString()
                    

                    ' Code for ProcedureStep Navigate to URL centered on current pop up window [0006]

                    If Formula <> "" Then
                        ' The record itself is exposed to the formula under its table code name,
                        ' alongside being passed as the data source.
                        Dim Variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()    
                        Variables.Add(Me.UserRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.UserRecordControl.DataSource)
                        theValue = Me.EvaluateFormula(Formula, Me.UserRecordControl.DataSource, Nothing, Variables) 

                    ElseIf ValueField = "" Then 

                        ' When there is no formula and no DFKA value column, the index value is
                        ' used as both the key and the displayed value.
                        theValue = IndexFieldValue

                    Else

                        ' DFKA names a second column whose text becomes the displayed value, while
                        ' IndexFieldValue stays the key.
                        theValue = Me.UserRecordControl.DataSource.GetValue(Me.UserRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(ValueField)).ToString()

                    End If

                End If

                ' This falls back to the index value if the display value came back as Nothing.
                If  theValue Is Nothing Then
                    theValue = IndexFieldValue
                End If

                ' Navigation happens through the registered client script rather than a server
                ' redirect, so the redirect flag is cleared right after.
                Utils.MiscUtils.RegisterAddButtonScript(Me, url, IndexFieldValue, theValue)

                ' Switched to false to avoid unwanted navigation.
                shouldRedirect = False

            ElseIf url <> "" Then 

                Utils.MiscUtils.RegisterAddButtonScript(Me, url, Nothing, Nothing)

                ' Switched to false to avoid unwanted navigation.
                shouldRedirect = False

            End If

            
            
        Catch ex As Exception
        
            ' Any failure, whether during the save or while building navigation, rolls back,
            ' cancels the redirect, marks the page as in error, and reports the message in an
            ' alert.
            RollBackTransaction(sender)
            shouldRedirect = false
            Me.ErrorOnPage = true
        
            ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' This runs on both success and failure, after either commit or rollback, to close the
            ' transaction scope.
            Utils.DbUtils.EndTransaction
        End Try
        
    
        ' Redirect back to the return page using the
        ' return URL in the query string
        
        If shouldRedirect Then
            ' Control state is saved to session just before redirecting, so the return page can
            ' restore it.
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()            
        End If
        
    End Sub
    
End Class

#End Region

#Region "Section 3: Do not modify this section."

Namespace Controls.Edit_User_Mobile
    ''' <summary>
    ''' This declares no members of its own; all loading, binding and saving behaviour the page
    ''' calls on it comes from BaseUserRecordControl.
    ''' </summary>
    Public Class UserRecordControl
        Inherits BaseUserRecordControl
    End Class
End Namespace

#End Region
