' A table row that shows one education record and lets the user open it on its own page. LoadData
' fetches the record by RecordUniqueId or creates an empty one, and DataBind fills the
' attended-from, school location and school name fields with HTML-encoded text. PreRender runs
' inside a transaction and reloads and rebinds the row when the page is refreshed or the row is
' flagged DataChanged or ResetData. SaveData reloads the record, links it to the parent
' applications record's ID0, and saves it only if a value changed, then flags the enclosing
' EducationTableControl to rebind; Delete removes the stored record by its XML key. IsNewRecord
' and CheckSum are carried across postbacks through SaveViewState and LoadViewState, and
' RecordUniqueId lives in view state directly.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils


Imports System.Text.RegularExpressions


#End Region

  
Namespace Controls.Show_Applications_Mobile

''' <summary>
''' Members such as IsNewRecord, DataChanged, ResetData and _DataSource are not declared here and
''' come from the base class.
''' </summary>
Public Class BaseEducationTableControlRow
        Inherits BaseApplicationRecordControl
        
        
#Region "Event Handlers"

    ''' <summary>
    ''' AddressOf selects the EvaluateFormula overload whose signature matches the delegate type, so
    ''' data-source code can evaluate formulas in this row's context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
    End Sub

    ' Setup the event handlers.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers added in code are not kept between requests, so this runs on every Load,
        ' postbacks included. Without it a click on the view button raises no server event.
        AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
    End Sub

    Private _PreviousUIData As New Hashtable()

    ''' <summary>
    ''' A non-blank RecordUniqueId reloads that stored record. A missing or blank key always leaves
    ''' a new, unsaved EducationRecord in DataSource.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load the data from the database into dataSource.
        
        If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "" Then
            Me.DataSource = Business.BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
    
        
        Me.DataSource = New Business.EducationRecord()
      
    End Sub

    ''' <summary>
    ''' The order matters: the base bind runs first, then session-saved control values are cleared,
    ''' then each field is filled from DataSource. Last, IsNewRecord and RecordUniqueId are derived
    ''' from the record so that later requests can reload or delete it.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record there is nothing to show, and IsNewRecord and RecordUniqueId keep
            ' their previous values.
            Return
        End If

        ' Call the Set methods for each controls on the panel
        
                        
                Me.SetAttendedFrom()
            
                Me.SetSchoolLocation()
            
                Me.SetSchoolName()
            
        Me.SetViewRowButton()
    
        ' The record counts as new until IsCreated reports that it exists in storage. A new record
        ' leaves RecordUniqueId unchanged.
        IsNewRecord = True

        If Me.DataSource.IsCreated Then
            IsNewRecord = False
            
            If Me.DataSource.GetID IsNot Nothing Then
                ' The key is stored as XML in view state, and LoadData, Delete and GetRecord read
                ' it back from there on later requests.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    
        Dim bDataBind As Boolean = False
    End Sub

        
    ''' <summary>
    ''' If the column has a value, it is formatted, encoded and given &lt;wbr/&gt; break points.
    ''' Otherwise the column's default is used. An empty result becomes &amp;nbsp; so the cell still
    ''' has content.
    ''' </summary>
    Public Overridable Sub SetAttendedFrom()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
            
            ' Encoding comes before the <wbr/> insertion, so stored characters render as text
            ' while the inserted <wbr/> tags stay markup. After encoding, "AT&T" is "AT&amp;T",
            ' and the entity is kept whole as "AT&amp;<wbr/>T".
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            ' HtmlEncode returns Nothing for a Nothing input, and this check keeps the string
            ' calls below from running on it.
            If Not IsNothing(formattedValue) Then
                ' After HtmlEncode the string holds no raw '<' or '>', so this test passes and the
                ' regex always runs on encoded values.
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    ' Each match is kept and followed by <wbr/>. A match is a run of comments, a
                    ' run of tags, a run of entities, or any 11 characters that are not &, <, > or
                    ' whitespace. Example: a 25-letter word becomes 11 letters, <wbr/>, 11
                    ' letters, <wbr/>, then the last 3.
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            AttendedFrom.Text = formattedValue

        Else
            
            ' This branch is used when there is no record or the column is unset. It formats the
            ' column's DefaultValue directly, without the encoding and <wbr/> steps.
            AttendedFrom.Text = Business.BaseEducationTable.AttendedFrom.Format(Business.BaseEducationTable.AttendedFrom.DefaultValue)
                                                        
        End If
                     
        If (AttendedFrom.Text Is Nothing OrElse AttendedFrom.Text.Trim = "") Then
            ' A blank Literal would leave an empty cell, so &nbsp; keeps the cell non-empty in the
            ' HTML.
            AttendedFrom.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Same steps as SetAttendedFrom, applied to the school location column.
    ''' </summary>
    Public Overridable Sub SetSchoolLocation()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            SchoolLocation.Text = formattedValue

        Else
            
            SchoolLocation.Text = Business.BaseEducationTable.SchoolLocation.Format(Business.BaseEducationTable.SchoolLocation.DefaultValue)
                                                        
        End If
                     
        If (SchoolLocation.Text Is Nothing OrElse SchoolLocation.Text.Trim = "") Then
            SchoolLocation.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Same steps as SetAttendedFrom for the school name, except that the result goes into a Label
    ''' rather than a Literal.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
            
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            SchoolName.Text = formattedValue

        Else
            
            SchoolName.Text = Business.BaseEducationTable.SchoolName.Format(Business.BaseEducationTable.SchoolName.DefaultValue)
                                                        
        End If
                     
        If (SchoolName.Text Is Nothing OrElse SchoolName.Text.Trim = "") Then
            SchoolName.Text = "&nbsp;"
        End If

    End Sub


    ' Returns the specified formula evaluated against the specified data record.
    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean, _
                                                ByVal e As FormulaEvaluator) As String

        ' If no evaluator is passed, a new one is created. A caller-supplied evaluator is reused,
        ' but its Variables are cleared first so that values from an earlier call do not carry
        ' into this one.
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        e.Variables.Clear()
        Dim res As Object
        If variables IsNot Nothing Then
            ' The collection was just cleared and dictionary keys are unique, so each caller
            ' variable is added exactly once.
            Dim enumer As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While enumer.MoveNext
                e.Variables.Add(enumer.Current.Key, enumer.Current.Value)
            End While
        End If

        ' Field references in the formula resolve against the given record, or against this row's
        ' EducationRecord when none is given.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me
        res = e.Evaluate(formula)
        ' A Nothing result becomes an empty string instead of failing on ToString.
        If res Is Nothing Then
            Return ""
        End If

        ' The format is applied only when the formula has no Format( call of its own, so a value
        ' is not formatted twice. Example with format "C": a formula without Format( goes through
        ' BaseFormulaUtilsGEN.Format, while one containing Format( returns res.ToString unchanged.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(res, format)
            End If
        End If

        Return res.ToString
    End Function


    ''' <summary>
    ''' This overload and the ones below fill in the missing arguments and delegate to the
    ''' six-argument version. includeDS defaults to True and the evaluator to Nothing, so each call
    ''' gets a fresh FormulaEvaluator unless one is passed.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

        
    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula( _
                                                ByVal formula As String, _
                                                ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ' Connect the form validation functions to their corresponding event handlers.
    Public Overridable Sub RegisterPostback()
    End Sub

    ' Write the data to the database. 
    Public Overridable Sub SaveData()
        ' The record is reloaded first, so values are saved onto the stored record, or onto a new
        ' one, rather than onto whatever DataSource held before.
        Me.LoadData()
                
        ' The parent is found by ID anywhere on the page. If it exists but has not loaded its
        ' record yet, it is asked to load so that its ID0 is available.
        Dim parentFKControl As ApplicationsRecordControl = CType(Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
        
        If Not IsNothing(parentFKControl) Then
            If IsNothing(parentFKControl.DataSource) Then
                parentFKControl.LoadData()
            End If
        End If
        ' Without a parent record the row would have no ApplicationID, so saving stops with a
        ' localized error.
        If IsNothing(parentFKControl) OrElse IsNothing(parentFKControl.DataSource) Then
            Throw New System.Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
        End If
        
        ' The foreign key is set on every save. A new row is tied to the parent application, and
        ' an existing one is re-tied to the current parent.
        Me.DataSource.ApplicationID = parentFKControl.DataSource.ID0
                
        ' Call the Validate function in each input control  
        Me.Validate()

        ' Update the DataSource
        Me.GetUIData()

        ' commit the data source
        If Me.DataSource.IsAnyValueChanged Then
            ' Save runs only when some value changed, and only then is the enclosing
            ' EducationTableControl told to reload and rebind.
            Me.DataSource.Save()
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
        End If

        ' The row flags itself whether or not anything was saved, so its PreRender reloads and
        ' rebinds.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

        
    ''' <summary>
    ''' The three readers have empty bodies, so nothing is copied from the UI into DataSource.
    ''' IsAnyValueChanged therefore reflects changes made elsewhere, such as the ApplicationID set
    ''' in SaveData.
    ''' </summary>
    Public Overridable Sub GetUIData() 
        Me.GetAttendedFrom()
        Me.GetSchoolLocation()
        Me.GetSchoolName()
    End Sub
            
    Public Overridable Sub GetAttendedFrom()
               
    End Sub
            
    Public Overridable Sub GetSchoolLocation()
               
    End Sub
            
    Public Overridable Sub GetSchoolName()
               
    End Sub

    ''' <summary>
    ''' Always returns Nothing, so callers get no filter from this row.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        
        Dim joinFilter As Boolean = False
        Dim joinSort1 As Boolean = False
        Dim joinSort2 As Boolean = False
        
        Return Nothing
    End Function
            
    ' Validate
    Public Overridable Sub Validate()            
    End Sub
    
    ' Remove this record.
    Public Overridable Sub Delete()
                
        ' Do nothing if the record hasn't been created yet.
        If IsNewRecord Then
            Return
        End If
        ' Create a key value from the XML in the query string.
        Dim recordKey As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)
        ' XmlToKey rebuilds the key that DataBind stored in RecordUniqueId, and that key selects
        ' the record to delete.
        Business.BaseEducationTable.DeleteRecord(recordKey)
        ' The parent table is flagged to reload so that the deleted row is gone on the next
        ' render.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
    End Sub
    
    Private _checkSum As String

    ''' <summary>
    ''' Binding happens at PreRender, after click handlers such as SaveData and Delete have set
    ''' DataChanged or ResetData, so the row shows the state those handlers left.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        Try
            ' The transaction is opened before loading and is always closed in Finally, even when
            ' loading throws.
            DbUtils.StartTransaction
            Me.RegisterPostback()

            ' When the page is in error, the row is not reloaded, so controls are not rebound with
            ' stored values after a failed action.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from the database
                Me.LoadData()

                ' Populate all of the controls with data from the database.
                Me.DataBind()
            End If
        Catch ex As Exception
            ' An exception is shown to the user as a JavaScript alert instead of propagating out
            ' of PreRender.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
    End Sub

    
    
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
    End Sub

    ''' <summary>
    ''' Restores the values written by SaveViewState, and a missing or blank entry leaves the
    ''' current value. Boolean.Parse accepts the "True" or "False" text produced by ToString.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim sIsNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
        If sIsNewRecord IsNot Nothing AndAlso sIsNewRecord.Trim <> "" Then
            IsNewRecord = Boolean.Parse(sIsNewRecord)
        End If
        Dim sCheckSum As String = CType(Me.ViewState("CheckSum"), String)
        If sCheckSum IsNot Nothing AndAlso sCheckSum.Trim <> "" Then
            CheckSum = sCheckSum
        End If
    End Sub

    ''' <summary>
    ''' Both values are written as strings before the base class builds the saved state, so they are
    ''' part of what reaches the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = IsNewRecord.ToString()
        ViewState("CheckSum") = CheckSum
        
        Return MyBase.SaveViewState
    End Function

    
    ' Generate the event handling functions for button clicks and other events.
        
        
    Public Overridable Sub SetViewRowButton()

        
    End Sub

    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
				  		
        ' The {PK} placeholder is filled in below by ModifyRedirectUrl, which evaluates
        ' expressions in braces against this row's record.
        Dim url As String = "../Education/Show-Education-Mobile.aspx?Education={PK}"
        
        ' A RedirectStyle value from the current request is carried over to the target page.
        If Me.Page.Request("RedirectStyle") <> "" Then
          url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        
        Dim shouldRedirect As Boolean = True
		Dim errMsg As String = ""
				      
        Try
          DbUtils.StartTransaction
          
          ' The row evaluates its expressions first, and then the page evaluates whatever remains.
          ' Both calls pass True as bEncrypt.
          url = Me.ModifyRedirectUrl(url, "", True)
		  url = Page.ModifyRedirectUrl(url, "", True)
          
        Catch ex As Exception
          ' On failure the transaction is rolled back, the page is marked as in error, the message
          ' is shown as an alert and no redirect happens.
          Me.Page.RollBackTransaction(sender)
          shouldRedirect = False
          Me.Page.ErrorOnPage = True
    
          
          BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
          DbUtils.EndTransaction
        End Try
	  
        If shouldRedirect Then
          ' The page is asked to save control values to session before Response.Redirect ends this
          ' request.
          Me.Page.ShouldSaveControlsToSession = True                
          Me.Page.Response.Redirect(url)
        End If
      
    End Sub


#End Region
    
#Region "Helper Functions"
        
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
        
    ''' <summary>
    ''' Kept in view state under a fixed key so it survives postbacks. It holds the XML form of the
    ''' record key set in DataBind.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseEducationTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseEducationTableControlRow_Rec") = value
        End Set
    End Property
    
    
    ''' <summary>
    ''' Exposes the base _DataSource typed as EducationRecord. The CType fails if that field holds a
    ''' record of another type.
    ''' </summary>
    Public Shadows Property DataSource() As EducationRecord
        Get
            Return CType(Me._DataSource, EducationRecord)
        End Get
        Set(ByVal value As EducationRecord)
            Me._DataSource = value
        End Set
    End Property
    
    ''' <summary>
    ''' Round-tripped through view state by SaveViewState and LoadViewState; nothing in this class
    ''' computes it.
    ''' </summary>
    Public Overridable Property [CheckSum]() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property

    
    Private _TotalPages As Integer

    ''' <summary>
    ''' These paging values live in plain fields rather than in view state, so each new request
    ''' starts with their defaults.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Private _PageIndex As Integer

    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean

    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each control accessor searches this row's control tree by ID on every call and casts the
    ''' result to the expected control type.
    ''' </summary>
    Public ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    ''' <summary>
    ''' SchoolName is a Label, unlike AttendedFrom and SchoolLocation, which are Literals.
    ''' </summary>
    Public ReadOnly Property SchoolName() As System.Web.UI.WebControls.Label
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.Label)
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
    
