#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

    
#End Region

  
Namespace Controls.Group_By_Departments_Table

#Region "Section 1: Do not modify this section."

Public Class BasePositionsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

#Region "Section 2: You may safely modify the code in this section. It will not be regenerated."

    Public Sub New()
      MyBase.New()
    End Sub

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      
            ' The handler is attached on each Load, because event wiring does not survive between
            ' requests.
            AddHandler Me.SelectRow1.CheckedChanged, AddressOf SelectRow1_CheckedChanged
      
        End Sub

        Public Overridable Sub LoadData()
      
            ' Load the data from the database
            If (RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "") Then
                ' A non-blank id loads the stored record. A missing, empty or whitespace-only id
                ' falls through and creates a new empty PositionsRecord.
                Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            ' ****** If code reaches this point, this is a new record. ********
            ' Create a new record.
            Me.DataSource = New PositionsRecord()
        
        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' in the database record. To do this, it calls the databinding methods of
            ' of each of the columns.
      
            ' Call the base class
            MyBase.DataBind()
      
            ' Session-held control values are cleared before the null check, so they are cleared
            ' even when there is no record to show.
            ClearControlsFromSession()

            If (Me.DataSource Is Nothing) Then
                Return
            End If
      
            ' Call the Set methods for each controls on the panel
            SetPhoto1()
            SetTitle1()
            SetTitleLabel()

            ' A row counts as new unless its record already exists in the database (IsCreated).
            Me.IsNewRecord = True

            ' Set the hidden IsNewRecord control
            If (Me.DataSource.IsCreated) Then
                Me.IsNewRecord = False
      
                ' Set the RecordUniqueId, which is an encoded string of the primary keys 
                ' of the DataSource object.  This value can be referenced as a URL parameter 
                ' passed to the page, or as a way of uniquely identifying this record within 
                ' this table.
                ' The RecordUniqueId also is persisted on the client side for newly created 
                ' records until the record has been saved to the database the first time.
                If (Not Me.DataSource.GetID() Is Nothing) Then
                    ' Delete turns this XML string back into a key with KeyValue.XmlToKey, so the
                    ' two formats must stay in step.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If

            End If

            Dim deferLoading As Boolean = False

            '  Register the row for any necessary hidden variables.
            Me.RegisterRowForHiddenVariableSelection()
        End Sub
    
        ''' <summary>
        ''' Called from DataBind on every bind, so the onclick script always reflects the current
        ''' RecordUniqueId.
        ''' </summary>
        Public Overridable Sub RegisterRowForHiddenVariableSelection()
            'Add values to the controls which will persist the RecordUniqueIds for this new row
            'for both add and remove values for MTM handler.
            'NOTE:  If we are not in edit mode or individual row edit mode, the Add/Remove values for Past Table Rows
            'may be affected if the JavaScript was rendered in a previous mode during an Ajax call.
            Dim parentControl As DepartmentsTableControlRow = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControlRow"), DepartmentsTableControlRow)
            Dim departmentPKAsString As String = ""

            ' The department key is used only when the parent row holds a record that already
            ' exists in the database. Otherwise it stays an empty string.
            If (Not IsNothing(parentControl)) AndAlso (Not IsNothing(parentControl.GetRecord())) AndAlso (parentControl.GetRecord().IsCreated()) Then            
                departmentPKAsString = parentControl.GetRecord().GetID().ToXmlString()
            End If

            Dim dataGridObject As PositionsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl)
            ' The enclosing PositionsTableControl must contain hidden inputs with exactly these
            ' two IDs, because their ClientIDs are written into the onclick script below.
            Dim _AddValuesPositionsTableControlControl As HTMLControls.HTMLInputHidden = DirectCast(dataGridObject.FindControl("_AddValuesPositionsTableControl"), HTMLControls.HTMLInputHidden)
            Dim _RemoveValuesPositionsTableControlControl As HTMLControls.HTMLInputHidden = DirectCast(dataGridObject.FindControl("_RemoveValuesPositionsTableControl"), HTMLControls.HTMLInputHidden)

            ' The checkbox click passes this row's key and the parent department's key joined by
            ' ";" to the client script, which records the pair in the grid's add or remove hidden
            ' field. RecordUniqueId must already be set, so this runs at the end of DataBind. If
            ' the department is not yet saved, the pair ends in ";" with nothing after it.
            Me.SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" & Me.SelectRow1.ClientID & "','" & _AddValuesPositionsTableControlControl.ClientID & "','" & _RemoveValuesPositionsTableControlControl.ClientID & "', '" & Me.RecordUniqueId & ";" & departmentPKAsString & "');"
        End Sub

        Public Overridable Sub SetPhoto1()
      
            ' With no photo value, the image is hidden, so no hover script or URL is built.
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PhotoSpecified Then
      
                Me.Photo1.Attributes.Add("onclick", "gPersist=true;")
                Me.Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                Dim Photo1_text As String = System.Web.HttpUtility.HtmlEncode(BasePositionsTable.Photo.Name)
                If (Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%")) Then
                    Photo1_text = System.Web.HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
                End If
                ' The table name, record key and column name are encrypted before going into the
                ' page script. The key is URL-encoded before encryption.
                Me.Photo1.Attributes.Add("onmouseover",  "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Positions", True) & "\"", \""" & Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString), True) & "\"", \""" & Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(Photo1_text.Substring(0, Photo1_text.Length ))& "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
        
                ' The image URL carries the same encrypted table, column and key values as the
                ' hover popup.
                Me.Photo1.ImageUrl = Me.DataSource.FormatImageUrl(BasePositionsTable.Photo, Page.Encrypt("Positions", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
                Me.Photo1.Visible = True
            Else
                Me.Photo1.Visible = False
            End If
      
        End Sub

        Public Overridable Sub SetTitle1()
      
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.Title0Specified Then
      
        
                Dim formattedValue As String = Me.DataSource.Format(BasePositionsTable.Title0)
                ' Title1 is a Literal, which writes its text into the page as is, so the value is
                ' HTML-encoded here.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Title1.Text = formattedValue
            Else
                Me.Title1.Text = BasePositionsTable.Title0.Format(BasePositionsTable.Title0.DefaultValue)
            End If
      
            ' To prevent rendering problems in Netscape 4.7, make sure the control contains at least a space character.
            If (Me.Title1.Text Is Nothing OrElse Me.Title1.Text.Trim() = "") Then
                ' This works only because a Literal renders "&nbsp;" raw and does not encode it.
                Me.Title1.Text = "&nbsp;"
            End If
        End Sub
    
        Public Overridable Sub SetTitleLabel()
             
        End Sub
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      
        If (e Is Nothing) Then
            e = New FormulaEvaluator()
        End If
        
        ' Variables are cleared first, so a reused evaluator carries nothing over from an earlier
        ' call.
        e.Variables.Clear()

        If (Not variables Is Nothing) Then
            Dim pair As KeyValuePair(Of String, Object)
            For Each pair In variables
                e.Variables.Add(pair.Key, pair.Value)
            Next
        End If
      
        If (dataSourceForEvaluate Is Nothing) Then
            ' With no record supplied, the formula runs against a clone of this row's record. In
            ' that case DataSource must not be Nothing.
            e.DataSource = CType(Me.DataSource.Clone, BaseClasses.Data.BaseRecord)
        Else
            e.DataSource = dataSourceForEvaluate
        End If
   
        e.CallingControl = Me
        
        Dim evalData As Object = e.Evaluate(formula)
        If (evalData Is Nothing) Then
            ' A formula that evaluates to Nothing yields an empty string, and no format is
            ' applied.
            Return ""
        ElseIf (Not String.IsNullOrEmpty(format)) Then
            ' The format is applied only when the formula does not call Format( itself. For
            ' example, "Format(Salary, ...)" is returned as evaluated, while "Salary" with a
            ' format gets formatted here.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(evalData, format)
            End If
        End If
        Return evalData.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing )
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing )
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing , True, Nothing )
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing , variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing , Nothing , True, Nothing )
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing , Nothing , Nothing, includeDS, Nothing )
    End Function

    ''' <summary>
    ''' Every overload forwards to the six-argument version, defaulting includeDS to True and the
    ''' other arguments to Nothing.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing , Nothing , Nothing , True, Nothing )
    End Function

        Public Overridable Sub RegisterPostback()
             
        End Sub

        ''' <summary>
        ''' The order matters. The record is reloaded first, then validated, then filled from the
        ''' UI. This way GetUIData writes into the current record rather than a stale one.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' The SaveData method sets the user interface into the data object. To do
            ' so, it calls the Get methods for each user control.
            ' SaveData also executes the Validate method for each user control.

            ' SaveData makes sure it has the most current data.
            LoadData()
      
            Me.Validate()
      
            Me.GetUIData()
      
                  ' Save the record to the database
                  If (Me.DataSource.IsAnyValueChanged) Then                                       
                                ' Save runs only when a value changed. Only then is the parent
                                ' grid told to reload and reset its offset. The row's own flags
                                ' are set either way.
                                Me.DataSource.Save() 
                        Dim parentCC As PositionsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl" ), PositionsTableControl)
                        ' Set the DataChanged property on the parent container so that the next time
                        ' it is loaded, it will reload its data.
                        parentCC.DataChanged = True
                        ' Also, since the data changed, set the ResetData flag on the parent container 
                        ' so that the offset gets reset.
                        parentCC.ResetData = True
                  End If
                  
      
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            GetTitle1()
        End Sub
    
        Public Overridable Sub GetTitle1()
      
        End Sub

        ''' <summary>
        ''' The where clause is always Nothing, and no query condition is built.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

            ' CreateWhereClause should only be called by Ajax controls that
            ' support queries.
    
            ' This CreateWhereClause is used for loading a record.
            Dim requiresORLogic As Boolean = False
            Dim joinTables As Boolean = False
            Dim whereClause As BaseClasses.Data.WhereClause = Nothing
            ' Return the where clause
            Return whereClause

        End Function
    
        Public Overridable Sub Validate()
             
        End Sub

        ''' <summary>
        ''' An unsaved row has nothing to delete. A saved row's key is decoded from RecordUniqueId,
        ''' and the parent grid is flagged to reload.
        ''' </summary>
        Public Overridable Sub Delete()

            ' If this record is not yet in the database, just return
            If Me.IsNewRecord = True Then
                Return
            End If

            Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

            BasePositionsTable.DeleteRecord(pkValue)

            ' Set DataChanged True and ResetData True on the parent table so when it rebinds, it does everything correctly.
            Dim parentCC As PositionsTableControl = DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl" ), PositionsTableControl)
            parentCC.DataChanged = True
            parentCC.ResetData = True
    
        End Sub

    ''' <summary>
    ''' LoadData and DataBind run inside one database transaction.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      
        Try
            BaseClasses.Utils.DbUtils.StartTransaction
            Me.RegisterPostback()

            ' Rebinding is skipped when the page has an error, so the values the user posted stay
            ' on screen. Otherwise the row reloads on refresh or after any change flag is set.
            If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                ' Reload the data if:
                ' Someone has clicked the Refresh button 
                ' or a change to the record has been saved to the database
                ' or DataChanged was explicitly set to true (happens, for example, after Delete, New, or Copy).)
        
                Me.LoadData()
                Me.DataBind()
            End If
        
        Catch ex As Exception
        ' Exceptions are not rethrown. They are shown to the user as a script alert, and the
        ' transaction is still ended in Finally.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        
        Finally
          BaseClasses.Utils.DbUtils.EndTransaction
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
      
      ' IsNewRecord round-trips as "True" or "False" from Boolean.ToString, which Boolean.Parse
      ' reads back. A missing or blank value leaves the current flag unchanged.
      Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
      If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If

      Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
      If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
          Me.CheckSum = myCheckSum
      End If


    End Sub
    
    Protected Overrides Function SaveViewState() As Object
      
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      
      ViewState("CheckSum") = Me.CheckSum
      
      Return MyBase.SaveViewState()
    End Function

    Protected Overridable Sub SelectRow1_CheckedChanged(sender As Object, args As EventArgs)
        ' Session.Add replaces any earlier value under this key, so repeated checks leave a single
        ' "True" entry. Nothing here removes it.
        System.Web.HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
    End Sub

    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        Me._PreviousUIData = value
      End Set
    End Property
  Private _PreviousUIData As Hashtable = New Hashtable

    Public Property RecordUniqueId() As String
    Get
      ' Kept in ViewState so the record key survives postbacks between binding and saving or
      ' deleting.
      Return CType(Me.ViewState("BasePositionsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
      Me.ViewState("BasePositionsTableControlRow_Rec") = value
    End Set
  End Property

      Public Property DataSource() As JobApplicationSystem.Business.PositionsRecord
          Get
              Return CType(Me._DataSource, JobApplicationSystem.Business.PositionsRecord)
          End Get
          Set(ByVal value As JobApplicationSystem.Business.PositionsRecord)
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
    Private _checkSum As String

    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(Value As Integer)
        Me._TotalPages = Value
      End Set
    End Property
  Private _TotalPages As Integer
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(Value As Integer)
        Me._PageIndex = Value
      End Set
    End Property
  Private _PageIndex As Integer
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(Value As Boolean)
        Me._DisplayLastPage = Value
      End Set
    End Property
  Private _DisplayLastPage As Boolean

  Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
    Get
      ' Looked up recursively on every access. If no control with this ID exists, the result is
      ' Nothing.
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), System.Web.UI.WebControls.Image)
    End Get
  End Property
  
  Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
    End Get
  End Property
  
  Public ReadOnly Property Title1() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.Literal)
    End Get
  End Property
  
  Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property


  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function

  Public Overrides Function EvaluateExpressions( url As String,  arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As PositionsRecord = Nothing

    Try
      rec = Me.GetRecord
    Catch
    End Try
    ' A failed record lookup is ignored unless the URL contains a "{" expression that needs the
    ' record. In that case a resource-based error is thrown.
    If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
      ' Can't load the record, so no expression can be evaluated.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function 

  Public Overrides Function EvaluateExpressions( url As String,  arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Dim rec As PositionsRecord = Nothing

    Try
      rec = Me.GetRecord
    Catch
    End Try
    If (rec Is Nothing AndAlso url.IndexOf("{") >= 0) Then
      ' Can't load the record, so no expression can be evaluated.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    ' When includeSession is False, the record overload is called with an extra False argument.
    If includeSession
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function 

  ''' <summary>
  ''' The bound record is preferred. Next, the record is fetched by RecordUniqueId. With neither
  ''' available, an exception is thrown.
  ''' </summary>
  Public Overridable Function GetRecord() As PositionsRecord

    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If
    
    
    If Me.RecordUniqueId IsNot Nothing Then
      Return BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
    End If
    
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

  End Function
    
  Public Overloads ReadOnly Property Page() As BaseApplicationPage
    Get
      ' The page must derive from BaseApplicationPage, or this cast throws.
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property
    
#End Region

  
End Class

End Namespace
