' Implements an editing form for one Applications record, with text boxes, a job-opening quick
' selector, a state drop-down and a photo upload with a preview image. LoadData finds the record,
' either from the stored RecordUniqueId or from the encrypted "Applications" query parameter
' through CreateWhereClause. DataBind then pushes each field into its control through the Set*
' methods and records IsNewRecord and RecordUniqueId. SaveData reloads the record, pulls the
' controls back through the Get* methods, saves the record and then saves the two child table
' controls it finds on the page. Control_PreRender reloads and rebinds inside a database
' transaction when the DataChanged, ResetData or page-refresh flags are set. IsNewRecord, CheckSum
' and RecordUniqueId live in ViewState so they survive postbacks, and the class also holds the
' formula-evaluation and type-ahead snippet helpers used by the form.
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

Namespace Controls.Edit_Applications


''' <summary>
''' The generated superclass for the <see cref="ApplicationsRecordControl"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="ApplicationsRecordControl"></see> class instead.
''' </remarks>
''' <seealso cref="ApplicationsRecordControl"></seealso>

Public Class BaseApplicationsRecordControl
        Inherits BaseApplicationRecordControl


#Region "Utility Functions"
   
    ''' <summary>
    ''' Binds the EvaluateFormula overload that matches the DataSource.EvaluateFormulaDelegate
    ''' signature, so the control's own evaluation can be passed wherever that delegate type is
    ''' expected.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    
#End Region  

#Region "Control Events"

        ''' <summary>
        ''' Empty Init handler; a subclass can override it to add work before Load.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
        End Sub

        ''' <summary>
        ''' Wires the change events of the job-opening selector, the state drop-down and every text
        ''' box to their overridable handlers on each Load, before any postback events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Register the event handlers.
            AddHandler Me.JobOpeningID.SelectedIndexChanged, AddressOf JobOpeningID_SelectedIndexChanged
            AddHandler Me.State.SelectedIndexChanged, AddressOf State_SelectedIndexChanged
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

#End Region
  
#Region "Previous Data"

        ''' <summary>
        ''' A new, empty Hashtable is created for each control instance; the code here only reads
        ''' and replaces it through the property.
        ''' </summary>
        Private _PreviousUIData As New System.Collections.Hashtable

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                _PreviousUIData = value
            End Set
        End Property

        ''' <summary>
        ''' The key sits in ViewState under a fixed name, so it survives postbacks and lets LoadData
        ''' fetch the record directly instead of rebuilding the where clause.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return ViewState("BaseApplicationsRecordControl_Rec")
            End Get
            Set(ByVal value As String)
                ViewState("BaseApplicationsRecordControl_Rec") = value
            End Set
        End Property

      
#End Region

