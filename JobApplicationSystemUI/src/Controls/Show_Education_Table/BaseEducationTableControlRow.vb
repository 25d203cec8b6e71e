' Renders one row of an education table as read-only cells, with delete, edit and application-link
' actions. The row's record comes from the key kept in ViewState under RecordUniqueId, or is a new
' EducationRecord when no key is set. DataBind writes each field's formatted, HTML-encoded value
' into child controls that are found by ID. At PreRender, inside a transaction, the row reloads
' and rebinds when the page was refreshed or data was flagged as changed. Deleting or saving a
' record flags the parent EducationTableControl so it repopulates. URL templates with {…} tokens
' are resolved against the current record through ModifyRedirectUrl and EvaluateExpressions, and
' IsNewRecord and CheckSum round-trip through view state.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls
Imports JobApplicationSystem.UI.Controls.Show_Education_Table


#End Region

  
Namespace Controls.Show_Education_Table


#Region "Section 1: Do not modify this section."
    
''' <summary>
''' Record control for a single education row; the record plumbing it uses, such as the DataSource
''' backing field, DataChanged, ResetData and IsNewRecord, comes through
''' BaseApplicationRecordControl.
''' </summary>
Public Class BaseEducationTableControlRow
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' Typed view of the hosting page. DirectCast throws InvalidCastException if the row is
        ''' placed on a page that does not derive from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Points the formula delegate at this class's overridable EvaluateFormula, so anything
    ''' evaluating through the delegate reaches overrides. PreviousUIData starts as an empty
    ''' Hashtable rather than Nothing.
    ''' </summary>
    Public Sub New()
        Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        _PreviousUIData = New Hashtable()
    End Sub 'New
    
''' <summary>
''' Empty overridable hook, bound to the Init event.
''' </summary>
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Init

    End Sub 'Control_Init

    
''' <summary>
''' Runs on every request because handlers added with AddHandler are not kept across postbacks. They
''' must be attached during Load, because postback click events are raised after Load.
''' </summary>
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        ' The client handler returns the result of confirm(), so choosing Cancel stops the
        ' postback. The prompt text is read from the resource key DeleteRecordConfirm.
        Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
        AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
        AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
        AddHandler Me.ApplicationID.Click, AddressOf ApplicationID_Click

    End Sub 'Control_Load

#End Region

#Region "Public Properties"

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = Value
        End Set
    End Property
    Private _PreviousUIData As Hashtable

    
