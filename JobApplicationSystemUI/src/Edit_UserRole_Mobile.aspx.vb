Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports System.Data
Imports System.Data.SqlClient
Imports JobApplicationSystem.Data

Partial Public Class Edit_UserRole_Mobile
    Inherits BaseApplicationPage

    ''' <summary>
    ''' Public delegate bound to this page's EvaluateFormula, so code that receives it evaluates
    ''' formulas through the page's own evaluation context.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    Public Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub

    ''' <summary>
    ''' This wrapper and the others like it forward to a _Base counterpart further down, so behavior
    ''' can be changed here without editing the _Base implementations.
    ''' </summary>
    Public Sub LoadData()

        LoadData_Base()

    End Sub

    ''' <summary>
    ''' Target of EvaluateFormulaDelegate and of every shorter overload; all formula evaluation on
    ''' the page funnels through here to EvaluateFormula_Base.
    ''' </summary>
    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on Init, before Load, so the Save button handler and the header script exist before
    ''' Page_Load inspects or removes them.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    ''' <summary>
    ''' Both session overrides reach the base-class implementation through _Base methods that call
    ''' MyBase, which avoids recursing back into these overrides.
    ''' </summary>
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

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub

    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    ''' <summary>
    ''' Any exception from selecting the language is swallowed, so page creation continues without
    ''' it.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception

            'no caching work around for system.web 2.0.50727.312

        End Try
    End Sub

#Region "Ajax Methods"
    ''' <summary>
    ''' Page methods must be Shared to be callable from client script; both return an object array
    ''' that the client popup code reads by position.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, _
                                               ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, _
                                              ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function
#End Region

    ''' <summary>
    ''' The base pre-render runs first; Base_RegisterPostback has an empty body, so this adds
    ''' nothing beyond it.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()

    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Attached to SaveButton.Click by AddHandler in Page_InitializeEventHandlers_Base rather than
    ''' by a Handles clause.
    ''' </summary>
    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        SaveButton_Click_Base(sender, args)

    End Sub

    Public Sub SetUserRoleRecordControl()

        SetUserRoleRecordControl_Base()

    End Sub

    Public Sub SetSaveButton()

        SetSaveButton_Base()

    End Sub

#End Region

#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Runs on every request, including postbacks, because the click handler and header script must
    ''' be re-added each time the page is rebuilt.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The form's encoding type is overridden only when the page supplies a non-empty one.
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If

        AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

        ' Calls the overridable ClearControlsFromSession, so on every Init any control state saved
        ' to session by an earlier request is dropped.
        Me.ClearControlsFromSession()

        ' Seeds the geo-location session entry with a disabled-location error document, so readers
        ' of it see an error rather than a missing value.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

        ' The script is given the fixed ID InfiScript so that Page_Load can find it and remove it
        ' again.
        Dim InfiScript As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        InfiScript.Attributes.Add("type", "text/javascript")
        ' The script checks whether the page is inside a frame whose id contains Infiniteframe;
        ' only in that case does it replace window.alert with a function that does nothing,
        ' suppressing alerts.
        InfiScript.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
        InfiScript.ID = "InfiScript"
        Me.Page.Header.Controls.Add(InfiScript)

    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

#End Region

