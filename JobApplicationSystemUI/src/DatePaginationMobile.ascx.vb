Option Strict On

#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports BaseClasses
Imports JobApplicationSystem.Business
Imports BaseClasses.Data
Imports JobApplicationSystem.Data

#End Region

''' <summary>
''' Date pager user control: the StartDate1 literal holds the first start date, the Interval
''' drop-down picks the step size, and the Process* methods move that date by one interval or by a
''' whole page of intervals.
''' </summary>
Public Class DatePaginationMobile
Inherits BaseApplicationUserControl
Implements IDatePaginationMobile

#Region "Event Handlers"

''' <summary>
''' Wraps the private five-argument EvaluateFormula overload, so code that accepts a DataSource
''' formula delegate evaluates formulas with this control as the calling control.
''' </summary>
Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#End Region

''' <summary>
''' Called from Page_Load only on first load or on the two special postback targets. The transaction
''' handling and binding it relies on live in LoadData_Base.
''' </summary>
Public Sub LoadData()
  ' Load the table one each tine to get the latest data from the database.
  ' This becomes very important if the same table is used twice as 
  ' in many master-detail scenarios
  LoadData_Base()
End Sub

''' <summary>
''' Every other EvaluateFormula overload and the public delegate end here. Forwarding to the
''' overridable EvaluateFormula_Base lets a derived control change how formulas are evaluated.
''' </summary>
Private Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                   format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String 
  ' This static function would evaluate the formula using the page as the
  ' datasource and calling control...	  
  Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
End Function

' Attach event handlers for this user control
Public Sub Page_InitializeEventHandlers(sender As Object, e As System.EventArgs) Handles MyBase.Init
  ' Runs during Init, so the click and selection handlers are attached before ASP.NET raises
  ' postback control events later in the lifecycle. Attaching them after that point would mean the
  ' first click's handler never runs.
  Page_InitializeEventHandlers_Base(sender, e)
End Sub

''' <summary>
''' This override and the view state overrides below each forward to a _Base counterpart, which in
''' turn calls the inherited implementation of the same member.
''' </summary>
Protected Overrides Sub SaveControlsToSession()
  SaveControlsToSession_Base()
End Sub

Protected Overrides Sub ClearControlsFromSession()
  ClearControlsFromSession_Base()
End Sub

Protected Overrides Sub LoadViewState(savedState As Object)
  LoadViewState_Base(savedState)
End Sub

Protected Overrides Function SaveViewState() As Object
  Return SaveViewState_Base()
End Function

Public Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
  Page_PreRender_Base(sender, e)
End Sub

Public Overrides Sub SetControl(control As String)
  SetControl_Base(control)
End Sub

''' <summary>
''' Exposed as a page method so client script can fetch a field value for a popup. It is Shared
''' because ASP.NET page methods must be static, so it cannot touch this control's instance state.
''' </summary>
<System.Web.Services.WebMethod()> _
Public Shared Function GetRecordFieldValue(tableName As String, recordID As String, columnName As String, fieldName As String, _
                      title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, _
                      popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
  Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function

''' <summary>
''' Client-callable counterpart of GetRecordFieldValue for image columns. Its result array has one
''' more trailing element than the field-value version.
''' </summary>
<System.Web.Services.WebMethod()> _
Public Shared Function GetImage(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
  Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
End Function

''' <summary>
''' The base pre-render logic runs first, then postback registration for this control.
''' </summary>
Protected Overrides Sub BasePage_PreRender(sender as Object, e as System.EventArgs)
  MyBase.BasePage_PreRender(sender, e)
  Base_RegisterPostback()
End Sub

#Region "Event Handler Wrappers"

''' <summary>
''' Attached to the next button's Click in Page_InitializeEventHandlers_Base. The wrappers let the
''' _Base bodies be overridden or reused without rewiring events.
''' </summary>
Public Sub NextPageInterval_Click(sender as Object, args As EventArgs)
  NextPageInterval_Click_Base(sender, args)
End Sub

Public Sub PreviousPageInterval_Click(sender as Object, args As EventArgs)
  PreviousPageInterval_Click_Base(sender, args)
End Sub

Public Sub _IntervalDropdown_SelectedIndexChanged(sender as Object, args As EventArgs)
  _IntervalDropdown_SelectedIndexChanged_Base(sender, args)
End Sub

#End Region


