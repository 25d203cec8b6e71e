' Renders one row of a mobile user listing: it loads a UserRecord by the key kept in ViewState,
' fills two labels and sends the View button to a user detail page. LoadData rebuilds DataSource
' from RecordUniqueId, and DataBind writes the labels and refreshes IsNewRecord and
' RecordUniqueId. PreRender runs that pair inside a transaction whenever the page is refreshed or
' DataChanged or ResetData is set. SaveData and Delete set those flags on this row and on the
' enclosing UserTableControl, so both reload before rendering. IsNewRecord and CheckSum persist
' across postbacks through SaveViewState and LoadViewState.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports JobApplicationSystem.Data.CustomDbImplementation
Imports JobApplicationSystem.Business.CustomBusinessImplementation

#End	Region

  
Namespace Controls.Show_User_Table_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' Only RecordUniqueId survives a postback; DataSource is a per-request field and stays empty until
''' LoadData or a caller sets it.
''' </summary>
Public Class BaseUserTableControlRow
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

        'The Page
        Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' CType throws InvalidCastException if the hosting page is not a
                ' BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Exposes this row's formula evaluation as a DataSource.EvaluateFormulaDelegate; AddressOf
    ''' binds to whichever EvaluateFormula overload matches the delegate's signature.
    ''' </summary>
    Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

    Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Handlers added with AddHandler are not kept between requests, so this runs on every
        ' Load; postback click events are raised after Load, so the handler is in place in time.
        AddHandler ViewRowButton.Click, AddressOf ViewRowButton_Click
    End Sub

#End Region

