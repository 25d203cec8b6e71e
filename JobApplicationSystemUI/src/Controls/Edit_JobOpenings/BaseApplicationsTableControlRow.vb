' A row control that shows one applications record inside the applications table on the
' job-opening edit page and writes edits back to that record. On PreRender, LoadData fetches the
' record named by RecordUniqueId, or starts a new one, and DataBind fills each field. Each Set
' method picks its value in this order: a value kept in PreviousUIData, then the record's stored
' value, then the column default. On save, SaveData reloads the record and links it to the parent
' JobOpeningsRecordControl's record. GetUIData then parses every control back into the record,
' which is saved only when something changed. RecordUniqueId, IsNewRecord and CheckSum are kept in
' ViewState, so they survive postbacks.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Edit_JobOpenings

#Region "Section 1: Do not modify this section."

''' <summary>
''' Binds one ApplicationsRecord to a set of child controls that are found by ID. The delete and
''' edit buttons either queue work on the parent ApplicationsTableControl or redirect to the
''' record's own edit page.
''' </summary>
Public Class BaseApplicationsTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' AddressOf resolves to whichever EvaluateFormula overload matches the signature of
        ''' DataSource.EvaluateFormulaDelegate. This gives formula code outside the row a way to
        ''' call back into this row's evaluator.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        
#End Region

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' Runs at Init and does nothing here. Subclasses can override it to prepare child controls
        ''' before Load.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
            
        End Sub
        
        ''' <summary>
        ''' Event handlers attached with AddHandler are not kept between requests, so every Load
        ''' wires the buttons, the dropdown and the text boxes again before postback events are
        ''' raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        
                ' The browser's confirm dialog returns false when the user cancels, which stops
                ' the postback, so DeleteRowButton_Click runs only after the user confirms. The
                ' prompt text comes from the DeleteRecordConfirm resource.
                Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
                AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            
                ' Leads to EditRowButton_Click, which redirects to the record's edit page after
                ' the {PK} placeholder is filled in.
                AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
            
                ' Lets a selection that was stored in session under this dropdown's ClientID be
                ' added to the list and selected once.
                AddHandler Me.State.SelectedIndexChanged, AddressOf State_SelectedIndexChanged

                ' The TextChanged handlers in this file have empty bodies. Wiring them here gives
                ' overrides a place to react to edits.
                AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
            
                AddHandler Me.AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
            
                AddHandler Me.City.TextChanged, AddressOf City_TextChanged
            
                AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
            
                AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
            
                AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
            
                AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
            
                AddHandler Me.SSN.TextChanged, AddressOf SSN_TextChanged
            
                AddHandler Me.WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
            
                AddHandler Me.ZIP.TextChanged, AddressOf ZIP_TextChanged
            
        End Sub

        ''' <summary>
        ''' After this method, DataSource is either the stored record or a fresh ApplicationsRecord.
        ''' A Nothing, empty or whitespace-only RecordUniqueId always produces the fresh record,
        ''' which later counts as a new row. SaveData and PreRender both call this first, so each
        ''' save or rebind starts from the database copy and not from a record kept across requests.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an object of data that is mapped to the DataSource control.
            ' This method is primarily used by the DataSource control.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' RecordUniqueId holds the key in the XML form written by DataBind, and GetRecord
                ' takes it as the lookup key.
                Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            ' A blank record with no stored values, so each Set method falls back to the column
            ' default.
            Me.DataSource = New ApplicationsRecord()
            
        End Sub

        ''' <summary>
        ''' The order of steps matters here. The base DataBind runs first, then session values are
        ''' cleared, then every field and label is filled, and only after that are IsNewRecord and
        ''' RecordUniqueId worked out from the record. Overriding one Set method changes only that
        ''' field.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the data object to the controls on the panel. It gets
            ' called automatically by the DataSource control.  It calls the PopulateControls
            ' method that you will use to set the values of the controls on the panel.
    
            MyBase.DataBind()

            ' Call ClearControlsFromSession to indicate that the controls will set their own values
            ' and that values from session should not be used. The controls will clear the session
            ' variable once they load the session variables.
            Me.ClearControlsFromSession()
    
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without a record the controls keep whatever they already showed, and IsNewRecord
                ' is left unchanged.
                Return
            End If

            ' Call the Set methods for each controls on the panel
            
            Me.SetAddress()
            ' Each field setter runs before its label setter. The label setters are empty hooks,
            ' except SetSSNLabel.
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
            
            Me.SetEditRowButton()
     
            ' Starts as a new row and switches to False only when the record exists in the
            ' database (IsCreated). Delete and DeleteRowButton_Click use this flag to skip
            ' database work for unsaved rows.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                If Not Me.DataSource.GetID Is Nothing Then
                    ' Stores the key in XML form, so that LoadData, GetRecord and Delete (through
                    ' KeyValue.XmlToKey) can read it back on later requests.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If
            
            Dim bRecControlsInDetailsSection As Boolean = False 
            
    
        End Sub

        
              ''' <summary>
              ''' The value comes from the first of three sources that applies: the value
              ''' PreviousUIData kept under the text box's ID, then the record's formatted Address
              ''' if it is set, then the column default formatted the same way. The TextChanged
              ''' handler is attached only when the value comes from the record or the default.
              ''' </summary>
              Public Overridable Sub SetAddress()
        
                If PreviousUIData.ContainsKey(Me.Address.ID) Then
                    Me.Address.Text = PreviousUIData(Me.Address.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
                        ' Format turns the stored value into display text using the column's
                        ' definition, so the box shows the same form that GetAddress later parses.
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Address)
                        Me.Address.Text = formattedValue
                    Else
                        ' Used both when there is no record and when the record has no Address, so
                        ' a new row shows the column's default value.
                        Me.Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
                    End If
                    AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same three-source order as SetAddress. In addition, the date-entry script
              ''' is attached whenever the value is not restored from PreviousUIData.
              ''' </summary>
              Public Overridable Sub SetAvaliableToStart()
        
                If PreviousUIData.ContainsKey(Me.AvaliableToStart.ID) Then
                    Me.AvaliableToStart.Text = PreviousUIData(Me.AvaliableToStart.ID).ToString()
                Else
        
            ' Passes the current culture's short date pattern to the client-side DateFormat
            ' function. Single quotes are removed so the pattern cannot end the quoted script
            ' argument early, and the pattern is lowercased; for example, M/d/yyyy becomes
            ' m/d/yyyy.
            Me.AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
                        ' Produces text in the same culture format that the onkeyup script
                        ' expects, so an unedited value parses back unchanged in
                        ' GetAvaliableToStart.
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
                        Me.AvaliableToStart.Text = formattedValue
                    Else
                        Me.AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
                    End If
                    AddHandler Me.AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress: the kept UI value, then the record's
              ''' City, then the column default.
              ''' </summary>
              Public Overridable Sub SetCity()
        
                If PreviousUIData.ContainsKey(Me.City.ID) Then
                    Me.City.Text = PreviousUIData(Me.City.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.City)
                        Me.City.Text = formattedValue
                    Else
                        Me.City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
                    End If
                    AddHandler Me.City.TextChanged, AddressOf City_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the email address column.
              ''' </summary>
              Public Overridable Sub SetEmailAddress()
        
                If PreviousUIData.ContainsKey(Me.EmailAddress.ID) Then
                    Me.EmailAddress.Text = PreviousUIData(Me.EmailAddress.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
                        Me.EmailAddress.Text = formattedValue
                    Else
                        Me.EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
                    End If
                    AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the first name column.
              ''' </summary>
              Public Overridable Sub SetFirstName()
        
                If PreviousUIData.ContainsKey(Me.FirstName.ID) Then
                    Me.FirstName.Text = PreviousUIData(Me.FirstName.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.FirstName)
                        Me.FirstName.Text = formattedValue
                    Else
                        Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
                    End If
                    AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the home phone column.
              ''' </summary>
              Public Overridable Sub SetHomePhone()
        
                If PreviousUIData.ContainsKey(Me.HomePhone.ID) Then
                    Me.HomePhone.Text = PreviousUIData(Me.HomePhone.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
                        Me.HomePhone.Text = formattedValue
                    Else
                        Me.HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
                    End If
                    AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the last name column.
              ''' </summary>
              Public Overridable Sub SetLastName()
        
                If PreviousUIData.ContainsKey(Me.LastName.ID) Then
                    Me.LastName.Text = PreviousUIData(Me.LastName.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)
                        Me.LastName.Text = formattedValue
                    Else
                        Me.LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
                    End If
                    AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' The thumbnail is shown only when the record holds a Photo; otherwise the image is
              ''' hidden. The popup and the image URL both depend on the record's key, so both are
              ''' built only inside the branch where the record is known to be non-Nothing.
              ''' </summary>
              Public Overridable Sub SetPhotoImage()
        
                If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                    ' Clicking sets the client flag gPersist, and mouse-out calls
                    ' detailRolloverPopupClose, so a click and leaving the image act on the same
                    ' popup differently.
                    Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")
                    Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                    ' The column name, HTML-encoded, becomes the caption text passed to the popup
                    ' below.
                    Dim name As String = HttpUtility.HtmlEncode(ApplicationsTable.Photo.Name)
                    If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                        name = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
                    End If
                    ' On mouse-over, the script saves the pointer position and schedules a delayed
                    ' call to PageMethods.GetImage. The call receives the encrypted table name,
                    ' the encrypted URL-encoded record ID, the encrypted column name, the caption
                    ' and the localized Close text, and 500 is passed to delayRolloverPopup. This
                    ' call uses GetID.ToString, while the image URL below uses GetID.ToXmlString.
                    Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & _
                        Me.Page.Encrypt("Applications", True) & "\"", \""" & _
                        Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) & "\"", \""" & _
                        Me.Page.Encrypt("Photo", True) & "\"", \""" & _
                        NetUtils.EncodeStringForHtmlDisplay(name.Substring(0, name.Length)) & "\"", \""" & _
                        Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                    ' The thumbnail URL is built by the record's FormatImageUrl from the encrypted
                    ' table name, the encrypted column name and the encrypted XML key, with 100
                    ' passed as its last argument.
                    Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
                    Me.PhotoImage.Visible = True
                Else
                    Me.PhotoImage.Visible = False
                End If
                
            End Sub
            

            ''' <summary>
            ''' Uses the same source order as SetAddress, applied to the SSN column.
            ''' </summary>
            Public Overridable Sub SetSSN()
        
                If PreviousUIData.ContainsKey(Me.SSN.ID) Then
                    Me.SSN.Text = PreviousUIData(Me.SSN.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.SSN)
                        Me.SSN.Text = formattedValue
                    Else
                        Me.SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
                    End If
                    AddHandler Me.SSN.TextChanged, AddressOf SSN_TextChanged
                End If

                
            End Sub

            
              Public Overridable Sub SetState()
        
                ' Nothing here means that no state is selected, so the please-select item stays
                ' first and shown.
                Dim selectedValue As String = Nothing
                ' A kept entry wins even when it is Nothing. This keeps a cleared selection from
                ' being replaced by the stored value after a postback.
                If PreviousUIData.ContainsKey(Me.State.ID) Then
                    If PreviousUIData(Me.State.ID) Is Nothing Then
                        selectedValue = Nothing
                    Else
                        selectedValue = PreviousUIData(Me.State.ID).ToString()
                    End If
                ' Without a value kept from the previous request, the record decides the selection. A stored
                ' State wins. A saved record with no State selects nothing, so the please-select item stays
                ' shown. An unsaved record, or no record at all, gets the column default.
                ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then
                    selectedValue = Me.DataSource.State.ToString()
                ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                    selectedValue = Nothing
                Else
                    selectedValue = ApplicationsTable.State.DefaultValue
                End If

                ' The list is cleared and rebuilt on every bind, so the selection is applied to
                ' freshly created items.
                Me.PopulateStateDropDownList(selectedValue, 100)
                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the work phone column.
              ''' </summary>
              Public Overridable Sub SetWorkPhone()
        
                If PreviousUIData.ContainsKey(Me.WorkPhone.ID) Then
                    Me.WorkPhone.Text = PreviousUIData(Me.WorkPhone.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
                        Me.WorkPhone.Text = formattedValue
                    Else
                        Me.WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
                    End If
                    AddHandler Me.WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' Uses the same source order as SetAddress, applied to the ZIP column.
              ''' </summary>
              Public Overridable Sub SetZIP()
        
                If PreviousUIData.ContainsKey(Me.ZIP.ID) Then
                    Me.ZIP.Text = PreviousUIData(Me.ZIP.ID).ToString()
                Else
                    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
                        Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.ZIP)
                        Me.ZIP.Text = formattedValue
                    Else
                        Me.ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
                    End If
                    AddHandler Me.ZIP.TextChanged, AddressOf ZIP_TextChanged
                End If

                
            End Sub

            
              ''' <summary>
              ''' An empty hook. The label keeps the text set in markup unless a subclass overrides
              ''' this method.
              ''' </summary>
              Public Overridable Sub SetAddressLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetAvaliableToStartLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetCityLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetEmailAddressLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetFirstNameLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetHomePhoneLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetLastNameLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetPhotoLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              ''' <summary>
              ''' The formula text includes its own double quotes. It goes through EvaluateFormula
              ''' with this row's record as the data source, and the result becomes the label text.
              ''' </summary>
              Public Overridable Sub SetSSNLabel()
        
                Me.SSNLabel.Text = EvaluateFormula("""Social Security""")
            
            End Sub

            
              Public Overridable Sub SetStateLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetWorkPhoneLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            
              Public Overridable Sub SetZIPLabel()
        
                ' To customize the label display, override this method in
                ' ApplicationsTableControlRow.vb/.cs file.
            
            End Sub

            

            

            ''' <summary>
            ''' Builds an evaluator, or reuses the one passed in, and clears its Variables first, so
            ''' variables from an earlier call are never carried over. It then copies in the given
            ''' variables and uses this row's record unless another record is passed. The result is
            ''' formatted with the format argument only when the formula does not call Format(
            ''' itself, which avoids formatting twice. For example, formula X with format c is
            ''' formatted here, while Format(X, c) with format c is returned as the result's plain
            ''' ToString.
            ''' </summary>
            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

                ' Create a FormulaEvaluator, if not already.
                    If e Is Nothing Then
                        ' A new evaluator is created with Nothing as its constructor argument, and
                        ' all of its state comes from the assignments that follow.
                        e = New FormulaEvaluator(Nothing)
                    End If
                    e.Variables.Clear()
                    
                ' Add passed variables.
                    If Not variables Is Nothing Then
                        Dim variablesEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                        Do While variablesEnum.MoveNext
                            ' Variables is cleared above, so a name that appears twice in one
                            ' dictionary cannot occur, but any name left over from an earlier use
                            ' would be gone anyway.
                            e.Variables.Add(variablesEnum.Current.Key, variablesEnum.Current.Value)
                        Loop
                    End If
                    If dataSourceForEvaluate Is Nothing Then
                        ' Most callers pass Nothing here, so formulas are evaluated against the
                        ' record this row is bound to.
                        e.DataSource = CType(Me.DataSource, BaseClasses.Data.BaseRecord)
                    Else
                        e.DataSource = dataSourceForEvaluate
                    End If
                    ' Lets the formula code reach the control that asked for the evaluation.
                    e.CallingControl = Me
            
                ' Evaluate formula and returns value.
                    Dim result As Object = e.Evaluate(formula)
                    If result Is Nothing Then
                        ' A null result becomes an empty string, so callers can assign the return
                        ' value to Text without checking it.
                        Return ""
                    End If
                    If Not String.IsNullOrEmpty(format) Then
                        ' An empty formula also takes this branch. Any other formula that contains
                        ' Format( skips it and falls through to ToString.
                        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                            Return BaseFormulaUtilsGEN.Format(result, format)
                        End If
                    End If

                    Return result.ToString()
            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

                ' Forwards all arguments and passes Nothing for the evaluator, so a new one is
                ' created.
                Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

                ' Passes True for includeDS and Nothing for the evaluator.
                Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

                ' Passes no variables, True for includeDS and Nothing for the evaluator.
                Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

                ' Passes no format, so the result is always returned as plain ToString text, and
                ' the caller's evaluator is reused.
                Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

                ' Passes no format, no variables, True for includeDS and no evaluator, evaluated
                ' against the given record.
                Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

                ' Evaluates against this row's record, with only includeDS passed through.
                Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)

            
            End Function


            Public Overridable Function EvaluateFormula(ByVal formula As String) As String

                ' The simplest form: this row's record, no format, no variables and a new
                ' evaluator. SetSSNLabel uses it.
                Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

            
            End Function

            
        ''' <summary>
        ''' An empty hook. PreRender calls it before any reload, inside the same transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
            
        End Sub

        ''' <summary>
        ''' The steps must stay in this order. The record is reloaded, the parent job opening is
        ''' found and its key is copied into JobOpeningID, Validate runs, and then the controls are
        ''' parsed into the record. The record is saved only when a value changed. Any exception,
        ''' such as a missing parent, stops the save before anything is written.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data from the panel into a record and commit the record to the database.
            ' This method is primarily used by the DataSource control.
            
            ' Since the user can modify data during postback, the data needs to be re-loaded before saving.
            Me.LoadData()

            ' Get the parent record     
            ' If there are potentially multiple parents, find the correct one.
            
            Dim parent As JobOpeningsRecordControl = CType(Me.Page.FindControlRecursively("JobOpeningsRecordControl"), JobOpeningsRecordControl)
                
            ' The parent may not have loaded its record yet on this request, so it is asked to
            ' load before its key is read.
            If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
                parent.LoadData()
            End If
            
            ' A row cannot be saved without a job opening to belong to, so a missing parent
            ' control or parent record throws the localized Err:NoParentRecId message.
            If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
                Throw New Exception(Me.Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            ' Links the application to its job opening through the parent record's ID0. This is
            ' done before GetUIData, so no field on the row can override the link.
            Me.DataSource.JobOpeningID = parent.DataSource.ID0
            
            ' Runs before GetUIData, so it sees the reloaded record plus the parent link and not
            ' the values just typed in.
            Me.Validate()
            
            ' Get the data for the panel into the record.
            Me.GetUIData()

            ' An unchanged row performs no database write, but the row is still marked for
            ' rebinding below.
            If Me.DataSource.IsAnyValueChanged Then
                
                Me.DataSource.Save()
                
                ' Marks the parent table as changed and to be reset, so it reloads its rows and
                ' shows the saved values.
                CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
            End If
            
            ' These flags make the row's PreRender run LoadData and DataBind again.
            Me.DataChanged = True
            Me.ResetData = True
            
        End Sub

        ''' <summary>
        ''' Copies every editable control back into DataSource through Parse, one column at a time.
        ''' The record must already be loaded, which SaveData's call to LoadData ensures, because
        ''' every Get method writes into DataSource without checking it.
        ''' </summary>
        Public Overridable Sub GetUIData()
            ' The GetUiData method is used to read the data from the panel into the
            ' data source record.
            
                Me.GetAddress()
            
                Me.GetAvaliableToStart()
            
                Me.GetCity()
            
                Me.GetEmailAddress()
            
                Me.GetFirstName()
            
                Me.GetHomePhone()
            
                Me.GetLastName()
            
                Me.GetPhoto()
            
                Me.GetSSN()
            
                Me.GetState()
            
                Me.GetWorkPhone()
            
                Me.GetZIP()
             
        End Sub

            
                  ''' <summary>
                  ''' Parse receives the raw text box text and the column, so the conversion depends
                  ''' on the Address column's definition.
                  ''' </summary>
                  Public Overridable Sub GetAddress()
                        
                    Me.DataSource.Parse(Me.Address.Text, ApplicationsTable.Address)
            
                End Sub
            
                  Public Overridable Sub GetAvaliableToStart()
                        
                    ' The text is expected in the current culture's short date form, which the
                    ' onkeyup script helps the user keep.
                    Me.DataSource.Parse(Me.AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
            
                End Sub
            
                  Public Overridable Sub GetCity()
                        
                    ' Passes the raw text of the City box to Parse for the City column.
                    Me.DataSource.Parse(Me.City.Text, ApplicationsTable.City)
            
                End Sub
            
                  Public Overridable Sub GetEmailAddress()
                        
                    ' Passes the raw text of the EmailAddress box to Parse for its column.
                    Me.DataSource.Parse(Me.EmailAddress.Text, ApplicationsTable.EmailAddress)
            
                End Sub
            
                  Public Overridable Sub GetFirstName()
                        
                    ' Passes the raw text of the FirstName box to Parse for its column.
                    Me.DataSource.Parse(Me.FirstName.Text, ApplicationsTable.FirstName)
            
                End Sub
            
                  Public Overridable Sub GetHomePhone()
                        
                    ' Passes the raw text of the HomePhone box to Parse for its column.
                    Me.DataSource.Parse(Me.HomePhone.Text, ApplicationsTable.HomePhone)
            
                End Sub
            
                  Public Overridable Sub GetLastName()
                        
                    ' Passes the raw text of the LastName box to Parse for its column.
                    Me.DataSource.Parse(Me.LastName.Text, ApplicationsTable.LastName)
            
                End Sub
            
                  ''' <summary>
                  ''' The photo is replaced only when a file was actually posted with a file name
                  ''' and a content length above zero. With no upload, the record keeps the Photo it
                  ''' was loaded with.
                  ''' </summary>
                  Public Overridable Sub GetPhoto()
                        
                    ' Get the value from the web control and save it to the record.
                    If Not Me.Photo.PostedFile Is Nothing AndAlso Me.Photo.PostedFile.FileName.Length > 0 AndAlso Me.Photo.PostedFile.ContentLength > 0 Then
                        ' Reads the uploaded file's content through MiscUtils.GetFileContent and
                        ' parses it into the Photo column.
                        Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetFileContent(Me.Photo.PostedFile), ApplicationsTable.Photo)
                    End If
                    
            
                End Sub
            
            

            ''' <summary>
            ''' Passes the raw text of the SSN box to Parse for the SSN column.
            ''' </summary>
            Public Overridable Sub GetSSN()
                        
                    Me.DataSource.Parse(Me.SSN.Text, ApplicationsTable.SSN)
            
                End Sub
            
                  ''' <summary>
                  ''' The value is read through MiscUtils.GetValueSelectedPageRequest on the State
                  ''' dropdown and not from SelectedValue directly.
                  ''' </summary>
                  Public Overridable Sub GetState()
                        
                    Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.State), ApplicationsTable.State)
            
                End Sub
            
                  Public Overridable Sub GetWorkPhone()
                        
                    ' Passes the raw text of the WorkPhone box to Parse for its column.
                    Me.DataSource.Parse(Me.WorkPhone.Text, ApplicationsTable.WorkPhone)
            
                End Sub
            
                  Public Overridable Sub GetZIP()
                        
                    ' Passes the raw text of the ZIP box to Parse for its column.
                    Me.DataSource.Parse(Me.ZIP.Text, ApplicationsTable.ZIP)
            
                End Sub
            
            

        ''' <summary>
        ''' Returns Nothing, so no filter is produced for this row.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            Dim bEmptySection As Boolean = False
            Dim bAtLeastOneIncluded As Boolean = False
            
            ' No search/filter clauses were found.
            Return Nothing
    
        End Function

        ''' <summary>
        ''' Throwing an exception here stops SaveData before GetUIData and Save, and the message can
        ''' then be shown to the user by the calling code's error handling.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Checks that the data to be saved in valid.  Does nothing if the data is valid.
            ' Throws an Exception containing the error message if the data is invalid.
            ' This can contain any code to verify that the data entered by the user is correct.  For
            ' Instance, you can check to see that a particular date is later than another.  If all is 
            ' well, simply exit the sub without doing anything.  If there are any problems, throw
            ' an Exception with a message describing what is wrong.
        
        End Sub

        ''' <summary>
        ''' Deletes right away, using the key from RecordUniqueId, and then flags the parent table
        ''' to reload. DeleteRowButton_Click does not call this method; it queues the row on the
        ''' parent table instead.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Delete the Panel will delete the data record associated with this panel.  Once you delete
            ' the data, you cannot get it back (unless you implement an Undo).
            ' Make sure that you want the user to delete the data before calling this method.
            ' One way to make sure of this is to use a confirmation dialog box.
            If (Me.IsNewRecord = True) Then
                ' The record cannot be deleted because it has not
                ' been saved to the database.
                Return
            End If

            ' Turns the XML key written by DataBind back into a KeyValue.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            

            ApplicationsTable.DeleteRecord(pk)
            
            ' Without these flags the parent table would keep showing the deleted row until its
            ' next reload.
            CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True       
        End Sub

        ''' <summary>
        ''' Reloading and rebinding happen inside one transaction. They run only when no earlier
        ''' handler reported an error and the page is a refresh or the row was flagged by
        ''' DataChanged or ResetData. Any failure is shown as a script alert, and EndTransaction
        ''' runs in every case.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender 
            Try
                DbUtils.StartTransaction
        
                Me.RegisterPostback()
                ' Load and display data only if the page is being loaded without error.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()  ' LoadData is overridden by the designer code to automatically load the data into the DataSource.
                    Me.DataBind()
                End If
            
            Catch ex As Exception
                ' Registers the exception message as a browser alert under the
                ' BUTTON_CLICK_MESSAGE key, so the page still renders.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally            
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Calls only the base class, and is kept as an override point for saving this row's
        ''' controls to session.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            
        End Sub

        ''' <summary>
        ''' Calls only the base class. DataBind calls it so that controls take their values from the
        ''' record and not from session.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
        End Sub

        ''' <summary>
        ''' The base state is restored first, then IsNewRecord and CheckSum are read back. A missing
        ''' or blank entry leaves the current value. Boolean.Parse accepts the True and False text
        ''' that SaveViewState writes.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

                                                       
            
        End Sub

        ''' <summary>
        ''' Both values must be written before the base method serializes ViewState, or they would
        ''' not be included in this request's saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            
                ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
                ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' An empty hook for adjusting the delete button during DataBind.
        ''' </summary>
        Public Overridable Sub SetDeleteRowButton()
        
            
        End Sub
        
        ''' <summary>
        ''' An empty hook for adjusting the edit button during DataBind.
        ''' </summary>
        Public Overridable Sub SetEditRowButton()
        
            
        End Sub
        
        
        ' control classes for DropDownList
        Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
            ' A new WhereClause with no conditions added.
            Dim wc As WhereClause = New WhereClause()

            Return wc
        End Function
        ''' <summary>
        ''' Rebuilds the list: the localized please-select item with value --PLEASE_SELECT-- goes
        ''' first, and the state list follows. A Nothing or blank selectedValue leaves no explicit
        ''' selection, so the first item shows. Otherwise selection is tried by value, then by
        ''' display text, then by the column-formatted display text. If all three fail, a new item
        ''' is put in place so the stored value still shows.
        ''' </summary>
        Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

          ' Clearing first means repeated binds never duplicate items.
          Me.State.Items.Clear()
          
          ' setup the special values to be displayed at top of list.
          Me.State.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

          ' Add the rest of the items to the items list.
          BaseClasses.Utils.MiscUtils.PopulateStates(Me.State)

        If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" Then
            If Not BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.State, selectedValue) Then
                If Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.State, selectedValue) Then
                    ' Covers a stored value whose column-formatted form matches an item's text but
                    ' whose raw form matches neither an item's value nor its text.
                    If Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.State, ApplicationsTable.State.Format(selectedValue)) Then
                        ' set the Text property anyways.
                            Dim formattedValue As String = ApplicationsTable.State.Format(selectedValue)
                            ' If Format returns nothing usable, the raw value is shown instead.
                            ' For example, a stored value XX that matches no item and formats to
                            ' an empty string appears as an item with text XX and value XX.
                            If formattedValue Is Nothing OrElse formattedValue.Trim = "" Then
                                formattedValue = selectedValue
                            End If
                            BaseClasses.Utils.MiscUtils.ResetSelectedItem(Me.State, New ListItem(formattedValue, selectedValue))
                    End If
                End If
            End If
        End If

        End Sub
        
        
        ' event handler for ImageButton
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
            ' Inside a transaction. A page refresh does nothing, so resubmitting the form does not
            ' queue the row twice. A saved row is handed to the parent table through
            ' AddToDeletedRecordIds, and every row, saved or new, is hidden. If no parent table is
            ' found, the method returns early, and the Finally block still ends the transaction.
            Try
                DbUtils.StartTransaction
        
                If Not Me.Page.IsPageRefresh Then
                    Dim parentTable As ApplicationsTableControl = CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl)

                    If IsNothing(parentTable) Then
                        Return
                    End If
                    
                    ' An unsaved row has nothing to delete in the database, so hiding it is
                    ' enough.
                    If Not IsNewRecord Then
                        ' Delete the row
                        parentTable.AddToDeletedRecordIds(CType(Me, ApplicationsTableControlRow))
                    End If

                    
                    ' Hide the row.
                    Me.Visible = False
                    
                    ' Hiding a row changes what the table shows, so the parent's formula controls
                    ' are set again.
                    parentTable.SetFormulaControls()
                End If
    
                
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                ' Setting ErrorOnPage stops PreRender from reloading, so the screen keeps its
                ' state while the alert reports the error.
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally            
                DbUtils.EndTransaction
            End Try

        End Sub
            
        ' event handler for ImageButton
        Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
            ' The {PK} placeholder is replaced with this row's key by the ModifyRedirectUrl calls
            ' below.
            Dim url As String = "../Applications/Edit-Applications.aspx?Applications={PK}"
            ' A RedirectStyle value on the current request is carried over to the edit page.
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim doRedirect As Boolean = True
            Dim errMsg As String = ""
          
            Try
                DbUtils.StartTransaction
          
                
                ' The row's own expressions are filled in first, with the row's record available,
                ' and then the page fills in its own.
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
                
                
            Catch ex As Exception
                ' Report the error message to the end user
                Me.Page.RollBackTransaction(sender)
                ' Clearing doRedirect keeps the user on this page so the alert can be seen.
                doRedirect = False
                Me.Page.ErrorOnPage = True
                
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)          
            Finally            
                DbUtils.EndTransaction
            End Try
            If doRedirect Then
                ' Asks the page to keep its controls in session before leaving, so their values
                ' can be restored when the user returns.
                Me.Page.ShouldSaveControlsToSession = True
                
                ' The redirect runs after the transaction has ended and outside the Try, so the
                ' request abort raised by Response.Redirect is not reported as an error.
                Me.Page.Response.Redirect(url)
            End If
        End Sub
        
        
        ''' <summary>
        ''' Looks for a value and text stored in session under this dropdown's ClientID; a ClientID
        ''' of X gives the keys X_SelectedValue and X_SelectedDisplayText. When both are present,
        ''' the item is appended and selected, and both keys are removed, so the change is applied
        ''' only once.
        ''' </summary>
        Protected Overridable Sub State_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the selection of the dropdown list changes.
        
            Dim selectedValue As String = CType(Me.Page.Session(Me.State.ClientID & "_SelectedValue"), String)
            Dim selectedText As String = CType(Me.Page.Session(Me.State.ClientID & "_SelectedDisplayText"), String)

            ' In VB string comparison a missing (Nothing) session entry equals "", so the block
            ' runs only when both entries are present and non-empty.
            If selectedText <> "" AndAlso selectedValue <> "" Then
                Me.State.Items.Add(New ListItem(selectedText, selectedValue))
                Me.State.SelectedIndex = Me.State.Items.Count - 1
                Me.Page.Session.Remove(Me.State.ClientID & "_SelectedValue")
                Me.Page.Session.Remove(Me.State.ClientID & "_SelectedDisplayText")
            End If
        End Sub
        
        ''' <summary>
        ''' The body is empty. This handler and the other TextChanged handlers below are override
        ''' points for reacting to edits in a single field.
        ''' </summary>
        Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub AvaliableToStart_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub SSN_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub WorkPhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub
        
        Protected Overridable Sub ZIP_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is raised when the text of the text box changes.
            
        End Sub

        ''' <summary>
        ''' Values kept from an earlier request, keyed by control ID. Every field Set method except
        ''' SetPhotoImage checks this table first. It starts empty, so without entries each field is
        ''' filled from the record or its column default.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable
        
        ''' <summary>
        ''' Stored in ViewState under a key specific to this class, so it survives postbacks. It
        ''' holds the XML form of the record key written by DataBind.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseApplicationsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseApplicationsTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' A typed view over the base _DataSource field. CType throws if that field holds an object
        ''' that is not an ApplicationsRecord.
        ''' </summary>
        Public Property DataSource() As ApplicationsRecord
            Get
                Return CType(Me._DataSource, ApplicationsRecord)
            End Get
            Set(ByVal value As ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property
    
        #Region "Checksum functions"

        ''' <summary>
        ''' Saved to and restored from ViewState together with IsNewRecord.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal Value As String)
                Me._checkSum = Value
            End Set
        End Property

        Private _checkSum As String

        
        
        ''' <summary>
        ''' These paging values, like PageIndex and DisplayLastPage below, are plain fields not
        ''' stored in ViewState, so they start again at their defaults on each request.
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
        #End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Each access searches this row's control tree by ID again. The result is Nothing when no
        ''' such control exists, and CType throws if the control found is of another type.
        ''' </summary>
        Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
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
            
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
            End Get
        End Property
            
        Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
            End Get
        End Property
            
        Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
            
        Public ReadOnly Property SSN() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property State() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
            
        Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
            
        Public ReadOnly Property ZIP() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
            
        Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

#End Region
        
        ''' <summary>
        ''' Uses the page's EvaluateExpressions with this row as context.
        ''' </summary>
        Public OverRides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Sends the includeSession choice on to this row's own EvaluateExpressions.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function
        
        ''' <summary>
        ''' Any failure while getting the record is ignored. A URL without { is still evaluated with
        ''' no record. A URL with a placeholder, such as the edit link's {PK}, throws the localized
        ''' Err:RecDataSrcNotInitialized message, because the placeholder needs a record to be
        ''' filled in.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As ApplicationsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        
        ''' <summary>
        ''' Applies the same record check as the three-argument version. When includeSession is
        ''' False, the overload that takes a trailing False is used.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As ApplicationsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            If includeSession Then
                 Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                 Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        
      
        ''' <summary>
        ''' Returns the bound record when there is one. Otherwise it fetches the record by
        ''' RecordUniqueId, and returns Nothing when there is no id. Unlike LoadData, a blank but
        ''' non-Nothing id is still passed to GetRecord here.
        ''' </summary>
        Public Overridable Function GetRecord() As ApplicationsRecord
                
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
                
            If Not Me.RecordUniqueId Is Nothing Then
                Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)    
            End If
                
            Return Nothing
                            
        End Function

        
        ''' <summary>
        ''' Hides the base Page with a BaseApplicationPage-typed view. The cast throws if the row is
        ''' placed on any other page type.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    
End Class
    
#End Region

  
End Namespace