''' <summary>
''' Called from LoadData_Base right after DataBind, so it runs on every load that binds data.
''' </summary>
Public Sub SetNextPageInterval()
  SetNextPageInterval_Base()
End Sub

Public Sub SetPreviousPageInterval()
  SetPreviousPageInterval_Base()
End Sub

''' <summary>
''' The step count is shown as a signed label on both buttons, as text and as tooltip. For example,
''' periodsShown = 3 gives "-3" on the previous button and "+3" on the next button.
''' </summary>
Private Sub SetPeriodsShown_Base(periodsShown As Integer)

  ' shows the last transfer period
  PreviousPageInterval.Button.Text = "-" + CStr(periodsShown)
  PreviousPageInterval.Button.ToolTip = "-" + CStr(periodsShown)


  NextPageInterval.Button.Text = "+" + CStr(periodsShown)
  NextPageInterval.Button.ToolTip = "+" + CStr(periodsShown)

End Sub

''' <summary>
''' The getter returns the item value ("Year", "Quarter", "Month", "Week" or "Day"), not the
''' localized display text. The Process* methods switch on exactly these values.
''' </summary>
Private Property Interval_Base() As String
  Get
    return _IntervalDropdown.SelectedValue
  End Get
  Set(value As String)
    ' The five items are added only while the list is empty, so setting Interval repeatedly
    ' selects a value without duplicating entries. The display text comes from page resources, but
    ' the values stay fixed.
    If _IntervalDropdown.Items.Count = 0 Then
      _IntervalDropdown.Items.Add(New ListItem(Page.GetResourceValue("Year"), "Year"))
      _IntervalDropdown.Items.Add(New ListItem(Page.GetResourceValue("Quarter"), "Quarter"))
      _IntervalDropdown.Items.Add(New ListItem(Page.GetResourceValue("Month"), "Month"))
      _IntervalDropdown.Items.Add(New ListItem(Page.GetResourceValue("Week"), "Week"))
      _IntervalDropdown.Items.Add(New ListItem(Page.GetResourceValue("Day"), "Day"))
    End If
            
    BaseClasses.Utils.MiscUtils.SetSelectedValue(_IntervalDropdown, value)
    
  End Set
End Property

''' <summary>
''' Moves the first start date forward by a single interval. An empty date returns early, so
''' Convert.ToDateTime is never handed an empty string. An Interval value outside the five cases
''' leaves the date unchanged.
''' </summary>
Private Sub ProcessNextPeriod_Base()
  If FirstStartDate = "" Then
    Return
  End If

  Select Case Interval
    Case "Year"
      ' The date round-trips through Convert.ToDateTime and ToShortDateString, so parsing and
      ' formatting both use the current culture. The literal therefore always holds a
      ' culture-formatted short date with no time part.
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddYears(1).ToShortDateString()
    Case "Quarter"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(3).ToShortDateString()
    Case "Month"
      ' AddMonths clamps the day to the target month's length, so a 31st moved into a 30-day month
      ' lands on the 30th.
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(1).ToShortDateString()
    Case "Week"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(1 * 7).ToShortDateString()
    Case "Day"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(1 * 1).ToShortDateString()
  End Select
End Sub

''' <summary>
''' Same as ProcessNextPeriod but scaled by periodsShown. For example, Quarter with periodsShown = 4
''' adds 12 months, and Week with 2 adds 14 days. A value of 0 leaves the date where it was.
''' </summary>
Private Sub ProcessNextPagePeriod_Base(periodsShown As Integer)
  If FirstStartDate = "" Then
    Return
  End If

  Select Case Interval
    Case "Year"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddYears(1 * periodsShown).ToShortDateString()
    Case "Quarter"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(3 * periodsShown).ToShortDateString()
    Case "Month"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(1 * periodsShown).ToShortDateString()
    Case "Week"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(1 * 7 * periodsShown).ToShortDateString()
    Case "Day"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(1 * 1 * periodsShown).ToShortDateString()
  End Select
End Sub

