#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region
  
  
''' <summary>
''' Pager control whose page buttons, page-size box and size selector are found by ID in its
''' template. Its wrapper members forward to _Base methods, where the page-size logic lives.
''' </summary>
Public Class PaginationModern
        Inherits JobApplicationSystem.UI.BaseApplicationUserControl

        Implements IPaginationModern
    
        ''' <summary>
        ''' The delegate binds to the private five-argument EvaluateFormula. That forwards to the
        ''' overridable EvaluateFormula_Base, so overriding the _Base method changes what holders of
        ''' the delegate get.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

    

        Public Overloads Sub LoadData() Implements IPaginationModern.LoadData
          
        ' LoadData_Base decides on its own whether to open a transaction, using the same
        ' first-load or special-postback test that Page_Load applies.
        Me.LoadData_Base()
    End Sub
    
            
        Private Function  EvaluateFormula( _
            ByVal formula As String,  _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
            ByVal format As String,  _
            ByVal variables As IDictionary( Of String, Object),  _
            ByVal includeDS As Boolean)  As String
                
        ' Every EvaluateFormula overload below ends up here and then in EvaluateFormula_Base.
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

    End Function
    
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Unlike Menu_Item, Init attaches no click handlers here. The pager buttons are only
        ' exposed through the properties below, so whoever handles their events must wire them.
        Me.Page_InitializeEventHandlers_Base(sender, e)
        ' Write your own code here. 

    End Sub

          
    Protected Overrides Sub SaveControlsToSession()
        ' Routes through SaveControlsToSession_Base to the base class, keeping the same override
        ' point as the other state hooks.
        Me.SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        Me.ClearControlsFromSession_Base()

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        ' Reading and saving view state both pass straight to the base class through the _Base
        ' methods. This control adds no state of its own.
        Me.LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return Me.SaveViewState_Base()
    End Function

    

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after postback events, so Page_PreRender_Base syncs the size selector
        ' with whatever page size those events left in the text box.
        Me.Page_PreRender_Base(sender, e)
        ' Write your own code here. 

    End Sub

    

    Public Function GetCurrentPageSize() As Integer Implements JobApplicationSystem.UI.IPaginationModern.GetCurrentPageSize
        ' Returns the selector's value first, then the text box's, else 1. See
        ' GetCurrentPageSize_Base for parse failures.
        Return Me.GetCurrentPageSize_Base()
    End Function

    Public Overrides Sub SetControl(ByVal control As String)
        Me.SetControl_Base(control)
    End Sub

    
        
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' A static page method with no instance state. Its array order is set in
            ' GetRecordFieldValue_Base.
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText,  persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function
        
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function
        
    
    
         Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
             MyBase.BasePage_PreRender(sender, e)
        ' Runs after the base pre-render work. Base_RegisterPostback has an empty body.
        Me.Base_RegisterPostback()

         End Sub

         Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
             ' Calls the overridable ClearControlsFromSession on every Init. It then resets the
             ' isd_geo_location session value to an XML marker carrying a disabled-location error.
             Me.ClearControlsFromSession()
             ' Clear previous location use when exporting the Grid.
             System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

         End Sub
              Private Sub Base_RegisterPostback()
         End Sub

        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

            ' Load the data on first display, or after a child window or location postback.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' Ordinary postbacks, such as a page-button click, skip this, so the controls keep
                ' their posted and view state values.
                Me.LoadData()
            End If
        End Sub
    
        Public Shared Overloads Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID is URL-decoded before lookup, so %2C reaches GetFieldData as a comma. A
        ' Nothing ID is passed on undecoded.
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim html As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
        html = NetUtils.EncodeStringForHtmlDisplay(html)
        
        ' Seven elements in this order: title, close text, encoded field HTML, persist, width,
        ' height, scroll bar. Width precedes height, the reverse of the parameter order.
        Return New Object() {title,closeBtnText,html, persist,popupWindowWidth,popupWindowHeight, popupWindowScrollBar}
    
    End Function

        Public Shared Overloads Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        
        ' Table and field are URL-encoded as query values, and the record ID is appended as
        ' received.
        Dim src As String = "../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.UrlEncode(tableName) & "&Field=" & System.Web.HttpUtility.UrlEncode(columnName) & "&Record=" & recordID
        ' The whole URL is attribute-encoded for src, so each & separator is written as &amp; and
        ' browsers read it back as &.
        Dim html As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode(src) & """/>"
        ' Eight elements: the first seven match GetRecordFieldValue_Base, and the last is Nothing.
        Return New Object() {title,closeBtnText,html, persist,popupWindowWidth,popupWindowHeight, popupWindowScrollBar, Nothing}
    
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

            
     Public Sub Page_PreRender_Base (ByVal sender As Object, ByVal e As EventArgs)
        
        Dim sizeSelector As DropDownList = CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), DropDownList)
        Dim sizeBox As TextBox = CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), TextBox)
        
        
        ' Nothing changes unless both controls exist and the size box holds text. An empty size
        ' box leaves the selector as it is.
        If Not IsNothing(sizeSelector) AndAlso Not IsNothing(sizeBox) AndAlso sizeBox.Text <> "" Then
            ' Add the current page size to the page size drop down if it isn't already present
            If IsNothing(sizeSelector.Items.FindByText(sizeBox.Text)) Then
                Dim i As Integer = 0
                For Each item As ListItem In sizeSelector.Items
                    ' The loop finds the first item whose value is numerically larger, assuming
                    ' plain digit strings. At equal length, string order matches number order, and
                    ' a longer string is larger. With items 5, 10, 25, 50 and size 15: 5 and 10
                    ' pass, 25 stops the loop with i = 2.
                    If item.Value > sizeBox.Text AndAlso item.Value.Length = sizeBox.Text.Length Then
                        Exit For
                    ElseIf item.Value.Length > sizeBox.Text.Length Then
                        Exit For
                    End If
                    i += 1
                Next
                
                ' The new entry is inserted at index i, giving 5, 10, 15, 25, 50 in the example.
                ' If no larger item exists, i equals the item count and the size is appended.
                ' Insert(Integer, String) uses the string as both text and value.
                sizeSelector.Items.Insert(i, sizeBox.Text)
            End If
            
            ' Set this page's size in the drop down
            sizeSelector.Text = sizeBox.Text            
        End If
    End Sub

    Public Function GetCurrentPageSize_Base() As Integer
        Dim sizeSelector As DropDownList = CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), DropDownList)
        Dim sizeBox As TextBox = CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), TextBox)
        
        ' The selector takes precedence over the text box. Integer.Parse throws FormatException on
        ' an empty or non-numeric value, so callers see that exception.
        If sizeSelector IsNot Nothing Then
            Return Integer.Parse(sizeSelector.SelectedValue)
        End If
        
        If sizeBox IsNot Nothing Then
            Return Integer.Parse(sizeBox.Text)
        End If
        
        ' Reached only when the template has neither control, so the page size defaults to 1.
        Return 1
        
    End Function

    Public Sub LoadData_Base()

        Try
            
            ' StartTransaction and the EndTransaction in Finally use identical tests, so a
            ' transaction is ended only when this call began one. Keep both conditions in step.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' Start transaction.
                DbUtils.StartTransaction()
            End If

            ' Unlike Menu_Item, no button setup follows the bind.
            Me.DataBind()
        Catch ex As Exception
            ' Binding errors are shown as a script alert keyed Page_Load_Error_Message instead of
            ' propagating. The Finally block still runs.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            
            ' Write your own error handling code in here.
            ' Use ex to get the exception message, and ex.InnerException to get the inner exception message. 
                        
        Finally
            
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                ' Commit the transaction started above. Let exceptions percolate from here
                DbUtils.EndTransaction()
            End If

        End Try

    End Sub

    
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        
        ' A fresh evaluator per call, so caller variables never carry over between evaluations.
        ' Passing Nothing for variables adds none.
        Dim eval As New FormulaEvaluator(Nothing)
        
        If variables IsNot Nothing Then
            For Each entry As KeyValuePair(Of String, Object) In variables
                eval.Variables.Add(entry.Key, entry.Value)
            Next
        End If
        
        eval.CallingControl = Me
        eval.DataSource = dataSourceForEvaluate
        
        Dim retObj As Object = eval.Evaluate(formula)
        
        ' A Nothing result becomes the empty string. A format is applied only when the formula
        ' contains no case-sensitive Format( call, so formula Price with format C is formatted,
        ' but Format(Price, "C") is returned as its string.
        If retObj Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) Then
            If (String.IsNullOrEmpty(formula)) OrElse  formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retObj, format)
            End If
        End If
        
        Return retObj.ToString()
    End Function
    
    Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        ' This and the overloads below fill defaults: no record, no format, no variables and
        ' includeDS True unless given.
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
    

#Region " Public properties for every control in PaginationModern "
    
      
    ''' <summary>
    ''' Unlike the properties below, the selector has no Implements clause, so it is not reachable
    ''' through IPaginationModern. Page_PreRender_Base and GetCurrentPageSize_Base look it up
    ''' directly.
    ''' </summary>
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property PageSizeSelector() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property CurrentPage() As System.Web.UI.WebControls.TextBox Implements IPaginationModern.CurrentPage
        Get
            ' Each of these properties searches the template by ID on every read. The result is
            ' Nothing when the ID is absent, and the cast throws if a control with that ID has a
            ' different type.
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_CurrentPage"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton Implements IPaginationModern.FirstPage
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_FirstPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton Implements IPaginationModern.LastPage
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_LastPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton Implements IPaginationModern.NextPage
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_NextPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox Implements IPaginationModern.PageSize
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton Implements IPaginationModern.PageSizeButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

      
    <Bindable(True), _
    DefaultValue(""), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
    NotifyParentProperty(True), _
    Category("Behavior")> _
    Public ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton Implements IPaginationModern.PreviousPage
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "_PreviousPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

#End Region

    
        
    ''' <summary>
    ''' Only forwards to the base Visible.
    ''' </summary>
    Public Overloads Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible 
        End Get
        Set
            MyBase.Visible = value 
        End Set
    End Property
      
    ''' <summary>
    ''' Casts the base Page to BaseApplicationPage. On any other page type the cast throws
    ''' InvalidCastException.
    ''' </summary>
    Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
        
    End Property
    
End Class
  
