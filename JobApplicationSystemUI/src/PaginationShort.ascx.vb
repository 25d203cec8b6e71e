#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
  
''' <summary>
''' A pager control finds its child controls by fixed IDs and exposes them through IPaginationShort:
''' the current-page box, the first, previous, next and last buttons, the page-size button and the
''' total-pages label. Each public or overriding member hands off to a matching *_Base method, which
''' does the work. On Init it clears the stored control settings and marks geolocation as disabled
''' in the session. On Load it binds data inside a transaction, but only on the first request or on
''' two named postback targets. Before rendering it keeps the page-size dropdown in step with the
''' page-size textbox. It also evaluates formulas and serves two web methods that return popup
''' content.
''' </summary>
Public Class PaginationShort
  Inherits BaseApplicationUserControl
  Implements IPaginationShort


#Region "Declarations"

  ''' <summary>
  ''' Delegate bound to the private five-argument EvaluateFormula, so data-source code can evaluate
  ''' formulas with this control as the calling control.
  ''' </summary>
  Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
  
#End Region
  
#Region "Event Handlers"


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Public Sub LoadData()
    ' Customers may override this method to provide custom data initialization code
    ' You may also add code to perform additional custom tasks.
    Me.LoadData_Base
  End Sub

  
 
  
  
  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' Every other EvaluateFormula overload ends up here, so changing this routing changes formula
    ' results for the whole control.
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  End Function


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    ' Wired to this control's Init event, so session settings are cleared before Load or PreRender
    ' run.
    Page_InitializeEventHandlers_Base(sender, e)
  End Sub


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Protected Overrides Sub SaveControlsToSession()
    SaveControlsToSession_Base()
  End Sub


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Protected Overrides Sub ClearControlsFromSession()
    ClearControlsFromSession_Base()
  End Sub


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    LoadViewState_Base(savedState)
  End Sub


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Protected Overrides Function SaveViewState() As Object
    Return SaveViewState_Base()
  End Function


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    Page_PreRender_Base(sender, e)
  End Sub

   
  ''' <summary>
  ''' The page size comes from the dropdown first, then the textbox, and is 1 if neither control
  ''' exists; see GetCurrentPageSize_Base.
  ''' </summary>
  Public Function GetCurrentPageSize() As Integer
    Return GetCurrentPageSize_Base()
  End Function


  ' To customize, override this method in UserControls/PaginationShort.ascx.vb
  Public Overrides Sub SetControl(ByVal control As String)
    SetControl_Base(control)
  End Sub


  ''' <summary>
  ''' The base pre-render handling runs before Base_RegisterPostback, keeping the base work first.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    MyBase.BasePage_PreRender(sender, e)
    Me.Base_RegisterPostback()
  End Sub
  ''' <summary>
  ''' Callable from client script as a page web method; it returns the popup data array built by
  ''' GetRecordFieldValue_Base.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function


  ''' <summary>
  ''' Client-callable counterpart that returns an image tag instead of a field's text.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As System.Int32, ByVal popupWindowWidth As System.Int32, ByVal popupWindowScrollBar As Boolean) As Object()
    Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function

#End Region
  
#Region "Helper Functions"

  
  'The following are included for backwards compatibility only.
  'Their usage is not recommended.  Please use standard .NET 
  'event handles created in the page class module.

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The clear must come before the geolocation value is written, so that value is not lost in
    ' the same request.
    Me.ClearControlsFromSession()
    'turn off the geo location
    HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    
    
  End Sub

  
  
  Private Sub Base_RegisterPostback()
    
  End Sub

  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' On a postback, data is loaded only when __EVENTTARGET is ChildWindowPostBack or
    ' isd_geo_location. Any other postback returns early, so controls keep their posted state
    ' instead of being rebound.
    If Me.IsPostBack Then
      If Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
            Return
      End If
    End If
    
   
    ' Reached on every first request and on the two named postback targets.
    Me.LoadData()
  End Sub

   Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
                                        ByVal columnName As String, ByVal fieldName As String, ByVal title As String,  _
                                        ByVal closeBtnText As String, ByVal persist As Boolean, _
                                        ByVal popupWindowHeight As Int32, ByVal popupWindowWidth As Int32, _
                                        ByVal popupWindowScrollBar As Boolean) As Object()
      ' The client may send recordID URL-encoded, so it is decoded first; Nothing is passed
      ' through unchanged.
      If Not IsNothing(recordID) Then
        recordID = HttpUtility.UrlDecode(recordID)
      End If
      Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
      ' The raw field text is encoded for HTML display before it leaves the server.
      fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)
      
      ' The element order is fixed, and the client must read it positionally: title, close text,
      ' value, persist, then width before height, which is the reverse of the parameter order,
      ' then scrollbar.
      Return New Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function
    
   Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
                                        ByVal columnName As String, ByVal title As String,  _
                                        ByVal closeBtnText As String, ByVal persist As Boolean, _
                                        ByVal popupWindowHeight As Int32, ByVal popupWindowWidth As Int32, _
                                        ByVal popupWindowScrollBar As Boolean) As Object()
      
      ' The alt text and the whole ExportFieldValue.aspx URL, with its Table, Field and Record
      ' query values, are HTML-attribute-encoded into a single IMG tag.
      Dim imageTagData As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ " + "src =""" + HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" + tableName + "&Field=" + columnName + "&Record=" + recordID) + """/>"
      
      ' Same layout as GetRecordFieldValue_Base, with the tag in the value slot and an eighth
      ' element set to Nothing.
      Return New Object() {title, closeBtnText, imageTagData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function
  
  
  
  ''' <summary>
  ''' The control name is accepted and ignored here.
  ''' </summary>
  Public Sub SetControl_Base(ByVal control As String)
        
      End Sub

  ''' <summary>
  ''' Only the base save runs, and it records the processing-step settings.
  ''' </summary>
  Protected Sub SaveControlsToSession_Base()

    ' Call the Base method to Save the settings of processing steps (Show, Hide, Enable, Disable, ReadOnly)
    ' Please do not delete the following line.
    MyBase.SaveControlsToSession()

    
  End Sub

  ''' <summary>
  ''' The base clear removes settings left from the prior request; Page_InitializeEventHandlers_Base
  ''' depends on it.
  ''' </summary>
  Protected Sub ClearControlsFromSession_Base()
  
      
      
    ' Call the Base method to clear the settings from the prior Page Request
    ' Please do not delete the following line.
    MyBase.ClearControlsFromSession()

    
  End Sub

  Protected Sub LoadViewState_Base(ByVal savedState As Object)
    ' Load view state for this page
    ' Read http://msdn.microsoft.com/en-us/library/ms972976.aspx for more details



    ' Call the Base method to load the settings of processing steps (Show, Hide, Enable, Disable, ReadOnly)
    ' Please do not delete the following line.
    MyBase.LoadViewState(savedState)
  End Sub

  Protected Function SaveViewState_Base() As Object
    ' Read http://msdn.microsoft.com/en-us/library/ms972976.aspx for more details


    
    ' Call the Base method to load the settings of processing steps (Show, Hide, Enable, Disable, ReadOnly)
    ' Please do not delete the following line.
    Return MyBase.SaveViewState()
  End Function

  ''' <summary>
  ''' Makes sure the dropdown shows whatever page size the textbox holds, adding that size as an
  ''' item if it is missing.
  ''' </summary>
  Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Called before render
    Dim dropdown As DropDownList
    dropdown = CType(MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), DropDownList)
    Dim PageSizeTB As TextBox = CType(MiscUtils.FindControlRecursively(Me, "_PageSize"), TextBox)
    ' Nothing is done if either control is absent or the textbox is empty.
    If IsNothing(dropdown) Then Exit Sub
    If IsNothing(PageSizeTB) Then Exit Sub
    If PageSizeTB.Text = "" Then Exit Sub

    ' An item is inserted only when no item's text matches exactly, so repeated PreRenders never
    ' add duplicates.
    If IsNothing(dropdown.Items.FindByText(PageSizeTB.Text)) Then
      Dim ind As Integer = 0
      For Each li As ListItem In dropdown.Items
        ' Items are taken as ordered by length, then by text. For same-length digit strings, text
        ' order matches numeric order. The scan stops at the first item that is longer, or equally
        ' long and greater. Example: items 5, 10, 25, 50 and text "30" give ind 1, 2, 3, then stop
        ' at "50", producing 5, 10, 25, 30, 50.
        If li.Value > PageSizeTB.Text AndAlso li.Value.Length = PageSizeTB.Text.Length Then Exit For
        If li.Value.Length > PageSizeTB.Text.Length Then Exit For

        ind += 1
      Next
      dropdown.Items.Insert(ind, PageSizeTB.Text)
    End If
    ' Setting Text selects the item whose value equals the textbox text, whether it already
    ' existed or was just inserted.
    dropdown.Text = PageSizeTB.Text
  End Sub

  ''' <summary>
  ''' The dropdown wins over the textbox. Int32.Parse throws if the chosen value is not an integer,
  ''' and 1 is returned when neither control is found.
  ''' </summary>
  Public Function GetCurrentPageSize_Base() As Integer
    Dim dropdown As DropDownList
    dropdown = CType(MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), DropDownList)
    Dim PageSizeTB As TextBox = CType(MiscUtils.FindControlRecursively(Me, "_PageSize"), TextBox)
    If Not dropdown Is Nothing Then
      Return Int32.Parse(dropdown.SelectedValue)
    ElseIf Not PageSizeTB Is Nothing Then
      Return Int32.Parse(PageSizeTB.Text)
    End If
    'Default value
    Return 1
  End Function

  Public Sub LoadData_Base()
    
    Try
      ' Starts a transaction under the same condition Page_Load uses to call LoadData.
      If Not Me.IsPostBack OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
          Call DbUtils.StartTransaction
      End If
     
      ' Binds this control and all its children within that transaction.
      Me.DataBind()
   
    
    Catch ex As Exception
      ' Errors are shown to the user as a script alert rather than rethrown, so the page still
      ' renders.
      Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      ' The condition is checked again here so that the transaction ends only when one was
      ' started.
      If Not Me.IsPostBack OrElse (Me.Request("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request("__EVENTTARGET") = "isd_geo_location") Then
        DbUtils.EndTransaction
      End If   
    End Try
  End Sub

  
  ''' <summary>
  ''' Variables are copied into a new evaluator, and this control is set as the calling control
  ''' along with the given record. A Nothing result becomes an empty string.
  ''' </summary>
  Public Overridable Overloads Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Dim fe As New FormulaEvaluator(Nothing)
    If Not variables Is Nothing Then
      For Each var As KeyValuePair(Of String, Object) In variables
        fe.Variables.Add(var.Key, var.Value)
      Next
    End If

    fe.CallingControl = Me
    fe.DataSource = dataSourceForEvaluate
    Dim res As Object = fe.Evaluate(formula)
    If (res Is Nothing) Then Return ""
    ' Format is applied only when a format is given and the formula does not already call Format(,
    ' so a value is never formatted twice. For example, format "N2" with a formula containing
    ' "Format(" returns res.ToString() unchanged.
    If (Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(res, format)
    Else
      Return res.ToString()
    End If
  End Function

  ''' <summary>
  ''' Public four-argument form; includeDS is always True.
  ''' </summary>
  Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function

  ''' <summary>
  ''' Record-only form: no format, no variables, includeDS True.
  ''' </summary>
  Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  ''' <summary>
  ''' No record, format or variables, so the formula sees only what the evaluator can reach through
  ''' this control.
  ''' </summary>
  Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  ''' <summary>
  ''' The simplest form, with every option at its default.
  ''' </summary>
  Public Overloads Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function
