#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


Imports JobApplicationSystem.UI.Controls.Add_JobOpenings_Mobile

#End Region

  
#Region "Section 1: Do not modify this section."

''' <summary>
''' Page for adding one job opening: it hosts a single JobOpeningsRecordControl, loads and binds it
''' inside a database transaction, and saves it inside another transaction when the save button is
''' clicked. Most public and overridden members only forward to a matching _Base method, so
''' behaviour changes belong in the _Base bodies. Init wires the click handler and injects a
''' frame-detection script, Load authorizes the user and decides whether to load data, and PreRender
''' may add a popup header script. After a save, the page either hands the new record's id and
''' display value to the opener through RegisterAddButtonScript or redirects back. Two shared web
''' methods build popup content for one field's text or image.
''' </summary>
Public Class Add_JobOpenings_Mobile
        Inherits BaseApplicationPage

#End Region

#Region "Section 2: You may safely modify the code in this section."

        ''' <summary>
        ''' Wraps the private five-argument EvaluateFormula overload in the DataSource delegate
        ''' type, so formula evaluation can be passed around as a value and still run through
        ''' EvaluateFormula_Base.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        ''' <summary>
        ''' To let this page have focus on load.
        ''' </summary>

        Public Sub SetPageFocus()
            SetFocusOnLoad()
        End Sub

        ''' <summary>
        ''' To Load Data on page.
        ''' </summary>

        Public Sub LoadData()
            LoadData_Base()
        End Sub

        ''' <summary>
        ''' This function evaluates formula comming from page and returns string value to display on page.
        ''' </summary>
        ''' <param name="formula">Formula to be applied.</param>
        ''' <param name="dataSourceForEvaluate">Data Record to be used for field references.</param>
        ''' <param name="format">Format to apply on the result.</param>
        ''' <param name="variables">Place holders to be added.</param>
        ''' <param name="includeDS">Is dataSourceForEvaluate is to be included as variables or not.</param>
        ''' <returns>Returns evaluated string value to display on page.</returns>

        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' This five-argument overload is where the shorter public overloads below finally
            ' land.
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function

        ''' <summary>
        ''' Sets up the page's event handlers and scripts when the page is initialized.
        ''' </summary>

        Public Sub Page_InitializeEventHandlers(sender As Object, e As System.EventArgs) Handles MyBase.Init
            ' Runs on Init, which comes before postback events are raised. SaveButton's Click
            ' handler is attached here, so SaveButton_Click can still run on the postback that
            ' follows.
            Page_InitializeEventHandlers_Base(sender, e)
        End Sub

        ''' <summary>
        ''' Saves control values to session.
        ''' </summary>

        Protected Overrides Sub SaveControlsToSession()
            SaveControlsToSession_Base()
        End Sub

        ''' <summary>
        ''' Removes control values from session.
        ''' </summary>

        Protected Overrides Sub ClearControlsFromSession()
            ClearControlsFromSession_Base()
        End Sub

        ''' <summary>
        ''' Restores the page's ViewState.
        ''' </summary>

        Protected Overrides Sub LoadViewState(savedState As Object)
            LoadViewState_Base(savedState)
        End Sub

        ''' <summary>
        ''' Saves the page's ViewState.
        ''' </summary>

        Protected Overrides Function SaveViewState() As Object
            Return SaveViewState_Base()
        End Function

        ''' <summary>
        ''' Registers the popup header script when the page is shown as a popup.
        ''' </summary>

        Public Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
            Page_PreRender_Base(sender, e)
        End Sub

        ''' <summary>
        ''' To save changes made on the page.
        ''' </summary>

        Public Overrides Sub SaveData()
            SaveData_Base()
        End Sub

        ''' <summary>
        ''' This function loads the data of the named control.
        ''' </summary>
        ''' <param name="control">Name of control that is being used in page. Generally columnUniqueName or TabName for column and reference panel respectively.</param>

        Public Overrides Sub SetControl(control As String)
            SetControl_Base(control)
        End Sub

        ''' <summary>
        ''' This function is called before the page is initialized.
        ''' </summary>

        Public Sub Page_PreInit(sender As Object, e As System.EventArgs) Handles MyBase.PreInit
            ' Any exception from PreInit_Base is caught and dropped. The request goes on without
            ' the language step instead of failing.
            Try
                PreInit_Base()
            Catch ex As Exception
                Return
            End Try
        End Sub

        ''' <summary>
        ''' This function is used to get a field value for a record from database.
        ''' </summary>


        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' The client calls this shared web method without a page instance, so it can reach
            ' only the shared _Base method and none of the page's instance state.
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        ''' <summary>
        ''' This function is used to get a image path from column.
        ''' </summary>


        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

#End Region

#Region "Section 3: Do not modify this section."
        ''' <summary>
        ''' Register postback for base ApplicationPage
        ''' </summary>

        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The base PreRender runs first, then this page's postback registration.
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub

        ''' <summary>
        ''' Event handler for the SaveButton.Click event.
        ''' </summary>

        Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            SaveButton_Click_Base(sender, args)
        End Sub


        ''' <summary>
        ''' Loads and binds the record control.
        ''' </summary>

        Public Sub SetJobOpeningsRecordControl()
            SetJobOpeningsRecordControl_Base()
        End Sub


        Public Sub SetSaveButton()
            SetSaveButton_Base()
        End Sub

        ' Controls

        Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents DepartmentID As System.Web.UI.WebControls.DropDownList

        Public WithEvents DepartmentIDLabel As System.Web.UI.WebControls.Literal

        Public WithEvents DescriptionLabel As System.Web.UI.WebControls.Literal

        Public WithEvents ExpirationDateLabel As System.Web.UI.WebControls.Literal

        Public WithEvents JobOpeningsRecordControl As JobApplicationSystem.UI.Controls.Add_JobOpenings_Mobile.JobOpeningsRecordControl

        Public WithEvents JobPosition As System.Web.UI.WebControls.DropDownList

        Public WithEvents JobPositionLabel As System.Web.UI.WebControls.Literal

        Public WithEvents OpenDateLabel As System.Web.UI.WebControls.Literal

        Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

        Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton

        Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

        ''' <summary>
        ''' Copies a non-empty Enctype onto the form, attaches the save handler, clears control
        ''' values saved in session, sets the geo-location session value, and adds a script to the
        ''' page header.
        ''' </summary>
        Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not String.IsNullOrEmpty(Me.Enctype) Then
                Me.Page.Form.Enctype = Me.Enctype
            End If

            AddHandler Me.SaveButton.Click, AddressOf SaveButton_Click

            ' Runs on every request, postbacks included. Any control values an earlier page left
            ' in session are cleared before this page loads its own.
            Me.ClearControlsFromSession()

            ' The session value is replaced on every Init with fixed XML that reports location as
            ' disabled, so code that reads "isd_geo_location" always sees that error.
            System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

            Dim scriptControl As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("script")
            scriptControl.Attributes.Add("type", "text/javascript")
            ' The script reads the hosting frame's id, if the page is in a frame. bolea stays
            ' "False" only when that id contains "Infiniteframe", and only then is window.alert
            ' replaced by a no-op. A top-level page, or one in any other frame, keeps its normal
            ' alerts.
            scriptControl.InnerHtml = "var iframeName = """";var bolea = ""False"";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
            ' The fixed ID "InfiScript" is how Page_Load finds this control again and removes it.
            scriptControl.ID = "InfiScript"
            Me.Page.Header.Controls.Add(scriptControl)
        End Sub

        Private Sub Base_RegisterPostback()

        End Sub

        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The script added during Init is removed whenever no server control with ID
            ' "Infiniteframe" can be found. In that case the page renders without the
            ' alert-suppressing script.
            If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
                Dim infiScript As System.Web.UI.Control = Me.FindControlRecursively("InfiScript")
                Me.Page.Header.Controls.Remove(infiScript)
            End If

            ' Authorization runs before any data is loaded. It is given an empty string as its
            ' argument.
            Me.Authorize("")

            If Not Me.IsPostBack Then
                Me.ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
            End If

            ' Data is loaded on the first request and on postbacks whose __EVENTTARGET is
            ' "ChildWindowPostBack" or "isd_geo_location". Ordinary postbacks, such as the save
            ' click, skip the reload, so the values the user typed survive to the event handler.
            If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                Me.LoadData()
            End If

            ' "{Title:Add}" is a resource token that ExpandResourceValue replaces before the text
            ' becomes the browser title.
            Me.Page.Title = ExpandResourceValue("{Title:Add} Job Openings")

            If Not Me.IsPostBack Then
                ' Registered only on first load, under the key "PopupScript", so a postback does
                ' not call openPopupPage again.
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
            End If
        End Sub

        ''' <summary>
        ''' An empty user status, with security enabled, is refused with UnauthorizedAccessException
        ''' before any data is read. Otherwise the field text is HTML-encoded and returned in a
        ''' seven-slot array: title, close text, content, persist, width, height, scrollbar. Width
        ''' comes before height here, the reverse of the parameter order.
        ''' </summary>
        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            If Not IsNothing(recordID) Then
                ' The client sends the record id URL-encoded, so it is decoded before the lookup.
                ' A Nothing id is passed on as it is.
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
            Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)

            content = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(content)

            Dim values(6) As Object
            values(0) = title
            values(1) = closeBtnText
            values(2) = content
            values(3) = persist
            values(4) = popupWindowWidth
            values(5) = popupWindowHeight
            values(6) = popupWindowScrollBar
            Return values
        End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
            End If
            ' Each query value is URL-encoded on its own. For example, table "JobOpenings", column
            ' "Logo" and record "5" give
            ' "../Shared/ExportFieldValue.aspx?Table=JobOpenings&Field=Logo&Record=5".
            Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.UrlEncode(tableName) & "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & "&Record=" & System.Web.HttpUtility.UrlEncode(recordID)
            ' Both title and URL are attribute-encoded, so quotes or ampersands in them cannot end
            ' the alt or src attribute early.
            Dim content As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imageUrl) & """/>"
            ' Slots 0 to 6 use the same order as in GetRecordFieldValue_Base, so the same client
            ' code can read either result.
            Dim values(7) As Object
            values(0) = title
            values(1) = closeBtnText
            values(2) = content
            values(3) = persist
            values(4) = popupWindowWidth
            values(5) = popupWindowHeight
            values(6) = popupWindowScrollBar
            Return values
        End Function

        Public Sub SetControl_Base(ByVal control As String)
            ' Only the name "JobOpeningsRecordControl" is recognized. Any other name, or Nothing,
            ' does nothing.
            Select Case control
                Case "JobOpeningsRecordControl"
                    SetJobOpeningsRecordControl()
            End Select
        End Sub

        Public Sub SaveData_Base()
            ' The record control does all reading of inputs and writing of the record. The page
            ' adds no fields of its own.
            Me.JobOpeningsRecordControl.SaveData()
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
            ' Runs during PreInit, before controls are created, so the chosen language is in place
            ' before any resource text is looked up.
            Me.GetSelectedLanguage()
        End Sub

        Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The parameter is read through GetDecryptedURLParameter, not as raw query text. The
            ' header script is added only when the decrypted value is exactly "Popup".
            If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
            End If
        End Sub

        Public Sub LoadData_Base()
            Try
                ' This test is the same three-part one that Page_Load uses. It appears again in
                ' the Finally block, so EndTransaction runs only on the requests where
                ' StartTransaction ran.
                If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                    BaseClasses.Utils.DbUtils.StartTransaction()
                End If

                ' The whole page is bound first. The record control is then loaded and bound again
                ' on its own, and the save button script is set after that.
                Me.DataBind()

                SetJobOpeningsRecordControl()

                SetSaveButton()

                Dim masterPage As System.Web.UI.MasterPage = Me.Master
                If masterPage IsNot Nothing Then
                    ' Highlights the job-openings item in the master page's "_MenuV" menu. This is
                    ' skipped quietly when there is no master page or the control is missing.
                    Dim menuComponent As BaseClasses.IMenuComponent = CType(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                    If menuComponent IsNot Nothing Then
                        menuComponent.HiliteSettings = "JobOpeningsMenuItem"
                    End If
                End If

            Catch ex As Exception
                ' A load failure is shown to the user as a script alert instead of being thrown.
                ' The page still renders, and the Finally block still closes the transaction.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If (Not Me.IsPostBack) OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
                    BaseClasses.Utils.DbUtils.EndTransaction()
                End If
            End Try
        End Sub

        Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' A new evaluator is built on every call. Variables from one evaluation never carry
            ' over to the next.
            Dim e As FormulaEvaluator = New FormulaEvaluator(Nothing)

            If variables IsNot Nothing Then
                Dim itemsEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While itemsEnumerator.MoveNext()
                    ' Keys are copied with Add, so a key the evaluator already holds would throw.
                    e.Variables.Add(itemsEnumerator.Current.Key, itemsEnumerator.Current.Value)
                End While
            End If

            e.CallingControl = Me

            e.DataSource = dataSourceForEvaluate

            Dim resultObj As Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing renders as an empty string, never as an error.
            If resultObj Is Nothing Then
                Return ""
            End If

            ' The format argument is used only when it is non-empty and the formula does not
            ' already call Format( itself. For example, formula "=Salary" with format "C" goes
            ' through BaseFormulaUtilsGEN.Format. "Format(Salary, ""C"")" with the same format is
            ' returned as ToString, so the value is not formatted twice.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            Else
                Return resultObj.ToString()
            End If
        End Function

        Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            ' This call resolves to the private five-argument overload, so every public overload
            ' ends in EvaluateFormula_Base with includeDS set by the caller or defaulting to True.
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

        Public Sub SetJobOpeningsRecordControl_Base()
            ' A hidden record control is neither loaded nor bound, so it keeps whatever state it
            ' already had.
            If Me.JobOpeningsRecordControl.Visible Then
                Me.JobOpeningsRecordControl.LoadData()
                Me.JobOpeningsRecordControl.DataBind()
            End If
        End Sub

        Public Sub SetSaveButton_Base()
            ' The onclick text is built on the server, with the localized "Txt:SaveRecord"
            ' resource passed to the client function SubmitHRefOnce.
            Me.SaveButton.Attributes.Add("onclick", "SubmitHRefOnce(this, """ & GetResourceValue("Txt:SaveRecord", "JobApplicationSystem") & """);")
        End Sub

        Public Sub SaveButton_Click_Base(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim shouldRedirect As Boolean = True
            Dim target As String = ""

            Try
                ' The save, the commit and reading the new record's values all happen inside this
                ' transaction. EndTransaction in the Finally block closes it on every path.
                BaseClasses.Utils.DbUtils.StartTransaction()

                ' On a detected page refresh the save is skipped, but the commit and the redirect
                ' logic below still run.
                If Not Me.IsPageRefresh Then
                    Me.JobOpeningsRecordControl.SaveData()
                End If

                Me.CommitTransaction(sender)

                Dim field As String = ""
                Dim formula As String = ""
                Dim displayFieldName As String = ""
                Dim value As String = ""
                Dim id As String = ""

                ' Each URL parameter is decrypted only when its raw request value is present. A
                ' missing one stays "".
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

                ' Needs both Target and IndexField. id is the saved record's IndexField column.
                ' value comes from the Formula, evaluated with the record under its table code
                ' name, when one is given. Otherwise value is the DFKA column, or id when there is
                ' no DFKA. For example, IndexField "JobOpeningID" on a record with id 12 and no
                ' Formula or DFKA sends "12" as both id and value.
                If target <> "" AndAlso field <> "" Then
                    If Me.JobOpeningsRecordControl IsNot Nothing AndAlso Me.JobOpeningsRecordControl.DataSource IsNot Nothing Then
                        id = Me.JobOpeningsRecordControl.DataSource.GetValue(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(field)).ToString()
                        If formula <> "" Then
                            Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                            variables.Add(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.TableCodeName, Me.JobOpeningsRecordControl.DataSource)
                            value = EvaluateFormula(formula, Me.JobOpeningsRecordControl.DataSource, Nothing, variables)
                        ElseIf displayFieldName = "" Then
                            value = id
                        Else
                            value = Me.JobOpeningsRecordControl.DataSource.GetValue(Me.JobOpeningsRecordControl.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
                        End If
                    End If
                    ' When DataSource was Nothing, value is still "", not Nothing, so this
                    ' fallback to id does not apply and an empty id and value are sent.
                    If value Is Nothing Then
                        value = id
                    End If
                    BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                    shouldRedirect = False
                ElseIf target <> "" Then
                    BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                    shouldRedirect = False
                End If

            Catch ex As Exception
                ' Any failure, including one thrown by the commit, rolls back, suppresses the
                ' redirect, flags ErrorOnPage and shows the message in an alert.
                Me.RollBackTransaction(sender)
                shouldRedirect = False
                Me.ErrorOnPage = True

                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try

            If shouldRedirect Then
                ' Setting this before RedirectBack keeps the control values in session for the
                ' page being returned to.
                Me.ShouldSaveControlsToSession = True
                Me.RedirectBack()
            End If
        End Sub
#End Region

    End Class

#Region "Section 4: You may safely modify the code in this section."


#End Region
  

#Region "Section 5: Do not modify this section."

Namespace Controls.Add_JobOpenings_Mobile
    ''' <summary>
    ''' Adds nothing to BaseJobOpeningsRecordControl, which provides all of its LoadData, DataBind,
    ''' SaveData and DataSource behaviour. The page's JobOpeningsRecordControl field is declared
    ''' with this type.
    ''' </summary>
    Public Class JobOpeningsRecordControl
        Inherits BaseJobOpeningsRecordControl
    End Class
End Namespace

#End Region
