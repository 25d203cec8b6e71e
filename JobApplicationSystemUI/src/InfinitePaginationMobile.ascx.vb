Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


''' <summary>
''' A user control that exposes paging child controls (current page label, first, previous, next and
''' last buttons, page size box or selector, summary) and binds its data inside a database
''' transaction on first load or on the child-window and geo-location postbacks. Most overriding and
''' public members forward to a matching _Base method, and the _Base versions that reach the
''' framework call MyBase so the chain ends in the base class. Init clears saved controls from
''' session and stores a disabled-location document in session; Load then calls LoadData, which
''' wraps DataBind in a transaction and shows any failure as a script alert. The control properties
''' and the page-size lookup find their child controls by ID on each call. Two shared web methods
''' build popup data for client script without needing a control instance.
''' </summary>
Public Class InfinitePaginationMobile

    Inherits BaseApplicationUserControl
    Implements IInfinitePaginationMobile

    ' Sub-classes are allowed to override and implement their own
    ' Evaluate Formula
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula


    ' Bind data to the controls on this page
    Public Sub LoadData()
        ' Page_Load and other callers reach the binding logic through this method, so it is the
        ' single place to change how the control binds.
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' The public EvaluateFormulaDelegate field points here, and every shorter overload ends here
    ''' too; all of them therefore land in the overridable EvaluateFormula_Base.
    ''' </summary>
    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on Init, before Load, so session cleanup and the location entry are in place before
    ''' LoadData binds.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    #Region "PageState Support"

    #Region "Controls"

    Protected Overrides Sub SaveControlsToSession()
        Me.SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        Me.ClearControlsFromSession_Base()
    End Sub

    #End Region

    #Region "ViewState/PageState"

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' This function is called when the page is posted back to the server by an action method, and the view state 
        ' and control state are available to read
        Me.LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' This function is called right before page is rendered and view state and control state are about to be saved
        SaveViewState = Me.SaveViewState_Base()
    End Function

    #End Region

    #End Region

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    Public Function GetCurrentPageSize() As Integer Implements IInfinitePaginationMobile.GetCurrentPageSize
        Return GetCurrentPageSize_Base()
    End Function

    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

    <System.Web.Services.WebMethodAttribute()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethodAttribute()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' The base pre-render runs first, and the postback registration runs after it.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Called on every Init, including postbacks, so state saved in session by an earlier request
    ''' is dropped before this request binds.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ClearControlsFromSession()
        ' Overwrites any earlier value on each request, so code reading this session entry gets a
        ' location document that holds the LOCATION_ERROR_DISABLED error rather than coordinates.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    End Sub

    Private Sub Base_RegisterPostback()
    End Sub

    ''' <summary>
    ''' Binds only on the first request or when the postback target is one of the two named events;
    ''' any other postback keeps the values restored from view state.
    ''' </summary>
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            Me.LoadData()
        End If
    End Sub

    ''' <summary>
    ''' Returns a seven-item array for client script to open a popup: title, close text, content,
    ''' persist, then width at index 4 and height at index 5, which is the reverse of the parameter
    ''' order.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            ' The record ID arrives URL-encoded from the client; for example, "5%2C7" becomes
            ' "5,7" before the field lookup.
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded so that stored markup is shown as text in the popup
        ' rather than rendered.
        content = NetUtils.EncodeStringForHtmlDisplay(content)
        Dim returnValue(6) As Object
        returnValue(0) = title
        returnValue(1) = closeBtnText
        returnValue(2) = content
        returnValue(3) = persist
        returnValue(4) = popupWindowWidth
        returnValue(5) = popupWindowHeight
        returnValue(6) = popupWindowScrollBar
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the same popup layout as GetRecordFieldValue_Base, but the content is an image tag
    ''' whose source asks ExportFieldValue.aspx for the field's bytes.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim content As String
        Dim returnValue As Object()
        ' Each value placed in the tag is attribute-encoded; recordID is used as received, without
        ' the URL decoding that GetRecordFieldValue_Base applies.
        content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        returnValue = New Object(7) {}
        returnValue(0) = title
        returnValue(1) = closeBtnText
        returnValue(2) = content
        returnValue(3) = persist
        returnValue(4) = popupWindowWidth
        returnValue(5) = popupWindowHeight
        returnValue(6) = popupWindowScrollBar
        Return returnValue
    End Function

    Public Sub SetControl_Base(ByVal control As String)
    End Sub

    ''' <summary>
    ''' Calls MyBase and not Me: Me.SaveControlsToSession is the override that calls this method, so
    ''' calling it here would recurse without end.
    ''' </summary>
    Protected Sub SaveControlsToSession_Base()
        MyBase.SaveControlsToSession()
    End Sub

    ''' <summary>
    ''' Calls MyBase for the same reason as SaveControlsToSession_Base, which ends the override
    ''' chain in the base class.
    ''' </summary>
    Protected Sub ClearControlsFromSession_Base()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Ends the LoadViewState override chain in the framework, which restores this control's saved
    ''' view state on postback.
    ''' </summary>
    Protected Sub LoadViewState_Base(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
    End Sub

    ''' <summary>
    ''' The object returned here is what the framework stores and hands back to LoadViewState on the
    ''' next postback.
    ''' </summary>
    Protected Function SaveViewState_Base() As Object
        Return MyBase.SaveViewState()
    End Function

    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' A selector found by ID wins over the text box; for example, a selector value of "20" returns
    ''' 20 even if the box holds "50". If neither control exists the result is 1. A value that is
    ''' not an integer makes Integer.Parse throw.
    ''' </summary>
    Public Function GetCurrentPageSize_Base() As Integer
        Dim pageSizeSelector As System.Web.UI.WebControls.DropDownList = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), System.Web.UI.WebControls.DropDownList)
        Dim pageSizeText As System.Web.UI.WebControls.TextBox = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)
        If pageSizeSelector IsNot Nothing Then
            Return Integer.Parse(pageSizeSelector.SelectedValue)
        End If
        If pageSizeText IsNot Nothing Then
            Return Integer.Parse(pageSizeText.Text)
        End If
        Return 1
    End Function

    ''' <summary>
    ''' The transaction condition is tested again in Finally rather than remembered, so both tests
    ''' must stay identical or a transaction would be left open or ended without a start.
    ''' </summary>
    Public Sub LoadData_Base()
        Try
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                DbUtils.StartTransaction()
            End If
            ' Binding runs even when no transaction was started, that is on ordinary postbacks
            ' that call LoadData directly.
            Me.DataBind()
        Catch ex As Exception
            ' Any binding error is caught and shown to the user as a script alert keyed
            ' "Page_Load_Error_Message", so it does not reach the page's error handling.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh evaluator for each call, copies in the caller's variables, sets this control
    ''' and the record as its context, and evaluates the formula.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
        Dim resultObj As Object
        If variables IsNot Nothing Then
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If
        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate
        resultObj = evaluator.Evaluate(formula)
        ' A formula that yields Nothing gives an empty string, and format is then ignored.
        If resultObj Is Nothing Then
            Return ""
        End If
        ' Format is applied only if the formula does not already call Format(). For example,
        ' "=Price" with a format gets formatted here, while "=Format(Price, ...)" returns the
        ' evaluated text unchanged so that it is not formatted twice.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
        End If
        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' Passes includeDS as True; the shorter overloads below do the same with Nothing for the
    ''' arguments they omit, except the one that takes includeDS itself.
    ''' </summary>
    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property CurrentPage() As System.Web.UI.WebControls.Label Implements IInfinitePaginationMobile.CurrentPage
        Get
            ' Each property searches the control tree by ID on every access and caches nothing;
            ' the result is Nothing when the template has no control with that ID.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_CurrentPage"), System.Web.UI.WebControls.Label)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePaginationMobile.FirstPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_FirstPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePaginationMobile.LastPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_LastPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePaginationMobile.NextPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_NextPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox Implements IInfinitePaginationMobile.PageSize
        Get
            ' Uses the same "_PageSize" ID that GetCurrentPageSize_Base reads as its fallback.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton Implements IInfinitePaginationMobile.PageSizeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePaginationMobile.PreviousPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PreviousPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.NotifyParentProperty(True), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Summary() As System.Web.UI.WebControls.TextBox Implements IInfinitePaginationMobile.Summary
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Summary"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    ''' <summary>
    ''' Overridden only to satisfy the interface; it keeps the base visibility behavior.
    ''' </summary>
    Public Overrides Property Visible() As Boolean Implements IInfinitePaginationMobile.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Throws InvalidCastException if the control sits on a page that does not derive from
            ' BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


End Class
