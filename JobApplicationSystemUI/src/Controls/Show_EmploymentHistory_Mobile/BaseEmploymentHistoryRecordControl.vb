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
Imports BaseClasses.Data

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_EmploymentHistory_Mobile


#Region "Class BaseEmploymentHistoryRecordControl"

''' <summary>
''' This class is used to provide a base for the <c>EmploymentHistoryRecordControl</c> control
''' which provides an easy way to display
''' and interact with <c>EmploymentHistoryRecord</c> records.
''' </summary>
''' <remarks>
''' Note that all the methods are declared as virtual making them easy to override
''' in the <c>EmploymentHistoryRecordControl</c> control.
''' </remarks>
''' 
Public class BaseEmploymentHistoryRecordControl
    Inherits BaseApplicationRecordControl
#Region "Delegate Functions"

    ' Compute Formula
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#End Region

    
#Region "Event Handlers"

    ' These methods with <c>Handles</c> clauses are called when the related event occurs.


    
    ''' <summary>
    ''' The Page calls this method as part of the Init
    ''' event of the ASP.NET page lifecycle.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
    End Sub  ' Control_Init

    
    ''' <summary>
    ''' The Page calls this method as part of the Load
    ''' event of the ASP.NET page lifecycle.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The click posts back only when the user confirms. Returning false from onClick cancels
        ' the submit.
        DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

        ' Handlers are attached on every request during Load. Load runs before postback events are
        ' raised, so a click on this request reaches its handler.
        AddHandler CancelButton.Click, AddressOf CancelButton_Click

        AddHandler DeleteButton.Click, AddressOf DeleteButton_Click

        AddHandler EditButton.Click, AddressOf EditButton_Click

        AddHandler ApplicantID.Click, AddressOf ApplicantID_Click

    End Sub  ' Control_Load


    ''' <summary>
    ''' Loads and binds the data when the data has changed or needs to be reset.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction()

            ' Postback registration runs before the data is rebound.
            Me.RegisterPostback()

            ' The record is reloaded only when no error is flagged. After a failed action, the
            ' posted values stay on screen rather than being overwritten from the database.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data and update the web page if necessary.
                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            ' Errors are shown as a client alert and are not rethrown, so the page still renders.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' The transaction opened above is ended on every path, including after an exception.
            DbUtils.EndTransaction()
        End Try
    End Sub  ' Control_PreRender


    ' event handler for ImageButton
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True

        Try
            ' A non-empty "target" parameter means the page is shown as a popup, so it is closed
            ' by script instead of redirected. A missing parameter compares equal to "" in Visual
            ' Basic.
            If Me.Page.Request("target") <> "" Then
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If

        Catch ex As Exception
            ' On error the user stays on the page, so the alert can be seen.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            ' Control values are saved to session before returning to the previous page.
            Me.Page.RedirectBack()
        End If
    End Sub


    ' event handler for ImageButton
    Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = ""

        Try
            ' Enclose all database retrieval/update code within a Transaction boundary
            DbUtils.StartTransaction()

            ' A browser refresh that resubmits the delete does not delete again. It still reaches
            ' the commit and popup handling below.
            If Not Me.Page.IsPageRefresh Then
                If IsNothing(Me.GetRecord()) Then
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                ' Delete uses the key kept in RecordUniqueId. DataChanged and ResetData make
                ' PreRender reload the record.
                Me.Delete()
                Me.DataChanged = True
                Me.ResetData = True
            End If

            ' The commit comes before the popup values are read, so a failure in building them
            ' does not undo the delete. Any exception up to this point rolls the delete back.
            Me.Page.CommitTransaction(sender)

            Dim displayFieldName As String
            Dim field As String = ""
            Dim formula As String = ""
            displayFieldName = ""
            Dim id As String
            Dim value As String = ""
            id = ""

            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                ' Presence is checked on the raw request value. Only a present value is decrypted.
                target = Me.Page.GetDecryptedURLParameter("Target")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                field = Me.Page.GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = Me.Page.GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                displayFieldName = Me.Page.GetDecryptedURLParameter("DFKA")
            End If

            ' With both a target and an index field, the caller receives the deleted record's id
            ' and a display value. With only a target, it receives no values.
            If target <> "" AndAlso field <> "" Then
                If Me IsNot Nothing AndAlso Me.DataSource IsNot Nothing Then
                    ' These values come from the DataSource object still in memory after the
                    ' database row is gone.
                    id = Me.DataSource.GetValue(CType(Me.DataSource.TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(field)).ToString()
                    ' The display value is taken from the formula first, then the DFKA column, and
                    ' otherwise the id itself.
                    If formula <> "" Then
                        Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)()
                        variables.Add(CType(Me.DataSource.TableAccess, BaseTable).TableDefinition.TableCodeName, Me.DataSource)
                        ' The record is exposed to the formula under its table code name.
                        value = EvaluateFormula(formula, Me.DataSource, Nothing, variables)
                    ElseIf displayFieldName = "" Then
                        value = id
                    Else
                        value = Me.DataSource.GetValue(CType(Me.DataSource.TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
                    End If
                End If
                ' A Nothing display value falls back to the id.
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
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            ' A failed delete keeps the user on this page with the alert.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub


    ' event handler for ImageButton
    Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The redirect URL is set on the Properties, Custom Properties or Actions.
        ' The ModifyRedirectURL call resolves the parameters before the
        ' Response.Redirect redirects the page to the URL.
        ' Any code after the Response.Redirect call will not be executed, since the page is
        ' redirected to the URL.
        Dim url As String = "../EmploymentHistory/Edit-EmploymentHistory-Mobile.aspx?EmploymentHistory={PK}"

        ' RedirectStyle is carried over to the edit page as it was received.
        If Me.Page.Request("RedirectStyle") <> "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        Dim shouldRedirect As Boolean = True

        Try
            ' Enclose all database retrieval/update code within a Transaction boundary
            DbUtils.StartTransaction()

            ' The control resolves {PK} and its other record tokens first. The page then resolves
            ' what remains.
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)

        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        ' Redirect stays outside the Try. Response.Redirect ends the request by throwing, and the
        ' Catch above would otherwise roll back and report that as an error.
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            ' This call ends the request, so nothing after it runs.
            Me.Page.Response.Redirect(url)
        End If
    End Sub


    ' event handler for LinkButton
    Public Overridable Sub ApplicantID_Click(ByVal sender As Object, ByVal args As EventArgs)
        ' The redirect URL is set on the Properties, Custom Properties or Actions.
        ' The ModifyRedirectURL call resolves the parameters before the
        ' Response.Redirect redirects the page to the URL.
        ' Any code after the Response.Redirect call will not be executed, since the page is
        ' redirected to the URL.
        Dim url As String = "../Applications/Show-Applications-Mobile.aspx?Applications={EmploymentHistoryRecordControl:FK:ApplicationsEmploymentHistory}"

        ' RedirectStyle is passed on to the application page as it was received.
        If Me.Page.Request("RedirectStyle") <> "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        Dim shouldRedirect As Boolean = True

        Try
            ' Enclose all database retrieval/update code within a Transaction boundary
            DbUtils.StartTransaction()

            ' The token in the URL is resolved to this record's ApplicantID foreign key value.
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)

        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            ' This call ends the request, so nothing after it runs.
            Me.Page.Response.Redirect(url)
        End If
    End Sub


