#Region "Imports statements"

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Resources
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
#End Region

Namespace Controls.Group_By_JobOpenings_Table

''' <summary>
''' The base class for the ApplicationsTableControlRow control on the 
''' JobOpenings page.
''' </summary>
''' <remarks>
''' </remarks>
Public Class BaseApplicationsTableControlRow
        Inherits BaseApplicationRecordControl

	''' <summary>
	''' This delegate is bound to this instance when the row is constructed, so formula evaluation
	''' passed elsewhere runs against this row.
	''' </summary>
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

	''' <summary>
	''' Setup the event handler for due to changes resulting from server round trips.
	''' </summary>
	''' <remarks>
	''' The "Init" event occurs before "Load" event.
	''' </remarks>	
	Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
	End Sub

	''' <summary>
	''' Read state based on client changes.
	''' </summary>
	''' <remarks>
	''' Client changes can be Checkbox.Checked, TextBox.Text, and so on, 
	''' </remarks>	
	Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
	End Sub

#End Region

	Public Overridable Sub LoadData()
		' A Nothing or whitespace-only id means no stored record, so a blank id never reaches
		' GetRecord.
		If (Me.RecordUniqueId IsNot Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
			' Returning here keeps the empty record below from replacing the fetched one.
			Me.DataSource = Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
			Return
		End If

		' This record is unsaved. DataBind leaves IsNewRecord True for it unless the record
		' reports IsCreated.
		Me.DataSource = New Business.ApplicationsRecord()
	End Sub

	Public Overrides Sub DataBind()
		MyBase.DataBind()

		' Session-held control state is cleared before the Set* calls rewrite every field from
		' DataSource.
		Me.ClearControlsFromSession()

		' Make sure that the DataSource is initialized.
		If Me.DataSource Is Nothing Then
			' With no record, the fields keep their previous text, and IsNewRecord and
			' RecordUniqueId are left as they were.
			Return
		End If

		' Each value setter runs before its label setter. Only SetSSNLabel writes text; the other
		' label setters are empty hooks for overrides. Photo has no label.
		Me.SetAddress()
		Me.SetAddressLabel()
		Me.SetAvaliableToStart()
		Me.SetAvaliableToStartLabel()
		Me.SetCity()
		Me.SetCityLabel()
		Me.SetEmailAddress()
		Me.SetEmailAddressLabel()
		Me.SetFirstName()
		Me.SetFirstNameLabel()
		Me.SetHomePhone()
		Me.SetHomePhoneLabel()
		Me.SetLastName()
		Me.SetLastNameLabel()
		Me.SetPhoto()
		Me.SetSSN()
		Me.SetSSNLabel()
		Me.SetState()
		Me.SetStateLabel()
		Me.SetWorkPhone()
		Me.SetWorkPhoneLabel()
		Me.SetZIP()
		Me.SetZIPLabel()

		' setup IsNewRecord.
		Me.IsNewRecord = True
		' Only a record that reports IsCreated counts as existing. RecordUniqueId is then
		' refreshed to the key's XML form, which Delete reads back with KeyValue.XmlToKey.
		If Me.DataSource.IsCreated Then
			Me.IsNewRecord = False
			' A created record without an ID keeps the RecordUniqueId already held in view state.
			If (Not Me.DataSource.GetID Is Nothing) Then
				 Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
			End If
		End If

		Dim bChanged As Boolean = False
	End Sub

	Public Overridable Sub SetAddress()
	
		' The Specified flag chooses between the record's formatted value and the column default's
		' formatted value. Only the record's value passes through HtmlEncode here.
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.Address)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.Address.Text = formattedValue
		Else
			Me.Address.Text = Business.BaseApplicationsTable.Address.Format(Business.BaseApplicationsTable.Address.DefaultValue)
		End If

		' Empty or whitespace text becomes a non-breaking space, so the field always renders some
		' content. The entity is assigned after encoding, so it is written to the page as-is.
		If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
			Me.Address.Text = "&nbsp;"
		End If

	End Sub

	''' <summary>
	''' This setter follows the same Specified, default and &amp;nbsp; rules as SetAddress.
	''' </summary>
	Public Overridable Sub SetAvaliableToStart()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.AvaliableToStart)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.AvaliableToStart.Text = formattedValue
		Else
			Me.AvaliableToStart.Text = Business.BaseApplicationsTable.AvaliableToStart.Format(Business.BaseApplicationsTable.AvaliableToStart.DefaultValue)
		End If

		If Me.AvaliableToStart.Text Is Nothing OrElse Me.AvaliableToStart.Text.Trim = "" Then
			Me.AvaliableToStart.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetCity()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.City)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.City.Text = formattedValue
		Else
			Me.City.Text = Business.BaseApplicationsTable.City.Format(Business.BaseApplicationsTable.City.DefaultValue)
		End If

		If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
			Me.City.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetEmailAddress()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.EmailAddress)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.EmailAddress.Text = formattedValue
		Else
			Me.EmailAddress.Text = Business.BaseApplicationsTable.EmailAddress.Format(Business.BaseApplicationsTable.EmailAddress.DefaultValue)
		End If

		If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
			Me.EmailAddress.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetFirstName()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.FirstName)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.FirstName.Text = formattedValue
		Else
			Me.FirstName.Text = Business.BaseApplicationsTable.FirstName.Format(Business.BaseApplicationsTable.FirstName.DefaultValue)
		End If

		If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then
			Me.FirstName.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetHomePhone()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.HomePhone)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.HomePhone.Text = formattedValue
		Else
			Me.HomePhone.Text = Business.BaseApplicationsTable.HomePhone.Format(Business.BaseApplicationsTable.HomePhone.DefaultValue)
		End If

		If Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim = "" Then
			Me.HomePhone.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetLastName()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.LastName)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.LastName.Text = formattedValue
		Else
			Me.LastName.Text = Business.BaseApplicationsTable.LastName.Format(Business.BaseApplicationsTable.LastName.DefaultValue)
		End If

		If Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "" Then
			Me.LastName.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetPhoto()

		' The client handlers and the image URL are set only when the record has a photo.
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
			Me.Photo.Attributes.Add("onclick", "gPersist=true;")
			Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
			Dim fieldName As String = System.Web.HttpUtility.HtmlEncode(Business.BaseApplicationsTable.Photo.Name)
			If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
				fieldName = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
			End If
			' The popup call is built as a JavaScript string inside an attribute. Doubled VB
			' quotes produce the outer quotes, and \" produces the quotes around each argument of
			' PageMethods.GetImage inside it. The table name, the record id and the column name
			' are passed through Page.Encrypt, and the id is URL-encoded before it is encrypted.
			' GetID is dereferenced without a Nothing check, so a record that reports
			' PhotoSpecified must also have an ID.
			Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & _
				Me.Page.Encrypt("Applications", True) & "\"", \""" & _
				Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) & "\"", \""" & _
				Me.Page.Encrypt("Photo", True) & "\"", \""" & _
				NetUtils.EncodeStringForHtmlDisplay(fieldName.Substring(0, fieldName.Length)) & "\"", \""" & _
				Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & _
				"\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
			' The thumbnail URL uses the key's XML form (ToXmlString), while the hover popup above
			' uses GetID.ToString. The two forms are not interchangeable.
			Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(Business.BaseApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
			Me.Photo.Visible = True
		Else
			' Without a photo the Image control is hidden, and no handlers are attached.
			Me.Photo.Visible = False
		End If

	End Sub

	''' <summary>
	''' This setter follows the same rules as SetAddress. The value is shown as the record formats
	''' it, with no masking in this class.
	''' </summary>
	Public Overridable Sub SetSSN()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.SSN)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.SSN.Text = formattedValue
		Else
			Me.SSN.Text = Business.BaseApplicationsTable.SSN.Format(Business.BaseApplicationsTable.SSN.DefaultValue)
		End If

		If Me.SSN.Text Is Nothing OrElse Me.SSN.Text.Trim = "" Then
			Me.SSN.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetState()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.State)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.State.Text = formattedValue
		Else
			Me.State.Text = Business.BaseApplicationsTable.State.Format(Business.BaseApplicationsTable.State.DefaultValue)
		End If

		If Me.State.Text Is Nothing OrElse Me.State.Text.Trim = "" Then
			Me.State.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetWorkPhone()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.WorkPhone)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.WorkPhone.Text = formattedValue
		Else
			Me.WorkPhone.Text = Business.BaseApplicationsTable.WorkPhone.Format(Business.BaseApplicationsTable.WorkPhone.DefaultValue)
		End If

		If Me.WorkPhone.Text Is Nothing OrElse Me.WorkPhone.Text.Trim = "" Then
			Me.WorkPhone.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetZIP()
	
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
			Dim formattedValue As String = Me.DataSource.Format(Business.BaseApplicationsTable.ZIP)
			formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

			Me.ZIP.Text = formattedValue
		Else
			Me.ZIP.Text = Business.BaseApplicationsTable.ZIP.Format(Business.BaseApplicationsTable.ZIP.DefaultValue)
		End If

		If Me.ZIP.Text Is Nothing OrElse Me.ZIP.Text.Trim = "" Then
			Me.ZIP.Text = "&nbsp;"
		End If

	End Sub

	Public Overridable Sub SetAddressLabel()
	End Sub

	Public Overridable Sub SetAvaliableToStartLabel()
	End Sub

	Public Overridable Sub SetCityLabel()
	End Sub

	Public Overridable Sub SetEmailAddressLabel()
	End Sub

	Public Overridable Sub SetFirstNameLabel()
	End Sub

	Public Overridable Sub SetHomePhoneLabel()
	End Sub

	Public Overridable Sub SetLastNameLabel()
	End Sub

	Public Overridable Sub SetSSNLabel()

		' The label is the result of evaluating the quoted string literal "Social Security"
		' against this row's record. The other labels keep their markup text.
		SSNLabel.Text = Me.EvaluateFormula("""Social Security""")
	End Sub

	Public Overridable Sub SetStateLabel()
	End Sub

	Public Overridable Sub SetWorkPhoneLabel()
	End Sub

	Public Overridable Sub SetZIPLabel()
	End Sub
	
#Region "Helper Properties"

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula( _
	        ByVal formula As String, _
	        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
	        ByVal format As String, _
	        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
	        ByVal includeDS As Boolean, _
	        ByVal e As FormulaEvaluator) As String


		' When no evaluator is passed, a new one is created for each call. A passed evaluator is
		' reused, but its Variables are cleared first, so variables from an earlier call never
		' carry over into this one.
		If e Is Nothing Then e = New FormulaEvaluator(Nothing)
		e.Variables.Clear()

		Dim retVal As Object
		If variables IsNot Nothing Then
			For Each entry As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
				 e.Variables.Add(entry.Key, entry.Value)
			Next
		End If

		' Nothing here means the formula is evaluated against this row's record.
		If dataSourceForEvaluate Is Nothing Then
			e.DataSource = Me.DataSource
		Else
			e.DataSource = dataSourceForEvaluate
		End If

		e.CallingControl = Me

		retVal = e.Evaluate(formula)
		' A Nothing result becomes an empty string, so callers never receive Nothing.
		If retVal Is Nothing Then Return ""

		If Not String.IsNullOrEmpty(format) Then
			' The format argument is applied only when the formula has no Format( call of its own,
			' so a value is never formatted twice. For example, the formula "Format(Total, ""c"")"
			' with format "n2" returns the evaluator's output unchanged.
			If (String.IsNullOrEmpty(formula)) OrElse (formula.IndexOf("Format(") < 0) Then
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retVal, format)
			End If
		End If
		Return retVal.ToString()

	End Function


	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula( _
	        ByVal formula As String, _
	        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
	        ByVal format As String, _
	        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
	        ByVal includeDS As Boolean) As String

		' The overloads fill in missing arguments: includeDS defaults to True, and format,
		' variables and the evaluator default to Nothing.
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula( _
	        ByVal formula As String, _
	        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
	        ByVal format As String, _
	        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object) _
	        ) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula( _
	        ByVal formula As String, _
	        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
	        ByVal format As String _
	        ) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula( _
	        ByVal formula As String, _
	        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
	        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
	        ByVal e As FormulaEvaluator _
	        ) As String

		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
	End Function

	''' <summary>
	''' Evaluates Formula.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	End Function


#End Region

#Region "Clean Up Session Context of the Active Form Sections"

	''' <summary>
	''' Register the Postback Calls for this Control.
	''' </summary>
	Public Overridable Sub RegisterPostback()

	End Sub

	Public Overridable Sub SaveData()

		' The record is reloaded from the table, or recreated empty, before any UI values are
		' copied. The save therefore starts from the stored values rather than the copy bound at
		' render time.
		Me.LoadData()

		Dim parentRow As JobOpeningsTableControlRow = _
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, _
						"JobOpeningsTableControlRow"),  _
					JobOpeningsTableControlRow)

		' If the parent row has not loaded its record in this request, it is loaded here so that
		' its ID can be read.
		If Not IsNothing(parentRow) AndAlso IsNothing(parentRow.DataSource) Then
			parentRow.LoadData()		
		End If

		' Saving with no parent row or no parent record fails with the localized Err:NoParentRecId
		' message. Nothing has been written at this point.
		If IsNothing(parentRow) OrElse IsNothing(parentRow.DataSource) Then
			Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
		End If

		' The foreign key is copied from the parent on every save. The applicant therefore always
		' belongs to the opening of the row it is shown under, whatever the record held before.
		Me.DataSource.JobOpeningID = parentRow.DataSource.ID0

		' Validate is an override hook and runs before any UI value is copied into the record.
		Me.Validate()

		Me.GetUIData()
		' Save runs, and the enclosing table is flagged, only when a value changed. This row's own
		' flags are set unconditionally below, so the row still reloads in PreRender without a
		' save.
		If (Me.DataSource.IsAnyValueChanged()) Then
			Me.DataSource.Save()
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), Controls.Group_By_JobOpenings_Table.ApplicationsTableControl).DataChanged = True
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), Controls.Group_By_JobOpenings_Table.ApplicationsTableControl).ResetData = True

		End If

		Me.DataChanged = True
		Me.ResetData = True
	End Sub

	''' <summary>
	''' Retrieves data from UI controls.
	''' </summary>
	Public Overridable Sub GetUIData()
		' The Get* methods are empty hooks because every field is a read-only Literal. With them
		' unchanged, the only value this class writes into the record before Save is JobOpeningID.
		Me.GetAddress()
		Me.GetAvaliableToStart()
		Me.GetCity()
		Me.GetEmailAddress()
		Me.GetFirstName()
		Me.GetHomePhone()
		Me.GetLastName()
		Me.GetSSN()
		Me.GetState()
		Me.GetWorkPhone()
		Me.GetZIP()

	End Sub

	''' <summary>
	''' Write the value from the Address field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetAddress()
	End Sub

	''' <summary>
	''' Write the value from the AvaliableToStart field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetAvaliableToStart()
	End Sub

	''' <summary>
	''' Write the value from the City field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetCity()
	End Sub

	''' <summary>
	''' Write the value from the EmailAddress field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetEmailAddress()
	End Sub

	''' <summary>
	''' Write the value from the FirstName field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetFirstName()
	End Sub

	''' <summary>
	''' Write the value from the HomePhone field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetHomePhone()
	End Sub

	''' <summary>
	''' Write the value from the LastName field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetLastName()
	End Sub

	''' <summary>
	''' Write the value from the SSN field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetSSN()
	End Sub

	''' <summary>
	''' Write the value from the State field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetState()
	End Sub

	''' <summary>
	''' Write the value from the WorkPhone field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetWorkPhone()
	End Sub

	''' <summary>
	''' Write the value from the ZIP field in the UI into the Business Record object.
	''' </summary>
	Public Overridable Sub GetZIP()
	End Sub

	''' <summary>
	''' Create a where clause for the previous UI state.
	''' </summary>
	''' <remarks>
	''' This is used to determine if the state of the controls has changed 
	''' (and therefore needs to be saved)
	''' </remarks>
	Public Overridable Function CreateWhereClause() As WhereClause
		Dim wc As WhereClause = Nothing
		Dim ItemSelected As Boolean = False ' Used For Control With No "None" Value
		Dim isFilterApplied As Boolean = False
		Return wc
	End Function

#Region "Helper Functions"

	''' <summary>
	''' Validate Method.
	''' </summary>
	Public Overridable Sub Validate()
		'Replace this method in the subclass to validate any specific controls.
	End Sub

	Public Overridable Sub Delete()
		' An unsaved row has nothing stored, so Delete returns without touching the table or the
		' parent flags.
		If Me.IsNewRecord = True Then
            Return
		End If

		' RecordUniqueId holds the key in the XML form written by DataBind.
		Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

		Business.BaseApplicationsTable.DeleteRecord(pk)

		' The enclosing ApplicationsTableControl is flagged only after the record is deleted.
		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), Controls.Group_By_JobOpenings_Table.ApplicationsTableControl).DataChanged = True
		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), Controls.Group_By_JobOpenings_Table.ApplicationsTableControl).ResetData = True
	End Sub

