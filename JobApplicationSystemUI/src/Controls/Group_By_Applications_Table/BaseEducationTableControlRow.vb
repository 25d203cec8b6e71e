' Shows one education record as read-only text inside a row of an education table, which is itself
' nested in an applications row. LoadData picks the record: it fetches by RecordUniqueId or
' creates a blank one. DataBind then writes each field into its Literal and records whether the
' row is new. Control_PreRender runs LoadData and DataBind inside a database transaction, but only
' when the page is refreshed or a DataChanged or ResetData flag was raised. SaveData and Delete
' raise those flags on this row, and on the enclosing EducationTableControl when they touch the
' database. IsNewRecord, CheckSum and RecordUniqueId travel between postbacks in view state.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business


Namespace Controls.Group_By_Applications_Table

''' <summary>
''' Base row class whose Overridable hooks (Set*, Get*, Validate, RegisterPostback) are mostly empty
''' here, so behaviour beyond display and key handling comes from overriding them.
''' </summary>
Public Class BaseEducationTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Convention Constants"
  
    ' To customize, override this value in EducationTableControlRow.
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region
  
#Region "Event Handlers"
  
    ''' <summary>
    ''' Empty hook wired to the Init event through the Handles clause, so overriding it needs no
    ''' extra event wiring.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
      ' To customize, override this method in EducationTableControlRow.
  
    End Sub
  
    ''' <summary>
    ''' Empty hook wired to the Load event, in the same way as Control_Init.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
      ' To customize, override this method in EducationTableControlRow.
  
    End Sub
  
#End Region
  
    ' Read data from database.
    Public Overridable Sub LoadData()
          ' A non-blank RecordUniqueId means the row stands for a stored record. A Nothing, empty
          ' or whitespace-only id falls through to a new record.
          If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "" Then
              ' The Return stops the blank record below from replacing the fetched one.
              DataSource = BaseEducationTable.GetRecord(RecordUniqueId, True)
              Return
          End If
      
          ' A blank, not-yet-created record lets DataBind show each column's default value instead
          ' of returning early on Nothing.
          DataSource = New JobApplicationSystem.Business.EducationRecord()
  
    End Sub
          
    ' Populate the UI controls using the DataSource
    Public Overrides Sub DataBind() 
      ' Call the base class's method first.
      MyBase.DataBind()
  
      ' Runs after MyBase.DataBind and before any field is set, so the base class's
      ' session-clearing logic acts before this row's values are written.
      Me.ClearControlsFromSession()

      ' With no record, no field is set and IsNewRecord and RecordUniqueId keep their earlier
      ' values.
      If DataSource Is Nothing Then
          Return
      End If
        
          ' For each field, check to see if a value is specified.  If a value is specified,
          ' then format the value for display.  If no value is specified, use the default value (formatted).
  
        Me.SetAttendedFrom()
        ' The *Label setters are empty in this class, so labels keep whatever text the markup
        ' gives them unless a subclass overrides them.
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
      ' Set IsNewRecord to true if any of this row's columns are new,
      ' otherwise set this row's IsNewRecord to false.
      Me.IsNewRecord = True
      ' Newness follows IsCreated, not how the record was obtained. The id is rewritten as an XML
      ' key string, so a later LoadData, GetRecord or Delete finds the same record. Example: a
      ' blank record from LoadData is not created, so IsNewRecord stays True and Delete later
      ' returns without touching the database.
      If Me.DataSource.IsCreated Then
          Me.IsNewRecord = False
          If Me.DataSource.GetID() IsNot Nothing Then
              Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
          End If
      End If
  
    End Sub
  
    ''' <summary>
    ''' A value the record marks as specified is formatted by the record and HTML-encoded. Otherwise
    ''' the column's default value is formatted by the column. Example: a stored "A&amp;B" is shown
    ''' as "A&amp;amp;B"; a value of "   " trims to empty and becomes "&amp;nbsp;".
    ''' </summary>
    Public Overridable Sub SetAttendedFrom()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.AttendedFrom)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.AttendedFrom.Text = formattedValue
              Else
                  Me.AttendedFrom.Text = EducationTable.AttendedFrom.Format(EducationTable.AttendedFrom.DefaultValue)
              End If
          
              ' An empty or whitespace result is replaced after encoding, so "&nbsp;" renders as a
              ' space and not as literal text.
              If Me.AttendedFrom.Text Is Nothing OrElse Me.AttendedFrom.Text.Trim = "" Then
                  Me.AttendedFrom.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same three steps as SetAttendedFrom, applied to the AttendedTo column and Literal.
    ''' </summary>
    Public Overridable Sub SetAttendedTo()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.AttendedTo)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.AttendedTo.Text = formattedValue
              Else
                  Me.AttendedTo.Text = EducationTable.AttendedTo.Format(EducationTable.AttendedTo.DefaultValue)
              End If
          
              If Me.AttendedTo.Text Is Nothing OrElse Me.AttendedTo.Text.Trim = "" Then
                  Me.AttendedTo.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for CreditHoursCompleted. The text comes from the record's or column's Format,
    ''' so any number layout is decided there.
    ''' </summary>
    Public Overridable Sub SetCreditHoursCompleted()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.CreditHoursCompleted)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.CreditHoursCompleted.Text = formattedValue
              Else
                  Me.CreditHoursCompleted.Text = EducationTable.CreditHoursCompleted.Format(EducationTable.CreditHoursCompleted.DefaultValue)
              End If
          
              If Me.CreditHoursCompleted.Text Is Nothing OrElse Me.CreditHoursCompleted.Text.Trim = "" Then
                  Me.CreditHoursCompleted.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for Graduate, so its display text is whatever the record's or column's Format
    ''' returns.
    ''' </summary>
    Public Overridable Sub SetGraduate()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.Graduate)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.Graduate.Text = formattedValue
              Else
                  Me.Graduate.Text = EducationTable.Graduate.Format(EducationTable.Graduate.DefaultValue)
              End If
          
              If Me.Graduate.Text Is Nothing OrElse Me.Graduate.Text.Trim = "" Then
                  Me.Graduate.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for Major.
    ''' </summary>
    Public Overridable Sub SetMajor()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.Major)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.Major.Text = formattedValue
              Else
                  Me.Major.Text = EducationTable.Major.Format(EducationTable.Major.DefaultValue)
              End If
          
              If Me.Major.Text Is Nothing OrElse Me.Major.Text.Trim = "" Then
                  Me.Major.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for Minor. An unspecified minor shows the column default, or "&amp;nbsp;" if
    ''' that formats to blank.
    ''' </summary>
    Public Overridable Sub SetMinor()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.Minor)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.Minor.Text = formattedValue
              Else
                  Me.Minor.Text = EducationTable.Minor.Format(EducationTable.Minor.DefaultValue)
              End If
          
              If Me.Minor.Text Is Nothing OrElse Me.Minor.Text.Trim = "" Then
                  Me.Minor.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for SchoolLocation.
    ''' </summary>
    Public Overridable Sub SetSchoolLocation()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.SchoolLocation)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.SchoolLocation.Text = formattedValue
              Else
                  Me.SchoolLocation.Text = EducationTable.SchoolLocation.Format(EducationTable.SchoolLocation.DefaultValue)
              End If
          
              If Me.SchoolLocation.Text Is Nothing OrElse Me.SchoolLocation.Text.Trim = "" Then
                  Me.SchoolLocation.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Same pattern for SchoolName.
    ''' </summary>
    Public Overridable Sub SetSchoolName()
        
              If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
                  Dim formattedValue As String = Me.DataSource.Format(EducationTable.SchoolName)
                  formattedValue = HttpUtility.HtmlEncode(formattedValue)
                  
                  
                  Me.SchoolName.Text = formattedValue
              Else
                  Me.SchoolName.Text = EducationTable.SchoolName.Format(EducationTable.SchoolName.DefaultValue)
              End If
          
              If Me.SchoolName.Text Is Nothing OrElse Me.SchoolName.Text.Trim = "" Then
                  Me.SchoolName.Text = "&nbsp;"
              End If
          
    End Sub
  
    ''' <summary>
    ''' Empty label hooks, called from DataBind right after each value setter.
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
    ''' Core overload that every other EvaluateFormula overload delegates to. It prepares an
    ''' evaluator, evaluates the formula, then optionally applies a format to the result.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String, _
          ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
          ByVal includeDS As Boolean, _
          ByVal e As FormulaEvaluator) As String
          ' Callers may pass their own evaluator; otherwise a fresh one is made for this call.
          If e Is Nothing Then
                 e = New FormulaEvaluator()
          End If
  
          ' Clearing first keeps variables from an earlier call on a reused evaluator out of this
          ' evaluation.
          e.Variables.Clear()
          Dim resultObj As Object
  
          ' The variables are copied one by one. Keys are unique within the source dictionary and
          ' the target was just cleared, so Add meets no duplicates from this loop.
          If variables IsNot Nothing Then
              Dim variableEnumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
              Do While variableEnumerator.MoveNext()
                  e.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
              Loop
          End If
  
  
          ' Without an explicit record the formula is evaluated against this row's DataSource,
          ' which may itself be Nothing.
          If dataSourceForEvaluate Is Nothing Then
              e.DataSource = Me.DataSource
          Else
              e.DataSource = dataSourceForEvaluate
          End If
  
          ' The evaluator is handed this row as its calling control before Evaluate runs.
          e.CallingControl = Me
          resultObj = e.Evaluate(formula)
          ' A Nothing result becomes an empty string, so callers never receive Nothing.
          If resultObj Is Nothing Then
              Return ""
          Else
              If Not String.IsNullOrEmpty(format) Then
                  ' The format argument is skipped when the formula text contains "Format(", so a
                  ' value the formula already formatted is not formatted twice. The check is
                  ' case-sensitive: "format(" does not match. Example: formula "Format(X, \"c\")"
                  ' with format "n2" returns resultObj.ToString() unchanged.
                  If (String.IsNullOrEmpty(formula)) OrElse formula.IndexOf("Format(") < 0 Then
                      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
                  End If
              End If
              ' Reached when no format was given or the formula already contains "Format(".
              Return resultObj.ToString()
          End If
    End Function
  
    ''' <summary>
    ''' Passes Nothing as the evaluator, so the core overload creates a new one.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String, _
          ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
          ByVal includeDS As Boolean) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
  
    End Function
          
    ''' <summary>
    ''' Defaults includeDS to True and the evaluator to Nothing.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String, _
          ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
  
    End Function
          
    ''' <summary>
    ''' No variables are supplied, so the evaluator's variable set is left empty after clearing.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
  
    End Function
          
    ''' <summary>
    ''' No format is supplied, so the result is plain ToString() of the evaluated value.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
          ByVal e As FormulaEvaluator) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
  
    End Function
          
    ''' <summary>
    ''' Formula against a given record with no format, variables or evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
  
    End Function
          
    ''' <summary>
    ''' The only short overload that lets the caller choose includeDS. The record falls back to this
    ''' row's DataSource.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String, _
          ByVal includeDS As Boolean) As String
          Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
  
    End Function
          
    ''' <summary>
    ''' Simplest form: this row's DataSource, no format, no variables, includeDS True.
    ''' </summary>
    Public Overridable Function EvaluateFormula( _
          ByVal formula As String) As String
          Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
  
    End Function
          
    ''' <summary>
    ''' Empty hook, called from Control_PreRender before any data is loaded.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
  
    End Sub
          
    ' Write the data to the database.
    Public Overridable Sub SaveData()
        
        ' Reloads the record first, either stored by RecordUniqueId or blank, so the values
        ' applied below land on a fresh copy rather than the one bound at PreRender.
        LoadData()
              
            
        ' The parent applications row is found by its type name. Its record supplies the foreign
        ' key for this education record.
        Dim parentCtl As ApplicationsTableControlRow = CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControlRow"), ApplicationsTableControlRow)
            ' A parent row whose record has not been loaded yet is asked to load it before its ID0
            ' is read.
            If (Not IsNothing(parentCtl) AndAlso IsNothing(parentCtl.DataSource)) Then
                parentCtl.LoadData()
            End If
            ' Without a parent record nothing is validated or saved; the error text comes from the
            ' page's resources.
            If (IsNothing(parentCtl) OrElse IsNothing(parentCtl.DataSource)) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            
        
        
            
    
        ' Set the values in the record object based on the data entry controls on the row
        Me.DataSource.ApplicationID = parentCtl.DataSource.ID0
            
        ' Validate the data before attempting to save
        Me.Validate()
          
        ' Every Get* method is empty in this class, so unless a subclass overrides them,
        ' ApplicationID is the only value SaveData itself sets.
        Me.GetUIData()
            
        ' Save runs, and the parent table's flags are raised, only when the record reports a
        ' changed value.
        If Me.DataSource.IsAnyValueChanged Then
              Me.DataSource.Save()
    
              ' The enclosing EducationTableControl is looked up twice by type name. If the row is
              ' not nested in one, the lookup yields Nothing and setting the flag throws.
              CType(MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
              CType(MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
            
        End If
            
  
          
        ' These row flags are raised whether or not anything was saved, so this row's next
        ' PreRender reloads and rebinds.
        Me.DataChanged = True
        Me.ResetData = True
         
        
    End Sub
  
    ''' <summary>
    ''' Collects the edited values into DataSource. It is called by SaveData after Validate, in
    ''' column order.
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
    ''' Returns Nothing, so this row supplies no filter.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        Return Nothing
    End Function
                
  
    ''' <summary>
    ''' Empty hook called by SaveData before GetUIData, so the default performs no checks.
    ''' </summary>
    Public Overridable Sub Validate()
    
    End Sub
  
    ' Delete the data from the database.
    Public Overridable Sub Delete()
        ' Check to see if this row is new. If it is new, then just return since there
        '  is no data to be deleted in the database.
        If Me.IsNewRecord Then
      
            ' A row still marked new has no stored record to remove.
            Return
        End If
  
        ' Get the primary key of this record and use it to delete it.
        ' We need to delete the record here and not in SaveData because if SaveData is called after
        '  this record is deleted, it may recreate the same record.
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        ' The key is rebuilt from the XML id that DataBind stored in RecordUniqueId, so Delete
        ' depends on DataBind having run for a created record.
        BaseEducationTable.DeleteRecord(pk)
      
        ' Flags the enclosing table as changed so it is reset. This throws in the same way as in
        ' SaveData if no such table encloses the row.
        CType(MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).DataChanged = True
        CType(MiscUtils.GetParentControlObject(Me, "EducationTableControl"), EducationTableControl).ResetData = True
  
    End Sub
  
#Region "Custom Methods"
  
  ' Put custom code in this region.

        #End Region
          
    ''' <summary>
    ''' Runs the load-and-bind cycle late in the request, after event handlers such as SaveData or
    ''' Delete have raised their flags.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Bind data to the user interface.
  
        Try
            ' LoadData and DataBind run between StartTransaction and EndTransaction.
            DbUtils.StartTransaction
            ' Register the event handlers.
            Me.RegisterPostback()
            ' When ErrorOnPage is set, nothing is reloaded or rebound. Otherwise a refresh,
            ' DataChanged or ResetData triggers the reload.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
            ' Load the data from the database.
            Me.LoadData()
                
            ' Bind the data to the controls.
            Me.DataBind()
                    
            End If
        Catch ex As Exception
            ' Any exception is caught and shown to the user as a script alert under the key
            ' "BUTTON_CLICK_MESSAGE", so the page still renders.
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' The Finally ends the transaction whether the bind succeeded or threw.
            DbUtils.EndTransaction
        End Try
    End Sub
        
    ''' <summary>
    ''' Adds nothing to the base behaviour. It exists as an override point.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
  
    End Sub
        
    ''' <summary>
    ''' Only delegates to the base class. DataBind calls it before setting fields.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
  
    End Sub
        
    ''' <summary>
    ''' Restores IsNewRecord and CheckSum after the base state is loaded. A missing or blank entry
    ''' leaves the current value untouched.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
  
        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            ' The stored text comes from Boolean.ToString in SaveViewState ("True" or "False"),
            ' which Boolean.Parse accepts.
            IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
  
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            CheckSum = myCheckSum
        End If
          
    End Sub
        
    ''' <summary>
    ''' The entries are written before MyBase.SaveViewState runs, so they are part of the state it
    ''' returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.CheckSum
  
        Return MyBase.SaveViewState()
    End Function
  
    ''' <summary>
    ''' Backing field for CheckSum. It survives postbacks only through the view-state entries above.
    ''' </summary>
    Private _checkSum As String
      
  ' Property for maintain state of the hash table across postbacks
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty Hashtable. Nothing in this class writes it to view state.
    ''' </summary>
    Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()
  
    ' Property which holds the primary key for this row if there is one.
    ' Note: This property will only be used in the Edit Inline case
    Public Property RecordUniqueId() As String
  
        Get
            ' Stored in view state under a row-specific key, so it survives postbacks. It is
            ' Nothing until DataBind or a caller sets it.
            Return CType(Me.ViewState("BaseEducationTableControlRow_Rec"), String)
        End Get
        Set(Value As String)
            Me.ViewState("BaseEducationTableControlRow_Rec") = Value
        End Set
    End Property
      
    ''' <summary>
    ''' Typed view over the base class's _DataSource field. CType throws InvalidCastException if
    ''' that field holds a record of another type.
    ''' </summary>
    Public Shadows Property DataSource() As JobApplicationSystem.Business.EducationRecord
        Get
            Return CType(Me._DataSource, JobApplicationSystem.Business.EducationRecord)
        End Get
        Set(Value As JobApplicationSystem.Business.EducationRecord)
            Me._DataSource = Value
        End Set
    End Property
          
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(Value As String)
            Me._checkSum = Value
        End Set
    End Property
          
    Private _TotalPages As Integer
    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields, not kept in view state, so they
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
      
    Private _PageIndex As Integer 
    Public Property PageIndex() As Integer
        Get
  
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
  
            _PageIndex = value
        End Set
    End Property	
  
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
 
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)

            _DisplayLastPage = value
        End Set
    End Property	
    
    ''' <summary>
    ''' Each accessor searches the control tree by ID on every access, with no caching. A Set*
    ''' method therefore repeats the search each time it touches its Literal.
    ''' </summary>
    Public ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.Literal
        Get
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
  


    ' Base Class for Child Rows
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        ' Expands the URL through the page's EvaluateExpressions, passing this row as the context.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
  ''' <summary>
  ''' Forwards to this row's own four-argument EvaluateExpressions, which respects includeSession.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function
  ''' <summary>
  ''' Failures in GetRecord are swallowed. A missing record is an error only when the URL contains
  ''' "{". Example: a URL with no "{" is expanded with rec Nothing, while one containing "{" throws.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As JobApplicationSystem.Business.EducationRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

  ''' <summary>
  ''' Same record lookup and "{" check as the three-argument form.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As JobApplicationSystem.Business.EducationRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' includeSession True uses the four-argument base overload; False passes False explicitly
        ' as the fifth argument.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
  End Function

  ''' <summary>
  ''' Prefers the bound DataSource and falls back to a lookup by id. Unlike LoadData, only Nothing
  ''' is tested, so an empty or whitespace id still goes to the lookup.
  ''' </summary>
  Public Overridable Function GetRecord() As JobApplicationSystem.Business.EducationRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        If Me.RecordUniqueId IsNot Nothing Then
            Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Typed access to the hosting page. DirectCast throws if the row sits on a page that is not a
    ''' BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
End Class
  
End Namespace
