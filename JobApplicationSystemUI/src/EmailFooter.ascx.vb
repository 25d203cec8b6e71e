Public Class EmailFooter
  Inherits JobApplicationSystem.UI.BaseApplicationUserControl
  Implements IEmailFooter

#Region "Event Handlers"
' No Events Handlers ...
#End Region

#Region "Section 1: Do not modify this section."

  ''' <summary>
  ''' Bound with AddressOf, so the compiler picks the EvaluateFormula overload whose signature
  ''' matches the delegate type; code invoking this field ends in EvaluateFormula_Base just as the
  ''' direct calls do.
  ''' </summary>
  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
  
  
  ''' <summary>
  ''' Called by Page_Load; the transaction and error handling it relies on are in LoadData_Base.
  ''' </summary>
  Public Sub LoadData()
    LoadData_Base()
  End Sub

  ''' <summary>
  ''' Every other EvaluateFormula overload fills in defaults and arrives here. The work is done in
  ''' the overridable EvaluateFormula_Base, so a derived class changes evaluation there rather than
  ''' here.
  ''' </summary>
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    
    Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
  
  End Function

  ''' <summary>
  ''' Runs on the control's Init event, which comes before Load, so the session cleanup and location
  ''' value are in place before Page_Load decides whether to bind.
  ''' </summary>
  Public Sub Page_InitializeEventHandlers(sender As Object, e As EventArgs) Handles Me.Init
    
   Page_InitializeEventHandlers_Base(sender, e)
  
  End Sub

  
    
  ''' <summary>
  ''' This override and ClearControlsFromSession forward to _Base methods that reach the inherited
  ''' implementation, which keeps the override chain from calling itself.
  ''' </summary>
  Protected Overrides Sub SaveControlsToSession()
    SaveControlsToSession_Base()
  End Sub
  
  Protected Overrides Sub ClearControlsFromSession()
    ClearControlsFromSession_Base()
  End Sub

  
    
  ''' <summary>
  ''' View state is loaded and saved by the base class unchanged; this override and SaveViewState
  ''' only route through the _Base pair.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    LoadViewState_Base(savedState)
  End Sub
  
  Protected Overrides Function SaveViewState() As Object
    Return SaveViewState_Base()
  End Function
  
  
  Public Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    
   Page_PreRender_Base(sender, e)
  
  End Sub

  Public Overrides Sub SetControl(ByVal control As String) 
    
   SetControl_Base(control)
 
  End Sub

