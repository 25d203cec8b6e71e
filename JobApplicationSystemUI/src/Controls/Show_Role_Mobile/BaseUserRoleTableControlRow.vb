Imports BaseClasses.Utils

Namespace Controls.Show_Role_Mobile

  #Region "Row Class"
  Public Class BaseUserRoleTableControlRow
    Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

    ''' <summary>
    ''' Bound to the overridable EvaluateFormula, so a derived row's override is the one called
    ''' through this delegate.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate =  AddressOf Me.EvaluateFormula

    Protected Overridable Sub Control_Init(sender as System.Object, e as System.EventArgs) Handles MyBase.Init
      ' To customize, override this method in UserRoleTableControlRow.
    End Sub
    
    Protected Overridable Sub Control_Load(sender as System.Object, e as System.EventArgs) Handles MyBase.Load
       ' The click handler is attached on every Load, because handlers added in code do not
       ' persist between requests.
       AddHandler ViewRowButton.Click, AddressOf ViewRowButton_Click
    End Sub

    Public Overridable Sub LoadData()
      ' Load the data from the database into DataSource, based on the RecordUniqueId.
      If (Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim() <> "") Then
        Me.DataSource = JobApplicationSystem.Business.BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
      Else
        ' Create a new instance
        Me.DataSource = New JobApplicationSystem.Business.UserRoleRecord()
      End If

    End Sub

    Public Overrides Sub DataBind()
      ' The DataBind method binds the user interface controls to values from the database.
      ' The BaseUserRoleTableControlRow implements this method to set the user interface as follows:
      ' First, it calls the base class's method
      MyBase.DataBind()
   
      ' Call the Set methods for each controls on the panel
   
      ' Set primary key control value used when javascript functions on the page require the primary key(s)
      Me.ClearControlsFromSession()
      
      ' Only populate the controls if this row has an underlying data source.
      If Me.DataSource Is Nothing Then
        ' Session controls are cleared even when there is no record. Only the control population
        ' below is skipped.
        Exit Sub
      End If
      
      Me.SetUserId0()
      Me.SetViewRowButton()
      ' A row counts as new until its record reports IsCreated. Delete relies on this flag to skip
      ' rows that were never stored.
      Me.IsNewRecord() = True

      If Me.DataSource.IsCreated Then
        Me.IsNewRecord() = False
        
        If Not DataSource.GetID Is Nothing Then
          ' The key is kept as an XML string because Delete turns it back into a KeyValue with
          ' XmlToKey.
          Me.RecordUniqueId = DataSource.GetID.ToXmlString()
        End If
      End If
    End Sub
	
    Public Overridable Sub SetUserId0()
      
      If Not Me.DataSource is Nothing AndAlso Me.DataSource.UserId0Specified Then
      
        Dim formattedValue As String = ""

        ' The display-as lookup is used only when UserId0 is an expandable single-column foreign
        ' key with display-as enabled. If the lookup returns Nothing, the record's own formatting
        ' is used.
        Dim useDFKA As Boolean = JobApplicationSystem.Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.BaseUserRoleTable.UserId0)
        If useDFKA AndAlso Business.BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
          formattedValue = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(Me.DataSource.UserId0.ToString(), JobApplicationSystem.Business.BaseUserRoleTable.UserId0, Nothing)
          If formattedValue Is Nothing Then
            formattedValue = Me.DataSource.Format(JobApplicationSystem.Business.BaseUserRoleTable.UserId0)
          End If
        Else
          formattedValue = Me.DataSource.UserId0.ToString()
        End If

        ' The Label writes its Text as raw HTML, so the value is encoded here, before the <wbr/>
        ' markup is added.
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

        If Not IsNothing(formattedValue) Then
          ' After HtmlEncode the text has no literal angle brackets, so in practice the break
          ' insertion always runs.
          If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
            ' Puts a <wbr/> break after each comment, tag or entity run, and after every 11
            ' characters without spaces, so long values can wrap on a narrow screen. For example
            ' "abcdefghijklmnop" becomes "abcdefghijk<wbr/>lmnop", and "&amp;" stays whole with
            ' the break after it.
            formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
          End If
        End If
        Me.UserId0.Text = formattedValue
      Else
        Me.UserId0.Text = Business.BaseUserRoleTable.UserId0.Format(Business.BaseUserRoleTable.UserId0.DefaultValue)
      End If
      ' An empty or whitespace value is replaced with a non-breaking space, so the row still
      ' renders visible content.
      If Me.UserId0.Text Is Nothing OrElse Me.UserId0.Text.Trim() = "" Then
        Me.UserId0.Text = "&nbsp;"
      End If
    End Sub
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
        ByVal includeDS As Boolean, _
        ByVal e As FormulaEvaluator) As String

      If (e Is Nothing) Then
        e = New FormulaEvaluator()
      End If
      ' Clears the variables first, so a reused evaluator does not carry values from an earlier
      ' call.
      e.Variables.Clear()
      If (Not variables Is Nothing) Then
        Dim vEnumerator As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
        Do While vEnumerator.MoveNext()
          e.Variables.Add(vEnumerator.Current.Key, vEnumerator.Current.Value)
        Loop
      End If

      ' With no record given, the formula is evaluated against this row's own record.
      If (dataSourceForEvaluate Is Nothing) Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If

      e.CallingControl = Me

      Dim result As Object = e.Evaluate(formula)
      ' A formula that yields Nothing gives an empty string rather than an exception.
      If (result Is Nothing) Then
        Return ""
      End If

      If (Not String.IsNullOrEmpty(format)) Then
        ' The format is applied only when the formula does not already call Format(, so the value
        ' is not formatted twice.
        If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
          Return Data.BaseFormulaUtils.Format(result, format)
        End If
      End If
      Return result.ToString()

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
        ByVal includeDS As Boolean) As String

      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal format As String) As String

      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
        ByVal e As FormulaEvaluator) As String

      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
        ByVal includeDS As Boolean) As String

      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Sub RegisterPostback()
      ' To customize, override this method in UserRoleTableControlRow.

    End Sub

    ''' <summary>
    ''' Reloads the stored record, or starts a new one, and ties it to the parent role before
    ''' reading the UI. The save fails with an exception when no parent role record can be found.
    ''' </summary>
    Public Overridable Sub SaveData()
      
      ' Save the data onto the object model.

      ' First, load the record from the database.
      Me.LoadData()
            
      ' If this row does not have a record, then create it.
      
      Dim parentControl As JobApplicationSystem.UI.Controls.Show_Role_Mobile.RoleRecordControl = CType(Me.Page.FindControlRecursively("RoleRecordControl"), JobApplicationSystem.UI.Controls.Show_Role_Mobile.RoleRecordControl)
      
      ' The parent may not have bound its data yet, so it is loaded here before its RoleID is
      ' read.
      If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
        parentControl.LoadData
      End If
      
      If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
        Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
      End If
      
      ' The role comes from the parent control, never from this row's UI, so the row always
      ' belongs to the role being shown.
      Me.DataSource.RoleID = parentControl.DataSource.RoleID 
      
      ' Validate the data
      Me.Validate()

      ' Set the values in the record with data from UI controls
      Me.GetUIData()

      ' Save the record to the database
      If Me.DataSource.IsAnyValueChanged Then
        ' Saves only when a value actually changed. Either way, the row is marked for reload
        ' below.
        Me.DataSource.Save()
        
        ' Flags the containing table control so the whole list reloads and picks up the saved row.
        CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControl).DataChanged = True
        CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControl).ResetData = True
      End If
      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    Public Overridable Sub GetUIData()
       Me.GetUserId0()
    End Sub
    
    Public Overridable Sub GetUserId0()
      
    End Sub
    
    
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      
      ' By default, a search query is generated using data from basic search/advanced search/column filters (on the list page).
      ' To customize, add your own logic here, overriding the base class behavior.
      Dim wc As BaseClasses.Data.WhereClause = Nothing
        
      ' Creates a WhereClause based on the value of search controls on the page.
      ' Returns a WhereClause that can be used in a query based on the values of search fields on the page.
      ' This WhereClause includes the base table and any included tables that are required by the fields in this clause.
      
      Dim isAdvancedSearch As Boolean = False
      Dim isSearch As Boolean = False
      Return wc
    End Function
  

    Public Overridable Sub Validate()
      ' To customize, override this method in JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControlRow.
    
    End Sub
    
    ' Functions to update the Database
    
    Public Overridable Sub Delete()
      
      ' If this is a new record, then exit.
      If (Me.IsNewRecord) Then
        Exit Sub
      End If
      
      ' RecordUniqueId holds the XML key written in DataBind.
      Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)
      
      ' Delete the record from the database.
      JobApplicationSystem.Business.BaseUserRoleTable.DeleteRecord(pk)
      
      ' Flags the containing table so the deleted row disappears from the list on this request.
      CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControl).DataChanged = True
      CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), JobApplicationSystem.UI.Controls.Show_Role_Mobile.UserRoleTableControl).ResetData = True
    End Sub
 
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try 
        ' Loading and binding run inside a transaction that EndTransaction always closes. Errors
        ' are shown as a script alert instead of failing the page.
        DbUtils.StartTransaction
        ' Rebinding is skipped when the page already has an error, so the values the user entered
        ' stay on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                      
          ' Load data from record and bind to the UI.  If this is being done on a Postback, be sure to call this base functionality in the derived class unless you are binding
          ' the user interface controls in a different way.
          
          ' Load data from each table in the database.
          ' The DataChanged property indicates whether any data in the record may have been changed and hence LoadData should be called.
          Me.LoadData()
          
          ' Bind the data to the UI.
          Me.DataBind()
        End If
        Me.RegisterPostback()
      Catch ex As Exception
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
    
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      
      MyBase.LoadViewState(savedState)
      
      Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
      ' Empty or missing entries leave the current values unchanged. The stored text comes from
      ' Boolean.ToString in SaveViewState, so Parse accepts it.
      If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
         Me.IsNewRecord = Boolean.Parse(isNewRecordText)
      End If
      
      Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
      If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
        Me.CheckSum = myCheckSum
      End If
    	
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
    
      ' IsNewRecord and CheckSum are written to ViewState before the base call so they are
      ' included in the saved state.
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      Me.ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState()
      
    End Function

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable = New System.Collections.Hashtable()
    
    ''' <summary>
    ''' Kept in ViewState so the row can find its record again on postback. Returns Nothing until it
    ''' is set.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CType(Me.ViewState("BaseUserRoleTableControlRow_Rec"), String)
      End Get
      Set(ByVal value As String)
        Me.ViewState("BaseUserRoleTableControlRow_Rec") = value
      End Set
    End Property
    Private _checkSum As String
    
    ''' <summary>
    ''' A typed view over the base _DataSource field.
    ''' </summary>
    Public Shadows Property DataSource() As JobApplicationSystem.Business.UserRoleRecord
      Get
        Return CType(Me._DataSource, JobApplicationSystem.Business.UserRoleRecord)
      End Get
      Set(ByVal value As JobApplicationSystem.Business.UserRoleRecord)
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
    
    
    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    
    Public ReadOnly Property UserId0() As System.Web.UI.WebControls.Label
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "UserId0"), System.Web.UI.WebControls.Label)
      End Get
    End Property
    
    Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    Public Overridable Sub SetViewRowButton()
     
    End Sub

    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
 
      ' The following code can be used to navigate to another page in your web application in response to a click on the "Show Role" page, respecting the application's security settings.
      
      Dim destPage As String = "../UserRole/Show-UserRole-Mobile.aspx?UserRole={PK}" 
      ' Passes any RedirectStyle from the current request on to the detail page.
      If Not Me.Page.Request("RedirectStyle") = "" Then destPage = destPage + "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
      Dim success As Boolean = True
      Dim message As String = ""

      Try
        DbUtils.StartTransaction
        
        
        ' Replaces {PK} with this row's record key. Without a record this throws, and the error is
        ' shown as an alert.
        destPage = Me.ModifyRedirectUrl(destPage, "",True)
        destPage = Me.Page.ModifyRedirectUrl(destPage, "",True)
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        success = False
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try

      ' The redirect sits outside the Try, so the thread abort raised by Response.Redirect is not
      ' reported as an error.
      If success Then
        ' Asks the page to save its controls to session before leaving.
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(destPage)
      End If

    End Sub
 
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
      Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
      Try
        ' Lookup failures are ignored here. The URL is rejected below only if it contains a
        ' placeholder that needs the record.
        rec = Me.GetRecord()
      Catch ignore As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch ignore As Exception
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
    ''' Prefers the loaded record, then fetches one by RecordUniqueId, and otherwise returns
    ''' Nothing.
    ''' </summary>
    Public Overridable Function GetRecord() As JobApplicationSystem.Business.UserRoleRecord
      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If
      If Not Me.RecordUniqueId Is Nothing Then
        Return JobApplicationSystem.Business.BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
      End If
      Return Nothing
    End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property
  End Class
  #End Region
  
  
End Namespace
