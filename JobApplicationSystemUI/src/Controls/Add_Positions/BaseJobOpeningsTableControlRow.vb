' Binds one editable row of job openings to a JobOpeningsRecord and writes it back. LoadData picks
' the record by RecordUniqueId or starts a new one. DataBind fills each field through its Set
' method. SaveData reloads the record, ties it to the parent PositionsRecordControl's ID0, parses
' the posted values back in through GetUIData, and saves only when something changed.
' Control_PreRender repeats LoadData then DataBind inside a transaction when the page is refreshed
' or DataChanged or ResetData is set. RecordUniqueId, IsNewRecord and CheckSum survive postbacks
' in view state.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.UI.Controls.Add_Positions


#End Region

  
Namespace Controls.Add_Positions

#Region "Section 1: Do not modify this section."

''' <summary>
''' Row behaviour lives here so that JobOpeningsTableControlRow, which inherits it with no members
''' of its own, can override any of the Overridable methods.
''' </summary>
Public Class BaseJobOpeningsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' The confirm dialog runs in the browser before the postback, and returning false when the
      ' user cancels stops the click from posting back. DeleteRowButton_Click therefore runs only
      ' after the user confirms.
      Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
      ' Handlers added with AddHandler do not persist between requests, so they are attached again
      ' on every Load so that postback events reach the methods below.
      AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
      AddHandler Me.DepartmentID.SelectedIndexChanged, AddressOf DepartmentID_SelectedIndexChanged
      AddHandler Me.Description.TextChanged, AddressOf Description_TextChanged
      AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
      AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged
    End Sub

        '  To customize, override this function in JobOpeningsTableControlRow.
        Public Overridable Sub LoadData()
      ' A non-blank RecordUniqueId means an earlier DataBind stored this row's primary key as XML.
      ' The record is read again from the table on each call, not taken from memory.
      If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        Me.DataSource = JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
        Return
      End If

      ' With no key, the row edits a fresh unsaved record, which DataBind then marks as
      ' IsNewRecord.
      Me.DataSource = New JobOpeningsRecord()
    End Sub

    Public Overrides Sub DataBind()
      MyBase.DataBind()
      Me.ClearControlsFromSession()
      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        ' Without a record nothing is bound, and IsNewRecord and RecordUniqueId keep whatever
        ' values they had.
        Return
      End If

      ' Each field's Set method chooses between the value kept in PreviousUIData, the record value
      ' and the column default. The Label setters and SetDeleteRowButton are empty hooks for
      ' subclasses.
      Me.SetDepartmentID()
      Me.SetDepartmentIDLabel()
      Me.SetDescription()
      Me.SetDescriptionLabel()
      Me.SetExpirationDate()
      Me.SetExpirationDateLabel()
      Me.SetOpenDate()
      Me.SetOpenDateLabel()


      Me.SetDeleteRowButton()

      'If this is a new record, then flag each row control as being a new record.
      '
      Me.IsNewRecord = True
      ' Only a record reporting IsCreated counts as existing. For such a record the primary key is
      ' stored as XML in RecordUniqueId, so the next LoadData, for example after a save, fetches
      ' the same row again.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False

        If (Me.DataSource.GetID IsNot Nothing) Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
      End If
      
      Dim isFirstRowCreated as Boolean = false

    End Sub


