' Shows one education record as a row of read-only text in a table and handles deleting or editing
' that row. LoadData fetches the record by the key kept in view state (RecordUniqueId), or starts
' an empty EducationRecord when there is no key. DataBind writes each field into a Literal and
' then saves the record's key and new-record flag back into view state for the next postback.
' Control_PreRender repeats load and bind inside a transaction only after a refresh or when
' DataChanged or ResetData is set. Delete and SaveData set those same flags on the enclosing
' EducationTableControl so that the table reloads. The edit button redirects to an edit page after
' {PK} in its URL is replaced through EvaluateExpressions.
#Region "Imports statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Applications

''' <summary>
''' Row control for one education record. Each field accessor searches the control tree by ID on
''' every call, and DataSource is retyped to EducationRecord over the base class's field.
''' </summary>
Public Class BaseEducationTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Section 1: Do not modify this section."


    ' all EvaluateFormula calls go to BaseEducationTableControlRow.EvaluateFormula
    ' set the delegate for the datasource to this function
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
    
    

#End Region

  
#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Empty Init hook, kept Overridable so a subclass can add setup before Load.
    ''' </summary>
    Protected Overridable Sub Control_Init (ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      
    End Sub

    ''' <summary>
    ''' Handlers added with AddHandler are not kept between requests, so they must be attached on
    ''' every Load or the buttons' Click events would not reach this row on a postback. If the user
    ''' answers No to the confirm, the script returns false, the postback is cancelled and
    ''' DeleteRowButton_Click never runs.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

          
    
        ' Show confirmation message on Click
        Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
        
        ' Setup the button events.
        
                AddHandler Me.DeleteRowButton.Click, AddressOf Me.DeleteRowButton_Click
          
        
        

        ' Attaching the handler is all that happens here; the redirect URL is built only when the
        ' click is handled.
        AddHandler Me.EditRowButton.Click, AddressOf Me.EditRowButton_Click
      
    End Sub

    ''' <summary>
    ''' Picks the data source from the key in view state. For example, a RecordUniqueId of "   "
    ''' trims to "" and so gives a new, empty EducationRecord instead of a lookup.
    ''' </summary>
    Public Overridable Sub LoadData()
      If ((Not Me.RecordUniqueId Is Nothing) AndAlso (Not Me.RecordUniqueId.Trim = "")) Then
        Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
        ' Without this Return, the record just fetched would be replaced by the empty record
        ' below.
        Return
      End If
      Me.DataSource = New JobApplicationSystem.Business.EducationRecord()
      
    End Sub

