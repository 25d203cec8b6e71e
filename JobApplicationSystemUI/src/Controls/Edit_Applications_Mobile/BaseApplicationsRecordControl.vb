' Edits a single Applications record on a mobile page: it finds the record from ViewState or the
' encrypted query string, copies its fields into template controls, and writes the edited text
' back to save it. Control_PreRender drives the cycle, calling LoadData and then DataBind inside a
' transaction when the page is refreshed or after SaveData has set DataChanged and ResetData.
' DataBind fills each control through its Set method and stores the record key in ViewState, so
' later LoadData calls reload by key instead of querying again. SaveData reloads, runs GetUIData
' to parse the edited controls back into the record, and saves only when some value changed. The
' two dropdowns are filled by their Populate methods, and FormatSuggestions builds type-ahead
' suggestion strings.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_Applications_Mobile

''' <summary>
''' Most members are Overridable, so a derived page control can replace any single step (a Set, Get,
''' Populate or hook method) without copying the rest of the load, bind and save flow.
''' </summary>
Public Class BaseApplicationsRecordControl
        Inherits BaseApplicationRecordControl
    
#Region "Event Handlers"

    ''' <summary>
    ''' Wraps the EvaluateFormula overload whose signature matches the DataSource delegate type, so
    ''' data-source code can call back into this control's formula evaluation with this control as
    ''' the calling context.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

    ''' <summary>
    ''' A fresh, empty Hashtable per control instance; it is not written to ViewState by
    ''' SaveViewState, so anything stored here lasts only for the current request.
    ''' </summary>
    Private _PreviousUIData As New Hashtable
#End Region


#Region "Properties"

    ''' <summary>
    ''' The setter replaces the reference rather than copying entries, so a caller that kept the old
    ''' table keeps seeing the old contents.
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
    ''' Holds the record key as the XML string written by DataBind; it is kept in ViewState under a
    ''' control-specific key so it survives postbacks, and LoadData and GetRecord read it before any
    ''' query-string lookup. It is Nothing until a created record has been bound.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseApplicationsRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseApplicationsRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' A typed view over the base class's untyped _DataSource field; both accessors share that one
    ''' field, and the CType in the getter throws InvalidCastException if the base field holds a
    ''' record of another type.
    ''' </summary>
    Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
        Get
            Return CType(MyBase._DataSource, JobApplicationSystem.Business.ApplicationsRecord)
        End Get
        
        Set(ByVal value As JobApplicationSystem.Business.ApplicationsRecord)
            MyBase._DataSource = value
        End Set
        
    End Property

    
    ' Save CheckSum at the time the data is read from the database.
    ' It is compared just before a db update to detect possible database
    ' update conflict.
    Private _checkSum As String

    ''' <summary>
    ''' Round-tripped through ViewState by SaveViewState and LoadViewState; a blank value read back
    ''' from ViewState does not overwrite the current one.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property

               
    ' Navigational properties
    Private _TotalPages As Integer
    ''' <summary>
    ''' Normally derived by the TotalRecords setter; setting it directly is overwritten the next
    ''' time TotalRecords is assigned with a positive PageSize.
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

    
    Private _PageSize As Integer
    ''' <summary>
    ''' PageSize must be set before TotalRecords, because the TotalRecords setter reads it to
    ''' compute TotalPages.
    ''' </summary>
    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property

    
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' The / operator yields a Double, so the division is not truncated before Ceiling: 25
            ' records with PageSize 10 gives 2.5, which rounds up to 3 pages. With PageSize 0 or
            ' less the division is skipped and TotalPages keeps its previous value.
            If PageSize > 0 Then
                TotalPages = CInt(Math.Ceiling(value / PageSize))
            End If
            _TotalRecords = value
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


#End Region

#Region "Control Properties"

    'Label for template control Address
    Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
        Get
            ' Each control property searches the control tree by ID on every access and caches
            ' nothing; if the template lacks the ID the result is Nothing, and callers such as
            ' Control_Load dereference it at once, so every ID used here must exist in the
            ' template.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control AddressLabel
    Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control AvaliableToStart
    Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control AvaliableToStartLabel
    Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Button for template control CancelButton
    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

     
    'Label for template control City
    Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control CityLabel
    Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control EmailAddress
    Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control EmailAddressLabel
    Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control FirstName
    Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control FirstNameLabel
    Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control HomePhone
    Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control HomePhoneLabel
    Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control Image
    Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
        Get
            ' This TextBox is distinct from the Photo image control; because this property is
            ' named Image, the Photo property spells out System.Web.UI.WebControls.Image to name
            ' the image control type.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control ImageLabel
    Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'DropDownList for template control JobOpeningID
    Public ReadOnly Property JobOpeningID() As System.Web.UI.WebControls.DropDownList
        Get
            ' Its items are rebuilt on every DataBind by PopulateJobOpeningIDDropDownList, and its
            ' posted value is read back in GetJobOpeningID.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

     
    'Literal for template control JobOpeningIDLabel
    Public ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control LastName
    Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control LastNameLabel
    Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Image for template control Photo
    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
        Get
            ' Photo is display-only here: SetPhoto sets its URL and visibility, and GetUIData has
            ' no matching Get step, so the photo column is never written from this control.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
        End Get
    End Property

     
    'Literal for template control PhotoLabel
    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control SSN
    Public ReadOnly Property SSN() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control SSNLabel
    Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'DropDownList for template control State
    Public ReadOnly Property State() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

     
    'Literal for template control StateLabel
    Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Literal for template control Title
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control WorkPhone
    Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control WorkPhoneLabel
    Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

     
    'Label for template control ZIP
    Public ReadOnly Property ZIP() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

     
    'Literal for template control ZIPLabel
    Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Event Handlers"

       
    ''' <summary>
    ''' Empty hook wired to the base Init event; a derived class can override it to run setup before
    ''' Load.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers added with AddHandler are not kept across postbacks, so they are attached again
        ' on every Load; Load runs before ASP.NET raises postback change and click events, so the
        ' handlers are in place when those events fire.
        AddHandler CancelButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf CancelButton_Click)
          
        AddHandler JobOpeningID.SelectedIndexChanged, New System.EventHandler(AddressOf JobOpeningID_SelectedIndexChanged)
        AddHandler State.SelectedIndexChanged, New System.EventHandler(AddressOf State_SelectedIndexChanged)
          
        AddHandler Address.TextChanged, New System.EventHandler(AddressOf Address_TextChanged)
        AddHandler AvaliableToStart.TextChanged, New System.EventHandler(AddressOf AvaliableToStart_TextChanged)
        AddHandler City.TextChanged, New System.EventHandler(AddressOf City_TextChanged)
        AddHandler EmailAddress.TextChanged, New System.EventHandler(AddressOf EmailAddress_TextChanged)
        AddHandler FirstName.TextChanged, New System.EventHandler(AddressOf FirstName_TextChanged)
        AddHandler HomePhone.TextChanged, New System.EventHandler(AddressOf HomePhone_TextChanged)
        AddHandler Image.TextChanged, New System.EventHandler(AddressOf Image_TextChanged)
        AddHandler LastName.TextChanged, New System.EventHandler(AddressOf LastName_TextChanged)
        
        AddHandler SSN.TextChanged, New System.EventHandler(AddressOf SSN_TextChanged)
        AddHandler WorkPhone.TextChanged, New System.EventHandler(AddressOf WorkPhone_TextChanged)
        AddHandler ZIP.TextChanged, New System.EventHandler(AddressOf ZIP_TextChanged)
          
      
    End Sub

    

