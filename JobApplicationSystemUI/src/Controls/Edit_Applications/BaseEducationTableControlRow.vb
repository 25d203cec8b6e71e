' Edits one education entry of a job application as a row of an editable table: it loads an
' EducationRecord, shows its fields in text boxes, and writes the edited text back to the database
' under the parent application. LoadData picks the record from RecordUniqueId, or a blank record
' when that is empty; DataBind then fills each box, using PreviousUIData first. Control_PreRender
' repeats this load and bind whenever DataChanged, ResetData or a page refresh calls for it.
' SaveData reloads the record, links it to the ApplicationsRecordControl's record, runs Validate
' and GetUIData, and saves only if a value changed. RecordUniqueId lives in ViewState, and
' IsNewRecord and CheckSum are carried across postbacks by the view-state overrides. The delete
' button only hides the row and queues its id on the parent EducationTableControl, while the edit
' button redirects to an edit page with {PK} expanded through EvaluateExpressions.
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
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Edit_Applications

#End Region

  
Namespace Controls.Edit_Applications

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base row control for one EducationRecord. Each row keeps its own record in DataSource and its
''' own identity in RecordUniqueId, and it reports changes to the enclosing EducationTableControl
''' through that control's DataChanged and ResetData flags.
''' </summary>
Public Class BaseEducationTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#End Region

#Region "Section 2: Do not modify this section."

    ' To customize, override this method in EducationTableControlRow.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub
    
    ' To customize, override this method in EducationTableControlRow.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup the javascript event handlers.
        DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' The onClick attribute above returns the result of the browser's confirm box, so
            ' cancelling the dialog stops the postback and DeleteRowButton_Click runs only after
            ' the user agrees.
            AddHandler DeleteRowButton.Click, AddressOf DeleteRowButton_Click
                AddHandler EditRowButton.Click, AddressOf EditRowButton_Click
        ' The TextChanged handlers are empty overridable hooks in this class, so wiring them here
        ' has no effect unless a subclass overrides them.
        AddHandler AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
        AddHandler AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
        AddHandler CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
        AddHandler Graduate.TextChanged, AddressOf Graduate_TextChanged
        AddHandler Major.TextChanged, AddressOf Major_TextChanged
        AddHandler Minor.TextChanged, AddressOf Minor_TextChanged
        AddHandler SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
        AddHandler SchoolName.TextChanged, AddressOf SchoolName_TextChanged
            End Sub
    
    ''' <summary>
    ''' Sets DataSource for this row. A non-blank RecordUniqueId fetches the stored record by that
    ''' key, which the comments say may be null. A missing or whitespace-only id gives a fresh,
    ''' unsaved EducationRecord instead.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table control.

        ' SECTION 1: Initialize the variables
        
        ' Get the EducationRecord record representing the current row.
        ' Note: EducationRecord record may be null.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' The early Return keeps the fetched record from being replaced by the blank record
            ' below.
            Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        
        ' Get the EducationRecord record representing the current row.
        ' Note: EducationRecord record may be null.
        Me.DataSource = New JobApplicationSystem.Business.EducationRecord()
    End Sub

    ''' <summary>
    ''' Pushes DataSource into the row's controls, then sets IsNewRecord and RecordUniqueId from
    ''' whether the record is already stored. It depends on LoadData having run first, as
    ''' Control_PreRender and SaveData arrange.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to values from
        ' DataSource record.

        ' SECTION 1: Initialize the user interface
        
        MyBase.DataBind()

        ' Clear any databound UI data from session.
        ClearControlsFromSession()

        ' With no record, the controls keep whatever they already showed, and IsNewRecord and
        ' RecordUniqueId stay unchanged.
        If(Me.DataSource Is Nothing) Then
            Return
        End If

        ' SECTION 2: Databind each field in the user interface
        
        ' Use GEN methods to avoid null exceptions. Call the database
        ' methods directly if you know the field is not null.

        ' SECTION 2A: Databind each regular field in the user interface
        
        Me.SetAttendedFrom()
        ' Each field setter runs before its label setter. All label setters in this class are
        ' empty hooks, so only the text boxes change here.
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
                ' Both button setters are empty hooks, and the buttons keep the attributes set in
                ' Control_Load.
                Me.SetDeleteRowButton()
        Me.SetEditRowButton()

        ' SECTION 4: Set New Row default values, if any.
        
        ' Set RecordUniqueId and IsNewRecord.
        Me.IsNewRecord = True
        ' A blank record from LoadData is not created, so IsNewRecord stays True and no key is
        ' stored. For a fetched record, the key is saved in XML form, and LoadData, GetRecord and
        ' Delete read that exact string back.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID() IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
            End If
        End If

        ' This is a hook for validating if this control has a new dynamic row
        Dim isValid As Boolean = False

    End Sub
    ''' <summary>
    ''' Fills the start-date box. A value saved under the box's control ID in PreviousUIData wins
    ''' over the record. That early return also skips the onkeyup attribute and the handler added
    ''' below.
    ''' </summary>
    Public Overridable Sub SetAttendedFrom()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.AttendedFrom.ID) Then
            Me.AttendedFrom.Text = PreviousUIData(Me.AttendedFrom.ID).ToString()
            Return
        End If

        ' Hooks a client-side DateFormat call to each key press and passes it the current
        ' culture's short date pattern. Single quotes are stripped so they cannot end the
        ' JavaScript string literal, and the pattern is lower-cased; for example, en-US "M/d/yyyy"
        ' becomes "m/d/yyyy".
        Me.AttendedFrom.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() & "')")
        
        ' If the record never set this column, the box shows the column's DefaultValue, formatted
        ' by the column itself, instead of an empty record value.
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
            Me.AttendedFrom.Text = formattedValue
        Else  
            Me.AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
        End If
        ' This repeats the registration made in Control_Load for the same empty hook.
        AddHandler AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the end-date box in the same way as SetAttendedFrom: preserved UI value first, then
    ''' the culture date-format key hook, then the record value or the column default.
    ''' </summary>
    Public Overridable Sub SetAttendedTo()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.AttendedTo.ID) Then
            Me.AttendedTo.Text = PreviousUIData(Me.AttendedTo.ID).ToString()
            Return
        End If

        Me.AttendedTo.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() & "')")
        
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.AttendedToSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedTo)
            Me.AttendedTo.Text = formattedValue
        Else  
            Me.AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
        End If
        AddHandler AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the credit-hours box from PreviousUIData, the record, or the column default, in that
    ''' order. It adds no client key hook because this is not a date field.
    ''' </summary>
    Public Overridable Sub SetCreditHoursCompleted()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.CreditHoursCompleted.ID) Then
            Me.CreditHoursCompleted.Text = PreviousUIData(Me.CreditHoursCompleted.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
            Me.CreditHoursCompleted.Text = formattedValue
        Else  
            Me.CreditHoursCompleted.Text = BaseEducationTable.CreditHoursCompleted.Format(BaseEducationTable.CreditHoursCompleted.DefaultValue)
        End If
        AddHandler CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
    End Sub
    ''' <summary>
    ''' Same lookup order as the other setters: preserved value, then the record's formatted value
    ''' if specified, then the formatted column default.
    ''' </summary>
    Public Overridable Sub SetGraduate()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.Graduate.ID) Then
            Me.Graduate.Text = PreviousUIData(Me.Graduate.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.GraduateSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Graduate)
            Me.Graduate.Text = formattedValue
        Else  
            Me.Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
        End If
        AddHandler Graduate.TextChanged, AddressOf Graduate_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the major box using the same three-step lookup as the other text fields.
    ''' </summary>
    Public Overridable Sub SetMajor()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.Major.ID) Then
            Me.Major.Text = PreviousUIData(Me.Major.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.MajorSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Major)
            Me.Major.Text = formattedValue
        Else  
            Me.Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
        End If
        AddHandler Major.TextChanged, AddressOf Major_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the minor box using the same three-step lookup as the other text fields.
    ''' </summary>
    Public Overridable Sub SetMinor()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.Minor.ID) Then
            Me.Minor.Text = PreviousUIData(Me.Minor.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.MinorSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Minor)
            Me.Minor.Text = formattedValue
        Else  
            Me.Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
        End If
        AddHandler Minor.TextChanged, AddressOf Minor_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the school location box using the same three-step lookup as the other text fields.
    ''' </summary>
    Public Overridable Sub SetSchoolLocation()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.SchoolLocation.ID) Then
            Me.SchoolLocation.Text = PreviousUIData(Me.SchoolLocation.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
            Me.SchoolLocation.Text = formattedValue
        Else  
            Me.SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
        End If
        AddHandler SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
    End Sub
    ''' <summary>
    ''' Fills the school name box using the same three-step lookup as the other text fields.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
        ' Try to get the preserved value
        If PreviousUIData.ContainsKey(Me.SchoolName.ID) Then
            Me.SchoolName.Text = PreviousUIData(Me.SchoolName.ID).ToString()
            Return
        End If

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
            Me.SchoolName.Text = formattedValue
        Else  
            Me.SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
        End If
        AddHandler SchoolName.TextChanged, AddressOf SchoolName_TextChanged
    End Sub

    ''' <summary>
    ''' Empty hook for the label beside each field. The labels keep their markup text unless a
    ''' subclass sets them.
    ''' </summary>
    Public Overridable Sub SetAttendedFromLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetAttendedToLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetCreditHoursCompletedLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetGraduateLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetMajorLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetMinorLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetSchoolLocationLabel()
        ' Set DBLabel control.
    End Sub
    Public Overridable Sub SetSchoolNameLabel()
        ' Set DBLabel control.
    End Sub
    ''' <summary>
    ''' Delegate bound to the EvaluateFormula overload whose signature matches BaseClasses'
    ''' EvaluateFormulaDelegate. It lets code that holds only the delegate evaluate formulas against
    ''' this row.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
  
      
    ' Evaluates the passed string replacing the { and } with data from the record.
    ' To Fixup expression tokens like {name}, queries the record with name
    ' It is important that name string contains the field names exactly as in the table
    ' Specifying invalid name results in exception
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, Byval format As String, ByVal variables As IDictionary(Of string, Object), Byval includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        ' Core overload, which all the shorter overloads below forward to. It loads the evaluator
        ' with the caller's variables and a record, evaluates the formula, and then turns the
        ' result into a string.
        Dim value As Object
      
        ' When the caller supplies no evaluator, a new one is built for this single call.
        If e Is Nothing Then
            e = New FormulaEvaluator(nothing)
        End If

        ' Clearing first stops variables left over from an earlier call on a reused evaluator from
        ' leaking into this evaluation.
        e.Variables.Clear()

        ' Each caller-supplied name and value pair is copied into the evaluator's variables. A
        ' Nothing dictionary leaves the evaluator with no variables.
        If Not variables Is Nothing Then
            Dim iEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            Dim iSDictionaryObj As KeyValuePair(Of String, Object)
            While iEnumerator.MoveNext()
                iSDictionaryObj = iEnumerator.Current
                e.Variables.Add(iSDictionaryObj.Key, iSDictionaryObj.Value)
            End While
        End If

        ' Without an explicit record, the formula is evaluated against this row's own DataSource.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = CType(Me.DataSource, BaseClasses.Data.BaseRecord)
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        ' Passes this row to the evaluator as the calling control before evaluation.
        e.CallingControl = Me
        value = e.Evaluate(formula)
      
        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If value Is Nothing Then
            Return ""
        End If

        ' The format string is applied only when the formula text does not already contain
        ' "Format(". With format "d", a formula "{AttendedFrom}" goes through
        ' BaseFormulaUtilsGEN.Format, while a formula that already contains a Format( call is
        ' returned as value.ToString().
        If Not format Is Nothing AndAlso Not format = "" Then
            If formula Is Nothing OrElse formula = "" OrElse formula.IndexOf("Format(")<0 Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If

        Return value.ToString()
      
    End Function 
    
    
    ' Overload 1
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, Byval format As String, ByVal variables As IDictionary(Of string, Object), Byval includeDS As Boolean) As String
        ' No evaluator is passed, so the core overload creates a fresh one.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    
    ' Overload 2
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, Byval format As String, ByVal variables As IDictionary(Of string, Object)) As String
        ' Passes includeDS as True and lets the core overload create its own evaluator.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    
    
    ' Overload 3
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, Byval format As String) As String
        ' Passes no variables, so the evaluator's variable set ends up empty after the Clear.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    
    
    ' Overload 4
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, Byval variables As IDictionary(Of string, Object), ByVal e as FormulaEvaluator) As String
        ' Passes no format, so the result is always value.ToString(). The caller's evaluator is
        ' reused, and its old variables are cleared.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    
    
    ' Overload 5
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Evaluates against the given record, or against this row's DataSource when that is
        ' Nothing, with no format and no variables.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    
    
    ' Overload 6
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        ' Always evaluates against this row's own DataSource, because no record is passed.
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    
    
    ' Overload 7
  ' Evaluates the passed string replacing the {} expressions embedded in the string with values from the record
    ' This is normally used to evaluate client script
    ' attributes to set on a control. Expression (e.g. {name}) 
    ' is replaced by field in the record and encoded so that it be set as the value of a dom attribute of a control
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        ' The shortest form: this row's record, no format, no variables and a fresh evaluator.
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
    ''' <summary>
    ''' Called on every PreRender. It is an empty hook here.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
        
        ' This control does not do any active postbacks.
        
    End Sub

    ''' <summary>
    ''' Writes this row to the database. The order is: reload the record, attach the parent
    ''' application ID, run Validate, copy the UI text into the record, then save only if something
    ''' changed. Afterwards both this row and its table are flagged to reload.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Retrieve the existing row or create a new one.
        Me.LoadData()
        
        ' SECTION 1: Update the field values in the database record object
        Dim parentControl As ApplicationsRecordControl = CType(Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
        ' Finds the parent application control by ID anywhere on the page. If it exists but has
        ' not loaded its record yet, it is loaded now so its ID can be read.
        If Not IsNothing(parentControl) AndAlso _
                IsNothing(parentControl.DataSource) Then
            parentControl.LoadData()
        End If
        ' A missing parent control or parent record raises a localized error before any field is
        ' touched, so nothing is saved for this row.
        If IsNothing(parentControl) OrElse _
             IsNothing(parentControl.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
        End If
    
        ' The parent key is written directly to ApplicationID. It is not among the fields that
        ' GetUIData reads, so the UI cannot override it.
        Me.DataSource.ApplicationID = (CType(parentControl.DataSource, JobApplicationSystem.Business.ApplicationsRecord)).ID0
    
        ' Invoke events to set additional record fields
       Me.Validate()
        
        ' Copies every text box into the record through the column parsers, after the parent key
        ' has been set.
        Me.GetUIData()
        

        ' SECTION 2: Save the database record object
        ' Check if any field has changed or any explicit value was set.
                    
        If Me.DataSource.IsAnyValueChanged Then
            
            ' Update the database.
            Me.DataSource.Save()
            ' Mark the parent table control as changed.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
            ' When something changed, the record is saved and the enclosing EducationTableControl
            ' is flagged both as changed and for reset, so it reloads its rows.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
        End If
        
        ' These flags are set even when nothing was saved, so the next PreRender reloads and
        ' rebinds this row from the database.
        Me.DataChanged = True
        Me.ResetData = True
        
    End Sub

#End Region

  
#Region "Section 3: You may modify the below methods."
    
    ' To customize, override this method in EducationTableControlRow.
    Public Overridable Sub GetUIData()
        ' This method extracts update field values from the user interface.

        
        Me.GetAttendedFrom()
        ' Each getter parses one text box into its own column of DataSource. This requires
        ' DataSource to be set, as SaveData ensures by calling LoadData first.
        Me.GetAttendedTo()
        Me.GetCreditHoursCompleted()
        Me.GetGraduate()
        Me.GetMajor()
        Me.GetMinor()
        Me.GetSchoolLocation()
        Me.GetSchoolName()
    End Sub

    
    ''' <summary>
    ''' Parses the start-date text, which the client key hook shapes to the culture's short date
    ''' pattern, into the AttendedFrom column.
    ''' </summary>
    Public Overridable Sub GetAttendedFrom()

        Me.DataSource.Parse(Me.AttendedFrom.Text, BaseEducationTable.AttendedFrom)
    End Sub


    ''' <summary>
    ''' Parses the end-date text into the AttendedTo column, using the column's own parser.
    ''' </summary>
    Public Overridable Sub GetAttendedTo()

        Me.DataSource.Parse(Me.AttendedTo.Text, BaseEducationTable.AttendedTo)
    End Sub


    ''' <summary>
    ''' Parses the credit-hours text into the CreditHoursCompleted column through that column's
    ''' parser.
    ''' </summary>
    Public Overridable Sub GetCreditHoursCompleted()

        Me.DataSource.Parse(Me.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)
    End Sub


    ''' <summary>
    ''' Parses the Graduate box's text into its column through that column's parser.
    ''' </summary>
    Public Overridable Sub GetGraduate()

        Me.DataSource.Parse(Me.Graduate.Text, BaseEducationTable.Graduate)
    End Sub


    ''' <summary>
    ''' Parses the major text into the Major column.
    ''' </summary>
    Public Overridable Sub GetMajor()

        Me.DataSource.Parse(Me.Major.Text, BaseEducationTable.Major)
    End Sub


    ''' <summary>
    ''' Parses the minor text into the Minor column.
    ''' </summary>
    Public Overridable Sub GetMinor()

        Me.DataSource.Parse(Me.Minor.Text, BaseEducationTable.Minor)
    End Sub


    ''' <summary>
    ''' Parses the school location text into the SchoolLocation column.
    ''' </summary>
    Public Overridable Sub GetSchoolLocation()

        Me.DataSource.Parse(Me.SchoolLocation.Text, BaseEducationTable.SchoolLocation)
    End Sub


    ''' <summary>
    ''' Parses the school name text into the SchoolName column.
    ''' </summary>
    Public Overridable Sub GetSchoolName()

        Me.DataSource.Parse(Me.SchoolName.Text, BaseEducationTable.SchoolName)
    End Sub

    
    ''' <summary>
    ''' Always returns Nothing, so this row supplies no filter for selecting records.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

        
        Dim isValueSelected As Boolean = False
        Dim isFieldSet As Boolean = False
        Dim isSearchPerformed As Boolean = False
        
        ' No primary fields are set. No where clause.
        
        Return Nothing
    End Function
    
    ''' <summary>
    ''' Empty hook. SaveData calls it after ApplicationID is set but before GetUIData, so an
    ''' override sees the parent key but not yet the edited text.
    ''' </summary>
    Public Overridable Sub Validate()
        ' Override this method to perform custom validation. Use Me.Validator to report errors.
                
    End Sub
    
    ''' <summary>
    ''' Deletes the stored record for this row at once. A new row has nothing stored and returns
    ''' without doing anything.
    ''' </summary>
    Public Overridable Sub Delete()
                
        If Me.IsNewRecord = True Then
            Return
        End If
        
        ' Turns the XML key string that DataBind saved back into a key value for the delete call.
        Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
              
        BaseEducationTable.DeleteRecord(pk)
                                
        ' Mark the parent table control as changed.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
        ' Flags the enclosing table control so it reloads and no longer shows the deleted record.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
            
    End Sub

    ' To customize, override this method in EducationTableControlRow.
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender event is raised just before page is being displayed.
        Try
            ' Opens a transaction around the reload. Any error is shown as a browser alert instead
            ' of failing the page, and the Finally block always ends the transaction.
            DbUtils.StartTransaction()
            Me.RegisterPostback()
            ' The reload is skipped when the page already has an error, so the user's entered
            ' values stay on screen. Otherwise it runs on a refresh or when this row was flagged
            ' changed or reset.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data and update the web page if necessary.
                Me.LoadData()
                ' LoadData must come first, so that DataBind works on the current database state.
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Alerts registered under the same BUTTON_CLICK_MESSAGE key as the button handlers
            ' below.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Runs on success and on failure alike, so the transaction started above is always
            ' ended.
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Only passes through to the base class, and is kept as an override point.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    ''' <summary>
    ''' Only passes through to the base class. DataBind calls it before binding.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores IsNewRecord and CheckSum from the entries written by SaveViewState. A missing or
    ''' blank entry leaves the current value, and the text "True" or "False" is parsed back into a
    ''' Boolean.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' The two entries are written before the base call, so they are included in the state it
    ''' returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Empty hook. The delete button's confirm attribute is set in Control_Load instead.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()

    End Sub

    ''' <summary>
    ''' Empty hook for the edit button.
    ''' </summary>
    Public Overridable Sub SetEditRowButton()

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Removes the row without touching the database. It hides the row and, for a stored
        ' record, queues the row on the table control's deleted list, where the table control can
        ' act on it later. The IsPageRefresh check stops a refreshed postback from queuing the row
        ' again.
        Try
            DbUtils.StartTransaction()
            If Not Me.Page.IsPageRefresh Then
                Dim tc As EducationTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl)
                If Not IsNothing(tc) Then
                    ' New rows are only hidden, because they have no stored record to delete.
                    If Not Me.IsNewRecord Then
                        tc.AddToDeletedRecordIds(CType(Me, EducationTableControlRow))
                    End If
                    Me.Visible = False
                    ' Asks the table control to recalculate its formula controls now that this row
                    ' is hidden.
                    tc.SetFormulaControls()
                End If
            End If
        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            ' Marking the page as in error stops Control_PreRender from reloading over the current
            ' state.
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ' event handler for ImageButton
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' The redirect URL is set on the Properties, Custom Properties or Actions.
        Dim url As String = "../Education/Edit-Education.aspx?Education={PK}"
        ' Passes the current request's RedirectStyle value on to the target page when one is
        ' present.
        If Me.Page.Request("RedirectStyle") <> "" Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        ' Stays True unless expanding the URL fails, and controls whether the redirect below
        ' happens.
        Dim shouldRedirect As Boolean = True
        Dim target As String = ""
        Try
            DbUtils.StartTransaction()
            ' {PK} is expanded first by this row's ModifyRedirectUrl, through the page's
            ' EvaluateExpressions with this row, and then by page-level expressions. The True
            ' argument asks for encryption.
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            ' If expansion fails, the redirect is cancelled and the error is shown as an alert.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        If shouldRedirect Then
            ' Set before the redirect so the page saves its controls to session as it leaves.
            Me.Page.ShouldSaveControlsToSession = True
            ' Response.Redirect with one argument ends the current response.
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    ''' <summary>
    ''' Empty overridable TextChanged hook. The other field hooks below are empty in the same way.
    ''' </summary>
    Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub
    
