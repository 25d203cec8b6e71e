' Drives a single-record entry form for an application: it decides which record to show, fills the
' text boxes and two dropdowns from it, and writes edited values back. Data moves from LoadData
' into DataSource. LoadData uses the key kept in view state, or else the encrypted Applications
' query parameter read through CreateWhereClause. DataBind then passes each column through its
' SetX method. On save, SaveData reloads the record, calls Validate, pulls values back through the
' GetX methods, and saves only when something changed. Control_PreRender runs LoadData and
' DataBind again inside a database transaction whenever a refresh, a save or a reset marks the
' data as stale. RecordUniqueId, IsNewRecord and CheckSum survive postbacks in view state, and
' dropdown choices can be handed in through session keys.
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Add_Applications_Mobile

''' <summary>
''' Every Set, Get, event and helper member is Overridable, so a derived control can change how one
''' field behaves without touching the rest. The class keeps the current ApplicationsRecord in
''' DataSource and finds its child controls by ID through typed read-only properties.
''' </summary>
Public Class BaseApplicationsRecordControl
        Inherits BaseApplicationRecordControl
#Region "Event Handlers"

        ''' <summary>
        ''' Nothing is built here; child controls are looked up on demand by the properties further
        ''' down, and event wiring is done in Control_Load.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Left empty as an override point; all handler wiring is done in Control_Load instead.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        ''' <summary>
        ''' Attaches the cancel, dropdown-change and text-change handlers on every request,
        ''' postbacks included, because handlers added with AddHandler are not kept from one request
        ''' to the next. The text-change handlers do nothing unless a subclass overrides them.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Setup the event handlers.
        
            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
    
            ' The two dropdown handlers pick up a value and display text left in session under the
            ' dropdown's ClientID. They must be attached during Load, because ASP.NET raises
            ' postback change events after Load.
            AddHandler Me.JobOpeningID.SelectedIndexChanged, AddressOf JobOpeningID_SelectedIndexChanged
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

        ''' <summary>
        ''' Picks the record in a fixed priority: a non-blank RecordUniqueId first, then the key
        ''' carried on the query string, and otherwise a brand-new ApplicationsRecord. Both SaveData
        ''' and Control_PreRender call this before anything else.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into DataSource for the current RecordUniqueId.
        
If Not Me.RecordUniqueId Is Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
' RecordUniqueId holds the XML key string that DataBind writes for a stored record. After the
' first bind, the record is reloaded by that key and the query string is no longer read.
Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
Return
End If
            
' CreateWhereClause returns Nothing when there is no usable Applications parameter. Either that or
' a clause whose RunQuery is False means there is nothing to load, so the form starts on an empty
' record.
Dim wc As WhereClause = CreateWhereClause()
If wc Is Nothing OrElse Not wc.RunQuery Then
	Me.DataSource = New ApplicationsRecord()
	Return
End If
				
' Load the data from the database
Dim recList() As ApplicationsRecord = BaseApplicationsTable.GetRecords(wc, Nothing, 0, 2)
' At most two rows are requested and only the first is used. When none match, RunQuery is switched
' off and DataSource keeps whatever it held before. If that was Nothing, DataBind returns early
' and fills no fields.
If recList.Length = 0 Then
	wc.RunQuery = False
	Return
End If