''' <summary>
''' Mirror of ProcessNextPeriod with negated offsets. Because AddMonths clamps days, a next step
''' followed by a previous step can land earlier than the start: a 31st becomes the 30th and stays
''' the 30th on the way back.
''' </summary>
Private Sub ProcessPreviousPeriod_Base()
  If FirstStartDate = "" Then
    Return
  End If

  Select Case Interval
    Case "Year"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddYears(-1).ToShortDateString()
    Case "Quarter"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(-3).ToShortDateString()
    Case "Month"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(-1).ToShortDateString()
    Case "Week"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(-1 * 7).ToShortDateString()
    Case "Day"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(-1 * 1).ToShortDateString()
  End Select
End Sub

''' <summary>
''' Mirror of ProcessNextPagePeriod with negated offsets. For example, Day with periodsShown = 5
''' calls AddDays(-5), and Year with 2 calls AddYears(-2).
''' </summary>
Private Sub ProcessPreviousPagePeriod_Base(periodsShown As Integer)
  If FirstStartDate = "" Then
    Return
  End If

  Select Case Interval
    Case "Year"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddYears(-1 * periodsShown).ToShortDateString()
    Case "Quarter"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(-3 * periodsShown).ToShortDateString()
    Case "Month"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddMonths(-1 * periodsShown).ToShortDateString()
    Case "Week"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(-1 * 7 * periodsShown).ToShortDateString()
    Case "Day"
      FirstStartDate = Convert.ToDateTime(FirstStartDate).AddDays(-1 * 1 * periodsShown).ToShortDateString()
  End Select
End Sub

''' <summary>
''' The date has no separate field: it lives only in the StartDate1 literal's Text, so the value
''' being paged is also the value the control displays.
''' </summary>
Private Property FirstStartDate_Base() As String
  Get
    ' In Visual Basic, a Nothing string compares equal to "", so an unset Text also falls through
    ' to the empty result. Callers therefore only need to test for "".
    If StartDate1.Text <> "" Then
      Return StartDate1.Text
    End If
      
    return ""
  End Get
  Set(value As String)
    StartDate1.Text = value
  End Set
End Property

#Region "Event Handlers"

Protected Sub Page_InitializeEventHandlers_Base(sender As Object, e As System.EventArgs)
  
  ' Attach event handlers for all the post-back controls on this form
  ' Note that you need to do this only for those post-back controls that are
  ' created dynamically. For all other post-back controls, the event
  ' handlers are automatically attached for you in the designer

  AddHandler Me.NextPageInterval.Button.Click, AddressOf Me.NextPageInterval_Click

  AddHandler Me.PreviousPageInterval.Button.Click, AddressOf Me.PreviousPageInterval_Click

  AddHandler Me._IntervalDropdown.SelectedIndexChanged, AddressOf Me._IntervalDropdown_SelectedIndexChanged

  ' Runs on every Init, postbacks included, so whatever SaveControlsToSession stored on an earlier
  ' request is cleared before this request uses it.
  ClearControlsFromSession()

  ' Overwrites the session entry isd_geo_location with a fixed location-error document on every
  ' Init. The same name is one of the event targets that trigger a data reload in Page_Load.
  HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
  
End Sub

Private Sub Base_RegisterPostback()
End Sub

''' <summary>
''' On an ordinary postback, such as a pager button click, no data is reloaded, so DataBind does not
''' run and the literals keep their posted-back state.
''' </summary>
Protected Overridable Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
  
  ' On a post-back, load the data only when the form is being submitted due to
  ' the clicking of the tabs that would cause a page refresh, or from the location request
  
  If (Not Me.IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
    LoadData()
  End If
  
End Sub

#End Region

#Region "Select Methods"

#End Region

#Region "Helper Functions"

Public Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, _
                      title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, _
                      popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
    
  ' The record ID arrives URL-encoded from the client and is decoded only when present. A Nothing
  ' ID is passed on unchanged.
  If Not IsNothing(recordID) Then
    recordID = HttpUtility.UrlDecode(recordID)
  End If
  Dim fieldData As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
  ' The field text is HTML-encoded before it is returned, because the client inserts it into the
  ' popup as markup.
  fieldData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldData)
  ' The array order is title, close text, data, persist, then width before height. That is the
  ' reverse of the parameter order for height and width, and the client reads the values by
  ' position.
  Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
End Function


Public Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
  ' The image is served by the shared ExportFieldValue page, addressed by table, column and
  ' record.
  Dim imageUrl As String = "../Shared/ExportFieldValue.aspx?Table=" + tableName + "&Field=" + columnName + "&Record=" + recordID
  ' The title and the URL are attribute-encoded before being placed inside the quoted alt and src
  ' attributes.
  Dim fieldData As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ src =""" + HttpUtility.HtmlAttributeEncode(imageUrl) + """/>"
  ' This has the same positional layout as GetRecordFieldValue_Base, plus a trailing Nothing,
  ' making eight elements instead of seven.
  Return New Object() {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
End Function

#End Region

Public Sub SetControl_Base(control As String)

End Sub

#Region "Load Data"

'Save the controls to Session

Protected Sub SaveControlsToSession_Base()
  MyBase.SaveControlsToSession()
End Sub

'Clear the controls in Session

Protected Sub ClearControlsFromSession_Base()
  MyBase.ClearControlsFromSession()
End Sub

'LoadViewState

Protected Sub LoadViewState_Base(savedState As Object)
  MyBase.LoadViewState(savedState)
End Sub

'SaveViewState

Protected Function SaveViewState_Base() As Object

  return MyBase.SaveViewState()
End Function


'Page_PreRender

Public Sub Page_PreRender_Base(sender As Object, e As System.EventArgs) 
End Sub

'Any code that needs to run to load the data for the page
'should be put in this method, such as populating the baselists
'on the page
'This method is called on every load of the page, whether it is
'post back or not

Public Sub LoadData_Base()

  ' A transaction is started only under the same condition that Page_Load uses to call this
  ' method. The matching check in Finally keeps StartTransaction and EndTransaction paired.
  Try
    ' On a post-back, start a transaction only when the form is being submitted due to
    ' the clicking of the tabs that would cause a page refresh, or from the location request
  
    If (Not Me.IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
      BaseClasses.Utils.DbUtils.StartTransaction()
    End If

    ' Evaluates the data-binding expressions of this control and its children. It runs even when
    ' no transaction was started, for example when LoadData is called directly on a plain
    ' postback.
    Me.DataBind()
    
    ' Explicitly set the next and previous page buttons
    SetNextPageInterval()
    ' Any exception from binding or from these setters is shown to the user as a script alert
    ' instead of propagating to the page.
    SetPreviousPageInterval()
  
  Catch ex As Exception
    ' Report the error message to the end user
    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
  Finally
  
    If (Not Me.IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
      BaseClasses.Utils.DbUtils.EndTransaction()
    End If
  End Try
End Sub

#End Region

#Region "Evaluate Formula"

'Evaluates formula entered and returns string
Public Overridable Function EvaluateFormula_Base(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                     format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String

  ' A new evaluator is built on every call, so variables from one evaluation never leak into the
  ' next.
  Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

  ' Setup the variables
  If variables IsNot Nothing Then
    For Each pair As KeyValuePair(Of String, Object) In variables
      evaluator.Variables.Add(pair.Key, pair.Value)
    Next
  End If
 
  ' With this control set as the calling control, and the supplied record as the data source, the
  ' formula can resolve names against both.
  evaluator.CallingControl = Me

  ' Setup the data source
  evaluator.DataSource = dataSourceForEvaluate
  Dim result As Object = evaluator.Evaluate(formula)

  ' A formula that yields no value produces "" rather than a null string.
  If result Is Nothing Then
    ' Formula returned no data, just retun empty string
    Return ""
  End If

  If Not String.IsNullOrEmpty(format) Then
    ' Formatting is applied only when the formula does not already call Format(. For example,
    ' format "N2" on a numeric result goes through BaseFormulaUtilsGEN.Format, while a formula
    ' containing "Format(" returns its own text via ToString. The match is case-sensitive.
    If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
      Return BaseFormulaUtilsGEN.Format(result, format)
    End If
  End If

  Return result.ToString()
End Function

''' <summary>
''' The public four-argument form fixes includeDS to True.
''' </summary>
Public Overloads Function EvaluateFormula(formula As String, _
                   dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                   format As String, variables As IDictionary(Of String, Object)) As String
  ' This static function would evaluate the formula using the page as the
  ' datasource and calling control...	
  Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
