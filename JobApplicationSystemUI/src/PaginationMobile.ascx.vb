#Region "Using statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.ComponentModel
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Data

#End Region

''' <summary>
''' A pagination user control whose page-level members forward to matching _Base methods and whose
''' navigation controls are found by id on each property read. It implements the IPaginationMobile
''' members, including the control properties. Init clears session-held control state and resets the
''' geo-location session value. Load runs DataBind between StartTransaction and EndTransaction only
''' for a first display or a child-window or geo-location postback. PreRender does no page-size
''' synchronization, and GetCurrentPageSize reads the selector or text box directly each time.
''' </summary>
Public Class PaginationMobile
    Inherits BaseApplicationUserControl
    Implements IPaginationMobile

    ''' <summary>
    ''' AddressOf picks the EvaluateFormula overload that matches the delegate type, so formula
    ''' evaluations made through this field end in EvaluateFormula_Base with this control as caller.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Shared Code"

    #Region "Methods"

    ''' <summary>
    ''' Page_Load guards this call with its first-display and postback-target test; callers going
    ''' through the interface skip that test.
    ''' </summary>
    Public Sub LoadData() Implements IPaginationMobile.LoadData
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Private and reachable through IPaginationMobile; all five arguments are passed on unchanged.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String Implements IPaginationMobile.EvaluateFormula
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function


    ''' <summary>
    ''' Handles Init, which precedes Load, so the session clear happens before any LoadData call
    ''' from Page_Load.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base()
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return SaveViewState_Base()
    End Function

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    Public Function GetCurrentPageSize() As Integer Implements IPaginationMobile.GetCurrentPageSize
        Return GetCurrentPageSize_Base()
    End Function

    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub


    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    #End Region

#End Region

#Region "Event Handlers"

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs on every Init, so session-held control values never carry over into this request's
        ' data load.
        ClearControlsFromSession()
        ' Resets the geo-location session entry to a fixed error document on each Init, whatever
        ' an earlier request stored.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    End Sub

#End Region

#Region "Generated Code -- ignore"

    #Region "Methods"

    Private Sub Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Only a first display or a postback targeted at ChildWindowPostBack or isd_geo_location
    ''' reloads data; any other postback keeps the view-state values.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load the data on first display or on a postback from a child window or the geo location.
        If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
            LoadData()
        End If

    End Sub
    
    ''' <summary>
    ''' Returns seven elements in this order: title, close text, encoded value, persist, width,
    ''' height, scroll-bar flag. Width is placed before height, the reverse of the parameter order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not (IsNothing(recordID)) Then
            ' Decoding is skipped for a Nothing id, which is passed to GetFieldData unchanged.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim fieldValue As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded before it goes back into the popup payload.
        fieldValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldValue)
        Return New Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Each query value and the alt text are attribute-encoded before being placed inside the
        ' quoted IMG attributes, so a quote in a table name or record id cannot end the src value.
        Dim fieldValue As String = "<IMG alt =""" + System.Web.HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + System.Web.HttpUtility.HtmlAttributeEncode(tableName) + _
            "&Field=" + System.Web.HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + System.Web.HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        ' Eight elements: the same seven as GetRecordFieldValue_Base, followed by a trailing
        ' Nothing.
        Return New Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    ''' <summary>
    ''' No body, so any control string passed to SetControl is ignored.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)
    End Sub