#End Region

	''' <summary>
	''' Handles Rendering of the control
	''' </summary>
	''' <remarks>
	''' Responsible for clearing the cache and force the firing of the Bind.
	''' </remarks>	
	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
		Try
			' Loading and binding share one transaction, and EndTransaction in Finally closes it
			' even when they throw.
			DbUtils.StartTransaction
			Me.RegisterPostback()

			' Rebinding is skipped while the page reports an error. It otherwise happens on a page
			' refresh, or when a save or delete set DataChanged or ResetData.
			If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData ) Then
					Me.LoadData
					Me.DataBind()
			End If
		Catch ex As Exception
			' Any exception becomes a client alert showing its message instead of propagating, so
			' the page still renders.
			Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try

	End Sub

	''' <summary>
	''' Saves the controls contents to user's session
	''' </summary>
	Protected Overrides Sub SaveControlsToSession()
		MyBase.SaveControlsToSession()

	End Sub

	''' <summary>
	''' Clears the control content in the user's sessions.
	''' </summary>
	Protected Overrides Sub ClearControlsFromSession()
		MyBase.ClearControlsFromSession()
	End Sub

	''' <summary>
	''' Load the ViewState
	''' </summary>
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		MyBase.LoadViewState(savedState)

		' IsNewRecord is kept as the Boolean.ToString text ("True" or "False"), which
		' Boolean.Parse reads back. A missing or blank entry leaves the current value.
		Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
		If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
			Me.IsNewRecord = Boolean.Parse(isNewRecord)
		End If
		' A missing or blank checksum leaves CheckSum unchanged.
		Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
		If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
			Me.CheckSum = myCheckSum
		End If

	End Sub

	''' <summary>
	''' Save the ViewState.
	''' </summary>
	Protected Overrides Function SaveViewState() As Object
			' These entries are written before MyBase.SaveViewState so that they are part of the
			' state it returns.
			Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
			Me.ViewState("CheckSum") = Me.CheckSum

		Return MyBase.SaveViewState()
	End Function

	Public Overridable Property PreviousUIData() As System.Collections.Hashtable
		Get
			Return _PreviousUIData
		End Get
		Set(ByVal value As System.Collections.Hashtable)
			_PreviousUIData = value
		End Set
	End Property
	''' <summary>
	''' This table is not kept in view state; it starts empty on every request.
	''' </summary>
	Private _PreviousUIData As New System.Collections.Hashtable

	Public Property RecordUniqueId() As String
		Get
			' The key lives in view state so that it survives postbacks. The result is Nothing
			' until a value is set.
			Return ViewState("BaseApplicationsTableControlRow_Rec")
		End Get
		Set(ByVal value As String)
			ViewState("BaseApplicationsTableControlRow_Rec") = value
		End Set
	End Property

	''' <summary>
	''' The DataSource that this control is bound to.
	''' </summary>
	Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
		Get
			' This property shadows the base DataSource but reads and writes the same _DataSource
			' field, so both see the same object. The cast fails for any other record type.
			Return CType(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord)
		End Get
		Set(ByVal value As JobApplicationSystem.Business.ApplicationsRecord)
			Me._DataSource = value
		End Set
	End Property