#End Region

    
#Region "Public ReadOnly Properties"

    ''' <summary>
    ''' Holds EvaluateExpressions values that will not change during datagrid op.
    ''' </summary>
    ''' 
    Public Overridable Property PreviousUIData() As Hashtable = New Hashtable

    ''' <summary>
    ''' Represents the record id as primary key value pairs for the
    ''' current record displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            ' The key lives in ViewState, so it survives postbacks without a database read.
            Return CType(ViewState("BaseEmploymentHistoryRecordControl_Rec"), String)
        End Get
        
        Set(ByVal value As String)
            ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
        End Set
        
    End Property

    
    ''' <summary>
    ''' Represents the record for the
    ''' current record displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Shadows Property DataSource() As EmploymentHistoryRecord
        Get
            ' This casts the base class's stored record. A value that is not an
            ' EmploymentHistoryRecord throws here.
            Return CType(_DataSource, EmploymentHistoryRecord)
        End Get
        
        Set(ByVal value As EmploymentHistoryRecord)
            _DataSource = value
        End Set
        
    End Property

    
    ''' <summary>
    ''' Retains the last value of a Public View State Variable, used to
    ''' preserve state when events occur in other controls
    ''' </summary>
    Public Overridable Property CheckSum() As String


    
    ''' <summary>
    ''' Represents the number of pages for the
    ''' records displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Property TotalPages() As Integer


    
    ''' <summary>
    ''' Represents the page index for the
    ''' records displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Property PageIndex() As Integer


    
    ''' <summary>
    ''' Represents the page size for the
    ''' records displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Property PageSize() As Integer


    Private _TotalRecords As Integer

    ''' <summary>
    ''' Represents the total number of records for the
    ''' records displayed in <c>EmploymentHistoryRecordControl</c>.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get

        Set(ByVal value As Integer)
            ' TotalPages is updated only when PageSize is positive. At 0 it keeps its previous
            ' value and no division by zero occurs.
            If PageSize > 0 Then
        
                ' "/" divides as a floating value before rounding up, so 11 records with a page
                ' size of 5 give 3 pages.
                TotalPages = CInt(Math.Ceiling(value / PageSize))
            End If
      
            _TotalRecords = value
        End Set
        
    End Property

    
    ''' <summary>
    ''' Decides whether to display last page when the
    ''' records displayed in <c>EmploymentHistoryRecordControl</c> are set.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean


#Region "Database Field Properties"

    ''' <summary>
    ''' Represents the value of the <c>ApplicantID</c> field.
    ''' </summary>
    Public ReadOnly Property ApplicantID() As LinkButton
        get
            ' The control is searched for on every access, not cached.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), LinkButton)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>ApplicantID</c> field.
    ''' </summary>
    Public ReadOnly Property ApplicantIDLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>Cancel</c> field.
    ''' </summary>
    Public ReadOnly Property CancelButton() As ImageButton
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>DateLeft</c> field.
    ''' </summary>
    Public ReadOnly Property DateLeft() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>DateLeft</c> field.
    ''' </summary>
    Public ReadOnly Property DateLeftLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>DateStarted</c> field.
    ''' </summary>
    Public ReadOnly Property DateStarted() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>DateStarted</c> field.
    ''' </summary>
    Public ReadOnly Property DateStartedLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>Delete</c> field.
    ''' </summary>
    Public ReadOnly Property DeleteButton() As ImageButton
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>Edit</c> field.
    ''' </summary>
    Public ReadOnly Property EditButton() As ImageButton
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditButton"), ImageButton)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>EmployerLocation</c> field.
    ''' </summary>
    Public ReadOnly Property EmployerLocation() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>EmployerLocation</c> field.
    ''' </summary>
    Public ReadOnly Property EmployerLocationLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>EmployerName</c> field.
    ''' </summary>
    Public ReadOnly Property EmployerName() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>EmployerName</c> field.
    ''' </summary>
    Public ReadOnly Property EmployerNameLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value of the <c>JobTitle</c> field.
    ''' </summary>
    Public ReadOnly Property JobTitle() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the label for the <c>JobTitle</c> field.
    ''' </summary>
    Public ReadOnly Property JobTitleLabel() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), Literal)
        End get
    End Property

    ''' <summary>
    ''' Represents the value for the <c>Title Label</c> field.
    ''' </summary>
    ''' 
    Public ReadOnly Property Title() As Literal
        get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
        End get
    End Property


