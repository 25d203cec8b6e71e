#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

#End Region

Namespace Controls.Show_JobOpenings_Mobile

#Region "Section 1: Do not modify this section."

Public Class BaseApplicationsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Event Handlers"

#End Region

#Region "Data Properties"

    ''' <summary>
    ''' This delegate lets a data source evaluate formulas in the context of this row.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
  Private _PreviousUIData As Hashtable = New Hashtable

    Public Property RecordUniqueId() As String
    Get
        ' The record key lives in view state so it survives postbacks; DataSource does not.
        Return CType(ViewState("BaseApplicationsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
        ViewState("BaseApplicationsTableControlRow_Rec") = value
    End Set
    End Property

    Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
    Get
        Return CType(_DataSource, JobApplicationSystem.Business.ApplicationsRecord)
    End Get
    Set(ByVal value As JobApplicationSystem.Business.ApplicationsRecord)
        _DataSource = value
    End Set
    End Property

    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal Value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

#End Region

#Region "Public Properties"

    Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Label
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property LastName() As System.Web.UI.WebControls.Label
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
        End Get
    End Property

    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Shadows Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

#End Region

    Public Property TotalPages() As Int32
    Get
        Return _TotalPages
    End Get
    Set (ByVal value As Int32)
        _TotalPages = value
    End Set
    End Property
    Private _TotalPages As Int32
 
    Public Property PageIndex() As Int32
    Get
        Return _PageIndex
    End Get
    Set(ByVal value As Int32)
        _PageIndex = value
    End Set
    End Property
    Private _PageIndex As Int32

    Public Property DisplayLastPage() As Boolean
    Get
        Return _DisplayLastPage
    End Get
    Set(ByVal value As Boolean)
        _DisplayLastPage = value
    End Set
    End Property
    Private _DisplayLastPage As Boolean

#Region "Events"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        Try

        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Handlers added in code are not kept between requests, so the click handler is attached
        ' on every load.
        AddHandler ViewRowButton.Click, AddressOf ViewRowButton_Click

    End Sub

    Public Overridable Sub LoadData()
        ' Read the record identified by RecordUniqueId from the database.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = JobApplicationSystem.Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' Otherwise start with a new record.
        Me.DataSource = New JobApplicationSystem.Business.ApplicationsRecord()

    End Sub

    ' Populates the UI controls.
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Clear saved control values before the record's values are written into the controls.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record the Set methods are skipped and IsNewRecord keeps its earlier value.
            Exit Sub
        End If

        ' Call the Set methods for each controls on the panel
        Me.SetFirstName()
        Me.SetLastName()
        Me.SetPhoto()
        Me.SetViewRowButton()

        ' setting primary key of record control from data source
        Me.IsNewRecord = True
        ' Only a record that exists in the database gets RecordUniqueId and IsNewRecord = False.
        ' Delete relies on both.
        If CType(Me.DataSource, BaseClasses.Data.BaseRecord).IsCreated Then
            Me.IsNewRecord = False
            If CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID() IsNot Nothing Then
                Me.RecordUniqueId = CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID().ToXmlString()
            End If
        End If

        Dim usedAsVariable As Boolean = False


    End Sub


    ' Sets values in the UI controls from this record control
    Public Overridable Sub SetFirstName()

        If Not (Me.DataSource Is Nothing) AndAlso (Me.DataSource.FirstNameSpecified) Then
      
        Dim formattedValue As String = Me.DataSource.Format(JobApplicationSystem.Business.ApplicationsTable.FirstName)
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        If Not IsNothing(formattedValue)Then
            If formattedValue.IndexOf("<")<0 OrElse formattedValue.IndexOf(">")<0 Then

               ' Insert <wbr/> after each HTML comment, tag, entity or run of 11 non-space
               ' characters so long names can wrap, for example "Maximilianos" becomes
               ' "Maximiliano<wbr/>s". HtmlEncode has already turned "<" and ">" into entities, so
               ' this test passes for every non-null value. The entity branch keeps codes such as
               ' "&amp;" whole instead of splitting them.
               formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
            End IF
        End If
            Me.FirstName.Text = formattedValue
      
        Else 
           ' A record without a first name shows the column's formatted default value.
           Me.FirstName.Text = JobApplicationSystem.Business.ApplicationsTable.FirstName.Format(JobApplicationSystem.Business.ApplicationsTable.FirstName.DefaultValue)
        End If

        ' A blank label gets a non-breaking space so the cell shows a space rather than empty
        ' text.
        If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then
            Me.FirstName.Text = "&nbsp;"
        End If

    End Sub
    
    ' Sets values in the UI controls from this record control
    Public Overridable Sub SetLastName()

        If Not (Me.DataSource Is Nothing) AndAlso (Me.DataSource.LastNameSpecified) Then
      
        Dim formattedValue As String = Me.DataSource.Format(JobApplicationSystem.Business.ApplicationsTable.LastName)
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        If Not IsNothing(formattedValue)Then
            If formattedValue.IndexOf("<")<0 OrElse formattedValue.IndexOf(">")<0 Then

               ' Same wrapping as in SetFirstName: <wbr/> after each tag, entity or run of 11
               ' non-space characters, with entities kept whole.
               formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
            End IF
        End If
            Me.LastName.Text = formattedValue
      
        Else 
           ' A record without a last name shows the column's formatted default value.
           Me.LastName.Text = JobApplicationSystem.Business.ApplicationsTable.LastName.Format(JobApplicationSystem.Business.ApplicationsTable.LastName.DefaultValue)
        End If

        ' A blank label gets a non-breaking space so the cell shows a space rather than empty
        ' text.
        If Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "" Then
            Me.LastName.Text = "&nbsp;"
        End If

    End Sub
    
    ' Sets values in the UI controls from this record control
    Public Overridable Sub SetPhoto()

        If Not (Me.DataSource Is Nothing) AndAlso (Me.DataSource.PhotoSpecified) Then
            ' The table name, column name and record key are each encrypted before being placed in
            ' the image URL. This reads the record's ID, so it runs only when a photo is present.
            Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(Business.ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString, True), 100)
            Me.Photo.Visible = True
        Else
            ' Rows without a photo hide the image instead of showing an empty URL.
            Me.Photo.Visible = False
        End If

    End Sub
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
           e = New FormulaEvaluator
        End If
        ' A reused evaluator starts with only the variables passed in this call.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            Dim enumer As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While enumer.MoveNext
                e.Variables.Add(enumer.Current.Key, enumer.Current.Value)
            End While
        End If
        ' Without a given record, formulas are evaluated against this row's record.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim result As Object =  e.Evaluate(formula)
        ' A formula that evaluates to Nothing shows as an empty string.
        If result Is Nothing Then
            Return ""
        End If
        If Not String.IsNullOrEmpty(format) Then
            ' Apply the format only when the formula does not already call Format, so the value is
            ' not formatted twice. For example, format "C" applies to "Salary" but not to
            ' "Format(Salary, 'C')".
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtils.Format(result, format)
            End If
        End If
        Return result.ToString
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String 
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String 
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function 
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String 
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String 
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String 
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String 
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
     End Function

    Public Overridable Sub RegisterPostback()
    End Sub

    Public Overridable Sub SaveData()

        ' Reload the row's record first, so the job opening link and form values are applied to
        ' the stored record or to a new one.
        LoadData()

        Dim oparentrec As JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.JobOpeningsRecordControl = CType(Me.Page.FindControlRecursively("JobOpeningsRecordControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.JobOpeningsRecordControl)
        ' Load the parent job opening only if it has no data yet, so any data it already holds is
        ' kept.
        If Not IsNothing(oparentrec) AndAlso IsNothing(oparentrec.DataSource) Then
            oparentrec.LoadData()

        End if

        ' A row cannot be saved without its job opening; the error is raised before anything is
        ' written.
        If IsNothing(oparentrec) OrElse IsNothing(oparentrec.DataSource) Then
            Throw new Exception (Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
        End If


        ' Link the application to the job opening before Validate and GetUIData run, so both see
        ' the link.
        Me.DataSource.JobOpeningID = CType(oparentrec.DataSource, JobApplicationSystem.Business.BaseJobOpeningsRecord).ID0

        Me.Validate()

        Me.GetUIData()

        ' Save data into the database
        If Me.DataSource.IsAnyValueChanged Then
          Me.DataSource.Save()
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.ApplicationsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.ApplicationsTableControl).ResetData = True
        End If
        ' Set DataChanged to True so that the data would be refreshed
        ' in the Data Grid
        Me.DataChanged = True
        Me.ResetData = True 
    End Sub

    Public Overridable Sub GetUIData()
        Me.GetFirstName() 
        Me.GetLastName() 
    End Sub

    Public Overridable Sub GetFirstName()
    End Sub

    Public Overridable Sub GetLastName()
    End Sub

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        Dim usedAsVariable As Boolean = False
        Dim rowToStubOut As Boolean = False

        Return Nothing
    End Function

    Public Overridable Sub Validate()
    End Sub

    Public Overridable Sub Delete()

        ' A row never saved has no key to delete, so it is skipped.
        If Me.IsNewRecord Then
            Return
        End If

        ' Nothing in the related single record display to delete.
        Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
        Call JobApplicationSystem.Business.BaseApplicationsTable.DeleteRecord(pkValue)
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.ApplicationsTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile.ApplicationsTableControl).ResetData = True
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Try

            ' Loading and binding share one transaction. Finally always ends it, even when an
            ' error is shown as an alert instead of being thrown.
            DbUtils.StartTransaction()
            Me.RegisterPostback()
            ' Reload and rebind only on a page refresh or after data changed, and never after an
            ' error, so the values the user entered stay on screen.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                ' OK to load the data
                ' This is the first time the data will be accessed, if we are in safe-reload that is detected by the DataSource
                ' property, which will automatically re-execute the last search.
                LoadData()

                DataBind()

            End If

        Catch ex As Exception
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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

        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            ' IsNewRecord is kept in view state as "True" or "False". A missing or blank value
            ' leaves the current setting unchanged.
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        ' A blank stored checksum is ignored, so the current value stays.
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
        
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
  
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        
        ViewState("CheckSum") = Me.CheckSum
                
        Return MyBase.SaveViewState()
        
    End Function
       
      Public Overridable Sub SetViewRowButton()
    End Sub

    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        ' This navigates to the url in the is field, which NavigateURL returns as an encrypted and tokenized url
        ' Tokens are enclosed in {} brackets, and evaluate to literal, or database fields,
        ' or session variables. Literals may be enclosed in single or double quotes.
        ' Table columns from the primary record may be referenced as:
        '  * database fields using {table.field} syntax. (ex, {Products.ProductID} )
        '  * session variables using Session( "variable name" ), or just Session( key ). (ex, {Session( "UserID" )} )
        ' Some examples of URL destination fields are:
        '  {"Order.aspx"}  -- literal destination page
        '  {"Order.aspx?OrderID=" & Products.OrderID & "}  -- literal destination page with query string
        ' Note that the value inside the quotes is a literal -- it is not HTML encoded, therefore the url must be
        ' encoded BEFORE going into the database, not when it comes out.
        Dim url As String = "../Applications/Show-Applications-Mobile.aspx?Applications={PK}"
        ' A missing RedirectStyle reads as an empty string here, so nothing is appended.
        If Me.Page.Request("RedirectStyle") <> "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        
        Dim success As Boolean = True
        Dim exceptionMessage As String = ""

        Try
            Utils.DbUtils.StartTransaction
    
            ' Navigate Url
            url = ModifyRedirectURL(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
    
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            success = False
            Me.Page.ErrorOnPage = True
    
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            Utils.DbUtils.EndTransaction
        End Try

        If success Then
            ' Controls are flagged for saving before Redirect, because Redirect ends the response.
            ' The redirect runs only after the transaction has ended.
            Me.Page.ShouldSaveControlsToSession = true
            Me.Page.Response.Redirect(url)
        End If
    End Sub
    
#End Region

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

        Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
        ' A failure to get the record is ignored here. It matters only if the URL has tokens,
        ' checked next.
        Try
            rec = Me.GetRecord()
        Catch 
        End Try
        
        ' A URL without "{" needs no record and is passed on even when rec is Nothing.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then 
            ' Replacement won't happen, but we're going to try, anyway.
            ' This will typically happen if we're supposed to get the data from a parent that hasn't been instantiated.
            ' The details on which expression failed to evaluate will be in the page load error message.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)

    End Function

    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String

        Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
        ' A failure to get the record is ignored here. It matters only if the URL has tokens,
        ' checked next.
        Try
            rec = Me.GetRecord()
        Catch 
        End Try
        
        ' A URL without "{" needs no record and is passed on even when rec is Nothing.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then 
            ' Replacement won't happen, but we're going to try, anyway.
            ' This will typically happen if we're supposed to get the data from a parent that hasn't been instantiated.
            ' The details on which expression failed to evaluate will be in the page load error message.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
        Else
            Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt, False)
        End If
    End Function

    Public Overridable Function GetRecord() As JobApplicationSystem.Business.ApplicationsRecord

        ' Prefer the record already in memory. Go to the database only when a key is known;
        ' otherwise return Nothing.
        If Not DataSource is Nothing Then
            Return DataSource
        End If

        If Not RecordUniqueId  Is Nothing Then
            Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Return Nothing

    End Function
End Class

#End Region
  
End Namespace