#Region "Public Properties"

         ''' <summary>
         ''' Typed view over the inherited _DataSource field; DirectCast throws InvalidCastException
         ''' if a record of any other type was stored there.
         ''' </summary>
         Public Property DataSource() As ApplicationsRecord
            Get
                Return DirectCast(Me._DataSource, ApplicationsRecord)
            End Get
            Set(ByVal value As ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string holder; LoadViewState and SaveViewState carry its value across postbacks
        ''' through the "CheckSum" ViewState key.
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
        
         Public Property PageSize() As Integer
            Get
                    Return Me._PageSize
                End Get
                Set(ByVal value As Integer)
                    Me._PageSize = value
                End Set
        End Property
        Private _PageSize As Integer
        
         ''' <summary>
         ''' Setting this also recomputes TotalPages, so PageSize must already be set for the page
         ''' count to change.
         ''' </summary>
         Public Property TotalRecords() As Integer
            Get
                    Return Me._TotalRecords
                End Get
                Set(ByVal value As Integer)
                    ' When PageSize is 0 or less, TotalPages keeps its old value and no division
                    ' is done. Example: PageSize 10 and value 25 give 25 / 10 = 2.5, and Ceiling
                    ' rounds it up to 3 pages.
                    If Me.PageSize > 0 Then 
                        Me.TotalPages = System.Math.Ceiling(value / Me.PageSize)
                    End If
                    Me._TotalRecords = value
                End Set
        End Property
        Private _TotalRecords As Integer
        
        ''' <summary>
        ''' Plain flag with no logic of its own in this class.
        ''' </summary>
        Public Property DisplayLastPage() As Boolean
            Get
                    Return Me._DisplayLastPage
                End Get
                Set
                    Me._DisplayLastPage = value
                End Set
        End Property
        Private _DisplayLastPage As Boolean
          

#End Region  

#Region "Public Functions"
  
        ''' <summary>
        ''' Chooses the record in two ways. A non-blank RecordUniqueId wins and loads that record
        ''' directly. Otherwise CreateWhereClause is queried: with no clause, or RunQuery off, an
        ''' empty new record is bound and the panel is hidden; with no matching rows the panel is
        ''' hidden and DataSource is left as it was; with a match, only the first returned row is
        ''' reloaded through its XML key.
        ''' </summary>
        Public Overridable Sub LoadData() 
        
          
            ' Load the Record based on the Record Unique Id
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                DataSource = ApplicationsTable.GetRecord(RecordUniqueId, True)
                Exit Sub
            End If
            
            ' Load the Data from the Database based on the Where Clause. 
            
            Dim wc As WhereClause = CreateWhereClause()
             ' The panel is made visible first, so an earlier hidden state is undone whenever a
             ' record is found; the branches below hide it again when nothing is found.
             Dim __setPanelVis As Panel =  DirectCast(MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel"), Panel)
            If __setPanelVis IsNot Nothing Then
                __setPanelVis.Visible = True
            End If
            If wc Is Nothing OrElse Not wc.RunQuery Then
                DataSource = New ApplicationsRecord()
                If __setPanelVis IsNot Nothing Then
                    __setPanelVis.Visible = False
                End If
            Else
                Dim recList As ApplicationsRecord() = ApplicationsTable.GetRecords(wc, Nothing, 0, 2)
                If recList.Length = 0 Then
                    ' RunQuery is switched off when nothing matched, and the panel is hidden so
                    ' SaveData later exits without writing.
                    wc.RunQuery = False
                    If __setPanelVis IsNot Nothing Then
                        __setPanelVis.Visible = False
                    End If
                Else
                    DataSource = ApplicationsTable.GetRecord(recList(0).GetID.ToXmlString(), True)
                End If
            End If
           
            
        End Sub

          ''' <summary>
          ''' Runs the base binding first, then fills every field and its label in a fixed order,
          ''' then sets IsNewRecord from the record and resets or registers the two child tables.
          ''' </summary>
          Public Overrides Sub DataBind()
            MyBase.DataBind()

         ' Session-held control values are cleared before the fields are refilled from the record.
         ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record there is nothing to show, so the controls keep whatever they held
                ' and IsNewRecord is not touched.
                Return
            End If
        
            SetAddress()
            SetAddressLabel()
            SetAvaliableToStart()
            SetAvaliableToStartLabel()
            SetCity()
            SetCityLabel()
            SetEmailAddress()
            SetEmailAddressLabel()
            SetFirstName()
            SetFirstNameLabel()
            SetHomePhone()
            SetHomePhoneLabel()
            SetJobOpeningID()
            SetJobOpeningIDLabel()
            SetLastName()
            SetLastNameLabel()
            SetPhotoImage()
            SetPhotoLabel()
            SetSSN()
            SetSSNLabel()
            SetState()
            SetStateLabel()
            SetWorkPhone()
            SetWorkPhoneLabel()
            SetZIP()
            SetZIPLabel()
    
          
            ' IsNewRecord is True unless the record reports IsCreated. Only then is its key stored
            ' into RecordUniqueId, so the next LoadData takes the direct-key path.
            IsNewRecord = True
            If Me.DataSource.IsCreated Then
               IsNewRecord = False

               If Not Me.DataSource.GetID() Is Nothing Then
                      RecordUniqueId = Me.DataSource.GetID.ToXmlString()
               End If

            End If
            Dim EducationTableControl As EducationTableControl
            Dim EmploymentHistoryTableControl As EmploymentHistoryTableControl
            ' Nothing in this method sets this flag to True, so the child tables are reset only
            ' when the page is refreshed.
            Dim dataDependencyRulesApplied As Boolean = False
            
            EducationTableControl = DirectCast(MiscUtils.FindControlRecursively(Page, "EducationTableControl"), EducationTableControl)
            ' The child table is looked up on the whole page, not just inside this control, and is
            ' used without a Nothing check.
            If dataDependencyRulesApplied OrElse Page.IsPageRefresh Then EducationTableControl.ResetControl()
            Page.SetControl("EducationTableControl")
            
            EmploymentHistoryTableControl = DirectCast(MiscUtils.FindControlRecursively(Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
            If dataDependencyRulesApplied OrElse Page.IsPageRefresh Then EmploymentHistoryTableControl.ResetControl()
            Page.SetControl("EmploymentHistoryTableControl")
            
        End Sub
  
        ''' <summary>
        ''' Shows the stored value through the record's own Format. When the record is missing or
        ''' the field is unspecified, it shows the column's default value formatted by the column,
        ''' so a new record starts with defaults rather than blanks.
        ''' </summary>
        Public Overridable Sub SetAddress() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Address)
                Me.Address.Text = formattedValue
      
            Else
                Me.Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.Address.TextChanged, AddressOf Me.Address_TextChanged
            
        End Sub
        
          ''' <summary>
          ''' Besides setting the text, attaches a client-side date mask built from the current
          ''' culture's short date pattern.
          ''' </summary>
          Public Overridable Sub SetAvaliableToStart() 
            ' Apostrophes are removed because the pattern is embedded in a single-quoted
            ' JavaScript string, and it is lower-cased. Example: "M/d/yyyy" becomes "m/d/yyyy".
            Me.AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & _
                System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern.Replace("'", "").ToLower() & "')")
      
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AvaliableToStartSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
                Me.AvaliableToStart.Text = formattedValue
      
            Else
                Me.AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.AvaliableToStart.TextChanged, AddressOf Me.AvaliableToStart_TextChanged
            
        End Sub
        
          Public Overridable Sub SetCity() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.City)
                Me.City.Text = formattedValue
      
            Else
                Me.City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.City.TextChanged, AddressOf Me.City_TextChanged
            
        End Sub
        
          Public Overridable Sub SetEmailAddress() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
                Me.EmailAddress.Text = formattedValue
      
            Else
                Me.EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.EmailAddress.TextChanged, AddressOf Me.EmailAddress_TextChanged
            
        End Sub
        
          Public Overridable Sub SetFirstName() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.FirstNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.FirstName)
                Me.FirstName.Text = formattedValue
      
            Else
                Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.FirstName.TextChanged, AddressOf Me.FirstName_TextChanged
            
        End Sub
        
          Public Overridable Sub SetHomePhone() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.HomePhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
                Me.HomePhone.Text = formattedValue
      
            Else
                Me.HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.HomePhone.TextChanged, AddressOf Me.HomePhone_TextChanged
            
        End Sub
        
        