End Function


''' <summary>
''' The shorter overloads fill the missing format and variables with Nothing, so the base evaluation
''' does no extra formatting and adds no variables.
''' </summary>
Private Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
  Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
End Function


Public Overloads Function EvaluateFormula(formula As String, includeDS As Boolean) As String
  Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
End Function

Public Overloads Function EvaluateFormula(formula As String) As String
  Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
End Function

#End Region

'Set next page interval if it hasn't already been set 
Public Sub SetNextPageInterval_Base()
              
End Sub

'Set previous page interval if it hasn't already been set 
Public Sub SetPreviousPageInterval_Base()

End Sub

#Region "Control Event Wrappers"

''' <summary>
''' Each pager event opens a transaction and always ends it in Finally. On an exception, the page's
''' transaction is rolled back, ErrorOnPage is set, and the message is shown as a script alert.
''' </summary>
Public Sub NextPageInterval_Click_Base(sender As Object, args As EventArgs)
  Try
    BaseClasses.Utils.DbUtils.StartTransaction()

  Catch ex As Exception
    Page.RollBackTransaction(sender)
    Page.ErrorOnPage = True
  
    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    BaseClasses.Utils.DbUtils.EndTransaction()
  End Try
End Sub
  
Public Sub PreviousPageInterval_Click_Base(sender As Object, args As EventArgs)
  Try
    BaseClasses.Utils.DbUtils.StartTransaction()

  Catch ex As Exception
    Page.RollBackTransaction(sender)
    Page.ErrorOnPage = True
  
    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    BaseClasses.Utils.DbUtils.EndTransaction()
  End Try
