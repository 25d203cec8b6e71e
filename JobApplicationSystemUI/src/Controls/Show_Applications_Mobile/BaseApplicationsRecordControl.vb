Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
#Region "Using statements"
    
#End Region

  
Namespace Controls.Show_Applications_Mobile
  
''' <summary>
''' Detail panel for one Applications record, found through the encrypted "Applications"
''' query-string key or through RecordUniqueId in view state. Field literals, buttons and both child
''' tables are looked up by ID at run time, so the markup must use exactly these IDs.
''' </summary>
Public Class BaseApplicationsRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
    
#Region "Event Handlers"

    
		' To customize, override this method in ApplicationsRecordControl.vb
		Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
			
		End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      ' The confirm text comes from resources and is placed inside a double-quoted script string.
      ' A false return from onClick stops the postback, so a cancelled dialog never reaches
      ' DeleteButton_Click.
      DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")
' Handlers are attached on every Load because handlers added with AddHandler are not kept across
' postbacks.
AddHandler CancelButton.Click, AddressOf CancelButton_Click   
AddHandler DeleteButton.Click, AddressOf DeleteButton_Click   
AddHandler EditButton.Click, AddressOf EditButton_Click   
    End Sub

#End Region
  
#Region "Helper Properties"
  
  ''' <summary>
  ''' RecordUniqueId takes precedence over the query string. DataBind sets it from the loaded record
  ''' and it is kept in view state, so after the first load, postbacks read by key and never call
  ''' CreateWhereClause.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' LoadData reads data from the database via the associated Record object.  In most cases
    ' this method shouldn't need to be overridden, instead customize the Get and Set methods
    ' of the Record object to manipulate the data as needed for your pages.
    
    
    
    If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim() <> "" Then
        
      ' Load the Record object with the data if we have a record id.
      DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
      
      ' With a known key the panel's visibility is left unchanged.
      Return
    End If
    
    ' CreateWhereClause throws when the "Applications" parameter is missing or blank. The
    ' exception reaches the caller, and from Control_PreRender it is shown as a script alert.
    Dim joinClause As WhereClause = Me.CreateWhereClause()

    ' The panel may have been hidden by an earlier call, so it is shown first. Each no-record path
    ' below hides it again.
    Dim recordControlPanel As Panel = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel")
    If Not recordControlPanel Is Nothing Then
        recordControlPanel.Visible = True
    End If

    ' A missing clause, or one with RunQuery off, yields an empty, unsaved ApplicationsRecord and
    ' a hidden panel. DataBind therefore still has a non-null DataSource to bind.
    If joinClause Is Nothing OrElse Not joinClause.RunQuery Then
        DataSource = New ApplicationsRecord()
        If Not recordControlPanel Is Nothing Then
            recordControlPanel.Visible = False
        End If
        Return
    Else
        
        ' At most two rows are fetched (page 0, page size 2). Only the first row is used, so any
        ' further matches are ignored.
        Dim recList As ApplicationsRecord() = BaseApplicationsTable.GetRecords(joinClause, Nothing, 0, 2)


        ' When nothing matches, RunQuery is turned off on the clause and the panel is hidden.
        ' DataSource keeps whatever value it had before this call.
        If recList.Length = 0 Then
            joinClause.RunQuery = False
            If Not recordControlPanel Is Nothing Then
                recordControlPanel.Visible = False
            End If
            Return
        End If
        

        ' The first row is loaded again by its key, through the same GetRecord call used when
        ' RecordUniqueId is already known.
        Me.DataSource = BaseApplicationsTable.GetRecord(recList(0).GetID().ToXmlString(), True)

    
        
        
    End If

  End Sub
    
  ''' <summary>
  ''' Binding runs in this order: field setters, button setters, IsNewRecord and RecordUniqueId,
  ''' then the child tables. When DataSource is Nothing, it returns after ClearControlsFromSession
  ''' and every literal keeps its previous text.
  ''' </summary>
  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to the values from the 
    ' database record.  For most pages no further coding is needed.  

    MyBase.DataBind()
      
    ' Reset the submit row link object
    ClearControlsFromSession()    

    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
        Exit Sub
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
    Me.SetJobOpeningID()
    Me.SetJobOpeningIDLabel()
    Me.SetLastName()
    Me.SetLastNameLabel()
    Me.SetPhoto()
    Me.SetPhotoLabel()
    Me.SetSSN()
    Me.SetSSNLabel()
    Me.SetState()
    Me.SetStateLabel()
    Me.SetWorkPhone()
    Me.SetWorkPhoneLabel()
    Me.SetZIP()
    Me.SetZIPLabel()

		Me.SetCancelButton()
    Me.SetDeleteButton()
    Me.SetEditButton()
    ' A record counts as new until IsCreated is true. Only then is its key copied to
    ' RecordUniqueId, which LoadData, GetRecord and Delete use on later requests.
    Me.IsNewRecord = True
    If (Me.DataSource.IsCreated) Then
      Me.IsNewRecord = False
      If Not Me.DataSource.GetID Is Nothing Then 
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If
     ' Get EducationTableControl object
     
    Dim EducationTableControlObject As EducationTableControl
   
   ' Get EmploymentHistoryTableControl object
     
    Dim EmploymentHistoryTableControlObject As EmploymentHistoryTableControl
   

    ' This is always False here, so the child tables are reset only when Page.IsPageRefresh is
    ' true.
    Dim bLoadedCompletely As Boolean = False
    
    
      ' Find the EducationTableControl object
      EducationTableControlObject = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "EducationTableControl"), EducationTableControl)
    
    ' On a refresh this needs an EducationTableControl somewhere on the page, because the lookup
    ' result is used directly.
    If bLoadedCompletely OrElse Page.IsPageRefresh Then
      ' Reset sort, page size, filter, search and column settings
      EducationTableControlObject.ResetControl()
    End If
    Page.SetControl("EducationTableControl")
    
      ' Find the EmploymentHistoryTableControl object
      EmploymentHistoryTableControlObject = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
    
    ' On a refresh this needs an EmploymentHistoryTableControl somewhere on the page, for the same
    ' reason.
    If bLoadedCompletely OrElse Page.IsPageRefresh Then
      ' Reset sort, page size, filter, search and column settings
      EmploymentHistoryTableControlObject.ResetControl()
    End If
    Page.SetControl("EmploymentHistoryTableControl")
    
  End Sub
    
  ' Override the following Set methods in ApplicationsRecordControl.vb to customize.
    
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetAddress()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AddressSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.Address)
        
        ' Encoding runs before the break pass so field text shows as text, not markup. After
        ' encoding, "<" and ">" appear only as "&lt;" and "&gt;", so the guard below passes for
        ' any non-null text.
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        ' Each match gets "<wbr/>" appended. Comments, tags and entities such as "&amp;" are
        ' matched as whole units, so no break lands inside them. Any run of 11 characters that are
        ' not space, "&", "<" or ">" gets a break after it. Example: "ABCDEFGHIJKLMNOP" becomes
        ' "ABCDEFGHIJK<wbr/>LMNOP", and the count starts again after each space or entity.
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.Address.Text = formattedValue
      Else
        ' With no value, the field shows the column's default in the column's own format. This
        ' text is neither encoded nor given word breaks.
        Me.Address.Text = BaseApplicationsTable.Address.Format(BaseApplicationsTable.Address.DefaultValue)
      
           	End If
        
    
    
      ' Blank text is replaced by "&nbsp;" so the literal always renders some content. This
      ' applies to the default branch as well.
      If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
        Me.Address.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetAvaliableToStart()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AvaliableToStartSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.AvaliableToStart)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.AvaliableToStart.Text = formattedValue
      Else
        Me.AvaliableToStart.Text = BaseApplicationsTable.AvaliableToStart.Format(BaseApplicationsTable.AvaliableToStart.DefaultValue)
      
           	End If
        
    
    
      If Me.AvaliableToStart.Text Is Nothing OrElse Me.AvaliableToStart.Text.Trim = "" Then
        Me.AvaliableToStart.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetCity()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CitySpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.City)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.City.Text = formattedValue
      Else
        Me.City.Text = BaseApplicationsTable.City.Format(BaseApplicationsTable.City.DefaultValue)
      
           	End If
        
    
    
      If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
        Me.City.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetEmailAddress()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailAddressSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.EmailAddress)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.EmailAddress.Text = formattedValue
      Else
        Me.EmailAddress.Text = BaseApplicationsTable.EmailAddress.Format(BaseApplicationsTable.EmailAddress.DefaultValue)
      
           	End If
        
    
    
      If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
        Me.EmailAddress.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetFirstName()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.FirstNameSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.FirstName)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.FirstName.Text = formattedValue
      Else
        Me.FirstName.Text = BaseApplicationsTable.FirstName.Format(BaseApplicationsTable.FirstName.DefaultValue)
      
           	End If
        
    
    
      If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then
        Me.FirstName.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetHomePhone()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.HomePhoneSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.HomePhone)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.HomePhone.Text = formattedValue
      Else
        Me.HomePhone.Text = BaseApplicationsTable.HomePhone.Format(BaseApplicationsTable.HomePhone.DefaultValue)
      
           	End If
        
    
    
      If Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim = "" Then
        Me.HomePhone.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetJobOpeningID()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.JobOpeningIDSpecified Then
        
        Dim isExpandableNonCompositeForeignKey As Boolean
        Dim formattedValue as String = ""
        ' Lookup text from GetDFKA is used only when JobOpeningID is an expandable, non-composite
        ' foreign key whose column has IsApplyDisplayAs set. Otherwise the raw JobOpeningID value
        ' is shown.
        isExpandableNonCompositeForeignKey = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseApplicationsTable.JobOpeningID)
        If isExpandableNonCompositeForeignKey AndAlso BaseApplicationsTable.JobOpeningID.IsApplyDisplayAs Then
      formattedValue = BaseApplicationsTable.GetDFKA(Me.DataSource.JobOpeningID.ToString(), BaseApplicationsTable.JobOpeningID, Nothing)
            ' When GetDFKA returns Nothing, the field falls back to the column's own formatting of
            ' the stored ID.
            If formattedValue Is Nothing Then
				        formattedValue = Me.DataSource.Format(BaseApplicationsTable.JobOpeningID)
            End If
        Else
        
          formattedValue = Me.DataSource.JobOpeningID.ToString()
        
        End If
        
        ' The lookup text is encoded and word-broken like every other field.
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.JobOpeningID.Text = formattedValue
      Else
        Me.JobOpeningID.Text = BaseApplicationsTable.JobOpeningID.Format(BaseApplicationsTable.JobOpeningID.DefaultValue)
      
           	End If
        
    
    
      If Me.JobOpeningID.Text Is Nothing OrElse Me.JobOpeningID.Text.Trim = "" Then
        Me.JobOpeningID.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetLastName()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.LastNameSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.LastName)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.LastName.Text = formattedValue
      Else
        Me.LastName.Text = BaseApplicationsTable.LastName.Format(BaseApplicationsTable.LastName.DefaultValue)
      
           	End If
        
    
    
      If Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "" Then
        Me.LastName.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetPhoto()
      ' Null handler
       If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.PhotoSpecified Then
        ' The image URL carries the table name, column name and record key, each passed through
        ' Page.Encrypt. DataSource.GetID must be non-null whenever PhotoSpecified is true.
        Me.Photo.ImageUrl = DataSource.FormatImageUrl(BaseApplicationsTable.Photo, Page.Encrypt("Applications", True), Page.Encrypt("Photo", True), Page.Encrypt(DataSource.GetID.ToXmlString(), True), 100)
        Me.Photo.Visible = True
      Else
       ' With no photo the image is hidden. No "&nbsp;" fallback applies to it.
       Me.Photo.Visible = False
      End If
      
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetSSN()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.SSNSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.SSN)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.SSN.Text = formattedValue
      Else
        Me.SSN.Text = BaseApplicationsTable.SSN.Format(BaseApplicationsTable.SSN.DefaultValue)
      
           	End If
        
    
    
      If Me.SSN.Text Is Nothing OrElse Me.SSN.Text.Trim = "" Then
        Me.SSN.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetState()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.StateSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.State)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.State.Text = formattedValue
      Else
        Me.State.Text = BaseApplicationsTable.State.Format(BaseApplicationsTable.State.DefaultValue)
      
           	End If
        
    
    
      If Me.State.Text Is Nothing OrElse Me.State.Text.Trim = "" Then
        Me.State.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetWorkPhone()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.WorkPhoneSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.WorkPhone)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.WorkPhone.Text = formattedValue
      Else
        Me.WorkPhone.Text = BaseApplicationsTable.WorkPhone.Format(BaseApplicationsTable.WorkPhone.DefaultValue)
      
           	End If
        
    
    
      If Me.WorkPhone.Text Is Nothing OrElse Me.WorkPhone.Text.Trim = "" Then
        Me.WorkPhone.Text = "&nbsp;" 
      End If
    
    End Sub
    
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetZIP()
      ' Null handler
      If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ZIPSpecified Then
        
        Dim formattedValue as String = Me.DataSource.Format(BaseApplicationsTable.ZIP)
        
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
        ' to insert <wbr> tags (word breaks) after 11 consecutive characters (not counting spaces) and not within an html tag e.g. <div align="justify">.
        ' Insertion of <wbr> tags helps the browser to display long lines of unbroken characters without breaking the page layout.
        
     If Not IsNothing(formattedValue) AndAlso (formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0) Then
        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
     End If
        Me.ZIP.Text = formattedValue
      Else
        Me.ZIP.Text = BaseApplicationsTable.ZIP.Format(BaseApplicationsTable.ZIP.DefaultValue)
      
           	End If
        
    
    
      If Me.ZIP.Text Is Nothing OrElse Me.ZIP.Text.Trim = "" Then
        Me.ZIP.Text = "&nbsp;" 
      End If
    
    End Sub
    
  
    ' Override the following "SetxxxxLabel" methods in ApplicationsRecordControl.vb to customize.

    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetAddressLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetAvaliableToStartLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetCityLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetEmailAddressLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetFirstNameLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetHomePhoneLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetJobOpeningIDLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetLastNameLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetPhotoLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetSSNLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetStateLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetWorkPhoneLabel()
      
      
            
    End Sub
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub SetZIPLabel()
      
      
            
    End Sub
    
  
  
    ' To customize, override this method in ApplicationsRecordControl.vb
    Public Overridable Sub ResetControl()     
      
      
    End Sub
  
    ' Formula Evaluation
    
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    
    ''' <summary>
    ''' This is the main overload. The others forward here with Nothing for the missing format,
    ''' variables and evaluator, and True for includeDS unless it is given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                ByVal includeDS As Boolean, ByVal e as FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        

        ' A passed-in evaluator is reused, so its earlier variables are cleared first. Only the
        ' entries in variables remain.
        e.Variables.Clear()
        If Not (variables Is Nothing) Then
            ' Copy the variables to the formula evaluator
            For Each kvp As KeyValuePair(Of String, Object) in variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If

        ' With no record supplied, the formula runs against this control's ApplicationsRecord,
        ' which is Nothing until LoadData has set it.
        If (dataSourceForEvaluate Is Nothing) Then
            e.DataSource = CType(Me.DataSource, ApplicationsRecord)
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        
        e.CallingControl = Me

        Dim value As Object = e.Evaluate(formula)

        ' A Nothing result becomes "" rather than an exception.
        If value Is Nothing Then
            Return ""
        End If

        ' The format string is applied only when the formula does not already call "Format(", so a
        ' result the formula formats itself is not formatted again. Without a format string, the
        ' value's ToString is returned.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
             Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
        Else
            return value.ToString()
        End If
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
                ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e as FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

   ''' <summary>
   ''' Gives typed access to the hosting page. DirectCast throws InvalidCastException if the page
   ''' does not derive from BaseApplicationPage.
   ''' </summary>
   Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
      
    End Property
  
#End Region

#Region "Private Properties"
    	
		' The PreviousUIData is useful for retrieving the UI state between post backs.
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable 
      Get
        Return _PreviousUIData
  			End Get
			Set
        _PreviousUIData = value
			End Set 
		End Property
    Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()

  
#End Region
  
#Region "Public Properties"
    
    ''' <summary>
    ''' Kept in view state so the record key survives postbacks. DataBind sets it to the XML form of
    ''' the key.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CType(Me.ViewState("BaseApplicationsRecordControl_Rec"), String)
      End Get
      Set
        Me.ViewState("BaseApplicationsRecordControl_Rec") = Value
      End Set 
    End Property

    Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
      Get
        Return CType(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord)
      End Get
      Set
        Me._DataSource = Value
      End Set
    End Property

    Private _checkSum As String
    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set        
        _checkSum = Value
      End Set
    End Property

  Private _TotalPages As Integer
  Public Property TotalPages() As Integer
		Get
			Return _TotalPages
		End Get
		Set
			_TotalPages = Value
		End Set
	End Property

  Private _PageIndex As Integer
  Public Property PageIndex() As Integer
		Get
			Return _PageIndex
		End Get
		Set
			_PageIndex = Value
		End Set
	End Property

  Private _PageSize As Integer
  Public Property PageSize() As Integer
		Get
			Return _PageSize
		End Get
		Set
			_PageSize = Value
		End Set
	End Property

  ''' <summary>
  ''' TotalPages is recomputed only when PageSize is already positive, so PageSize must be set
  ''' first. Example: 45 records with PageSize 10 gives Ceiling(4.5) = 5 pages. With PageSize 0,
  ''' TotalPages keeps its old value.
  ''' </summary>
  Private _TotalRecords As Integer
  Public Property TotalRecords() As Integer
		Get
			Return _TotalRecords
		End Get
		Set
      If Me.PageSize > 0 Then
        Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
      End If
			_TotalRecords = Value
		End Set
	End Property

  Private _DisplayLastPage As Boolean
  Public Property DisplayLastPage() As Boolean
    Get
      Return _DisplayLastPage
    End Get
    Set
      _DisplayLastPage = Value
    End Set
  End Property

  ' Controls
  
  Public Shadows ReadOnly Property Address() As System.Web.UI.WebControls.Literal
    Get
    ' Each access walks the control tree again and returns Nothing if no control has this ID.
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property
      
  Public Shadows ReadOnly Property City() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property
      
  Public Shadows ReadOnly Property EditButton() As System.Web.UI.WebControls.ImageButton
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property
      
  Public Shadows ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property JobOpeningID() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property LastName() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property Photo() As System.Web.UI.WebControls.Image
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
    End Get
  End Property
    
  Public Shadows ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property SSN() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property State() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property Title() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property WorkPhone() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property ZIP() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      
  Public Shadows ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
    Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
      

  
#End Region
    
#Region "Helper Properties"
  
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
    
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function
  
''' <summary>
''' Failures from GetRecord are swallowed. A missing record matters only when the URL has "{"
''' placeholders to fill, and then a resource error is thrown instead.
''' </summary>
Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    Dim rec As Business.ApplicationsRecord = Nothing
    
    Try
        rec = Me.GetRecord()
        
    Catch ex as Exception
     
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Detail Databound calls may cause this case 
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function
  
   Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Dim rec As Business.ApplicationsRecord = Nothing
    
    Try
        rec = Me.GetRecord()
        
    Catch ex as Exception
     
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Detail Databound calls may cause this case 
        
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    ' When includeSession is False, an explicit False is forwarded. When it is True, the
    ' four-argument overload is used.
    If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function
  
    ''' <summary>
    ''' Prefers the bound DataSource, then reloads by RecordUniqueId. With neither available, it
    ''' throws the Err:RetrieveRec resource message.
    ''' </summary>
    Public Overridable Function GetRecord() As Business.ApplicationsRecord
        
    If Me.DataSource Is Nothing = False Then
      Return Me.DataSource
    End If
    
    If Me.RecordUniqueId IsNot Nothing Then
        Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
    End If
    
    ' No accessible DataSource. 
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    
  End Function
  
#End Region

#Region "Methods"

  Public Overridable Sub RegisterPostback()
      
  End Sub

  ' To customize, override this method in ApplicationsRecordControl.vb
  Public Overridable Sub SaveData()
    ' The record is reloaded first, so any value already in DataSource is replaced.
    Me.LoadData()

    Dim recordControlPanel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel"), Panel)
    ' A hidden panel means no record matched, so nothing is saved, including the child tables.
    If Not IsNothing(recordControlPanel) AndAlso Not recordControlPanel.Visible Then
      Return
    End If

    If IsNothing(Me.DataSource) Then
      Return
    End If

    Me.Validate()
    Me.GetUIData()

    ' Save runs only when a value changed. GetUIData and its Get methods are empty here, so unless
    ' they are overridden no value changes.
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()
    End If

    ' These flags make Control_PreRender reload and rebind after the save.
    Me.DataChanged = True
    Me.ResetData = True

    ' The child tables are saved even when the parent record had no changes. Both tables must
    ' exist on the page.
    Dim EducationTableControlObject As EducationTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "EducationTableControl"), EducationTableControl)
    EducationTableControlObject.SaveData()

    Dim EmploymentHistoryTableControlObject As EmploymentHistoryTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
    EmploymentHistoryTableControlObject.SaveData()
  End Sub

  ' To customize, override this method in ApplicationsRecordControl.vb
  Public Overridable Sub GetUIData()
    Me.GetAddress()
    Me.GetAvaliableToStart()
    Me.GetCity()
    Me.GetEmailAddress()
    Me.GetFirstName()
    Me.GetHomePhone()
    Me.GetJobOpeningID()
    Me.GetLastName()
    Me.GetSSN()
    Me.GetState()
    Me.GetWorkPhone()
    Me.GetZIP()
  End Sub

  Public Overridable Sub GetAddress()
      
  End Sub

  Public Overridable Sub GetAvaliableToStart()
      
  End Sub

  Public Overridable Sub GetCity()
      
  End Sub

  Public Overridable Sub GetEmailAddress()
      
  End Sub

  Public Overridable Sub GetFirstName()
      
  End Sub

  Public Overridable Sub GetHomePhone()
      
  End Sub

  Public Overridable Sub GetJobOpeningID()
      
  End Sub

  Public Overridable Sub GetLastName()
      
  End Sub

  Public Overridable Sub GetSSN()
      
  End Sub

  Public Overridable Sub GetState()
      
  End Sub

  Public Overridable Sub GetWorkPhone()
      
  End Sub

  Public Overridable Sub GetZIP()
      
  End Sub

   '
  ' This Method returns the where clause for getting a single record.
  '
  Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
  ' The shared table instance keeps its InnerFilter between calls, so it is cleared before this
  ' clause is built.
  ApplicationsTable.Instance.InnerFilter = Nothing
    	Dim wc As WhereClause = New WhereClause()
      
    	' The "Applications" parameter is decrypted before use. A missing or blank value throws
    	' the UrlParamMissing message with "{URL}" replaced by "Applications".
    	Dim colValue as String = Page.Decrypt(Page.Request.QueryString("Applications"))
    	If colValue Is Nothing OrElse colValue.Trim = "" Then
    		Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Applications"))
    	End If
      
	    ' The decrypted key is stored in session under a name specific to this page.
	    HttpContext.Current.Session("QueryString in Show-Applications-Mobile") = colValue

    	' For an XML key, the ID0 column value is extracted from it. Any other value is compared
    	' to ID0 as it stands.
    	If BaseClasses.Data.KeyValue.IsXmlKey(colValue) Then
			Dim pkValue As KeyValue = KeyValue.XmlToKey(colValue)
      
    		wc.iAND(BaseApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseApplicationsTable.ID0))
		Else
			' Simple key.
    		wc.iAND(BaseApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, colValue)
		End If
    
    
		Return wc
  End Function
  
  ''' <summary>
  ''' This returns an empty clause, which places no condition on the rows loaded.
  ''' </summary>
  Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As WhereClause
 	' This CreateWhereClause is used for loading the data.
 	ApplicationsTable.Instance.InnerFilter = Nothing
 	Dim wc As WhereClause = New WhereClause()

      Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))


    Return wc
  End Function

	Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
        ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As System.Collections.ArrayList) as Boolean
		return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
	End Function

	''' <summary>
	''' Adds a shortened form of resultItem to resultList, trimmed to about columnLength characters
	''' around the match and to the single line that holds it. Returns True only when a new entry
	''' was added. A duplicate, or an item whose shortened form lost the prefix, returns False.
	''' </summary>
	Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
		ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) as Boolean
		If stripHTML Then
			prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
			resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
		End If

		' This is the case-insensitive position of the prefix under the current culture, and it is
		' -1 when the prefix is absent.
		Dim foundAt As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
		Dim formattedSuggestion As String = ""
		Dim wasFound As Boolean = False
		Dim addedToList As Boolean = False
    
		' In "wordsstartingwithsearchstring" mode, a match that is not at position 0 must follow a
		' word separator. The separators are joined in as regular-expression pattern text, and
		' prefixText is escaped, so its metacharacters are matched literally.
		If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") = True) And (foundAt <> 0)) Then
			' Check if string starts with match, if not check if the first word starts with the match.

			' Try the match with the word separators before the prefix text
			Dim search1 As Regex = New Regex((AutoTypeAheadWordSeparators & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
			If search1.IsMatch(resultItem) Then
				foundAt = search1.Match(resultItem).Index
				wasFound = True
			End If

			If foundAt >= 0 AndAlso Not resultItem.Chars(foundAt).ToString().Equals(" ") Then
				' ok the match didn't start at the beginning and also didn't start at the beginning of a word
				Dim search2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
				If search2.IsMatch(resultItem) Then
					' we found a whole word which starts with the match
					foundAt = search2.Match(resultItem).Index
					wasFound = True
				End If
			End If

		End If

		' Mode strings are compared after lowercasing, so "AnywhereInString" and
		' "anywhereinstring" are the same mode.
		If (foundAt = 0 Or wasFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
    	
			If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
				Dim search As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

				If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso search.IsMatch(resultItem)) Then
					foundAt = search.Match(resultItem).Index
					wasFound = True
				End If
      
				' For "atbeginningofmatchedstring", the text is shown from the match onward. When
				' more than columnLength characters remain, it is trimmed forward to whole words.
				If (Len(resultItem) - foundAt <= columnLength) Then
					If (foundAt = 0) Then
						formattedSuggestion = resultItem
					Else
						formattedSuggestion = resultItem.Substring(foundAt)
					End If
				Else
					formattedSuggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundAt, foundAt + columnLength, StringUtils.Direction.Forward)
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
				' Locate the match in middle of the resulting string
				Dim base As Integer = CInt(columnLength / 2)
				' For "inmiddleofmatchedstring", base is half of columnLength, rounded by CInt to
				' the nearest even number, so 15 gives 8 and 25 gives 12. A short item is shown
				' whole. A match near the end shows the last columnLength characters, and a match
				' within base of the start shows the first columnLength. Otherwise the window
				' starts base characters before the match. Example: columnLength 20 and foundAt 30
				' give the window 20 to 40.
				If (Len(resultItem) <= columnLength) Then
					formattedSuggestion = resultItem
				ElseIf (foundAt + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundAt < base) Then
					formattedSuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1) - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
      
				ElseIf (foundAt <= base) Then
					formattedSuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
				Else
					formattedSuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, foundAt - base, foundAt - base + columnLength, StringUtils.Direction.Both)
				End If
			ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
				' For "atendofmatchedstring", foundAt moves to the first whitespace after the
				' matched text, or to the end of the item. The shown text then ends with the word
				' that holds the match.
				Dim search As Regex = New Regex("\s", RegexOptions.IgnoreCase)

				Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundAt, 0), StringComparison.CurrentCultureIgnoreCase)
				If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundAt + 1) Else endOfMatch = foundAt + 1
				If (search.IsMatch(resultItem, endOfMatch)) Then
					foundAt = search.Match(resultItem, endOfMatch).Index
				Else
					foundAt = resultItem.Length
				End If

				If (foundAt > Len(resultItem)) Then
					foundAt = Len(resultItem)
				End If

				' At most columnLength characters before foundAt are kept, trimmed backwards to
				' whole words.
				If (foundAt <= columnLength) Then
					formattedSuggestion = resultItem.Substring(0, foundAt)
				Else
					formattedSuggestion = StringUtils.GetSubstringWithWholeWords(resultItem, (foundAt - columnLength), foundAt, StringUtils.Direction.Backward)
				End If
			End If

			' If trimming removed the prefix, the item is rejected and nothing is added.
			Dim foundAtSearchInFormattedSuggestion As Integer = formattedSuggestion.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

			If foundAtSearchInFormattedSuggestion < 0 Then
				Return False
			End If
			
      ' This pattern matches CR LF or a lone LF. The text is cut at the first break at or after
      ' the match, so only the rest of the matched line remains.
      Dim newLineChars As Regex = New Regex("(" & ControlChars.Cr & ControlChars.Lf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
			Dim findLineBreakFirst As Integer = -1
			If newLineChars.IsMatch(formattedSuggestion, foundAtSearchInFormattedSuggestion) Then
				findLineBreakFirst = newLineChars.Match(formattedSuggestion, foundAtSearchInFormattedSuggestion).Index
			End If

			If findLineBreakFirst > -1 Then
				formattedSuggestion = formattedSuggestion.Substring(0, findLineBreakFirst)
			End If

			' Searching right to left from the match position finds the last line break before the
			' match. The text after that break is kept, and the skip covers either 1 or 2
			' characters. The match index is still valid here because the earlier cut removed only
			' text after it.
			Dim newLineCharsEnd As Regex = New Regex("(" & ControlChars.Cr & ControlChars.Lf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
			Dim findLineBreakSecond As Integer = -1
			If newLineCharsEnd.IsMatch(formattedSuggestion, foundAtSearchInFormattedSuggestion) Then
				findLineBreakSecond = newLineCharsEnd.Match(formattedSuggestion, foundAtSearchInFormattedSuggestion).Index
			End If

			If findLineBreakSecond > -1 Then
				formattedSuggestion = formattedSuggestion.Substring(findLineBreakSecond + newLineCharsEnd.Match(formattedSuggestion, foundAtSearchInFormattedSuggestion).Length)
			End If

			' Empty results and entries already in resultList are not added.
			If (Not String.IsNullOrEmpty(formattedSuggestion)) Then
        If (Not resultList.Contains(formattedSuggestion)) Then
				  resultList.Add(formattedSuggestion)
				  addedToList = True
        End If
    	End If
		End If

		Return addedToList
	End Function
  
  Public Overridable Sub Validate()
  End Sub

  ''' <summary>
  ''' Does nothing for a new record. Otherwise RecordUniqueId must hold an XML key, as DataBind sets
  ''' it.
  ''' </summary>
  Public Overridable Sub Delete()
    If Me.IsNewRecord Then
      Exit Sub
    End If
    
    Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    
      BaseApplicationsTable.DeleteRecord(pkValue)
    
  End Sub

  ''' <summary>
  ''' Reload and rebind run inside a transaction only when the page has no error and it was
  ''' refreshed, its data changed, or it was reset. Any exception becomes a script alert, and the
  ''' transaction is always ended.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
  ' The PreRender event is often useful if you need to override the Load method 
  ' in your usercontrol code.  In general, it is better to put your code in the Load
  ' method but there are some cases (very few) where you actually need to set user control
  ' properties in the PreRender event.  For example, if you need to hide a user control,
  ' it is better to set Visible = False in the Pre_Render event because setting it in any
  ' other event may not actually cause the user control to disappear.  This is due to the
  ' order in which the asp.net controls are initialized and loaded. As long as all of your
  ' code does not require rendering of the control which this Control_PreRender method is
  ' associated with. 
    Try
          DbUtils.StartTransaction
        RegisterPostback()
        If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then  
            LoadData()
            DataBind()
          End If
    Catch ex as Exception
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
  ''' IsNewRecord and CheckSum round-trip through view state as strings. A missing or blank stored
  ''' value leaves the current property unchanged.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
    
    Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
    If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
    
    Dim myCheckSum As string = CType(Me.ViewState("CheckSum"), String)
    If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
        Me.CheckSum = myCheckSum
    End If
    
  End Sub
  
  Protected Overrides Function SaveViewState() As Object
    ' These values are written before MyBase.SaveViewState so they are included in the saved
    ' state.
    Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    Me.ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState()
  End Function

    
     
			' To customize the onclick JavaScript, override this method in Show-Applications-MobileControl.vb
			Public Overridable Sub SetCancelButton()
			
			
				
			End Sub
    ' To customize the onclick JavaScript, override this method in Show-Applications-MobileControl.vb
    Public Overridable Sub SetDeleteButton()
      
      
            
    End Sub
    ' To customize the onclick JavaScript, override this method in Show-Applications-MobileControl.vb
    Public Overridable Sub SetEditButton()
      
      
            
    End Sub
    Public Overridable Sub  CancelButton_Click (ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim url as String = ""
      Try
        					' Passing the Target and IndexField query string to add button script
        If Page.Request("target") <> "" Then
          ' A non-empty "target" parameter runs closePopupPage() instead of redirecting. In Visual
          ' Basic, a missing parameter compares equal to "".
          shouldRedirect = False          
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", true)          
        End If
        					
				
			
    
            Catch ex As Exception
                shouldRedirect = False
        Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
            Finally
      	
      End Try
      If shouldRedirect
        Me.Page.ShouldSaveControlsToSession = True
          Page.RedirectBack()
      End If
    End Sub
  
    Public Overridable Sub  DeleteButton_Click (ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim url as String = ""
      Try
        DbUtils.StartTransaction

        ' On a page refresh the delete is skipped, so posting the same request again does not
        ' delete again. The transaction is still committed.
        If Not Me.Page.IsPageRefresh Then
          
          ' If no record is available, the catch block rolls back and shows the message as an
          ' alert.
          If IsNothing(Me.GetRecord()) Then
              Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
          End If
          
          Me.Delete()

          Me.DataChanged = True
          Me.ResetData = True
        End If
        Me.Page.CommitTransaction(sender)
        
        ' Get the TargetCtrl and IndexField to add button script
        Dim targetCtrlName As String = ""
        Dim indexFieldName As String = ""
        Dim formulaClient As String = ""
        Dim dfkaClient As String = ""
        Dim targetCtrlClientID As String = ""
        Dim indexFieldValue As String = ""
        
        ' With Target and IndexField present, the record's values are passed to the target control
        ' through a script instead of a redirect.
        If Not String.IsNullOrEmpty(Page.Request("Target")) Then
          targetCtrlName = Page.GetDecryptedURLParameter("Target")
        End If
        If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
          indexFieldName = Page.GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
          formulaClient = Page.GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
          dfkaClient = Page.GetDecryptedURLParameter("DFKA")
        End If
											
        If targetCtrlName <> "" AndAlso indexFieldName <> "" Then
          If Not Me Is Nothing AndAlso Not Me.DataSource Is Nothing Then
              ' Delete does not clear DataSource, so these values come from the record that was
              ' just deleted.
              indexFieldValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexFieldName)).ToString()
            ' A Formula parameter takes precedence over DFKA. With neither, the client ID equals
            ' the index value.
            If formulaClient <> "" Then
              
                Dim vars As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                vars.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)  
                targetCtrlClientID = EvaluateFormula(formulaClient, CType(Me.DataSource, BaseClasses.Data.BaseRecord), Nothing, vars)
            Else
              If dfkaClient = "" Then
                targetCtrlClientID = indexFieldValue
              Else
                targetCtrlClientID = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(dfkaClient)).ToString()
              End If
            End If
          End If 
          If targetCtrlClientID Is Nothing Then
            targetCtrlClientID = indexFieldValue
          End If
          Utils.MiscUtils.RegisterAddButtonScript(Me, targetCtrlName, indexFieldValue, targetCtrlClientID)
          shouldRedirect = False
          
        Else
          ' Target alone registers the script with no values and also suppresses the redirect.
          If targetCtrlName <> "" Then          
              Utils.MiscUtils.RegisterAddButtonScript(Me, targetCtrlName, Nothing, Nothing)
              shouldRedirect = False
          End If
        End If
        
      Catch ex As Exception
        ' Any failure rolls back, keeps the user on the page and shows the message as an alert.
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
            Finally
        DbUtils.EndTransaction
      End Try
        If shouldRedirect
          Me.Page.ShouldSaveControlsToSession = True
          Page.RedirectBack()
        End If
    End Sub
  
    ' To customize the onclick JavaScript, override this method in Show-Applications-MobileControl.vb
    Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' "{PK}" is replaced with this record's key by ModifyRedirectUrl, with encryption requested.
      ' RedirectStyle is passed through unchanged.
      Dim redirectUrl as String = "../Applications/Edit-Applications-Mobile.aspx" _
                     + "?Applications={PK}" 
      
      If Page.Request("RedirectStyle") <> "" Then
        redirectUrl += "&RedirectStyle=" + Page.Request("RedirectStyle")
      End If
      
      Dim shouldRedirect As Boolean = True
      Dim url as String = ""
      Try
        DbUtils.StartTransaction

        
        ' Fails when no record is available, because the URL holds a "{" placeholder. The redirect
        ' is then skipped.
        redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", True)
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
        

      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
            Finally
        DbUtils.EndTransaction
      End Try

      If (shouldRedirect) Then
        Me.Page.ShouldSaveControlsToSession = True
        ' Response.Redirect ends the response, so nothing after it runs.
        Me.Page.Response.Redirect(redirectUrl)
      End If
    End Sub
  
#End Region
                           
End Class
  
End Namespace
