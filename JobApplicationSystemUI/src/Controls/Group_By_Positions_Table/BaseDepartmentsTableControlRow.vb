Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports System
Imports System.Collections

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Group_By_Positions_Table

''' <summary>
''' Base row for the departments table nested in a positions row. It shows a department's name and
''' photo, and its checkbox marks the department for adding to or removing from the enclosing
''' position.
''' </summary>
Public Class BaseDepartmentsTableControlRow
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' Bound to this instance, so formulas evaluated through the data source use this row's record
    ''' and controls.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Private Members"

  ' To customize, override this value in DepartmentsTableControlRow.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                               Handles MyBase.Init
        Try
        
        Catch ex As Exception
            DbUtils.EndTransaction()
            Me.Page.ErrorOnPage = True
            
           ' Report the error message to the end user
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)        
        End Try
    End Sub

  ' To customize, override this method in DepartmentsTableControlRow.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                               Handles MyBase.Load
        ' Attached on every Load, because dynamically added handlers are not kept across
        ' postbacks.
        AddHandler Me.SelectRow1.CheckedChanged, AddressOf Me.SelectRow1_CheckedChanged
    End Sub


    ' To customize, override this method in DepartmentsTableControlRow.
    Public Overridable Sub LoadData()
    
    
        ' A nonblank id reloads the stored record. Otherwise the row gets an empty record whose
        ' IsCreated is False, so DataBind treats it as new.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        ' Load data from a Where Clause.
            Me.DataSource = BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            Return
  
        End If
        
         
        
        ' Since no Where Clause parameters are defined, we cannot load any data.
        ' So initialize an empty instance of the DataSource.			
        ' To any other developer maintaining this application,
        ' if you want this record to be loaded in this case,
        ' simply define WhereClause and Parameters values for this control
        ' using the designer.  For example, you can use a Join Parameter
        ' to load a related record from another table, or you can also use
        ' a Variable Parameter and populate the variable from a control on the parent Web page,
        ' or load an item in the Session object that can be used as a Variable Parameter.
        Me.DataSource = New DepartmentsRecord()
    End Sub
    
    ' Override DataBind to initialize the record controls to their values from the database.
    ' To customize, override this method in DepartmentsTableControlRow.
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        
        ' Session copies of control values are dropped on every bind, so stale input is not shown
        ' over freshly loaded data.
        Me.ClearControlsFromSession()
        
     ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' Returning here also skips the checkbox script registration at the end of this
            ' method.
            Return
        End If

      ' For each field, check to see if a value is specified.  If a value is specified,
      ' then format the value for display.  If no value is specified, 
      ' use either the default value (on new records), or Nothing.
        
        Me.SetName() ' Name
        Me.SetNameLabel() ' Name
        Me.SetPhoto1() ' Photo
          
          ' Load the Record ID

        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
      
          
          
            If Not Me.DataSource.GetID Is Nothing Then
                ' The XML form of the key is what LoadData, GetRecord and Delete read back from
                ' RecordUniqueId.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
          
        End If
        
    ' Must run after RecordUniqueId is refreshed above, because the script embeds that id.
    Me.RegisterRowForHiddenVariableSelection()
    End Sub
    
    ''' <summary>
    ''' Builds the checkbox click script that records this department in the table's add or remove
    ''' hidden fields.
    ''' </summary>
    Public Overridable Sub RegisterRowForHiddenVariableSelection()
    
    'if used in a Hidden MTM, sets the the correct values for Add/Remove Hidden Variables Ids
        Dim parentRowControl As PositionsTableControlRow = CType(Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControlRow"), PositionsTableControlRow)
        
        ' Stays empty when there is no enclosing position row or its record is not yet saved. The
        ' script then gets "departmentId;" with nothing after the semicolon.
        Dim referingValue As String = ""
        
        If Not IsNothing(parentRowControl) AndAlso Not IsNothing(parentRowControl.GetRecord()) AndAlso parentRowControl.GetRecord().IsCreated() Then
            referingValue = parentRowControl.GetRecord().GetID().ToXmlString()        
        End If
        
        ' Assumes the row sits inside a DepartmentsTableControl holding both hidden fields. If
        ' either is missing, reading ClientID below throws.
        Dim MainControl As DepartmentsTableControl = Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl")
        Dim AddVariable As System.Web.UI.HtmlControls.HtmlInputHidden = MainControl.FindControl("_AddValuesDepartmentsTableControl")
        Dim RemoveVariable As System.Web.UI.HtmlControls.HtmlInputHidden = MainControl.FindControl("_RemoveValuesDepartmentsTableControl")
        
        ' The last argument pairs the two keys as "departmentKey;positionKey", for example
        ' "<key1>;<key2>". Both are XML key strings, so neither may contain a semicolon or a
        ' single quote without breaking the script.
        SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" & SelectRow1.ClientID & "','" & AddVariable.ClientID & "','" & RemoveVariable.ClientID & "', '" & Me.RecordUniqueId & ";" & referingValue & "');"
        
    End Sub

    Public Overridable Sub SetName()
        ' The stored name is HTML-encoded because a Literal writes its text unescaped.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.NameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseDepartmentsTable.Name)
          formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
          Me.Name.Text = formattedValue
        Else
            
            Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue) 
        End If

        ' Ensure that we have something to display in the column when rendering a control
        If Me.Name.Text Is Nothing _
                OrElse Me.Name.Text.Trim = "" Then
            ' A non-breaking space keeps an empty cell from collapsing when the table renders.
            Me.Name.Text = "&nbsp;"
        End If
    
    End Sub
    
    Public Overridable Sub SetPhoto1()
        ' Without a stored photo, the image is hidden and no rollover handlers are attached.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then

            Me.Photo1.Attributes.Add("onclick", "gPersist=true;")
            Me.Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")

            Dim altTextString As String = System.Web.HttpUtility.HtmlEncode(BaseDepartmentsTable.Photo.Name)
            ' for emails alt text is set to %ISD_DEFAULT% so that it gets set to the default image text
            If Not (System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%")) Then
                altTextString = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
            End If


            ' The popup opens after a 500 ms hover delay. Table name, record id and field name are
            ' encrypted before they reach the client, and the id is URL-encoded before encryption.
            Me.Photo1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" + Me.Page.Encrypt("Departments", True) + "\"", \""" + Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) + "\"", \""" + Me.Page.Encrypt("Photo", True) + "\"", \""" + NetUtils.EncodeStringForHtmlDisplay(altTextString.Substring(0, altTextString.Length)) + "\"", \""" + Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") + "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")

            Me.Photo1.ImageUrl = Me.DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Me.Page.Encrypt("Departments", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)


          
            Me.Photo1.Visible = True
        Else
            Me.Photo1.Visible = False
          
    
        End If

    End Sub
    
    Public Overridable Sub SetNameLabel()
    
    
        ' Localize the column heading
    

    End Sub
   
    ' Evaluate expressions wrapped with '<%=' and '%>', and check if the formula can be evaluated as a predefined variable.
    ' If the variablesOnly parameter is True, any formula should strictly return a pre-defined variable only.
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                          ByVal format As String, _
                                          ByVal variables As IDictionary(Of String, Object), _
                                          ByVal includeDS As Boolean, _
                                          ByVal e As FormulaEvaluator) As String


        Dim result As Object
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        ' Variables are cleared because a caller may pass the same evaluator to several calls.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me

        result = e.Evaluate(formula)
        ' A formula that yields Nothing displays as an empty string, never as "Nothing".
        If result Is Nothing Then
            Return ""
        End If

        ' Format is applied only when the formula does not already call Format(. For example,
        ' "Format(x, 'c')" with a format given returns the evaluated text unchanged. An empty
        ' formula with a format does get formatted.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtils.Format(result, format)
        Else
            Return result.ToString
        End If

    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                          ByVal format As String, _
                                          ByVal variables As IDictionary(Of String, Object), _
                                          ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                          ByVal format As String, _
                                          ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                          ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                          ByVal variables As IDictionary(Of String, Object), _
                                          ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                          ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function


    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

    End Function

    
    Public Overridable Sub RegisterPostback()
    
    End Sub

    ''' <summary>
    ''' Runs when the enclosing page saves with this row's checkbox in use.
    ''' </summary>
    Public Overridable Sub SaveData()
        'To be overridden in the inherited class.
        'This is called when the checkbox on a row is checked in the child table then the parent page is saved. 
        'Ie  SaveMethod of Page is called which inturn calls this Function
    
        ' Load Record based on the Request Url.
        ' It uses the RecordUniqueId specified in the Url.
        Me.LoadData()
        ' Validates that data meets all business rules.  To customize validation, override the Validate function.
        Me.Validate()
        ' Reads data from user interface controls (UI) into the DataSource object.
        Me.GetUIData()

        ' Save runs, and the parent table is flagged for reload, only when a value actually
        ' differs from the database.
        If Me.DataSource.IsAnyValueChanged Then
            ' Saves the values into the database only
            ' if any values in the record are different from
            ' the values in the database.
            Me.DataSource.Save()
            CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True ' So that the table is reloaded from database
            CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True   ' So that the page header controls will be banged as well.
        End If
        ' The row flags are set even when nothing was saved, so PreRender reloads the row even on
        ' a page refresh.
        Me.DataChanged = True
        Me.ResetData = True
		
        
    End Sub


    Public Overridable Sub GetUIData()
            
            
            
            
            Me.GetName() ' Name
               
            
    End Sub
    
    
    Public Overridable Sub GetName()
        
    End Sub
  
  
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
    
        Return Nothing
        
    End Function
  
  
    ' If there are any Validation errors, this can be overridden in the LineItemControlRow
    ' class or used in the LineItemControl.ascx.vb class to handle any other use cases.
    Public Overridable Sub Validate()
    
        
    End Sub

    Public Overridable Sub Delete()
    
        ' A new record has no stored row, so there is nothing to delete.
        If Me.IsNewRecord Then
          
            Return
        End If

        ' RecordUniqueId must hold the XML key written by DataBind. Any other text fails to parse.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
      
        BaseDepartmentsTable.DeleteRecord(pkValue)      
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True ' So that the table is reloaded from database
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True   ' So that the page header controls will be banged as well.
        
    End Sub



    Protected Overridable Sub Control_PreRender(Byval sender as Object, Byval e as System.EventArgs) _
                                    Handles MyBase.PreRender
        ' PreRender event is raised just before the page is being displayed
        Try
              
          
            
         ' The transaction covers LoadData and DataBind. The Finally block ends it even when the
         ' early Return below is taken.
         DbUtils.StartTransaction
      
      
         Me.RegisterPostback() 
  
       
            ' After an error the reload is skipped, so the user's input stays on screen. A refresh
            ' with no data change also skips it, to avoid rebinding.
            If Me.Page.ErrorOnPage OrElse (Me.Page.IsPageRefresh AndAlso Not Me.DataChanged AndAlso Not Me.ResetData) Then
                Return
            End If
        
            
            Me.LoadData()
            Me.DataBind()
        
        Catch ex As Exception
     
            ' Report the error message to the end user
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
    


   
   
   
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        ' A missing or blank entry leaves the current value. The text parsed is the "True" or
        ' "False" written by SaveViewState.
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
            IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
    
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            CheckSum = myCheckSum
        End If
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
        ' Stored as text so that LoadViewState can parse it back with Boolean.Parse.
        ViewState("IsNewRecord") = IsNewRecord.ToString()
    
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function
    
  
    Protected Overridable Sub SelectRow1_CheckedChanged(ByVal sender as Object, ByVal args as EventArgs) 
        ' One session key is shared by all rows. Any row's change sets it, and a repeat Add
        ' overwrites the value instead of adding a second entry.
        System.Web.HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
    End Sub
    
    
    Private _PreviousUIData As System.Collections.Hashtable = New Hashtable()
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
     End Property

#End Region
  
#Region "Helper Properties"
  
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseDepartmentsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseDepartmentsTableControlRow_Rec") = value
        End Set
    End Property
    
    ''' <summary>
    ''' A typed view over the base class's _DataSource field, not a separate store.
    ''' </summary>
    Public Shadows Property DataSource() As DepartmentsRecord
        Get
            Return CType(Me._DataSource, DepartmentsRecord)
        End Get
        Set(ByVal value As DepartmentsRecord)
            Me._DataSource = value
        End Set
    End Property
    
    Private _checkSum As String

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = Value
        End Set
    End Property
    
    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
         Set(ByVal value As Integer)
             Me._TotalPages = Value
         End Set
    End Property
    
  
    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
         Set(ByVal value As Integer)
             Me._PageIndex = Value
         End Set
    End Property
    
  
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
         Set(ByVal value As Boolean)
             Me._DisplayLastPage = Value
         End Set
    End Property
    
#End Region    


#Region "Helper Properties"
   
    ''' <summary>
    ''' Each access searches the control tree again. The result is Nothing when no control with that
    ''' id exists.
    ''' </summary>
    Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "Name"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "NameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "Photo1"), System.Web.UI.WebControls.Image)
        End Get
    End Property
    
    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
    End Property
    


#End Region

  
#Region "Overridden Methods"
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As DepartmentsRecord = Nothing
        Try
            ' Errors from GetRecord are swallowed. A URL without "{" can still be evaluated with
            ' no record.
            rec = Me.GetRecord()
        Catch
        End Try
        If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As DepartmentsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' With includeSession False, the False is passed to the five-argument overload.
        If (includeSession) Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
    ''' <summary>
    ''' Order of lookup: in-memory record first, then a database reload by id, otherwise an
    ''' exception. An empty id is not Nothing, so it still reaches the database lookup.
    ''' </summary>
    Public Overridable Function GetRecord() As DepartmentsRecord
         
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        
        If Me.RecordUniqueId IsNot Nothing Then
            Return BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        ' Localization.
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function
#End Region

#Region "Page Object"
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

End Class

End Namespace
