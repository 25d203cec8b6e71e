#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Education_Table_Mobile


Public Class BaseEducationTableControlRow
        Inherits BaseApplicationRecordControl
#Region "Delegates"

    ''' <summary>
    ''' AddressOf on an Overridable method dispatches to the most-derived override, so data-source
    ''' formula callbacks reach subclass logic.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#End Region

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup the button events.

        AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
    End Sub

    Public Overridable Sub LoadData()
        ' Read the record from the database into the DataSource property.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' An empty or whitespace key is not looked up. It yields a blank EducationRecord
            ' instead.
            Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
            Return

        End If

        Me.DataSource = New EducationRecord()
    End Sub

    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' from the database record. It calls the DataBind for each of the 
        ' user controls.
        MyBase.DataBind()

        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record, the Set methods and the IsNewRecord update are skipped.
            Return
        End If

        ' For each field in the Education_Table table, set the value in the
        ' user interface control. (The following list can be used as a template
        ' to add additional custom controls or to change the default generated controls.
        Me.SetApplicationID()
        Me.SetSchoolLocation()
        Me.SetSchoolName()


        Me.SetViewRowButton()

        ' set the IsNewRecord property to false to prevent the record from being saved in the Page.SaveControlsToSession() method
        ' if the record is an existing one. If the record is not initialized or is a new one, do not change the IsNewRecord property
        Me.IsNewRecord = True
        ' RecordUniqueId is refreshed from the record's ID as XML, which KeyValue.XmlToKey in
        ' Delete reads back.
        If Me.DataSource.IsCreated Then

            Me.IsNewRecord = False
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
            End If
        End If

        Dim isAnyPrimaryKeyNull As Boolean = False


    End Sub

    Public Overridable Sub SetApplicationID()

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicationIDSpecified Then
            Dim bLookup As Boolean ' lookup
            Dim displayText As String = ""
            bLookup = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
            ' The display-as text from GetDFKA is used only for a lookup field with display-as
            ' enabled. Otherwise the raw ApplicationID value is shown.
            If bLookup AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
                displayText = BaseEducationTable.GetDFKA(Me.DataSource.ApplicationID.ToString, BaseEducationTable.ApplicationID, Nothing)
                ' DFKA formatting was applied and no display text was returned
                If displayText Is Nothing Then
                    ' Falls back to the field's own formatting when no display text comes back.
                    displayText = Me.DataSource.Format(BaseEducationTable.ApplicationID)
                End If
            Else

                displayText = Me.DataSource.ApplicationID.ToString

            End If

            displayText = HttpUtility.HtmlEncode(displayText)

            ' in case the text is too long in length , and has no spaces , it can break the layout of the page 
            ' so insert spaces at specific interval
            If Not IsNothing(displayText) Then
                If displayText.IndexOf("<") < 0 OrElse displayText.IndexOf(">") < 0 Then
                    ' HtmlEncode has already turned < and > into entities, so this test passes for
                    ' encoded text. The pattern keeps comments, tags and entities such as &amp;
                    ' whole. It adds <wbr/> after each run of 11 characters that holds no space or
                    ' &. For example, "ABCDEFGHIJKLMNO" becomes "ABCDEFGHIJK<wbr/>LMNO". Every
                    ' matched entity run also gets a <wbr/> after it.
                    displayText = Regex.Replace(displayText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            Me.ApplicationID.Text = displayText


        Else
            ' An unspecified field shows the column's formatted default value instead.
            Me.ApplicationID.Text = BaseEducationTable.ApplicationID.Format(BaseEducationTable.ApplicationID.DefaultValue)
        End If


        ' The SetApplicationID method can be overridden to add custom formatting logic of placing default text in the UI control when the field value is NULL.

        If Me.ApplicationID.Text Is Nothing OrElse Me.ApplicationID.Text.Trim = "" Then
            ' A blank value is replaced by a non-breaking space so the cell never renders empty.
            Me.ApplicationID.Text = "&nbsp;"
        End If

    End Sub
    Public Overridable Sub SetSchoolLocation()

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
            Dim displayText As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
            displayText = HttpUtility.HtmlEncode(displayText)

            ' in case the text is too long in length , and has no spaces , it can break the layout of the page 
            ' so insert spaces at specific interval
            If Not IsNothing(displayText) Then
                If displayText.IndexOf("<") < 0 OrElse displayText.IndexOf(">") < 0 Then
                    displayText = Regex.Replace(displayText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            Me.SchoolLocation.Text = displayText


        Else
            Me.SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
        End If


        ' The SetSchoolLocation method can be overridden to add custom formatting logic of placing default text in the UI control when the field value is NULL.

        If Me.SchoolLocation.Text Is Nothing OrElse Me.SchoolLocation.Text.Trim = "" Then
            ' Same blank-value rule as ApplicationID.
            Me.SchoolLocation.Text = "&nbsp;"
        End If

    End Sub
    Public Overridable Sub SetSchoolName()

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
            Dim displayText As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
            displayText = HttpUtility.HtmlEncode(displayText)

            ' in case the text is too long in length , and has no spaces , it can break the layout of the page 
            ' so insert spaces at specific interval
            If Not IsNothing(displayText) Then
                If displayText.IndexOf("<") < 0 OrElse displayText.IndexOf(">") < 0 Then
                    displayText = Regex.Replace(displayText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            Me.SchoolName.Text = displayText


        Else
            Me.SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
        End If


        ' The SetSchoolName method can be overridden to add custom formatting logic of placing default text in the UI control when the field value is NULL.

        If Me.SchoolName.Text Is Nothing OrElse Me.SchoolName.Text.Trim = "" Then
            ' Same blank-value rule as ApplicationID.
            Me.SchoolName.Text = "&nbsp;"
        End If

    End Sub
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        ' This function can be overwritten to implement custom logic to evaluate
        ' an Expression Field and return the value as a string.
        ' Use GetColumnValue("ColumnName") to return the value of a column.
        ' EvalFormula function is only for use in EducationTableControlRow.
        ' Do not make any changes below this line.
        If e Is Nothing Then
            ' A fresh evaluator is created when the caller supplies none.
            e = New FormulaEvaluator(Nothing)
        End If

        ' Variables are cleared so a reused evaluator does not carry values from an earlier call.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            For Each pair As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(pair.Key, pair.Value)
            Next
        End If
        If dataSourceForEvaluate Is Nothing Then
            ' With no record given, formulas evaluate against this row's record.
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me

        Dim result As Object = e.Evaluate(formula)

        If result Is Nothing Then
            ' A null result is returned as "" rather than Nothing.
            Return ""
        Else
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not already call Format(, so
                ' the value is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If

            Return result.ToString
        End If
    End Function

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

#End Region


    Public Overridable Sub RegisterPostback()

    End Sub
    Public Overridable Sub SaveData()
        Me.LoadData()
        ' LoadData runs first so the record starts from stored values. GetUIData then applies UI
        ' input on top of them. The Get methods are empty here, so values change only through
        ' overrides.
        Me.Validate()
        Me.GetUIData()

        'if there are changes in the UI, save them
        If Me.DataSource.IsAnyValueChanged Then
            ' The parent table is only flagged when a save actually happened.
            Me.DataSource.Save()

            ' set the DataChanged property on the Table control to report to the containing control(s)
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
        End If

        ' These are set even when nothing was saved, so PreRender always reloads and rebinds this
        ' row after SaveData.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    Public Overridable Sub GetUIData()
        Me.GetApplicationID()
        Me.GetSchoolLocation()
        Me.GetSchoolName()


    End Sub

    Public Overridable Sub GetApplicationID()

    End Sub
    Public Overridable Sub GetSchoolLocation()

    End Sub
    Public Overridable Sub GetSchoolName()

    End Sub

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

        Dim hasFilters As Boolean = False

        Return Nothing

    End Function
    Public Overridable Sub Validate()

    End Sub

    Public Overridable Sub Delete()

        ' Nothing to delete for a new record.
        If Me.IsNewRecord Then
            Return
        End If

        ' Make a copy of the primary key.
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)


        ' Delete the record.
        BaseEducationTable.DeleteRecord(pk)


        ' set the DataChanged property on the Table control to report to the containing control(s)
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True

    End Sub


    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The PreRender event is raised immediately before the page is rendered.  In this
        ' function, we will write code to do applicatin-level events.  The PreRender event
        ' is raised for all of the sub-controls on the page and your page itself; your page's
        ' PreRender event is called BEFORE your sub-controls' PreRender events.

        Try
            ' Start a database transaction. This is ended in the Finally block.
            DbUtils.StartTransaction()

            ' Make sure PostBackTrackControl is called.
            Me.RegisterPostback()

            ' Skipping the reload when ErrorOnPage is set leaves the current display in place
            ' after a failure.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse
                   Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the page data
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception

            ' Exceptions are shown as a JavaScript alert rather than rethrown. The transaction
            ' still ends in Finally either way.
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

        ' IsNewRecord round-trips as "True" or "False". A missing or blank entry leaves the
        ' current value unchanged.
        Dim IsNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If IsNewRecord IsNot Nothing AndAlso IsNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(IsNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If

    End Sub

    Protected Overrides Function SaveViewState() As Object

        ' These entries must be written before MyBase.SaveViewState runs, or they would not be
        ' included in the saved state.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.Checksum


        Return MyBase.SaveViewState()
    End Function


    Public Overridable Sub SetViewRowButton()

    End Sub

    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Dim url As String = "../Education/Show-Education-Mobile.aspx" + "?Education={PK}"
        ' RedirectStyle is forwarded only when the request carries a non-empty value.
        If Page.Request("RedirectStyle") <> "" Then
            url = url + "&RedirectStyle=" + Page.Request("RedirectStyle")
        End If

        ' The redirect url is set as follows (the section in the square brackets [] is
        ' skipped if not applicable).  The actual values are determined at runtime based
        ' on the values of the current record.

        ' Show-Education-Mobile.aspx[?Education={PK}[&RedirectStyle=value]]  

        Dim shouldRedirect As Boolean = True
        Dim passedKey As String = ""

        Try

            DbUtils.StartTransaction
            ' EvaluateExpressions replaces {PK} with the current record's key, using encryption
            ' because of the True argument.
            url = Me.ModifyRedirectUrl(url, "",True)
            url = Me.Page.ModifyRedirectUrl(url, "",True)

        Catch ex As Exception
            ' If evaluation fails, the transaction is rolled back and no redirect happens.
            ' ErrorOnPage is set, which also stops the PreRender reload.
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            ' Set ShouldSaveControlsToSession before the redirect, because Response.Redirect(url)
            ' ends the response and nothing after it runs.
            Me.Page.Response.Redirect(url)
        End If


    End Sub

    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseEducationTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseEducationTableControlRow_Rec") = value
        End Set
    End Property

    Public Shadows Property DataSource() As EducationRecord
        Get
            Return CType(Me._DataSource, EducationRecord)
        End Get
        Set(ByVal value As EducationRecord)
            Me._DataSource = value
        End Set
    End Property


#Region "Helper Properties"

    Public ReadOnly Property ApplicationID() As System.Web.UI.WebControls.Literal
        Get
            ' Each access searches the control tree by ID and returns Nothing if no control has
            ' that ID.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationID"), System.Web.UI.WebControls.Literal)
        End Get 
    End Property
    Public ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.Literal)
        End Get 
    End Property
    Public ReadOnly Property SchoolName() As System.Web.UI.WebControls.Label
        Get
            ' SchoolName is a Label, while the other display fields are Literals.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.Label)
        End Get 
    End Property
    Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), System.Web.UI.WebControls.CheckBox)
        End Get 
    End Property
    Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get 
    End Property

#End Region

    ' Return the correct Redirect URL
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As EducationRecord = Nothing

        Try
            rec = GetRecord()
        Catch
        End Try

        ' A failed GetRecord is only an error when the URL has a {...} token that needs record
        ' data. A URL without braces is evaluated with rec = Nothing.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As EducationRecord = Nothing

        Try
            rec = GetRecord()
        Catch
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        ' When includeSession is False, it is passed on as the extra False argument.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    Public Overridable Function GetRecord() As EducationRecord
        If Not Me.DataSource Is Nothing Then
            ' Lookup order: the bound DataSource first, then a database read by RecordUniqueId. If
            ' neither is available, it throws.
            Return Me.DataSource
        End If

        If Not RecordUniqueId Is Nothing Then
            Return BaseEducationTable.GetRecord(RecordUniqueId, True)
        End If

        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    Private _checkSum As String

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property
     Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    Dim _TotalPages As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    Dim _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Dim _DisplayLastPage As Boolean
      Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return (Me._PreviousUIData)
        End Get
        Set(ByVal Value As Hashtable)
            Me._PreviousUIData = Value
        End Set
    End Property

    Private _PreviousUIData As Hashtable = New Hashtable
End Class
    
End Namespace
