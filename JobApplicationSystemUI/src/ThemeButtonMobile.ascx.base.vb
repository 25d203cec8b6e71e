#Region "Imports statements"

Option Strict On
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections
Imports System.Collections.Generic

#End Region


Partial Public Class ThemeButtonMobile
              Inherits BaseApplicationUserControl
#Region "Variables declaration"

    
    
    
    
#End Region
  
#Region "Event handlers"

    ''' <summary>
    ''' Runs at initialisation, in three steps. It registers Button_Click for the button's Click
    ''' event, empties the controls kept in session, then stores a fixed location value. The handler
    ''' must be attached before postback events are raised, and ASP.NET raises them after Load.
    ''' </summary>
    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs) 
        AddHandler Me.Button.Click, AddressOf Button_Click

        Me.ClearControlsFromSession() '  we clear the controls explicitly so that intialization and loading of controls from session happens properly.
        ' Every initialisation overwrites the session key "isd_geo_location" with an XML element
        ' whose error is LOCATION_ERROR_DISABLED, so an earlier value under that key does not
        ' carry into this request.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
    End Sub 'Page_InitializeEventHandlers

    Private Sub Base_RegisterPostback()

    End Sub
    
    Protected Overridable Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Data loads on the first request and on postbacks whose __EVENTTARGET is
        ' "ChildWindowPostBack" or "isd_geo_location". Any other postback takes the empty branch
        ' and keeps the values restored from view state; a click on Button, whose target is the
        ' button's own ID, is one such postback.
        If Me.IsPostBack AndAlso Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack")) AndAlso Not ((Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
        Else
            Me.LoadData()

          
        End If


    End Sub 'Page_Load

    ''' <summary>
    ''' recordID is URL-decoded before the lookup, so "7%2F2" becomes "7/2". The field value is then
    ''' HTML-encoded and packed together with the popup settings.
    ''' </summary>
    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        If Not IsNothing(recordID) Then
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If
        Dim content As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        content = NetUtils.EncodeStringForHtmlDisplay(content)

        ' Seven slots, indices 0 to 6: title, close text, content, persist, then width at 4 and
        ' height at 5 (the reverse of the parameter order), and scrollbar at 6.
        Dim values(6) As Object
        values(0) = title
        values(1) = closeBtnText
        values(2) = content
        values(3) = persist
        values(4) = popupWindowWidth
        values(5) = popupWindowHeight
        values(6) = popupWindowScrollBar
        Return values
    End Function

    ''' <summary>
    ''' Returns the same layout as GetRecordFieldValue_Base, but the content is an IMG tag served by
    ''' ExportFieldValue.aspx, and the array has eight slots whose last one stays Nothing.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Dim content As String
        Dim values(7) As Object
        ' The joined URL is attribute-encoded as a whole. For table T, column C and record 5, src
        ' reads ../Shared/ExportFieldValue.aspx?Table=T&amp;Field=C&amp;Record=5.
        content = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""" & System.Web.HttpUtility.HtmlAttributeEncode("../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID) & """/>"
        values(0) = title
        values(1) = closeBtnText
        values(2) = content
        values(3) = persist
        values(4) = popupWindowWidth
        values(5) = popupWindowHeight
        values(6) = popupWindowScrollBar
        Return values
    End Function

    Public Sub SetControl_Base(ByVal control As String)

    End Sub

    ''' <summary>
    ''' These _Base members reach the base class through MyBase. That lets an override of the same
    ''' member forward here without calling itself again.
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


#End Region
  
#Region "Helper Functions"

    ''' <summary>
    ''' Start and End use the same request test as Page_Load, and End runs in Finally. Each
    ''' StartTransaction is therefore paired with one EndTransaction, even when DataBind or
    ''' SetButton throws.
    ''' </summary>
    Public Sub LoadData_Base()
	    Try

            ' Load data from each DataSource.

            If Me.IsPostBack AndAlso Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack")) AndAlso Not ((Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
            Else
                DbUtils.StartTransaction
            End If
  
            Me.DataBind()
        
            ' setting other buttons.
            Me.SetButton()


        Catch ex As Exception
            ' The message is shown to the user as a script alert keyed "Page_Load_Error_Message"
            ' and is not rethrown, so the page goes on rendering.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            If Me.IsPostBack AndAlso Not ((Me.Request("__EVENTTARGET") = "ChildWindowPostBack")) AndAlso Not ((Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
            Else
                DbUtils.EndTransaction
            End If
        End Try
        
    End Sub

    ''' <summary>
    ''' Each call builds a new FormulaEvaluator and fills it with the variables, this control as
    ''' caller and the record as data source. A Nothing result becomes an empty string.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Dim eval As New FormulaEvaluator(Nothing)
    
        If(Not (variables Is Nothing))Then
            ' Add the set of predefined variables. Currently we are not using this feature.
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            Do While enumerator.MoveNext()
                eval.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            Loop
        End If
        
        eval.CallingControl = Me
     
        eval.DataSource = dataSourceForEvaluate
        
        Dim retVal As Object = eval.Evaluate(formula) 
       
        ' null check
        If(retVal Is Nothing)Then
            Return ""
        End If

        If(Not String.IsNullOrEmpty(format))Then
            ' With format "N2", "=Price*2" is formatted here, while "=Format(Price, "C")" contains
            ' "Format(" and is returned through ToString. The search is case-sensitive.
            If(String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retVal, format)
            End If

        End If
           
        Return retVal.ToString()
      
    End Function

    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function
 
    ''' <summary>
    ''' The shorter overloads all call the five-argument EvaluateFormula and fill in the missing
    ''' arguments: no record, vbNullString as format (so no formatting), no variables, and includeDS
    ''' True unless it is passed.
    ''' </summary>
    Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    
        Return EvaluateFormula(formula, dataSourceForEvaluate, vbNullString, Nothing, True)
    End Function
    
    Public Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    
        Return EvaluateFormula(formula, Nothing, vbNullString, Nothing, includeDS)
    End Function
    
    Public Overloads Function EvaluateFormula(ByVal formula As String) As String
    
        Return EvaluateFormula(formula, Nothing, vbNullString, Nothing, True)
    End Function
    
    
            
#End Region

#Region "Control Methods"

    Public Sub SetButton_Base() 

    
    End Sub

    
    Public Sub Button_Click_Base(ByVal sender As Object, ByVal args As System.EventArgs) 
   
        Try

             
        Catch ex As Exception
            ' An exception raised in the Try marks the page with ErrorOnPage, and its message goes
            ' to the user as an alert instead of propagating.
            Me.Page.ErrorOnPage = True
        
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
             
        End Try
        
    End Sub

   
#End Region

#Region "Properties"

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content),  _
     System.ComponentModel.DefaultValue(""),  _
     System.ComponentModel.Category("Behavior"),  _
     System.ComponentModel.Bindable(True),  _
     System.ComponentModel.NotifyParentProperty(True)>  _
    Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IThemeButtonMobile.Button
        Get
            ' Searched by ID "_Button" on every access, with no caching. CType throws if the
            ' control found is not a LinkButton.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public Overrides Property Visible() As Boolean Implements IThemeButtonMobile.Visible
        Get
          Return MyBase.Visible
        End Get
        Set
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Parent Page for this control.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Hides the inherited Page behind a typed one. CType throws if the hosting page is not
            ' a BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class