#Region "Section Properties"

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
	''' Total  pages for section Row.
	''' </summary>
	''' <remarks>
	''' Used to go to the last page when the current page is reloaded.
	''' </remarks>
	Public Property TotalPages() As Integer
		Get
			Return _TotalPages
		End Get
		Set(ByVal Value As Integer)
			_TotalPages = Value
		End Set
	End Property
	Private _TotalPages As Integer
	''' <summary>
	''' Page index for section Row.
	''' </summary>
	''' <remarks>
	''' Used to go to the last page when the current page is reloaded.
	''' </remarks>
	Public Property PageIndex() As Integer
		Get
			Return _PageIndex
		End Get
		Set(ByVal Value As Integer)
			_PageIndex = Value
		End Set
	End Property
	Private _PageIndex As Integer
	''' <summary>
	''' Last page display for section Row.
	''' </summary>
	''' <remarks>
	''' Used to go to the last page when the current page is reloaded.
	''' </remarks>
	Public Property DisplayLastPage() As Boolean
		Get
			Return _DisplayLastPage
		End Get
		Set(ByVal Value As Boolean)
			_DisplayLastPage = Value
		End Set
	End Property
	Private _DisplayLastPage As Boolean
#End Region

#End Region


#Region "Auto-Generated Accessors"

' User shall not be able to edit these properties, unless they are shown in another container field
#Region "User shall not be able to edit these properties, unless they are shown in another container field"

	''' <summary>
	''' Control Address
	''' </summary>
	Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
		Get
			' Each accessor searches the control tree on every call, and nothing is cached.
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control AddressLabel
	''' </summary>
	Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control AvaliableToStart
	''' </summary>
	Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control AvaliableToStartLabel
	''' </summary>
	Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control City
	''' </summary>
	Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control CityLabel
	''' </summary>
	Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control EmailAddress
	''' </summary>
	Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control EmailAddressLabel
	''' </summary>
	Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control FirstName
	''' </summary>
	Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control FirstNameLabel
	''' </summary>
	Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control HomePhone
	''' </summary>
	Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control HomePhoneLabel
	''' </summary>
	Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control LastName
	''' </summary>
	Public ReadOnly Property LastName() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control LastNameLabel
	''' </summary>
	Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control Photo
	''' </summary>
	Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
		End Get
	End Property

	''' <summary>
	''' Control SSN
	''' </summary>
	Public ReadOnly Property SSN() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control SSNLabel
	''' </summary>
	Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control State
	''' </summary>
	Public ReadOnly Property State() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control StateLabel
	''' </summary>
	Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control WorkPhone
	''' </summary>
	Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control WorkPhoneLabel
	''' </summary>
	Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

	''' <summary>
	''' Control ZIP
	''' </summary>
	Public ReadOnly Property ZIP() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	''' <summary>
	''' Control ZIPLabel
	''' </summary>
	Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property

