' Edits one employment-history record on a web form. LoadData finds the record, either by the key
' kept in view state or by the encrypted EmploymentHistory query-string value. DataBind copies the
' record's fields into an applicant quick selector and text boxes. SaveData reloads the record,
' parses the posted values back onto it and saves it when a value changed. Control_PreRender runs
' inside a database transaction and repeats LoadData and DataBind when DataChanged or ResetData is
' set (as SaveData does) or the page was refreshed, unless the page reports an error.
' RecordUniqueId, IsNewRecord and CheckSum travel between requests in view state, so a postback
' finds its record without the query string.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

#End Region

Namespace Controls.Edit_EmploymentHistory

''' <summary>
''' Every Set, Get, hook and event method below is Overridable, so a derived control can replace the
''' behaviour of one field without touching the rest of the load, bind and save sequence.
''' </summary>
Public Class BaseEmploymentHistoryRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

	''' <summary>
	''' The constructor binds this to whichever EvaluateFormula overload matches the delegate's
	''' signature, so any code holding the delegate evaluates formulas through this control.
	''' </summary>
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

	''' <summary>
	''' Starts as an empty Hashtable created in the constructor; in this class it is reached only
	''' through PreviousUIData.
	''' </summary>
	Private _PreviousUIData As System.Collections.Hashtable

	''' <summary>
	''' Backing field for CheckSum; SaveViewState writes it into view state and LoadViewState reads
	''' it back, so it survives postbacks.
	''' </summary>
	Private _checkSum As String

	''' <summary>
	''' Set by the TotalRecords setter whenever PageSize is positive; it can also be set directly.
	''' </summary>
	Private _TotalPages As Integer

	Private _PageIndex As Integer

	Private _PageSize As Integer

	Private _TotalRecords As Integer

	Private _DisplayLastPage As Boolean

#Region " Constructor "
	
	''' <summary>
	''' Runs before any page event, so the formula delegate and the previous-UI table exist before
	''' Init and Load.
	''' </summary>
	Public Sub New()
	
		' Set the delegate for Formula evaluation
		Me.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
		Me._PreviousUIData = New System.Collections.Hashtable()
		
	End Sub
		

#End Region

#Region "Event Handlers"

	Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		' To customize, override this method in EmploymentHistoryRecordControl.
	End Sub 
			
	''' <summary>
	''' Wires the change handlers on each load; the handler bodies further down are empty, so these
	''' events have no effect until a derived control overrides them.
	''' </summary>
	Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' To customize, override this method in EmploymentHistoryRecordControl.

		AddHandler Me.ApplicantID.SelectedIndexChanged, AddressOf ApplicantID_SelectedIndexChanged
		AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
		AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
		AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
		AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
		AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
	End Sub 

#End Region

#Region "Methods, Properties, and Events"

#Region "Methods and Properties related to databinding"

	''' <summary>
	''' Loads the EmploymentHistory record shown by this control.
	''' </summary>
	Public Overridable Sub LoadData()
        ' A non-blank RecordUniqueId, which DataBind sets and view state keeps, lets a postback
        ' fetch the record straight by its key without reading the query string; otherwise
        ' CreateWhereClause is used and throws when the EmploymentHistory parameter is missing.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Dim wc As WhereClause = Me.CreateWhereClause()
        ' The panel is shown by default and hidden below whenever no stored record is found;
        ' SaveData reads this visibility to decide whether there is anything to save.
        Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)
        If panel IsNot Nothing Then
            panel.Visible = True
        End If

        ' A blank record is used so that DataBind still has a DataSource from which to fill in the
        ' column defaults.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            ' There is no current record pointer in session or the record
            ' does not satisfy the filter, creating a new record
            Me.DataSource = New EmploymentHistoryRecord()
            If panel IsNot Nothing Then
                panel.Visible = False
            End If
        Else
            ' Only the first returned row is used, and it is then read again by its key through
            ' GetRecord, the same path the postback branch takes.
            Dim recList As EmploymentHistoryRecord() = EmploymentHistoryTable.GetRecords(wc, Nothing, 0, 2)
            If recList.Length = 0 Then
                ' When nothing matches, RunQuery is cleared and the panel hidden, but DataSource
                ' keeps whatever it held before.
                wc.RunQuery = False
                If panel IsNot Nothing Then
                    panel.Visible = False
                End If
            Else
                Me.DataSource = EmploymentHistoryTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            End If
        End If


    End Sub

	Public Overrides Sub DataBind()

		' The DataBind method binds the user interface controls to
		' the data from the record.  This form overload of DataBind
		' Calls the inherited DataBind because binds the user
		' interface controls that are not specifically bound to a
		' column in the table. 
		
		MyBase.DataBind()
		
		' Remove any panels from the ControlsSelectedPanels session variable that were added by this control previously.
		Me.ClearControlsFromSession()
		
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no DataSource, the fields, IsNewRecord and RecordUniqueId are left as they
            ' were; the session panels have already been cleared above.
            Return
        End If

		' For each field in the table that is bound to a field on this
		' control, call it's "set" method (i.e.
		' SetFirstName(), SetAge(), SetHobbies(), etc.).
		
		SetApplicantID()
		SetApplicantIDLabel()
		SetDateLeft()
		SetDateLeftLabel()
		SetDateStarted()
		SetDateStartedLabel()
		SetEmployerLocation()
		SetEmployerLocationLabel()
		SetEmployerName()
		SetEmployerNameLabel()
		SetJobTitle()
		SetJobTitleLabel()
		
		' If the DataSource is a new record, indicate that the
		' record does not currently exist.  If the record is new,
		' initialize the record's unique ID.
		
		Me.IsNewRecord = True
		
		' IsCreated marks a record that exists in the table; only then is its key stored in
		' RecordUniqueId, which LoadData, GetRecord and Delete use to find the same row on the
		' next postback.
		If Me.DataSource.IsCreated Then
			Me.IsNewRecord = False
			
			If Not Me.DataSource.GetID() Is Nothing Then
				Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
			End If
    	End If
				
	End Sub
	
	''' <summary>
	''' The value to show is picked in three steps: the record's ApplicantID when it is set (42
	''' gives "42"), nothing for a stored record whose ApplicantID is empty, or the column default
	''' for a new record. An empty result resets the selector to the please-select item with value
	''' --PLEASE_SELECT--, the same value the popup receives as EmptyValue.
	''' </summary>
	Public Overridable Sub SetApplicantID()

		Dim defaultValue As String = Nothing

		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicantIDSpecified Then
            Dim tempApplicantID As Integer = Me.DataSource.ApplicantID
			defaultValue = tempApplicantID.ToString()
		ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
			defaultValue = Nothing
		Else
            defaultValue = CType(EmploymentHistoryTable.ApplicantID.DefaultValue, String)
		End If	
		
		If defaultValue Is Nothing OrElse defaultValue = "" Then
			MiscUtils.ResetSelectedItem(Me.ApplicantID, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
		End If
		
		' Force the quick selector box length.
		Me.ApplicantID.SetFieldMaxLength(50)

		Dim forcedWhereClause As New Dictionary(Of String, Object)
		Dim evaluator As New FormulaEvaluator(Nothing)

		' Trim means a whitespace-only value also skips the selection and lookup.
		If Not defaultValue Is Nothing AndAlso defaultValue.Trim() <> "" Then				
			' The value is matched against item values first and then against display texts. Only
			' when both miss is the applicant row looked up: "42" with no such item leads to a
			' query for ApplicationsTable.ID0 = "42".
			If Not MiscUtils.SetSelectedValue(Me.ApplicantID, defaultValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicantID, defaultValue) Then
				' The value is not in the list yet, look up the applicant and add it.
				Dim filter As New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
				Dim fkWhereClause As New WhereClause()
				filter.AddFilter(New ColumnValueFilter(ApplicationsTable.ID0, defaultValue, BaseFilter.ComparisonOperator.EqualsTo, False))
				fkWhereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
				Try
					' Any exception raised during this lookup is caught and ignored, which leaves
					' the selector as it was.
					Dim rc As ApplicationsRecord() = ApplicationsTable.GetRecords(fkWhereClause, New OrderBy(False, False), 0, 1)
					' Exactly one row must come back; an empty or a multi-row result leaves the
					' selector unchanged.
					If Not rc Is Nothing AndAlso rc.Length = 1 Then
						Dim itemValue As ApplicationsRecord = rc(0)
						Dim cvalue As String = Nothing
						Dim fvalue As String = Nothing
						If itemValue.ID0Specified Then
							Dim tempID As Integer = itemValue.ID0
							cvalue = tempID.ToString()
							' The display text is chosen in order: the foreign-key display-as text
							' when the column is expandable and marked display-as, else the
							' formatted ID of the applications row, else the raw ID string, so the
							' item never gets a blank label.
							Dim isExpandableNonCompositeForeignKey As Boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EmploymentHistoryTable.ApplicantID)
							If isExpandableNonCompositeForeignKey AndAlso EmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
								fvalue = EmploymentHistoryTable.GetDFKA(itemValue, EmploymentHistoryTable.ApplicantID)
							End If
							If Not isExpandableNonCompositeForeignKey Or String.IsNullOrEmpty(fvalue) Then
								fvalue = itemValue.Format(ApplicationsTable.ID0)
							End If
							If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
								fvalue = cvalue
							End If
							' The new item carries the applicant ID as its value and the chosen
							' text as its label.
							MiscUtils.ResetSelectedItem(Me.ApplicantID, New ListItem(fvalue, cvalue))
						End If
					End If
				Catch ex As Exception
				End Try
			End If
		End If
				

		' Set the URL for the popup window on the ApplicantID quick selector.
        Dim url As String = Me.ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "", True)
        ' The URL first goes through this control's ModifyRedirectUrl, which hands it to the
        ' page's EvaluateExpressions along with this control, and then through the page's own
        ' ModifyRedirectUrl.
        url = Me.Page.ModifyRedirectUrl(url,"", True)
		' Every parameter value is passed through Page.Encrypt. The formula displays each
		' applicant as last name, a comma and a space, then first name. Target carries this
		' selector's client id, and IndexField names the ID column as the value to return.
		url = url & "?Target=" & Me.ApplicantID.ClientID & _
			"&Formula=" & Me.Page.Encrypt("= LastName + "", "" + FirstName", True) & _
			"&IndexField=" & Me.Page.Encrypt("ID", True) & _
			"&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & _
			"&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & _
			"&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & _
			"&RedirectStyle=" & Me.Page.Encrypt("Popup", True)
		' The handler ends with return false so the browser's default click action does not run;
		' AutoPostBack is lowercased to true or false so it reads as a JavaScript literal.
		Me.ApplicantID.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(Me.ApplicantID.AutoPostBack).ToLower() &", event); return false;"
	End Sub
	
	Public Overridable Sub SetDateLeft()
		
		' The current culture's short date pattern is passed to the client DateFormat script,
		' lowercased and with apostrophes removed so that none can close the single-quoted
		' JavaScript string; for example M/d/yyyy becomes m/d/yyyy.
		Me.DateLeft.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")	
		
		' A stored value is shown through the record's own Format for the column; otherwise the
		' column default is formatted the same way, so a new record shows the formatted default.
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateLeftSpecified Then
			Dim tempDateLeft As String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
			Me.DateLeft.Text = tempDateLeft
		Else 
			Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
		End If
		AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
	End Sub
	
	Public Overridable Sub SetDateStarted()
		
		' The same client date formatting as DateLeft, using the culture of the current request.
		Me.DateStarted.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")	
		
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateStartedSpecified Then
			Dim tempDateStarted As String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
			Me.DateStarted.Text = tempDateStarted
		Else 
			Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
		End If
		AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
	End Sub
	
	''' <summary>
	''' The text fields follow one pattern: the record's formatted value when the field is set,
	''' otherwise the formatted column default, then the change handler is attached.
	''' </summary>
	Public Overridable Sub SetEmployerLocation()
		
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
			Dim tempEmployerLocation As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
			Me.EmployerLocation.Text = tempEmployerLocation
		Else 
			Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
		End If
		AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
	End Sub
	
	Public Overridable Sub SetEmployerName()
		
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
			Dim tempEmployerName As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
			Me.EmployerName.Text = tempEmployerName
		Else 
			Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
		End If
		AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
	End Sub
	
	Public Overridable Sub SetJobTitle()
		
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobTitleSpecified Then
			Dim tempJobTitle As String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
			Me.JobTitle.Text = tempJobTitle
		Else 
			Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
		End If
		AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
	End Sub

	''' <summary>
	''' Left empty as hooks; DataBind calls each label method right after the matching value setter.
	''' </summary>
	Public Overridable Sub SetApplicantIDLabel()
	
		' Set the appearance of the ApplicantID label.
	
	End Sub 
	Public Overridable Sub SetDateLeftLabel()
	
		' Set the appearance of the DateLeft label.
	
	End Sub 
	Public Overridable Sub SetDateStartedLabel()
	
		' Set the appearance of the DateStarted label.
	
	End Sub 
	Public Overridable Sub SetEmployerLocationLabel()
	
		' Set the appearance of the EmployerLocation label.
	
	End Sub 
	Public Overridable Sub SetEmployerNameLabel()
	
		' Set the appearance of the EmployerName label.
	
	End Sub 
	Public Overridable Sub SetJobTitleLabel()
	
		' Set the appearance of the JobTitle label.
	
	End Sub

    Public Overridable Sub ResetControl()

    End Sub

#End Region ' Methods and Properties related to databinding

#Region " EvaluateFormula Method "
		
	''' <summary>
	''' Evaluates the formula using the FormulaEvaluator.
	''' </summary>
	''' <param name="formula">Formula</param>
	''' <param name="dataSourceForEvaluate">Record to be used when evaluating the formula (Uses the Control's DataSource if not provided)</param>
	''' <param name="format">Format of the result</param>
	''' <param name="variables">Additional variable values that are needed for evaluating the formula</param>	
	''' <returns>Evaluated Formula string.</returns>
	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
		
		' A caller-supplied evaluator is reused, but its Variables are cleared first, so values
		' from an earlier evaluation never carry over into this one.
		If e Is Nothing Then
			e = New FormulaEvaluator()
		End If
					
		Dim variablesEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) 
		Dim dependentVariable As KeyValuePair(Of String, Object)

		e.Variables.Clear()
		
		If Not variables Is Nothing Then
			variablesEnumerator = variables.GetEnumerator()
			While (variablesEnumerator.MoveNext())
				dependentVariable = variablesEnumerator.Current
				e.Variables.Add(dependentVariable.Key, dependentVariable.Value)
			End While
        End If

        ' Without an explicit record the formula sees this control's DataSource, which is Nothing
        ' until LoadData or a caller has set it.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me
        Dim retVal As Object = e.Evaluate(formula)


		' A null result becomes an empty string rather than Nothing.
		If retVal Is Nothing Then
			Return ""
		End If

		' The format is applied only when the formula does not format its own result. "=
		' DateStarted" with format "d" goes through BaseFormulaUtilsGEN.Format, while a formula
		' containing "Format(" is returned as evaluated. A formula that is empty or Nothing also
		' takes the format path.
		If Not String.IsNullOrEmpty(format) Then
			If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
				Return BaseFormulaUtilsGEN.Format(retVal, format)
			End If
		End If
		
		Return retVal.ToString()
		
	End Function

	''' <summary>
	''' The shorter overloads all lead to the six-argument version, filling includeDS with True and
	''' the evaluator with Nothing unless the caller supplies them.
	''' </summary>
	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
	End Function

	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
	End Function
	
	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
	End Function

	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function

	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
	End Function


	Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	End Function

#End Region  'EvaluateFormula method

		
	Public Overridable Sub RegisterPostback()
		
		'
		' Register the postback events for the postback buttons.
		'
		
	End Sub

    ''' <summary>
    ''' Reloads the record first so the posted values are parsed onto the current stored row; a
    ''' hidden panel means LoadData found no record, so nothing is saved. Validate runs before
    ''' GetUIData, and Save is called only when the record reports a changed value. DataChanged and
    ''' ResetData are then set so that PreRender reloads and rebinds the form.
    ''' </summary>
    Public Overridable Sub SaveData()
            LoadData()
            ' if we are in edit mode and no data is present, then exit since we cannot save data.
            Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)
            If Not IsNothing(panel) Then
                If Not panel.Visible Then Return
            End If
        If IsNothing(Me.DataSource) Then Return

        Validate()
        GetUIData()
        
        ' save the record to the DB
        If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
        End If
        DataChanged = True
        ResetData = True
    End Sub

	''' <summary>
	''' Copies each input into DataSource in a fixed order through Parse, which converts the text to
	''' the column's type, so DataSource must be set before this runs.
	''' </summary>
	Public Overridable Sub GetUIData()
				
		GetApplicantID()
		GetDateLeft()
		GetDateStarted()
		GetEmployerLocation()
		GetEmployerName()
		GetJobTitle()
	End Sub		
    	
	Public Overridable Sub GetApplicantID()
		 ' The selector's value is read through MiscUtils.GetValueSelectedPageRequest rather than
		 ' from a Text property, then parsed as the ApplicantID column.
		 Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicantID), EmploymentHistoryTable.ApplicantID)
	End Sub
	Public Overridable Sub GetDateLeft()
		 Me.DataSource.Parse(Me.DateLeft.Text, EmploymentHistoryTable.DateLeft)
	End Sub
	Public Overridable Sub GetDateStarted()
		 Me.DataSource.Parse(Me.DateStarted.Text, EmploymentHistoryTable.DateStarted)
	End Sub
	Public Overridable Sub GetEmployerLocation()
		 Me.DataSource.Parse(Me.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
	End Sub
	Public Overridable Sub GetEmployerName()
		 Me.DataSource.Parse(Me.EmployerName.Text, EmploymentHistoryTable.EmployerName)
	End Sub
	Public Overridable Sub GetJobTitle()
		 Me.DataSource.Parse(Me.JobTitle.Text, EmploymentHistoryTable.JobTitle)
	End Sub

	''' <summary>
	''' Clears the InnerFilter on the shared table instance so an earlier filter cannot narrow this
	''' lookup, then builds an ID0 equality filter from the decrypted EmploymentHistory query-string
	''' value.
	''' </summary>
	Public Overridable Function CreateWhereClause() As WhereClause

		EmploymentHistoryTable.Instance.InnerFilter = Nothing
		Dim recId As String
		Dim wc As WhereClause = New WhereClause()

		' Retrieve the record id from the URL parameter.
		recId = Me.Page.Decrypt(Me.Page.Request.QueryString("EmploymentHistory"))
		' A missing or blank parameter throws, with {URL} in the resource text replaced by
		' EmploymentHistory.
		If recId Is Nothing OrElse recId.Trim() = "" Then
			Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "EmploymentHistory"))
		End If
		' The decrypted key is also kept in session under a fixed name.
		HttpContext.Current.Session("QueryString in Edit-EmploymentHistory") = recId

		' An XML key is unpacked and its ID0 column value is used; any other string is compared
		' with ID0 as it stands, so a plain "17" gives ID0 = "17".
		If KeyValue.IsXmlKey(recId) Then
			' Keys are typically passed as XML structures to handle composite keys.
			Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
			wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(EmploymentHistoryTable.ID0))
		Else
			wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recId)
		End If

		Return wc

	End Function

	''' <summary>
	''' Builds no search filter: whatever the search arguments, it returns an empty WhereClause
	''' after clearing InnerFilter.
	''' </summary>
	Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
		EmploymentHistoryTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()
		Return wc
	End Function

	''' <summary>
	''' Shorter overload that keeps any HTML in both strings.
	''' </summary>
	Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
		Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
	End Function

	''' <summary>
	''' Decides whether resultItem matches the typed prefixText and, if it does, adds a trimmed
	''' excerpt of it to resultList. Matching is case-insensitive in the current culture, and the
	''' mode arguments are compared in lowercase, so their casing does not matter. Returns True only
	''' when a new, non-empty excerpt was added.
	''' </summary>
	Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
		If stripHTML Then
			prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
			resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
		End If
		' Find the position of the search string in the result item.
		Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
		Dim isAdded As Boolean
		Dim isFound As Boolean
		Dim itemToAdd As String = ""
		isFound = False
		isAdded = False

		' AutoTypeAheadWordSeparators is inserted into the pattern as it is, so it is read as
		' regular-expression syntax; prefixText is matched literally.
		If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
			' Word-start mode for a match that is not at position 0 looks for a separator followed
			' by the prefix. For example, prefix "dev", item "Senior Developer" and separator " ":
			' the plain search gives index 7, then the regex matches " Dev" at 6, so index becomes
			' 6 and isFound is set.
			Dim separatorRegex As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
			If separatorRegex.IsMatch(resultItem) Then
				index = separatorRegex.Match(resultItem).Index
				isFound = True
			End If
			' If index does not sit on a space, for instance when the separator is a hyphen, the
			' match is moved back to the start of the non-space run that precedes the separator.
			If index >= 0 AndAlso resultItem.Chars(index).ToString() <> " " Then
				Dim wordRegex As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				If wordRegex.IsMatch(resultItem) Then
					index = wordRegex.Match(resultItem).Index
					isFound = True
				End If
			End If
		End If

		' An item is kept when the prefix is at position 0, a word-start match was found, or
		' anywhere-in-string mode is on; otherwise nothing is added and the method returns False.
		If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
			If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
				' In anywhere-in-string mode, the start moves back to the beginning of the
				' non-space run that holds the match.
				Dim beginRegex As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginRegex.IsMatch(resultItem) Then
					index = beginRegex.Match(resultItem).Index
					isFound = True
				End If
				' An item that fits within columnLength from index onward is taken whole from
				' index; a longer one is cut to whole words. Continuing the example with
				' columnLength 20: 16 - 6 = 10 fits, so the excerpt is " Developer", including its
				' leading space.
				If Len(resultItem) - index <= columnLength Then
					If index = 0 Then
						itemToAdd = resultItem
					Else
						itemToAdd = resultItem.Substring(index)
					End If
				Else
					itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
				' This is half the column length, rounded by CInt with banker's rounding: 10 gives
				' 5 and 5 gives 2.
				Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
				If Len(resultItem) <= columnLength Then
					itemToAdd = resultItem
				ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
					' A match near the end, or one closer to the end than half a column, shows the
					' last part of the item; a match within half a column of the start shows the
					' first columnLength characters; any other match gets a window centred on
					' index.
					itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
				ElseIf index <= subStringBeginIndex Then
					itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
				Else
					itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
				Dim spaceRegex As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				' Finds the typed text from index onward, then the next whitespace after it, and
				' the excerpt ends there or at the end of the item. In the example, "dev" found at
				' 7 gives endOfMatch 10 and no later whitespace, so index becomes 16; with
				' columnLength 20 the whole item is kept. If the prefix is not found again, the
				' search starts one past index.
				Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
				If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
				If spaceRegex.IsMatch(resultItem, endOfMatch) Then
					index = spaceRegex.Match(resultItem, endOfMatch).Index
				Else
					index = resultItem.Length
				End If
				If index > Len(resultItem) Then
					index = Len(resultItem)
				End If
				If index <= columnLength Then
					itemToAdd = resultItem.Substring(0, index)
				Else
					itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
				End If
			End If

			' Only keep the line that contains the search string.
			Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
			' If the cut excerpt no longer contains the prefix, the item is rejected.
			If prefixTextIndex < 0 Then
				Return False
			End If
			' Cuts the excerpt at the first line break, CRLF or LF, that follows the start of the
			' match.
			Dim lineEndRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
			Dim lineEndIndex As Integer = -1
			If lineEndRegex.IsMatch(itemToAdd, prefixTextIndex) Then
				lineEndIndex = lineEndRegex.Match(itemToAdd, prefixTextIndex).Index
			End If
			If lineEndIndex > -1 Then
				itemToAdd = itemToAdd.Substring(0, lineEndIndex)
			End If
			' RightToLeft makes the search run backwards from the match to the nearest earlier
			' line break; the text up to and including that break is dropped, so only the matching
			' line remains.
			Dim lineStartRegex As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
			Dim lineStartIndex As Integer = -1
			If lineStartRegex.IsMatch(itemToAdd, prefixTextIndex) Then
				lineStartIndex = lineStartRegex.Match(itemToAdd, prefixTextIndex).Index
			End If
			If lineStartIndex > -1 Then
				itemToAdd = itemToAdd.Substring(lineStartIndex + lineStartRegex.Match(itemToAdd, prefixTextIndex).Length)
			End If

			' Empty excerpts and duplicates are not added, so an item already in the list makes
			' the method return False.
			If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
				resultList.Add(itemToAdd)
				isAdded = True
			End If
		End If
		Return isAdded
	End Function

	Public Overridable Sub Validate()

	End Sub

	''' <summary>
	''' Nothing is deleted for a record that was never stored; otherwise RecordUniqueId, saved as an
	''' XML key by DataBind, is converted back into a key and that row is deleted.
	''' </summary>
	Public Overridable Sub Delete()

		If Me.IsNewRecord Then
			Return
		End If

		Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
		EmploymentHistoryTable.DeleteRecord(pkValue)

	End Sub

	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
		Try
			' All the work here runs inside one database transaction, and EndTransaction in
			' Finally closes it even when loading or binding fails.
			DbUtils.StartTransaction()

			Me.RegisterPostback()

			' The form is reloaded and rebound only when the page has no error and the page was
			' refreshed or the data was saved or reset; when there is an error, the controls are
			' not rebound.
			If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
				' Re-load the data and update the web page if necessary.
				Me.LoadData()
				Me.DataBind()
			End If
		Catch ex As Exception
			' Any failure is shown to the user as a JavaScript alert carrying the exception
			' message instead of propagating.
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
		' IsNewRecord is stored as the string True or False and parsed back; a missing or blank
		' entry leaves the current value, and the same applies to CheckSum.
		Dim isNewRecordValue As String = CStr(ViewState("IsNewRecord"))
		If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim() <> "" Then
			Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
		End If

		Dim myCheckSum As String = CStr(ViewState("CheckSum"))
		If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim() <> "" Then
			Me.CheckSum = myCheckSum
		End If
	End Sub

	''' <summary>
	''' IsNewRecord and CheckSum are written into ViewState before the base SaveViewState runs, so
	''' they are part of the state it returns.
	''' </summary>
	Protected Overrides Function SaveViewState() As Object
		Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
		Me.ViewState("CheckSum") = Me.CheckSum
		Return MyBase.SaveViewState()
	End Function

	Protected Overridable Sub ApplicantID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub DateLeft_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub DateStarted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub EmployerLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub EmployerName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Protected Overridable Sub JobTitle_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

	End Sub

	Public Overridable Property PreviousUIData() As System.Collections.Hashtable
		Get
			Return Me._PreviousUIData
		End Get
		Set(ByVal value As System.Collections.Hashtable)
			Me._PreviousUIData = value
		End Set
	End Property

	''' <summary>
	''' Kept in view state under a control-specific key, so it outlives the request; it holds the
	''' XML key written by DataBind or any value a caller sets.
	''' </summary>
	Public Property RecordUniqueId() As String
		Get
			Return CStr(Me.ViewState("BaseEmploymentHistoryRecordControl_Rec"))
		End Get
		Set(ByVal value As String)
			Me.ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
		End Set
	End Property

	''' <summary>
	''' A typed view of the base class's _DataSource field; the getter casts it to
	''' EmploymentHistoryRecord.
	''' </summary>
	Public Property DataSource() As EmploymentHistoryRecord
		Get
			Return CType(MyBase._DataSource, EmploymentHistoryRecord)
		End Get
		Set(ByVal value As EmploymentHistoryRecord)
			Me._DataSource = value
		End Set
	End Property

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

	Public Property PageSize() As Integer
		Get
			Return Me._PageSize
		End Get
		Set(ByVal value As Integer)
			Me._PageSize = value
		End Set
	End Property

	Public Property TotalRecords() As Integer
		Get
			Return Me._TotalRecords
		End Get
		Set(ByVal value As Integer)
			' TotalPages is refreshed only when PageSize is positive, so PageSize must be set
			' first. For example, 45 records with PageSize 10 gives Ceiling(4.5) = 5 pages; with
			' PageSize 0, TotalPages keeps its old value.
			If Me.PageSize > 0 Then
				Me.TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(Me.PageSize)))
			End If
			Me._TotalRecords = value
		End Set
	End Property

	Public Property DisplayLastPage() As Boolean
		Get
			Return Me._DisplayLastPage
		End Get
		Set(ByVal value As Boolean)
			Me._DisplayLastPage = value
		End Set
	End Property

#Region "Helper Properties"
	
	''' <summary>
	''' Each helper property searches the control tree by ID on every access; nothing is cached.
	''' </summary>
	Public ReadOnly Property ApplicantID() As BaseClasses.Web.UI.WebControls.QuickSelector
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), BaseClasses.Web.UI.WebControls.QuickSelector)
		End Get
	End Property
	
	Public ReadOnly Property ApplicantIDLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
	Public ReadOnly Property DateLeft() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	
	Public ReadOnly Property DateLeftLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
	Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	
	Public ReadOnly Property DateStartedLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
	Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	
	Public ReadOnly Property EmployerLocationLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
	Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	
	Public ReadOnly Property EmployerNameLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
	Public ReadOnly Property JobTitle() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	
	Public ReadOnly Property JobTitleLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	
	Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
