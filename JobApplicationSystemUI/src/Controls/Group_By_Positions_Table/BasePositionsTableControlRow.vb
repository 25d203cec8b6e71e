#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

Namespace Controls.Group_By_Positions_Table

#Region "Class BasePositionsTableControlRow"

    '	Class BasePositionsTableControlRow: BasePositionsTableControlRow
    '	Control Class for the PositionsTable table
    '
    '	This Controls Base class provides the location for you to add your
    '	customized business logic to the "PositionsTableControlRow" Control template.
    '
    '	Add any additional properties and methods you wish any instance of
    '   the PositionsTableControlRow control to inherit.
    '
Public Class BasePositionsTableControlRow
    Inherits BaseApplicationRecordControl

#Region "Delegates declaration and definition."
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
#End Region

#Region "Control Event Handlers."

	'	The Init event of the Control class is used to load in the UI data
	'	The DataBind() event is used to populate the Control with business record
	'	Based UI Data.
	'	The Load event is executed on every page load. Any code that does
	'	not depend on the existence of a record or including the record should
	'	be added to this event to be executed.
	'	The PreRender event occurs before the page is rendered and saved to the
	'	Session object. As much processing intensive code as possible should be moved to
	'	this event, since the results of this processing is saved in the page session
	'	information. Then during PostBacks, if a record is retrieved and reprocessing is not
	'	necessary then this code does not need to execute. However this can depend on
	'	the business logic of the application and does not apply in all cases.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The Click handler runs only after the user confirms. Returning false from confirm
        ' cancels the postback.
        Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & CType(Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem"), String) & """));")
        ' Handlers are attached on every Load. Postback click events are raised after Load, so
        ' wiring them here is early enough.
        AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click

        AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
        AddHandler Me.ExpandRowButton.Click, AddressOf ExpandRowButton_Click

    End Sub

    Overridable Sub LoadData()
        ' A Nothing, empty or whitespace-only id means a blank new record rather than a lookup.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Load the Record based on the Record Id
            Me.DataSource = PositionsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' Load an empty record
        Me.DataSource = New PositionsRecord()
    End Sub

    Public Overrides Sub DataBind()
	
        ' The DataBind method binds the user interface controls to the values from the 
        ' record.  Formatting and other manipulation of data for display should be 
        ' performed here.

        MyBase.DataBind()

        ' Session state is cleared before the null check, so it is cleared even when there is no
        ' record to bind.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Call the Set methods for each controls on the panel
        Me.SetPhoto()
        Me.SetPositionsTabContainer()
        Me.SetTitle()
        Me.SetTitleLabel()
        Me.SetDeleteRowButton()
        Me.SetEditRowButton()
        Me.SetExpandRowButton()
        ' A record counts as new until it reports IsCreated. Delete and view state both depend on
        ' this flag.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID IsNot Nothing Then
                ' This XML form of the key is what Delete parses back with KeyValue.XmlToKey. If
                ' GetID is Nothing, the previous RecordUniqueId is kept.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If

        ' Control Data Binding Logic
        Dim isParentPositionsTableControlRowInserted As Boolean = False

        ' Call all sub-Table controls to perform databind.

        Me.SetDepartmentsTableControl()

    End Sub

    Overridable Sub SetPhoto()
    
        ' You may modify this method to provide your own custom logic.
        ' Alternatively you can set the properties from the designer or 
        ' in the PreRender event.

        ' Setup the Rollover popup for displaying the full image.
        ' Retrieve the Image Url with a custom thumbnail size.

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
            Me.Photo.Attributes.Add("onclick", "gPersist=true;")
            Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
            Dim alternateText as String = System.Web.HttpUtility.HtmlEncode(PositionsTable.Photo.Name)
            If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then 
                alternateText = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
            End If
            ' The hover preview is requested 500 ms after mouse-over. Table, record id and field
            ' name go to PageMethods.GetImage encrypted, and the id is URL-encoded before
            ' encryption.
            Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & (Me.Page.Encrypt("Positions", True)) & "\"", \""" & (Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True)) & "\"", \""" & (Me.Page.Encrypt("Photo", True)) & "\"", \""" & (NetUtils.EncodeStringForHtmlDisplay(alternateText.Substring(0, alternateText.Length))) & "\"", \""" & (Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem")) & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
            ' The thumbnail URL carries the key as ToXmlString, while the hover preview above uses
            ' GetID.ToString, so the two address the same record in different encodings. 100 is
            ' the thumbnail size.
            Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(PositionsTable.Photo, Me.Page.Encrypt("Positions", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), CLng(100))
            Me.Photo.Visible = True
        Else
            Me.Photo.Visible = False
        End If
    End Sub

    Overridable Sub SetTitle()
    
        ' You may modify this method to provide your own custom logic.
        ' Alternatively you can set the properties from the designer or 
        ' in the PreRender event.

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
            Dim formattedValue As String = Me.DataSource.Format(PositionsTable.Title0)
            ' Make sure that the string does not contain any HTML.
            formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
            Me.Title.Text = formattedValue
        Else
            Me.Title.Text = PositionsTable.Title0.format(PositionsTable.Title0.DefaultValue)
        End If
        If Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim() = "" Then
            ' A Literal writes its text as-is, so a blank title renders as a non-breaking space
            ' and keeps the cell from collapsing.
            Me.Title.Text = "&nbsp;"
        End If
    End Sub

    Overridable Sub SetTitleLabel()
    
        ' You may modify this method to provide your own custom logic.
        ' Alternatively you can set the properties from the designer or 
        ' in the PreRender event.
        
    End Sub

    Overridable Sub SetPositionsTabContainer()
    
        ' You may modify this method to provide your own custom logic.
        ' Alternatively you can set the properties from the designer or 
        ' in the PreRender event.

        If EvaluateFormula("URL(""TabVisible"")").ToLower() = "true" Then
            Utils.MiscUtils.FindControlRecursively(Me, "PositionsTabContainer").Visible = True
        ElseIf EvaluateFormula("URL(""TabVisible"")").ToLower() = "false" Then
            Utils.MiscUtils.FindControlRecursively(Me, "PositionsTabContainer").Visible = False
        End If
    End Sub

    Overridable Sub SetDepartmentsTableControl()
        'Only bind sub-table if it is visible.
        If Me.DepartmentsTableControl.Visible Then
            Me.DepartmentsTableControl.LoadData()
            Me.DepartmentsTableControl.DataBind()
        End If
    End Sub

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        ' This function takes a formula string and does token substitution on it as
        'follows:
        ' 	1. If any token is of the form "{xxx}" then substitute it with the value of
        ' 	   the field from the record determined by the fields's name.
        '   2. If any token is of the form "{ClassName.PropertyName}" then substitute it
        '     with the static value of that property on that class.

        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        ' Variables are cleared first so an evaluator passed in by the caller does not carry
        ' values over from an earlier call.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each entry As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(entry.Key, entry.Value)
            Next
        End If

        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        ' Setup the control to be used  by the formula evaluator.
        e.CallingControl = Me

        Dim value As Object = e.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers such as SetPositionsTabContainer
        ' can call ToLower without a null check.
        If value Is Nothing Then
            Return ""
        End If
        ' The format is applied only when the formula does not already call Format(), which avoids
        ' formatting the value twice. An empty formula with a format is still formatted.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return Data.BaseFormulaUtilsGEN.Format(value, format)
        Else
            Return value.ToString()
        End If
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String
        return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
        return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

	Overridable Sub RegisterPostback()
	
	End Sub

    Public Overridable Sub SaveData()
    
        ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
        ' that fields that are not displayed also properly initialized.
        Me.LoadData()
        ' Validate runs before GetUIData, so it sees the record as it is stored, not the edited
        ' values.
        Me.Validate()

        ' The following code takes the input from the UI and copies it in to the  
        ' Business Object.
        Me.GetUIData()

        ' 2. Validate the data.  Override in Control Base to add additional validation.

        If Not Me.DataSource.IsAnyValueChanged Then
            'nothing has changed no need to save the record
        Else
            ' 3. Set the values in the record with data from UI controls.  Action in Base class is
            ' to call LoadData.  Override in Control to call the Business Object's Set methods.
            Me.DataSource.Save()
            ' The parent table is told to reload only when the record was actually saved.
            CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
            CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True
        End If

        ' 4. In Edit Mode - Save the record to the database.  
        ' Since this is a child row, we need to notify the parent Table control so that 
        ' it can refresh during the pre-render. Set the DataChanged flag on the parent table control.
        Me.DataChanged = True
        ' These flags make Control_PreRender reload and rebind this row.
        Me.ResetData = True
        ' Departments are saved every time, even when this row had no changes.
        Dim departmentsTableControl As DepartmentsTableControl = CType(Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl"), DepartmentsTableControl)
        departmentsTableControl.SaveData()

    End Sub

    Public Overridable Sub GetUIData()
    
        Me.GetTitle()
    End Sub

    Public Overridable Sub GetTitle()
    
    End Sub

	Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

		Dim hasFiltersPositionsTableControl As Boolean = False
		Dim hasFiltersDepartmentsTableControl As Boolean = False

		Return Nothing

	End Function

	Public Overridable Sub Validate()

		' Override in a derived  class to add additional, more complex validation.

	End Sub

    Public Overridable Sub Delete()
        ' A new record has nothing stored yet, so there is nothing to delete and the parent is not
        ' flagged.
        If Me.IsNewRecord Then
            Return
        End If

        Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

        PositionsTable.DeleteRecord(pk)

        ' Set the Data Changed to True so that the table control reloads the data.
        CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
        CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True

    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        Try
            ' The reload runs inside a transaction that the Finally block always ends. Errors are
            ' shown as an alert and are not rethrown.
            DbUtils.StartTransaction()

            Me.RegisterPostback()

            ' Data is reloaded only when nothing failed. After an error, the controls keep their
            ' posted values so the user's input stays on screen.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from record if any of the success events is True,
                ' or any other event is TRUE, and the ErrorOnPage was false,
                ' everything executed.
                ' otherwise LoadData from the postdata.
                ' Only test for those events that control the display of data
                ' Button processing can often include the DataChanged=True to
                ' force a LoadData() and DataBind()

                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub


    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim orderInfo As String = CType(ViewState("IsNewRecord"), String)
        If orderInfo IsNot Nothing AndAlso orderInfo.Trim <> "" Then
            ' IsNewRecord is stored as the string "True" or "False" by SaveViewState. A missing or
            ' blank entry leaves the current value unchanged.
            Me.IsNewRecord = Boolean.Parse(orderInfo)
        End If

        Dim cs As String = CType(ViewState("CheckSum"), String)
        If cs IsNot Nothing AndAlso cs.Trim <> "" Then
            Me.CheckSum = cs
        End If

    End Sub

    Protected Overrides Function SaveViewState() As Object

        ' These entries are written before MyBase.SaveViewState so they are part of the state it
        ' returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()

    End Function

    Overridable Sub SetDeleteRowButton()
        
    End Sub

    Overridable Sub SetEditRowButton()
        
    End Sub

    Overridable Sub SetExpandRowButton()
        
    End Sub

    ' event handler for DeleteRowButton
    Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Try
            DbUtils.StartTransaction()

            ' A page refresh resubmits the same postback, so the delete is skipped to avoid
            ' running it twice. The commit still runs.
            If Not Me.Page.IsPageRefresh Then

                Me.Delete()

            End If
            Me.Page.CommitTransaction(sender)

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            ' ErrorOnPage stops Control_PreRender from reloading over the failed state.
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

    End Sub
    ' event handler for EditRowButton
    Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        ' The {PositionsTableControlRow:PK} token is replaced by ModifyRedirectUrl with this row's
        ' encrypted key.
        Dim url As String = "../Positions/Edit-Positions.aspx?Positions={PositionsTableControlRow:PK}"
        If Me.Page.Request("RedirectStyle") <> "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        
        Dim success As Boolean = True
        Dim message As String = ""

        Try
            DbUtils.StartTransaction()
            'Call ModifyRedirectURL before redirecting when linking to another page to allow for 
            'EvaluateFormula expressions to be processed.
            url = Me.ModifyRedirectUrl(url, "", True)
            ' Row-level tokens are resolved first, then page-level ones.
            url = Me.Page.ModifyRedirectUrl(url, "", True)

        Catch ex as Exception
            Me.Page.RollBackTransaction(sender)
            success = False
            Me.Page.ErrorOnPage = true

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        ' The redirect stays outside the Try because Response.Redirect(url) ends the response by
        ' throwing ThreadAbortException, which the Catch block would otherwise treat as a failed
        ' click.
        If success Then
            ' Controls are saved to session before leaving the page.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If

    End Sub
    ' event handler for ExpandRowButton
    Public Overridable Sub ExpandRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        Try
            Dim parent As PositionsTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl)
            Dim parentControls As PositionsTableControlRow() = parent.GetRecordControls()
            Dim section As Control
            'Expand rows if the button is from parent or child table controls.
            For Each parentRow As PositionsTableControlRow In parentControls
                section = Utils.MiscUtils.FindControlRecursively(parentRow, "PositionsTableControlAltRow")
                If Not section Is Nothing Then
                    If sender Is parentRow.ExpandRowButton Then
                        section.Visible = Not CBool(section.Visible)
                    End If
                    If CBool(section.Visible) Then
                        ' An expanded row shows icon_expandcollapserow.gif, and a collapsed row
                        ' shows the "2" variant.
                        parentRow.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                        parentRow.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
                        parentRow.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
                    Else
                        parentRow.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                        parentRow.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
                        parentRow.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
                    End If
                Else
                    ' A row template without a PositionsTableControlAltRow section sends the user
                    ' to the configuration page instead.
                    Me.Page.Response.Redirect("../Shared/ConfigureCollapseExpandRowBtn.aspx")
                End If
            Next

        Catch ex As Exception
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
    End Sub


#End Region

#Region "Page Accessors."
	
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    
    Dim _PreviousUIData As New Hashtable

    Public Property RecordUniqueId() As String
        Get
            ' The id lives in view state so it survives postbacks. DataSource is a plain field and
            ' must be reloaded on each request.
            Return CType(Me.ViewState("BasePositionsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BasePositionsTableControlRow_Rec") = value
        End Set
    End Property

    Public Property DataSource() As PositionsRecord
        Get
            Return CType(Me._DataSource, PositionsRecord)
        End Get
        Set(ByVal value As PositionsRecord)
            Me._DataSource = value
        End Set
    End Property
    
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = Value
        End Set
    End Property
     
    Private _checkSum As String
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    
    Dim _TotalPages As Integer
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property
    
    Dim _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    Dim _DisplayLastPage As Boolean


#Region "Sub-Table Control Accessors."

    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            ' Each accessor searches the control tree on every access. The result is not cached.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property DepartmentsTableControl() as DepartmentsTableControl
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTableControl"), DepartmentsTableControl)
        End Get
    End Property

    Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property ExpandRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpandRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
#End Region

#Region "Control Accessors"

    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
    	End Get
    End Property

    Public ReadOnly Property PositionsTabContainer() As AjaxControlToolkit.TabContainer
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PositionsTabContainer"), AjaxControlToolkit.TabContainer)
    	End Get
    End Property
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
    	End Get
    End Property

    Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
    	End Get
    End Property

#End Region

#End Region

#Region "Helper Properties"
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        ' A failure in GetRecord is ignored unless the URL contains a token. A URL with no braces
        ' is evaluated with no record.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        'Replace single tokens first... this list can grow large and tables can have multiple PK columns
        'Future enhancement could be to cache the expression list for less processing on multiple 
        'instances of the same formula type. 
        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            ' When includeSession is False, the overload that leaves session values out is used.
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    Public Overridable Function GetRecord() As PositionsRecord
        ' The in-memory DataSource is returned first. Unlike LoadData, a blank but non-Nothing id
        ' is still looked up here, and only Nothing raises the error.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        If Me.RecordUniqueId Is Nothing Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End If

        Return PositionsTable.GetRecord(Me.RecordUniqueId, True)

    End Function

#End Region

#Region "Helper Functions"

    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            ' This cast throws if the control is placed on a page that does not derive from
            ' BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

#End Region

End Namespace