#End Region

#Region "Methods"

    ''' <summary>
    ''' Chooses the record to edit. A stored RecordUniqueId wins; otherwise the key comes from the
    ''' query string through CreateWhereClause. The panel is hidden when no record can be shown, and
    ''' SaveData checks that visibility before saving.
    ''' </summary>
    Public Overridable Sub LoadData()

        ' Load the data from the database
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Reloads by key and returns early, leaving the panel's visibility as it was; this is
            ' the path taken on postbacks after DataBind has stored the key.
            Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If


        
        ' Load the data in a new object
        Dim wc As WhereClause = CreateWhereClause()
        ' The panel is made visible first and hidden again only on the no-query or no-record
        ' branches, so a panel hidden on an earlier pass is shown again once a record is found.
        Dim ctrl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel"), Panel)
        If ctrl IsNot Nothing Then
            ctrl.Visible = True
        End If

        ' With no runnable query an empty new record is bound, so DataBind shows the column
        ' defaults, but the panel is hidden and SaveData will not save it. The parameterless
        ' CreateWhereClause throws rather than return Nothing when the query-string key is
        ' missing.
        If wc Is Nothing OrElse wc.RunQuery = False Then
            ' The search criterea is not set
            Me.DataSource = New JobApplicationSystem.Business.ApplicationsRecord
            If ctrl IsNot Nothing Then
                ctrl.Visible = False
            End If
        Else
            ' Try to load the data
            Dim recList() As JobApplicationSystem.Business.ApplicationsRecord = JobApplicationSystem.Business.BaseApplicationsTable.GetRecords(wc, Nothing, 0, 2)

            ' Setting RunQuery to False marks the search as finished; DataSource is not replaced
            ' here, so on a fresh control it stays Nothing and both DataBind and SaveData return
            ' without doing anything.
            If recList.Length = 0 Then
                ' No data found
                wc.RunQuery = False
                If ctrl IsNot Nothing Then
                    ctrl.Visible = False
                End If
            Else
                ' Record found
                Me.DataSource = JobApplicationSystem.Business.BaseApplicationsTable.GetRecord(recList(0).GetID.ToXmlString, True)
            End If
        End If

    End Sub

    
    ''' <summary>
    ''' Base binding runs first, then session-saved control values are cleared, so the values
    ''' written by the Set calls below take their place.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds all the user interface controls to the appropriate data fields
        ' from the object's data source.

        MyBase.DataBind()
        ' Runs before the Nothing check, so saved session values are cleared even when there is no
        ' record to bind.
        ClearControlsFromSession()

        ' Without a record the controls keep whatever text they already had, and IsNewRecord and
        ' RecordUniqueId are left unchanged.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Call the Set methods for each controls on the panel
        SetAddress()
        ' The label Set methods are empty hooks; they are called in field order only so a derived
        ' class can fill the labels.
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
        SetImage()
        SetImageLabel()
        SetJobOpeningID()
        SetJobOpeningIDLabel()
        SetLastName()
        SetLastNameLabel()
        SetPhoto()
        SetPhotoLabel()
        SetSSN()
        SetSSNLabel()
        SetState()
        SetStateLabel()
        SetWorkPhone()
        SetWorkPhoneLabel()
        SetZIP()
        SetZIPLabel()
        
        ' SetCancelButton is an empty hook; the button's click handler is attached in
        ' Control_Load, not here.
        SetCancelButton() 

        ' Setting the state of Save, View and Delete Buttons
        Me.IsNewRecord = True
        ' Only a record that already exists in the database counts as not new, and only then is
        ' its key saved for reloading. A new record leaves RecordUniqueId unchanged, so the next
        ' LoadData goes back to the query string.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Not Me.DataSource.GetID Is Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
            End If
        End If

    End Sub
     
    ''' <summary>
    ''' Pattern shared by the text-field setters: a specified column shows the record's formatted
    ''' value, while an unspecified column or a missing record shows the column's default passed
    ''' through the same formatter, so both paths produce the same display format.
    ''' </summary>
    Public Overridable Sub SetAddress()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.AddressSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Address)
                Me.Address.Text = formattedValue
            
        Else
             Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
        End If
        ' The TextChanged handler is attached again here as well as in Control_Load; while the
        ' handlers stay empty this has no visible effect.
        AddHandler Address.TextChanged, New System.EventHandler(AddressOf Address_TextChanged)
    End Sub
    
    Public Overridable Sub SetAvaliableToStart()
        ' Adds a client-side onkeyup call to DateFormat with the current culture's short date
        ' pattern. Single quotes are stripped so the pattern cannot end the JavaScript string
        ' literal, and it is lowercased; for example M/d/yyyy is passed as m/d/yyyy.
        Me.AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.AvaliableToStartSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
                Me.AvaliableToStart.Text = formattedValue
            
        Else
             AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
        End If
        AddHandler AvaliableToStart.TextChanged, New System.EventHandler(AddressOf AvaliableToStart_TextChanged)
    End Sub
    
    Public Overridable Sub SetCity()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.CitySpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.City)
                Me.City.Text = formattedValue
            
        Else
             City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
        End If
        AddHandler City.TextChanged, New System.EventHandler(AddressOf City_TextChanged)
    End Sub
    
    Public Overridable Sub SetEmailAddress()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailAddressSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
                Me.EmailAddress.Text = formattedValue
            
        Else
             EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
        End If
        AddHandler EmailAddress.TextChanged, New System.EventHandler(AddressOf EmailAddress_TextChanged)
    End Sub
    
    Public Overridable Sub SetFirstName()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.FirstNameSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.FirstName)
                Me.FirstName.Text = formattedValue
            
        Else
             FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
        End If
        AddHandler FirstName.TextChanged, New System.EventHandler(AddressOf FirstName_TextChanged)
    End Sub
    
    Public Overridable Sub SetHomePhone()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.HomePhoneSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
                Me.HomePhone.Text = formattedValue
            
        Else
             HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
        End If
        AddHandler HomePhone.TextChanged, New System.EventHandler(AddressOf HomePhone_TextChanged)
    End Sub
    
    Public Overridable Sub SetImage()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ImageSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Image)
                Me.Image.Text = formattedValue
            
        Else
             Image.Text = ApplicationsTable.Image.Format(ApplicationsTable.Image.DefaultValue)
        End If
        AddHandler Image.TextChanged, New System.EventHandler(AddressOf Image_TextChanged)
    End Sub
    
    ''' <summary>
    ''' Three cases: a specified value is preselected; an existing record with no value gets
    ''' Nothing, so only the Please Select entry is at the top and nothing is forced; a new record
    ''' gets the column default. The list is capped at 100 items.
    ''' </summary>
    Public Overridable Sub SetJobOpeningID()
        Dim selectedValue As String = Nothing
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.JobOpeningIDSpecified Then
                selectedValue = Me.DataSource.JobOpeningID.ToString()
        Else If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
           selectedValue = Nothing
        Else
            selectedValue = ApplicationsTable.JobOpeningID.DefaultValue
        End If
        
        PopulateJobOpeningIDDropDownList(selectedValue, 100)
    End Sub

      
    
    Public Overridable Sub SetLastName()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.LastNameSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)
                Me.LastName.Text = formattedValue
            
        Else
             LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
        End If
        AddHandler LastName.TextChanged, New System.EventHandler(AddressOf LastName_TextChanged)
    End Sub
    
    Public Overridable Sub SetPhoto()
      If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PhotoSpecified Then
             ' The image URL is built from the encrypted table name, column name and record key,
             ' so it needs a record with an ID. When the record has no photo the image is hidden,
             ' so an empty picture is never shown.
             Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
             Me.Photo.Visible = True
      Else
             Me.Photo.Visible = False
      End If
    End Sub
    
    Public Overridable Sub SetSSN()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.SSNSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.SSN)
                Me.SSN.Text = formattedValue
            
        Else
             SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
        End If
        AddHandler SSN.TextChanged, New System.EventHandler(AddressOf SSN_TextChanged)
    End Sub
    
    ''' <summary>
    ''' Same three-case choice as SetJobOpeningID: the stored value, nothing for an existing record
    ''' with no value, or the column default for a new record.
    ''' </summary>
    Public Overridable Sub SetState()
        Dim selectedValue As String = Nothing
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.StateSpecified Then
                selectedValue = Me.DataSource.State.ToString()
        Else If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
           selectedValue = Nothing
        Else
            selectedValue = ApplicationsTable.State.DefaultValue
        End If
        
        PopulateStateDropDownList(selectedValue, 100)
    End Sub

      
    
    Public Overridable Sub SetWorkPhone()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.WorkPhoneSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
                Me.WorkPhone.Text = formattedValue
            
        Else
             WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
        End If
        AddHandler WorkPhone.TextChanged, New System.EventHandler(AddressOf WorkPhone_TextChanged)
    End Sub
    
    Public Overridable Sub SetZIP()
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ZIPSpecified Then
        
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.ZIP)
                Me.ZIP.Text = formattedValue
            
        Else
             ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
        End If
        AddHandler ZIP.TextChanged, New System.EventHandler(AddressOf ZIP_TextChanged)
    End Sub

              
            
    ''' <summary>
    ''' Empty label hooks called by DataBind; override one to set label text from data.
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
    ''' Empty hook; nothing in this control calls it.
    ''' </summary>
    Public Overridable Sub ResetControl()
        
    End Sub
    
            
    ' This method is called by the Formula Column Expression
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
           e = New FormulaEvaluator(Nothing)
        End If
        e.Variables.Clear()
        If variables IsNot Nothing Then
           For Each kvPair As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvPair.Key, kvPair.Value)
           Next
        End If

        ' When no record is passed, the formula is evaluated against the base class's current data
        ' source.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = MyBase.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me

        Dim valueObj As Object
        valueObj = e.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never receive Nothing from this
        ' method.
        If valueObj Is Nothing Then
            Return ""
        End If

        ' The format string is applied only when the formula text does not already contain
        ' Format(, so a value the formula formatted itself is not formatted twice and is returned
        ' through ToString unchanged.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtils.Format(valueObj, format)
            End If
        End If

        Return valueObj.ToString()
    End Function

    ''' <summary>
    ''' The remaining overloads fill in defaults and forward to the full version: no format, no
    ''' extra variables, includeDS True and a new evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Empty hook that Control_PreRender calls on every request inside its transaction.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub
    
            'Shared code to handle the save button goes here
    
    Public Overridable Sub SaveData()
        ' The SaveData method saves the user input to the database. This is typically a two step
        ' process. The first step is to load the data into the object's DataSource. The 2nd step
        ' is to call the appropriate Set methods for all the controls on the panel.
        
        Me.LoadData()

        ' Get the panel control which contains all the user interface controls 
        Dim parentCtrl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel"), Panel)

        
        ' Save the data only if the controls which contains the data are visible
        If Not IsNothing(parentCtrl) AndAlso Not parentCtrl.Visible Then
           ' A hidden panel means LoadData found no record to edit, so nothing is saved.
           Exit Sub
        End If

        ' If the DataSource is nothing b/c the user didn't have permission to edit any control,
        ' then return without saving
        If IsNothing(Me.DataSource) Then Exit Sub

        ' Call the Validate method to point any custom validators
        Me.Validate()

        ' Call the Set methods for each controls on the panel
        GetUIData()
       

        ' SaveData runs LoadData first, so DataSource holds the stored record, or a new one,
        ' before GetUIData writes the form values over it. Save is skipped when parsing changed
        ' nothing, which avoids a write that would change no column.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If
        
        ' Both flags are set even when nothing was saved, which makes Control_PreRender reload and
        ' rebind the control, so the form shows the values as stored after the save.
        Me.DataChanged = True
        Me.ResetData = True
        

    End Sub

        
    ''' <summary>
    ''' Mirror of the Set calls in DataBind, except that Photo has no Get step. Every Get
    ''' dereferences DataSource, so this must run only after SaveData's Nothing check or with a
    ''' record already loaded.
    ''' </summary>
    Public Overridable Sub GetUIData()
        
        GetAddress()    
        GetAvaliableToStart()    
        GetCity()    
        GetEmailAddress()    
        GetFirstName()    
        GetHomePhone()    
        GetImage()    
        GetJobOpeningID()
        GetLastName()    
        
        GetSSN()    
        GetState()
        GetWorkPhone()    
        GetZIP()    
    End Sub
    
    Public Overridable Sub GetAddress()
        ' Parse converts the text using the column's own rules and stores it in the record; the
        ' record's change tracking is what IsAnyValueChanged reads afterwards in SaveData.
        Me.DataSource.Parse(Address.Text, ApplicationsTable.Address)
    End Sub
    
    Public Overridable Sub GetAvaliableToStart()
        Me.DataSource.Parse(AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
    End Sub
    
    Public Overridable Sub GetCity()
        Me.DataSource.Parse(City.Text, ApplicationsTable.City)
    End Sub
    
    Public Overridable Sub GetEmailAddress()
        Me.DataSource.Parse(EmailAddress.Text, ApplicationsTable.EmailAddress)
    End Sub
    
    Public Overridable Sub GetFirstName()
        Me.DataSource.Parse(FirstName.Text, ApplicationsTable.FirstName)
    End Sub
    
    Public Overridable Sub GetHomePhone()
        Me.DataSource.Parse(HomePhone.Text, ApplicationsTable.HomePhone)
    End Sub
    
    Public Overridable Sub GetImage()
        Me.DataSource.Parse(Image.Text, ApplicationsTable.Image)
    End Sub
    
    Public Overridable Sub GetJobOpeningID()
         
        ' The dropdown value is read through MiscUtils.GetValueSelectedPageRequest rather than the
        ' control's SelectedValue property before being parsed into the foreign-key column.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(JobOpeningID), ApplicationsTable.JobOpeningID)
    End Sub
    
    Public Overridable Sub GetLastName()
        Me.DataSource.Parse(LastName.Text, ApplicationsTable.LastName)
    End Sub
    
    
    Public Overridable Sub GetSSN()
        Me.DataSource.Parse(SSN.Text, ApplicationsTable.SSN)
    End Sub
    
    Public Overridable Sub GetState()
         
        ' Read through the same helper as the JobOpeningID dropdown before parsing into the State
        ' column.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(State), ApplicationsTable.State)
    End Sub
    
    Public Overridable Sub GetWorkPhone()
        Me.DataSource.Parse(WorkPhone.Text, ApplicationsTable.WorkPhone)
    End Sub
    
    Public Overridable Sub GetZIP()
        Me.DataSource.Parse(ZIP.Text, ApplicationsTable.ZIP)
    End Sub

    ''' <summary>
    ''' Clears any inner filter left on the shared table instance, then builds an equality filter on
    ''' ID0 from the decrypted Applications query-string parameter. A missing or blank parameter
    ''' throws a localized error with {URL} replaced by the parameter name.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' This CreateWhereCaluse is used for loading the data.
        ApplicationsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        ' Compose the WhereClause to get the PK values from the query string params
        Dim recId As String = Page.Decrypt(Me.Page.Request.QueryString("Applications"))
        If recId Is Nothing OrElse recId.Trim = "" Then
           Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Applications"))
        End If
        ' The decrypted key is also kept in session under a fixed page-specific name, so it is
        ' shared by every control on the session that reads that name.
        HttpContext.Current.Session("QueryString in Edit-Applications-Mobile") = recId
        
        ' A key in XML form is parsed and only its ID0 value is used; any other text is compared
        ' to ID0 as is, so a plain value such as 42 produces the filter ID0 = 42.
        If KeyValue.IsXmlKey(recId) Then			
            'parse the primary key(s)
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)

            wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(ApplicationsTable.ID0))

        Else			
          	
            wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recId)
              
        End If
        Return wc
    End Function
    
    ''' <summary>
    ''' Clears the shared table's inner filter and returns a where clause with no filters added.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ApplicationsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        
        ' Get the base URL of the connected project
        Dim BaseUrl As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        Dim AddressFound As Boolean = False
        
      Return wc
    End Function

    ''' <summary>
    ''' Same as the full overload with stripHTML False, so markup in the prefix or result text is
    ''' matched as it is.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function	
          
    ''' <summary>
    ''' Adds at most one display string per call to resultList and returns True only when it was
    ''' added. Example: prefix york, result New York City, column length 20, anywhere-in-string
    ''' search, display at beginning: the match is at 4, the 9 remaining characters fit, so York
    ''' City is added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' Replace all the HTML tags with
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' The comparison is case-insensitive under the current culture; -1 means the prefix does
        ' not occur in the result at all.
        Dim matchIndex As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim resultItemtoDisplay As String = ""
        Dim TrimAtBeginning As Boolean = False
        Dim addItem As Boolean = False
        Dim WordsStartingWithSearch As Regex
        Dim FindSearchInPartOfString As Regex
        Dim TrimAtIndex As Integer
        Dim indexMatched As Boolean = False

        ' This branch runs in words-starting mode when the prefix is not at position 0. It looks
        ' for a word separator followed by the prefix. The separators are used as regex pattern
        ' text, so they must be a valid pattern fragment; the prefix is escaped.
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And matchIndex <> 0 Then
            WordsStartingWithSearch = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If WordsStartingWithSearch.IsMatch(resultItem) Then
                matchIndex = WordsStartingWithSearch.Match(resultItem).Index
                indexMatched = True
            End If
	    ' Runs only when the prefix occurs somewhere; if the character at the match position is
	    ' not a space, the match index is moved to the start of the run of non-space characters
	    ' that holds the separator and the prefix.
	    If matchIndex >= 0 AndAlso (resultItem.Chars(matchIndex).ToString <> " ") Then
	        FindSearchInPartOfString = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
	        If FindSearchInPartOfString.IsMatch(resultItem) Then
	            matchIndex = FindSearchInPartOfString.Match(resultItem).Index
		    indexMatched = True
	        End If
	    End If 
        End If

        ' An item is kept only when the prefix starts the string, a words-starting regex matched,
        ' or the mode is anywhere-in-string; all other items leave resultList unchanged and return
        ' False.
        If matchIndex = 0 Or indexMatched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                Dim FindAnywhereInString As Regex

                ' \S* lets the match start at the beginning of the word that contains the prefix,
                ' so the display starts on a word boundary rather than mid-word.
                FindAnywhereInString = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                    If FindAnywhereInString.IsMatch(resultItem) Then
                        matchIndex = FindAnywhereInString.Match(resultItem).Index

                        indexMatched = True
                    End If
                End If

                ' If the text from the match to the end fits within columnLength it is used as is;
                ' otherwise GetSubstringWithWholeWords cuts a window of columnLength characters
                ' forward from the match on whole words.
                If Len(resultItem) - matchIndex <= columnLength Then
                    If matchIndex = 0 Then
                        resultItemtoDisplay = resultItem
                    Else
                        resultItemtoDisplay = resultItem.Substring(matchIndex)
                    End If
                Else
                    resultItemtoDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex, matchIndex + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds halves to even, so a column length of 25 gives a half-window of 12.
                ' The window is centered on the match unless the match is near either end.
                Dim startToMatch As Integer = CInt(columnLength / 2)

                If Len(resultItem) <= columnLength Then
                    resultItemtoDisplay = resultItem
                Else
                    ' A match at the very end, or closer to the end than the half-window, shows
                    ' the last columnLength characters instead, so the window never runs past the
                    ' end of the string.
                    If matchIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - matchIndex) < startToMatch Then
                        resultItemtoDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    Else
                        ' A match within the first half-window shows the text from position 0, so
                        ' the window never starts before the string.
                        If matchIndex <= startToMatch Then
                            resultItemtoDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            resultItemtoDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - startToMatch, matchIndex - startToMatch + columnLength, StringUtils.Direction.Both)
                        End If
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' End mode shows the text up to the first whitespace after the matched prefix.
                ' Example: Data Analyst II with prefix ana matches at 5; the prefix ends at 8, the
                ' next space is at 12, and with a column length of 20 the text Data Analyst is
                ' shown.
                Dim WordsEndingWithSearchRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)

                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                ' The end position is at least one past the match start, so the whitespace search
                ' always moves forward even when the prefix is not found again from the match.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchIndex + 1) Else endOfMatch = matchIndex + 1
                If WordsEndingWithSearchRegex.IsMatch(resultItem, endOfMatch) Then
                    matchIndex = WordsEndingWithSearchRegex.Match(resultItem, endOfMatch).Index
                Else
                    matchIndex = resultItem.Length
                End If

                ' Keeps the index within the string so the Substring and
                ' GetSubstringWithWholeWords calls below stay in range.
                If matchIndex > Len(resultItem) Then
                    matchIndex = Len(resultItem)
                End If

                If matchIndex <= columnLength Then
                    resultItemtoDisplay = resultItem.Substring(0, matchIndex)
                Else
                    resultItemtoDisplay = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - columnLength, matchIndex, StringUtils.Direction.Backward)
                End If
            End If

            ' The cut-down text must still contain the prefix; if trimming removed it, the item is
            ' rejected and nothing is added.
            TrimAtIndex = resultItemtoDisplay.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If TrimAtIndex < 0 Then
                Return False
            End If

            ' Trims the text at the first line break after the prefix so a multi-line value gives
            ' a single-line suggestion; CRLF is listed before LF so a Windows line break is
            ' matched as a whole.
            Dim newLineRegexForward As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLineIndexForward As Integer = -1
            If newLineRegexForward.IsMatch(resultItemtoDisplay, TrimAtIndex) Then
                newLineIndexForward = newLineRegexForward.Match(resultItemtoDisplay, TrimAtIndex).Index
            End If
            If newLineIndexForward > -1 Then
                resultItemtoDisplay = resultItemtoDisplay.Substring(0, newLineIndexForward)
            End If

            ' RightToLeft searches backwards from the prefix for the last line break before it,
            ' and only the text after that break is kept, so the suggestion is the single line
            ' that holds the prefix.
            Dim newLineRegexBackward As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newLineIndexBackward As Integer = -1
            If newLineRegexBackward.IsMatch(resultItemtoDisplay, TrimAtIndex) Then
                newLineIndexBackward = newLineRegexBackward.Match(resultItemtoDisplay, TrimAtIndex).Index
            End If
            If newLineIndexBackward > -1 Then
                resultItemtoDisplay = resultItemtoDisplay.Substring(newLineIndexBackward + newLineRegexBackward.Match(resultItemtoDisplay, TrimAtIndex).Length)
            End If

            ' Empty strings and strings already in the list are not added, so several records that
            ' yield the same text give one suggestion.
            If Not String.IsNullOrEmpty(resultItemtoDisplay) AndAlso (Not resultList.Contains(resultItemtoDisplay)) Then
                resultList.Add(resultItemtoDisplay)
                addItem = True
            End If
        End If

        Return addItem

    End Function

    ''' <summary>
    ''' Empty hook that SaveData calls before GetUIData; a derived class can raise validation errors
    ''' here so they stop the save before any value is parsed.
    ''' </summary>
    Public Overridable Sub Validate()
        ' Validating user inputs

        
    End Sub

    
    ''' <summary>
    ''' A new record has no stored key, so deleting it does nothing. Otherwise the key saved by
    ''' DataBind in RecordUniqueId is parsed from XML and the matching database row is deleted.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then Return

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)        

        ApplicationsTable.DeleteRecord(pkValue)

      
    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' The three-argument form lets the page evaluate URL expressions with this control as context;
    ''' the four-argument form uses this control's own EvaluateExpressions.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Failure to get a record is ignored, so URLs without placeholders still evaluate. Only a URL
    ''' containing { needs record values, and then a missing record raises a localized error instead
    ''' of producing a URL with unresolved placeholders.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' The record is optional here
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As ApplicationsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' The record is optional here
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        ' With includeSession False the five-argument overload is called with False; otherwise the
        ' four-argument overload is used.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Prefers the record already bound, then loads one by the stored key, and throws a localized
    ''' error when neither exists. Unlike LoadData, only Nothing is checked here, so a blank key is
    ''' still passed to GetRecord.
    ''' </summary>
    Public Overridable Function GetRecord() As ApplicationsRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If Me.RecordUniqueId IsNot Nothing Then
            Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        End If

        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

#End Region
    
#Region "Helper Properties"
    
    ''' <summary>
    ''' Gives typed access to the application page's helpers (Encrypt, Decrypt, resources and error
    ''' state); the cast throws if this control is placed on a page of another type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page,BaseApplicationPage)
        End Get
    End Property
