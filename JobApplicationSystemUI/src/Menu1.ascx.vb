Imports System.ComponentModel
Imports BaseClasses.Utils

''' <summary>
''' Every event handler and override in this menu control forwards to a matching _Base method.
''' Changes to behavior belong in the _Base members below rather than in the thin handlers.
''' </summary>
Public Class Menu1
        Inherits BaseApplicationMenuControl
Implements IMenu1

#Region "Public Properties"

    ''' <summary>
    ''' Shadows the inherited Page to expose the application page type. CType throws
    ''' InvalidCastException if the hosting page does not derive from BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Passes straight through to the base visibility, which lets the control satisfy
    ''' IMenu1.Visible.
    ''' </summary>
    Public Overrides Property Visible() As Boolean Implements IMenu1.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu Implements IMenu1.MultiLevelMenu
        Get
            ' The search by ID runs recursively on each access with no caching. If no child has
            ' the ID "MultiLevelMenu", the result is Nothing, and the AddHandler in the Init
            ' handler then fails.
            Return CType(MiscUtils.FindControlRecursively(Me, "MultiLevelMenu"), System.Web.UI.WebControls.Menu)
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Overload resolution binds this delegate to the EvaluateFormula overload whose signature
    ''' matches the delegate type, so data sources can call back into this control for formulas.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    ''' <summary>
    ''' Runs Page_PreRender_Base, which has no body, so PreRender work added there takes effect
    ''' through this handler.
    ''' </summary>
    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Page_Load calls this only on qualifying requests. Calling it on another postback still
    ''' data-binds, but without a transaction.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Handles Init so the MenuItemDataBound handler exists before Page_Load triggers DataBind.
    ''' Attaching it later would leave items with their raw placeholder text.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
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

        Public Overrides Sub SetControl(ByVal control As String)
            SetControl_Base(control)
        End Sub

        Public Sub ModifyMenuItem(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
            ModifyMenuItem_Base(sender, e)
        End Sub

#End Region

#Region "Web Methods"

    ''' <summary>
    ''' Shared and marked as a web method, so it needs no control instance. It forwards every
    ''' argument unchanged to the _Base version.
    ''' </summary>
    <System.Web.Services.WebMethodAttribute()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethodAttribute()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

#End Region

#Region "Base Class Specification"

    ''' <summary>
    ''' The base pre-render runs first, then the postback registration hook, which is empty here.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
                ' Every bound menu item is then passed through ModifyMenuItem for placeholder and
                ' image handling.
                AddHandler MultiLevelMenu.MenuItemDataBound, AddressOf Me.ModifyMenuItem

        Me.ClearControlsFromSession()
                ' Each Init resets the geo-location session value to an error payload marking
                ' location as disabled, replacing any earlier value.
                System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Loads data on the first request, and on postbacks whose __EVENTTARGET equals
        ' "ChildWindowPostBack" or "isd_geo_location". All other postbacks skip LoadData.
        If (Not Me.IsPostBack OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request.Item("__EVENTTARGET") = "isd_geo_location") Then
            Me.LoadData()
        End If
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' recordID is URL-decoded once when present, so "7%2F2" becomes "7/2". Nothing is passed
        ' on as is.
        If Not IsNothing(recordID) Then
                recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The stored field text runs through NetUtils.EncodeStringForHtmlDisplay before it is
        ' placed in the result.
        content = NetUtils.EncodeStringForHtmlDisplay(content)
        ' The slots are title, close text, content, persist, width, height and scrollbar. Width
        ' precedes height, the reverse of the parameters, so callers must index by position.
        Return New Object() {title, closeBtnText, content, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim source As String
        ' tableName and columnName are URL-encoded, so "Job Posts" becomes "Job+Posts", but
        ' recordID is appended as received. The finished URL is attribute-encoded, so each "&"
        ' becomes "&amp;" in src.
        source = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & _
                System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?" & _
                "Table=" & System.Web.HttpUtility.UrlEncode(tableName) & _
                "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & _
                "&Record=" & recordID) & _
                """/>"
        ' Keeps the GetRecordFieldValue_Base slot order, width before height, and adds an eighth
        ' slot set to Nothing.
        Return New Object() {title, closeBtnText, source, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

    ''' <summary>
    ''' Empty, so SetControl has no effect for this control.
    ''' </summary>
    Public Sub SetControl_Base(ByVal control As String)
    End Sub

    ''' <summary>
    ''' These four _Base members just call the base class. The session and view-state overrides
    ''' above therefore act exactly like the inherited ones until code is added here.
    ''' </summary>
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

    Public Sub ModifyMenuItem_Base(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
            ' Lookup the resource value for each menu item and set to the menu item's text.
            ' If no resource value is found, default to the menu item's text.
            e.Item.Text = ReplaceTextWithResourceValue(e.Item.Text)
            ' The tooltip receives the same placeholder substitution as the text.
            e.Item.ToolTip = ReplaceTextWithResourceValue(e.Item.ToolTip)

            ' If menu items have an imageUrl attribute set, apply the imageUrl to the respective menu items.
            Dim imageUrl As String = CType(e.Item.DataItem, System.Web.SiteMapNode)("imageUrl")
            ' The cast of DataItem to SiteMapNode requires a site map data source. A missing,
            ' empty or whitespace-only imageUrl attribute keeps the item's current ImageUrl.
            If imageUrl IsNot Nothing AndAlso Not imageUrl.Trim.Equals("") Then
                e.Item.ImageUrl = imageUrl
            End If
        End Sub

        ' This function takes a string as input, looks for all text that is enclosed in {} and
        ' attempts to lookup resource values if those items are present.
        Private Function ReplaceTextWithResourceValue(ByVal value As String) As String
            ' The single "{" pattern is a literal brace, so each pass locates the first opening
            ' brace left in the text.
            Dim regexp As New System.Text.RegularExpressions.Regex("{")

            Do While regexp.IsMatch(value)
                ' loc points just past the brace, where the key begins.
                Dim loc As Integer = regexp.Match(value).Index + regexp.Match(value).Length

                ' Without a closing brace after it, the loop stops and the text is returned as is,
                ' so "Apply {now" stays unchanged.
                If value.IndexOf("}"c, loc) >= 0 Then
                    Dim endLoc As Integer = value.IndexOf("}"c, loc)
                    Dim key As String = value.Substring(loc, endLoc - loc)

                    ' For "See {Jobs}", loc is 5, endLoc is 9, key is "Jobs" and Substring(4, 6)
                    ' is "{Jobs}". Replace swaps every copy of that token at once, and the loop
                    ' then scans again from the start.
                    value = value.Replace(value.Substring(loc - 1, (endLoc - loc) + 2), GetResourceValue(key, "JobApplicationSystem"))
                Else
                    Exit Do
                End If
            Loop

            Return value
        End Function

        ''' <summary>
        ''' Empty, so the PreRender handler currently does nothing.
        ''' </summary>
        Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Public Sub LoadData_Base()
        Try
            ' Mirrors the Page_Load test so the transaction opens only on requests that Page_Load
            ' would load.
            If (Not Me.IsPostBack OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request.Item("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.StartTransaction()
            End If

            ' Binding raises MenuItemDataBound for each item, where text and images get rewritten.
            Me.DataBind()

        Catch ex As Exception
            ' Binding errors reach the user as a script alert keyed "Page_Load_Error_Message" and
            ' are not rethrown.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            ' The test is repeated in Finally, so EndTransaction matches StartTransaction even if
            ' DataBind throws.
            If (Not Me.IsPostBack OrElse Me.Request.Item("__EVENTTARGET") = "ChildWindowPostBack") OrElse (Me.Request.Item("__EVENTTARGET") = "isd_geo_location") Then
                DbUtils.EndTransaction()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can replace evaluation for all EvaluateFormula overloads at once.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        ' A new evaluator is created per call, so no variables leak from one evaluation into the
        ' next.
        Dim evaluator As New FormulaEvaluator(Nothing)

        ' Add variable reference.
        If (Not variables Is Nothing) Then
            For Each keyValuePair As KeyValuePair(Of String, Object) In variables
                ' Copies each supplied variable into the evaluator. A Nothing dictionary adds
                ' none.
                evaluator.Variables.Add(keyValuePair.Key, keyValuePair.Value)
            Next
        End If

        ' The formula is evaluated against this control and the given record, which may be
        ' Nothing.
        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate
        Dim value As Object = evaluator.Evaluate(formula)
        ' A Nothing result is returned as an empty string rather than Nothing.
        If (value Is Nothing) Then Return String.Empty

        If Not String.IsNullOrEmpty(format) Then
            ' Formatting applies only when a format is given and the formula lacks a
            ' case-sensitive "Format(". So "=Salary" with "N2" is formatted, but "=Format(Salary,
            ' 'N2')" returns value.ToString().
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If

        Return value.ToString()
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        ' The shorter overloads default missing arguments to Nothing and includeDS to True. They
        ' then go through the private five-argument overload to EvaluateFormula_Base.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    ''' <summary>
    ''' Passes no record, format or variables, but forwards the caller's includeDS.
    ''' </summary>
    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

#End Region

End Class