#End Region

#Region "Helper Properties"
        
#End Region

#Region "Begin CustomCode"
        
        
        ''' <summary>
        ''' Delegates to the page's EvaluateExpressions and passes this row, so expressions resolve
        ''' against its record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    
        End Function

        ' Base Class override


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    
        End Function

        ' Base Class override


		Public Overrides Function EvaluateExpressions(url as String, arg as String, bEncrypt as Boolean) as String
            ' Any error while fetching the record is ignored. A missing record is fatal only when
            ' the URL contains '{'. Example: "...?Education={PK}" with no record throws, while a
            ' URL without braces is evaluated with rec as Nothing.
            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord
            Catch abc As Exception
            End Try
            If rec Is Nothing Then
                If url.IndexOf("{") >= 0 Then
                    ' Many deriving pages might have a record associated even though the default page doesn't 
                Throw New System.Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
                End If
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
    
        End Function ' EvaluateExpressions


		Public Overrides Function EvaluateExpressions(url as String, arg as String, bEncrypt as Boolean, includeSession as Boolean) as String
            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord
            Catch abc As Exception
            End Try
            If rec Is Nothing Then
                If url.IndexOf("{") >= 0 Then
                    ' Many deriving pages might have a record associated even though the default page doesn't 
                Throw New System.Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
                End If
            End If

	  
            ' With includeSession True the four-argument form is called; otherwise False is passed
            ' as a fifth argument.
            If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If	  
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
          
    
        End Function ' EvaluateExpressions

        ''' <summary>
        ''' Returns the already loaded record if there is one, otherwise fetches it by
        ''' RecordUniqueId, and returns Nothing when neither exists. Unlike LoadData, a blank but
        ''' non-Nothing key is still passed to GetRecord.
        ''' </summary>
        Public Overridable Function GetRecord() As EducationRecord
            If Me.DataSource IsNot Nothing
                Return Me.DataSource
            End If
            If Me.RecordUniqueId IsNot Nothing
				Return Business.BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
			End If
			Return Nothing
			
        End Function


#End Region
  
  ''' <summary>
  ''' Returns the page typed as BaseApplicationPage, which gives access to ErrorOnPage,
  ''' RollBackTransaction and EvaluateExpressions used above. The CType fails if the hosting page is
  ''' another type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

	End Class
    
End Namespace
