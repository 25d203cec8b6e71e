Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Public Class Menu3
    Inherits JobApplicationSystem.UI.BaseApplicationMenuControl
    Implements JobApplicationSystem.UI.IMenu3


    
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    
    
    #Region "Control Methods"
    
        
    ''' <summary>
    ''' Loads data for all controls on panel.
    '''
    ''' <seealso cref="LoadData_Base"></seealso>
    ''' </summary>  
    Public Sub LoadData()
        LoadData_Base()
    
    End Sub
    
        
    ''' <summary>
    ''' Evaluates the formula, including replacing any field names with respective values.
    '''
    ''' </summary>
    ''' <param name="formula">the formula to evaluate</param>  
    ''' <param name="dataSourceForEvaluate">the record used as the datasource for the evaluation</param>  
    ''' <param name="format">a formatting expression used to convert the return value to string</param>  
    ''' <param name="variables">any variables that should be used in the formula, expressed as an ID/Value Object Array object</param>
    ''' <param name="includeDS">Determine if datasource variables should be included by default in the formula evaluation. 
    ''' False means datasource variables should be explicitly used in the formula as context.BLAH, to distinguish from variables with the same name
    ''' </param>
    ''' <returns>the result of the evaluation, as a string object</returns>  
    ''' <seealso cref="EvaluateFormula_Base"></seealso>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS as Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

    End Function

    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Page_InitializeEventHandlers_Base(sender, e)
    
    End Sub
    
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
    
    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    
    End Sub
    
    Public Overrides Sub SetControl(control As String)
        SetControl_Base(control)
    
    End Sub
    
    Public Sub ModifyMenuItem(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
        ModifyMenuItem_Base(sender, e)
    
    End Sub

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

    #End Region

    
    #Region "Event Handlers"
    
    
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        AddHandler Me.MultiLevelMenu.MenuItemDataBound, AddressOf Me.ModifyMenuItem
        ClearControlsFromSession()

        HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"


    End Sub
    
    Private Sub Base_RegisterPostback()
    End Sub 
    
        
    ''' <summary>
    ''' Handles the page load event for you to write code related to the page.
    ''' </summary>
    ''' <param name="sender">the source, i.e., the page</param>                      
    ''' <param name="e">the Event arguments</param>         
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load data if this is not a postback, or if this is a child window or geolocation postback.
        Dim isPostBackValue As Boolean = Me.IsPostBack
    
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
            LoadData()
        End If
    End Sub

    #End Region
   
    #Region "Web Methods"
    
    Public Overloads Shared Function GetRecordFieldValue_Base(tableName As String, recordID As String, columnName As String, fieldName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If

        Dim finalString As [String] = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        finalString = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(finalString)

        Dim returnData(6) As Object
        returnData(0) = title
        returnData(1) = closeBtnText
        returnData(2) = finalString
        returnData(3) = persist
        returnData(4) = popupWindowWidth
        returnData(5) = popupWindowHeight
        returnData(6) = popupWindowScrollBar
        Return returnData
    End Function

    Public Overloads Shared Function GetImage_Base(tableName As String, recordID As String, columnName As String, title As String, closeBtnText As String, persist As Boolean, popupWindowHeight As Integer, popupWindowWidth As Integer, popupWindowScrollBar As Boolean) As Object()
        Dim imageUrl As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
        Dim returnData(7) As Object
        returnData(0) = title
        returnData(1) = closeBtnText
        returnData(2) = imageUrl
        returnData(3) = persist
        returnData(4) = popupWindowWidth
        returnData(5) = popupWindowHeight
        returnData(6) = popupWindowScrollBar
        Return returnData
    End Function

    #End Region

    Public Sub SetControl_Base(ByVal control As String)
    End Sub
    
    Protected Sub SaveControlsToSession_Base()
        MyBase.SaveControlsToSession()
    
    End Sub
    
    Protected Sub ClearControlsFromSession_Base()
        MyBase.ClearControlsFromSession()
    
    End Sub
    
    Protected Sub LoadViewState_Base(savedState As Object)
        MyBase.LoadViewState(savedState)
    
    End Sub
    
    Protected Function SaveViewState_Base() As Object
        Return MyBase.SaveViewState()
    
    End Function
    
        
    ''' <summary>
    ''' Called when databinding. Replaces resource tokens in the menu item text and tooltip
    ''' and sets the menu item image.
    ''' </summary>
    ''' <param name="sender">The menu.</param>
    ''' <param name="e">the Event arguments</param>
    Public Sub ModifyMenuItem_Base(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
        e.Item.Text = ReplaceTextWithResourceValue(e.Item.Text)
        e.Item.ToolTip = ReplaceTextWithResourceValue(e.Item.ToolTip)

        Dim imageUrl As String = CType(e.Item.DataItem, System.Web.SiteMapNode)("imageUrl")
        If imageUrl IsNot Nothing AndAlso Not imageUrl.Trim.Equals("") Then
            e.Item.ImageUrl = imageUrl
        End If
    End Sub

    Private Function ReplaceTextWithResourceValue(value As String) As String
        Dim leftBraceRegex As New Regex("{")

        While leftBraceRegex.IsMatch(value)
            Dim leftBraceMatch As Match = leftBraceRegex.Match(value)
            Dim posLeftBrace As Integer = leftBraceMatch.Index + leftBraceMatch.Length

            If value.IndexOf("}"c, posLeftBrace) >= 0 Then
                Dim posRightBrace As Integer = value.IndexOf("}"c, posLeftBrace)

                Dim key As [String] = value.Substring(posLeftBrace, posRightBrace - posLeftBrace)
                value = value.Replace(value.Substring(posLeftBrace - 1, posRightBrace - posLeftBrace + 2), GetResourceValue(key, "JobApplicationSystem"))
            Else
                Exit While
            End If
        End While

        Return value
    End Function
    
        
    ''' <summary>
    ''' Handles the page preRender event for you to handle page specific tasks before the page is rendered.
    ''' </summary>
    ''' <param name="sender">the source, i.e., the page</param>                      
    ''' <param name="e">the Event arguments</param>     
    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    
    End Sub
    
        
    ''' <summary>
    ''' Loads data for all controls on panel.
    '''
    ''' <seealso cref="LoadData"></seealso>
    ''' </summary>  
    Public Sub LoadData_Base()
        Try
            'Begin a transaction
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                BaseClasses.Utils.DbUtils.StartTransaction()
            End If
            
            Me.DataBind()


        Catch ex As Exception
          
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

        Finally
        
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                BaseClasses.Utils.DbUtils.EndTransaction()
            End If
    
        End Try
        
        
    End Sub
    
        
    ''' <summary>
    ''' Evaluates the formula, including replacing any field names with respective values.
    '''
    ''' </summary>
    ''' <param name="formula">the formula to evaluate</param>  
    ''' <param name="dataSourceForEvaluate">the record used as the datasource for the evaluation</param>  
    ''' <param name="format">a formatting expression used to convert the return value to string</param>  
    ''' <param name="variables">any variables that should be used in the formula, expressed as an ID/Value Object Array object</param>
    ''' <param name="includeDS">Determine if datasource variables should be included by default in the formula evaluation. 
    ''' False means datasource variables should be explicitly used in the formula as context.BLAH, to distinguish from variables with the same name
    ''' </param>
    ''' <returns>the result of the evaluation, as a string object</returns>  
    ''' <seealso cref="EvaluateFormula"></seealso>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS as Boolean) As String
        Dim evaluator As New FormulaEvaluator
        Dim value As Object
          
        If (Not variables Is Nothing) Then
            For Each  keypair As KeyValuePair(Of String, Object) In variables
                evaluator.Variables.Add(keypair.Key, keypair.Value)
            Next
        End If
        
        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate
        
        value = evaluator.Evaluate(formula)
        If (value Is Nothing) Then
            Return ""
        End If  
        
        
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If
            
         
        Return value.ToString()

    End Function

    
        
    ''' <summary>
    ''' Evaluates the formula, including replacing any field names with respective values.
    '''
    ''' </summary>
    ''' <param name="formula">the formula to evaluate</param>  
    ''' <param name="dataSourceForEvaluate">the record used as the datasource for the evaluation</param>  
    ''' <param name="format">a formatting expression used to convert the return value to string</param>  
    ''' <param name="variables">any variables that should be used in the formula, expressed as an ID/Value Object Array object</param>
    ''' <returns>the result of the evaluation, as a string object</returns>  
    ''' <seealso cref="EvaluateFormula"></seealso>
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true)
    End Function
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true)
    End Function

        
    ''' <summary>
    ''' Evaluates the formula, including replacing any field names with respective values.
    '''
    ''' </summary>
    ''' <param name="formula">the formula to evaluate</param>  
    ''' <param name="includeDS">Determine if datasource variables should be included by default in the formula evaluation. 
    ''' False means datasource variables should be explicitly used in the formula as context.BLAH, to distinguish from variables with the same name
    ''' </param>
    ''' <returns>the result of the evaluation, as a string object</returns>  
    ''' <seealso cref="EvaluateFormula"></seealso>
    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS as Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function
    
        
    ''' <summary>
    ''' Evaluates the formula, including replacing any field names with respective values.
    '''
    ''' </summary>
    ''' <param name="formula">the formula to evaluate</param>  
    ''' <returns>the result of the evaluation, as a string object</returns>  
    ''' <seealso cref="EvaluateFormula"></seealso>
    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

    
        
    ''' <summary>
    ''' MultiLevelMenu is of type System.Web.UI.WebControls.Menu
    ''' </summary>   
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), _
    DefaultValue(""), _
    Category("Behavior"), _
    Bindable(True), _
    NotifyParentPropertyAttribute(True)> _
    Public ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu Implements JobApplicationSystem.UI.IMenu3.MultiLevelMenu
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MultiLevelMenu"), System.Web.UI.WebControls.Menu)
        End Get   
    End Property

    
    
    Public Overrides Property Visible() As Boolean Implements JobApplicationSystem.UI.IMenu3.Visible
        Get
            return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
    
    
           
    ''' <summary>
    ''' Strongly types the page of derived form
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property   
    
    
End Class