#End Region

#Region "Helper Properties"
	
	''' <summary>
	''' Replace the expressions in the URL
	''' </summary>
	''' <param name="url">URL for the Page</param>
	''' <param name="arg">Argument to the Page</param>
	''' <param name="bEncrypt">Boolean Flag to encrypt the value or not</param>
	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
		Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
		
	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
		Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
	End Function
		
	''' <summary>
	''' Replace the expressions in the URL
	''' </summary>
	''' <param name="url">URL for the Page</param>
	''' <param name="arg">Argument to the Page</param>
	''' <param name="bEncrypt">Boolean Flag to encrypt the value or not</param>
	Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
		Dim rec As Business.ApplicationsRecord = Nothing
		Try
			' A failure in GetRecord is swallowed. A missing record only raises an error when the
			' URL contains "{", which marks expressions that need record data.
			rec = Me.GetRecord()
		Catch
		End Try
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If

		Return EvaluateExpressions(url, arg, rec, bEncrypt)
	End Function
		
	Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
		Dim rec As Business.ApplicationsRecord = Nothing
		Try
			rec = Me.GetRecord()
		Catch
		End Try
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			' Localization.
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
	''' Returns the data record associated with this control.
	''' </summary>
	Public Overridable Function GetRecord() As Business.ApplicationsRecord
		' The bound record is returned first, then a fetch by RecordUniqueId, and Nothing when
		' neither exists. Unlike LoadData, this passes an empty id on to GetRecord.
		If Me.DataSource IsNot Nothing Then
			Return Me.DataSource
		End If
		
		If Me.RecordUniqueId IsNot Nothing Then
			Return Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
		End If
		
		Return Nothing
	End Function

	Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
		Get
			' CType throws InvalidCastException when the hosting page is not a
			' BaseApplicationPage.
			Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
		End Get
	End Property

#End Region

#End Region

End Class

End Namespace
