#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business


#End Region

  
  
''' <summary>
''' User control that is included in a page; each lifecycle override and interface member forwards
''' to a matching _Base method, and those call the inherited implementation or hold this component's
''' own logic.
''' </summary>
Public Class IncludeComponent
        Inherits BaseApplicationUserControl
  Implements IIncludeComponent
  
#Region "Section 1: Do not modify this section."
        
    ''' <summary>
    ''' Exposes the private five-argument EvaluateFormula as a delegate, so data-source code outside
    ''' this class can evaluate formulas in this control's context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    
    ''' <summary>
    ''' Data loading happens in LoadData_Base, which binds the control inside a database
    ''' transaction.
    ''' </summary>
    Public Sub LoadData()
    
            Me.LoadData_Base()
    
      End Sub
  
    ''' <summary>
    ''' The public EvaluateFormula overloads fill in defaults and route to this overload, which
    ''' hands off to EvaluateFormula_Base.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

        
#End Region

#Region "Section 2: Do not delete or rename existing event handlers."

    
        ''' <summary>
        ''' Runs on Init, before Load, so the session values set in
        ''' Page_InitializeEventHandlers_Base are in place when Page_Load binds data.
        ''' </summary>
        Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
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

        
        Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Me.Page_PreRender_Base(sender, e)
        End Sub

        
        ''' <summary>
        ''' Satisfies IIncludeComponent.SaveData, so a host page can ask the component to save.
        ''' </summary>
        Public Overrides Sub SaveData() Implements IIncludeComponent.SaveData
            Me.SaveData_Base()
        End Sub

        
        Public Overrides Sub SetControl(ByVal control As String)
            Me.SetControl_Base(control)
        End Sub

        
        ''' <summary>
        ''' Page method that client script can call without a full postback; it returns the popup
        ''' settings and the field text as an array.
        ''' </summary>
        <System.Web.Services.WebMethod()>
Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        
        ''' <summary>
        ''' Page method like GetRecordFieldValue, except that the returned content is an image tag
        ''' instead of field text.
        ''' </summary>
        <System.Web.Services.WebMethod()>
Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function


#End Region

#Region "Section 3: You may modify the following section."

        
        
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Dim IsCallBack As Boolean = Me.IsPostBack

            ' Data binds only on the first request or on a postback whose event target is
            ' ChildWindowPostBack or isd_geo_location; other postbacks keep their state from view
            ' state. LoadData_Base tests the same condition again.
            If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
                Me.LoadData()
            End If
    End Sub

    
    ''' <summary>
    ''' Registers postbacks after the base pre-render work has run.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
      MyBase.BasePage_PreRender(sender, e)
      Me.Base_RegisterPostback()
    End Sub

#End Region

#Region "Code for this Component"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
      Me.ClearControlsFromSession()
      ' Overwritten on every Init with an XML fragment that reports location as disabled, so a
      ' value from an earlier request does not carry over.
      System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    End Sub

 Private Sub Base_RegisterPostback()
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' The client may send the record id URL-encoded, so it is decoded first; a null id is
            ' passed on unchanged.
            If Not IsNothing(recordID) Then
                recordID = HttpUtility.UrlDecode(recordID)
            End If
            Dim fieldData As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            ' HTML display encoding is applied to the field text on the server, before it is
            ' returned to the caller.
            fieldData = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldData)
            ' Slot order is title, close text, content, persist, width, height, scrollbar; width
            ' comes before height, the reverse of the parameter order. For example, a height of
            ' 400 and a width of 600 give 600 in index 4 and 400 in index 5.
            Return New Object(6) {title, closeBtnText, fieldData, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Each value is attribute-encoded before it goes into the tag. For example, table
            ' Jobs, column Photo and record 5 give
            ' src="../Shared/ExportFieldValue.aspx?Table=Jobs&Field=Photo&Record=5".
            Dim image_path As String = "<IMG alt =""" + HttpUtility.HtmlAttributeEncode(title) + """ src =""../Shared/ExportFieldValue.aspx?Table=" + HttpUtility.HtmlAttributeEncode(tableName) + "&Field=" + HttpUtility.HtmlAttributeEncode(columnName) + "&Record=" + HttpUtility.HtmlAttributeEncode(recordID) + """/>"
            ' Uses the same first seven slots as GetRecordFieldValue_Base, plus an eighth slot set
            ' to Nothing.
            Return New Object(7) {title, closeBtnText, image_path, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function
    Public Sub SetControl_Base(ByVal control As String)
    End Sub

        Public Sub SaveData_Base()
              
        End Sub


#End Region

#Region "Base Class Dependencies"

        ''' <summary>
        ''' The _Base methods in this region pass straight through to the inherited control, which
        ''' handles session and view state.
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

        Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

        
    Public Sub LoadData_Base()
      Try
        
        ' The transaction opens under the same condition Page_Load uses, so it opens only when
        ' data is actually loaded.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
          BaseClasses.Utils.DbUtils.StartTransaction()
        End If

           ' Binding runs inside the transaction so that data reads during binding share it.
           Me.DataBind()

      Catch ex As Exception
        ' Errors are not rethrown; the exception message is shown to the user as a script alert.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
      Finally
        ' Uses the same test as the start, so EndTransaction pairs with StartTransaction even when
        ' binding throws. The request values do not change within one request, so both tests
        ' agree.
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
          BaseClasses.Utils.DbUtils.EndTransaction()
        End If
      End Try
    End Sub

        Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' A new evaluator is built for each call and given a copy of the caller's variables; a
            ' null dictionary simply adds none.
            Dim eval As New FormulaEvaluator(Nothing)
            If (Not variables Is Nothing) Then
                Dim dictEnumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While dictEnumerator.MoveNext
                    eval.Variables.Add(dictEnumerator.Current.Key, dictEnumerator.Current.Value)
                Loop
            End If
            ' The calling control and the record are the context the formula is evaluated against.
            eval.CallingControl = Me
            eval.DataSource = dataSourceForEvaluate
            Dim value As Object = eval.Evaluate(formula)
            ' When the result is Nothing, an empty string is returned instead of the text
            ' "Nothing" or an exception.
            If (value Is Nothing) Then
                Return String.Empty
            End If
            If (Not String.IsNullOrEmpty(format)) Then
                ' The format is applied only when the formula does not already call Format(, so
                ' the value is not formatted twice. For example, "Format(Salary, ...)" with format
                ' "C" returns value.ToString, while "Salary" with "C" goes through
                ' BaseFormulaUtilsGEN.Format.
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                    Return BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If
            ' Return value as string 
            Return value.ToString
        End Function

        ''' <summary>
        ''' Every shorter overload fills in Nothing for the missing arguments and passes includeDS
        ''' as True, except the overload that takes includeDS explicitly.
        ''' </summary>
        Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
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


#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Shadows Page with the host cast to BaseApplicationPage; CType throws
        ''' InvalidCastException if the control sits on any other kind of page.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

        ''' <summary>
        ''' Implements IIncludeComponent.Visible by reading and writing the inherited Visible
        ''' property directly.
        ''' </summary>
        Public Overrides Property Visible() As Boolean Implements IIncludeComponent.Visible
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Visible = Value
            End Set
        End Property

#End Region

    End Class
    