#End Region

  
#Region "Section 4: Do not modify this section."

    ''' <summary>
    ''' Earlier UI values keyed by control ID. Each field setter uses an entry here instead of the
    ''' record value. It starts empty, so binding reads from the record unless something fills it.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As New Hashtable

    ''' <summary>
    ''' Key of the row's record in XML form. It is kept in ViewState under a fixed name so it
    ''' survives postbacks, and LoadData, GetRecord and Delete read it back.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseEducationTableControlRow_Rec"), String)
        End Get
        Set(value As String)
            Me.ViewState("BaseEducationTableControlRow_Rec") = value
        End Set
    End Property
  
    ''' <summary>
    ''' Typed view of the base class's _DataSource field. It hides the base DataSource and casts to
    ''' EducationRecord on each read.
    ''' </summary>
    Public Shadows Property DataSource() As EducationRecord
        Get
            Return CType(Me._DataSource, EducationRecord)
        End Get
        Set(value As EducationRecord)
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Value that LoadViewState and SaveViewState carry across postbacks. Nothing in this class
    ''' sets it otherwise.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(value As String)
            Me._checkSum = value
        End Set
    End Property
    Private _checkSum As String

    ''' <summary>
    ''' Plain property backed by a field. It is not persisted in ViewState.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer

    ''' <summary>
    ''' Plain property backed by a field. It is not persisted in ViewState.
    ''' </summary>
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(value As Integer)
            Me._PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer

    ''' <summary>
    ''' Plain property backed by a field. It is not persisted in ViewState.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean

    ''' <summary>
    ''' Each control property searches this row's control tree by ID on every access and returns
    ''' Nothing when no control has that ID. A control with that ID but another type makes CType
    ''' throw.
    ''' </summary>
    Public ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property AttendedFromLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property AttendedTo() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedTo"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property AttendedToLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property CreditHoursCompleted() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property CreditHoursCompletedLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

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

    Public ReadOnly Property Graduate() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Graduate"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property GraduateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GraduateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Major() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Major"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property MajorLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MajorLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Minor() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Minor"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property MinorLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MinorLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SchoolLocationLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property SchoolName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property SchoolNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    ''' <summary>
    ''' Looked up by ID like the other controls, but nothing in this class reads it.
    ''' </summary>
    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    ' Base virtual function to be used as a base for the class override
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' Expands the URL through the page's EvaluateExpressions, passing this row as the control
        ' that supplies the record.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function 
    
    ' Base virtual function to be used as a base for the class override
     Public Overrides Function ModifyRedirectUrl( url As String , arg As String , bEncrypt As Boolean, includeSession as Boolean) As String
        ' Uses this row's own EvaluateExpressions, which adds the includeSession choice.
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ' Base virtual function to be used as a base for the class override
    Public Overrides Function EvaluateExpressions( ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' A failure in GetRecord is swallowed and treated as having no record. Only a URL
        ' containing "{" then raises the localized error. For example,
        ' "../Education/Edit-Education.aspx?Education={PK}" with no record throws, while a URL
        ' without braces goes through with rec as Nothing.
        Dim rec As EducationRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch 
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' Hands the record to the base overload that takes a record, which performs the actual
        ' expansion.
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    ' Base virtual function to be used as a base for the class override
     Public Overrides Function EvaluateExpressions( ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, Byval includeSession as Boolean) As String
        Dim rec As EducationRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch 
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
		' When includeSession is True, the result matches the three-argument version. When it is
		' False, false is passed to the longer base overload.
		If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
        End If
    End Function
    
    ' Base virtual function to be used as a base for the class override
    Public Overridable Function GetRecord() As EducationRecord
        ' Prefers the loaded DataSource. Otherwise it fetches by RecordUniqueId, and returns
        ' Nothing when neither is available.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Hides Control.Page with the application's page type, so members such as ErrorOnPage and
    ''' GetResourceValue can be called directly. It is a plain cast of the base Page.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

  
End Class

End Namespace