End Sub
  
''' <summary>
''' The drop-down handler follows the same start, rollback-on-error, end pattern as the two button
''' handlers.
''' </summary>
Public Sub _IntervalDropdown_SelectedIndexChanged_Base(sender As Object, args As EventArgs)
  Try
    BaseClasses.Utils.DbUtils.StartTransaction()

  Catch ex As Exception
    Page.RollBackTransaction(sender)
    Page.ErrorOnPage = True
  
    BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    BaseClasses.Utils.DbUtils.EndTransaction()
  End Try
End Sub
  

#End Region

#Region "Control Methods"

''' <summary>
''' The IDatePaginationMobile members in this region only forward to the private _Base members. Code
''' holding the control through the interface therefore reaches the same logic as the class itself.
''' </summary>
Public Sub SetPeriodsShown(periodsShown As Integer) Implements IDatePaginationMobile.SetPeriodsShown
  SetPeriodsShown_Base(periodsShown)
End Sub


Public Property Interval() As String Implements IDatePaginationMobile.Interval
  Get
    return Interval_Base
  End Get
  Set(value As String)
    Interval_Base = value
  End Set
End Property

Public Sub ProcessNextPeriod() Implements IDatePaginationMobile.ProcessNextPeriod
  ProcessNextPeriod_Base()
End Sub

Public Sub ProcessNextPagePeriod(periodsShown As Integer) Implements IDatePaginationMobile.ProcessNextPagePeriod
  ProcessNextPagePeriod_Base(periodsShown)
End Sub


Public Sub ProcessPreviousPeriod() Implements IDatePaginationMobile.ProcessPreviousPeriod
  ProcessPreviousPeriod_Base()
End Sub

Public Sub ProcessPreviousPagePeriod(periodsShown As Integer) Implements IDatePaginationMobile.ProcessPreviousPagePeriod
  ProcessPreviousPagePeriod_Base(periodsShown)
End Sub

Public Property FirstStartDate() As String Implements IDatePaginationMobile.FirstStartDate
  Get
    return FirstStartDate_Base
  End Get
  Set(value As String)
    FirstStartDate_Base = value
  End Set
End Property


#End Region

#Region "Helper Properties"

''' <summary>
''' Each access searches the control tree for the ID _IntervalDropdown, with no caching.
''' IntervalDropdown below finds the same control.
''' </summary>
<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property _IntervalDropdown() As System.Web.UI.WebControls.DropDownList
  Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_IntervalDropdown"), System.Web.UI.WebControls.DropDownList)
  End Get
End Property


''' <summary>
''' Found by the ID _NextPageInterval. Its inner Button receives the Click handler and the "+n"
''' label.
''' </summary>
<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property NextPageInterval() As IThemeButtonMobile
  Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_NextPageInterval"), IThemeButtonMobile)
  End Get
End Property


<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property PageTitle() As Literal
  Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageTitle"), Literal)
  End Get
End Property


''' <summary>
''' Found by the ID _PreviousPageInterval. Its inner Button receives the Click handler and the "-n"
''' label.
''' </summary>
<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property PreviousPageInterval() As IThemeButtonMobile
  Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PreviousPageInterval"), IThemeButtonMobile)
  End Get
End Property


''' <summary>
''' The Text of this literal is the storage behind FirstStartDate.
''' </summary>
<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property StartDate1() As Literal
  Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_StartDate1"), Literal)
  End Get
End Property


#End Region


#Region "Helper Functions"

Public Overrides Property Visible() As Boolean
  Get
    Return MyBase.Visible
  End Get
  Set(value As Boolean)
    MyBase.Visible = value
  End Set
End Property


<Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
Public ReadOnly Property IntervalDropdown() As System.Web.UI.WebControls.DropDownList
  Get
    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_IntervalDropdown"), System.Web.UI.WebControls.DropDownList)
  End Get
End Property

''' <summary>
''' Casting the host page to BaseApplicationPage exposes GetResourceValue, RollBackTransaction and
''' ErrorOnPage. CType throws InvalidCastException if the control is hosted on any other page type.
''' </summary>
Public Shadows ReadOnly Property Page() As BaseApplicationPage
  Get
    Return CType(MyBase.Page, BaseApplicationPage)
  End Get
End Property


#End Region


End Class
  