''' <summary>
''' Stored in ViewState so it survives postbacks. It holds the XML form of the record's key, written
''' by DataBind and parsed back by LoadData, GetRecord and Delete.
''' </summary>
Public Property RecordUniqueId() As String 
        Get
            Return CType(ViewState("BaseEducationTableControlRow_Rec"),String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseEducationTableControlRow_Rec") = Value
        End Set
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' A key that is Nothing, empty or only whitespace counts as missing. In that case the row gets
    ''' a fresh unsaved EducationRecord instead of a database lookup.
    ''' </summary>
    Public Overridable Sub LoadData()
        If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
            DataSource = BaseEducationTable.GetRecord(RecordUniqueId, True)
            Return
        End If
        Me.DataSource = New EducationRecord()

    End Sub

    
''' <summary>
''' The base DataBind runs first, then session-saved control state is cleared before the field
''' setters write new text.
''' </summary>
Public Overrides Sub DataBind()
        MyBase.DataBind

        ClearControlsFromSession

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record, the method returns before IsNewRecord and RecordUniqueId are
            ' touched, so both keep their previous values.
            Return
        End If

        ' Load data for each record and table UI control.
        SetApplicationID
        SetApplicationIDLabel
        SetAttendedFrom
        SetAttendedFromLabel
        SetAttendedTo
        SetAttendedToLabel
        SetCreditHoursCompleted
        SetCreditHoursCompletedLabel
        SetGraduate
        SetGraduateLabel
        SetMajor
        SetMajorLabel
        SetMinor
        SetMinorLabel
        SetSchoolLocation
        SetSchoolLocationLabel
        SetSchoolName
        SetSchoolNameLabel
        SetDeleteRowButton
        SetEditRowButton

        ' Set the "is new" property.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
            End If
        End If

    End Sub


    ''' <summary>
    ''' Shows the foreign key as link text. For an expandable key with display-as enabled, the
    ''' display value comes from GetDFKA, and if that returns Nothing the record's own formatted
    ''' value is used. Otherwise the raw key value's ToString is shown. When the field is not
    ''' specified, the column default is formatted without HTML encoding and there is no
    ''' "&amp;nbsp;" fallback, unlike the other setters.
    ''' </summary>
    Public Overridable Sub SetApplicationID()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicationIDSpecified Then
                Dim fkValue As String = Nothing
            Dim isFKMultiCol As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
            ' Starts as an empty string so both branches below begin from a non-Nothing value; the
            ' Replace call on the tooltip relies on that.
            fkValue = ""
            If isFKMultiCol = True AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs = True Then
                fkValue = BaseEducationTable.GetDFKA(Me.DataSource.ApplicationID.ToString, BaseEducationTable.ApplicationID, Nothing)
                If fkValue Is Nothing Then
                    fkValue = Me.DataSource.Format(BaseEducationTable.ApplicationID)
                End If
            Else
                ' Get the original value of the foreign key
                fkValue = Me.DataSource.ApplicationID.ToString
            End If
            Me.ApplicationID.Text = HttpUtility.HtmlEncode(fkValue)
            ' The tooltip uses the unencoded value with "<wbr/>" markers removed. For example, a
            ' display value "Acme<wbr/>Corp" becomes the tooltip "Go to AcmeCorp".
            Me.ApplicationID.ToolTip = "Go to " + fkValue.Replace("<wbr/>", "")


        Else
            Me.ApplicationID.Text = BaseEducationTable.ApplicationID.Format(BaseEducationTable.ApplicationID.DefaultValue)

        End If


    End Sub

    ''' <summary>
    ''' Pattern shared by every plain field setter: a specified value is formatted by the record for
    ''' that column and HTML-encoded; otherwise the column's default is formatted. For example, a
    ''' stored "R&amp;D" renders as "R&amp;amp;D", while a specified but empty value formats to ""
    ''' and is then replaced by "&amp;nbsp;" below.
    ''' </summary>
    Public Overridable Sub SetAttendedFrom()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.AttendedFrom.Text = formattedValue
            
        Else
            Me.AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
        End If

        ' This check runs after encoding, so "&nbsp;" reaches the browser as an entity and the
        ' cell is never empty. It also covers a blank default value.
        If Me.AttendedFrom.Text Is Nothing OrElse Me.AttendedFrom.Text.Trim = "" Then
            Me.AttendedFrom.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Same three steps as SetAttendedFrom: format, encode, then blank fallback, applied to the
    ''' AttendedTo column.
    ''' </summary>
    Public Overridable Sub SetAttendedTo()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.AttendedTo)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.AttendedTo.Text = formattedValue
            
        Else
            Me.AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
        End If

        If Me.AttendedTo.Text Is Nothing OrElse Me.AttendedTo.Text.Trim = "" Then
            Me.AttendedTo.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' The number is formatted by the column's own Format rules, so changing the display format
    ''' means changing the column definition rather than this method.
    ''' </summary>
    Public Overridable Sub SetCreditHoursCompleted()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.CreditHoursCompleted.Text = formattedValue
            
        Else
            Me.CreditHoursCompleted.Text = BaseEducationTable.CreditHoursCompleted.Format(BaseEducationTable.CreditHoursCompleted.DefaultValue)
        End If

        If Me.CreditHoursCompleted.Text Is Nothing OrElse Me.CreditHoursCompleted.Text.Trim = "" Then
            Me.CreditHoursCompleted.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Whatever text the column's Format gives for this value is encoded and shown as is; no
    ''' mapping to other words happens here.
    ''' </summary>
    Public Overridable Sub SetGraduate()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.Graduate)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Graduate.Text = formattedValue
            
        Else
            Me.Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
        End If

        If Me.Graduate.Text Is Nothing OrElse Me.Graduate.Text.Trim = "" Then
            Me.Graduate.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' A value made only of spaces passes the specified check but trims to empty, so the cell shows
    ''' "&amp;nbsp;".
    ''' </summary>
    Public Overridable Sub SetMajor()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.Major)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Major.Text = formattedValue
            
        Else
            Me.Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
        End If

        If Me.Major.Text Is Nothing OrElse Me.Major.Text.Trim = "" Then
            Me.Major.Text = "&nbsp;"
        End If

    End Sub

    Public Overridable Sub SetMinor()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.Minor)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.Minor.Text = formattedValue
            
        Else
            Me.Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
        End If

        If Me.Minor.Text Is Nothing OrElse Me.Minor.Text.Trim = "" Then
            Me.Minor.Text = "&nbsp;"
        End If

    End Sub

    Public Overridable Sub SetSchoolLocation()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.SchoolLocation.Text = formattedValue
            
        Else
            Me.SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
        End If

        If Me.SchoolLocation.Text Is Nothing OrElse Me.SchoolLocation.Text.Trim = "" Then
            Me.SchoolLocation.Text = "&nbsp;"
        End If

    End Sub

    ''' <summary>
    ''' Last of the value setters that DataBind calls before the button setters.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
                Dim formattedValue As String
            formattedValue = Me.DataSource.Format(BaseEducationTable.SchoolName)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.SchoolName.Text = formattedValue
            
        Else
            Me.SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
        End If

        If Me.SchoolName.Text Is Nothing OrElse Me.SchoolName.Text.Trim = "" Then
            Me.SchoolName.Text = "&nbsp;"
        End If

    End Sub


    ''' <summary>
    ''' The label setters from here on are empty overridable hooks.
    ''' </summary>
    Public Overridable Sub SetApplicationIDLabel()

    End Sub

    Public Overridable Sub SetAttendedFromLabel()

    End Sub

    Public Overridable Sub SetAttendedToLabel()

    End Sub

    Public Overridable Sub SetCreditHoursCompletedLabel()

    End Sub

    Public Overridable Sub SetGraduateLabel()

    End Sub

    Public Overridable Sub SetMajorLabel()

    End Sub

    Public Overridable Sub SetMinorLabel()

    End Sub

    Public Overridable Sub SetSchoolLocationLabel()

    End Sub

    Public Overridable Sub SetSchoolNameLabel()

    End Sub

    ''' <summary>
    ''' Public delegate field, set in the constructor, that other code can use to evaluate formulas
    ''' against this row.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate
    
''' <summary>
''' Core evaluator behind all the overloads. A caller-supplied FormulaEvaluator is reused; otherwise
''' a new one is made. The row's own record is used when no record is passed in.
''' </summary>
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        if(e Is Nothing) Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first keeps variables from an earlier call on a reused evaluator out of this
        ' evaluation. The caller's pairs are then copied in one by one.
        e.Variables.Clear()
        If(Not variables Is Nothing) Then
            Dim iter As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While iter.MoveNext
                e.Variables.Add( iter.Current.Key, iter.Current.Value)
            End While
        End If

        If(dataSourceForEvaluate Is Nothing) Then
            e.DataSource = DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        ' Lets expressions in the formula refer back to this row control.
        e.CallingControl = Me

        Dim result As Object = Nothing
        result = e.Evaluate(formula)

        ' A Nothing result becomes "", never Nothing.
        If Not result Is Nothing Then
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when it is non-empty and the formula does not already
                ' call Format(. For example, with format "c", formula "Format(X, ""n"")" returns
                ' the evaluator's string unchanged, while an empty formula with format "c" goes
                ' through BaseFormulaUtilsGEN.Format.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
    
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result,  format)
                End If
            End If
            Return result.ToString
        Else
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Convenience overloads. Each one forwards to the six-argument version with defaults:
    ''' includeDS True unless given, evaluator Nothing unless given, and format or variables Nothing
    ''' when omitted.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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
    

    ''' <summary>
    ''' Empty hook that PreRender calls before deciding whether to rebind.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub

    ''' <summary>
    ''' Reloads the record by key (or starts a new one), runs Validate, and copies UI values into
    ''' it. The record is saved only if a value actually changed, and only then is the parent table
    ''' told to repopulate. The row's own DataChanged and ResetData are set either way, so PreRender
    ''' rebinds the row.
    ''' </summary>
    Public Overridable Sub SaveData()
        LoadData()
        Me.Validate()
        Me.GetUIData()
        If (Me.DataSource.IsAnyValueChanged) Then
            Me.DataSource.Save()
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
        End If
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Calls the per-field readers in a fixed order. Every reader here is empty, so for this
    ''' display-only row SaveData finds no changed values unless a subclass fills them in.
    ''' </summary>
    Public Overridable Sub GetUIData()
        Me.GetApplicationID()
        Me.GetAttendedFrom()
        Me.GetAttendedTo()
        Me.GetCreditHoursCompleted()
        Me.GetGraduate()
        Me.GetMajor()
        Me.GetMinor()
        Me.GetSchoolLocation()
        Me.GetSchoolName()

    End Sub

    Public Overridable Sub GetApplicationID()

    End Sub

    Public Overridable Sub GetAttendedFrom()

    End Sub

    Public Overridable Sub GetAttendedTo()

    End Sub

    Public Overridable Sub GetCreditHoursCompleted()

    End Sub

    Public Overridable Sub GetGraduate()

    End Sub

    Public Overridable Sub GetMajor()

    End Sub

    Public Overridable Sub GetMinor()

    End Sub

    Public Overridable Sub GetSchoolLocation()

    End Sub

    Public Overridable Sub GetSchoolName()

    End Sub


    ''' <summary>
    ''' Returning Nothing means this row supplies no filter.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        Return Nothing    
    End Function

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Empty hook; SaveData calls it before reading UI values.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub


    ''' <summary>
    ''' Delete the current record
    ''' </summary>
    Public Overridable Sub Delete()
        ' A row that was never stored has no key to delete, so the method returns before any
        ' database call.
        If Me.IsNewRecord Then
            Return
        End If

        ' Rebuilds the primary key from the XML string that DataBind stored in RecordUniqueId.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

        BaseEducationTable.DeleteRecord(pkValue)
        
        ' Set DataChanged to True to re-populate the table control and 
        ' to avoid the record being saved again.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
    End Sub

    ''' <summary>
    ''' Reload and rebind happen inside a transaction that is always ended in Finally. They run only
    ''' when no earlier handler set ErrorOnPage and there is a reason to refresh: a page refresh, or
    ''' DataChanged or ResetData set by SaveData, Delete or the parent.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors are shown to the user as a JavaScript alert under the key
            ' BUTTON_CLICK_MESSAGE instead of propagating out of PreRender.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub


    ''' <summary>
    ''' Overrides that only call the base; kept as extension points. DataBind calls
    ''' ClearControlsFromSession.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession
        

    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' The base call must run first because it fills ViewState; the two reads below depend on
        ' it.
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As string = CType(ViewState("IsNewRecord"), String)
        ' Missing or blank entries leave IsNewRecord at its current value. Boolean.Parse accepts
        ' the "True" or "False" text that SaveViewState writes.
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' These entries are written before the base SaveViewState so they are part of the state it
        ' returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState
    End Function
#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Backing field for CheckSum. This class only carries the value through view state; it never
    ''' computes it.
    ''' </summary>
    Private _checkSum As String

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property

    ''' <summary>
    ''' Empty hook, called from DataBind.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()

    End Sub

    ''' <summary>
    ''' Builds the client-side popup action when the row is bound. The {EducationTableControlRow:PK}
    ''' token is resolved with this row as context, then passed through the page's own
    ''' ModifyRedirectUrl. An encrypted "Popup" redirect style and the encrypted client ID of the
    ''' parent table's postback tracker are appended.
    ''' </summary>
    Public Overridable Sub SetEditRowButton()

        Try

        Dim editPageUrl As String = "../Education/Edit-Education.aspx?Education={EducationTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
        editPageUrl = Me.ModifyRedirectUrl(editPageUrl, "", True)
        editPageUrl = Page.ModifyRedirectUrl(editPageUrl, "", True)
        editPageUrl = editPageUrl & "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.GetParentTableControl,"EducationTableControl_PostbackTracker").ClientID, True)

        Dim editButtonPostBackAction As String = ""

        editButtonPostBackAction = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.GetParentTableControl,"EducationTableControl_PostbackTracker").ClientID() & "'), '" & editPageUrl & "', true, event);"

        ' The trailing "return false;" keeps the click from posting back, so the popup opens
        ' entirely in the browser.
        Me.EditRowButton.Attributes("onClick") = editButtonPostBackAction & "return false;"
        
        Catch ex as Exception


        End Try

    End Sub 


    ''' <summary>
    ''' Event handler fired when the DeleteRowButton is clicked.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' During a page refresh the delete is skipped, so a resubmitted request does not repeat
        ' it. The transaction is still committed.
        Try
            DbUtils.StartTransaction
            If Not Me.Page.IsPageRefresh Then
                Me.Delete
            End If
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            ' Setting ErrorOnPage makes PreRender skip its reload and rebind for this request.
            Me.Page.ErrorOnPage = True
        
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    
    ''' <summary>
    ''' Event handler fired when the EditRowButton is clicked.
    ''' </summary>
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
        ' Server-side counterpart of the client action set in SetEditRowButton. A RedirectStyle
        ' from the incoming request is carried into the URL before its tokens are resolved.
        Dim editPageUrl As String = "../Education/Edit-Education.aspx?Education={EducationTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
    
        If Not Me.Page.Request("RedirectStyle") = "" Then
            editPageUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
    
        Dim shouldRedirect As Boolean = true
        Try
            DbUtils.StartTransaction
            editPageUrl = Me.ModifyRedirectUrl(editPageUrl, "", True)
            editPageUrl = Me.Page.ModifyRedirectUrl(editPageUrl, "", True)
        Catch ex As Exception
            ' If token resolution fails, shouldRedirect stays False and no popup script is
            ' registered.
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
        
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally 
            DbUtils.EndTransaction
        End Try
    
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            editPageUrl = editPageUrl & "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.GetParentTableControl,"EducationTableControl_PostbackTracker").ClientID, True)
            Dim script As String = ""
            ' The URL is JavaScript-string-encoded because it sits inside a single-quoted script
            ' literal.
            script = "initializePopupPage2(document.getElementById('" & BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.GetParentTableControl,"EducationTableControl_PostbackTracker").ClientID() & "'), '" & HttpUtility.JavaScriptStringEncode(editPageUrl) & "', true, event);"
            ' Registered as a startup script so the popup opens after the postback response loads.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "EditRowButton_Click", script, True)
        End If
    End Sub

    
    ''' <summary>
    ''' Event handler fired when the ApplicationID link is clicked.
    ''' </summary>
    Public Overridable Sub ApplicationID_Click(ByVal sender As Object, ByVal args As System.EventArgs)
            
        ' The FK:ApplicationsEducation token resolves to this row's related application key, and
        ' the page then redirects to that application's page.
        Dim destPageUrl As String = "../Applications/Show-Applications.aspx?Applications={EducationTableControlRow:FK:ApplicationsEducation}"
    
        If Not Me.Page.Request("RedirectStyle") = "" Then
            destPageUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
    
        Dim shouldRedirect As Boolean = true
        Try
            DbUtils.StartTransaction
            destPageUrl = Me.ModifyRedirectUrl(destPageUrl, "", True)
            destPageUrl = Me.Page.ModifyRedirectUrl(destPageUrl, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
        
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally 
            DbUtils.EndTransaction
        End Try
    
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            ' Called after the Try block, so anything Response.Redirect raises while ending the
            ' response is not caught by the handler above.
            Me.Page.Response.Redirect(destPageUrl)
        End If
    
    End Sub


    ''' <summary>
    ''' Token resolution is delegated to the page, passing this row as the control whose record
    ''' fills the tokens.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl (url As String, arg As String, bEncrypt as Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' With includeSession False, the row's own EvaluateExpressions runs with session values
    ''' excluded. Otherwise it behaves like the three-argument overload.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl (url As String, arg As String, bEncrypt as Boolean, includeSession As Boolean) As String
        If Not includeSession Then
            Return Me.EvaluateExpressions(url, arg, bEncrypt, False)
        End If
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function


    Public overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean) As String
    
        ' A failing GetRecord is swallowed, leaving rec as Nothing. A missing record is an error
        ' only when the URL actually has tokens to fill.
        Dim rec As EducationRecord = Nothing
        Try
            rec = GetRecord()
        Catch 
        End Try
        ' For example, "../x.aspx?a=1" passes with no record, while a URL containing
        ' "{EducationTableControlRow:PK}" throws the localized Err:RecDataSrcNotInitialized
        ' message.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean, includeSession As Boolean) As String
    
        Dim rec As EducationRecord = Nothing
        Try
            rec = GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' includeSession picks which overload evaluates the URL: the four-argument one, or the
        ' five-argument one with session use turned off.
        If (includeSession) Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
        End If
    End Function

    ''' <summary>
    ''' Lookup order: the bound DataSource, then a fetch by RecordUniqueId, then a localized
    ''' Err:RetrieveRec exception. Unlike LoadData, a blank but non-Nothing key still goes to the
    ''' lookup here.
    ''' </summary>
    Public Overridable Function GetRecord() As EducationRecord
    
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    
    End Function


    ''' <summary>
    ''' Typed view over the base backing field. The CType cast throws if that field holds a record
    ''' of another type.
    ''' </summary>
    Public Shadows Property DataSource() As EducationRecord
        Get
            Return CType(Me._DataSource, EducationRecord)
        End Get
        Set
            Me._DataSource = Value
        End Set
    End Property

#End Region

#Region "Helper Properties"

    
''' <summary>
''' Each of these accessors searches the row's control tree by ID on every access; nothing is
''' cached.
''' </summary>
Public Shadows ReadOnly Property ApplicationID() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationID"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property
Public Shadows ReadOnly Property ApplicationIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property AttendedFromLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property AttendedTo() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedTo"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property AttendedToLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property CreditHoursCompleted() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property CreditHoursCompletedLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
''' <summary>
''' The delete and edit buttons are ImageButtons, which is why their click handlers take
''' ImageClickEventArgs.
''' </summary>
Public Shadows ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
Public Shadows ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
Public Shadows ReadOnly Property Graduate() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Graduate"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property GraduateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GraduateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property Major() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Major"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property MajorLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MajorLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property Minor() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Minor"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property MinorLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MinorLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property SchoolLocationLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property SchoolName() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
Public Shadows ReadOnly Property SchoolNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


  ''' <summary>
  ''' Auto-implemented paging values; they start at 0, 0 and False.
  ''' </summary>
  Public Property TotalPages As Integer
  Public Property PageIndex As Integer
  Public Property DisplayLastPage As Boolean


#End Region

End Class

End Namespace