#End Region
    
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

    ''' <summary>
    ''' No body, so no page-size value is copied into a selector at PreRender time.
    ''' </summary>
    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Order of preference: the drop-down's SelectedValue, then the text box's Text, then 1. For
    ''' example, a selector showing 25 returns 25 even if the text box holds 10. Integer.Parse
    ''' throws FormatException on empty or non-numeric text.
    ''' </summary>
    Public Function GetCurrentPageSize_Base() As Integer
        Dim pageSizeSelector As WebControls.DropDownList = CType(MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), WebControls.DropDownList)
        Dim pageSize As WebControls.TextBox = CType(MiscUtils.FindControlRecursively(Me, "_PageSize"), WebControls.TextBox)

        If pageSizeSelector IsNot Nothing Then
            Return Integer.Parse(pageSizeSelector.SelectedValue)
        End If

        If pageSize IsNot Nothing Then
            Return Integer.Parse(pageSize.Text)
        End If

        ' Reached only when neither control exists under its id.
        Return 1
    End Function

    ''' <summary>
    ''' The transaction calls run only under the same request test Page_Load applies; a LoadData
    ''' call on any other postback data-binds without them.
    ''' </summary>
    Public Sub LoadData_Base()
         Try
            'Start a transaction on first display or on a postback from a child window or the geo location.
            If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                BaseClasses.Utils.DbUtils.StartTransaction
            End If
                     
            ' Perform databinding so any databound controls are populated prior to
            ' submitting the form.  This avoids problems where a postback changes the
            ' data and hence the bound controls do not reflect the latest user entry from
            ' the form.
            Me.DataBind()
            
        Catch ex As Exception
            ' Any exception from StartTransaction or DataBind ends here as a client alert under a
            ' fixed key and is not rethrown.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
           ' The request values are unchanged since the matching test above, so EndTransaction
           ' pairs with StartTransaction even after an exception.
           If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
               BaseClasses.Utils.DbUtils.EndTransaction
           End If
        End Try
    
    End Sub

    ''' <summary>
    ''' Evaluates with a new FormulaEvaluator that holds the copied variables, this control and the
    ''' given record. Nothing becomes an empty string. A non-empty format is applied unless the
    ''' formula contains "Format(", so a formula such as Format(x, ...) keeps its own formatting.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        Dim evaluator As FormulaEvaluator = new FormulaEvaluator(Nothing)
        If variables IsNot Nothing Then
            Dim variableEnumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            'Initialize other variables that were passed.
            Do While variableEnumerator.MoveNext()
                ' Pairs are added in the dictionary's enumeration order.
                evaluator.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
            Loop
        End If

        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate

        Dim formulaValue As Object = evaluator.Evaluate(formula)

        If formulaValue Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(formulaValue, format)
        End If
        
        Return formulaValue.ToString()

    End Function

    ''' <summary>
    ''' Fixes includeDS at True and forwards to the five-argument overload.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Passes no record, format or variables, so the result is the evaluated value's ToString or an
    ''' empty string.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function
    
    ''' <summary>
    ''' Every read repeats the lookup by id, returning Nothing if the control is missing. CType
    ''' throws InvalidCastException if a control with that id has another type.
    ''' </summary>
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property CurrentPage() As global.System.Web.UI.WebControls.Label Implements IPaginationMobile.CurrentPage
        Get
            ' The current page is a Label here, shown but not editable.
            Return CType(MiscUtils.FindControlRecursively(Me, "_CurrentPage"), WebControls.Label) 
        End Get 
    End Property
    
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property FirstPage() As global.System.Web.UI.WebControls.ImageButton Implements IPaginationMobile.FirstPage
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "_FirstPage"), WebControls.ImageButton) 
        End Get 
    End Property
    
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property LastPage() As global.System.Web.UI.WebControls.ImageButton Implements IPaginationMobile.LastPage
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "_LastPage"), WebControls.ImageButton) 
        End Get 
    End Property
    
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property NextPage() As global.System.Web.UI.WebControls.ImageButton Implements IPaginationMobile.NextPage
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "_NextPage"), WebControls.ImageButton) 
        End Get 
    End Property
    
    ''' <summary>
    ''' The returned LinkButton is found fresh on each access, like the other control properties.
    ''' </summary>
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property PageSizeButton() As global.System.Web.UI.WebControls.LinkButton Implements IPaginationMobile.PageSizeButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), WebControls.LinkButton) 
        End Get 
    End Property
    
    <Category("Behavior"), _
    DefaultValue(""), _
    NotifyParentProperty(true), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Bindable(true) _
    > _
    Public ReadOnly Property PreviousPage() As global.System.Web.UI.WebControls.ImageButton Implements IPaginationMobile.PreviousPage
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "_PreviousPage"), WebControls.ImageButton) 
        End Get 
    End Property
    
    ''' <summary>
    ''' Passes reads and writes straight to the base Visible, with a designer default of True.
    ''' </summary>
    <Category("Behavior"), _
    DefaultValue(True), _
    NotifyParentProperty(true), _
    Bindable(true) _
    > _
    Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get 
        Set 
            MyBase.Visible = Value
        End Set 
    End Property
    
    ''' <summary>
    ''' Casts the hosting page to BaseApplicationPage; CType throws InvalidCastException if the page
    ''' has any other type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page,JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property
 

#End Region

End Class
