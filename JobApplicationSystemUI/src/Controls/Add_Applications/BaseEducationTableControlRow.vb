' Drives one editable row of education history inside the education table on the add-applications
' page, binding an EducationRecord to eight text boxes and writing the boxes back to it. For
' display, LoadData fetches the record by the key kept in view state or starts a blank one, and
' DataBind fills each box through its Set method, preferring any text already held in
' PreviousUIData. For saving, SaveData reloads the record, links it to the parent application
' record found on the page, copies each box back through the Get methods, and saves only when a
' value changed. Pressing the delete button only hides the row and queues its key with the parent
' table control. PreRender reloads and rebinds the row whenever data changed, a reset was asked
' for, or the page was refreshed.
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
Imports SearchStrings = BaseClasses.Data.SearchStrings
Imports BaseClasses.Utils.NetUtils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_Applications

' Base class for the EducationTableControlRow control on the Add_Applications page.
' Do not modify this class. Instead override any method in EducationTableControlRow.
Public Class BaseEducationTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Declarations"

    ''' <summary>
    ''' Handed to data-source code so that formulas it evaluates run through this row's
    ''' EvaluateFormula, with this row as the calling control and its record as the default data.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    ''' <summary>
    ''' Text typed by the user before a rebind, keyed by control ID; each Set method restores a box
    ''' from here instead of from the record when its ID is present.
    ''' </summary>
    Protected  _PreviousUIData As New Hashtable
    
    ''' <summary>
    ''' Round-tripped through view state by SaveViewState and LoadViewState, so the value set on one
    ''' request is still there on the next postback.
    ''' </summary>
    Private _checkSum As String
    Private _TotalPages As Integer
    Private _PageIndex As Integer
    Private _DisplayLastPage As Boolean
#End Region

#Region "Event Handlers"

    ' Attach event handlers to events
    Public Sub New() 
    ' No handlers are wired here; Init, Load and PreRender are hooked by their Handles clauses,
    ' and the delete and text-box handlers are added in Control_Load.
    MyBase.New()        
    
    End Sub


    ' Occurs when the row is initialized
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub


    ' Occurs when the data for the row is loaded

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The browser shows a localized confirm box first; when the user cancels, the script
            ' returns false and no postback or click event happens.
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" + Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") + """));")
            ' Handlers added with AddHandler last only for the current request, so they are
            ' attached again on every Load, which lets the click and text-changed events raised
            ' later in that postback reach this row.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click

            AddHandler Me.AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
            AddHandler Me.AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
            AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
            AddHandler Me.Graduate.TextChanged, AddressOf Graduate_TextChanged
            AddHandler Me.Major.TextChanged, AddressOf Major_TextChanged
            AddHandler Me.Minor.TextChanged, AddressOf Minor_TextChanged
            AddHandler Me.SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
            AddHandler Me.SchoolName.TextChanged, AddressOf SchoolName_TextChanged


        End Sub

#End Region

  
#Region "Getting Data from the Database"

    ' Retrieves the data from the database and updates the DataSource property.
    Public Overridable Sub LoadData()

                ' A Nothing, empty or all-blank key means the row has no stored record yet, so a
                ' fresh unsaved EducationRecord is used instead of a database lookup.
                If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                    ' The key is the XML form produced in DataBind from the record's ID; the True
                    ' argument is passed straight to the table's GetRecord.
                    Me.DataSource = EducationTable.GetRecord(Me.RecordUniqueId, True)
                Else
                    Me.DataSource = New EducationRecord()
                End If
                
    End Sub

#End Region

#Region "Setting Control Properties"

    ' Performs the databinding for the controls within the EducationTableControlRow row.
    Public Overrides Sub DataBind()
        ' Call the base methods
        MyBase.DataBind()

        ' Any session-held control values are cleared before binding, so the values bound below
        ' are not overridden by earlier state.
        Me.ClearControlsFromSession()

        ' With no record, the boxes keep whatever they hold, and IsNewRecord and RecordUniqueId
        ' are left unchanged.
        If Me.DataSource Is Nothing Then
            ' There is no data from the database. No need to bind.
            Return
        End If


        ' The value setters and label setters run in pairs for each field; the label setters are
        ' empty hooks meant for overriding.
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

        ' Mark this record as a 'new' record if there is no data from database
        Me.IsNewRecord = True

        ' Check if the record is newly inserted or updated
        If Me.DataSource.IsCreated Then
            ' This is an existing record
            Me.IsNewRecord = False
            ' Storing the key as XML in RecordUniqueId (kept in view state) is what lets LoadData,
            ' GetRecord and Delete find the same record on a later postback.
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
            End If
        End If

    End Sub

    ' The following methods set the control properties for each control.
    Public Overridable Sub SetAttendedFrom()
                
        ' Early return: when the box's ID is in PreviousUIData, for example {"AttendedFrom":
        ' "3/1/2010"}, the box shows "3/1/2010" and neither the record value nor the date-mask
        ' script is applied on this pass.
        If Me.PreviousUIData.ContainsKey(Me.AttendedFrom.ID) Then
            Me.AttendedFrom.Text = Me.PreviousUIData(Me.AttendedFrom.ID).ToString()
    
            Return
        End If
        ' Builds the client date mask from the current culture's short date pattern: single quotes
        ' are removed so they cannot end the JavaScript string, then it is lowercased, so
        ' "M/d/yyyy" becomes "m/d/yyyy" and "dd.MM.yyyy" becomes "dd.mm.yyyy".
        Me.AttendedFrom.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

        ' Set the value displayed in AttendedFrom
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
        
            ' Only a value the record actually holds is formatted; an unset field falls to the
            ' else branch and shows the column's formatted default instead.
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.AttendedFrom)
            Me.AttendedFrom.Text = formattedValue
        Else 
            ' Uses the column definition's own default rather than the record, so a new row still
            ' shows whatever default the column declares.
            Me.AttendedFrom.Text = EducationTable.AttendedFrom.Format(EducationTable.AttendedFrom.DefaultValue)
        End If 
        AddHandler Me.AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
    End Sub

    ''' <summary>
    ''' Same pattern as SetAttendedFrom: restore typed text if present, otherwise attach the date
    ''' mask and show the record value or the column default.
    ''' </summary>
    Public Overridable Sub SetAttendedTo()
                
        If Me.PreviousUIData.ContainsKey(Me.AttendedTo.ID) Then
            Me.AttendedTo.Text = Me.PreviousUIData(Me.AttendedTo.ID).ToString()
    
            Return
        End If
        ' Same quote-stripped, lowercased culture date pattern as AttendedFrom, so both date boxes
        ' mask input identically.
        Me.AttendedTo.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

        ' Set the value displayed in AttendedTo
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.AttendedTo)
            Me.AttendedTo.Text = formattedValue
        Else 
            Me.AttendedTo.Text = EducationTable.AttendedTo.Format(EducationTable.AttendedTo.DefaultValue)
        End If 
        AddHandler Me.AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
    End Sub

    ''' <summary>
    ''' Text restored from PreviousUIData is used as typed and skips the record's formatting;
    ''' otherwise the record value or the column default is formatted for display.
    ''' </summary>
    Public Overridable Sub SetCreditHoursCompleted()
                
        If Me.PreviousUIData.ContainsKey(Me.CreditHoursCompleted.ID) Then
            Me.CreditHoursCompleted.Text = Me.PreviousUIData(Me.CreditHoursCompleted.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in CreditHoursCompleted
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.CreditHoursCompleted)
            Me.CreditHoursCompleted.Text = formattedValue
        Else 
            Me.CreditHoursCompleted.Text = EducationTable.CreditHoursCompleted.Format(EducationTable.CreditHoursCompleted.DefaultValue)
        End If 
        AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
    End Sub

    ''' <summary>
    ''' Graduate is shown and edited as plain text here; whatever the record's Format produces is
    ''' what the user sees.
    ''' </summary>
    Public Overridable Sub SetGraduate()
                
        If Me.PreviousUIData.ContainsKey(Me.Graduate.ID) Then
            Me.Graduate.Text = Me.PreviousUIData(Me.Graduate.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in Graduate
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.Graduate)
            Me.Graduate.Text = formattedValue
        Else 
            Me.Graduate.Text = EducationTable.Graduate.Format(EducationTable.Graduate.DefaultValue)
        End If 
        AddHandler Me.Graduate.TextChanged, AddressOf Graduate_TextChanged
    End Sub

    ''' <summary>
    ''' Same restore-then-format pattern as the other text fields; an unset Major shows the column
    ''' default.
    ''' </summary>
    Public Overridable Sub SetMajor()
                
        If Me.PreviousUIData.ContainsKey(Me.Major.ID) Then
            Me.Major.Text = Me.PreviousUIData(Me.Major.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in Major
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.Major)
            Me.Major.Text = formattedValue
        Else 
            Me.Major.Text = EducationTable.Major.Format(EducationTable.Major.DefaultValue)
        End If 
        AddHandler Me.Major.TextChanged, AddressOf Major_TextChanged
    End Sub

    ''' <summary>
    ''' Same restore-then-format pattern; an unset Minor shows the column default.
    ''' </summary>
    Public Overridable Sub SetMinor()
                
        If Me.PreviousUIData.ContainsKey(Me.Minor.ID) Then
            Me.Minor.Text = Me.PreviousUIData(Me.Minor.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in Minor
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.Minor)
            Me.Minor.Text = formattedValue
        Else 
            Me.Minor.Text = EducationTable.Minor.Format(EducationTable.Minor.DefaultValue)
        End If 
        AddHandler Me.Minor.TextChanged, AddressOf Minor_TextChanged
    End Sub

    ''' <summary>
    ''' Same restore-then-format pattern; an unset SchoolLocation shows the column default.
    ''' </summary>
    Public Overridable Sub SetSchoolLocation()
                
        If Me.PreviousUIData.ContainsKey(Me.SchoolLocation.ID) Then
            Me.SchoolLocation.Text = Me.PreviousUIData(Me.SchoolLocation.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in SchoolLocation
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.SchoolLocation)
            Me.SchoolLocation.Text = formattedValue
        Else 
            Me.SchoolLocation.Text = EducationTable.SchoolLocation.Format(EducationTable.SchoolLocation.DefaultValue)
        End If 
        AddHandler Me.SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
    End Sub

    ''' <summary>
    ''' Same restore-then-format pattern; an unset SchoolName shows the column default.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
                
        If Me.PreviousUIData.ContainsKey(Me.SchoolName.ID) Then
            Me.SchoolName.Text = Me.PreviousUIData(Me.SchoolName.ID).ToString()
    
            Return
        End If
        ' Set the value displayed in SchoolName
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
        
            Dim formattedValue As String = Me.DataSource.Format(EducationTable.SchoolName)
            Me.SchoolName.Text = formattedValue
        Else 
            Me.SchoolName.Text = EducationTable.SchoolName.Format(EducationTable.SchoolName.DefaultValue)
        End If 
        AddHandler Me.SchoolName.TextChanged, AddressOf SchoolName_TextChanged
    End Sub


    ' The following methods set the Label controls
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


#End Region

#Region "Populating Formulas"

    ''' <summary>
    ''' Central overload that all the shorter EvaluateFormula overloads fill in with defaults: a
    ''' null evaluator is replaced by a new one, its variables are replaced by the given ones, the
    ''' data source defaults to this row's record, and the result is formatted unless the formula
    ''' formats itself.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

        ' Assign value from the data source (or a special dbutils value)
        If e Is Nothing Then
            ' A fresh evaluator is built per call when none is supplied, so callers that pass one
            ' can reuse it across calls.
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first means variables from an earlier call on a reused evaluator never leak
        ' into this one.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each de As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                e.Variables.Add(de.Key, de.Value)
            Next
        End If

        ' Passing Nothing evaluates against this row's own EducationRecord; passing a record
        ' evaluates against that record instead.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me
        Dim r = e.Evaluate(formula)
        ' A Nothing result yields an empty string, so callers never receive Nothing from this
        ' overload.
        If Not (r Is Nothing) Then
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not already call Format(. For
                ' example, r = 1234.5 with format "C" and formula "=Amount" is formatted here,
                ' while a formula containing "Format(" returns r.ToString() unchanged so it is not
                ' formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(r, format)
                End If
            End If
        Else
            Return ""
        End If
        Return r.ToString()

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        ' Passes Nothing as the evaluator, so the main overload creates a new one.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

        ' Fills in True for includeDS, matching the other short overloads.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

        ' Lets a caller supply its own evaluator and variables while leaving the result
        ' unformatted.
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

#End Region

#Region "Handling Postbacks"

    ' Postback data handlers
    Public Overridable Sub RegisterPostback()
    
    
    End Sub


#End Region

#Region "Handling Workflows"

#End Region

#Region "Handling Transactions"

#End Region

#Region "Connecting Data Source to the Database"

    ''' <summary>
    ''' Saves this row as a child of the application record on the same page; the parent record must
    ''' be found or loaded first, or an exception with a localized message stops the save.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Load the data from the database so that any fields/records not on this control
        ' are not overwritten
        ' get the primary key values from the UI and load the record
        Me.LoadData() 

        ' Looked up by control ID anywhere on the page, so the parent application control must be
        ' present with that ID for any education row to save.
        Dim parentCtl As ApplicationsRecordControl = CType(Me.Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
        ' When the parent control exists but has no record yet, it is loaded here so its ID can be
        ' read below.
        If Not IsNothing(parentCtl) AndAlso IsNothing(parentCtl.DataSource) Then
            parentCtl.LoadData() 
        End If
        If IsNothing(parentCtl) OrElse IsNothing(parentCtl.DataSource) Then
            Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
        End If
        
    ' Links the row to its application: the foreign key is taken from the parent record's ID0
    ' before the UI values are parsed, so every saved row belongs to the application shown on the
    ' page.
    Me.DataSource.ApplicationID = parentCtl.DataSource.ID0
             
        ' Runs before the UI values are copied in; the shown Validate is an empty hook, so
        ' validation only happens if a subclass overrides it.
        Me.Validate()
        
        ' Call hook method
        GetUIData()

        ' Unchanged rows skip both the database write and the parent table flags, so saving an
        ' untouched row costs no update.
        If Me.DataSource.IsAnyValueChanged Then
            ' Save data if this record is dirty
            Me.DataSource.Save()
            ' Flagging the parent table control makes its own refresh logic reload the rows after
            ' this save.
            DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged=True
            DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData=True


        End If

        ' Set even when nothing was saved, so this row's PreRender reloads and rebinds it from the
        ' database.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

  
    ' Get the user interface data for postback
    Public Overridable Sub GetUIData()
        ' Copies each text box into the record through its Get method; each parse goes into
        ' DataSource, so LoadData must have run first or DataSource is Nothing.
        Me.GetAttendedFrom()
        Me.GetAttendedTo()
        Me.GetCreditHoursCompleted()
        Me.GetGraduate()
        Me.GetMajor()
        Me.GetMinor()
        Me.GetSchoolLocation()
        Me.GetSchoolName()
    End Sub


  
    ''' <summary>
    ''' Parses the box text into the record's column; whether a malformed or empty date is rejected
    ''' depends on the record's Parse.
    ''' </summary>
    Public Overridable Sub GetAttendedFrom()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.AttendedFrom.Text, EducationTable.AttendedFrom)


    End Sub

    Public Overridable Sub GetAttendedTo()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.AttendedTo.Text, EducationTable.AttendedTo)


    End Sub

    ''' <summary>
    ''' The text is parsed by the column definition, so a non-numeric entry is handled by the
    ''' record's Parse, not here.
    ''' </summary>
    Public Overridable Sub GetCreditHoursCompleted()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.CreditHoursCompleted.Text, EducationTable.CreditHoursCompleted)


    End Sub

    Public Overridable Sub GetGraduate()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.Graduate.Text, EducationTable.Graduate)


    End Sub

    Public Overridable Sub GetMajor()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.Major.Text, EducationTable.Major)


    End Sub

    Public Overridable Sub GetMinor()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.Minor.Text, EducationTable.Minor)


    End Sub

    Public Overridable Sub GetSchoolLocation()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.SchoolLocation.Text, EducationTable.SchoolLocation)


    End Sub

    Public Overridable Sub GetSchoolName()
    
        ' Update the datasource
            Me.DataSource.Parse(Me.SchoolName.Text, EducationTable.SchoolName)


    End Sub


    ' Create a where clause for the delete method of the data source class
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

        ' Returning Nothing leaves the choice of which rows to delete to the caller.
        Return Nothing
    End Function

  
    ' Validates the data of this record
    Public Overridable Sub Validate()
        ' Add your own validation code here.
    End Sub

#End Region

#Region "Handling Events"

    ''' <summary>
    ''' Deletes the stored record immediately, unlike the delete button, which only hides the row
    ''' and queues its key; a row that was never saved is skipped because it has nothing in the
    ''' database.
    ''' </summary>
    Public Overridable Sub Delete()

        ' Make sure the record is not new.
        If Me.IsNewRecord Then
            Return
        End If

        ' Rebuilds the primary key from the XML string that DataBind stored in RecordUniqueId.
        Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
        ' Delete the record. If there is a delete cascade in the database or if 
        ' this record does not have any child records then the child records will 
        ' automatically get deleted.
        ' During the next postback, the data for all the controls on this page will be
        ' reloaded.
        EducationTable.DeleteRecord(pk)

        ' Reset the flag for the parent control. This will ensure that the control
        ' is refreshed with the correct number of rows.
        DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged=True
        ' Both flags on the parent table control make it reload, so the deleted row disappears
        ' from the rows shown.
        DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData=True
    
    End Sub

    ' Handles the PreRender event of the Control control.
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Every path through this block, including the early Exit Sub, runs the Finally, so the
        ' transaction opened here is always ended.
        Try

            ' Get the primary data into the datasource
            BaseClasses.Utils.DbUtils.StartTransaction()
            Me.RegisterPostback()
            ' When an earlier handler such as DeleteRowButton_Click reported an error, the row is
            ' not reloaded, so the user's entries and the error alert stay on screen.
            If Page.ErrorOnPage Then
                Exit Sub
            End If

            ' A reload happens only on refresh or when a save, delete or reset flagged this row;
            ' otherwise the controls keep their posted values.
            If Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData Then
            
                ' If a record was deleted, reload all rows
                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            ' Errors from loading or binding are shown to the user as a script alert instead of
            ' failing the page.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try

    End Sub

#End Region


  
#Region "State Management"

    
    ''' <summary>
    ''' Only defers to the base class; it is the hook for keeping extra control values in session.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    

    End Sub

    ''' <summary>
    ''' Called at the start of DataBind, so overrides can remove session-held values before controls
    ''' are rebound.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    

    End Sub

    ''' <summary>
    ''' Restores the flags written by SaveViewState; blank or missing entries leave the current
    ''' values untouched.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
    Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            ' The value was stored with Boolean.ToString, so it is "True" or "False", which
            ' Boolean.Parse accepts.
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
    

    Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    

    End Sub

    ''' <summary>
    ''' Both values are written to view state before the base call serializes it, so they survive to
    ''' the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Button Display Methods"

    ''' <summary>
    ''' Empty hook called at the end of DataBind's setter sequence, for overriding to show, hide or
    ''' enable the delete button.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()
    End Sub

#End Region

' Generate the event handling functions for button and links

    ' event handler for ImageButton
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        ' The row is not deleted from the database here: a saved row's key is queued with the
        ' parent table, and the row is hidden for the rest of the page's life.
        Try
            'Enabling Transaction
            BaseClasses.Utils.DbUtils.StartTransaction()

            'Calling the OnClick
            If Not Page.IsPageRefresh Then
                ' DirectCast throws if the named parent is some other type, which the Catch below
                ' reports as an alert.
                Dim tc As EducationTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl)

                ' If no parent table control is found, the click has no effect on the row.
                If Not IsNothing(tc)   Then

                    ' Remove the record from the parent table based on the PK of the child record

                    If Not Me.IsNewRecord Then
                        ' A new row has no database key to queue, so it is only hidden.
                        tc.AddToDeletedRecordIds(CType(Me, EducationTableControlRow))
                    End If 
                    ' Hiding the row keeps it off the page; the parent table recalculates its
                    ' formulas next, with the row hidden.
                    Me.Visible = False
        
                    tc.SetFormulaControls()
                End If
            End If

                
        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            ' Setting ErrorOnPage makes this row's PreRender return early, so the failed state is
            ' not overwritten by a reload.
            Me.Page.ErrorOnPage = True
            
            ' Report the error message to the end user
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' Runs whether the click succeeded or failed, closing the transaction started above.
            BaseClasses.Utils.DbUtils.EndTransaction()
        End Try
    End Sub


    