' The control keeps the copy returned by BaseRecord.Copy rather than the array element itself.
Me.DataSource = CType(BaseRecord.Copy(recList(0), False), ApplicationsRecord)
        End Sub

        ''' <summary>
        ''' Every field and its label are set before IsNewRecord and RecordUniqueId are worked out
        ''' from the record, so the field setters still see the previous IsNewRecord value.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls, replacing the place holder texts 
			' tags in the HTML with data from the dataSource.                        
            ' For example, <%# Namespace.PageName.ControlName.FieldName %> would get replaced by the 
			' value of the recName.fieldName column defined in the .aspx page HTML.    

            MyBase.DataBind()

' Control values the base class kept in session are dropped each time data is bound.
ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record at all, the controls keep their current text, and IsNewRecord and
                ' RecordUniqueId are left unchanged.
                Return
            End If
    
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
            
            ' The two dropdowns are rebuilt from scratch by their populate methods, unlike the
            ' text boxes, which are simply overwritten.
            Me.SetJobOpeningID()
            
        Me.SetJobOpeningIDLabel()
            Me.SetLastName()
        Me.SetLastNameLabel()
            Me.SetSSN()
        Me.SetSSNLabel()
            
            Me.SetState()
            
        Me.SetStateLabel()
            Me.SetWorkPhone()
        Me.SetWorkPhoneLabel()
            Me.SetZIP()
        Me.SetZIPLabel()
            
Me.SetCancelButton()
            
            ' Setting the IsNewRecord state.
            Me.IsNewRecord = True
            ' IsNewRecord stays True for any record not yet stored, that is, when IsCreated is
            ' False. For a stored record, the key is turned into XML and kept in RecordUniqueId,
            ' which LoadData, GetRecord and Delete read back later. A stored record whose GetID is
            ' Nothing leaves the previous RecordUniqueId in place.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                        If Not (Me.DataSource.GetID() Is Nothing) Then
            Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
        End If
    
            End If
        End Sub
    
        ''' <summary>
        ''' Shows the record's formatted Address when the column holds a value. Otherwise it shows
        ''' the column's default, formatted the same way, so a new form shows defaults rather than
        ''' blanks. The other text-box setters below follow the same pattern for their own columns.
        ''' </summary>
        Public Overridable Sub SetAddress()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Address)
                        Me.Address.Text = formattedValue
            Else
                    Me.Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
            End If
            
                AddHandler Me.Address.TextChanged, AddressOf Address_TextChanged
        
        End Sub
      
        ''' <summary>
        ''' Adds a client-side onkeyup call to DateFormat that carries the current culture's short
        ''' date pattern. Single quotes are removed so the pattern cannot end the JavaScript string
        ''' literal early, and the pattern is lower-cased; for example, the en-US pattern M/d/yyyy
        ''' is sent as m/d/yyyy.
        ''' </summary>
        Public Overridable Sub SetAvaliableToStart()
            
                ' If control is date or datetime, we must add control to calendar
                Me.AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() & "')")
                
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
                        Me.AvaliableToStart.Text = formattedValue
            Else
                    Me.AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
            End If
            
                AddHandler Me.AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
        
        End Sub
      
        Public Overridable Sub SetCity()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.City)
                        Me.City.Text = formattedValue
            Else
                    Me.City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
            End If
            
                AddHandler Me.City.TextChanged, AddressOf City_TextChanged
        
        End Sub
      
        Public Overridable Sub SetEmailAddress()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
                        Me.EmailAddress.Text = formattedValue
            Else
                    Me.EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
            End If
            
                AddHandler Me.EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
        
        End Sub
      
        Public Overridable Sub SetFirstName()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstNameSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.FirstName)
                        Me.FirstName.Text = formattedValue
            Else
                    Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
            End If
            
                AddHandler Me.FirstName.TextChanged, AddressOf FirstName_TextChanged
        
        End Sub
      
        Public Overridable Sub SetHomePhone()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
                        Me.HomePhone.Text = formattedValue
            Else
                    Me.HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
            End If
            
                AddHandler Me.HomePhone.TextChanged, AddressOf HomePhone_TextChanged
        
        End Sub
      
        Public Overridable Sub SetImage()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ImageSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Image)
                        Me.Image.Text = formattedValue
            Else
                    Me.Image.Text = ApplicationsTable.Image.Format(ApplicationsTable.Image.DefaultValue)
            End If
            
                AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
        
        End Sub
      
        ''' <summary>
        ''' For a stored record, the record's own JobOpeningID is preselected. Otherwise the value
        ''' comes from evaluating the formula URL("JobOpeningID") through this control's
        ''' EvaluateFormula. In both cases the list is then rebuilt.
        ''' </summary>
        Public Overridable Sub SetJobOpeningID()
            Dim selectedVal As String = Nothing
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then

                ' Set the value from the record.
                selectedVal = Me.DataSource.JobOpeningID.ToString()
            
            Else
                
                    ' explicit set of dropdownlist handled in PopulateJobOpeningIDDropDownList
                    selectedVal = EvaluateFormula("URL(""JobOpeningID"")")
                            
            End If
                                    
            ' The 100 limits both the rows fetched per page and the total number of openings
            ' listed. A selected value outside that limit is added back separately by the populate
            ' method.
            PopulateJobOpeningIDDropDownList(selectedVal, 100)
        
        End Sub
      
        Public Overridable Sub SetLastName()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastNameSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)
                        Me.LastName.Text = formattedValue
            Else
                    Me.LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
            End If
            
                AddHandler Me.LastName.TextChanged, AddressOf LastName_TextChanged
        
        End Sub
      
        Public Overridable Sub SetSSN()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.SSN)
                        Me.SSN.Text = formattedValue
            Else
                    Me.SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
            End If
            
                AddHandler Me.SSN.TextChanged, AddressOf SSN_TextChanged
        
        End Sub
      
        ''' <summary>
        ''' There are three cases. A stored State value is selected. A stored record with no State
        ''' passes Nothing, so the placeholder is left selected. A new record starts on the column's
        ''' default value.
        ''' </summary>
        Public Overridable Sub SetState()
            Dim selectedVal As String = Nothing
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then

                ' Set the value from the record.
                selectedVal = Me.DataSource.State.ToString()
            
            Else
                If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                    selectedVal = Nothing
                Else
                    
                        ' explicit set of dropdownlist handled in PopulateStateDropDownList
                        selectedVal = ApplicationsTable.State.DefaultValue
                    
                End If
            End If
                                    
            PopulateStateDropDownList(selectedVal, 100)
        
        End Sub
      
        Public Overridable Sub SetWorkPhone()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
                        Me.WorkPhone.Text = formattedValue
            Else
                    Me.WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
            End If
            
                AddHandler Me.WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
        
        End Sub
      
        Public Overridable Sub SetZIP()
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.ZIP)
                        Me.ZIP.Text = formattedValue
            Else
                    Me.ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
            End If
            
                AddHandler Me.ZIP.TextChanged, AddressOf ZIP_TextChanged
        
        End Sub
        
        ''' <summary>
        ''' The label setters are empty hooks, so labels keep whatever text the markup gives them
        ''' unless a subclass overrides these methods.
        ''' </summary>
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
        
        Public Overridable Sub SetJobOpeningIDLabel()
        End Sub
        
        Public Overridable Sub SetLastNameLabel()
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
        ''' Empty override point.
        ''' </summary>
        Public Overridable Sub ResetControl()
        End Sub

        ''' <summary>
        ''' Delegate field bound to the EvaluateFormula overload whose signature matches the
        ''' delegate type, so code that holds only this delegate evaluates formulas in this
        ''' control's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        ''' <summary>
        ''' Every other overload ends up here. A passed-in evaluator is reused, but its variables
        ''' are cleared first so nothing from an earlier call carries over. The given variables are
        ''' then copied in, the record defaults to this control's DataSource, and CallingControl is
        ''' set to this control. A Nothing result becomes an empty string.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            e.Variables.Clear()
            Dim val As Object
            If Not variables Is Nothing Then
                Dim en As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While en.MoveNext
                    e.Variables.Add(en.Current.Key, en.Current.Value)
                End While
            End If
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
    
            e.CallingControl = Me
            val = e.Evaluate(formula)
            If val Is Nothing Then
                Return ""
            End If
            ' A format string is applied only when the formula does not contain Format( itself, so
            ' a formula that formats its own output is not formatted a second time. For example,
            ' format "c" on formula Price goes through BaseFormulaUtilsGEN.Format, while the
            ' formula Format(Price, "c") returns its own result through ToString. The check is
            ' case-sensitive.
            If Not (String.IsNullOrEmpty(format)) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If
            Return val.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads only fill in defaults before forwarding: format and variables
        ''' become Nothing, the evaluator becomes Nothing (so a new one is created), and includeDS
        ''' becomes True unless the caller passes it.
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
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This is the only short overload that forwards a caller-chosen includeDS value.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Empty hook, called at the start of Control_PreRender inside the transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Exceptions from LoadData, Validate, parsing or Save propagate to the caller, and in that
        ''' case DataChanged and ResetData are left as they were.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' 1. Load the existing record from the database. Since we save the record and not the
			'    individual fields, this step is required to update the record with the new data from the UI.
			'    We also need this step to ensure that the record hasn't been changed after we displayed it.
            Call LoadData()
			
            ' 2. Validate the data.  We validate all the data at once since the Validate() function can also
			'    modify data as a convenience to the developer.  For example, it can copy data into other fields in the detail table,
			'    or assign an ID to be used in a subsequent insert.
            Call Validate()
			
            ' 3. Set the values in the record with data from UI controls. 
            Call GetUIData()

            ' 4. Save to the database if any value changed.
            If Me.DataSource.IsAnyValueChanged Then
                ' Save is reached only when parsing at least one control changed a value, so
                ' submitting an untouched form makes no database write.
                Me.DataSource.Save()
            End If

            ' Set DataChanged to True so that the data on the page gets refreshed with current data from the database.
            ' This happens in PreRender event based on the current sort, search and filter criteria.
            Me.DataChanged = True
            ' Either DataChanged or ResetData alone is enough to trigger the reload in
            ' Control_PreRender.
            Me.ResetData = True

        End Sub

        ''' <summary>
        ''' Copies every editable control back into DataSource, in column order. DataSource must
        ''' already be set, which SaveData arranges by calling LoadData first.
        ''' </summary>
        Overridable Sub GetUIData()
            Me.GetAddress()    
            Me.GetAvaliableToStart()    
            Me.GetCity()    
            Me.GetEmailAddress()    
            Me.GetFirstName()    
            Me.GetHomePhone()    
            Me.GetImage()    
            Me.GetJobOpeningID()    
            Me.GetLastName()    
            Me.GetSSN()    
            Me.GetState()    
            Me.GetWorkPhone()    
            Me.GetZIP()    

        End Sub
        
        ''' <summary>
        ''' Each getter hands the raw control text to the record's Parse for that column, and Parse
        ''' does the type conversion; the date text for AvaliableToStart goes through the same path.
        ''' </summary>
        Public Overridable Sub GetAddress()
            Me.DataSource.Parse(Me.Address.Text, ApplicationsTable.Address)
        End Sub    
        
        Public Overridable Sub GetAvaliableToStart()
            Me.DataSource.Parse(Me.AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
        End Sub    
        
        Public Overridable Sub GetCity()
            Me.DataSource.Parse(Me.City.Text, ApplicationsTable.City)
        End Sub    
        
        Public Overridable Sub GetEmailAddress()
            Me.DataSource.Parse(Me.EmailAddress.Text, ApplicationsTable.EmailAddress)
        End Sub    
        
        Public Overridable Sub GetFirstName()
            Me.DataSource.Parse(Me.FirstName.Text, ApplicationsTable.FirstName)
        End Sub    
        
        Public Overridable Sub GetHomePhone()
            Me.DataSource.Parse(Me.HomePhone.Text, ApplicationsTable.HomePhone)
        End Sub    
        
        Public Overridable Sub GetImage()
            Me.DataSource.Parse(Me.Image.Text, ApplicationsTable.Image)
        End Sub    
        
        ''' <summary>
        ''' Dropdown values are read through MiscUtils.GetValueSelectedPageRequest rather than a
        ''' Text property, then parsed like the text fields.
        ''' </summary>
        Public Overridable Sub GetJobOpeningID()
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.JobOpeningID), ApplicationsTable.JobOpeningID)
        End Sub    
        
        Public Overridable Sub GetLastName()
            Me.DataSource.Parse(Me.LastName.Text, ApplicationsTable.LastName)
        End Sub    
        
        Public Overridable Sub GetSSN()
            Me.DataSource.Parse(Me.SSN.Text, ApplicationsTable.SSN)
        End Sub    
        
        Public Overridable Sub GetState()
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.State), ApplicationsTable.State)
        End Sub    
        
        Public Overridable Sub GetWorkPhone()
            Me.DataSource.Parse(Me.WorkPhone.Text, ApplicationsTable.WorkPhone)
        End Sub    
        
        Public Overridable Sub GetZIP()
            Me.DataSource.Parse(Me.ZIP.Text, ApplicationsTable.ZIP)
        End Sub    

        ''' <summary>
        ''' Builds the single-record filter from the Applications query parameter. Returning Nothing
        ''' for a missing or blank parameter, or one that decrypts to blank, is what tells LoadData
        ''' to start a new record.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Clears any inner filter left on the shared ApplicationsTable instance so it cannot
            ' narrow this lookup.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()

            ' Get the Request query
			Dim requestQuery as string = CType(Page, BaseApplicationPage).Request.QueryString("Applications")
            
            If requestQuery Is Nothing OrElse requestQuery.Trim = "" Then
                Return Nothing
            End If
            
            ' The parameter arrives encrypted; a blank result after decryption is treated the same
            ' as a missing parameter.
            requestQuery = Page.Decrypt(requestQuery)
            If requestQuery Is Nothing OrElse requestQuery.Trim = "" Then
                Return Nothing
            End If
            
            ' Caching for Debug purposes
			System.Web.HttpContext.Current.Session("QueryString in Add-Applications-Mobile") = requestQuery
            
            ' Decode the query
			If KeyValue.IsXmlKey(requestQuery) Then
                ' This query string has been sent in from another page in the web application.
			    Dim key As KeyValue = KeyValue.XmlToKey(requestQuery)			
				
		            ' An XML key sent from another page is unpacked and only its ID0 column is
		            ' used. Any other text is taken as the ID0 value itself; for example, a
		            ' decrypted parameter of 42 filters on ID0 = 42.
		            wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValueString(ApplicationsTable.ID0))
        
            Else
		      ' These are actual values being directly passed in on the query string
              wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, requestQuery)
        
            End If
            
            Return wc
        End Function

        ''' <summary>
        ''' Returns an empty clause whatever search text or type-ahead settings are passed in.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As New WhereClause()     
                        
            Return wc
        End Function
        
        ''' <summary>
        ''' Same as the full overload with stripHTML set to False.
        ''' </summary>
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
        
        ''' <summary>
        ''' Decides whether resultItem matches prefixText for a type-ahead list. If it does, it cuts
        ''' a display snippet of about columnLength characters, adds it to resultList unless already
        ''' present, and returns whether it added anything. autoTypeAheadSearch chooses the matching
        ''' rule and AutoTypeAheadDisplayFoundText chooses where the snippet is taken from. Both are
        ''' compared in lower case, so the casing of those setting strings does not matter.
        ''' </summary>
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If (stripHTML) Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Finds the first position of the prefix without regard to case, using the current
            ' culture's upper-casing. The result is -1 when the prefix is absent and 0 when the
            ' item starts with it.
            Dim searchWithinStringIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim suggestion As String = ""
            Dim wordFoundFlag As Boolean = False
            Dim itemAdded As Boolean = False
            
                ' In words-starting mode, a match that is not at position 0 must begin a word.
                ' AutoTypeAheadWordSeparators is a regex fragment placed in front of the escaped
                ' prefix. Example with separator " " and prefix an: in New Anderson the raw index
                ' is 4, the regex matches the space at 3, so the index becomes 3 and the item
                ' counts as found. In Dana Smith no word starts with an, so the item is rejected.
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (searchWithinStringIndex <> 0) Then
                    Dim wordsStartingWithSearchString As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (wordsStartingWithSearchString.IsMatch(resultItem)) Then
                        searchWithinStringIndex = wordsStartingWithSearchString.Match(resultItem).Index
                        wordFoundFlag = True
                    End If
                    ' The >= 0 check keeps Chars from being read at -1 when the prefix never
                    ' occurs. When the index lands on a character other than a space, the wider
                    ' \S* pattern moves it back to the start of the run of non-space characters
                    ' before the separator.
                    If searchWithinStringIndex >= 0 AndAlso (resultItem.Chars(searchWithinStringIndex).ToString() <> " ") Then
                        Dim stringStartingWithSearchString As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If (stringStartingWithSearchString.IsMatch(resultItem)) Then
                            searchWithinStringIndex = stringStartingWithSearchString.Match(resultItem).Index
                            wordFoundFlag = True
                        End If
                    End If
                End If

                ' An item qualifies when it starts with the prefix, when a word match was found,
                ' or always in anywhere mode. An item that passes none of these, or a display
                ' setting matching none of the three branches, leaves the suggestion empty, so the
                ' method returns False.
                If (searchWithinStringIndex = 0) Or (wordFoundFlag = True) Or (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                   
                    If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                        
                            ' In anywhere mode, the start is pulled back to the beginning of the
                            ' word that contains the match. For example, prefix der in New
                            ' Anderson moves from index 6 to 4, so the snippet starts at Anderson.
                            Dim stringStartingWithSearchString As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                                If (stringStartingWithSearchString.IsMatch(resultItem)) Then
                                    searchWithinStringIndex = stringStartingWithSearchString.Match(resultItem).Index
                                    wordFoundFlag = True
                                End If
                            End If
                        
                        ' If the rest of the item from the start index fits in columnLength, it is
                        ' used whole. With columnLength 20 and start 3 in New Anderson (12
                        ' characters), 9 <= 20, so the snippet is " Anderson", leading space
                        ' included. Longer tails are cut forward from the start, keeping whole
                        ' words.
                        If (Len(resultItem) - searchWithinStringIndex <= columnLength) Then
                            If searchWithinStringIndex = 0 Then
                                suggestion = resultItem
                            Else
                                suggestion = resultItem.Substring(searchWithinStringIndex)
                            End If
                        Else
                            suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, searchWithinStringIndex, (searchWithinStringIndex + columnLength), StringUtils.Direction.Forward)
                        End If
                        
                    ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                        ' Half the width; CInt rounds .5 to the nearest even number, so
                        ' columnLength 5 gives 2 and 10 gives 5.
                        Dim symetricSpace As Integer = CInt(columnLength / 2)
                        ' Short items are shown whole. A match near the end shows the last
                        ' columnLength characters, and a match within the first half-width shows
                        ' the start. Otherwise a columnLength window centred on the match is cut,
                        ' keeping whole words at both ends. For example, columnLength 10, a
                        ' 40-character item and a 3-letter match at 20 give the window 15 to 25.
                        If (Len(resultItem) <= columnLength) Then
                            suggestion = resultItem
                        ElseIf (searchWithinStringIndex + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - searchWithinStringIndex < symetricSpace) Then
                            suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) - columnLength), (Len(resultItem) - 1), StringUtils.Direction.Backward)
                        ElseIf (searchWithinStringIndex <= symetricSpace) Then
                            suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, searchWithinStringIndex - symetricSpace, searchWithinStringIndex - symetricSpace + columnLength, StringUtils.Direction.Both)
                        End If
                    ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                        ' Here the snippet ends at the first whitespace after the match. Example:
                        ' prefix str in Main Street North is at 5, so the match ends at 8 and the
                        ' first space from 8 is at 11. With columnLength 20 the snippet is Main
                        ' Street. Had the end been past columnLength, the columnLength characters
                        ' before it would be taken, backing off to whole words.
                        Dim firstSpaceAfterString As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        ' The suggestion is extended to the first whitespace after the end of
                        ' the match, or to the end of the item.
                        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchWithinStringIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                        ' When the prefix is not found again from the index, the whitespace search
                        ' starts one character past the index. Otherwise it starts at the end of
                        ' the match, and never before index + 1.
                        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchWithinStringIndex + 1) Else endOfMatch = searchWithinStringIndex + 1
                        If (firstSpaceAfterString.IsMatch(resultItem, endOfMatch)) Then
                            searchWithinStringIndex = firstSpaceAfterString.Match(resultItem, endOfMatch).Index
                        Else
                            searchWithinStringIndex = resultItem.Length
                        End If
                        ' Keeps the end position within the item so Substring cannot run past it.
                        If searchWithinStringIndex > Len(resultItem) Then
                            searchWithinStringIndex = Len(resultItem)
                        End If
                        If searchWithinStringIndex <= columnLength Then
                            suggestion = resultItem.Substring(0, searchWithinStringIndex)
                        Else
                            suggestion = StringUtils.GetSubstringWithWholeWords(resultItem, searchWithinStringIndex - columnLength, searchWithinStringIndex, StringUtils.Direction.Backward)
                        End If
                    End If
                    
                    ' A snippet that lost the prefix while being cut to whole words is rejected,
                    ' and nothing is added.
                    Dim suggestionStartingBySearchStringIndex As Integer = suggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                    If suggestionStartingBySearchStringIndex < 0 Then
                        return False
                    End If
                    ' The snippet is cut at the first line break at or after the prefix, so only
                    ' the line holding the match remains. CRLF is listed before LF so that a CRLF
                    ' break is matched as one unit.
                    Dim firstEndOfLineBeforeString As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim firstEndOfLineBeforeStringIndex As Integer = -1
                    If (firstEndOfLineBeforeString.IsMatch(suggestion, suggestionStartingBySearchStringIndex)) Then
                        firstEndOfLineBeforeStringIndex = firstEndOfLineBeforeString.Match(suggestion, suggestionStartingBySearchStringIndex).Index
                    End If
                    If (firstEndOfLineBeforeStringIndex > -1) Then
                        suggestion = suggestion.Substring(0, firstEndOfLineBeforeStringIndex)
                    End If
                    ' Searching right to left from the prefix position finds the last line break
                    ' before it, and everything up to and including that break is dropped. For
                    ' example, Title, a line feed, then Main Street with prefix str keeps only
                    ' Main Street.
                    Dim lastEndOfLineAfterString As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                    Dim lastEndOfLineAfterStringIndex As Integer = -1
                    If (lastEndOfLineAfterString.IsMatch(suggestion, suggestionStartingBySearchStringIndex)) Then
                        lastEndOfLineAfterStringIndex = lastEndOfLineAfterString.Match(suggestion, suggestionStartingBySearchStringIndex).Index
                    End If
                    If (lastEndOfLineAfterStringIndex > -1) Then
                        suggestion = suggestion.Substring(lastEndOfLineAfterStringIndex + lastEndOfLineAfterString.Match(suggestion, suggestionStartingBySearchStringIndex).Length)
                    End If
                    ' Empty snippets and ones already in the list are skipped, so the list holds
                    ' distinct suggestions and a repeat returns False.
                    If Not String.IsNullOrEmpty(suggestion) AndAlso Not resultList.Contains(suggestion) Then
                        resultList.Add(suggestion)
                        itemAdded = True
                    End If
                        
                End If
        
            return itemAdded
        End Function

        ''' <summary>
        ''' Called in SaveData after LoadData and before GetUIData, so an override sees the values
        ''' as loaded, before the user's edits are parsed in.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Validate the data on the page.
			' Typically, additional validation can be done by by overriding the Validate method
        End Sub

        ''' <summary>
        ''' Deletes by the XML key kept in RecordUniqueId. The IsNewRecord check keeps a form for a
        ''' record that was never stored from reaching XmlToKey.
        ''' </summary>
        Public Overridable Sub Delete()

            ' there isnt an existing record, exit
			If Me.IsNewRecord Then 
				Return
			End If

            ' Delete
            Dim recToDelete As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseApplicationsTable.DeleteRecord(recToDelete)

        End Sub