#Region "Main Methods"

    ' Start of the show record code
    Public Overridable Sub LoadData() 

        ' The RecordUniqueId is used to identify the database record.	
        If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then 
            ' RecordUniqueId holds the key as XML, the form DataBind writes with ToXmlString.
            Me.DataSource = BaseUserTable.GetRecord(RecordUniqueId, True)
        Else 
            ' A Nothing or blank key yields an unsaved record, so DataBind shows column defaults.
            Me.DataSource = New UserRecord() 
        End If 
    End Sub 

    Public Overrides Sub DataBind() 
        ' The DataBind method binds the data into the user interface.	

        MyBase.DataBind()

        ' The override in this class only delegates to the base class.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no DataSource the labels, IsNewRecord and RecordUniqueId keep whatever values
            ' they already had.
            Return
        End If

        Me.SetFirstname()
        Me.SetUserName0()
        Me.SetViewRowButton()

        ' Only a record that IsCreated clears IsNewRecord; Delete relies on this to skip records
        ' that were never stored.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID() IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
            End If
        End If
        Dim usePaging As Boolean = False

    End Sub

    Public Overridable Sub SetFirstname()
        ' An uncreated record, such as the new one from LoadData, shows the column's formatted
        ' default instead of the name formula.
        If Me.DataSource Is Nothing OrElse Not Me.DataSource.IsCreated Then
            Firstname.Text = CStr(BaseUserTable.Firstname.Format(BaseUserTable.Firstname.DefaultValue))
        Else
            ' Joins first and last name with a space, so "Ann" and "Lee" give "Ann Lee".
            Dim SpecificValue As String = EvaluateFormula("Firstname + "" "" + LastName", Me.DataSource)
            ' After encoding, any <, > or & from the data are entities, so the <wbr/> tags added
            ' next are the only markup in the label.
            SpecificValue = System.Web.HttpUtility.HtmlEncode(SpecificValue)
            ' format the long text with zero-length space character to make it wrap better.
            If Not IsNothing(SpecificValue) Then
                If SpecificValue.IndexOf("<") < 0 OrElse SpecificValue.IndexOf(">") < 0 Then
                    ' Comments, tags and entities are matched whole and left unsplit, while each
                    ' run of 11 non-space characters gets <wbr/> after it; "abcdefghijklmnop"
                    ' becomes "abcdefghijk<wbr/>lmnop", and "&amp;" stays intact.
                    SpecificValue = System.Text.RegularExpressions.Regex.Replace(SpecificValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            Me.Firstname.Text = SpecificValue
        End If
        ' Label text is not encoded, so "&nbsp;" renders a non-breaking space rather than an empty
        ' cell.
        If Me.Firstname.Text Is Nothing OrElse Me.Firstname.Text.Trim = "" Then
            Me.Firstname.Text = "&nbsp;"
        End If
    End Sub

    Public Overridable Sub SetUserName0()
            ' Uses UserName0Specified rather than IsCreated, so a stored record with no user name
            ' still falls back to the column default.
            If Me.DataSource Is Nothing OrElse Not Me.DataSource.UserName0Specified Then
                UserName0.Text = CStr(BaseUserTable.UserName0.Format(BaseUserTable.UserName0.DefaultValue))
            Else
                Dim SpecificValue As String = Me.DataSource.Format(BaseUserTable.UserName0)
                SpecificValue = System.Web.HttpUtility.HtmlEncode(SpecificValue)
                ' format the long text with zero-length space character to make it wrap better.
                If Not IsNothing(SpecificValue) Then
                    If SpecificValue.IndexOf("<") < 0 OrElse SpecificValue.IndexOf(">") < 0 Then
                        SpecificValue = System.Text.RegularExpressions.Regex.Replace(SpecificValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.UserName0.Text = SpecificValue
            End If
            If Me.UserName0.Text Is Nothing OrElse Me.UserName0.Text.Trim = "" Then
                Me.UserName0.Text = "&nbsp;"
            End If
    End Sub

    ''' <summary>
    ''' A passed-in evaluator is reused, so its Variables are cleared before this call's variables
    ''' are copied in. A Nothing dataSourceForEvaluate means this row's DataSource. A Nothing result
    ''' becomes "". The format is applied only when it is non-empty and the formula has no Format(
    ''' call of its own: format "C" with formula "Salary" goes through BaseFormulaUtilsGEN.Format,
    ''' while "Format(Salary, ""C"")" returns val.ToString().
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        Else
            e.Variables.Clear()
        End If
        If variables IsNot Nothing Then
            Dim it As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            Do While it.MoveNext()
                Dim kv As KeyValuePair(Of String, Object) = it.Current
                e.Variables.Add(kv.Key, kv.Value)
            Loop
        End If
      If dataSourceForEvaluate Is Nothing Then
          e.DataSource = Me.DataSource
      Else
          e.DataSource = dataSourceForEvaluate
      End If
        e.CallingControl = Me
        Dim val As Object = e.Evaluate(formula)
        If val Is Nothing Then
            Return ""
        End If
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
        End If
        Return val.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads all forward here, filling in no format, no variables, includeDS True
    ''' and a new evaluator as needed.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' This overload passes no format, so the result is always the plain ToString of the value.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Called first in every PreRender; empty in this class.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub

    ' Start of the save record code
    Public Overridable Sub SaveData()

        ' This code is called if it is on a popup panel. See the Avoid Loosing Data document
        Me.LoadData()
        ' LoadData runs first so the record is rebuilt from RecordUniqueId; Validate and GetUIData
        ' then apply the UI, and Save runs only if some value actually changed.
        Me.Validate()
        Me.GetUIData()
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()

            ' Requires an enclosing control named UserTableControl of that type; if none is found,
            ' DirectCast or the property access throws.
            DirectCast(MiscUtils.GetParentControlObject(Me, "UserTableControl"), UserTableControl).DataChanged = True
            DirectCast(MiscUtils.GetParentControlObject(Me, "UserTableControl"), UserTableControl).ResetData = True
        End If

        ' Set even when nothing was saved, so PreRender reloads and rebinds this row.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Both getters are empty in this class because the two fields are display-only labels.
    ''' </summary>
    Public Overridable Sub GetUIData()

        Me.GetFirstname()
        Me.GetUserName0()
    End Sub

    Public Overridable Sub GetFirstname()

    End Sub

    Public Overridable Sub GetUserName0()

    End Sub

    Public Overridable Function CreateWhereClause() As WhereClause
        ' Returning Nothing applies no filter to this row's data.
        CreateWhereClause = Nothing

        ' By default no where clause will be applied to data on this row control.
		
		
    End Function

    ' Start of the Validate method
    Public Overridable Sub Validate()
    End Sub 

    Public Overridable Sub Delete()

        ' A record that was never stored has no key to delete.
        If Me.IsNewRecord Then
            Return
        End If

        ' Turns the XML key written by DataBind back into a KeyValue.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

        BaseUserTable.DeleteRecord(pkValue)

        ' Flags the parent list so it reloads without the deleted row.
        DirectCast(MiscUtils.GetParentControlObject(Me, "UserTableControl"), UserTableControl).DataChanged = True
        DirectCast(MiscUtils.GetParentControlObject(Me, "UserTableControl"), UserTableControl).ResetData = True
    End Sub

    Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
        ' The Finally ends the transaction even when loading throws; the error reaches the user as
        ' a script alert instead of propagating.
        Try ' to prevent leaking database connections in case of an uncaught exception
            DbUtils.StartTransaction()
            Me.RegisterPostback()

            ' Reloads only when no error is already flagged on the page, so a failed postback does
            ' not overwrite what the user sees.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
#End Region

#Region "Helper Properties"

    ''' <summary>
    ''' Each access repeats the recursive search, and a missing control gives Nothing, so using
    ''' .Text on it throws.
    ''' </summary>
    Public ReadOnly Property Firstname() As System.Web.UI.WebControls.Label
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Firstname"), Global.System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "SelectRow"), Global.System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    Public ReadOnly Property UserName0() As System.Web.UI.WebControls.Label
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UserName0"), Global.System.Web.UI.WebControls.Label)
        End Get
    End Property

    Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "ViewRowButton"), Global.System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

#End Region


#Region "Custom Methods"

    ''' <summary>
    ''' Per-instance only; SaveViewState in this class does not persist it.
    ''' </summary>
    Private _PreviousUIData As New System.Collections.Hashtable

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' The three-argument form hands the work to the page, passing this row as context; the
    ''' four-argument form stays on this control.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As UserRecord = Nothing

        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        ' Failures from GetRecord are ignored, and an error is raised only when the URL has a "{"
        ' placeholder that needs record data; a URL without braces passes through with no record.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As UserRecord = Nothing

        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        ' When includeSession is False, the five-argument overload is called with False.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Prefers the loaded DataSource and falls back to fetching by RecordUniqueId; with neither
    ''' available it throws a localized error.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If Me.RecordUniqueId IsNot Nothing Then
            Return BaseUserTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

#End Region
    
#Region "State Properties"

    Public Property RecordUniqueId() As String
        Get
            ' Stored in ViewState so the key survives postbacks; CStr of a missing entry gives
            ' Nothing.
            Return CStr(ViewState("BaseUserTableControlRow_Rec"))
        End Get

        Set(ByVal value As String)
            ViewState("BaseUserTableControlRow_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Stores into the base class's _DataSource; the getter's CType throws if that field holds
    ''' something other than a UserRecord.
    ''' </summary>
    Public Shadows Property DataSource() As UserRecord
        Get
            Return CType(_DataSource, UserRecord)
        End Get
        Set(ByVal value As UserRecord)
            _DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Persisted through ViewState by SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields and are not persisted, so they
    ''' reset on each request.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean

#End Region

#Region "Methods to override to handle state"

#Region "SaveControlsToSession"

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()


    End Sub


#End Region

#Region "ClearControlsFromSession"

    Protected Overrides Sub ClearControlsFromSession()

        MyBase.ClearControlsFromSession()
    End Sub

#End Region

#Region "LoadViewState"

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' A missing or blank entry leaves IsNewRecord unchanged; Boolean.Parse reads the "True" or
        ' "False" text that SaveViewState writes.
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordText Is Nothing OrElse isNewRecordText.Trim = "" Then
        Else
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum Is Nothing OrElse myCheckSum.Trim = "" Then
        Else
            Me.CheckSum = myCheckSum
        End If
    End Sub

#End Region

#Region "SaveViewState"

    Protected Overrides Function SaveViewState() As Object

        ' These are written before the base SaveViewState runs so they are included in the state
        ' it returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()

    End Function

#End Region


#End Region

    Public Overridable Sub SetViewRowButton()

    End Sub

    Public Overridable Sub ViewRowButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)

        ' {PK} is filled in from the current record during ModifyRedirectUrl; a RedirectStyle
        ' query value is carried over when present.
        Dim url As String = "../User/Show-User-Mobile.aspx?User={PK}"
        ' Request returns Nothing for an absent key, and Nothing = "" is True in VB, so nothing is
        ' appended in that case.
        If Not Me.Page.Request("RedirectStyle") = "" Then url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        Dim bCausesValidation As Boolean = True
        Dim validationGroup As String = ""
        Try
            DbUtils.StartTransaction
            ' The URL goes through the control first, then the page; bCausesValidation is passed
            ' as the bEncrypt argument.
            url = Me.ModifyRedirectUrl(url, validationGroup, bCausesValidation)
            url = Me.Page.ModifyRedirectUrl(url, validationGroup, bCausesValidation)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            ' Clearing this flag stops the redirect below, so an expression error leaves the user
            ' on the page with the alert.
            bCausesValidation = False
            Me.page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If bCausesValidation Then
            Page.ShouldSaveControlsToSession = True
            ' Response.Redirect ends the current response, so code after this line does not run on
            ' that path.
            Me.Page.Response.Redirect(url)
        End If
    End Sub
End Class

End Namespace