#End Region

  
#Region "Section 3: You may modify this section to add more functionality."

    ''' <summary>
    ''' Steps run in a fixed order: base bind, clear saved session state, guard against a missing
    ''' DataSource, fill every field and its label, then record whether this is a new record and
    ''' what its key is.
    ''' </summary>
    Public Overrides Sub DataBind()
      ' The following code is used to bind Web Server controls
      ' to the corresponding fields of the record. Note that this 
      ' function does not bind the Web Server controls that
      ' may be inside Form controls, List controls or DataGrid columns.
      '
      MyBase.DataBind()
      
      Me.ClearControlsFromSession() ' Clear any saved control information from previous postbacks
      If (Me.DataSource Is Nothing) Then Return 'LoadData must have not been called.
      ' Each value setter is followed by its label setter; the label setters are empty hooks in
      ' this class.
      Me.SetAttendedFrom()
      Me.SetAttendedFromLabel()
      Me.SetAttendedTo()
      Me.SetAttendedToLabel()
      Me.SetCreditHoursCompleted()
      Me.SetCreditHoursCompletedLabel()
      Me.SetGraduate()
      Me.SetGraduateLabel()
      Me.SetMajor()
      Me.SetMajorLabel()
      Me.SetMinor()
      Me.SetMinorLabel()
      Me.SetSchoolLocation()
      Me.SetSchoolLocationLabel()
      Me.SetSchoolName()
      Me.SetSchoolNameLabel()
      Me.SetDeleteRowButton()
      Me.SetEditRowButton()
      
      
            
            ' set record unique id which gets stored in view state.
            Me.IsNewRecord = True
            ' IsNewRecord stays True unless the record reports IsCreated. RecordUniqueId is
            ' overwritten only when GetID returns a key, so a created record without one keeps
            ' whatever id view state already held.
            If Me.DataSource.IsCreated Then
              Me.IsNewRecord = False
              If Not Me.DataSource.GetID() Is Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
              End If
            End If
      
    End Sub
    ''' <summary>
    ''' A value the record marks as specified is formatted by the record and HTML-encoded. Otherwise
    ''' the column's default value is formatted through the column, and that branch does not call
    ''' HtmlEncode. A blank result becomes &amp;nbsp; in the check below.
    ''' </summary>
    Public Overridable Sub SetAttendedFrom()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).AttendedFromSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
        
                  ' A Literal writes its Text into the page as is, so encoding makes stored text
                  ' show literally; for example "A&M <Tech>" becomes "A&amp;M &lt;Tech&gt;".
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
        Me.AttendedFrom.Text = formattedValue
        
      Else
        
        ' Used when the record is missing or AttendedFrom is not specified, so an unset date shows
        ' the column's formatted default instead of nothing.
        Me.AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
          
      End If
      
                  ' This check runs after encoding, so the "&nbsp;" placeholder renders as a space
                  ' rather than as escaped text. Whitespace-only text is replaced too, so the cell
                  ' never collapses.
                  If Me.AttendedFrom.Text Is Nothing OrElse Me.AttendedFrom.Text.Trim = "" Then
                    Me.AttendedFrom.Text = "&nbsp;"
                  End If
                
    End Sub

    ''' <summary>
    ''' Same scheme as SetAttendedFrom. If AttendedTo is unspecified and its default formats to "",
    ''' the cell ends up holding &amp;nbsp;.
    ''' </summary>
    Public Overridable Sub SetAttendedTo()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).AttendedToSpecified) Then
        
        ' Formatting goes through the record, so the column's own display format (for example for
        ' dates) applies before encoding.
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedTo)
        
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
        Me.AttendedTo.Text = formattedValue
        
      Else
        
        ' The default is formatted by the column object itself, because the record may not hold a
        ' value for this field.
        Me.AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
          
      End If
      
                  ' Trim also catches text made only of spaces, so "  " is replaced as well.
                  If Me.AttendedTo.Text Is Nothing OrElse Me.AttendedTo.Text.Trim = "" Then
                    Me.AttendedTo.Text = "&nbsp;"
                  End If
                
    End Sub

    ''' <summary>
    ''' Same scheme for the credit-hours count: the formatted number is encoded, and a missing value
    ''' falls back to the column default.
    ''' </summary>
    Public Overridable Sub SetCreditHoursCompleted()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).CreditHoursCompletedSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
        
                  ' Encoding a purely numeric string leaves it unchanged, but it is still done
                  ' here so that every field follows one rule.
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
    ''' Same scheme for Graduate: the record's formatted value, or the column default when the field
    ''' is not specified.
    ''' </summary>
    Public Overridable Sub SetGraduate()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).GraduateSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Graduate)
        
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
        Me.Graduate.Text = formattedValue
        
      Else
        
        Me.Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
          
      End If
      
                  ' Replacing an empty value with &nbsp; keeps the table cell from rendering
                  ' empty.
                  If Me.Graduate.Text Is Nothing OrElse Me.Graduate.Text.Trim = "" Then
                    Me.Graduate.Text = "&nbsp;"
                  End If
                
    End Sub

    ''' <summary>
    ''' Same scheme for Major. Free text entered elsewhere reaches the page only through HtmlEncode
    ''' in the specified branch.
    ''' </summary>
    Public Overridable Sub SetMajor()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).MajorSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Major)
        
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
        Me.Major.Text = formattedValue
        
      Else
        
        Me.Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
          
      End If
      
                  ' Same blank check as the other fields; it runs after encoding, so the
                  ' placeholder itself is never escaped.
                  If Me.Major.Text Is Nothing OrElse Me.Major.Text.Trim = "" Then
                    Me.Major.Text = "&nbsp;"
                  End If
                
    End Sub

    ''' <summary>
    ''' Same scheme for Minor; an unspecified minor shows the column default or &amp;nbsp;.
    ''' </summary>
    Public Overridable Sub SetMinor()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).MinorSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Minor)
        
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
        Me.Minor.Text = formattedValue
        
      Else
        
        Me.Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
          
      End If
      
                  If Me.Minor.Text Is Nothing OrElse Me.Minor.Text.Trim = "" Then
                    Me.Minor.Text = "&nbsp;"
                  End If
                
    End Sub

    ''' <summary>
    ''' Same scheme for SchoolLocation, with encoding applied to the record's formatted value.
    ''' </summary>
    Public Overridable Sub SetSchoolLocation()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).SchoolLocationSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
        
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
    ''' Same scheme for SchoolName, the last field bound before the button setters in DataBind.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
      If (Not Me.DataSource Is Nothing) AndAlso ((CType(Me.DataSource,JobApplicationSystem.Business.BaseEducationRecord)).SchoolNameSpecified) Then
        
        Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
        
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
    ''' Empty label hooks, called from DataBind right after each matching value setter so that a
    ''' subclass can change label text per record.
    ''' </summary>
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
    ''' Main formula overload; every other overload ends up here. A passed-in evaluator is reused,
    ''' otherwise a new one is made. The record used is dataSourceForEvaluate, or this row's
    ''' DataSource when that argument is Nothing. A Nothing result gives "". The format argument is
    ''' applied only when it is non-empty and the formula does not already contain "Format(".
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If (e Is Nothing) Then
        e = New FormulaEvaluator(Nothing)
      End If
      ' Clearing first means a reused evaluator keeps no variables from an earlier call. Keys from
      ' an IDictionary are unique, so none of the Add calls below can clash after the clear.
      e.Variables.Clear()
      If (Not variables Is Nothing) Then
        Dim enum1 As IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
        Do While enum1.MoveNext
          e.Variables.Add(enum1.Current.Key, enum1.Current.Value)
        Loop
      End If
      ' This fallback lets callers pass Nothing and have the formula read this row's own record.
      If (dataSourceForEvaluate Is Nothing) Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      ' Gives the formula access to this row as the control that called it.
      e.CallingControl = Me
      Dim val As Object = e.Evaluate(formula)
      If (val Is Nothing) Then
        Return ""
      End If
      If (Not String.IsNullOrEmpty(format)) Then
        ' Prevents formatting a value twice. For example, formula "Format(x, ""c"")" with format
        ' "n2" returns val.ToString unchanged. IndexOf is case-sensitive, so a formula written
        ' with "format(" would get the n2 format applied as well.
        If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
        End If
      End If
      Return val.ToString
    End Function

    ''' <summary>
    ''' Shorter overloads fill in the missing arguments: includeDS True unless given, format and
    ''' variables Nothing, and a Nothing evaluator so that a fresh one is created.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Passes format as Nothing, so the result is val.ToString with no extra formatting, even for a
    ''' caller-supplied evaluator.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' The only overload other than the two six- and five-argument ones that lets the caller choose
    ''' includeDS; the record falls back to this row's DataSource.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
    ''' <summary>
    ''' Empty hook that Control_PreRender calls before any reload.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
      
    End Sub
    
    ''' <summary>
    ''' LoadData comes first so that changes are applied to the stored record, or to a new one when
    ''' there is no key. The parent application record supplies ApplicationID, so a row cannot be
    ''' saved without one on the page.
    ''' </summary>
    Public Overridable Sub SaveData()
      Me.LoadData() ' read the original values from the database.
    ' Get the parent control and load it if it is not loaded yet.
    Dim parentCtrl As ApplicationsRecordControl = CType(Me.Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
    ' The parent is loaded here if needed, because this method can run before the parent has
    ' loaded its own data.
    If (Not IsNothing(parentCtrl)) AndAlso IsNothing(parentCtrl.DataSource) Then
        parentCtrl.LoadData()
    End If
    ' If there is no Parent Control available, then this record cannot be added, because the parent record is not identifiable.
    ' As a resolution, the user must first add the parent record.
    If (IsNothing(parentCtrl) OrElse IsNothing(parentCtrl.DataSource)) Then
        ' Thrown when there is no ApplicationsRecordControl, or it still has no data after
        ' loading; the calling handler is left to report it.
        Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
    End If
    ' Links this education record to its application through the parent's ID0 value.
    Me.DataSource.ApplicationID = CType(parentCtrl.DataSource,JobApplicationSystem.Business.BaseApplicationsRecord).ID0
    ' Validate the data before setting it in the DataSource.
    Me.Validate()
    ' Validate runs before values are read from the controls. In this class every Get method is
    ' empty, so ApplicationID is the only value this method assigns.
    Me.GetUIData()
    ' Save the record only if IsAnyValueChanged is true.
    If (Me.DataSource.IsAnyValueChanged) Then
      Me.DataSource.Save()
      ' The enclosing table is flagged so that it reloads and rebinds its rows. This requires an
      ' EducationTableControl ancestor; if there is none, the cast yields Nothing and the
      ' assignment fails.
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
    End If
    ' The row's own flags are set whether or not anything was saved, so Control_PreRender reloads
    ' and rebinds it.
    Me.DataChanged = True
    Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies every field from the UI into DataSource, in the same order DataBind fills them; each
    ''' getter is an empty hook here because the fields are display-only Literals.
    ''' </summary>
    Public Overridable Sub GetUIData()
      Me.GetAttendedFrom()
      Me.GetAttendedTo()
      Me.GetCreditHoursCompleted()
      Me.GetGraduate()
      Me.GetMajor()
      Me.GetMinor()
      Me.GetSchoolLocation()
      Me.GetSchoolName()
    End Sub

    ' Get the values of Data fields from UI controls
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
    ''' Returning Nothing means no filter is applied.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
      
      ' By default null is returned which indicates that there is no where clause.
      Dim wc As WhereClause = Nothing
      Return wc
    End Function

    ''' <summary>
    ''' Empty hook that SaveData calls before reading the UI values, so a subclass can add rules by
    ''' throwing an exception.
    ''' </summary>
    Public Overridable Sub Validate()
      ' To add custom validation rules, modify this function.
    End Sub

    ''' <summary>
    ''' A row that was never saved has no key in the database, so it simply returns.
    ''' </summary>
    Public Overridable Sub Delete()
      
        ' If the record is not yet created, then there is no need to get the record
        ' from the database. Just return. 
        If Me.IsNewRecord() Then Return
        
      ' XmlToKey reverses the ToXmlString call made in DataBind, giving back the primary key of
      ' the bound record.
      Dim key As  BaseClasses.Data.KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId) 
      BaseEducationTable.DeleteRecord(key)
      ' Same parent flags as SaveData, so the table drops the deleted row on its next PreRender.
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
      
    End Sub

    
    ''' <summary>
    ''' Loading and binding run inside a transaction that the Finally block always ends. Errors
    ''' become a script alert instead of failing the page. When a click handler has set ErrorOnPage,
    ''' the row is not reloaded.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      ' PreRender event is raised just before page is being rendered.
      Try
        BaseClasses.Utils.DbUtils.StartTransaction
        Me.RegisterPostback()
        ' LoadData and DataBind are called only if there is no error on the page AND
        ' the page is refreshed, DataChanged is true or ResetData is true
        If (Not Me.Page.ErrorOnPage) AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If
        
      Catch ex As Exception
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
      Finally
        BaseClasses.Utils.DbUtils.EndTransaction
      End Try
      
    End Sub
    ''' <summary>
    ''' Only defers to the base class; per-control state would be added here.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
      ' To save a view state of a control to the session object, use
      ' Me.SaveControlStateToSession(control id, view state);

      
    End Sub
    ''' <summary>
    ''' Called from DataBind, so saved control state from earlier postbacks is dropped every time
    ''' the row rebinds.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

        
    End Sub

    ''' <summary>
    ''' Restores the values that SaveViewState wrote. Blank or missing entries are ignored, so
    ''' IsNewRecord and CheckSum keep their current values. Boolean.Parse accepts the "True" and
    ''' "False" strings that ToString produces.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
      If (Not isNewRecord Is Nothing) AndAlso (isNewRecord.Trim <> "") Then
          Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
      Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
      If (Not myCheckSum Is Nothing) AndAlso (myCheckSum.Trim <> "") Then
        CheckSum = myCheckSum
      End If
        
    End Sub

    ''' <summary>
    ''' The entries have to go into ViewState before MyBase.SaveViewState serializes it, or they
    ''' would be missing on the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      
        ViewState("CheckSum") = Me.CheckSum
        
      Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Empty hooks that DataBind calls for the two row buttons.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()
      
    End Sub

  
    Public Overridable Sub SetEditRowButton()
      
    End Sub

  
    ' event handler for ImageButton
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' The delete and the commit share one transaction; on failure it is rolled back, ErrorOnPage
    ' stops the reload in PreRender, and the message is shown as an alert.
    Try
      BaseClasses.Utils.DbUtils.StartTransaction
      
  ' Delete is skipped when Page.IsPageRefresh is True, but the transaction is still committed.
  If Not Me.Page.IsPageRefresh Then
        
    Me.Delete()
  End If
  Me.Page.CommitTransaction(sender)
  
    Catch ex As Exception
      ' Report the error message to the end user
  Me.Page.RollBackTransaction(sender)
  Me.Page.ErrorOnPage = True
  
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction
    End Try
    End Sub

  
    ' event handler for ImageButton
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' {PK} is a placeholder that ModifyRedirectUrl replaces with this row's primary key through
    ' EvaluateExpressions.
    Dim url As String = "../Education/Edit-Education.aspx?Education={PK}"
  
    ' Request returns Nothing for a missing key, and VB string comparison treats Nothing as "", so
    ' in that case the parameter is not appended.
    If Me.Page.Request("RedirectStyle") <> "" Then
        url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
  
    Dim success As Boolean = True
    
    Try
          BaseClasses.Utils.DbUtils.StartTransaction
      
      ' Two passes: first the row (the page's EvaluateExpressions with this row as context), then
      ' the page's own expansion of the URL.
      url = Me.ModifyRedirectUrl(url, "", True)
      url = Me.Page.ModifyRedirectUrl(url, "", True)
    Catch ex As Exception
      ' Report the error message to the end user
      Me.Page.RollBackTransaction(sender)
      success = False
      Me.Page.ErrorOnPage = True
      
      BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      
    Finally
      BaseClasses.Utils.DbUtils.EndTransaction
    End Try
    ' The redirect is kept outside the Try block, so the exception Response.Redirect raises to end
    ' the request is not caught as an error and shown as an alert. ShouldSaveControlsToSession is
    ' set first so that it is in place before the request ends.
    If (success) Then
      Me.Page.ShouldSaveControlsToSession = True
      Me.Page.Response.Redirect(url)
    End If
        
    End Sub

  


#End Region

  
    ''' <summary>
    ''' Starts as an empty Hashtable rather than Nothing, so callers can read from it without a null
    ''' check.
    ''' </summary>
    Public Overridable Property PreviousUIData As System.Collections.Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal value As System.Collections.Hashtable)
        Me._PreviousUIData = value
      End Set
    End Property
    Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()
    ' The Record Id identifies this record. It is the XmlString of the primary key values,
    ' obtained by calling Me.DataSource.GetID().ToXmlString() when Me.DataSource.IsCreated is True.
    ' It is stored in the view state.
    
    Public Property RecordUniqueId() As String
      Get
        ' Stored in view state under a fixed key, so the id survives postbacks; it returns Nothing
        ' until DataBind or a caller sets it.
        Return CType(ViewState("BaseEducationTableControlRow_Rec"), String)
        
      End Get
      Set(ByVal value As String)
        ViewState("BaseEducationTableControlRow_Rec") = value
      End Set
    End Property

    ''' <summary>
    ''' Retypes the base class's _DataSource as EducationRecord. CType throws if that field holds a
    ''' different record type.
    ''' </summary>
    Public Shadows Property DataSource() As JobApplicationSystem.Business.EducationRecord
      Get
        Return CType(Me._DataSource,JobApplicationSystem.Business.EducationRecord)
      End Get
      Set(ByVal value As JobApplicationSystem.Business.EducationRecord)
        Me._DataSource = value
      End Set
    End Property
    
    ''' <summary>
    ''' Kept in a plain field and carried across postbacks only by SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(ByVal value As String)
        Me._checkSum = value
      End Set
    End Property
    Private _checkSum As String
    
    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not saved to view state,
    ''' so they reset to 0 or False on every request.
    ''' </summary>
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property
    Private _TotalPages As Integer
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal value As Integer)
        Me._PageIndex = value
      End Set
    End Property
    Private _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Private _DisplayLastPage As Boolean

    
    ' Get the Web server controls on this user control. The following properties give access
    ' to the corresponding Web server controls.
        
    Public ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.Literal
      Get
        ' Each accessor searches the control tree again on every call. It returns Nothing if no
        ' control has that ID, and the cast throws if the control found is of another type.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property AttendedFromLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property AttendedTo() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedTo"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property AttendedToLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property CreditHoursCompleted() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property CreditHoursCompletedLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    ''' <summary>
    ''' Control_Load uses this without a null check, so the markup must contain an ImageButton with
    ''' this ID.
    ''' </summary>
    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    Public ReadOnly Property Graduate() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Graduate"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property GraduateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GraduateLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Major() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Major"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property MajorLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MajorLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Minor() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Minor"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property MinorLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MinorLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property SchoolLocationLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property SchoolName() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property SchoolNameLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    ''' <summary>
    ''' The three-argument ModifyRedirectUrl hands the URL to the page's EvaluateExpressions, with
    ''' this row as the context that supplies the record. The overload with includeSession expands
    ''' the URL through this row's own EvaluateExpressions, passing the flag on.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Any error from GetRecord is swallowed, and having no record matters only when the URL
    ''' contains "{". For example, "../Education/Edit-Education.aspx?Education={PK}" with no record
    ''' throws, while a URL with no braces is expanded with rec as Nothing.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      ' replace {PK} with the Primary key(s)
      Dim rec As JobApplicationSystem.Business.EducationRecord = Nothing
      
      Try
          rec = Me.GetRecord()
        
      Catch ex As Exception
        ' Do Nothing.
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ''' <summary>
    ''' Same record lookup as above. When includeSession is False, the five-argument overload is
    ''' called with False; when it is True, the four-argument overload is used.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      ' replace {PK} with the Primary key(s)
      Dim rec As JobApplicationSystem.Business.EducationRecord = Nothing
      
      Try
          rec = Me.GetRecord()
        
      Catch ex As Exception
        ' Do nothing
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      If includeSession Then
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End Function

    ''' <summary>
    ''' Prefers the data already loaded and fetches by RecordUniqueId only when DataSource is
    ''' Nothing. It returns Nothing only when neither is available.
    ''' </summary>
    Public Overridable Function GetRecord() As JobApplicationSystem.Business.EducationRecord
      If (Not Me.DataSource Is Nothing) Then
        Return Me.DataSource
      End If
      If (Not Me.RecordUniqueId Is Nothing) Then
        Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
      End If
      Return Nothing
        
      
    End Function

    
    ''' <summary>
    ''' Retypes Page so that members like ErrorOnPage and GetResourceValue can be called; the row
    ''' must sit on a BaseApplicationPage or the cast throws.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
      Get
        Return CType(MyBase.Page,JobApplicationSystem.UI.BaseApplicationPage)
      End Get
    End Property

    
End Class

  
End Namespace
