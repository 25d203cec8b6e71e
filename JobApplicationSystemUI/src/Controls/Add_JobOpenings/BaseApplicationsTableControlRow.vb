' Implements one editable row in a grid of Applications records that belong to a job opening shown
' elsewhere on the same page. On each PreRender, inside a database transaction, LoadData picks the
' record and DataBind fills every control. The record is fetched by the primary-key XML kept in
' RecordUniqueId, or a fresh record is created. Each Set method fills its control in a fixed order
' of preference: values held in PreviousUIData first, then the record's own value, then the column
' default. SaveData reverses the flow: it reloads the record, links it to the parent job opening,
' parses the controls back through the Get methods, saves if anything changed, and flags both the
' row and the parent table control for rebinding. RecordUniqueId, IsNewRecord and CheckSum survive
' postbacks through ViewState, so a row knows which record it edits on the next request.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Add_JobOpenings

#Region "Section 1: Do not modify this section."

Public Class BaseApplicationsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Delegate bound to this row's EvaluateFormula, so code that receives it evaluates formulas
    ''' against this row's ApplicationsRecord whenever no other record is supplied.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ' To customize, override this method in ApplicationsTableControlRow.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    End Sub

    ' To customize, override this method in ApplicationsTableControlRow.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The script returns the result of confirm, so choosing Cancel in the browser stops the
        ' postback and DeleteRowButton_Click never runs; the prompt text comes from the
        ' DeleteRecordConfirm resource.
        Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

        ' Register the event handlers.
        AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
        ' These handlers are attached on every Load; the Set methods for the text fields attach
        ' their TextChanged handler again during DataBind, except when they return early with a
        ' value from PreviousUIData.
        AddHandler Me.State.SelectedIndexChanged, AddressOf State_SelectedIndexChanged
        AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
        AddHandler Me.AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
        AddHandler Me.City.TextChanged, AddressOf City_TextChanged
        AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
        AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
        AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
        AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
        AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
        AddHandler Me.SSN.TextChanged, AddressOf SSN_TextChanged
        AddHandler Me.WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
        AddHandler Me.ZIP.TextChanged, AddressOf ZIP_TextChanged
    End Sub

    'To customize, override this method in ApplicationsTableControlRow.
    Public Overridable Sub LoadData()
        ' A Nothing, empty or all-blank RecordUniqueId means no saved record is known for this
        ' row, so the else path builds an unsaved record instead of querying the table.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' A freshly constructed record is not yet created in the database, which is what makes
        ' DataBind set IsNewRecord to True for this row.
        Me.DataSource = New ApplicationsRecord()
    End Sub

    ''' <summary>
    ''' Runs the base binding first, then drops any control values held in Session, then fills each
    ''' control from the current DataSource, and only last records whether the row is new.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Called before the Nothing check, so session-held control values are cleared even when
        ' there is no record to bind.
        Me.ClearControlsFromSession()

        'Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no record, the controls keep their previous contents and IsNewRecord and
            ' RecordUniqueId are left unchanged.
            Return
        End If

        ' Call the Set methods for each controls on the panel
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
        Me.SetImage()
        Me.SetImageLabel()
        Me.SetLastName()
        Me.SetLastNameLabel()
        Me.SetPhotoImage()
        Me.SetPhotoLabel()
        Me.SetSSN()
        Me.SetSSNLabel()
        Me.SetState()
        Me.SetStateLabel()
        Me.SetWorkPhone()
        Me.SetWorkPhoneLabel()
        Me.SetZIP()
        Me.SetZIPLabel()
        Me.SetDeleteRowButton()

        ' A record that exists in the database clears IsNewRecord and refreshes RecordUniqueId
        ' from its key, which lets the next LoadData fetch the same record again; for an unsaved
        ' record IsNewRecord stays True and RecordUniqueId is not touched.
        IsNewRecord = True
        If Me.DataSource.IsCreated Then
            IsNewRecord = False

            If Not Me.DataSource.GetID Is Nothing Then
                RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order of preference: a value held in PreviousUIData under the control's ID wins, even over
    ''' the database. If the record has the column specified, its formatted value is shown.
    ''' Otherwise the column default is formatted and shown. For example, if PreviousUIData maps the
    ''' Address ID to "12 Main St", that text is shown whatever the stored address is.
    ''' </summary>
    Public Overridable Sub SetAddress()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.Address.ID) Then
            Me.Address.Text = PreviousUIData(Me.Address.ID).ToString
            Return
        End If

        ' AddressSpecified is False for a column the record does not carry, which is normal for a
        ' new record, so the default value branch is taken.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.Address)
            Me.Address.Text = formattedValue
        Else

            Me.Address.Text = BaseApplicationsTable.Address.Format(BaseApplicationsTable.Address.DefaultValue)
        End If

        ' Reached only on the record or default paths; the early return above leaves attachment to
        ' Control_Load.
        AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
    End Sub

    ''' <summary>
    ''' Uses the same preference order as SetAddress, but also wires a client-side date helper to
    ''' the box.
    ''' </summary>
    Public Overridable Sub SetAvaliableToStart()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.AvaliableToStart.ID) Then
            Me.AvaliableToStart.Text = PreviousUIData(Me.AvaliableToStart.ID).ToString
            Return
        End If

        ' The pattern comes from the current culture, for example "M/d/yyyy" becomes "m/d/yyyy".
        ' Single quotes are stripped so the pattern cannot close the single-quoted script
        ' argument. Because this line follows the early return, a value restored from
        ' PreviousUIData gets no onkeyup helper on that bind.
        Me.AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.AvaliableToStart)
            Me.AvaliableToStart.Text = formattedValue
        Else

            Me.AvaliableToStart.Text = BaseApplicationsTable.AvaliableToStart.Format(BaseApplicationsTable.AvaliableToStart.DefaultValue)
        End If

        AddHandler Me.AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
    End Sub

    ''' <summary>
    ''' The remaining text setters (City, EmailAddress, FirstName, HomePhone, Image, LastName, SSN,
    ''' WorkPhone, ZIP) follow the SetAddress rules exactly: held UI value, then record value, then
    ''' formatted column default.
    ''' </summary>
    Public Overridable Sub SetCity()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.City.ID) Then
            Me.City.Text = PreviousUIData(Me.City.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.City)
            Me.City.Text = formattedValue
        Else

            Me.City.Text = BaseApplicationsTable.City.Format(BaseApplicationsTable.City.DefaultValue)
        End If

        AddHandler Me.City.TextChanged, AddressOf City_TextChanged
    End Sub

    ''' <summary>
    ''' An empty record value is still "specified" if the record carries it, so it is shown as the
    ''' record formats it rather than being replaced by the default.
    ''' </summary>
    Public Overridable Sub SetEmailAddress()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.EmailAddress.ID) Then
            Me.EmailAddress.Text = PreviousUIData(Me.EmailAddress.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.EmailAddress)
            Me.EmailAddress.Text = formattedValue
        Else

            Me.EmailAddress.Text = BaseApplicationsTable.EmailAddress.Format(BaseApplicationsTable.EmailAddress.DefaultValue)
        End If

        AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
    End Sub

    Public Overridable Sub SetFirstName()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.FirstName.ID) Then
            Me.FirstName.Text = PreviousUIData(Me.FirstName.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.FirstName)
            Me.FirstName.Text = formattedValue
        Else

            Me.FirstName.Text = BaseApplicationsTable.FirstName.Format(BaseApplicationsTable.FirstName.DefaultValue)
        End If

        AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
    End Sub

    Public Overridable Sub SetHomePhone()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.HomePhone.ID) Then
            Me.HomePhone.Text = PreviousUIData(Me.HomePhone.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.HomePhone)
            Me.HomePhone.Text = formattedValue
        Else

            Me.HomePhone.Text = BaseApplicationsTable.HomePhone.Format(BaseApplicationsTable.HomePhone.DefaultValue)
        End If

        AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
    End Sub

    ''' <summary>
    ''' The Image text box holds a text column, separate from the binary Photo column handled by
    ''' SetPhotoImage and GetPhoto.
    ''' </summary>
    Public Overridable Sub SetImage()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.Image.ID) Then
            Me.Image.Text = PreviousUIData(Me.Image.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ImageSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.Image)
            Me.Image.Text = formattedValue
        Else

            Me.Image.Text = BaseApplicationsTable.Image.Format(BaseApplicationsTable.Image.DefaultValue)
        End If

        AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
    End Sub

    Public Overridable Sub SetLastName()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.LastName.ID) Then
            Me.LastName.Text = PreviousUIData(Me.LastName.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.LastName)
            Me.LastName.Text = formattedValue
        Else

            Me.LastName.Text = BaseApplicationsTable.LastName.Format(BaseApplicationsTable.LastName.DefaultValue)
        End If

        AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
    End Sub

    ''' <summary>
    ''' Unlike the text setters, this one never consults PreviousUIData: the thumbnail always
    ''' reflects the stored Photo value, and the image is hidden when the record has no photo,
    ''' including for new rows.
    ''' </summary>
    Public Overridable Sub SetPhotoImage()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then

            ' Update the image source with the BinaryChunk to display a thumbnail from the database value
            Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")
            Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
            ' Tooltip text starts as the HTML-encoded column name and is passed into the rollover
            ' popup call below.
            Dim fldToolTip As String = HttpUtility.HtmlEncode(BaseApplicationsTable.Photo.Name)
            If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                fldToolTip = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
            End If
            ' The hover script saves the mouse position and schedules a popup whose content is
            ' fetched through PageMethods.GetImage. The table name, URL-encoded record key and
            ' column name are each passed through Page.Encrypt before being embedded, and the
            ' close-button caption comes from resources. The doubled and backslash-escaped quotes
            ' build a string that is itself script, quoted inside the delayRolloverPopup argument.
            Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Applications", True) & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()), True) & "\"", \""" & Me.Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fldToolTip.Substring(0, fldToolTip.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
            ' The thumbnail URL carries the key as its XML string, while the hover call above uses
            ' the key's ToString, so the two encodings must stay matched to what their server-side
            ' readers expect.
            Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(BaseApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)
            Me.PhotoImage.Visible = True
        Else
            Me.PhotoImage.Visible = False
        End If
    End Sub

    Public Overridable Sub SetSSN()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.SSN.ID) Then
            Me.SSN.Text = PreviousUIData(Me.SSN.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.SSN)
            Me.SSN.Text = formattedValue
        Else

            Me.SSN.Text = BaseApplicationsTable.SSN.Format(BaseApplicationsTable.SSN.DefaultValue)
        End If

        AddHandler Me.SSN.TextChanged, AddressOf SSN_TextChanged
    End Sub

    ''' <summary>
    ''' Chooses the value to select and always repopulates the list, even when the value comes from
    ''' PreviousUIData. A Nothing held in PreviousUIData is kept as Nothing, which leaves no
    ''' selection.
    ''' </summary>
    Public Overridable Sub SetState()
        Dim selectedValue As String = Nothing
        If Me.PreviousUIData.ContainsKey(Me.State.ID) Then
            If PreviousUIData(Me.State.ID) Is Nothing Then
                selectedValue = Nothing
            Else
                selectedValue = PreviousUIData(Me.State.ID).ToString
            End If
        ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then
            ' State is read from the record as its string form and matched against the list by
            ' value or display text in PopulateStateDropDownList.
            selectedValue = Me.DataSource.State.ToString
        ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            ' An already saved record with no State stays unselected rather than receiving the
            ' column default, so the default only fills rows that are not yet in the database.
            selectedValue = Nothing
        Else
            ' Set the default values
            selectedValue = (BaseApplicationsTable.State.DefaultValue)
        End If

        ' The list is rebuilt from scratch on every bind, so any item added at run time by
        ' State_SelectedIndexChanged is discarded on the next DataBind unless it matches the
        ' selected value.
        PopulateStateDropDownList(selectedValue, 100)
    End Sub

    Public Overridable Sub SetWorkPhone()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.WorkPhone.ID) Then
            Me.WorkPhone.Text = PreviousUIData(Me.WorkPhone.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.WorkPhone)
            Me.WorkPhone.Text = formattedValue
        Else

            Me.WorkPhone.Text = BaseApplicationsTable.WorkPhone.Format(BaseApplicationsTable.WorkPhone.DefaultValue)
        End If

        AddHandler Me.WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
    End Sub

    Public Overridable Sub SetZIP()
        ' Try to set the field control from UIData first
        If Me.PreviousUIData.ContainsKey(Me.ZIP.ID) Then
            Me.ZIP.Text = PreviousUIData(Me.ZIP.ID).ToString
            Return
        End If

        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseApplicationsTable.ZIP)
            Me.ZIP.Text = formattedValue
        Else

            Me.ZIP.Text = BaseApplicationsTable.ZIP.Format(BaseApplicationsTable.ZIP.DefaultValue)
        End If

        AddHandler Me.ZIP.TextChanged, AddressOf ZIP_TextChanged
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

    Public Overridable Sub SetImageLabel()
    End Sub

    Public Overridable Sub SetLastNameLabel()
    End Sub

    Public Overridable Sub SetPhotoLabel()
    End Sub

    Public Overridable Sub SetSSNLabel()
    End Sub

    Public Overridable Sub SetStateLabel()
    End Sub

    Public Overridable Sub SetWorkPhoneLabel()
    End Sub

    Public Overridable Sub SetZIPLabel()
    End Sub
		
    ''' <summary>
    ''' Every other overload funnels into this one. A caller-supplied evaluator is reused, but its
    ''' Variables are cleared first, so values from an earlier call cannot leak into this one. The
    ''' formula is evaluated against dataSourceForEvaluate, or this row's record when that is
    ''' Nothing. A Nothing result becomes "".
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If

        ' Clearing happens before copying, so when the same evaluator is passed in repeatedly,
        ' only the variables of the current call are visible.
        e.Variables.Clear()
        Dim result As Object
        If Not variables Is Nothing Then
            Dim myEnumerator As IEnumerator = variables.GetEnumerator()
            While myEnumerator.MoveNext()
                ' Enumerating an IDictionary(Of String, Object) yields KeyValuePair(Of String,
                ' Object) values, so this cast matches what the enumerator returns; Add throws if
                ' the evaluator already held a key, which the Clear above prevents.
                Dim pair As KeyValuePair(Of String, Object) = CType(myEnumerator.Current(), KeyValuePair(Of String, Object))
                e.Variables.Add(pair.Key, pair.Value)
            End While
        End If

        If dataSourceForEvaluate Is Nothing Then
            ' Me.DataSource may itself be Nothing here, for example before LoadData has run, in
            ' which case the evaluator gets no record.
            e.DataSource = CType(Me.DataSource, ApplicationsRecord)
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        ' The row is given to the evaluator as the calling control, so formula functions that need
        ' page or control context resolve against this row.
        e.CallingControl = Me
        result = e.Evaluate(formula)

        If result Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(result, format)
        Else
            Return result.ToString()
        End If
    End Function

    ''' <summary>
    ''' The overloads below only fill in defaults: includeDS becomes True unless given, and a
    ''' Nothing evaluator makes the main overload create a new FormulaEvaluator.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Passes Nothing as the format, so this overload returns the evaluator's result through
    ''' ToString with no extra formatting.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function


    ''' <summary>
    ''' Evaluates against this row's own record, since dataSourceForEvaluate is Nothing.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function


    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Empty hook that Control_PreRender calls on every request, before any rebinding, inside the
    ''' transaction.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    ''' <summary>
    ''' The order matters. The record is loaded so there is something to write into. The parent job
    ''' opening is found and loaded so its ID can become the foreign key. Validate runs before the
    ''' controls are parsed. Only then is the record saved, and only if some value changed.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Step 1: Make sure the record is loaded.
        LoadData()

        ' Step 2: Set the field values in the record. 
        Dim parentControl As JobOpeningsRecordControl = CType(Page.FindControlRecursively("JobOpeningsRecordControl"), JobOpeningsRecordControl)

        ' The parent record control is looked up by ID anywhere on the page; if it exists but has
        ' not loaded its record yet, it is asked to load now so its ID is available.
        If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
            parentControl.LoadData()
        End If

        ' A row cannot be saved unlinked: with no parent control or no parent record, the save
        ' stops with a localized error before anything is written.
        If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
            Throw New Exception(Me.Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
        End If
        ' Set the foreign key to the parent record ID to link the detail table record to the master table
        Me.DataSource.JobOpeningID = parentControl.DataSource.ID0

        ' Validate runs before GetUIData, so an override that checks values must read them from
        ' the controls, because the record does not yet hold the user's edits.
        Me.Validate()

        ' Load data from UI controls into the DataSource record
        Me.GetUIData()

        ' Save the data to the database
        If Me.DataSource.IsAnyValueChanged Then

            ' Saving only when IsAnyValueChanged avoids a database write for rows the user left
            ' alone; the parent table control is then flagged so it reloads its rows.
            Me.DataSource.Save()
            CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
            CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
        End If

        ' The row's own flags are set whether or not a save happened, so Control_PreRender reloads
        ' and rebinds this row either way.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies every editable control back into the record in the same field order used by DataBind;
    ''' each Get method relies on DataSource already being loaded, which SaveData ensures by calling
    ''' LoadData first.
    ''' </summary>
    Public Overridable Sub GetUIData()
        Me.GetAddress()
        Me.GetAvaliableToStart()
        Me.GetCity()
        Me.GetEmailAddress()
        Me.GetFirstName()
        Me.GetHomePhone()
        Me.GetImage()
        Me.GetLastName()
        Me.GetPhoto()
        Me.GetSSN()
        Me.GetState()
        Me.GetWorkPhone()
        Me.GetZIP()

    End Sub

    ''' <summary>
    ''' Parse converts the text according to the column's type; an empty box is passed as-is and its
    ''' handling is left to Parse.
    ''' </summary>
    Public Overridable Sub GetAddress()
        Me.DataSource.Parse(Me.Address.Text, BaseApplicationsTable.Address)
    End Sub

    Public Overridable Sub GetAvaliableToStart()
        Me.DataSource.Parse(Me.AvaliableToStart.Text, BaseApplicationsTable.AvaliableToStart)
    End Sub

    Public Overridable Sub GetCity()
        Me.DataSource.Parse(Me.City.Text, BaseApplicationsTable.City)
    End Sub

    Public Overridable Sub GetEmailAddress()
        Me.DataSource.Parse(Me.EmailAddress.Text, BaseApplicationsTable.EmailAddress)
    End Sub

    Public Overridable Sub GetFirstName()
        Me.DataSource.Parse(Me.FirstName.Text, BaseApplicationsTable.FirstName)
    End Sub

    Public Overridable Sub GetHomePhone()
        Me.DataSource.Parse(Me.HomePhone.Text, BaseApplicationsTable.HomePhone)
    End Sub

    Public Overridable Sub GetImage()
        Me.DataSource.Parse(Me.Image.Text, BaseApplicationsTable.Image)
    End Sub

    Public Overridable Sub GetLastName()
        Me.DataSource.Parse(Me.LastName.Text, BaseApplicationsTable.LastName)
    End Sub

    Public Overridable Sub GetPhoto()
        ' All three checks must pass: a file was posted, its name is non-empty and it has content.
        ' If the user picks no file, the stored photo is left untouched rather than cleared.
        If Not Me.Photo.PostedFile Is Nothing AndAlso Me.Photo.PostedFile.FileName.Length > 0 AndAlso Me.Photo.PostedFile.ContentLength > 0 Then
            Dim fileContent As Byte() = Utils.MiscUtils.GetFileContent(Me.Photo.PostedFile)
            Me.DataSource.Parse(fileContent, BaseApplicationsTable.Photo)
        End If
    End Sub


    Public Overridable Sub GetSSN()
        Me.DataSource.Parse(Me.SSN.Text, BaseApplicationsTable.SSN)
    End Sub

    Public Overridable Sub GetState()
        ' The selection is read from the page request through MiscUtils rather than from
        ' State.SelectedValue, so the value the browser posted is what gets parsed into the
        ' record.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.State), BaseApplicationsTable.State)
    End Sub

    Public Overridable Sub GetWorkPhone()
        Me.DataSource.Parse(Me.WorkPhone.Text, BaseApplicationsTable.WorkPhone)
    End Sub

    Public Overridable Sub GetZIP()
        Me.DataSource.Parse(Me.ZIP.Text, BaseApplicationsTable.ZIP)
    End Sub

    ' Create the exclusion where clause.
    ' This is used if the user chooses to save changes in the Record Control, and subsequently moving
    ' to another Record Control row to edit. Since quick save only saves the changes in the Record
    ' control, the exclusion where clause is needed to exclude from the update the columns that are being
    ' edited using this record control. For e.g., when Save button is clicked all fields in this row record
    ' control are saved in the db. However, when Save&Next button is clicked, the fields that are changed
    ' in this row are saved, and then moved to the next row. The record control below then excludes the
    ' previously selected fields from being updated in the database. If it were not to do this, the data
    ' that is not changed in the other rows will also be updated (to its old value) in the database, 
    ' since the UpdateModifiedColumns  flag is set to true in the ApplicationsTable.Update() method
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        ' Returns Nothing, so no exclusion clause is applied unless a derived class overrides it.
        Return Nothing
    End Function

    ''' <summary>
    ''' Empty hook called by SaveData; throwing from an override stops the save before any control
    ''' is parsed.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

    ''' <summary>
    ''' A new record has nothing in the database, so it returns at once. Otherwise the key is
    ''' rebuilt from the XML held in RecordUniqueId, which DataBind wrote, the record is deleted,
    ''' and the parent table is flagged to reload. The row's delete button does not call this; it
    ''' queues the row with the parent instead.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If

        ' Delete the record from the database. Deleting the record will 
        ' automatically bring about the necessary changes to all related tables.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BaseApplicationsTable.DeleteRecord(pkValue)
        CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
        CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
    End Sub

    ''' <summary>
    ''' The whole pre-render step runs inside a transaction that is always ended in Finally, and any
    ''' exception is shown to the user as a script alert instead of failing the page.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction()

            Me.RegisterPostback()

            ' Reloads and rebinds only when no earlier error is recorded on the page and something
            ' asks for it. For example, after SaveData sets DataChanged on an existing row, the
            ' record is fetched again by RecordUniqueId and the controls show the saved values.
            ' When ErrorOnPage is set, the user's entries are left as posted.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data and update the web page if necessary.
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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

    ''' <summary>
    ''' Restores the values that SaveViewState wrote. A missing or blank entry leaves the current
    ''' IsNewRecord and CheckSum unchanged. Boolean.Parse accepts the "True" or "False" text
    ''' produced by ToString.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' Both entries are written into ViewState before the base class serialises it, which is what
    ''' makes them part of the saved state returned here.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString

        ' When we get the CheckSum from the last page by ViewState then we set the NewCheckSum for current page.
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function
    
    ''' <summary>
    ''' Empty hook called last in DataBind, after every field and label has been set.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton() 
    End Sub

    ''' <summary>
    ''' Returns an empty WhereClause, which places no condition on any query it is given.
    ''' </summary>
    Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    ''' <summary>
    ''' Rebuilds the list: a "Please Select" item with value "--PLEASE_SELECT--" is inserted at
    ''' index 0 before the states are added. A blank or Nothing selectedValue leaves the list's
    ''' default selection in place.
    ''' </summary>
    Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        Me.State.Items.Clear()

        ' Add the Please Select item.
        Me.State.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

        MiscUtils.PopulateStates(Me.State)

        ' The value is tried as an item value, then as display text, then as the column-formatted
        ' display text. If none match, an item is forced into the list. For example, "XX" matching
        ' nothing becomes an item shown as its formatted text, or as "XX" when formatting yields
        ' blank.
        If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.State, BaseApplicationsTable.State.Format(selectedValue)) Then
            Dim fvalue As String = BaseApplicationsTable.State.Format(selectedValue)
            If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                fvalue = selectedValue
            End If
            MiscUtils.ResetSelectedItem(Me.State, New ListItem(fvalue, selectedValue))
        End If
    End Sub
    
    ''' <summary>
    ''' Deleting is deferred: an existing record is only queued with the parent table control, while
    ''' a new row is simply hidden. The parent then recomputes its formula controls. Nothing happens
    ''' when the page reports a refresh or no parent table control is found.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Try
            DbUtils.StartTransaction()
            If Not Page.IsPageRefresh Then
                Dim parentControl As ApplicationsTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl)
                If Not IsNothing(parentControl) Then
                    If Not IsNewRecord Then
                        ' Only saved rows are queued, because a new row has no database record to
                        ' remove later.
                        parentControl.AddToDeletedRecordIds(CType(Me, ApplicationsTableControlRow))
                    End If
                    Me.Visible = False
                    parentControl.SetFormulaControls()
                End If
            End If
        Catch ex As Exception
            ' On failure the transaction is rolled back and ErrorOnPage is set, which makes
            ' Control_PreRender skip its reload so the page keeps the posted values, and the
            ' message is shown as an alert.
            Me.Page.RollBackTransaction(sender)
            Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Picks up a value and display text stored in Session under keys built from the drop-down's
    ''' ClientID. In Visual Basic a Nothing string compares equal to "", so missing keys skip the
    ''' block. When both are present, the item is appended, selected, and both keys are removed so
    ''' it is applied only once.
    ''' </summary>
    Protected Overridable Sub State_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) 
        Dim selectedValue As String = CType(Me.Page.Session(State.ClientID & "_SelectedValue"), String)
        Dim displayText As String = CType(Me.Page.Session(State.ClientID & "_SelectedDisplayText"), String)

        If displayText <> "" AndAlso selectedValue <> "" Then
            State.Items.Add(New ListItem(displayText, selectedValue))
            State.SelectedIndex = State.Items.Count - 1
            Me.Page.Session.Remove(State.ClientID & "_SelectedValue")
            Me.Page.Session.Remove(State.ClientID & "_SelectedDisplayText")
        End If
    End Sub
    
    ''' <summary>
    ''' The TextChanged handlers here are empty hooks; they are attached on Load and again in the
    ''' Set methods, so an override can react to edits in any of these boxes.
    ''' </summary>
    Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub AvaliableToStart_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub SSN_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub WorkPhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub

    Protected Overridable Sub ZIP_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub


    ''' <summary>
    ''' Values keyed by control ID that the Set methods prefer over the database. The table starts
    ''' empty for each new instance and is not written to ViewState in this class, so it only has
    ''' effect when assigned during the current request.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As New Hashtable

    ''' <summary>
    ''' Primary key of the bound record as an XML string, kept in ViewState so it survives
    ''' postbacks. It is written by DataBind and read by LoadData, GetRecord and Delete.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseApplicationsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseApplicationsTableControlRow_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the base class's _DataSource field; the Get casts on every read, so anything
    ''' stored there must be an ApplicationsRecord or Nothing.
    ''' </summary>
    Public Property DataSource() As ApplicationsRecord
        Get
            Return CType(Me._DataSource, ApplicationsRecord)
        End Get
        Set(ByVal value As ApplicationsRecord)
            Me._DataSource = value
        End Set
    End Property
    
    ''' <summary>
    ''' Round-tripped through ViewState by SaveViewState and LoadViewState; nothing else in this
    ''' class reads or changes it.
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

    ' To customize, override this method in ApplicationsTableControlRow.
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    ''' <summary>
    ''' Like _PageIndex and _DisplayLastPage, this is a plain field that is not saved to ViewState,
    ''' so it starts at its default value on every request.
    ''' </summary>
    Private _TotalPages As Integer

    ' To customize, override this method in ApplicationsTableControlRow.
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer

    ' This property is accessed in the Add New Page to determine if the newly added
    ' row needs to be displayed on this page. In this method, if the PageIndex is 
    ' the last page (PageIndex = TotalPages - 1), then the newly added row is 
    ' displayed on the last page if there is space. If there is no space, then this 
    ' property is set to false, and the newly added row is displayed on the next page, 
    ' which is created as a result of adding this new row.
    ' The code to add is, 
    '   (Me.RowIndex >= 0 AndAlso (Me.RowIndex + Me.tableControlState.pageIndex * Me.ControlsPerPage <= Me.ControlsPerPage * Me.tableControlState.totalPages))
    ' To customize, override this method in ApplicationsTableControlRow.
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
        Get
            ' Every control property searches this row's control tree by ID on each access rather
            ' than caching the result. A missing control yields Nothing, and a control of another
            ' type makes the cast throw.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property DeleteRowButton() As ImageButton
        Get
            ' Typed as ImageButton, which is why DeleteRowButton_Click takes ImageClickEventArgs.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
        Get
            ' Upload box read only by GetPhoto; the stored picture is shown separately through
            ' PhotoImage.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property SSN() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property State() As System.Web.UI.WebControls.DropDownList
        Get
            ' The drop-down filled by PopulateStateDropDownList and read back through the page
            ' request in GetState.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property ZIP() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    'To customize, override this method in ApplicationsTableControlRow.
    Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Custom Methods, Properties, Events, and Event Handlers"

    ' You can add you custom properties, event, event handlers, and methods in this region.
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        ' Placeholders in the URL are resolved by the page, with this row passed as the context
        ' supplying record values.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, 
                                                 ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' Failures in GetRecord are swallowed, leaving rec as Nothing. A URL with no "{" then passes
    ''' through without any record. Only a URL that contains "{" and needs record values raises the
    ''' localized error.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord
        Catch ex As Exception
        End Try
              
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, 
                                                  ByVal includeSession As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord
        Catch ex As Exception
        End Try
              
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' When includeSession is True, the four-argument overload is used; when it is False, the
        ' overload with an explicit False is called instead.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Prefers the record already bound to the row, so no query is made when DataSource is set.
    ''' Otherwise the record is fetched by RecordUniqueId, and Nothing is returned when no key is
    ''' known.
    ''' </summary>
    Public Overridable Function GetRecord() As ApplicationsRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
      
        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        End If
      
        Return Nothing
    End Function
    
    ''' <summary>
    ''' Re-exposes the hosting page as BaseApplicationPage so that GetResourceValue, Encrypt,
    ''' IsPageRefresh and ErrorOnPage are available; the cast throws if the row is placed on any
    ''' other kind of page.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

End Class

End Namespace