''' <summary>
''' All reloading for a request happens here, inside one database transaction that the Finally block
''' always ends. Data is reloaded and bound again only when the page has no error and the request is
''' a browser refresh or was flagged by DataChanged or ResetData. When an error is flagged, the
''' values the user entered stay on screen.
''' </summary>
Protected Overridable Sub Control_PreRender(ByVal sender as Object, ByVal e as System.EventArgs) Handles MyBase.PreRender
    Try
        DbUtils.StartTransaction
        Me.RegisterPostback()
    
    If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Re-load the data and update the UI for this control and any child record controls.
        ' This branch of code will run under the following circumstances:
		'	- Page Refresh from Browser
		'	- Some event set the DataChanged to True which would cause currently displayed data to be invalid.  
		'	- A change in the currency of the control's record set.
		Call Me.LoadData()
        Call Me.DataBind()
    End If
    Catch ex As Exception
        ' Any failure while loading or binding is shown to the user as a JavaScript alert carrying
        ' the exception message instead of propagating.
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
        DbUtils.EndTransaction
    End Try
End Sub

    ''' <summary>
    ''' Passes straight to the base implementation; override to keep extra control state in session.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    ''' <summary>
    ''' Passes straight to the base implementation; DataBind calls this on every bind.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores IsNewRecord and CheckSum written by SaveViewState. Missing or blank entries leave
    ''' the current values, and the stored text is the True or False produced by Boolean.ToString,
    ''' which Boolean.Parse accepts.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
        If Not checkSumValue Is Nothing AndAlso checkSumValue.Trim <> "" Then
            Me.CheckSum = checkSumValue
        End If
    End Sub

    ''' <summary>
    ''' The two values are written into ViewState before the base serialises it, so they are part of
    ''' this response's state; anything written after MyBase.SaveViewState would not be included.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Empty hook, called by DataBind after all field setters.
    ''' </summary>
    Public Overridable Sub SetCancelButton()
    End Sub
              
    Private _PreviousUIData As Hashtable = New Hashtable ()
    
    Public Overridable Overloads Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set
            _PreviousUIData = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState under a fixed key so the record's XML key survives postbacks; it is
    ''' Nothing until DataBind binds a stored record that has an ID.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseApplicationsRecordControl_Rec"), String)
        End Get
        Set
            Me.ViewState("BaseApplicationsRecordControl_Rec") = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed view over the base class's _DataSource. The CType in the getter throws
    ''' InvalidCastException if the base field holds a record of a different type.
    ''' </summary>
    Public Shadows Property DataSource() As ApplicationsRecord
        Get
            return CType(Me._DataSource, ApplicationsRecord)
        End Get
        Set
            Me._DataSource = Value
        End Set
    End Property

    Private _checkSum As String
    ''' <summary>
    ''' Carried across postbacks through SaveViewState and LoadViewState; this class only stores it.
    ''' </summary>
    Public Overridable Overloads Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set
            Me._checkSum = Value
        End Set
    End Property

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set
            Me._TotalPages = Value
        End Set
    End Property
        
    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set
            Me._PageIndex = Value
        End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return Me._PageSize
        End Get
        Set
            Me._PageSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting TotalRecords also recomputes TotalPages, rounding up. For example, 45 records with
    ''' PageSize 10 gives Ceiling(4.5) = 5. When PageSize is 0 or less, TotalPages keeps its old
    ''' value, so PageSize must be set first.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
            End If
            Me._TotalRecords = Value
        End Set
    End Property

    Private _DisplayLastPage As Boolean 
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set
            Me._DisplayLastPage = Value
        End Set
    End Property
      
    ''' <summary>
    ''' Each control property searches this control's tree by ID on every access and casts the
    ''' result to the expected type. A control with that ID but a different type raises
    ''' InvalidCastException.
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

    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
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

    Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    ''' <summary>
    ''' JobOpeningID and State are cast to DropDownList, which the populate methods and the change
    ''' handlers rely on.
    ''' </summary>
    Public ReadOnly Property JobOpeningID() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

    Public ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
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

    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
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

    ' event handler for system defined event
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        ' Hands URL expression expansion to the page, passing this control so that expressions are
        ' resolved against its record.
        return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function 'ModifyRedirectUrl

    ' event handler for system defined event
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function 'ModifyRedirectUrl

    ''' <summary>
    ''' Resolves URL placeholders against this control's record. A GetRecord failure is caught and
    ''' leaves rec as Nothing. That only matters when the URL contains a { placeholder, in which
    ''' case a resource-based error is thrown. A plain URL such as Default.aspx still goes through
    ''' without a record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
        
    ''' <summary>
    ''' Resolves the record the same way. With includeSession True it calls the four-argument
    ''' overload; with False it passes False as the fifth argument.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
        
    ''' <summary>
    ''' Prefers the bound DataSource and otherwise fetches the record again by RecordUniqueId. The
    ''' fetched record is returned but not assigned to DataSource.
    ''' </summary>
    Public Overridable Function GetRecord() As ApplicationsRecord
    
        ' When there is no DataSource and no kept RecordUniqueId, an empty record is returned, not Nothing.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        If Not Me.RecordUniqueId Is Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
            Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Return New ApplicationsRecord() 
    End Function

    ''' <summary>
    ''' Typed access to the hosting page. The cast throws when the control sits on a page that is
    ''' not a BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

#End Region

#Region "Helper Functions"
          
    ''' <summary>
    ''' Returns an unrestricted clause, so every job opening is offered; override to narrow the
    ''' list. PopulateJobOpeningIDDropDownList queries only when the clause's RunQuery is True.
    ''' </summary>
    Public Overridable Function CreateWhereClause_JobOpeningIDDropDownList() As WhereClause
      
        ' Create a where clause for the filter JobOpeningID.
    
        Dim wc As WhereClause
        wc = New WhereClause()
        
        Return wc
            
    End Function
          
    ''' <summary>
    ''' Returns an unrestricted clause for the State filter.
    ''' </summary>
    Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
      
        ' Create a where clause for the filter State.
    
        Dim wc As WhereClause
        wc = New WhereClause()
        
        Return wc
            
    End Function
            
    ''' <summary>
    ''' Rebuilds the list in three steps. It inserts a placeholder valued --PLEASE_SELECT--, adds
    ''' job openings ordered by ID0, and then makes sure selectedValue ends up selected even when
    ''' the query did not return it.
    ''' </summary>
    Protected Overridable Sub PopulateJobOpeningIDDropDownList(ByVal selectedValue As String, _
        ByVal maxItems As Integer)
    
        JobOpeningID.Items.Clear()
    
        ' The placeholder is inserted right after Clear, so it stays at index 0 ahead of every
        ' opening.
        JobOpeningID.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        
        Dim wc As WhereClause = CreateWhereClause_JobOpeningIDDropDownList()       
        
        ' Create the order by clause to sort by the display value ascending
        Dim ob As New OrderBy(False, false)
        ' Sorted by ID0 ascending; ID0 is also the display text whenever no display-as text
        ' applies.
        ob.Add(BaseJobOpeningsTable.ID0, OrderByItem.OrderDir.Asc)
		
		Dim displayField As  JobApplicationSystem.Business.JobOpeningsRecord() = Nothing
        
        If (wc.RunQuery) Then
            
            Dim itemsAdded As Integer = 0
            Dim itemIndex As Integer = 0
            Dim tempListItem As ListItem
            Dim itemText, itemValue As String
            Dim usedDisplayValues As New ArrayList()
            
            ' Fetches page after page of maxItems rows, with itemIndex as the page number, and
            ' stops on a short page or once maxItems items have been added. With maxItems 100, a
            ' first page of 100 rows that are all added ends the loop at once. Rows skipped for a
            ' missing ID0 or an ID already listed cause page 1 to be fetched as well.
            While True
                displayField = BaseJobOpeningsTable.GetRecords(wc, ob, itemIndex, maxItems)
                
                For Each rec As JobApplicationSystem.Business.JobOpeningsRecord In displayField
                    itemText = Nothing
                    itemValue = Nothing
                                        
                    If (rec.ID0Specified) Then
                        itemValue = rec.ID0.ToString()

                        ' A row is skipped once the limit is reached or when its value is already
                        ' in the list.
                        If (itemsAdded < maxItems AndAlso JobOpeningID.Items.FindByValue(itemValue) Is Nothing) Then
                            
                            ' The display text is the foreign key's display-as text when the
                            ' column is an expandable non-composite key with display-as turned on.
                            ' Otherwise it is the record's formatted ID0, and if that is blank,
                            ' the raw value.
                            Dim isExpandableFK As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
                            If( isExpandableFK AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs) Then
                                itemText = BaseApplicationsTable.GetDFKA(rec, ApplicationsTable.JobOpeningID)
                            End If
                            If(Not isExpandableFK OrElse String.IsNullOrEmpty(itemText)) Then
                                itemText = rec.Format(BaseJobOpeningsTable.ID0)
                            End If
                            
                            If (itemText Is Nothing OrElse itemText.Trim() = "") Then
                                itemText = itemValue
                            End If
                            If IsNothing(itemText) Then
                                itemText = ""
                            End If
                            itemText = itemText.Trim()
                            
                            ' Truncate the string if necessary
                            If itemText.Length > 50 Then
                                ' Texts longer than 50 characters are cut to 50 plus an ellipsis,
                                ' so two long names that share their first 50 characters become
                                ' duplicates and get the ID suffix below.
                                itemText = itemText.Substring(0, 50) & "..."
                            End If
                            
                            ' Check for possible duplicate item values and revise display value of previous item as well if found
                            tempListItem = JobOpeningID.Items.FindByText(itemText)
                            ' On a text clash, both the earlier and the new item get an ID suffix,
                            ' using at most 38 characters of the value. Two openings shown as
                            ' Clerk with IDs 7 and 9 become Clerk (ID 7) and Clerk (ID 9). A third
                            ' Clerk with ID 12 finds no item with the bare text, but Clerk is
                            ' already recorded in usedDisplayValues, so it becomes Clerk (ID 12).
                            If Not IsNothing(tempListItem) Then
                                usedDisplayValues.Add(itemText)
                                If Not String.IsNullOrEmpty(tempListItem.Value) Then
                                    tempListItem.Text = itemText & " (ID " & _
                                        tempListItem.Value.Substring(0, Math.Min(tempListItem.Value.Length, 38)) & ")"
                                End If
                            End If
                    
                            ' Now, add the item.
                            Dim listItem As New ListItem(itemText, itemValue)
                            JobOpeningID.Items.Add(listItem)
                            
                            ' Check for possible duplicate item name in listbox and revise as well
                            If usedDisplayValues.Contains(itemText) AndAlso Not String.IsNullOrEmpty(itemValue) Then
                                listItem.Text = itemText & " (ID " & _
                                    itemValue.Substring(0, Math.Min(itemValue.Length, 38)) & ")"
                            End If
                    
                            itemsAdded += 1
                        End If
                    End If
                Next
                itemIndex += 1
                ' A page shorter than maxItems means there are no more rows; reaching the limit
                ' ends the loop even if more rows exist.
                If displayField.Length <> maxItems OrElse itemsAdded >= maxItems Then
                    Exit While
                End If
            End While
        End If
    
        ' If the dropdownlist has an existing value, we need to make sure it is in the list.
			' This is the case where the existing value doesn't show up in the list of available
			' values retrieved from the database, perhaps because of the WhereClause we specified and
			' the existing value doesn't satisfy that WhereClause. In this case, we want to manually
			' add an item for the existing value.
			'
			' If the selected value wasn't found in the dropdownlist, then the call to SetSelectedValue
			' will return false. This is our cue to add the selected value to the dropdownlist.
			'
			If Not selectedValue Is Nothing AndAlso _
					selectedValue.Trim() <> "" AndAlso _
					Not MiscUtils.SetSelectedValue(JobOpeningID, selectedValue) AndAlso _
					Not MiscUtils.SetSelectedDisplayText(JobOpeningID, selectedValue) Then

                    ' Try to get the display text for the selected value.
			
				Dim filter As CompoundFilter = new CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
				' Looks up the one opening whose ID0 equals selectedValue and adds it through
				' ResetSelectedItem so it is shown and selected. An empty result or any exception
				' leaves the list as it was built.
				Dim whereClause As WhereClause = new WhereClause()
     
				filter.AddFilter(New ColumnValueFilter(BaseJobOpeningsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))

				whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
				            
				Try
					Dim recList() As JobApplicationSystem.Business.JobOpeningsRecord = BaseJobOpeningsTable.GetRecords(whereClause, New OrderBy(False, False), 0, 1)

					If Not recList Is Nothing AndAlso recList.Length = 1 Then
						Dim rec As JobApplicationSystem.Business.JobOpeningsRecord = recList(0)
				
						Dim itemValue, itemName As String
						itemValue = Nothing
						itemName = Nothing
				
						' Set the value from the record. Since the item is not in the list, we need to add it.
                
						If (rec.ID0Specified) Then
							itemValue = rec.ID0.ToString()
							' we need to add the item explicitly to the dropdown list.

							Dim isExpandableFK As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
                                            
							If( isExpandableFK AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs) Then
								itemName = BaseApplicationsTable.GetDFKA(rec, ApplicationsTable.JobOpeningID)
							End If
							If(Not isExpandableFK OrElse String.IsNullOrEmpty(itemName)) Then
								itemName = rec.Format(BaseJobOpeningsTable.ID0)
							End If
                            
							If (itemName Is Nothing OrElse itemName.Trim() = "") Then
								itemName = itemValue
							End If

							MiscUtils.ResetSelectedItem(JobOpeningID, New ListItem(itemName, itemValue))
                    
						End If
					End If
				Catch 
				End Try
							
            End If
    
    End Sub
        
    ''' <summary>
    ''' Fills the placeholder plus the states supplied by MiscUtils.PopulateStates. It then tries to
    ''' select selectedValue by value, then by display text, then by its formatted display text.
    ''' Only if all three fail is a new item added, shown with the formatted text (or the raw value
    ''' when formatting gives a blank) and valued with selectedValue.
    ''' </summary>
    Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, _
        ByVal maxItems As Integer)
    
        State.Items.Clear()
    
        State.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        MiscUtils.PopulateStates(State)
    
        ' If the dropdownlist has an existing value, we need to make sure it is in the list.
			' If the selected value wasn't found in the dropdownlist, then the call to SetSelectedValue
			' will return false. This is our cue to add the selected value to the dropdownlist.
			'
			If Not selectedValue Is Nothing AndAlso _
					selectedValue.Trim() <> "" AndAlso _
					Not MiscUtils.SetSelectedValue(State, selectedValue) AndAlso _
					Not MiscUtils.SetSelectedDisplayText(State, selectedValue) AndAlso _
					Not MiscUtils.SetSelectedDisplayText(State, ApplicationsTable.State.Format(selectedValue)) Then

                Dim itemValue As String
                itemValue = ApplicationsTable.State.Format(selectedValue)
                If (itemValue Is Nothing OrElse itemValue.Trim() = "") Then
                        itemValue = selectedValue
                End If

                    MiscUtils.ResetSelectedItem(State, new ListItem(itemValue, selectedValue))
            End If
    
    End Sub
   
#End Region

#Region "Events"

    ''' <summary>
    ''' Leaves the form without saving. When the request carries a non-empty target parameter, the
    ''' page is treated as a popup and closed by script. A missing parameter comes back as Nothing,
    ''' which the VB &lt;&gt; operator treats as equal to "", so the control redirects back instead.
    ''' Controls are marked for saving to session before RedirectBack.
    ''' </summary>
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        Dim shouldRedirect As Boolean = True
        
        Try
            
                If Me.Page.Request("target") <> "" Then
                    shouldRedirect = false
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If
              
        Catch ex As Exception
            ' On failure no redirect happens. The page is flagged with ErrorOnPage, which also
            ' stops Control_PreRender from reloading, and the message is shown as an alert.
            shouldRedirect = false
            Page.ErrorOnPage = True
    
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
        If (shouldRedirect) Then
                
                Page.ShouldSaveControlsToSession = True
                
                Page.RedirectBack()
        End If
        
    End Sub
        
    ''' <summary>
    ''' Picks up a choice left in session under this dropdown's ClientID plus _SelectedValue and
    ''' _SelectedDisplayText. It appends the choice as a new item, selects it, and removes both keys
    ''' so it is applied only once. Nothing happens unless both values are non-empty; a Nothing read
    ''' from session compares equal to "" here.
    ''' </summary>
    Protected Overridable Sub JobOpeningID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        
		Dim selectedValue As String = CType(Me.Page.Session(Me.JobOpeningID.ClientID & "_SelectedValue"), String)
		Dim selectedText As String = CType(Me.Page.Session(Me.JobOpeningID.ClientID & "_SelectedDisplayText"), String)
		
		If selectedText <> "" AndAlso selectedValue <> "" Then
			Me.JobOpeningID.Items.Add(New ListItem(selectedText, selectedValue))
			Me.JobOpeningID.SelectedIndex = Me.JobOpeningID.Items.Count - 1
    		
			Me.Page.Session.Remove(Me.JobOpeningID.ClientID & "_SelectedValue")
			Me.Page.Session.Remove(Me.JobOpeningID.ClientID & "_SelectedDisplayText")
		End If
    End Sub
        
    ''' <summary>
    ''' Same session hand-off as for JobOpeningID, keyed on the State dropdown's ClientID.
    ''' </summary>
    Protected Overridable Sub State_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        
		Dim selectedValue As String = CType(Me.Page.Session(Me.State.ClientID & "_SelectedValue"), String)
		Dim selectedText As String = CType(Me.Page.Session(Me.State.ClientID & "_SelectedDisplayText"), String)
		
		If selectedText <> "" AndAlso selectedValue <> "" Then
			Me.State.Items.Add(New ListItem(selectedText, selectedValue))
			Me.State.SelectedIndex = Me.State.Items.Count - 1
    		
			Me.Page.Session.Remove(Me.State.ClientID & "_SelectedValue")
			Me.Page.Session.Remove(Me.State.ClientID & "_SelectedDisplayText")
		End If
    End Sub
        
    ''' <summary>
    ''' The text-change handlers are empty hooks for subclasses. ASP.NET raises them on a postback
    ''' after Load, when a box's text differs from its previous value.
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

#End Region
		
End Class
End Namespace
