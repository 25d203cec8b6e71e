#Region "Imports statements"

Option Strict On
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Data
Imports System.Web.Services
Imports System.Web.UI


#End Region

  
  
''' <summary>
''' Drives a mobile page that lists departments in a table control, with a search box, filter and
''' menu buttons and infinite pagination. Each lifecycle hook and override forwards to a matching
''' _Base method. At Init the page clears session-held controls, writes a geo-location marker into
''' session and injects an alert-suppressing script. Page_Load then authorizes the user and, on the
''' first request or on a child-window or geo-location postback, calls LoadData, which binds the
''' page and the table inside a database transaction. Shared web methods serve popup field values,
''' image markup and search auto-completion without a page instance.
''' </summary>
Public Class Show_Departments_Table_Mobile
        Inherits JobApplicationSystem.UI.BaseApplicationPage

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Points at the private five-argument EvaluateFormula, so code that receives this delegate can
    ''' evaluate formulas through this page's EvaluateFormula_Base.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Public Sub SetPageFocus()
            
        SetFocusOnLoad()
          
    End Sub
    Public Sub LoadData()
        
        LoadData_Base()
                  
    End Sub
        
    ''' <summary>
    ''' The five-argument overload that every other EvaluateFormula overload ends in; it defers to
    ''' the overridable EvaluateFormula_Base.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

#End Region

  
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

    Public Overrides Sub SaveData()
        
        SaveData_Base()
    
    End Sub

    Public Overrides Sub SetControl(ByVal control As String)
            SetControl_Base(control) 
    End Sub

    ''' <summary>
    ''' Any exception from PreInit_Base, which selects the language, is swallowed, so the page
    ''' lifecycle carries on past PreInit.
    ''' </summary>
    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreInit
        Try
            PreInit_Base()
        Catch e1 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared page method callable from client script; it gets no page instance, so it can use only
    ''' its arguments and shared helpers.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String _
                                               , ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, _
                                    ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Serves suggestions for the SearchText box from the prefix typed so far, capped by count.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetAutoCompletionList_SearchText(ByVal prefixText As String, ByVal count As Integer) As String()
        Return GetAutoCompletionList_SearchText_Base(prefixText, count)
    End Function


    ''' <summary>
    ''' Runs the inherited pre-render first, then this page's postback registration hook.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
    
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    
    End Sub
                
    ''' <summary>
    ''' Called from LoadData_Base and, by name, from SetControl_Base.
    ''' </summary>
    Public Sub SetDepartmentsTableControl()
        SetDepartmentsTableControl_Base()
    End Sub


#Region "Helper Properties"
    
    Public WithEvents DepartmentsTableControl As JobApplicationSystem.UI.Controls.Show_Departments_Table_Mobile.DepartmentsTableControl

    Public WithEvents FilterButton As ThemeButtonMobile

    Public WithEvents MenuButton As ThemeButtonMobile

    Public WithEvents NameLabel As System.Web.UI.WebControls.Literal

    Public WithEvents NewButton As System.Web.UI.WebControls.ImageButton

    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    Public WithEvents Pagination As InfinitePaginationMobile

    Public WithEvents SearchButton As ThemeButtonMobile

    Public WithEvents SearchText As System.Web.UI.WebControls.TextBox

    Public WithEvents SortByLabel As System.Web.UI.WebControls.Label

    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
        
#End Region

#Region "Base Functions"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
    

        ' The form's enctype is overridden only when Enctype is non-empty; otherwise the form
        ' keeps its own.
        If Not String.IsNullOrEmpty(Enctype) Then
            Page.Form.Enctype = Enctype
        End If
        ClearControlsFromSession()
               
        ' Rewritten on every Init, so the session always holds a location document with a
        ' disabled-location error until something replaces it.
        System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>" 

        Dim js As New System.Web.UI.HtmlControls.HtmlGenericControl("script")
        js.Attributes.Add("type","text/javascript")
        ' In the browser, bolea becomes "True" when the page is not inside a frame whose id
        ' contains "Infiniteframe". Only when it stays "False" is window.alert replaced with a
        ' no-op. Example: inside frame "Infiniteframe1", indexOf returns 0, so alerts are
        ' silenced; as a top-level page, iframeName is "", indexOf returns -1 and alerts still
        ' work.
        js.InnerHtml = "var iframeName = """";var bolea = " & """" & "False" & """" & ";if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = " & """" &  "True" & """" & ";}if (bolea == ""False"") {window.alert = function() {};}"
        js.ID = "InfiScript"
        Page.Header.Controls.Add(js)

    End Sub
        
    Private Sub Base_RegisterPostback()
         
        
    End Sub
    
    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When no server control with ID "Infiniteframe" is found, the script added at Init under
        ' ID "InfiScript" is taken back out of the header.
        If FindControlRecursively("Infiniteframe") Is Nothing Then 
             Dim ctrl As Control = FindControlRecursively("InfiScript") 
              Page.Header.Controls.Remove(ctrl) 
          End If 
    
        ' Authorization runs before any data is loaded for the request.
        Authorize("")
        
        If Not Me.IsPostBack
            ' Set only on the first request; on later postbacks the validation summary keeps the
            ' header text it already has.
            ValidationSummary1.HeaderText = Me.GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")
        End If

        ' Data is reloaded only on the first request or when the postback target is
        ' "ChildWindowPostBack" or "isd_geo_location". LoadData_Base tests the same condition to
        ' open and close its transaction, so the two must stay in step.
        If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
            LoadData()
        End If
                
         Page.Title = "Departments" 
         
        If Not Me.IsPostBack Then
            ' Opens the 'QPageSize' popup once, on the first request only.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", True)
        End If           
    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String _
                                               , ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' recordID may arrive URL-encoded and may be Nothing; only a present value is decoded.
        If Not IsNothing(recordID)
            recordID = System.Web.HttpUtility.UrlDecode(recordID)
        End If

        ' Get the value of the field
        If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
        ' Field data is read only after the security check above has passed. The value is
        ' HTML-encoded so the popup shows it as text. Note the returned array puts width before
        ' height, the reverse of the parameter order.
        Dim fileName As String = MiscUtils.GetFieldData(tableName, recordID, columnName)

        fileName = NetUtils.EncodeStringForHtmlDisplay(fileName)

        ' Return the result
        Return New Object() {title, closeBtnText, fileName, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    ''' <summary>
    ''' Builds an IMG tag whose source is the shared ExportFieldValue page, with the title, table,
    ''' column and record each attribute-encoded. It returns the same layout as
    ''' GetRecordFieldValue_Base plus an eighth Nothing entry.
    ''' </summary>
    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, _
                                    ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' Get the value of the image
        Dim fileName As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & _
                                  System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"

        ' Return the result
        Return New Object() {title, closeBtnText, fileName, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function

      
        Public Sub SetControl_Base(ByVal control As String)
            ' Maps a control name to its set method; "DepartmentsTableControl" is the only name
            ' handled, and any other name does nothing.
            Select Case control
                    
                   case "DepartmentsTableControl"
                        SetDepartmentsTableControl()
                    
                End Select
        End Sub
        
        Public Sub SaveData_Base()
            
            DepartmentsTableControl.SaveData()
            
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

        Protected Function SaveViewState_Base() as Object
            
            Return MyBase.SaveViewState()
                       
        End Function

        Public Sub PreInit_Base()
            
            ' Chooses the language at PreInit, before the page's controls are built.
            GetSelectedLanguage()
            
        End Sub
        
        Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim popup As String
            ' When the decrypted RedirectStyle parameter is "Popup", a startup script builds the
            ' popup header on the client.
            popup = CType(Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle")
            If popup = "Popup" Then
             ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
            End If
                
        End Sub
        
    Public Shared Function GetAutoCompletionList_SearchText_Base(ByVal prefixText As String, ByVal count As Integer) As String()
        ' Create instance of the table control to populate the values to be returned
        Dim tc As Controls.Show_Departments_Table_Mobile.DepartmentsTableControl = New Controls.Show_Departments_Table_Mobile.DepartmentsTableControl
        Return tc.GetAutoCompletionList_SearchText(prefixText, count)
    End Function
        Public Sub LoadData_Base()
                
            Try
                            
                ' The transaction is opened only when Page_Load's reload condition holds. The
                ' Finally block closes it under the same condition, so it is ended even if binding
                ' throws.
                If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                    BaseClasses.Utils.DbUtils.StartTransaction
                End If
                
                ' The whole page is bound before the table control loads and binds its own data.
                Me.DataBind()
                
                SetDepartmentsTableControl()
                
                Dim masterPage As System.Web.UI.MasterPage = Me.Master
                If masterPage IsNot Nothing Then 
                    ' If "_MenuV" exists but is not an IMenuComponent, DirectCast throws, and the
                    ' Catch below reports it as an alert.
                    Dim menu As BaseClasses.IMenuComponent = DirectCast(Me.Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
                    If menu IsNot Nothing Then
                        menu.HiliteSettings = "DepartmentsMenuItem"
                    End If
                End If
            Catch ex As Exception
                ' Any load failure is shown to the user as a script alert rather than propagating,
                ' so the page still renders.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
            Finally
                If Not Me.IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                    BaseClasses.Utils.DbUtils.EndTransaction
                End If
            End Try

        End Sub
        
        Public Overridable Function EvaluateFormula_Base (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
             , ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

            ' A new evaluator is built on each call, so variables from one evaluation do not carry
            ' over to the next.
            Dim formulaEvaluator As FormulaEvaluator = New FormulaEvaluator 

            If Not variables Is Nothing Then
                For Each entry As KeyValuePair(Of String, Object) In variables
                    formulaEvaluator.Variables.Add(entry.Key, entry.Value)
                Next
            End If

            ' Set the UIPage object.
            formulaEvaluator.CallingControl = Me
            formulaEvaluator.DataSource = dataSourceForEvaluate

            Dim retObj As Object = formulaEvaluator.Evaluate(formula)
            ' A formula that evaluates to Nothing yields an empty string.
            if retObj is Nothing Then
                Return ""
            End If
            
            ' The format is applied only when it is non-empty and the formula does not already
            ' contain "Format(". Example: formula "=Price" with format "C" is formatted, while
            ' "=Format(Price, ...)" with format "C" just returns ToString of the result.
            If Not format Is Nothing AndAlso Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then               
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retObj, format)
            Else
                Return retObj.ToString()
            End If

        End Function
  
        ''' <summary>
        ''' Convenience overloads fill the missing arguments with Nothing, and includeDS with True
        ''' unless given.
        ''' </summary>
        public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula,dataSourceForEvaluate,format,variables,True)
        End Function  

        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula,dataSourceForEvaluate,Nothing,Nothing,True)
        End Function
  
        Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS as Boolean) As String
            Return EvaluateFormula(formula,Nothing,Nothing,Nothing,includeDS)
        End Function
  
        Public Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula,Nothing,Nothing,Nothing,True)
        End Function
    Public Sub SetDepartmentsTableControl_Base()
        
        ' A hidden table control is neither loaded nor bound, so no query runs for it.
        If Me.DepartmentsTableControl.Visible Then
            ' Tell the DepartmentsTableControl to load its data.
            Me.DepartmentsTableControl.LoadData()
            Me.DepartmentsTableControl.DataBind()
        End If

    End Sub
                    

#End Region

End Class
