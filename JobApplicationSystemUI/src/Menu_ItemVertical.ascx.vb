Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports NetUtils = BaseClasses.Utils.NetUtils

''' <summary>
''' Hosts a single link button as a user control and routes every lifecycle hook, view-state call
''' and web method through a matching _Base method, so the thin public wrappers keep their
''' signatures while the _Base bodies hold the behaviour. Init wires the button's click handler,
''' clears session-held controls and writes a fixed geo-location marker into session. Load binds
''' data on the first request and on two named child postbacks only, inside a transaction that opens
''' and closes under the same test. All formula overloads end in EvaluateFormula_Base, which is also
''' exposed as a delegate through a public field. The two shared web methods build small positional
''' arrays for client-side popups.
''' </summary>
Public Class Menu_ItemVertical
  Inherits BaseApplicationUserControl

  Implements IMenu_ItemVertical


#Region "Event Handlers"

  ''' <summary>
  ''' Bound by AddressOf to the private five-argument overload, so whoever invokes this delegate
  ''' reaches EvaluateFormula_Base and any override of it.
  ''' </summary>
  Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

  ''' <summary>
  ''' Public entry point that Page_Load calls; the binding, transaction and error handling live in
  ''' LoadData_Base.
  ''' </summary>
  Public Sub LoadData()

    Me.LoadData_Base()

  End Sub

  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

    Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

  End Function


  ''' <summary>
  ''' Runs on Init, before postback events are dispatched, so the click handler added in the _Base
  ''' method is attached in time for a button postback to reach Button_Click.
  ''' </summary>
  Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    Me.Page_InitializeEventHandlers_Base(sender, e)

  End Sub

  Protected Overrides Sub SaveControlsToSession()

    Me.SaveControlsToSession_Base()

  End Sub

  Protected Overrides Sub ClearControlsFromSession()

    Me.ClearControlsFromSession_Base()

  End Sub

  Protected Overrides Sub LoadViewState(ByVal savedState As Object)

    Me.LoadViewState_Base(savedState)

  End Sub

  Protected Overrides Function SaveViewState() As Object

    Return Me.SaveViewState_Base()

  End Function

  Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

    Me.Page_PreRender_Base(sender, e)

  End Sub


#End Region

#Region "Methods"


  Public Overrides Sub SetControl(ByVal control As String)

    Me.SetControl_Base(control)

  End Sub