#End Region
  
  
#Region "Helper Properties"

  
  ''' <summary>
  ''' Each control property searches the child tree by a fixed ID on every access. It returns
  ''' Nothing when the ID is absent and throws InvalidCastException when the control has another
  ''' type.
  ''' </summary>
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property CurrentPage () As TextBox Implements IPaginationShort.CurrentPage
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_CurrentPage"), TextBox)
    End Get
  End Property
  
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property FirstPage () As ImageButton Implements IPaginationShort.FirstPage
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_FirstPage"), ImageButton)
    End Get
  End Property
 
  
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property LastPage () As ImageButton Implements IPaginationShort.LastPage
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_LastPage"), ImageButton)
    End Get
  End Property
  
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property NextPage () As ImageButton Implements IPaginationShort.NextPage
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_NextPage"), ImageButton)
    End Get
  End Property
  
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property PageSizeButton () As LinkButton Implements IPaginationShort.PageSizeButton
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), LinkButton)
    End Get
  End Property
  
  
  
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property PreviousPage () As ImageButton Implements IPaginationShort.PreviousPage
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_PreviousPage"), ImageButton)
    End Get
  End Property
  
  
  
  ''' <summary>
  ''' The same lookup-by-ID rule applies to the total-pages label.
  ''' </summary>
  <Bindable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    DefaultValue(""), _
    Category("Behavior")> _
  Public ReadOnly Property TotalPages () As Label Implements IPaginationShort.TotalPages
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "_TotalPages"), Label)
    End Get
  End Property

  ''' <summary>
  ''' Passes straight through to the base Visible so the property can satisfy the IPaginationShort
  ''' member.
  ''' </summary>
  Public Overrides Property Visible() As Boolean Implements IPaginationShort.Visible
    Get
      Return MyBase.Visible
    End Get
    Set(ByVal value As Boolean)
      MyBase.Visible = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the hosting page as BaseApplicationPage. DirectCast throws if the control sits on any
  ''' other page type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return DirectCast(MyBase.Page, BaseApplicationPage)
    End Get
  End Property
  
#End Region

#Region "Page Load"

#End Region

End Class
  