#Region "Ajax Webmethods"      

  ''' <summary>
  ''' Shared, so it touches no instance of the control; every argument is passed through to
  ''' GetRecordFieldValue_Base and that array is returned as is.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetRecordFieldValue(ByVal tableName As String, _
                                             ByVal recordID As String, _
                                             ByVal columnName As String, _
                                             ByVal fieldName As String, _
                                             ByVal title As String, _
                                             ByVal closeBtnText As String, _
                                             ByVal persist As Boolean, _
                                             ByVal popupWindowHeight As Integer, _
                                             ByVal popupWindowWidth As Integer, _
                                             ByVal popupWindowScrollBar As Boolean) As Object()
                                                                                        
    Return GetRecordFieldValue_Base(tableName, _
                                    recordID, _
                                    columnName, _
                                    fieldName, _
                                    title, _
                                    closeBtnText, _
                                    persist, _
                                    popupWindowHeight, _
                                    popupWindowWidth, _
                                    popupWindowScrollBar)

  End Function

  ''' <summary>
  ''' Shared pass-through to GetImage_Base; it takes no fieldName, unlike GetRecordFieldValue, and
  ''' its result array has one more element.
  ''' </summary>
  <System.Web.Services.WebMethod()> _
  Public Shared Function GetImage(ByVal tableName As String, _
                                  ByVal recordID As String, _
                                  ByVal columnName As String, _
                                  ByVal title As String, _
                                  ByVal closeBtnText As String, _
                                  ByVal persist As Boolean, _
                                  ByVal popupWindowHeight As Integer, _
                                  ByVal popupWindowWidth As Integer, _
                                  ByVal popupWindowScrollBar As Boolean) As Object()
                                                                              
    Return GetImage_Base(tableName, _
                         recordID, _
                         columnName, _
                         title, _
                         closeBtnText, _
                         persist, _
                         popupWindowHeight, _
                         popupWindowWidth, _
                         popupWindowScrollBar)

  End Function
#End Region

#End Region

  ''' <summary>
  ''' The inherited pre-render logic runs before Base_RegisterPostback, so any registration done
  ''' there happens after the base class has finished.
  ''' </summary>
  Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
    MyBase.BasePage_PreRender(sender, e)

    Base_RegisterPostback()

  End Sub
  
  ''' <summary>
  ''' Called from the Init handler on every request, postback or not, so the isd_geo_location
  ''' session value is overwritten each time with the same fixed string.
  ''' </summary>
  Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As EventArgs)
  
    ' Goes through the overridable ClearControlsFromSession, so a derived override would run here;
    ' in this class it reaches the base implementation through ClearControlsFromSession_Base.
    ClearControlsFromSession()

    ' *** START CUSTOMIZATION ***
    ' *** END CUSTOMIZATION ***
    
  
    ' Apply "Geolocation" authentication rule.
    ' Set session variable to the location string.
    System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

  End Sub

  Private Sub Base_RegisterPostback()
    
  End Sub
  ''' <summary>
  ''' The If branch is empty, so binding happens only in the Else branch and an ordinary postback
  ''' does not call LoadData.
  ''' </summary>
  Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
  
                          ' Example: a first GET has IsPostBack False and goes to Else; a postback
                          ' with __EVENTTARGET equal to ChildWindowPostBack also goes to Else; a
                          ' postback with no __EVENTTARGET compares Nothing as an empty string,
                          ' matches the If and binds nothing.
                          If Me.IsPostBack = True AndAlso Request("__EVENTTARGET") <> "ChildWindowPostBack" AndAlso _
                            Request("__EVENTTARGET") <> "isd_geo_location" Then
                            
                          Else
                            
                            ' LoadData_Base repeats this same test to decide whether to open a
                            ' transaction.
                            LoadData()
                          
    End If
    
    
    
  End Sub
                      
  
#Region "Implementation of IEmailFooter interface"
  ''' <summary>
  ''' Reads one column of one record and returns it HTML-encoded for display, together with the
  ''' popup settings passed in.
  ''' </summary>
  Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, _
                                        ByVal recordID As String, _
                                        ByVal columnName As String, _
                                        ByVal fieldName As String, _
                                        ByVal title As String, _
                                        ByVal closeBtnText As String, _
                                        ByVal persist As Boolean, _
                                        ByVal popupWindowHeight As Integer, _
                                        ByVal popupWindowWidth As Integer, _
                                        ByVal popupWindowScrollBar As Boolean) As Object()

    ' UrlDecode turns escapes back into characters, so "A%20B" becomes "A B"; a Nothing id skips
    ' this and goes to GetFieldData unchanged.
    If Not IsNothing(recordID) Then
          recordID = System.Web.HttpUtility.UrlDecode(recordID)
    End If
    
    Dim fieldText As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, _
                                                                       recordID, _
                                                                       columnName)
    fieldText = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(fieldText)
    ' Slot order: 0 title, 1 close text, 2 encoded field text, 3 persist, 4 width, 5 height, 6
    ' scroll bar. Width comes before height here although the parameters list height first.
    Return New Object() {title, closeBtnText, fieldText, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}

  End Function

  ''' <summary>
  ''' Builds an IMG tag pointing at ExportFieldValue.aspx for the given table, column and record
  ''' instead of reading the data itself; recordID is not URL-decoded here, unlike in
  ''' GetRecordFieldValue_Base.
  ''' </summary>
  Public Shared Function GetImage_Base(ByVal tableName As String, _
                                       ByVal recordID As String, _
                                       ByVal columnName As String, _
                                       ByVal title As String, _
                                       ByVal closeBtnText As String, _
                                       ByVal persist As Boolean, _
                                       ByVal popupWindowHeight As Integer, _
                                       ByVal popupWindowWidth As Integer, _
                                       ByVal popupWindowScrollBar As Boolean) As Object()

    ' Each value is attribute-encoded before it goes into the tag. Example: tableName Jobs,
    ' columnName Photo, recordID 7 and title Logo give <IMG alt ="Logo" src
    ' ="../Shared/ExportFieldValue.aspx?Table=Jobs&Field=Photo&Record=7"/>, a path resolved
    ' relative to the current URL.
    Dim html As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & _
              """ src =""../Shared/ExportFieldValue.aspx?Table=" & _
              System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & _
              System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"
    ' The first seven slots match GetRecordFieldValue_Base, with the IMG tag in slot 2 and an
    ' eighth slot set to Nothing.
    Return New Object() {title, _
                         closeBtnText, _
                         html, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

  End Function

  Public Sub SetControl_Base(ByVal control As String)

  End Sub
          
  
  
    
  ''' <summary>
  ''' MyBase reaches the inherited method. A plain SaveControlsToSession call would land in this
  ''' class's override, which calls this method again, and would recurse without end.
  ''' </summary>
  Protected Sub SaveControlsToSession_Base()
    MyBase.SaveControlsToSession()
    
  End Sub
  
  Protected Sub ClearControlsFromSession_Base()
    MyBase.ClearControlsFromSession()
    
  End Sub
    
  ''' <summary>
  ''' MyBase is needed here too, because LoadViewState is overridden in this class and forwards to
  ''' this method.
  ''' </summary>
  Protected Sub LoadViewState_Base(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
    
  End Sub
  
  Protected Function SaveViewState_Base() As Object
    Return MyBase.SaveViewState
    
  End Function
  
  
  Public Sub Page_PreRender_Base(sender As Object, e As EventArgs)
    
  End Sub


  ''' <summary>
  ''' Runs DataBind inside a database transaction when fresh data is being loaded, and turns any
  ''' exception into a script alert instead of letting it propagate.
  ''' </summary>
  Public Sub LoadData_Base()
  
    Try
          
          ' Same test as in Page_Load, so it holds whenever Page_Load makes the call. Because it
          ' is repeated, a call to LoadData from elsewhere on an ordinary postback binds without
          ' opening a transaction.
          If Not Me.IsPostBack OrElse _
             Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse _
             Request("__EVENTTARGET") = "isd_geo_location" Then
              
              BaseClasses.Utils.DbUtils.StartTransaction
          End If
          
          ' Binds this control and its children; an exception here is handled by the Catch below.
          Me.DataBind()
          
        Catch ex As Exception
          ' The message is registered as a JavaScript alert under the key Page_Load_Error_Message,
          ' and the exception is not rethrown, so the request continues.
          BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		  
        Finally

          ' Re-checks the same condition so that EndTransaction is called in the same cases that
          ' called StartTransaction, including after an exception.
          If Not Me.IsPostBack OrElse _
             Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse _
             Request("__EVENTTARGET") = "isd_geo_location" Then
              
              BaseClasses.Utils.DbUtils.EndTransaction
          End If
          
        End Try


  End Sub

  ''' <summary>
  ''' Returns an empty string for a Nothing result, and otherwise the result as text. The text is
  ''' formatted when a format is given and the formula does not format itself.
  ''' </summary>
  Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
                                         ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                         ByVal format As String, _
                                         ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                                         ByVal includeDS As Boolean) As String

    Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
    ' Caller variables are copied into the evaluator one by one; a Nothing dictionary adds none.
    If variables IsNot Nothing Then
      For Each item As KeyValuePair(Of String, Object) In variables
          evaluator.Variables.Add (item.Key, item.Value)
      Next
    End If

    ' Set the control instance on which the method is called
    evaluator.CallingControl = Me
    ' Nothing when reached through the overloads that pass no record.
    evaluator.DataSource = dataSourceForEvaluate

    Dim result As Object = evaluator.Evaluate(formula)
    ' A Nothing result becomes "" rather than Nothing, so callers always get a string back.
    If result Is Nothing Then
      Return ""
    Else
      ' Example: formula Salary with format C goes through BaseFormulaUtilsGEN.Format, while
      ' Format(Salary, "C") with the same format skips it, so formatting is not applied twice. The
      ' search for Format( is case-sensitive, so a formula written with format( is still formatted
      ' here.
      If Not String.IsNullOrEmpty(format) Then
        ' For formatting, use the formatting which is applied to the formula
        If String.IsNullOrEmpty(formula) OrElse _
           formula.IndexOf("Format(") < 0 Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
        End If
      End If
      ' Reached when no format is given, or when the formula contains Format(.
      Return result.ToString
    End If


  End Function
#End Region

#Region "Section 2: Do not modify this section."

  ''' <summary>
  ''' Public overload for callers with a format and variables; it passes includeDS as True.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
  
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    
  End Function
              
  ''' <summary>
  ''' Record-only overload with no format and no variables, and includeDS True.
  ''' </summary>
  Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
  
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    
  End Function
            
  ''' <summary>
  ''' No record is passed, so the evaluator's DataSource ends up Nothing; only includeDS comes from
  ''' the caller.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
  
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    
  End Function
            
  ''' <summary>
  ''' Formula alone, with no record, format or variables.
  ''' </summary>
  Public Function EvaluateFormula(ByVal formula As String) As String
  
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    
  End Function
            
#End Region
       
#Region " Properties "

    
  <System.ComponentModel.Category("Behavior"), _
   System.ComponentModel.DefaultValue(""), _
   System.ComponentModel.Bindable(True), _
   System.ComponentModel.NotifyParentProperty(True), _
   System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
  Public ReadOnly Property Copyright() As System.Web.UI.WebControls.Literal Implements IEmailFooter.Copyright
    Get
        ' Finds the control with id "_Copyright", built from two string parts, starting at this
        ' control; the lookup runs again on every get, with nothing cached.
        Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_" & "Copyright") 
    End Get
  End Property

    
  ''' <summary>
  ''' Overridden so it can carry Implements IEmailFooter.Visible; get and set go straight to the
  ''' base property.
  ''' </summary>
  Public Overrides Property Visible() As Boolean Implements IEmailFooter.Visible
    Get
      Return MyBase.Visible 
    End Get
    Set(ByVal value As Boolean)
      MyBase.Visible = value 
    End Set
  End Property
  
          
  ''' <summary>
  ''' Shadows the inherited Page with a typed version. CType throws InvalidCastException if the
  ''' hosting page does not derive from BaseApplicationPage.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
    Get
      Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
    End Get
  End Property
  
#End Region
                  
End Class
    