#Region "Event Handler Wrappers"

    ' Event Handler for AttendedFrom.TextChanged event.
    Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for AttendedTo.TextChanged event.
    Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for CreditHoursCompleted.TextChanged event.
    Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for Graduate.TextChanged event.
    Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for Major.TextChanged event.
    Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for Minor.TextChanged event.
    Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for SchoolLocation.TextChanged event.
    Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    ' Event Handler for SchoolName.TextChanged event.
    Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub


#End Region


#Region "Properties"

  
    ''' <summary>
    ''' Callers may replace the whole table; the Set methods only read keys from it and never add to
    ''' it.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept in view state under a row-specific key, so the record key survives postbacks without a
    ''' database lookup; it is Nothing until DataBind binds a created record or it is set.
    ''' </summary>
    Public Property RecordUniqueId() As String
          Get
            Return CType(ViewState("BaseEducationTableControlRow_Rec"), String)
          End Get
          Set(ByVal value As String)
            ViewState("BaseEducationTableControlRow_Rec") = value
          End Set
    End Property
    
    ''' <summary>
    ''' Shadows the base property with an EducationRecord-typed view of the same stored field; CType
    ''' throws if that field holds some other record type.
    ''' </summary>
    Public Shadows Property DataSource() As EducationRecord
        Get
            Return CType(Me._DataSource, EducationRecord)
        End Get
        Set(Value As EducationRecord)
            Me._DataSource = Value
        End Set
    End Property

      ''' <summary>
      ''' Plain field-backed property; persistence across postbacks comes from SaveViewState and
      ''' LoadViewState, not from here.
      ''' </summary>
      Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
      End Property
       
     ''' <summary>
     ''' Plain field-backed value; it is not saved in view state, so it starts at 0 on each request
     ''' unless set.
     ''' </summary>
     Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Plain field-backed flag; it is False on each new request unless set.
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property

#End Region

#Region "Set Button Property Helpers"

#End Region

#Region "Control Properties"

    ' Controls

    Public ReadOnly Property AttendedFrom() As TextBox
        Get
            ' Each control property searches the row's control tree by ID on every access; a
            ' missing ID gives Nothing, and a control of another type makes CType throw.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property AttendedFromLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property AttendedTo() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedTo"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property AttendedToLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property CreditHoursCompleted() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property CreditHoursCompletedLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property DeleteRowButton() As ImageButton
        Get
            ' Used in Control_Load without a null check, so a row template must contain an
            ' ImageButton with this ID.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), ImageButton)
        End Get
    End Property
    
    Public ReadOnly Property Graduate() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Graduate"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property GraduateLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GraduateLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property Major() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Major"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property MajorLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MajorLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property Minor() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Minor"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property MinorLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MinorLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property SchoolLocation() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property SchoolLocationLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), Literal)
        End Get
    End Property
    
    Public ReadOnly Property SchoolName() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), TextBox)
        End Get
    End Property
    
    Public ReadOnly Property SchoolNameLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), Literal)
        End Get
    End Property
    
    ''' <summary>
    ''' Found like the other controls, but nothing in this file reads it.
    ''' </summary>
    Public ReadOnly Property SelectRow1() As CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), CheckBox)
        End Get
    End Property
    