#Region "Page Event Handlers"

    ''' <summary>
    ''' Order matters here: script cleanup, then authorization, then data loading, so unauthorized
    ''' requests are handled before any database work.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If no control named Infiniteframe exists, the InfiScript added during Init is taken out
        ' of the header again, so it is only emitted when that frame control is on the page.
        If Not Me.FindControlRecursively("Infiniteframe") Is Nothing Then
        Else
            Dim InfiScript As Control
            InfiScript = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(InfiScript)
        End If


        ' An empty string is passed as the role list argument.
        Authorize("")

        ' The validation summary header is set only on the first request and is carried across
        ' postbacks by the control's own state.
        If Not Me.IsPostBack Then

            Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")

        End If

        'Load data from database only if (the page is being requested for the first time OR if the page is being reloaded 
        'with a Post-Back from a child window)
        If Not Me.IsPostBack OrElse (Me.IsPostBack AndAlso ( _
                Me.Request("__EVENTTARGET") = "ChildWindowPostBack") _
            OrElse ( _
                Me.Request("__EVENTTARGET") = "isd_geo_location")) Then

            ' LoadData_Base repeats this same condition to decide whether to open and close a
            ' transaction, so the two checks must stay identical.
            LoadData()

        End If

        Me.Page.Title = Me.ExpandResourceValue("{Title:Edit} User Role")

        If Not (Me.IsPostBack) Then

            ' Registered only on the first request, so the page-size popup script does not run
            ' again on postbacks.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)

        End If

    End Sub

#End Region

#Region "Web Methods"

    ''' <summary>
    ''' Throws UnauthorizedAccessException when security is enabled and the user status is empty;
    ''' otherwise returns the field value HTML-encoded for display in a client popup.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, _
                                               ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' The client sends the record ID URL-encoded; a Nothing ID is passed on to GetFieldData
        ' unchanged.
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If


        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        Dim puStr As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        puStr = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(puStr)
        ' Note the array order puts width before height, the reverse of the parameter order;
        ' client code reads these by index.
        Return New Object() {title, closeBtnText, puStr, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}

    End Function

    ''' <summary>
    ''' Unlike GetRecordFieldValue_Base, no lookup happens here: the popup content is an image tag
    ''' whose source URL loads the column value.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, _
                                               ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        ' Each piece is attribute-encoded, so a title containing a quote cannot end the alt
        ' attribute early.
        Dim puStr As String = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' Returns eight elements, one more than GetRecordFieldValue_Base, with a trailing Nothing
        ' in the last slot.
        Return New Object() {title, closeBtnText, puStr, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Only the name UserRoleRecordControl is recognized; any other name is ignored without error.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)

        Select Case control

            Case "UserRoleRecordControl"
                SetUserRoleRecordControl()

        End Select

    End Sub

    ''' <summary>
    ''' The page stores nothing itself; saving is delegated entirely to the record control.
    ''' </summary>
    Public Sub SaveData_Base()

        UserRoleRecordControl.SaveData()

    End Sub

    ''' <summary>
    ''' These _Base methods call MyBase directly; calling the overridable Me versions would loop
    ''' back into the overrides above.
    ''' </summary>
    Protected Overloads Sub SaveControlsToSession_Base()

        MyBase.SaveControlsToSession()

    End Sub

    Protected Overloads Sub ClearControlsFromSession_Base()

        MyBase.ClearControlsFromSession()

    End Sub

    Protected Overloads Sub LoadViewState_Base(ByVal savedState As Object)

        MyBase.LoadViewState(savedState)

    End Sub

    Protected Overloads Function SaveViewState_Base() As Object

        Return MyBase.SaveViewState()

    End Function

    ''' <summary>
    ''' Runs during PreInit so the selected language is in place before controls are created and
    ''' resources are read.
    ''' </summary>
    Public Sub PreInit_Base()

        GetSelectedLanguage()

    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)

        ' The parameter is read from the encrypted URL; when RedirectStyle is Popup, the client
        ' builds a popup header at startup.
        If DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)

        End If

    End Sub

    ''' <summary>
    ''' Errors during loading are caught and shown as a script alert rather than failing the
    ''' request, so the page still renders.
    ''' </summary>
    Public Sub LoadData_Base()

        Try

            ' Opens a transaction only on a first request, or when the postback target is
            ' ChildWindowPostBack or isd_geo_location; a Save button postback takes neither path
            ' and manages its own transaction.
            If Not Me.IsPostBack OrElse (Me.IsPostBack AndAlso ( _
                    Me.Request("__EVENTTARGET") = "ChildWindowPostBack") _
                OrElse ( _
                    Me.Request("__EVENTTARGET") = "isd_geo_location")) Then

                DbUtils.StartTransaction()

            End If

            ' The page is bound before the record control is loaded and bound, so the record
            ' control binds last and keeps its own values.
            Me.DataBind()

            SetUserRoleRecordControl()

            SetSaveButton()

            ' A master page without a _MenuV control leaves the menu highlight unchanged.
            If Not Me.Master Is Nothing Then

                Dim menu As BaseClasses.IMenuComponent = Me.Master.FindControl("_MenuV")

                If Not (menu Is Nothing) Then
                    menu.HiliteSettings = "UserRoleMenuItem"
                End If

            End If

        Catch ex As Exception

            ' Only the exception message reaches the user; the Finally block still closes the
            ' transaction.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

        Finally

            ' Mirrors the opening condition exactly, so EndTransaction runs only when
            ' StartTransaction did.
            If Not Me.IsPostBack OrElse (Me.IsPostBack AndAlso ( _
                    Me.Request("__EVENTTARGET") = "ChildWindowPostBack") _
                OrElse ( _
                    Me.Request("__EVENTTARGET") = "isd_geo_location")) Then

                DbUtils.EndTransaction()

            End If

        End Try

    End Sub

    '
    ' This method is called when the central formula evaluator is called from this page. Because each page can have different requirements
    ' for the default context, this method enables the page to override the 'default' context to its own defined context.
    ' So for e.g., if you define the variable 'x' as the current Order record, then you can refer to any field in the Order
    ' record by prefixing it with 'x.'. For e.g. x.OrderDate to refer to the Order Date field of the current order.
    ' In this case, any unqualified names e.g. OrderDate will always refer to the fields of the base order - the one specified via
    ' the DataSource property of the page.
    ' Similarly, you can use the table name itself as a variable when you have only one record of that type e.g. User.FirstName refers
    ' to the FirstName field of the User table.
    '
    Public Overridable Overloads Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        ' A null formula yields an empty string without creating an evaluator.
        If formula Is Nothing Then Return ""

        Dim evaluator As New FormulaEvaluator()

        ' Caller-supplied variables are copied into the evaluator, letting a formula refer to a
        ' record by name, such as a table code name bound to the saved record.
        If Not (variables Is Nothing) Then
            Dim enum1 As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()

            While (enum1.MoveNext())

                evaluator.Variables.Add(enum1.Current.Key, enum1.Current.Value)
            End While


        End If

        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate

        ' The page is set as the calling control and the given record as the data source before
        ' evaluation.
        Dim v As Object = evaluator.Evaluate(formula)

        If v Is Nothing Then Return ""

        ' The format is applied only when the formula does not already call Format(; for example,
        ' x.Amount with format C is formatted here, but Format(x.Amount, ...) is returned as
        ' evaluated.
        If Not format Is Nothing AndAlso format <> "" Then

            If formula Is Nothing OrElse formula = "" OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(v, format)
            End If
        End If

        ' A null evaluation result returns an empty string before this point, so ToString is never
        ' called on Nothing.
        Return v.ToString()

    End Function

    ''' <summary>
    ''' Shorter overloads fill the missing arguments with Nothing and pass includeDS as True unless
    ''' the caller supplies it.
    ''' </summary>
    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)

    End Function

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)

    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)

    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)

    End Function

    ''' <summary>
    ''' A hidden record control is neither loaded nor bound; when visible, its data is loaded before
    ''' DataBind so binding sees the current record.
    ''' </summary>
    Public Sub SetUserRoleRecordControl_Base()

        If Me.UserRoleRecordControl.Visible Then

            Me.UserRoleRecordControl.LoadData()
            Me.UserRoleRecordControl.DataBind()

        End If

    End Sub

    Public Sub SetSaveButton_Base()

        ' The button's label text comes from the Txt:SaveRecord resource and is passed to
        ' SubmitHRefOnce on the client.
        SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & Me.GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")

    End Sub


    ''' <summary>
    ''' Saves inside a transaction, then either registers a script for the opening page when Target
    ''' is given, or redirects back; any error rolls back and keeps the user on the page.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Dim doPageRedirect As Boolean = True

        Dim targetPageParam As String = ""

        Try

            ' This transaction is independent of LoadData_Base, which does not open one on a Save
            ' button postback.
            DbUtils.StartTransaction()

            ' On a page refresh the save is skipped, but the commit and return handling below
            ' still run.
            If Not IsPageRefresh Then
                Me.UserRoleRecordControl.SaveData()
            End If


            Me.CommitTransaction(sender)

            Dim indexField As String = ""
            Dim selectedRecID As String = ""
            Dim displayFieldKeyValue As String = ""

            ' The raw request value is checked for presence, but the value used is the decrypted
            ' URL parameter.
            If Not (Me.Page.Request("Target") Is Nothing OrElse Me.Page.Request("Target") = "") Then
                targetPageParam = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If

            If Not (Me.Page.Request("IndexField") Is Nothing OrElse Me.Page.Request("IndexField") = "") Then
                indexField = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
            End If

            Dim formula As String = ""

            If Not (Me.Page.Request("Formula") Is Nothing OrElse Me.Page.Request("Formula") = "") Then
                formula = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
            End If

            Dim displayField As String = ""

            If Not (Me.Page.Request("DFKA") Is Nothing OrElse Me.Page.Request("DFKA") = "") Then
                displayField = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
            End If

            ' With both Target and IndexField set, the saved record's key and display text go back
            ' to the caller. For example, with Target set, IndexField set to a key column, and no
            ' Formula or DFKA, both values are the key column value.
            If targetPageParam <> "" AndAlso indexField <> "" Then

                If Not (Me.UserRoleRecordControl Is Nothing) AndAlso Not (Me.UserRoleRecordControl.DataSource Is Nothing) Then
                    ' The column is found by any of its names, and its value on the just-saved
                    ' record becomes the selected ID.
                    selectedRecID = DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord).GetValue(DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString

                    ' Precedence for the display text: a Formula wins, then the record ID when
                    ' DFKA is empty, then the value of the DFKA column.
                    If formula <> "" Then

                        Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
                        variables.Add(DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.TableCodeName, Me.UserRoleRecordControl.DataSource)

                        displayFieldKeyValue = EvaluateFormula(formula, DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord), Nothing, variables)

                    ElseIf displayField = "" Then

                        displayFieldKeyValue = selectedRecID

                    Else

                        displayFieldKeyValue = DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord).GetValue(DirectCast(Me.UserRoleRecordControl.DataSource, PrimaryKeyRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(displayField)).ToString

                    End If

                End If

                If (displayFieldKeyValue Is Nothing) Then
                    displayFieldKeyValue = selectedRecID
                End If

                ' Registering this script replaces the redirect, so doPageRedirect is turned off.
                MiscUtils.RegisterAddButtonScript(Me, targetPageParam, selectedRecID, displayFieldKeyValue)

                doPageRedirect = False

            ElseIf targetPageParam <> "" Then
                ' Only Target is known here, so the script is registered with no ID and no display
                ' value.
                MiscUtils.RegisterAddButtonScript(Me, targetPageParam, Nothing, Nothing)

                doPageRedirect = False
            End If

        Catch ex As Exception

            ' Any failure, whether in the save or in building the return values, rolls back,
            ' cancels the redirect and flags the page as in error.
            RollBackTransaction(sender)
            doPageRedirect = False
            Me.ErrorOnPage = True

            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

        Finally

            ' Runs whether the save succeeded or failed, closing the transaction opened at the
            ' start of the method.
            DbUtils.EndTransaction()

        End Try

        ' Redirect back to the calling page if no error occurred.
        If doPageRedirect = True Then
            ' Control state is saved to session before redirecting back, so the calling page's
            ' state can be restored.
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If

    End Sub


#End Region

End Class