#End Region

#Region "ModifyRedirectURL"

	Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
		 
		' This overload has no includeSession argument; the four-argument overload passes it on.
		Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
	
	''' <summary>
	''' Goes to this control's own four-argument EvaluateExpressions, which tries to load the record
	''' before the placeholders are evaluated.
	''' </summary>
	Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
		Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

     ''' <summary>
     ''' Failures in GetRecord are swallowed. A missing record matters only when the URL contains a
     ''' { placeholder, in which case an error is thrown; a URL without braces is passed on with a
     ''' Nothing record.
     ''' </summary>
     Public Overrides Function EvaluateExpressions( ByVal url As String,  ByVal arg As String,  ByVal bEncrypt As Boolean ) As String
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >=0 Then          
            Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        Return EvaluateExpressions(url, arg, CType(rec,IRecord), bEncrypt)

    End Function
    
    Public Overrides Function EvaluateExpressions( ByVal url As String,  ByVal arg As String,  ByVal bEncrypt As Boolean , ByVal includeSession as Boolean) As String

        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >=0 Then          
            Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If     
        ' With includeSession True the four-argument overload is used; with False, an extra False
        ' argument selects the five-argument overload.
        If includeSession Then
            return EvaluateExpressions(url, arg, CType(rec,IRecord), bEncrypt)
        Else
            return EvaluateExpressions(url, arg, CType(rec,IRecord), bEncrypt, False)
        End If
	End Function


    ''' <summary>
    ''' Prefers the loaded DataSource, then a fetch by RecordUniqueId, and throws only when neither
    ''' is available.
    ''' </summary>
    Public Overridable Function GetRecord() As EmploymentHistoryRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        If Not RecordUniqueId Is Nothing Then
            Return EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
        End If
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    ''' <summary>
    ''' Shadows the base Page so this class can call BaseApplicationPage members such as Encrypt,
    ''' Decrypt and GetResourceValue without casting each time.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

#End Region

End Class

End Namespace