#Region "WebMethods"

  ''' <summary>
  ''' Shared page method callable from client script; it has no control instance, so it can only
  ''' forward to the shared _Base version.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
       ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
       ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
       ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()


    Return Menu_ItemVertical.GetRecordFieldValue_Base(tableName, recordID, _
         columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, _
         popupWindowWidth, popupWindowScrollBar)

  End Function

  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
       ByVal columnName As String, ByVal title As String, _
       ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
       ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()


    Return Menu_ItemVertical.GetImage_Base(tableName, recordID, _
         columnName, title, closeBtnText, persist, popupWindowHeight, _
         popupWindowWidth, popupWindowScrollBar)

  End Function
#End Region

  ''' <summary>
  ''' Runs the base class's PreRender work first, then this control's postback registration.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)

    MyBase.BasePage_PreRender(sender, e)

    Me.Base_RegisterPostback()

  End Sub


#End Region

#Region "Helper Functions"

  Public Sub Button_Click(ByVal sender As Object, ByVal args As EventArgs)

    Me.Button_Click_Base(sender, args)

  End Sub


  Public Sub SetButton()

    Me.SetButton_Base()

  End Sub


#End Region


#Region "Control Properties"


  '''<summary>
  '''Button control.
  '''</summary>
  '''<remarks>
  '''Auto-generated property.
  '''</remarks>
  <Bindable(True), Category("Behavior"), DefaultValue(""), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True)> _
  Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IMenu_ItemVertical.Button
    Get
      ' Looks up the "_Button" child on every access instead of caching it; if the lookup yields
      ' Nothing, so does this property.
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
    End Get
  End Property

  '''<summary>
  '''Visible property.
  '''</summary>
  '''<remarks>
  '''Auto-generated property.
  '''</remarks>
  Public Overrides Property Visible() As Boolean Implements IMenu_ItemVertical.Visible
    Get
      ' Passes straight through to the base value; the override exists so the property can
      ' implement IMenu_ItemVertical.Visible.
      Return MyBase.Visible
    End Get
    Set(ByVal value As Boolean)
      MyBase.Visible = value
    End Set
  End Property

#End Region

#Region "Base Class Overridable Methods"

  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

    ' The Button property performs its lookup here, so the "_Button" control must already exist at
    ' Init for the handler to attach.
    AddHandler Button.Click, AddressOf Button_Click

    ' Goes through the overridable ClearControlsFromSession, which reaches the base class by way
    ' of ClearControlsFromSession_Base.
    Me.ClearControlsFromSession()

    'Here is where you set the location of this user
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

  End Sub

  Private Sub Base_RegisterPostback()
  End Sub

  'This is a method which can be overridden in the application User Control -
  'Menu_ItemVertical.ascx.vb.
  '
  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    If Me.IsPostBack Then
      Dim eventTarget As String
      eventTarget = Me.Request("__EVENTTARGET")
      ' Example: a postback whose __EVENTTARGET is the button's ID returns here without rebinding,
      ' while one targeting "ChildWindowPostBack" or "isd_geo_location" rebinds as on a first
      ' request.
      If eventTarget <> "ChildWindowPostBack" AndAlso eventTarget <> "isd_geo_location" Then
        Return
      End If
    End If

    LoadData()
  End Sub

  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
       ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
       ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
       ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    ' The record ID arrives URL-encoded from the client; decoding is skipped for Nothing, so the
    ' lookup then receives Nothing unchanged.
    If Not IsNothing(recordID) Then
      recordID = HttpUtility.UrlDecode(recordID)
    End If
    ' Get the display string.
    Dim displayFieldValue As String
    displayFieldValue = MiscUtils.GetFieldData(tableName, recordID, columnName)

    ' Encode for HTML display.
    displayFieldValue = NetUtils.EncodeStringForHtmlDisplay(displayFieldValue)

    ' Positions are title, close-button text, encoded value, persist flag, width, height,
    ' scrollbar; width comes before height, the reverse of the parameter order, and callers read
    ' by position.
    Return New Object() {title, closeBtnText, displayFieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
  End Function

  Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
        ByVal columnName As String, ByVal title As String, _
        ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
        ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

    ' Builds an IMG tag whose src points at the shared export page with table, field and record in
    ' the query string; each inserted value is attribute-encoded so a quote in it cannot end the
    ' attribute early.
    Dim displayFieldValue As String = "<IMG alt ="""
    displayFieldValue += HttpUtility.HtmlAttributeEncode(title)
    displayFieldValue += """ src =""../Shared/ExportFieldValue.aspx?Table="
    displayFieldValue += HttpUtility.HtmlAttributeEncode(tableName)
    displayFieldValue += "&Field="
    displayFieldValue += HttpUtility.HtmlAttributeEncode(columnName)
    displayFieldValue += "&Record="
    displayFieldValue += HttpUtility.HtmlAttributeEncode(recordID)
    displayFieldValue += """/>"

    ' Same first seven positions as GetRecordFieldValue_Base, plus an eighth element that is
    ' always Nothing.
    Return New Object() {title, closeBtnText, displayFieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

  End Function

  Public Sub SetControl_Base(ByVal control As String)
  End Sub

  Protected Sub SaveControlsToSession_Base()
    MyBase.SaveControlsToSession()
  End Sub

  Protected Sub ClearControlsFromSession_Base()
    MyBase.ClearControlsFromSession()
  End Sub

  Protected Sub LoadViewState_Base(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
  End Sub

  Protected Function SaveViewState_Base() As Object
    Return MyBase.SaveViewState()
  End Function

  Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)

  End Sub

  Public Sub LoadData_Base()

    Try
      ' This test matches the gate in Page_Load, so a call from there always opens a transaction;
      ' Finally repeats the same test so EndTransaction runs only when StartTransaction did.
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.StartTransaction()
      End If

      Me.DataBind()

      ' set the visibility of the buttons based on column permissions

      Me.SetButton()


    Catch ex As Exception
      ' Binding errors are shown to the user as a script alert and not rethrown, so the page still
      ' renders.
      MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
    Finally
      If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
        DbUtils.EndTransaction()
      End If
    End Try

  End Sub

  'This is a method which can be overridden in the application User Control -
  'Menu_ItemVertical.ascx.vb.
  '
  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
          ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    ' A fresh evaluator is made per call, and caller variables are copied in before evaluation so
    ' the formula can refer to them by key.
    Dim e As FormulaEvaluator = New FormulaEvaluator(Nothing)
    If Not variables Is Nothing Then
      Dim entry As KeyValuePair(Of String, Object)
      For Each entry In variables
        e.Variables.Add(entry.Key, entry.Value)
      Next
    End If

    e.CallingControl = Me
    e.DataSource = dataSourceForEvaluate
    Dim value As Object = e.Evaluate(formula)

    If value Is Nothing Then
      ' A formula that yields Nothing renders as an empty string instead of failing on ToString.
      Return ""
    End If
    If Not String.IsNullOrEmpty(format) Then
      ' The format is applied only when the formula does not already call Format(; e.g. format "c"
      ' with formula "Format(x, ""n"")" returns the evaluated text as is, while formula "x" or an
      ' empty formula goes through BaseFormulaUtilsGEN.Format.
      If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
      End If
    End If

    Return value.ToString()
  End Function

  ''' <summary>
  ''' Each shorter overload fills defaults (Nothing for data source, format and variables, True for
  ''' includeDS) and ends in the private five-argument overload.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
  End Function
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
  End Function

  Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
  End Function

  Public Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
  End Function

  Public Sub SetButton_Base()

  End Sub

  Public Sub Button_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
    Try

    Catch ex As Exception
      ' Flags the page as in error before the alert; this depends on the Page property cast to
      ' BaseApplicationPage succeeding.
      Me.Page.ErrorOnPage = True

      MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
    End Try

  End Sub

  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      ' CType throws InvalidCastException when the hosting page is not a BaseApplicationPage.
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

End Class