#End Region
    
#Region "Page Life Cycle Methods"
    
    
    ''' <summary>
    ''' The transaction spans RegisterPostback and any reload and is always ended in Finally; any
    ''' exception is shown to the user as a JavaScript alert instead of being rethrown.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
          
           DbUtils.StartTransaction
           Me.RegisterPostback()          
                      
           ' Skipping the reload when the page has an error keeps the user's posted values on
           ' screen; otherwise the control reloads on a page refresh and after a save or reset
           ' request.
           If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
               ' Re-load the data from the database and update any data display controls on the panel.
               ' This is typically done by calling the LoadData and DataBind methods in that order.
               Me.LoadData()
               Me.DataBind()
           End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
    
    ''' <summary>
    ''' Only defers to the base class; override to add this control's own session saving.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

          
    End Sub

    ''' <summary>
    ''' DataBind calls this before writing fresh values, so any extra session state added here is
    ''' cleared on every bind.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

          
    End Sub
  
    
    ''' <summary>
    ''' Restores the values written by SaveViewState. Blank entries are skipped so the defaults
    ''' stay; the stored text is always True or False from Boolean.ToString, which Boolean.Parse
    ''' reads back.
    ''' </summary>
    Protected Overrides Sub LoadViewState( ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If (myCheckSum IsNot Nothing) AndAlso (myCheckSum.Trim <> "") Then
            Me.CheckSum = myCheckSum
        End If

          
    End Sub

    ''' <summary>
    ''' The entries are written before the base call because the base call serializes ViewState;
    ''' values set after it would not reach the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum


          
        Return MyBase.SaveViewState()
    End Function