''' <summary>
''' Picks the value to show in three cases: the record's JobOpeningID when specified; Nothing for a
''' saved record that has no value, so a saved record never picks up the column default; otherwise
''' the column default. It then makes sure the selector shows that value and attaches the popup that
''' opens the job-openings quick selector.
''' </summary>
Public Overridable Sub SetJobOpeningID()


            Dim selectedValue As String = Nothing
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.JobOpeningIDSpecified Then
                selectedValue = Me.DataSource.JobOpeningID.ToString
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then 
                selectedValue = Nothing 
            Else   
                selectedValue = ApplicationsTable.JobOpeningID.DefaultValue
            End If
            
            
            
            ' An empty or missing value leaves the selector showing the "Please Select" item,
            ' whose value is the "--PLEASE_SELECT--" sentinel and whose text is localized.
            If selectedValue Is Nothing OrElse selectedValue = "" Then 
                MiscUtils.ResetSelectedItem(Me.JobOpeningID, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
                
            End If
            
           
            JobOpeningID.SetFieldMaxLength(50) ' maximum length stored in database
            Dim valuesHash As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            Dim formulaEvaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
            
            ' The database lookup runs only when the value matches neither an existing item value
            ' nor an item's display text; the two MiscUtils calls are tried in that order and stop
            ' at the first match.
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(JobOpeningID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(JobOpeningID, selectedValue) Then
             
                ' Filters JobOpenings on ID0 equal to the selected value, with the filter wrapped
                ' in an AND compound.
                Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim wc As WhereClause = New WhereClause()
                filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(JobOpeningsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False)) 
                wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

                Try
                    ' Any exception from this lookup is caught and discarded, so the selector
                    ' keeps the items it already had.
                    Dim recordList() As JobOpeningsRecord = JobOpeningsTable.GetRecords( wc, New OrderBy(False, False), 0, 1)
                    Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                    If recordList IsNot Nothing AndAlso recordList.Length = 1 Then
                        Dim curJobOpeningsRecord As JobOpeningsRecord = recordList(0)
                        Dim valueField As String = Nothing
                        Dim textDisplayField As String = Nothing
                        
                        ' An item is added only when the fetched row has ID0 set; otherwise the
                        ' selector is left unchanged.
                        If curJobOpeningsRecord.ID0Specified Then
                            valueField = curJobOpeningsRecord.ID0.ToString 
                   
                        ' Display text falls back in order: the display-as text of the foreign key
                        ' when the column is an expandable non-composite key with display-as on,
                        ' then the formatted ID0, then the raw value.
                        Dim applyDFKA as Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID) 
                        If applyDFKA AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs Then
                                 textDisplayField = BaseApplicationsTable.GetDFKA(curJobOpeningsRecord, ApplicationsTable.JobOpeningID) 
                          End If    
                        If Not applyDFKA Or String.IsNullOrEmpty(textDisplayField) Then
                            textDisplayField = curJobOpeningsRecord.Format(JobOpeningsTable.ID0)
                        End If   
                            If textDisplayField Is Nothing OrElse textDisplayField.Trim = "" Then 
                                textDisplayField = valueField
                            End If
                            
                            ' The resolved row replaces the selector's current item, so a value
                            ' that was not in the list still shows with readable text.
                            MiscUtils.ResetSelectedItem(Me.JobOpeningID, New ListItem(textDisplayField, valueField))
                          
                        End If
                      
                    End If
                Catch
                End Try   
            End If
            
                 ' The relative selector path first goes through this control's expression
                 ' evaluation and then through the page's.
                 Dim popupURL As String = ModifyRedirectUrl("../JobOpenings/JobOpenings-QuickSelector.aspx", "", True)
            popupURL = Page.ModifyRedirectUrl(popupURL, "", True)
              ' Each query parameter value is encrypted through the page before being appended,
              ' and the empty-selection parameters carry the same sentinel and localized text used
              ' above.
              popupURL = popupURL & "?Target=" & Me.JobOpeningID.ClientID & "&DFKA=" & Page.Encrypt("ID", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
         
          ' AutoPostBack is written as lower-case "true" or "false" to form a JavaScript boolean,
          ' and "return false" stops the click's default action so only the popup opens.
          JobOpeningID.Attributes("onClick") = "initializePopupPage(this, '" & popupURL & "', " & System.Convert.ToString(JobOpeningID.AutoPostBack).ToLower()  & ", event); return false;"
   
End Sub
        
        
          Public Overridable Sub SetLastName() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.LastNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)
                Me.LastName.Text = formattedValue
      
            Else
                Me.LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.LastName.TextChanged, AddressOf Me.LastName_TextChanged
            
        End Sub
        
        Public Overridable Sub SetPhotoImage() 
  
               ' Without a stored photo the image is hidden; with one, the image gets a thumbnail
               ' URL and a hover popup that loads the full image by table, key and field name.
               If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                
                    PhotoImage.Attributes.Add("onclick", "gPersist=true;")
                    PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                    
                    ' The alt text is the column name, HTML-encoded before being placed in the
                    ' script.
                    Dim altText As String = System.Web.HttpUtility.HtmlEncode(ApplicationsTable.Photo.Name)
                    Dim resourceValue As String = System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%")
                    
                    If Not (resourceValue.Equals("%ISD_DEFAULT%")) Then
                       altText = System.Web.HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
                    End If  
                    
                    ' The table name, the URL-encoded record key and the field name are each
                    ' encrypted before being embedded in the GetImage call string.
                    PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Applications", True) & "\"", \""" & _
                             Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) & "\"", \""" & _
                             Page.Encrypt("Photo", True) & "\"", \""" & _
                             NetUtils.EncodeStringForHtmlDisplay(altText.SubString(0, altText.Length))& "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\""" & ", false, 200, 300, true, PopupDisplayWindowCallBackWith20" & ");"",500);")
                                    
                    ' The thumbnail URL carries the encrypted table name, field name and XML key
                    ' of the record.
                    PhotoImage.ImageUrl =  Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Page.Encrypt("Applications", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100) 
                    PhotoImage.Visible = True
               Else
                    PhotoImage.Visible = False
               End If
         
        End Sub
        
          Public Overridable Sub SetSSN() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.SSNSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.SSN)
                Me.SSN.Text = formattedValue
      
            Else
                Me.SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.SSN.TextChanged, AddressOf Me.SSN_TextChanged
            
        End Sub
        
        
''' <summary>
''' Uses the same three-way choice of value as SetJobOpeningID, then rebuilds the whole drop-down
''' around it.
''' </summary>
Public Overridable Sub SetState()


            Dim selectedValue As String = Nothing
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.StateSpecified Then
                selectedValue = Me.DataSource.State.ToString
            ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then 
                selectedValue = Nothing 
            Else   
                selectedValue = ApplicationsTable.State.DefaultValue
            End If
            
            
            ' The list is cleared and refilled on every bind, so items added earlier are dropped.
            PopulateStateDropDownList(selectedValue, 100)
            
        End Sub
        
        
Public Overridable Sub SetWorkPhone() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.WorkPhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
                Me.WorkPhone.Text = formattedValue
      
            Else
                Me.WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.WorkPhone.TextChanged, AddressOf Me.WorkPhone_TextChanged
            
        End Sub
        
          Public Overridable Sub SetZIP() 
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ZIPSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.ZIP)
                Me.ZIP.Text = formattedValue
      
            Else
                Me.ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
            End If
            
            ' Hookup a new event handler
            
            AddHandler Me.ZIP.TextChanged, AddressOf Me.ZIP_TextChanged
            
        End Sub
        
          
        ''' <summary>
        ''' This and the other empty label setters do nothing here; they can be overridden to set
        ''' label text.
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
        
          
        Public Overridable Sub SetJobOpeningIDLabel() 
         
        End Sub
        
          
        Public Overridable Sub SetLastNameLabel() 
         
        End Sub
        
          
        Public Overridable Sub SetPhotoLabel() 
         
        End Sub
        
        ''' <summary>
        ''' Evaluates a formula that is just a quoted string literal, with this record as the data
        ''' source, and shows the result in the SSN label.
        ''' </summary>
        Public Overridable Sub SetSSNLabel() 
         
            Me.SSNLabel.Text = EvaluateFormula("""Social Security""") 
            
        End Sub
        
          
        Public Overridable Sub SetStateLabel() 
         
        End Sub
        
          
        Public Overridable Sub SetWorkPhoneLabel() 
         
        End Sub
        
          
        Public Overridable Sub SetZIPLabel() 
         
        End Sub
        
   
       
        ''' <summary>
        ''' Empty; DataBind calls the same-named method on the child tables when the page is
        ''' refreshed.
        ''' </summary>
        Public Overridable Sub ResetControl() 
               
            
        End Sub
        
        
    ''' <summary>
    ''' Main evaluation path that every shorter overload funnels into. Evaluation runs against the
    ''' given record, or this control's DataSource when none is given. A Nothing result becomes an
    ''' empty string, and a format string is applied only when the formula does not format its own
    ''' result.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula as string, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean,ByVal e As FormulaEvaluator) As String
    
    ' A caller may pass its own evaluator; otherwise a new one is made for this call.
    if (e Is Nothing) Then
		e = New FormulaEvaluator(Nothing)
        end if

        ' Variables are cleared first so that a reused evaluator does not carry values from an
        ' earlier call.
        e.Variables.Clear()
         
        Dim value As Object
    
    If variables IsNot Nothing Then 
            For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If
        ' A Nothing record argument falls back to this control's DataSource, which may itself be
        ' Nothing.
        If Not dataSourceForEvaluate Is Nothing 
          e.DataSource = dataSourceForEvaluate
        Else
          e.DataSource = Me.DataSource
        End If
    
        e.CallingControl = Me
        value = e.Evaluate(formula)
      
        If value Is Nothing Then
            Return ""
        Else
            ' Format is applied only when it is non-empty and the formula is empty or contains no
            ' "Format(". Example: format "C" with formula "[X]" goes through
            ' BaseFormulaUtilsGEN.Format, while "Format([X], 'C')" is returned with ToString
            ' unchanged.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            Else
                Return value.ToString
            End If
        End If
        
        
    End Function
    
    
    ''' <summary>
    ''' Supplies no evaluator, so a new one is created.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    ''' <summary>
    ''' Passes no format string, so the value is returned with ToString.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
	Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
       
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return  EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    ''' <summary>
    ''' The shortest form: evaluates against this control's DataSource with no format, no variables
    ''' and a new evaluator.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
  
         Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
       
          ''' <summary>
          ''' Empty hook that Control_PreRender calls before any reload.
          ''' </summary>
          Public Overridable Sub RegisterPostback()
           
        End Sub 

        
        ''' <summary>
        ''' LoadData runs first, so DataSource is the stored record that the UI values are then
        ''' written over, not a stale object from an earlier bind.
        ''' </summary>
        Public Overridable Sub SaveData() 
            ' This will save the modifications made here in the UI (if any) to the database
            
            ' First, load the record from the database
            LoadData()


            ' A hidden panel means LoadData found no record, so nothing is written for this
            ' control or for the child tables.
            Dim __setPanelVis As Panel =  DirectCast(MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel"), Panel)
            If (Not IsNothing(__setPanelVis) AndAlso Not __setPanelVis.Visible) Then
                    Exit Sub
            End If
            If DataSource Is Nothing Then
                Exit Sub
            End If
             ' Validate is empty in this class, so without an override no check runs before the UI
             ' values are copied into the record.
             Me.Validate()
            ' Set the values in the record with data from UI controls
            Me.GetUIData()

            ' Save the record to the database
            If DataSource.IsAnyValueChanged Then
                ' Nothing is written when no field value changed.
                DataSource.Save()
                End If

            ' Mark the record to reload itself from the database
            DataChanged = True
            ' These flags make Control_PreRender reload and rebind after the save, so the form
            ' shows what the database holds.
            ResetData = True
            ' The child tables are saved after the parent record and whether or not the parent
            ' changed; both are looked up on the whole page and used without a Nothing check.
            Dim EducationTableControl As EducationTableControl
            EducationTableControl = MiscUtils.FindControlRecursively(Page, "EducationTableControl")
            EducationTableControl.SaveData()
            Dim EmploymentHistoryTableControl As EmploymentHistoryTableControl
            EmploymentHistoryTableControl = MiscUtils.FindControlRecursively(Page, "EmploymentHistoryTableControl")
            EmploymentHistoryTableControl.SaveData()

        End Sub

        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetUIData() 
            
            ' Copies each control back into its column in a fixed order; DataSource must already
            ' be loaded or each Parse call fails.
            Me.GetAddress()
            Me.GetAvaliableToStart()
            Me.GetCity()
            Me.GetEmailAddress()
            Me.GetFirstName()
            Me.GetHomePhone()
            Me.GetJobOpeningID()
            Me.GetLastName()
            Me.GetPhoto()
            Me.GetSSN()
            Me.GetState()
            Me.GetWorkPhone()
            Me.GetZIP()
            
        End Sub
  
        
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetAddress() 
            ' Parse converts the text to the column's type and stores it in the record.
            Me.DataSource.Parse(Me.Address.Text, ApplicationsTable.Address )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetAvaliableToStart() 
            Me.DataSource.Parse(Me.AvaliableToStart.Text, ApplicationsTable.AvaliableToStart )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetCity() 
            Me.DataSource.Parse(Me.City.Text, ApplicationsTable.City )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetEmailAddress() 
            Me.DataSource.Parse(Me.EmailAddress.Text, ApplicationsTable.EmailAddress )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetFirstName() 
            Me.DataSource.Parse(Me.FirstName.Text, ApplicationsTable.FirstName )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetHomePhone() 
            Me.DataSource.Parse(Me.HomePhone.Text, ApplicationsTable.HomePhone )
        End Sub

       
        ' Set the values in the record with data from UI controls
      Public Overridable Sub GetJobOpeningID() 

            'Parse GetJobOpeningID  Now.
            Dim value As String = MiscUtils.GetValueSelectedPageRequest(JobOpeningID)
            ' The value is read through MiscUtils.GetValueSelectedPageRequest for this selector
            ' rather than from a text property.
            Me.DataSource.Parse(value, ApplicationsTable.JobOpeningID )
            
      End Sub
       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetLastName() 
            Me.DataSource.Parse(Me.LastName.Text, ApplicationsTable.LastName )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetPhoto() 
            ' The stored photo is overwritten only when a file was posted with a non-empty name
            ' and non-zero length, so submitting the form without choosing a file keeps the
            ' existing image.
            If Me.Photo.PostedFile IsNot Nothing AndAlso Me.Photo.PostedFile.FileName.Length > 0 AndAlso Me.Photo.PostedFile.ContentLength > 0 Then
                Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetFileContent(Me.Photo.PostedFile) , ApplicationsTable.Photo )
            End If        
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetSSN() 
            Me.DataSource.Parse(Me.SSN.Text, ApplicationsTable.SSN )
        End Sub

       
        ' Set the values in the record with data from UI controls
       Public Overridable Sub GetState() 

            'Parse GetState  Now.
            Dim value As String = MiscUtils.GetValueSelectedPageRequest(State)
            ' Same pattern as the job-opening selector: the posted value is read through MiscUtils
            ' and parsed into the State column.
            Me.DataSource.Parse(value, ApplicationsTable.State )
            
      End Sub
       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetWorkPhone() 
            Me.DataSource.Parse(Me.WorkPhone.Text, ApplicationsTable.WorkPhone )
        End Sub

       
        ' Set the values in the record with data from UI controls
        Public Overridable Sub GetZIP() 
            Me.DataSource.Parse(Me.ZIP.Text, ApplicationsTable.ZIP )
        End Sub

        
        
         
            ' Create a where clause for this record control.
            ' This function is called by the LoadData method to populate the
            ' Data Source with a record when the page is loaded or refreshed.
          Public Overridable Function CreateWhereClause() As WhereClause

             ' This  Where Clause will filter the contents of this Record Control
             ' based on a Record identified by the Query String parameter: "Applications="
            Dim uniqueValue As Boolean = False
            ' The uniqueValue, uniqueColumn and isNullPK locals are declared but not read below.
            Dim uniqueColumn As Boolean = False
            Dim isNullPK As Boolean = False
            ' The table instance's InnerFilter is cleared before the new clause is built.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' Retrieve the record id from the URL parameter
            Dim recId As String = Page.Decrypt(Me.Page.Request.QueryString("Applications"))
            
            ' A missing or blank parameter stops the load with a localized message in which
            ' "{URL}" is replaced by "Applications".
            If recId Is Nothing OrElse recId.Trim = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Applications"))

			 End If
			
			' The decrypted id is stored in Session under a fixed key before the clause is built.
			Context.Session("QueryString in Edit-Applications") = recId

            ' Add the where clause for the primary key field for this table
             If KeyValue.IsXmlKey(recId) Then
                 ' An XML key is unpacked and only its ID0 value is used in the filter.
                 Dim pkValue As keyvalue = KeyValue.XmlToKey(recId)

                 wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(ApplicationsTable.ID0))

             Else ' The recId might be the actual value and not an XmlKey as expected
                  
                ' A value that is not an XML key is compared to ID0 as it stands.
                wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recId)

             End If

           
            Return wc
        End Function
        
         ''' <summary>
         ''' Returns a where clause with no filters added; the search arguments and the session path
         ''' read below do not change it.
         ''' </summary>
         Public Overridable Function CreateWhereClause(byVal searchText As String, ByVal fromSearchControl As String, byVal AutoTypeAheadSearch As String, byVal AutoTypeAheadWordSeparators As String) As WhereClause
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

              
            Dim hasUserReadableFilters As Boolean = false
            Dim uniqueValue As Boolean = false
            Dim uniqueColumn As Boolean = false

            
          Dim path As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)


            Return wc
        End Function
      ''' <summary>
      ''' Forwards with stripHTML False, so the text is matched with any HTML still in it.
      ''' </summary>
      Public Overridable Function FormatSuggestions(ByVal prefixText As String, 
                                      ByVal resultItem As String, ByVal columnLength As Integer, 
                                        ByVal AutoTypeAheadDisplayFoundText As String, 
                                        ByVal autoTypeAheadSearch As String, 
                                        ByVal AutoTypeAheadWordSeparators As String,
                                        ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, 
                                        AutoTypeAheadDisplayFoundText, 
                                        autoTypeAheadSearch, 
                                        AutoTypeAheadWordSeparators,
                                        resultList, False)
            End Function    
            
        ''' <summary>
        ''' Builds one display snippet of resultItem around the place where prefixText matches and
        ''' adds it to resultList. Returns True only when a new, non-empty snippet was added, so no
        ''' match, a snippet that loses the match, and a duplicate all return False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, 
                                                ByVal resultItem As String, ByVal columnLength As Integer, 
                                                ByVal AutoTypeAheadDisplayFoundText As String, 
                                                ByVal autoTypeAheadSearch As String, 
                                                ByVal AutoTypeAheadWordSeparators As String,
                                                ByVal resultList As ArrayList,
                                                ByVal stripHTML As Boolean) As Boolean
            ' Tags are turned into plain text first so that markup neither hides a match nor
            ' counts toward columnLength.
            If (stripHTML = True) Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
                
            Dim pos1, pos2, startPos As Integer
            ' A case-insensitive search under the current culture; beginIndex is -1 when the
            ' prefix does not occur and 0 when resultItem starts with it.
            Dim beginIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim substringItem As String = ""
            Dim foundInWordsBeginnings As Boolean = False
            Dim foundInString As Boolean = False
            
            
            ' In word-start mode, a match that is not at position 0 is looked up again as a
            ' separator followed by the prefix. AutoTypeAheadWordSeparators is inserted into the
            ' pattern as regex text, while the prefix is escaped.
            If ((StringUtils.InvariantLCase(autoTypeAheadSearch) = "wordsstartingwithsearchstring") And beginIndex <> 0) Then
                ' Example: separators "\s", resultItem "Senior Developer" and prefix "dev" match "
                ' Dev" at index 6, so beginIndex becomes 6 and the word-start flag is set.
                Dim regEx1 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (regEx1.IsMatch(resultItem)) Then
                    beginIndex = regEx1.Match(resultItem).Index
                    foundInWordsBeginnings = true
                End If
                ' When the match does not sit on a space, the start is moved back over the
                ' non-space characters before the separator, to the start of that run.
                If beginIndex >= 0 AndAlso (resultItem.Chars(beginIndex).ToString() <> " ") Then
                    Dim regEx As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (regEx.IsMatch(resultItem)) Then
                        beginIndex = regEx.Match(resultItem).Index
                        foundInWordsBeginnings = true
                    End If
                End If
            End If
            
            ' A snippet is built only when the prefix opens the string, was found at a word start,
            ' or the mode is "anywhereinstring"; otherwise the method returns False without
            ' touching resultList.
            If (beginIndex = 0 Or foundInWordsBeginnings = True Or StringUtils.InvariantLCase(autoTypeAheadSearch) = "anywhereinstring") Then
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText) = "atbeginningofmatchedstring" ) Then
                    ' In anywhere mode this moves the start back to the beginning of the word
                    ' holding the match. Example: "Senior Software Engineer" with prefix "ware"
                    ' starts at "Software", index 7.
                    Dim regEx As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch) = "anywhereinstring" AndAlso regEx.IsMatch(resultItem) Then
                        beginIndex = regEx.Match(resultItem).Index
                        foundInWordsBeginnings = true
                    End If
                    ' Continuing that example, 24 - 7 = 17 characters remain; with columnLength 20
                    ' the snippet is "Software Engineer", and a longer tail is cut on whole words
                    ' going forward.
                    If Len(resultItem) - beginIndex <= columnLength Then
                        If (beginIndex = 0)
                            substringItem = resultItem
                        else
                            substringItem = resultItem.Substring(beginIndex)
                        End If
                    Else
                        substringItem = StringUtils.GetSubstringWithWholeWords(resultItem, beginIndex, beginIndex + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText) = "inmiddleofmatchedstring" ) Then
                    ' CType rounds halves to the nearest even integer. Example: columnLength 15
                    ' gives 7.5, which becomes 8, while 5 gives 2.5, which becomes 2.
                    Dim halfLength As Integer = CType(columnLength / 2, Integer)
                    ' Strings that fit are shown whole. A match near the end takes the last
                    ' columnLength characters, a match within the first half-window takes the
                    ' first columnLength characters, and anything else centres the window on the
                    ' match.
                    If Len(resultItem) <= columnLength Then
                        substringItem = resultItem
                    ElseIf beginIndex + len(prefixtext) >= len(resultItem) - 1 OrElse len(resultItem) - beginIndex < halfLength Then
                        substringItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf beginIndex <= halfLength Then
                        substringItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        substringItem = StringUtils.GetSubstringWithWholeWords(resultItem, beginIndex - halfLength, beginIndex - halfLength + columnLength, StringUtils.Direction.both)
                    End If
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText) = "atendofmatchedstring" ) Then
                    ' The existing example covers where the snippet ends; the steps after it cap
                    ' that end at the string length and take at most columnLength characters
                    ' before it.
                    Dim regEx As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The snippet ends at the first whitespace after the end of the match, or at the
                    ' end of the string. Example: "Senior Software Engineer" with prefix "soft"
                    ' ends at index 15, giving "Senior Software" when columnLength is 15 or more.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(beginIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' The end is never allowed to fall before beginIndex + 1, so the search for
                    ' the next whitespace moves forward even if the prefix is not found again.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), beginIndex + 1) Else endOfMatch = beginIndex + 1
                    If regEx.IsMatch(resultItem, endOfMatch) Then
                        beginIndex = regEx.Match(resultItem, endOfMatch).Index
                    Else
                        beginIndex = resultItem.Length
                    End If
                    ' A snippet that fits from index 0 is taken directly; a longer one is cut on
                    ' whole words going backward from the end position.
                    If (beginIndex > Len(resultItem)) Then
                        beginIndex = Len(resultItem)
                    End If
                    If beginIndex <= columnLength Then
                        substringItem = resultItem.Substring(0, beginIndex)
                    Else
                       substringItem = StringUtils.GetSubstringWithWholeWords(resultItem, beginIndex - columnLength, beginIndex, StringUtils.Direction.Backward)
                    End If
                End If
                
                ' The cut may have dropped the match, in which case nothing is added and False is
                ' returned.
                startPos = substringItem.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If startPos < 0 Then
                    Return foundInString
                End If
                ' The snippet is cut at the first line break at or after the match.
                Dim newLineRegEx As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim endPos As Integer = -1
                If (newLineRegEx.IsMatch(substringItem, startPos)) Then
                    endPos = newLineRegEx.Match(substringItem, startPos).Index
                End If
                If (endPos > -1) Then
                    substringItem = substringItem.Substring(0, endPos)
                End If
                ' A right-to-left search from the match finds the last line break before it, and
                ' the snippet starts just after that break, so only the line holding the match is
                ' kept.
                Dim reverseRegEx As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim startPos1 As Integer = -1
                If (reverseRegEx.IsMatch(substringItem, startPos)) Then
                    startPos1 = reverseRegEx.Match(substringItem, startPos).Index
                End If
                
                If (startPos1 > -1) Then
                    substringItem = substringItem.Substring(startPos1 + reverseRegEx.Match(substringItem, startPos).Length)
                End If
                ' Duplicates are skipped, so a repeated snippet leaves foundInString False.
                If (Not String.IsNullOrEmpty(substringItem) AndAlso Not resultList.Contains(substringItem)) Then
                    resultList.Add(substringItem)
                    foundInString = True
                End If
                
            End If
            Return foundInString
            
        End Function
  
      ''' <summary>
      ''' Empty in this class; SaveData calls it before copying UI values into the record.
      ''' </summary>
      Public Overridable Sub Validate() 
          
          
      End Sub
   
        
        ''' <summary>
        ''' A record that was never stored is not deleted. Otherwise the key comes from
        ''' RecordUniqueId, so DataBind must have stored it.
        ''' </summary>
        Public Overridable Sub Delete() 
            If IsNewRecord Then
                Return
            End If
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            ApplicationsTable.DeleteRecord(pk)
            
        End Sub

        ''' <summary>
        ''' Runs last in the request cycle so that changes made by earlier event handlers are
        ''' reloaded and shown.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' The transaction covers RegisterPostback and any reload; EndTransaction in
                ' Finally runs whether or not they throw.
                DbUtils.StartTransaction()

                Me.RegisterPostback()

                ' No reload happens when the page already reports an error, so the user's entered
                ' values stay on screen alongside the error.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the web page if necessary.
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' The exception does not propagate; its message is shown to the user as a script
                ' alert registered under the "BUTTON_CLICK_MESSAGE" key.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        ''' <summary>
        ''' DataBind calls this before refilling the fields.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Restores the values that SaveViewState stored as strings; blank entries leave the
        ''' current values in place.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            ' The flag travels as the text "True" or "False" and is read back with Boolean.Parse.
            Dim newRecordValue As String = CStr(Me.ViewState("IsNewRecord"))
            If newRecordValue IsNot Nothing AndAlso newRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(newRecordValue)
            End If
            Dim checkSumValue As String = CStr(Me.ViewState("CheckSum"))
            If checkSumValue IsNot Nothing AndAlso checkSumValue.Trim <> "" Then
                Me.CheckSum = checkSumValue
            End If
        End Sub

        ''' <summary>
        ''' The two values are written to ViewState before the base call, so they are part of the
        ''' state that call saves.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Returns a where clause with no filters.
        ''' </summary>
        Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
            Dim wc As WhereClause = New WhereClause()
            Return wc
        End Function

        ' Fill the State list.
        Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' The list is rebuilt from scratch, with the localized "Please Select" item at index 0
            ' and its sentinel value, followed by the items added by MiscUtils.PopulateStates.
            Me.State.Items.Clear()
            Me.State.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            MiscUtils.PopulateStates(Me.State)

            ' The value is matched in order against item values, item display text, and the text
            ' as formatted by the State column. Only when all three miss is a new item made for
            ' it.
            If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.State, ApplicationsTable.State.Format(selectedValue)) Then
                ' The formatted text is used as the label, falling back to the raw value when
                ' formatting yields blank.
                Dim fvalue As String = ApplicationsTable.State.Format(selectedValue)
                If fvalue Is Nothing OrElse fvalue.Trim = "" Then
                    fvalue = selectedValue
                End If
                MiscUtils.ResetSelectedItem(Me.State, New ListItem(fvalue, selectedValue))
            End If
        End Sub
        
  #End Region
  
#Region "Events"
''' <summary>
''' Empty handler; override it to react to a new job-opening selection.
''' </summary>
Protected Overridable Sub JobOpeningID_SelectedIndexChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
''' <summary>
''' Picks up a value and display text left in Session under keys built from the drop-down's
''' ClientID, appends them as a new selected item, and removes both keys so the item is added once.
''' </summary>
Protected Overridable Sub State_SelectedIndexChanged (ByVal sender As Object, ByVal args As EventArgs) 
      
            Dim newSelValue As String = CType(Page.Session(Me.State.ClientID & "_SelectedValue"), String)
            Dim newDisplayText As String = CType(Page.Session(Me.State.ClientID & "_SelectedDisplayText"), String)
            
            ' In VB a Nothing string equals "", so a missing session entry counts as empty and
            ' nothing is added.
            If newDisplayText <> "" AndAlso newSelValue <> "" Then
                State.Items.Add(New ListItem(newDisplayText, newSelValue))
                ' Set the selected index of the newly added item in the list.
                State.SelectedIndex = State.Items.Count - 1
                Page.Session.Remove(State.ClientID & "_SelectedValue")
                Page.Session.Remove(State.ClientID & "_SelectedDisplayText")
            End If
        End Sub

''' <summary>
''' This and the other empty text-changed handlers are wired in Control_Load and the Set* methods,
''' and do nothing unless overridden.
''' </summary>
Protected Overridable Sub Address_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub AvaliableToStart_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub City_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub EmailAddress_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub FirstName_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub HomePhone_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub LastName_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub SSN_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub WorkPhone_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub
Protected Overridable Sub ZIP_TextChanged (ByVal sender As Object, ByVal args As EventArgs) 
      End Sub

 
#End Region

#Region "Control Properties" 

      ''' <summary>
      ''' Each control property searches this control's subtree on every access and returns Nothing
      ''' when no control has that ID.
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

      ''' <summary>
      ''' The job-opening field is a QuickSelector rather than a plain list, which is why
      ''' SetJobOpeningID attaches a popup to it.
      ''' </summary>
      Public ReadOnly Property JobOpeningID() As BaseClasses.Web.UI.WebControls.QuickSelector 
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), BaseClasses.Web.UI.WebControls.QuickSelector)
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

      ''' <summary>
      ''' The upload control that GetPhoto reads; PhotoImage below is the separate preview.
      ''' </summary>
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
     
     
      
    ''' <summary>
    ''' Hands URL expansion to the page, passing this control so its record can fill placeholders.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    
    ''' <summary>
    ''' Routes through this control's own four-argument EvaluateExpressions, which handles the
    ''' includeSession choice.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
     
    ''' <summary>
    ''' A failure to get the record is ignored unless the URL contains "{", since only placeholders
    ''' need record data.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
          rec = Me.GetRecord()
        Catch
        End Try
        ' A URL with a brace and no record stops with a localized error instead of producing a
        ' half-expanded link.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    ''' <summary>
    ''' Same record handling as the three-argument form, with an extra choice of overload below.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
         rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' With includeSession False, the five-argument overload is called with False as its last
        ' argument.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Prefers the bound record; otherwise fetches by RecordUniqueId, and throws a localized error
    ''' when neither is available. Only Nothing is checked, so a blank key is still passed to
    ''' GetRecord.
    ''' </summary>
    Public Overridable Function GetRecord() As ApplicationsRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        If Not Me.RecordUniqueId Is Nothing Then
            Return ApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        End If
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    ''' <summary>
    ''' Hides the base Page with a typed version; DirectCast throws InvalidCastException if the
    ''' hosting page is not a BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


#End Region

End Class
End Namespace
