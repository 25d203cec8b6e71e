#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region

  
Namespace Controls.Show_Departments

#Region "Section 1: Do not modify this section."

''' <summary>
''' The generated superclass for the <see cref="PositionsTableControlRow"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="PositionsTableControlRow"></see> class.
''' </remarks>
''' <seealso cref="PositionsTableControlRow"/>
Public Class BasePositionsTableControlRow
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: There are no user accessible fields."

#End Region

#Region "Section 3: There are no public fields."

#End Region

#Region "Section 4: There are no user accessible properties."


#End Region

#Region "Section 4.1: There are no properties for the primary key."

#End Region

#Region "Section 5: Methods."

    ''' <summary>
    ''' Event handler for EvaluateFormulaDelegate
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
   
    ''' <Summary>
    ''' Event handler for Init event
    ''' </Summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      
    End Sub
    
     ''' <Summary>
    ''' Event handler for the Load event
    ''' </Summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      
        ' Handlers added with AddHandler are not kept between requests, so this runs on every
        ' Load. Load comes before postback change events are raised, so the handler is in place
        ' when CheckedChanged fires.
        AddHandler Me.SelectRow1.CheckedChanged, AddressOf SelectRow1_CheckedChanged
      
    End Sub
    
    
    Public Overridable Sub LoadData()
      ' Read data from database. Screen will be populated with this data in DataBind()
      ' Typically, population of UI data is done in terms of business objects.
      If Not (Me.RecordUniqueId Is Nothing) _
              AndAlso Not (Me.RecordUniqueId.Trim = "") Then
        Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
      Else
        Me.DataSource = New PositionsRecord()
      End If
    End Sub

    ''' <summary>
    ''' The DataBind method for the row.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' In Windows-based programs, the data in each form is bound to the form's controls when
    ''' the form is loaded, using member variables for storage. Similarly, a row in the web-based
    ''' program contains various HTML input controls which have to be initialized with data
    ''' from the database. Each row has a member variable that holds a reference to the specific
    ''' Record instance belonging to the row.
    ''' </para>
    ''' </remarks>
    ''' <seealso cref="LoadData"/>
    Overrides Public Sub DataBind()
      MyBase.DataBind()
    
      ' The clear runs on every bind, so values held in Session for these controls are dropped and
      ' the DataSource values are shown instead.
      Me.ClearControlsFromSession()
      
      'Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        ' With no DataSource, the method returns before IsNewRecord and RecordUniqueId are
        ' touched, so both keep their earlier values.
        Return
      End If
      
      'For each field, check to see if a value is specified.  If a value is specified,
      '  then format the value for display.  If no value is specified, then set a default 
      '  value (either empty or the default value according to the control type).
      
      ' Format the image url.
      Me.SetPhoto1()
        
      ' Format the field which contains a long value to be displayed
      Me.SetTitle1()
        
      Me.SetTitleLabel()
      ' A row counts as new unless its record has been created in the store. RecordUniqueId is
      ' refreshed only for created records.
      Me.IsNewRecord = True
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
    
        If Not Me.DataSource.GetID Is Nothing Then
          ' The key is stored in its XML form. Delete turns it back into a key with
          ' KeyValue.XmlToKey, so the two forms must stay in step.
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
      End If
      ' If any of the controls contains a value in the Session, re-populate the control with that value.
      Dim isAnyPrepopulatedColumnMissing As Boolean = False
      
      '  Register rows to be selected when filter change is made when no rows are selected in a Hidden Masters.
      Me.RegisterRowForHiddenVariableSelection()
    
    End Sub
    
    ''' <summary>
    ''' Method to register rows to be selected when change is made to TableFilter control which 
    ''' has a Hidden-MasterTables variable set when no rows have been selected by the user.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' This method checks the collections in the Session to determine the Dependent Filter controls
    ''' and then sets the Hidden variables in these controls with the value of the column 
    ''' used in the dependent-filter relationship.
    ''' </para>
    ''' </remarks>
    Public Overridable Sub RegisterRowForHiddenVariableSelection()
      ' Track Filter to register records to be selected when there are changes in filters
      ' in situations when no rows are selected.
      
      Dim currentPageControl As DepartmentsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "DepartmentsRecordControl"), DepartmentsRecordControl)
      Dim strSessionString As String = ""
      ' The department key stays empty unless a DepartmentsRecordControl is on the page and its
      ' record has been created.
      If Not IsNothing(currentPageControl) AndAlso Not IsNothing(currentPageControl.GetRecord()) AndAlso currentPageControl.GetRecord().IsCreated Then
        strSessionString = currentPageControl.GetRecord().GetID.ToXmlString()
        
      End If
      
      'Next locate the filter according to the relationship specified
      Dim parentTC As PositionsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl)
      ' This requires the row to sit inside a PositionsTableControl that contains both hidden
      ' inputs. If either is absent, reading ClientID below throws.
      Dim hiddenVarMM As System.Web.UI.HtmlControls.HtmlInputHidden = CType(parentTC.FindControl("_AddValuesPositionsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
      Dim hiddenVarsMMR As System.Web.UI.HtmlControls.HtmlInputHidden = CType(parentTC.FindControl("_RemoveValuesPositionsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
      ' The script receives the row key and the department key joined by a semicolon, for example
      ' "rowKey;deptKey". When no created department record exists, it receives "rowKey;".
      Me.SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" & Me.SelectRow1.ClientID & "','" & hiddenVarMM.ClientID & "','" & hiddenVarsMMR.ClientID & "', '" & Me.RecordUniqueId & ";" & strSessionString & "');"
    
    End Sub


    ''' <summary>
    ''' 'Format the image url.
    ''' </summary>
    Public Overridable Sub SetPhoto1()
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
    
        ' These attributes are added only for rows that have a photo value.
        Me.Photo1.Attributes.Add("onclick", "gPersist=true;")
        Me.Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
        Dim thisFileName As String = System.Web.HttpUtility.HtmlEncode(Business.BasePositionsTable.Photo.Name)
        If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
          thisFileName = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
        End If
        ' The record key here is GetID().ToString(), URL-encoded and then encrypted, while the
        ' thumbnail URL below uses ToXmlString(). The popup and the thumbnail therefore carry
        ' different key forms, and changing one does not change the other.
        Me.Photo1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Positions", True) & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()), True) & "\"", \""" & Me.Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(thisFileName.Substring(0, thisFileName.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
        Me.Photo1.ImageUrl = Me.DataSource.FormatImageUrl(Business.BasePositionsTable.Photo, Me.Page.Encrypt("Positions", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)
        Me.Photo1.Visible = True
      Else
        ' Rows without a photo get neither the image nor any of the popup handlers.
        Me.Photo1.Visible = False
      End If
    End Sub


    ''' <summary>
    ''' Format the field which contains a long value to be displayed
    ''' </summary>
    Public Overridable Sub SetTitle1()
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
    
        Dim formattedValue As String = Me.DataSource.Format(Business.BasePositionsTable.Title0)
        'Make sure the textual data is displayed in the html.
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        Me.Title1.Text = formattedValue
      Else
        ' When the record has no title value, the column default is formatted and shown.
        Me.Title1.Text = Business.BasePositionsTable.Title0.Format(Business.BasePositionsTable.Title0.DefaultValue)
      End If
      ' It is possible that the control is bound to a Session variable and hence its value can be set without
      ' having anything to do with the underlying DataSource. So, we can't rely only on the DataSource to determine if this
      ' control's value needs to be reset.
      If (Me.Title1.Text Is Nothing) OrElse Me.Title1.Text.Trim = "" Then
        ' This is written unencoded on purpose, so an empty title still renders a non-breaking
        ' space rather than nothing.
        Me.Title1.Text = "&nbsp;"
      End If
      
    End Sub

    Public Overridable Sub SetTitleLabel()
      
    End Sub
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                              ByVal format As String, _
                              ByVal variables As IDictionary(Of String, Object), _
                              ByVal includeDS As Boolean, _
                              ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If
      
      ' Initialize the FormulaEvaluator with variables defined.
      e.Variables.Clear()
      If Not variables Is Nothing Then
        For Each kvp As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If
      
      ' A null record falls back to this row's DataSource.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      e.CallingControl = Me
      Dim formattedValue As Object = e.Evaluate(formula)
      
      ' A null result becomes an empty string, never Nothing.
      If formattedValue Is Nothing Then
        Return ""
      End If
      ' The format is applied only when one is given and the formula does not already contain
      ' "Format(". For example, with format "n2" the formula "Format(Price, 'c')" is returned
      ' exactly as the evaluator produced it. An empty formula with format "n2" is formatted with
      ' "n2".
      If Not String.IsNullOrEmpty(format) _
              AndAlso (String.IsNullOrEmpty(formula) _
              OrElse formula.IndexOf("Format(") < 0) Then
        Return BaseFormulaUtils.Format(formattedValue, format)
      End If
      Return formattedValue.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads all end in the full method. They default includeDS to True and pass no
    ''' evaluator, so a new one is created.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                              ByVal format As String, _
                              ByVal variables As IDictionary(Of String, Object), _
                              ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                              ByVal format As String, _
                              ByVal variables As IDictionary(Of String, Object)) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                              ByVal format As String) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                              ByVal variables As IDictionary(Of String, Object), _
                              ByVal e As FormulaEvaluator) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    
     Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Sub RegisterPostback()
    End Sub
    
    ' Based on the action arguments, this function retrieves the corresponding  
    '   business object and populates fields of the object
    '   based on data input on the Panel. It then saves the business object.
    ' To get the data from the databse, it uses
    '    the primary key stored  in in the RecordUniqueId property
    '   during Load.
    Public Overridable Sub SaveData()
      ' Create new instance of business object and populate, depending
      '   upon whether it is a New record or Existing record.
      ' For an existing record, it first attempts to get the
      '	 record from the database.
      Me.LoadData()
      ' LoadData comes first so that values read from the screen are applied to a freshly loaded
      ' record, or to a new one when there is no key.
      Me.Validate()
      Me.GetUIData()
      ' The save runs, and the parent table is flagged, only when a value actually changed. The
      ' row itself is marked below in every case, so PreRender always reloads and rebinds it.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True
      End If
      Me.DataChanged = True
      Me.ResetData = True
    End Sub
    
    Public Overridable Sub GetUIData()
      Me.GetTitle1()
    End Sub

    Public Overridable Sub GetTitle1()
      
    End Sub

    
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      
      Dim whereClauseAdded As Boolean = False
      Dim filterAdded As Boolean = False
      
      Return Nothing
    End Function

    Public Overridable Sub Validate()
      ' This validation will apply to all other cases of Save
      ' where this method is called.
    End Sub
    
    ''' <summary>
    ''' Deletes current record.
    ''' </summary>
    ''' <remarks>Operates on the basis of RecordUniqueId</remarks>
    Public Overridable Sub Delete()
      ' A new record has nothing stored to delete. Its key may also not be in XML key form yet.
      If Me.IsNewRecord() Then
        Return
      End If
      Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
      Business.BasePositionsTable.DeleteRecord(pk)
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl).ResetData = True
    End Sub
#End Region
  
  
#Region "Section 6: Handlers for web server control events."
    ''' <summary>
    ''' Handler for the PreRender event
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' This event occurs just before rendering the web page. We will populate
    ''' the page with data at this point if the page has been marked for
    ''' refreshing, or the page is marked to be refreshed on any request
    ''' (PopulateOnAllLoads is set).
    ''' </para>
    ''' <para>
    ''' This event marks the end of page updating. All data operations should
    ''' be completed by this point. If you need to specify control properties
    ''' in an event or method that's called after this one, then you will need
    ''' to put the PopulateOnSubsequentPostBacks property to true so that the control
    ''' state is stored in ViewState.
    ''' </para>
    ''' </remarks>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
      
      Try
        ' The transaction opens before RegisterPostback and the reload. EndTransaction sits in
        ' Finally, so the transaction is closed even when loading or binding throws.
        DbUtils.StartTransaction
        Me.RegisterPostback()
        ' The row is reloaded only when the page has no error and a refresh, a data change or a
        ' reset was requested.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data if this is not the original post back
          ' or the DataChanged or the ResetData property was manually
          '  set to true in code or by one of the child objects.
          
          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        ' An exception here is not rethrown. Its message is shown as a script alert and the rest
        ' of the page still renders.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
      
    End Sub
#End Region
  
#Region "ViewState Handling for Web Controls"
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
      
      ' To control save controls to session, override this function in the user control.
      
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
      
      ' To clear control values from session, override this function in the user control.
      
    End Sub
    
    Protected Overrides Sub LoadViewState(savedState As Object)
      
      ' To load view state for the custom control, override this function in the user control.
      
      MyBase.LoadViewState(savedState)
      ' The values are stored as strings. A missing or blank entry leaves the current value, and
      ' any other value must parse as "True" or "False".
      Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
      If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim() <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
      End If
      Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
      If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim() <> "" Then
        Me.CheckSum = myCheckSum
      End If
      
    End Sub

    Protected Overrides Function SaveViewState() As Object
      
      ' To save view state for the custom control, override this function in the user control.
      
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      Me.ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState()
    End Function
    
    Protected Overridable Sub SelectRow1_CheckedChanged(sender As Object, args As EventArgs)
      ' Session.Add overwrites an existing entry, so repeated changes do not fail. The key is the
      ' same for every row, so it does not identify which row changed.
      HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
    End Sub
    
#End Region
  
#Region "Event handlers"
#End Region
  
  
#Region "Helper Properties"
    

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(Value As System.Collections.Hashtable)
        Me._PreviousUIData = Value
      End Set
    End Property
    Private _PreviousUIData As New System.Collections.Hashtable
    
#End Region

#Region "Base Class Implementations"

    Public Property RecordUniqueId() As String
      Get
        ' The key lives in ViewState, so it survives postbacks without reloading the record.
        Return CType(Me.ViewState("BasePositionsTableControlRow_Rec"), String)
      End Get
      Set(Value As String)
        Me.ViewState("BasePositionsTableControlRow_Rec") = Value
      End Set
    End Property
    
    'This top-level row will use this property to store the underlying data source.
    Public Property DataSource() As Business.PositionsRecord
      Get
        Return CType(Me._DataSource, Business.PositionsRecord)
      End Get
      Set
        Me._DataSource = value
      End Set
    End Property

    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set
        _checkSum = Value
      End Set
    End Property
    Private _checkSum As String
    
    Public Property TotalPages() As Integer
      Get
        Return _TotalPages
      End Get
      Set
        _TotalPages = Value
      End Set
    End Property
    Private _TotalPages As Integer
    
    Public Property PageIndex() As Integer
      Get
        Return _PageIndex
      End Get
      Set
        _PageIndex = value
      End Set
    End Property
    Private _PageIndex As Integer

    'Private boolean to determine if last tablecontrolrow page is shown.
    Public Property DisplayLastPage() As Boolean
      Get
        Return _DisplayLastPage
      End Get
      Set
        _DisplayLastPage = Value
      End Set
    End Property
    Private _DisplayLastPage As Boolean
                
#End Region

#Region "Convenience methods to get/set the values of fields"


    Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
      Get
        ' The control is searched for on every access and is not cached. The result is Nothing if
        ' the control is not found.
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

    ' Container Row (non web-control) fields
#End Region

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As Business.PositionsRecord = Nothing
      Try
        ' Any error while getting the record is ignored here. A null record is allowed only when
        ' the URL has no "{" expression to fill.
        rec = Me.GetRecord()
      Catch __ignored__ As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
       
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As Business.PositionsRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch __ignored__ As Exception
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
    
    Public Overridable Function GetRecord() As Business.PositionsRecord
      
      ' The bound DataSource is preferred. The store is read only when no DataSource is set, and
      ' an exception is thrown when neither a DataSource nor a key exists.
      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If
      If Not (Me.RecordUniqueId Is Nothing) Then
        Return BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function
    
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        ' This cast throws when the row is hosted on a page that does not derive from
        ' BaseApplicationPage.
        Return CType(MyBase.Page,BaseApplicationPage)
      End Get
    End Property
    
End Class

  
End Namespace