#End Region

#End Region

    
#Region "Public Methods"


    ''' <summary>
    ''' Loads the data for the record displayed in this control.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load the data from the database into the DataSource EmploymentHistory record.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' A key kept in ViewState takes priority over the URL, so postbacks reload the same
            ' record by its stored key.
            Me.DataSource = EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' This is the first time a record is being retrieved from the database.
        ' So create a Where Clause based on the staic Where clause specified
        ' on the Query wizard and the dynamic part specified by the end user
        ' on the search and filter controls (if any).
        Dim wc As WhereClause = Me.CreateWhereClause()

        ' The panel is shown by default and hidden when no record is found. SaveData checks this
        ' visibility to skip saving.
        Dim Panel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), System.Web.UI.WebControls.Panel)
        If Not Panel Is Nothing Then
            Panel.Visible = True
        End If

        ' If there is no Where clause, then simply create a new, blank record.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            ' With no query to run, a blank, unsaved record is bound, so DataBind marks the
            ' control as a new record.
            Me.DataSource = New EmploymentHistoryRecord()
            If Not Panel Is Nothing Then
                Panel.Visible = False
            End If
            Return
        End If

        ' Retrieve the record from the database.  It is possible
        Dim recList() As EmploymentHistoryRecord = EmploymentHistoryTable.GetRecords(wc, Nothing, 0, 2)
        If recList.Length = 0 Then
            ' There is no data for this Where clause.
            wc.RunQuery = False
            ' With no match, wc.RunQuery is turned off and the panel is hidden. DataSource keeps
            ' its previous value.
            If Not Panel Is Nothing Then
                Panel.Visible = False
            End If
            Return
        End If

        ' Set DataSource based on record retrieved from the database.
        Me.DataSource = EmploymentHistoryTable.GetRecord(recList(0).GetID.ToXmlString(), True)
    End Sub


    ''' <summary>
    ''' Populates the UI controls from the DataSource.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' from the database record.  To do this, it calls the Set methods for
        ' each of the field displayed on the webpage.  It is better to make
        ' changes in the Set methods, rather than making changes here.

        MyBase.DataBind()

        ' Session copies of control values are cleared on every bind, before the setters run.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record, IsNewRecord and RecordUniqueId keep their earlier values.
            Return
        End If

        ' Call the Set methods for each controls on the panel
        SetApplicantID()
        ' Each label and button setter is empty here. Derived controls override it to change that
        ' element.
        SetApplicantIDLabel()
        SetDateLeft()
        SetDateLeftLabel()
        SetDateStarted()
        SetDateStartedLabel()
        SetEmployerLocation()
        SetEmployerLocationLabel()
        SetEmployerName()
        SetEmployerNameLabel()
        SetJobTitle()
        SetJobTitleLabel()
        SetCancelButton()
        SetDeleteButton()
        SetEditButton()

        ' A record that is not yet created is treated as new. Delete then does nothing, and no key
        ' is stored.
        Me.IsNewRecord = True

        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            ' The XML form of the key is stored, because Delete and LoadData parse it back from
            ' RecordUniqueId.
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    End Sub


    Public Overridable Sub SetApplicantID()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ApplicantIDSpecified Then

            ' If the ApplicantID is non-NULL, then format the value.
            ' The Format method will return the Display Foreign Key As (DFKA) value
            Dim _isExpandableNonCompositeForeignKey As Boolean
            Dim formattedValue As String = ""
            ' The related application's display value is used only for a single-column foreign key
            ' with display-as enabled. Otherwise the raw ID is shown.
            _isExpandableNonCompositeForeignKey = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EmploymentHistoryTable.ApplicantID)
            If _isExpandableNonCompositeForeignKey AndAlso EmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                formattedValue = EmploymentHistoryTable.GetDFKA(Me.DataSource.ApplicantID.ToString(), EmploymentHistoryTable.ApplicantID, Nothing)
                ' With no DFKA value found, the column's own display format is used.
                If formattedValue Is Nothing Then
                    formattedValue = Me.DataSource.Format(EmploymentHistoryTable.ApplicantID)
                End If
            Else
                formattedValue = Me.DataSource.ApplicantID.ToString()
            End If
            ' As with the other fields, the value is encoded before break hints are added. Any
            ' markup inside the data is shown as text.
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                ' Because of the HtmlEncode above, "<" and ">" never remain, so this step
                ' always runs here.
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    ' After each run of comments, tags or entities, and after every 11 characters
                    ' that are not markup or space, this inserts a <wbr/> break hint. For example,
                    ' "ABCDEFGHIJKLMNOP" becomes "ABCDEFGHIJK<wbr/>LMNOP". Values that hold both
                    ' "<" and ">" skip this step.
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.ApplicantID.Text = formattedValue
            ' The break hints are removed so the tooltip text reads as plain words.
            Me.ApplicantID.ToolTip = "Go to " & HttpUtility.HtmlDecode(Me.ApplicantID.Text.Replace("<wbr/>", ""))
        Else
            ' ApplicantID is NULL in the database, so use the Default Value.
            Me.ApplicantID.Text = EmploymentHistoryTable.ApplicantID.Format(EmploymentHistoryTable.ApplicantID.DefaultValue)
        End If
    End Sub


    Public Overridable Sub SetDateLeft()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateLeftSpecified Then

            ' If the DateLeft is non-NULL, then format the value.
            ' The Format method will use the Display Format
            Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
            ' The value is encoded before break hints are added. Any markup inside the data is
            ' shown as text.
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    ' Because of the HtmlEncode above, "<" and ">" never remain, so this step
                    ' always runs here. Entities such as "&amp;" count as one unit, and a <wbr/>
                    ' follows each run of them, so "A&amp;B" becomes "A&amp;<wbr/>B".
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.DateLeft.Text = formattedValue
        Else
            ' DateLeft is NULL in the database, so use the Default Value.
            Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
        End If

        ' If the DateLeft is NULL or blank, then use the value specified
        ' on Properties.
        If Me.DateLeft.Text Is Nothing OrElse Me.DateLeft.Text.Trim() = "" Then
            ' A blank value is replaced by a non-breaking space, so the Literal never renders
            ' empty.
            Me.DateLeft.Text = "&nbsp;"
        End If
    End Sub


    Public Overridable Sub SetDateStarted()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateStartedSpecified Then

            ' If the DateStarted is non-NULL, then format the value.
            ' The Format method will use the Display Format
            Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.DateStarted.Text = formattedValue
        Else
            ' DateStarted is NULL in the database, so use the Default Value.
            Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
        End If

        ' If the DateStarted is NULL or blank, then use the value specified
        ' on Properties.
        If Me.DateStarted.Text Is Nothing OrElse Me.DateStarted.Text.Trim() = "" Then
            Me.DateStarted.Text = "&nbsp;"
        End If
    End Sub


    Public Overridable Sub SetEmployerLocation()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then

            ' If the EmployerLocation is non-NULL, then format the value.
            ' The Format method will use the Display Format
            Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.EmployerLocation.Text = formattedValue
        Else
            ' EmployerLocation is NULL in the database, so use the Default Value.
            Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
        End If

        ' If the EmployerLocation is NULL or blank, then use the value specified
        ' on Properties.
        If Me.EmployerLocation.Text Is Nothing OrElse Me.EmployerLocation.Text.Trim() = "" Then
            Me.EmployerLocation.Text = "&nbsp;"
        End If
    End Sub


    Public Overridable Sub SetEmployerName()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerNameSpecified Then

            ' If the EmployerName is non-NULL, then format the value.
            ' The Format method will use the Display Format
            Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.EmployerName.Text = formattedValue
        Else
            ' EmployerName is NULL in the database, so use the Default Value.
            Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
        End If

        ' If the EmployerName is NULL or blank, then use the value specified
        ' on Properties.
        If Me.EmployerName.Text Is Nothing OrElse Me.EmployerName.Text.Trim() = "" Then
            Me.EmployerName.Text = "&nbsp;"
        End If
    End Sub


    Public Overridable Sub SetJobTitle()
        ' If data was retrieved from UI previously, restore it
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.JobTitleSpecified Then

            ' If the JobTitle is non-NULL, then format the value.
            ' The Format method will use the Display Format
            Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)

            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.JobTitle.Text = formattedValue
        Else
            ' JobTitle is NULL in the database, so use the Default Value.
            Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
        End If

        ' If the JobTitle is NULL or blank, then use the value specified
        ' on Properties.
        If Me.JobTitle.Text Is Nothing OrElse Me.JobTitle.Text.Trim() = "" Then
            Me.JobTitle.Text = "&nbsp;"
        End If
    End Sub


    Public Overridable Sub SetApplicantIDLabel()
    End Sub

    Public Overridable Sub SetDateLeftLabel()
    End Sub

    Public Overridable Sub SetDateStartedLabel()
    End Sub

    Public Overridable Sub SetEmployerLocationLabel()
    End Sub

    Public Overridable Sub SetEmployerNameLabel()
    End Sub

    Public Overridable Sub SetJobTitleLabel()
    End Sub

    Public Overridable Sub ResetControl()
    End Sub


    ''' <summary>
    ''' Evaluates the formula against the record and returns the formatted result.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        ' Without an evaluator passed in, a new one is made for this call only.
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Variables are cleared first, so a reused evaluator carries none over from an earlier
        ' call.
        e.Variables.Clear()

        Dim resultObj As Object

        ' add variables for formula evaluation
        If variables IsNot Nothing Then
            Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        ' Pass in the data source record
        If dataSourceForEvaluate Is Nothing Then
            ' A Nothing record falls back to this control's own DataSource.
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        ' Define the calling control.
        e.CallingControl = Me

        resultObj = e.Evaluate(formula)
        ' A Nothing result becomes an empty string.
        If resultObj Is Nothing Then
            Return ""
        End If

        ' The format is applied only when the formula does not call Format( itself. This keeps the
        ' result from being formatted twice.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(resultObj, format)
        End If

        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' The overloads below all reach the six-argument version. They default includeDS to True and
    ''' pass a Nothing evaluator unless one is given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


    Public Overridable Sub RegisterPostback()
    End Sub


    ''' <summary>
    ''' Saves the values from the UI controls into the record and the database.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Saves the associated record in the database.
        ' SaveData calls Validate and Get methods - so it may be more appropriate to
        ' customize those methods.

        ' 1. Load the existing record from the database. Since we save the entire record, this ensures
        ' that fields that are not displayed are also properly initialized.
        Me.LoadData()

        ' The checksum is used to ensure the record was not changed by another user.
        Dim Panel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), System.Web.UI.WebControls.Panel)

        ' A hidden panel means LoadData found no record, so nothing is saved.
        If Not IsNothing(Panel) AndAlso Not Panel.Visible Then
            Return
        End If
        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' 2. Perform any custom validation.
        Me.Validate()

        ' 3. Set the values in the record with data from UI controls.
        ' This calls the Get() method for each of the user interface controls.
        Me.GetUIData()

        ' 4. Save in the database.
        ' We should not save the record if the data did not change.
        If Me.DataSource.IsAnyValueChanged Then
            ' The database is written only when some field value changed.
            Me.DataSource.Save()
        End If

        ' update session or cookie by formula

        ' Setting the DataChanged to True results in the page being refreshed with
        ' the most recent data from the database.  This happens in PreRender event
        ' based on the current sort, search and filter criteria.
        Me.DataChanged = True
        ' These flags make PreRender reload and rebind from the database.
        Me.ResetData = True
    End Sub


    Public Overridable Sub GetUIData()
        ' The GetUIData method retrieves the updated values from the user interface
        ' controls into a database record in preparation for saving or updating.
        ' To do this, it calls the Get methods for each of the field displayed on
        ' the webpage.  It is better to make changes in the Get methods, rather
        ' than making changes here.

        ' Call the Get methods for each of the user interface controls.
        GetApplicantID()
        GetDateLeft()
        GetDateStarted()
        GetEmployerLocation()
        GetEmployerName()
        GetJobTitle()
    End Sub

    Public Overridable Sub GetApplicantID()
    End Sub

    Public Overridable Sub GetDateLeft()
    End Sub

    Public Overridable Sub GetDateStarted()
    End Sub

    Public Overridable Sub GetEmployerLocation()
    End Sub

    Public Overridable Sub GetEmployerName()
    End Sub

    Public Overridable Sub GetJobTitle()
    End Sub


    ''' <summary>
    ''' Creates the Where clause that selects the record named by the URL parameter.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Any InnerFilter left on the table instance is cleared before this query is built.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing

        Dim recId As String
        Dim wc As WhereClause = New WhereClause()

        ' Retrieve the record id from the URL parameter.
        recId = Me.Page.Decrypt(Me.Page.Request.QueryString.Item("EmploymentHistory"))

        ' A missing or blank EmploymentHistory parameter stops loading with a localized message
        ' that names the parameter.
        If recId Is Nothing OrElse recId.Trim = "" Then
            ' Get the error message from the application resource file.
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "EmploymentHistory"))
        End If

        ' The decrypted key is also placed in session under this page's key.
        HttpContext.Current.Session("QueryString in Show-EmploymentHistory-Mobile") = recId

        If KeyValue.IsXmlKey(recId) Then
            ' Keys are typically passed as XML structures to handle composite keys.
            ' If XML, then add a Where clause based on the Primary Key in the XML.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)

            ' Keys can arrive as XML or as a plain value. Both forms filter on ID0 alone.
            wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(EmploymentHistoryTable.ID0))
        Else
            ' The URL parameter contains the actual value, not an XML structure.
            wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recId)
        End If

        Return wc
    End Function


    ''' <summary>
    ''' Creates the Where clause used by the type-ahead search.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        EmploymentHistoryTable.Instance.InnerFilter = Nothing

        Dim wc As WhereClause = New WhereClause()

        Return wc
    End Function


    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                  ByVal resultList As ArrayList) As Boolean
        ' Passes stripHTML as False, so markup in both strings takes part in matching.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function


    ''' <summary>
    ''' Formats the matched item for the type-ahead list and adds it to resultList.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                  ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' HTML is stripped before the match position is found, so every index below refers to the
        ' plain text.
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Find the position where resultItem starts matching with prefixText
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        ' index is -1 when prefixText does not occur and 0 when resultItem starts with it. The
        ' later branches test those two values.
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' Make sure that the index is the first character of a word
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not index = 0 Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as regular-expression
            ' syntax. prefixText is escaped, so it is matched as literal text.
            Dim regex1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If regex1.IsMatch(resultItem) Then
                index = regex1.Match(resultItem).Index
                isFound = True
            End If
            ' If the character at index is a word separator, move one position past it
            If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                ' The run of this branch depends on the character at index not being a single
                ' space. A match found by the separator pattern above can move index onto that
                ' separator.
                Dim regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regex.IsMatch(resultItem) Then
                    index = regex.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' If autoTypeAheadSearch value is wordsstartingwithsearchstring then, extract the substring
        ' only if the prefixText is found at the beginning of a word
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' The three display modes are compared in lower case, so the setting is not
            ' case-sensitive. Any other value leaves itemToAdd empty, and the item is rejected
            ' below.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' Expression to find the beginning of the word that holds the match
                Dim regex1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' In anywhere mode, index moves back to the start of the word that holds the
                ' match.
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    isFound = True
                End If
                ' Display string from the index till end of the string if the substring is shorter than columnLength
                If Len(resultItem) - index <= columnLength Then
                    ' When the remaining text fits in columnLength it is shown from index to the
                    ' end. A match at 0 uses the whole item.
                    If index = 0 Then
                        itemToAdd = resultItem
                    Else
                        itemToAdd = resultItem.Substring(index)
                    End If
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds halves to even. A columnLength of 5 gives 2, and 7 gives 4.
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                ' Short items are shown whole. Longer ones show the tail, the head, or a
                ' columnLength window that starts subStringBeginIndex before the match. For
                ' example, with length 50, index 30 and columnLength 20, the window is 20 to 40.
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                    ' Match is at the end of the string, so show the tail of the string
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf index <= subStringBeginIndex Then
                    ' Match is at the beginning of the string, so show the head of the string
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    ' Show the match in the middle of the displayed string
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' Expression to find the end of the word that holds the match
                Dim regex1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' The search starts after the matched text to find the whitespace that ends the
                ' matched word. Without one, the item is taken to its end.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If regex1.IsMatch(resultItem, endOfMatch) Then
                    index = regex1.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If

                ' This keeps index within the string for the Substring call below.
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                ' Display string from the beginning till the end of the matched word
                If index <= columnLength Then
                    ' The item is shown from its start through the matched word. When that is
                    ' longer than columnLength, only the last columnLength characters ending there
                    ' are kept.
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' Remove the lines that do not contain the match
            Dim i As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' Cropping can cut the match away. An item that no longer holds prefixText is
            ' rejected, and the method returns False.
            If i < 0 Then
                Return False
            End If

            ' This cuts the item at the first line break after the match, so only the line that
            ' holds it remains.
            Dim regex2 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim iEnd As Integer = -1
            If regex2.IsMatch(itemToAdd, i) Then
                iEnd = regex2.Match(itemToAdd, i).Index
            End If
            If iEnd > -1 Then
                itemToAdd = itemToAdd.Substring(0, iEnd)
            End If

            ' The RightToLeft search starts at the match and scans backward for the nearest line
            ' break before it.
            Dim regex3 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim iStart As Integer = -1
            If regex3.IsMatch(itemToAdd, i) Then
                iStart = regex3.Match(itemToAdd, i).Index
            End If
            If iStart > -1 Then
                ' Everything up to and including that line break is dropped. This also covers a
                ' two-character CRLF.
                itemToAdd = itemToAdd.Substring(iStart + regex3.Match(itemToAdd, i).Length)
            End If

            ' Add the item if it is not already in the list
            If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                ' Empty strings and duplicates are never added, so resultList holds distinct
                ' entries.
                resultList.Add(itemToAdd)
                isAdded = True
            End If
        End If

        ' The result is True only when this call added an entry to resultList.
        Return isAdded
    End Function


    Public Overridable Sub Validate()
    End Sub


    ''' <summary>
    ''' Deletes the record displayed in this control.
    ''' </summary>
    Public Overridable Sub Delete()
        ' A record never saved has no key to delete.
        If Me.IsNewRecord Then
            Return
        End If

        ' RecordUniqueId must hold the XML key that DataBind stored.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        EmploymentHistoryTable.DeleteRecord(pkValue)
    End Sub


    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub


    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub


    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' The base state is restored first, because the ViewState values read below come from it.
        MyBase.LoadViewState(savedState)

        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
            ' IsNewRecord round-trips as "True" or "False". A missing or blank entry keeps the
            ' current value.
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub


    Protected Overrides Function SaveViewState() As Object
        ' These values are written before the base call, so they are part of the state it returns.
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function


    Public Overridable Sub SetCancelButton()
    End Sub

    Public Overridable Sub SetDeleteButton()
    End Sub

    Public Overridable Sub SetEditButton()
    End Sub

    
    ''' <summary>
    ''' This method is called by EvaluateExpression methods. Override this method in this class if you 
    ''' want to programmatically control how the Redirect Url is constructed.
    ''' </summary>
    ''' <remarks>
    ''' This method checks the passed in Url for expressions of type "ControlName:FieldName" (e.g. "Record:RecordID")
    ''' and replaces those expressions with the value of the field in the control. It also replaces Session
    ''' expressions.
    ''' </remarks>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' The URL is evaluated with this control as its context.
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function


    
    ''' <summary>
    ''' This method is called by EvaluateExpression methods. Override this method in this class if you 
    ''' want to programmatically control how the Redirect Url is constructed.
    ''' </summary>
    ''' <remarks>
    ''' This method checks the passed in Url for expressions of type "ControlName:FieldName" (e.g. "Record:RecordID")
    ''' and replaces those expressions with the value of the field in the control. It also replaces Session
    ''' expressions.
    ''' </remarks>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function


    
    ''' <summary>
    ''' Replaces the expressions in fieldExpressionUrl with the corresponding
    ''' values and returns that url.
    ''' </summary>
    ''' <remarks>
    ''' You can use an expression like <c>{ControlName:FieldName}</c>) in the constant text.
    ''' </remarks>
    ''' 
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing

        ' A failure to get the record leaves rec as Nothing. URLs with no "{" token can still be
        ' evaluated without a record.
        Try
            rec = Me.GetRecord()
            
        Catch ex As Exception
            ' Let rec be null
        End Try

        ' A "{" token needs a record to resolve against, so that case throws.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Symptom of a programming error
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    
    End Function


    
    ''' <summary>
    ''' Replaces the expressions in fieldExpressionUrl with the corresponding
    ''' values and returns that url.
    ''' </summary>
    ''' <remarks>
    ''' You can use an expression like <c>{ControlName:FieldName}</c>) in the constant text.
    ''' </remarks>
    ''' 
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing

        Try
            rec = Me.GetRecord()
            
        Catch ex As Exception
            ' Let rec be null
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Symptom of a programming error
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If

        ' With includeSession False, the overload is told to leave session expressions out.
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    
    End Function


    
    ''' <summary>
    ''' Returns the Record object to be edited/shown on this Panel. If none exists,
    ''' then null is returned.
    ''' </summary>
    Public Overridable Function GetRecord() As EmploymentHistoryRecord 
        ' The in-memory record is returned first, then one loaded by the stored key. With neither,
        ' this throws rather than return Nothing.
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If Me.RecordUniqueId IsNot Nothing Then
            Return EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))    
    End Function 'GetRecord


#End Region

    
#Region "Helper Properties"

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' This cast throws if the hosting page is not a BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class   ' BaseEmploymentHistoryRecordControl
  

#End Region
  
End Namespace