#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' The selector value is chosen in priority order. A PreviousUIData entry wins, even if it is
    ''' Nothing. Next comes the record's DepartmentID. Failing both, an existing record gets no
    ''' selection and a new record gets the column default.
    ''' </summary>
    Public Overridable Sub SetDepartmentID()
      Dim selectedValue As String = Nothing
      ' Update the control with the field value from the existing data source.
      If Me.PreviousUIData.ContainsKey(Me.DepartmentID.ID) Then
        If (Me.PreviousUIData(Me.DepartmentID.ID) Is Nothing) Then
          selectedValue = Nothing
        Else
          selectedValue = Me.PreviousUIData(Me.DepartmentID.ID).ToString()
        End If
      End If

      ' Get the field value from the mapped data member when necessary.
      '
      If Me.PreviousUIData.ContainsKey(Me.DepartmentID.ID) Then
        ' Keep the value from the previous request.
      ElseIf Me.DataSource IsNot Nothing AndAlso DirectCast(Me.DataSource, JobOpeningsRecord).DepartmentIDSpecified Then
      	  selectedValue = DirectCast(Me.DataSource, JobOpeningsRecord).DepartmentID.ToString()
      Else
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
        	  selectedValue = Nothing
        Else
        	  selectedValue = JobOpeningsTable.DepartmentID.DefaultValue
        End If
      End If

      ' A blank value shows the localized please-select item with the sentinel value
      ' --PLEASE_SELECT--. The popup below receives the same sentinel as EmptyValue.
      If selectedValue Is Nothing OrElse selectedValue = "" Then
        MiscUtils.ResetSelectedItem(Me.DepartmentID, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
      End If
      Me.DepartmentID.SetFieldMaxLength(50)

      Dim DepartmentID_EvalFormulaVariableDictionary As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
      Dim e As FormulaEvaluator = new FormulaEvaluator(Nothing)
      
      ' The lookup runs only when the value matches neither an item value nor an item display text
      ' already in the list. For example, value 7 with no such item fetches the department whose
      ' ID0 equals 7 and puts a single item for it into the selector.
      If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.DepartmentID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.DepartmentID, selectedValue) Then
        Dim cf As New CompoundFilter()
        Dim wc As New WhereClause()
        cf.AddFilter(New ColumnValueFilter(DepartmentsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
        
        wc.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)

        Try
          ' Only a result of exactly one record is used. Any exception during the lookup is
          ' swallowed by the empty Catch, which leaves the selector as set above.
          Dim DepartmentIDArr As DepartmentsRecord() = DepartmentsTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
          Dim selectedItem As New Dictionary(Of String, Object)()
                  
          If DepartmentIDArr IsNot Nothing AndAlso DepartmentIDArr.Length = 1 Then
            Dim itemID As String = Nothing
            Dim itemDisplayText As String = Nothing
            Dim rec As DepartmentsRecord = DepartmentIDArr(0)
            If rec.ID0Specified Then
              itemID = rec.ID0.ToString()
              ' Display text comes from the display-as expression when DepartmentID is an
              ' expandable foreign key with display-as applied. Otherwise it comes from the
              ' department Name, and it falls back to the raw ID when both are blank.
              Dim DepartmentID_IsExpandable As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.DepartmentID)
              If DepartmentID_IsExpandable andalso JobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                itemDisplayText = JobOpeningsTable.GetDFKA(rec, JobOpeningsTable.DepartmentID) 
              End If
              If Not DepartmentID_IsExpandable Or String.IsNullOrEmpty(itemDisplayText) Then
                itemDisplayText = rec.Format(DepartmentsTable.Name)
              End If
              If itemDisplayText Is Nothing OrElse itemDisplayText.Trim() = "" Then
                itemDisplayText = itemID
              End If
              MiscUtils.ResetSelectedItem(Me.DepartmentID, New ListItem(itemDisplayText, itemID))
                 
                    
            End If
          End If
        Catch
        End Try
      End If
      
      ' The quick-selector popup URL is first expanded through this row's ModifyRedirectUrl and
      ' then the page's. Query arguments are then appended that name the target control, display
      ' and index fields, empty value and text, selection mode and popup style, each passed
      ' through Page.Encrypt.
      Dim JScriptstr As String = Me.ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)

      JScriptstr = Me.Page.ModifyRedirectUrl(JScriptstr, "", True)

      JScriptstr = JScriptstr & "?Target=" & Me.DepartmentID.ClientID & "&DFKA=" & Page.Encrypt("Name", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        
      ' Clicking the selector opens the popup and returns false to suppress the default click.
      ' AutoPostBack is passed to the script as a lowercase true or false literal.
      Me.DepartmentID.Attributes("onClick") = "initializePopupPage(this, '" & JScriptstr & "', " & Convert.ToString(Me.DepartmentID.AutoPostBack).ToLower() & ", event); return false;"
        
    End Sub

    ''' <summary>
    ''' Description text comes from PreviousUIData when present, else from the record's formatted
    ''' Description, else from the column default formatted by the same column.
    ''' </summary>
    Public Overridable Sub SetDescription()
      ' Update the control with the field value from the existing data source.
      If Me.PreviousUIData.ContainsKey(Me.Description.ID) Then
        ' The early return keeps user input from an earlier request across a rebind instead of
        ' replacing it with the stored value.
        Me.Description.Text = Me.PreviousUIData(Me.Description.ID).ToString()
        Return
      End If

      ' Get the field value from the mapped data member when necessary.
      '
      If Me.DataSource IsNot Nothing AndAlso DirectCast(Me.DataSource, JobOpeningsRecord).DescriptionSpecified Then
      	  Dim fieldValueStr As String = Me.DataSource.Format(JobOpeningsTable.Description)
          Me.Description.Text = fieldValueStr
      Else
          Me.Description.Text = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
      End If 
      AddHandler Description.TextChanged, AddressOf Description_TextChanged    
    End Sub

    Public Overridable Sub SetExpirationDate()
      ' Update the control with the field value from the existing data source.
      If Me.PreviousUIData.ContainsKey(Me.ExpirationDate.ID) Then
        Me.ExpirationDate.Text = Me.PreviousUIData(Me.ExpirationDate.ID).ToString()
        Return
      End If

      ' Attaches client-side date formatting keyed to the current culture's short date pattern.
      ' Single quotes are removed so the pattern cannot end the script literal, and the pattern is
      ' lowercased, so M/d/yyyy is sent as m/d/yyyy. The early return above skips this attribute
      ' when PreviousUIData holds the field.
      Me.ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

      ' Get the field value from the mapped data member when necessary.
      '
      If Me.DataSource IsNot Nothing AndAlso DirectCast(Me.DataSource, JobOpeningsRecord).ExpirationDateSpecified Then
      	  Dim fieldValueStr As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
          Me.ExpirationDate.Text = fieldValueStr
      Else
          Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
      End If 
      AddHandler ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged    
    End Sub

    ''' <summary>
    ''' Same three-way choice and date formatting as SetExpirationDate, applied to OpenDate.
    ''' </summary>
    Public Overridable Sub SetOpenDate()
      ' Update the control with the field value from the existing data source.
      If Me.PreviousUIData.ContainsKey(Me.OpenDate.ID) Then
        Me.OpenDate.Text = Me.PreviousUIData(Me.OpenDate.ID).ToString()
        Return
      End If

      Me.OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

      ' Get the field value from the mapped data member when necessary.
      '
      If Me.DataSource IsNot Nothing AndAlso DirectCast(Me.DataSource, JobOpeningsRecord).OpenDateSpecified Then
      	  Dim fieldValueStr As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
          Me.OpenDate.Text = fieldValueStr
      Else
          Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
      End If 
      AddHandler OpenDate.TextChanged, AddressOf OpenDate_TextChanged    
    End Sub

    ''' <summary>
    ''' These are empty hooks, so labels keep their markup text unless a subclass overrides them.
    ''' </summary>
    Public Overridable Sub SetDepartmentIDLabel()
    End Sub

    Public Overridable Sub SetDescriptionLabel()
    End Sub

    Public Overridable Sub SetExpirationDateLabel()
    End Sub

    Public Overridable Sub SetOpenDateLabel()
    End Sub

    ''' <summary>
    ''' Exposes EvaluateFormula through the BaseClasses delegate type, so code holding only the
    ''' delegate evaluates formulas with this row as context.
    ''' </summary>
    Public EvaluateFormulaDelegate as BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    
    ''' <summary>
    ''' Evaluates a formula with the given variables against the given record, or against this row's
    ''' DataSource when none is given, with this row as CallingControl. A Nothing result gives an
    ''' empty string. The format argument applies only when the formula has no Format( call of its
    ''' own, so a plain field formula is formatted while one containing Format( is returned as
    ''' evaluated.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
      ' Create a new FormulaEvaluator if not specified.
      If e Is Nothing Then
        e = new FormulaEvaluator()
      End If

      ' A passed-in evaluator is reused, so variables from its previous use are cleared before the
      ' new ones are added.
      e.Variables.Clear()

      ' Add all variables to the Formula Evaluator.
      If variables IsNot Nothing Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If

      If dataSourceForEvaluate Is Nothing then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If 
      
      e.CallingControl = Me
        
      Dim retObj As Object = e.Evaluate(formula)

      If retObj Is Nothing Then
        Return ""
      End If

      ' Formats may be specified in the formula itself, so a format is only applied when one is given.
      If Not String.IsNullOrEmpty(format) Then 
        ' if no format specific in the formula, use the one provided as the argument.
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then 
          Return BaseFormulaUtilsGEN.Format(retObj, format)
        End If
      End If

      Return retObj.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads fill the missing arguments with Nothing for the record, format,
    ''' variables and evaluator, and with True for includeDS unless it is given. Each one ends in
    ''' the six-argument form.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, nothing, true, nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, CType(Nothing, string), variables, true, e)
    End Function
    
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
       Return EvaluateFormula(formula, dataSourceForEvaluate, CType(Nothing, string), Nothing, true, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
      Return EvaluateFormula(formula, CType(Nothing, BaseRecord), CType(Nothing, string), Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String) As String
      Return EvaluateFormula(formula, CType(Nothing, BaseRecord), CType(Nothing, string), Nothing, true, Nothing)
    End Function

    ''' <summary>
    ''' Empty hook that Control_PreRender calls before any reload.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

        
    End Sub

    ''' <summary>
    ''' The order matters. LoadData refreshes the record first, the parent position's ID0 is copied
    ''' into JobPosition, Validate runs, and GetUIData then overwrites the fields with posted
    ''' values. Save runs only after all of these.
    ''' </summary>
    Public Overridable Sub SaveData()
      ' Load the data so that untouched fields will save their original value.
      '
      Me.LoadData()

      ' Get the edited record from the parent PositionsRecordControl's DataSource.
      Dim editRecordControl As PositionsRecordControl = CType(Me.Page.FindControlRecursively("PositionsRecordControl"), PositionsRecordControl)
      If Not IsNothing(editRecordControl) Then
      	  If IsNothing (editRecordControl.DataSource) Then
            editRecordControl.LoadData() 
          End If
      End If

      ' A row cannot be saved without a parent position, so a missing parent control or parent
      ' record raises the localized Err:NoParentRecId error.
      If IsNothing(editRecordControl) OrElse IsNothing(editRecordControl.DataSource) Then
          Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
      End If
            
      ' Below is the generated code for binding the field ID0 event.FieldType =Column(ID0).
      '
      Me.DataSource.JobPosition = (CType(editRecordControl.DataSource,JobApplicationSystem.Business.PositionsRecord)).ID0

      ' Validate the data before saving.
      Me.Validate()
      Me.GetUIData()

      ' An untouched row causes no write. When the row is saved, the parent
      ' JobOpeningsTableControl is flagged to reload. The row's own flags below are set either
      ' way, so Control_PreRender reloads and rebinds it.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = true
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
      End If

      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies each editable field back into DataSource through the Parse method of that field's
    ''' column. It is called by SaveData after LoadData has set DataSource.
    ''' </summary>
    Public Overridable Sub GetUIData()
      Me.GetDepartmentID()
      Me.GetDescription()
      Me.GetExpirationDate()
      Me.GetOpenDate()
    End Sub

    ''' <summary>
    ''' The value is read with MiscUtils.GetValueSelectedPageRequest on the selector, not from a
    ''' list item, and is parsed as a DepartmentID column value.
    ''' </summary>
    Public Overridable Sub GetDepartmentID()

      ' Below is the generated code for binding the field DepartmentID event.FieldType =Column(DepartmentID).
      '
      Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.DepartmentID), JobOpeningsTable.DepartmentID)
    End Sub

    Public Overridable Sub GetDescription()

      ' Below is the generated code for binding the field DescriptionText event.FieldType =Column(Description).
      '
      Me.DataSource.Parse(Me.Description.Text, JobOpeningsTable.Description)
    End Sub

    Public Overridable Sub GetExpirationDate()

      ' Below is the generated code for binding the field ExpirationDate event.FieldType =Column(ExpirationDate).
      '
      Me.DataSource.Parse(Me.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
    End Sub

    Public Overridable Sub GetOpenDate()

      ' Below is the generated code for binding the field OpenDate event.FieldType =Column(OpenDate).
      '
      Me.DataSource.Parse(Me.OpenDate.Text, JobOpeningsTable.OpenDate)
    End Sub

    ''' <summary>
    ''' Rows add no filter of their own, and this always returns Nothing.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause

      Dim hasFilters As Boolean = False
      Dim isFirstRowCreated As Boolean = False

      Return Nothing

    End Function


    ''' <summary>
    ''' Empty hook that SaveData calls before GetUIData. An override that throws stops the save,
    ''' because the exception propagates out of SaveData.
    ''' </summary>
    Public Overridable Sub Validate()
       
    End Sub

#End Region  

    
    ''' <summary>
    ''' A row that was never saved has nothing to delete. Otherwise the XML key stored by DataBind
    ''' is turned back into a KeyValue, the record is deleted, and the parent table is flagged to
    ''' reload and rebind.
    ''' </summary>
    Public Overridable Sub Delete()
      If Me.IsNewRecord Then
        Return
      End If

      Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      
      JobOpeningsTable.DeleteRecord(pkValue)
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = true
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
    End Sub

  ''' <summary>
  ''' Runs inside a transaction that is always ended in Finally. Rebinding is skipped when the page
  ''' has an error, so the values the user posted stay on screen. Any exception is shown as a
  ''' JavaScript alert.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Reload the data if the page is refreshed, data changed, or a reset is necessary
        Me.LoadData()
        Me.DataBind()
      End If

    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
  ''' Restores IsNewRecord and CheckSum written by SaveViewState. Missing or blank entries leave the
  ''' current values unchanged.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
    If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecord)
    End If
    Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
    If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
      Me.CheckSum = myCheckSum
    End If
  End Sub

  ''' <summary>
  ''' Both values must be in ViewState before MyBase.SaveViewState serializes it.
  ''' </summary>
  Protected Overrides Function SaveViewState() As Object
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState()
  End Function
  
    Public Overridable Sub SetDeleteRowButton()
    End Sub

    ''' <summary>
    ''' Deletion is deferred. A saved row is passed to the parent's AddToDeletedRecordIds and
    ''' hidden, while a new row is only hidden. A page refresh returns early so the click is not
    ''' repeated. On error the transaction is rolled back and ErrorOnPage is set, so PreRender skips
    ''' rebinding.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(sender As Object, args As ImageClickEventArgs)
      Try
        DbUtils.StartTransaction
        If Me.Page.IsPageRefresh Then
          Return
        End If
        
        Dim tc As JobOpeningsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl)
        If IsNothing(tc) Then
          Return
        End If
        If Not Me.IsNewRecord Then
          tc.AddToDeletedRecordIds(CType(Me, JobOpeningsTableControlRow))
        End If
        Me.Visible = False

        tc.SetFormulaControls()
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub
    
    Protected Overridable Sub DepartmentID_SelectedIndexChanged(sender As Object, args As EventArgs)
    End Sub
    
    Protected Overridable Sub Description_TextChanged(sender As Object, args As EventArgs)
      
    End Sub
    
    Protected Overridable Sub ExpirationDate_TextChanged(sender As Object, args As EventArgs)
      
    End Sub
    
    Protected Overridable Sub OpenDate_TextChanged(sender As Object, args As EventArgs)
      
    End Sub
    

    ''' <summary>
    ''' Maps a control ID to a value from an earlier request. Each Set method prefers an entry here
    ''' over the record, and a Nothing entry for DepartmentID shows the please-select item.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        
          Get
           Return Me._PreviousUIData
          End Get
          Set(value As Hashtable)
           Me._PreviousUIData = value
          End Set
        
    End Property
    Private _PreviousUIData As Hashtable = New Hashtable
    
    ''' <summary>
    ''' Stored in ViewState under a key specific to this class, so the XML primary key written by
    ''' DataBind survives postbacks and lets LoadData and GetRecord fetch the record again.
    ''' </summary>
    Public Property RecordUniqueId() As String 
      Get
        Return CType(Me.ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
      End Get
      Set(ByVal Value As String)
        Me.ViewState("BaseJobOpeningsTableControlRow_Rec") = value
      End Set
    End Property

    ''' <summary>
    ''' Typed view of the inherited _DataSource field that every Set, Get, Save and Delete path
    ''' reads.
    ''' </summary>
    Public Property DataSource() As JobOpeningsRecord
      Get
        Return CType(Me._DataSource, JobOpeningsRecord)
      End Get
      Set(ByVal value As JobOpeningsRecord)
        Me._DataSource = value
      End Set
    End Property

    ''' <summary>
    ''' Round-tripped through view state by LoadViewState and SaveViewState.
    ''' </summary>
    Private _checkSum As String
    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(value As String)
        Me._checkSum = value
      End Set
    End Property

    Private _TotalPages As Integer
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
      Set(value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property


    
      
      ''' <summary>
      ''' Each control property searches this row's control tree by ID on every access, so the ID in
      ''' the markup must match the string here exactly.
      ''' </summary>
      Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton) 
        End Get
      End Property

      
      Public ReadOnly Property DepartmentID() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
      End Property

      
      Public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      
      Public ReadOnly Property Description() As System.Web.UI.WebControls.TextBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.TextBox)
        End Get
      End Property

      
      Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      
      Public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.TextBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), System.Web.UI.WebControls.TextBox)
        End Get
      End Property

      
      Public ReadOnly Property ExpirationDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      
      Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.TextBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), System.Web.UI.WebControls.TextBox)
        End Get
      End Property

      
      Public ReadOnly Property OpenDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property

      
      Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
      End Property

    
  
    ''' <summary>
    ''' Expands URL expressions through the page, passing this row as the context for record values.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' A record is required only when the URL contains a { placeholder. A failed lookup is ignored
    ''' otherwise, and with a placeholder present the localized Err:RecDataSrcNotInitialized error
    ''' is raised.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As JobOpeningsRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As JobOpeningsRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      ' When includeSession is False, the overload called takes an extra False argument. Otherwise
      ' it matches the three-argument path.
      If includeSession Then
        return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function

    ''' <summary>
    ''' Prefers the bound DataSource and falls back to fetching by RecordUniqueId, so URL
    ''' expressions can resolve before LoadData has run on this request.
    ''' </summary>
    Public Overridable Function GetRecord() As JobOpeningsRecord
      if Me.DataSource IsNot Nothing Then
        Return Me.DataSource
      End If
      If Me.RecordUniqueId IsNot Nothing Then
        Return JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' Casts the base Page to BaseApplicationPage for its resource, encryption and transaction
    ''' helpers. DirectCast throws if the row sits on any other page type.
    ''' </summary>
    Public ReadOnly Property Page() As BaseApplicationPage
      Get
        Return DirectCast(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

End Class


#End Region

  
End Namespace