#End Region


    
   
#Region "Footer Control Event Handler"

    'Setting Footer Saving information
    Public Overridable Sub SetCancelButton()
      
    End Sub    

#End Region

#Region "Populate DropDownList Methods"

    
    ' Fill the DropDownList control with the data
    Public Overridable Function CreateWhereClause_JobOpeningIDDropDownList() As WhereClause
        ' By default no filters are specified for this dropdown. Default implementation gets ALL the column values
        ' from the underlying database table to populated the dropdown. If you want to specify a filter
        ' override this method and specify the proper where clause
        ' IMPORTANT: The where clause must use ALIASED column names

        Dim wc As New WhereClause()
        
        Return wc
    End Function
      
      
    ''' <summary>
    ''' Rebuilds the list from scratch on each call: the Please Select entry first, then job
    ''' openings in ascending ID0 order, fetched page by page until maxItems distinct items are
    ''' added or a short page shows the table is exhausted.
    ''' </summary>
    Protected Overridable Sub PopulateJobOpeningIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)    
          
        Me.JobOpeningID.Items.Clear()
        ' The placeholder entry is always at index 0 with a fixed value, so it stays the first
        ' option before any database item is added.
        Me.JobOpeningID.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
          
        ' create the ListItem objects from the object fields defined in the description field
        ' see if we need to add additional where clauses to the connector
        Dim wc As WhereClause = CreateWhereClause_JobOpeningIDDropDownList
        
        ' Get the JobOpeningIDDropDownList data
        
        Dim orderBy As OrderBy = New OrderBy(false, false)
        orderBy.Add(BaseJobOpeningsTable.ID0, OrderByItem.OrderDir.Asc)
              
        
        Dim joinColumns As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
          
        
        Dim recList() As JobOpeningsRecord = Nothing
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
        
        
        
          
        ' When the filter says not to run, only the placeholder and any preserved selected value
        ' end up in the list.
        If wc.RunQuery Then
           
           Dim itemsAddedCount As Integer = 0
           Dim pageIndex As Integer = 0
           
           Dim addedOptions As new ArrayList
           
           
           Do 
               ' Pages are fetched by index with maxItems rows each, so a page that holds
               ' duplicates or records without an ID0 can lead to another page being fetched to
               ' reach the cap.
               recList = BaseJobOpeningsTable.GetRecords(wc, orderBy, pageIndex, maxItems)
               
               Dim rec As JobOpeningsRecord
           For Each rec In recList
                  Dim value As String = Nothing
                  
                  
                  ' Records with no ID0 value are skipped, since the item value comes from that
                  ' column.
                  If rec.ID0Specified Then
                      value = rec.ID0.ToString
                      
                      ' Add the item to the control only if the max number of choices hasn't been reached
                      If itemsAddedCount < maxItems Then
                         ' check if the item is already added
	                        If Me.JobOpeningID.Items.FindByValue(value) Is Nothing Then
	                            Dim fkTargetFormat As String = Nothing
	                            Dim isFKFormatted As Boolean 
	                            ' The display-as text of the foreign key is used only when the
	                            ' column is an expandable non-composite foreign key with
	                            ' display-as applied; otherwise, or when that text is empty, the
	                            ' formatted ID0 is used, and the raw value is the last fallback.
	                            isFKFormatted = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
		                 if isFKFormatted AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs Then
	                                fkTargetFormat = BaseApplicationsTable.GetDFKA(rec, ApplicationsTable.JobOpeningID)
	                        end if
	                        
	                            ' if the display as is specified use that as the format string to populate
	                            ' the item label in the dropdown. Otherwise use the primary key(s) as the format
	                            If (Not isFKFormatted) Or String.IsNullOrEmpty(fkTargetFormat) Then  
	                                ' None of the foreign key columns are visible colukmns, so we have to 
	                                ' just use the primary key columns as identifiers in the dropdown
	                                fkTargetFormat = rec.Format(BaseJobOpeningsTable.ID0)
	                            End If
                             
                            ' if the display value is null or empty then show the value
                            If (fkTargetFormat Is Nothing OrElse fkTargetFormat.Trim = "") Then
                                fkTargetFormat = value
                            End If
  
	                            If IsNothing(fkTargetFormat) Then
	                                fkTargetFormat = ""
	                            End If
	                            fkTargetFormat = fkTargetFormat.Trim
	                            ' Long labels are cut to 50 characters plus an ellipsis, so a
	                            ' 60-character title is shown as 53 characters.
	                            If fkTargetFormat.Length > 50 Then
	                                fkTargetFormat = fkTargetFormat.Substring(0, 50) + "..."
	                            End If
                            	                            
	                            ' If add dropdown has an option with the identical text then disambiguate the text of both options by
	                            ' adding the key(s) to the text.
	                            Dim origItem As ListItem = Me.JobOpeningID.Items.FindByText(fkTargetFormat)
	                            
	                            ' When the same label already exists, that earlier item gets an ID
	                            ' suffix of up to 38 characters of its value, and the label is
	                            ' remembered in addedOptions.
	                            If Not IsNothing(origItem) Then
	                                addedOptions.Add(fkTargetFormat)
	                                If Not String.IsNullOrEmpty(origItem.Value) Then
	                                   origItem.Text = fkTargetFormat + " (ID " + origItem.Value.Substring(0, System.Math.Min(origItem.Value.Length, 38)) + ")"
	                                End If
	                            End If

 	                            Dim addItem As ListItem = New ListItem(fkTargetFormat, value)
	                            Me.JobOpeningID.Items.Add(addItem)
	                            
	                            ' We are adding the 2nd or more items with the identical text to 
	                            ' the dropdown list. Disambiguate the text by adding the primary key(s)
	                            If (addedOptions.Contains(fkTargetFormat)) AndAlso (Not String.IsNullOrEmpty(value)) Then
	                                ' Every later item with a remembered label also gets a suffix.
	                                ' Example: two openings labelled Clerk with IDs 7 and 9 become
	                                ' Clerk (ID 7) and Clerk (ID 9); a third Clerk is not found by
	                                ' text any more, but addedOptions still holds Clerk, so it
	                                ' gets a suffix too.
	                                addItem.Text = fkTargetFormat + " (ID " + value.Substring(0, System.Math.Min(value.Length, 38)) + ")"
	                            End If
                            
                            ' Only items actually added count toward maxItems; skipped duplicates
                            ' do not.
                            itemsAddedCount += 1
                       	End If
                    End If
                End If
          Next
                  
          pageIndex += 1
          
        Loop While recList.Length = maxItems AndAlso (itemsAddedCount < maxItems)
        End If
          
          
        ' Make sure that current value of the table field shows up in the dropdown, even if it does not
        ' match the description and actual value fields.
        '
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
            ' see if the current database value is already selected in the dropdown
            If MiscUtils.SetSelectedValue(JobOpeningID, selectedValue) Then
                ' cool, it's selected
            Else If MiscUtils.SetSelectedDisplayText(JobOpeningID, selectedValue) Then
                ' cool, it's selected
            Else
                ' Reached when the stored value matches no item by value or by text, for example
                ' when it lies beyond the maxItems cap; the single matching job opening is looked
                ' up by ID0 so the current value can still be shown.
                Dim newcompoundFilter As compoundFilter = new compoundFilter(BaseClasses.Data.compoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim newwhereclause As New WhereClause
                ' get the corresponding record in the database and add the record to compound filter for the dropdown
                
                
                newcompoundFilter.AddFilter(New ColumnValueFilter(BaseJobOpeningsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
              
                newwhereclause.AddFilter(newcompoundFilter, BaseClasses.Data.compoundFilter.CompoundingOperators.And_Operator)
                Try
                    ' Any failure of this lookup is caught below and ignored, leaving the list
                    ' without the stored value rather than stopping the bind.
                    Dim currValueRecList() As JobOpeningsRecord = BaseJobOpeningsTable.GetRecords(newwhereclause, New OrderBy(false, false), 0, 1)
                
                    Dim keysList As IDictionary(Of String, Object) = New Dictionary(Of String, Object) 
                    
                    If Not currValueRecList Is Nothing AndAlso currValueRecList.Length = 1 Then
                        Dim rec As JobOpeningsRecord = currValueRecList(0) 
                        Dim value As String = Nothing
                        Dim fkTargetFormat As String = Nothing
                              
                        If rec.ID0Specified Then
                            value = rec.ID0.ToString()
                         
	                            Dim isFKFormatted As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
	                            If isFKFormatted AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs Then
	                                fkTargetFormat = BaseApplicationsTable.GetDFKA(rec, ApplicationsTable.JobOpeningID)
	                            End If
	                            If (Not isFKFormatted) Or String.IsNullOrEmpty(fkTargetFormat) Then  
	                                ' None of the foreign key columns are visible colukmns, so we have to 
	                                ' just use the primary key columns as identifiers in the dropdown
	                                fkTargetFormat = rec.Format(BaseJobOpeningsTable.ID0)
	                            End If
                            ' if the text is not specified or is an empty string 
                            ' then get the value from database and use that in the dropdown.
                            If fkTargetFormat Is Nothing OrElse fkTargetFormat.Trim = ""  Then
                                fkTargetFormat = value
                            End If
                            ' The item gets the same label rules as the main list (display-as
                            ' text, formatted ID0, or raw value) and is handed to
                            ' ResetSelectedItem for the stored value.
                            MiscUtils.ResetSelectedItem(JobOpeningID,New ListItem(fkTargetFormat,value))
                        End If
                        
                    End If
                Catch
                End Try
            End If
        End If
        
    End Sub
      
        
              
      
    
    Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
        ' By default no filters are specified for this dropdown. Default implementation gets ALL the column values
        ' from the underlying database table to populated the dropdown. If you want to specify a filter
        ' override this method and specify the proper where clause
        ' IMPORTANT: The where clause must use ALIASED column names

        Dim wc As New WhereClause()
        
        Return wc
    End Function
      
      
    ''' <summary>
    ''' States come from MiscUtils.PopulateStates instead of a database query. A stored value is
    ''' matched by item value, then by display text, then by the column's formatted text, and only
    ''' if all three fail is a new item added for it.
    ''' </summary>
    Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)    
          
        Me.State.Items.Clear()
        Me.State.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
          
          
        MiscUtils.PopulateStates(State)
              
      
        ' Make sure that current value of the table field shows up in the dropdown, even if it does not
        ' match the description and actual value fields.
        '
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" Then
            ' see if the current database value is already selected in the dropdown
            If MiscUtils.SetSelectedValue(State, selectedValue) Then
                ' cool, it's selected
            Else If MiscUtils.SetSelectedDisplayText(State, selectedValue) Then
                ' cool, it's selected
            Else If MiscUtils.SetSelectedDisplayText(State, ApplicationsTable.State.Format(selectedValue)) Then
                ' cool, it's selected
            Else
                ' The new item shows the formatted value, or the raw value when formatting gives
                ' nothing, so the stored state is never displayed as blank.
                Dim selectedText As String = ApplicationsTable.State.Format(selectedValue)
                If selectedText Is Nothing OrElse selectedText.Trim = "" Then
                    selectedText = selectedValue
                End If
                MiscUtils.ResetSelectedItem(State, New ListItem(selectedText, selectedValue))
                
            End If
        End If
        
    End Sub
      
        
              
    #End Region
      
    #Region "Control Methods"
      
    
    'Shared code for CancelButton_Click goes here
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
      ' Try to catch an error if there is one.
      Dim isValid As Boolean = True
      ' A non-empty target request parameter marks a popup page: a startup script closes it and no
      ' redirect happens. In VB a missing parameter compares equal to an empty string, so a normal
      ' page redirects back with controls saved to session.
      Dim message As String = ""
      Try
        If Me.Page.Request("target") <> "" Then
           ' Close the Popup window and refresh its parent.
                        isValid = False
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                        
        End If
      Catch ex As Exception
          ' An exception also cancels the redirect and sets ErrorOnPage, which makes
          ' Control_PreRender skip its reload so the posted values stay on screen.
          isValid = False
                            Me.Page.ErrorOnPage = True

          Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        
      End Try
      If isValid Then
        Page.ShouldSaveControlsToSession = True
       	  Page.RedirectBack()
            
      End If
    End Sub
    
        
    
        'Shared code for JobOpeningID_SelectedIndexChanged goes here
    Protected Overridable Sub JobOpeningID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' If both session entries keyed by this dropdown's ClientID are present, a matching item
        ' is appended and selected; the entries are then removed so they apply only once. VB's <>
        ' treats a missing entry like an empty string, so nothing is added then.
        Dim selectedValue As String = CType(Me.Page.Session(JobOpeningID.ClientID + "_SelectedValue"), String)
        Dim selectedDisplayText As String = CType(Me.Page.Session(JobOpeningID.ClientID + "_SelectedDisplayText"), String)
        If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
            Me.JobOpeningID.Items.Add(New ListItem(selectedDisplayText, selectedValue))
            Me.JobOpeningID.SelectedIndex = Me.JobOpeningID.Items.Count - 1
            Me.Page.Session.Remove(JobOpeningID.ClientID + "_SelectedValue")
            Me.Page.Session.Remove(JobOpeningID.ClientID + "_SelectedDisplayText")
        End If
           End Sub
        
    
        'Shared code for State_SelectedIndexChanged goes here
    Protected Overridable Sub State_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Same one-shot session pattern as the JobOpeningID handler, keyed by the State dropdown's
        ' ClientID.
        Dim selectedValue As String = CType(Me.Page.Session(State.ClientID + "_SelectedValue"), String)
        Dim selectedDisplayText As String = CType(Me.Page.Session(State.ClientID + "_SelectedDisplayText"), String)
        If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
            Me.State.Items.Add(New ListItem(selectedDisplayText, selectedValue))
            Me.State.SelectedIndex = Me.State.Items.Count - 1
            Me.Page.Session.Remove(State.ClientID + "_SelectedValue")
            Me.Page.Session.Remove(State.ClientID + "_SelectedDisplayText")
        End If
           End Sub
        
      
          
        
    ' Event Handler for TextChanged event of Address control
    Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of AvaliableToStart control
    Protected Overridable Sub AvaliableToStart_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of City control
    Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of EmailAddress control
    Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of FirstName control
    Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of HomePhone control
    Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of Image control
    Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of LastName control
    Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
        
    ' Event Handler for TextChanged event of SSN control
    Protected Overridable Sub SSN_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
        
    ' Event Handler for TextChanged event of WorkPhone control
    Protected Overridable Sub WorkPhone_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      
    ' Event Handler for TextChanged event of ZIP control
    Protected Overridable Sub ZIP_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
         
    End Sub
      

      
#End Region

End Class

End Namespace