#End Region


#Region "Helper Properties"
 
    ''' <summary>
    ''' Shadows Page with the application's page type so its helpers are reachable; DirectCast
    ''' throws if the row sits on any other page type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


#End Region

#Region "Helper Functions"

    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' URL expressions are resolved by the page with this row passed along, so placeholders can
        ' draw on this row's record.
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    ''' <summary>
    ''' Fills placeholders in a URL from this row's record; a failed record lookup is swallowed and
    ''' treated as no record.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As EducationRecord = Nothing
    
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        ' Only URLs with a "{" need record data: with no record, "Default.aspx" passes through,
        ' while any URL containing "{" throws a localized error.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As EducationRecord = Nothing
    
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        ' Same record check as the three-argument overload, done before the includeSession choice.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' True uses the overload that includes session values, while False passes False on so the
        ' expansion leaves them out.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
    
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
    ''' <summary>
    ''' Prefers the record already in memory and falls back to a database lookup by RecordUniqueId;
    ''' returns Nothing only when neither exists.
    ''' </summary>
    Public Overridable Function GetRecord() As EducationRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
    
        ' Unlike LoadData, this does not reject an empty or blank key; any non-Nothing key is
        ' looked up.
        If Not Me.RecordUniqueId Is Nothing Then
            Return EducationTable.GetRecord(Me.RecordUniqueId, True)
        End If
    
        Return Nothing
    End Function
#End Region

End Class
	
End Namespace
