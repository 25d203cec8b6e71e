#Region "Imports statements"

Imports System.Collections.Generic
Imports System.Web

Imports BaseClasses
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

''' <summary>
''' Edit page for one education record. Page_Load loads data through LoadData, and LoadData_Base
''' binds the page and the record control inside a database transaction. The save button runs
''' SaveButton_Click_Base, which saves the record control, commits, and then either registers an
''' add-button return script or redirects back. Most public members only forward to a matching _Base
''' method.
''' </summary>
Public Class Edit_Education_Mobile
    Inherits BaseApplicationPage

    ''' <summary>
    ''' Delegate bound to the private five-argument EvaluateFormula overload, so data-source code
    ''' can evaluate formulas in the context of this page.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Page-Level Events"

#Region "Page_InitializeEventHandlers"

    ''' <summary>
    ''' Runs on Init, so the save handler is attached before ASP.NET raises postback click events
    ''' later in the page cycle.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub 'Page_InitializeEventHandlers

    ''' <summary>
    ''' Runs these steps in order: set the form enctype, attach the save handler, clear the
    ''' session-held controls, store the geo-location session value, then add the header script.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)
        ' This method assigns the methods to various events
        ' raised by the webcontrols and the page itself.

        If Not String.IsNullOrEmpty(Me.Enctype) Then
            ' Set the enctype
            Me.Page.Form.Enctype = Me.Enctype
        End If

        ' Add the onclick event to the SaveButton
        AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click


        ' Clear session data for the base controls on the page
        ClearControlsFromSession()


        ' Set session parameters required for capturing the geo location
        Dim locationXml As String = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        ' Stores fixed XML that reports location capture as disabled. It uses the session key
        ' whose name is also one of the __EVENTTARGET values that Page_Load and LoadData_Base
        ' treat as a reload request.
        System.Web.HttpContext.Current.Session("isd_geo_location") = locationXml

        'Clear Onlide Id when login information changed
        Dim script As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        script.Attributes.Add("type", "text/javascript")
        ' Outside any frame, iframeName stays "" and indexOf returns -1, so bolea becomes "True"
        ' and alerts work. Inside a frame whose id contains "Infiniteframe", bolea stays "False"
        ' and window.alert is replaced by a no-op, which hides alerts such as the ones
        ' RegisterJScriptAlert emits.
        script.InnerHtml = "var iframeName = """";" & _
                               "var bolea = ""False"";" & _
                               "if(window.frameElement != null){" & _
                               "iframeName =window.frameElement.id;" & _
                               "}" & _
                               "if(iframeName.indexOf(""Infiniteframe"") == -1){" & _
                               "bolea = ""True"";" & _
                               "}" & _
                               "if (bolea == ""False"") {" & _
                               "window.alert = function() {};" & _
                               "}"
        ' The fixed ID lets Page_Load find and remove this script again.
        script.ID = "InfiScript"
        Page.Header.Controls.Add(script)
    End Sub 'Page_InitializeEventHandlers_Base

    Private Sub Base_RegisterPostback()
    End Sub

#End Region

#Region "Load"

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Call method to remove duplicate Infiniteframe script
        If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            ' When no control named Infiniteframe exists on the page, the InfiScript added during
            ' Init is removed from the header, so the alert-suppressing script is only sent when
            ' that control is present.
            Dim InfiScript As System.Web.UI.Control
            InfiScript = Me.FindControlRecursively("InfiScript")
            Me.Page.Header.Controls.Remove(InfiScript)
        End If

        ' Check if the user has access to this page.
        Authorize("")


        ' Set the error message to be displayed in the validation summary
        If Not IsPostBack Then
            ' Set only on the first request; on postbacks the control keeps the value through view
            ' state.
            Me.ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' On first load, and if not being loaded from a "live" popup parent,
        ' then load data from database into form fields.
        If (Not IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            ' Loads from the database on the first request and on the two named postback targets.
            ' On other postbacks the controls keep the posted values, which a reload would
            ' overwrite.
            Me.LoadData()
        End If
        ' The {Title:Edit} token is expanded through resources before it becomes the browser
        ' title.
        Me.Page.Title = ExpandResourceValue("{Title:Edit} Education")

        'Call method to open popup page.
        If Not IsPostBack Then
            Dim popupScriptString As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Built only on the first request and registered under the key "PopupScript", so
            ' ScriptManager emits it once per page.
            popupScriptString.Append("openPopupPage('QPageSize');")

            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "PopupScript", popupScriptString.ToString, True)
        End If
    End Sub 'Page_Load

#End Region

#Region "GetRecord"

    ''' <summary>
    ''' Page method callable from client script. It only forwards to the _Base version.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            ' The record ID arrives URL-encoded. A Nothing ID skips decoding and goes to the
            ' lookup unchanged.
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        'Code to get the string data
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        ' Reached only when security is disabled or the current user status is non-empty;
        ' otherwise the line above throws UnauthorizedAccessException. The field text is then
        ' HTML-encoded, so it is returned as display text rather than markup.
        Dim contents As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        contents = NetUtils.EncodeStringForHtmlDisplay(contents)
        ' Callers read the array by position: title, close text, content, persist, width, height,
        ' scrollbar. Width comes before height, in the opposite order from the parameters.
        Return New Object() {title, closeBtnText, contents, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Reads no data itself. It returns an IMG tag whose source is ExportFieldValue.aspx, with
    ''' table, field and record in the query string, so the browser fetches the image when the tag
    ''' is shown.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        'Code to get the Image
        Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
        ' Both the title and the URL are attribute-encoded before going inside the quoted alt and
        ' src values.
        Dim imageString As String = "<IMG alt =" & """" & HttpUtility.HtmlAttributeEncode(title) & """" & " src =" & """" & HttpUtility.HtmlAttributeEncode(imageUrl) & """" & "/>"

        ' Same positional layout as GetRecordFieldValue_Base, plus an eighth element that is
        ' Nothing.
        Return New Object() {title, closeBtnText, imageString, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

#End Region

#Region "Page Events"

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        ' Runs after the base page's PreRender work.
        Base_RegisterPostback()


    End Sub 'BasePage_PreRender

#End Region

#End Region

    ''' <summary>
    ''' Attached with AddHandler in Page_InitializeEventHandlers_Base rather than with a Handles
    ''' clause.
    ''' </summary>
    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        SaveButton_Click_Base(sender, args)
    End Sub

#Region "Set Methods"

#Region "Set Record Controls"

    ''' <summary>
    ''' Called from LoadData_Base during a load and from SetControl_Base when a caller asks for this
    ''' control by name.
    ''' </summary>
    Public Sub SetEducationRecordControl()
        SetEducationRecordControl_Base()
    End Sub

#End Region

#Region "Set Other Properties"

    ''' <summary>
    ''' Called from LoadData_Base after the record control is set.
    ''' </summary>
    Public Sub SetSaveButton()
        SetSaveButton_Base()
    End Sub

#End Region


#End Region

#Region "Control Properties"

    Public WithEvents ApplicationID As DropDownList

    Public WithEvents ApplicationIDLabel As Literal

    Public WithEvents AttendedFromLabel As Literal

    Public WithEvents AttendedToLabel As Literal

    Public WithEvents CancelButton As ImageButton

    Public WithEvents CreditHoursCompletedLabel As Literal

    ''' <summary>
    ''' Holds the edited record. Loading, binding, saving and the DataSource used after a save all
    ''' go through this control.
    ''' </summary>
    Public WithEvents EducationRecordControl As JobApplicationSystem.UI.Controls.Edit_Education_Mobile.EducationRecordControl

    Public WithEvents GraduateLabel As Literal

    Public WithEvents MajorLabel As Literal

    Public WithEvents MinorLabel As Literal

    Public WithEvents PageTitle As Literal

    Public WithEvents SaveButton As ImageButton

    Public WithEvents SchoolLocationLabel As Literal

    Public WithEvents SchoolNameLabel As Literal

    Public WithEvents ValidationSummary1 As ValidationSummary

#End Region

#Region "Utility Functions"

    Public Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub

    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Private target of the delegate field and of the shorter overloads, which fill in defaults
    ''' before reaching EvaluateFormula_Base.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Saving the page means saving the record control only.
    ''' </summary>
    Public Overrides Sub SaveData()
        SaveData_Base()
    End Sub


    ''' <summary>
    ''' Dispatches by control name through SetControl_Base.
    ''' </summary>
    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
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

#End Region

#Region "Page_PreInit method"

    ''' <summary>
    ''' Any exception from PreInit_Base is caught and discarded, so the request continues with
    ''' whatever language state exists.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
        Try
            PreInit_Base()
        Catch ex As Exception
        End Try
    End Sub 'Page_PreInit

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        ' Adds the popup header script when the redirect style asks for it.
        Page_PreRender_Base(sender, e)
    End Sub

#End Region

#Region "State Management"

    Public Sub LoadData_Base()
        Try
            ' Same condition as in Page_Load. The transaction opens only when data is read from
            ' the database. The Finally block repeats the test, so EndTransaction runs exactly
            ' when StartTransaction did, even if LoadData is called from somewhere else.
            If ((Not IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                ' Load the data into UI controls.
                DbUtils.StartTransaction()
            End If

            ' Binds the page first, then sets up the record control and the button.
            Me.DataBind()

            ' Enable the required Controls on the page
            SetEducationRecordControl()

            SetSaveButton()

            If Not Me.Master Is Nothing Then
                ' The CType returns Nothing when the master has no _MenuV control. A control of
                ' another type throws InvalidCastException, which the Catch below reports.
                Dim menu As IMenuComponent = CType(Me.Master.FindControl("_MenuV"), IMenuComponent)
                If Not menu Is Nothing Then
                    menu.HiliteSettings = "EducationMenuItem"
                End If
            End If
        Catch __ex As Exception
            ' Any load error becomes a client alert instead of an error page. The Finally block
            ' still closes the transaction.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", __ex.Message)
        Finally
            If ((Not IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies each caller variable into a new evaluator, passes this page and the data source to
    ''' it, and then evaluates the formula.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        Dim evaluator As New FormulaEvaluator()

        If Not variables Is Nothing Then
            Dim variableList As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator

            While variableList.MoveNext
                evaluator.Variables.Add(variableList.Current.Key, variableList.Current.Value)
            End While
        End If

        evaluator.CallingControl = Me

        ' Set the DS
        evaluator.DataSource = dataSourceForEvaluate

        Dim result As Object = evaluator.Evaluate(formula)
        If (result Is Nothing) Then
            ' A Nothing result becomes an empty string, so callers never receive Nothing.
            Return ""

        ElseIf Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula has no Format( call of its own. For
            ' example, formula "Format(x, ""c"")" with format "c" is returned as evaluated, while
            ' an empty formula with format "c" is formatted.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If

        Return result.ToString
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        ' Four-argument form; the data source is included by default.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Passes no data source, so the formula can use only what the evaluator and the page provide.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Save handler. A transaction wraps the save and the return-value handling. If either fails,
    ''' the transaction rolls back and there is no redirect.
    ''' </summary>
    Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' This event handler is called when the save button is clicked.

        Dim isPageValid As Boolean = True
        Dim buttonTargetURL As String = ""


        Try

            DbUtils.StartTransaction()

            ' On a page refresh the save is skipped, but the commit and the return handling below
            ' still run.
            If Me.IsPageRefresh = False Then


                Me.EducationRecordControl.SaveData()

            End If

            ' register the "click" for command tracking
            Me.CommitTransaction(sender)

            ' <Summary>
            ' If the page was requested with an "addbutton" query param then we need
            '   to return the primary key of the new record as the return value of a
            '   modal dialog (window.returnValue) or as window.opener.AddToListAndClose
            '   argument, or we may need to save a new record to the database and return
            '   its primary key.
            '   In this case, we call a special method to generate the JavaScript to 
            '   perform these actions.
            ' </Summary>
            Dim newDataValueFieldValue As String = String.Empty
            Dim newDataTextFieldValue As String = String.Empty

            Dim newDataValueField As String = String.Empty
            Dim formula As String = String.Empty
            Dim hdnVal As String = String.Empty
            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                ' Target, IndexField, Formula and DFKA arrive encrypted in the query string. Each
                ' one is decrypted only when present, and absent ones stay "".
                buttonTargetURL = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Target")
            End If

            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                newDataValueField = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("IndexField")
            End If

            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("Formula")
            End If

            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                hdnVal = DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("DFKA")
            End If


            ' Three outcomes. With both Target and IndexField, the script returns the saved
            ' record's key and display text. With Target alone, it runs with no values. Without
            ' Target, isPageValid stays True and the page redirects back.
            If buttonTargetURL <> "" AndAlso newDataValueField <> "" Then
                If Not (Me.EducationRecordControl Is Nothing) AndAlso Not (Me.EducationRecordControl.DataSource Is Nothing) Then
                    ' Looks up the column by the decrypted IndexField name and uses its value as
                    ' text for the key.
                    newDataValueFieldValue = Me.EducationRecordControl.DataSource.GetValue(Me.EducationRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(newDataValueField)).ToString

                    If formula <> "" Then
                        Dim variableHash As New Dictionary(Of String, Object)
                        ' Registers the saved record under its table code name, so the formula can
                        ' refer to it by that name.
                        variableHash.Add(Me.EducationRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.EducationRecordControl.DataSource)
                        newDataTextFieldValue = Me.EvaluateFormula(formula, Me.EducationRecordControl.DataSource, Nothing, variableHash)
                    Else
                        ' Display text precedence: the formula result first, then the value of the
                        ' column named by DFKA, and otherwise the key value itself.
                        If hdnVal = "" Then
                            newDataTextFieldValue = newDataValueFieldValue
                        Else
                            newDataTextFieldValue = Me.EducationRecordControl.DataSource.GetValue(Me.EducationRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(hdnVal)).ToString
                        End If
                    End If
                End If

                ' Falls back to the key value if no text was produced.
                If newDataTextFieldValue Is Nothing Then
                    newDataTextFieldValue = newDataValueFieldValue
                End If

                MiscUtils.RegisterAddButtonScript(Me, buttonTargetURL, newDataValueFieldValue, newDataTextFieldValue)
                ' False here stops RedirectBack, because the registered script takes over
                ' returning to the caller.
                isPageValid = False
            ElseIf buttonTargetURL <> "" Then
                MiscUtils.RegisterAddButtonScript(Me, buttonTargetURL, Nothing, Nothing)
                isPageValid = False
            End If

        Catch ex As Exception

            ' On failure: roll back, flag the page error, show the message as an alert, and skip
            ' the redirect.
            Me.RollBackTransaction(sender)

            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            isPageValid = False

        Finally
            ' Runs on success and failure, after either the commit or the rollback.
            DbUtils.EndTransaction()
        End Try

        If isPageValid = True Then
            ' Flagged before RedirectBack so the base page stores the control state for the page
            ' it returns to.
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If
    End Sub

    ''' <summary>
    ''' Only "EducationRecordControl" is recognized; any other name does nothing.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)
        Select Case control
            Case "EducationRecordControl"
                SetEducationRecordControl()
        End Select
    End Sub

    Public Sub SaveData_Base()
        Me.EducationRecordControl.SaveData()
    End Sub

    Protected Sub SaveControlsToSession_Base()
        ' These _Base methods call MyBase, so the overrides above keep the base page behavior.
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
        ' Chosen in PreInit, before controls are created and resource text is read.
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As EventArgs)
        ' The "Popup" redirect style adds a startup call that builds the popup header on the
        ' client.
        If DirectCast(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
    End Sub

    Public Sub SetSaveButton_Base()
        ' Wraps the save click in SubmitHRefOnce, with the localized save text as its second
        ' argument.
        Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")

    End Sub

    Public Sub SetEducationRecordControl_Base()
        ' Visibility is forced on right before the test, so the record control always loads its
        ' data and then binds here.
        Me.EducationRecordControl.Visible = True

        If Me.EducationRecordControl.Visible Then
            Me.EducationRecordControl.LoadData()
            Me.EducationRecordControl.DataBind()
        End If


    End Sub

#End Region

End Class
