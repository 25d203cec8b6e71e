#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Web
Imports BaseClasses.Data
Imports System.Web.Services

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
''' <summary>
''' A vertical menu item user control around one link button, in which each public or overriding
''' member forwards to a _Base method holding the work. On Init it attaches the button's click
''' handler, clears session-saved controls and writes the disabled-error XML to the
''' "isd_geo_location" session key. On Load it calls LoadData only on a first request or a postback
''' targeted at "ChildWindowPostBack" or "isd_geo_location". LoadData wraps DataBind and SetButton
''' in a DbUtils transaction opened and closed under that same test. Shared web methods return popup
''' data as object arrays, and the EvaluateFormula overloads all reach EvaluateFormula_Base.
''' </summary>
Public Class Menu_Item_HighlightedVertical
        Inherits BaseApplicationUserControl
		Implements IMenu_Item_HighlightedVertical

#Region "Declarations"


#End Region
  
#Region "Page Load Event Handler "

		''' <summary>
		''' This delegate is bound at construction to the private five-argument overload, so formula
		''' callbacks from data sources run through EvaluateFormula_Base or any override of it.
		''' </summary>
		Public EvaluateFormulaDelegate as BaseClasses.Data.DataSource.EvaluateFormulaDelegate= AddressOf Me.EvaluateFormula

		Public Sub LoadData()
			LoadData_Base()
		End Sub
		
		''' <summary>
		''' The other overloads funnel into this one, so overriding EvaluateFormula_Base covers
		''' every call path.
		''' </summary>
		Private Function EvaluateFormula( formula As String,  dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  format As String,  variables As System.Collections.Generic.IDictionary(Of String,Object),  includeDS As Boolean) As String
			Return EvaluateFormula_Base(  formula ,  dataSourceForEvaluate ,  format ,  variables ,  includeDS)
		End Function
		
		''' <summary>
		''' Init runs before Load and before postback events, so Button.Click is wired before the
		''' click raised by this postback is dispatched.
		''' </summary>
		Public Sub Page_InitializeEventHandlers(sender As Object, e As EventArgs) Handles MyBase.Init
			Page_InitializeEventHandlers_Base(  sender ,  e )
		End Sub
		''' <summary>
		''' These overrides pass straight to _Base methods that call MyBase, which keeps one
		''' override point for session and view-state handling.
		''' </summary>
		Protected Overrides Sub SaveControlsToSession()
			SaveControlsToSession_Base()
		End Sub

		Protected Overrides Sub ClearControlsFromSession()
			ClearControlsFromSession_Base()
		End Sub

		Protected Overrides Sub LoadViewState(ByVal savedState As Object)
			LoadViewState_Base(  savedState )
		End Sub

		Protected Overrides Function SaveViewState() As Object
			Return SaveViewState_Base()
		End Function
		
		Public Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
			Page_PreRender_Base(  sender ,  e )
		End Sub
		Public Overrides Sub SetControl(control As String) 	
			SetControl_Base(  control )
		End Sub
 
		''' <summary>
		''' Being shared and marked WebMethod, this can be called from client script with no page
		''' instance. Its single return value is an array of popup settings.
		''' </summary>
		<WebMethod()> _
		Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
			Return GetRecordFieldValue_Base(  tableName ,  recordID ,  columnName ,  fieldName ,  title ,  closeBtnText ,  persist ,  popupWindowHeight ,  popupWindowWidth ,  popupWindowScrollBar )
		End Function
		<WebMethod()> _
		Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
			Return GetImage_Base(  tableName ,  recordID ,  columnName ,  title ,  closeBtnText ,  persist ,  popupWindowHeight ,  popupWindowWidth ,  popupWindowScrollBar )
		End Function
		
		
		
		''' <summary>
		''' Base pre-render runs first, then Base_RegisterPostback, which does nothing in this
		''' class.
		''' </summary>
		Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
			MyBase.BasePage_PreRender(sender, e)
			Base_RegisterPostback()
		End Sub
		
		
		Public Sub Button_Click(sender As Object, args As EventArgs)
			Button_Click_Base(  sender ,  args)
		End Sub
		Public Sub SetButton()
			SetButton_Base()
		End Sub

#End Region

#Region "Event Handlers"

		''' <summary>
		''' Handlers added with AddHandler do not persist across requests, so wiring happens on
		''' every Init. Each Init also overwrites the session geo-location entry with the
		''' disabled-error XML.
		''' </summary>
		Protected Sub Page_InitializeEventHandlers_Base (ByVal sender As Object, ByVal e As EventArgs)
				
			AddHandler Me.Button.Click, AddressOf Me.Button_Click
		
			ClearControlsFromSession()
			HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
		End Sub
		Private Sub Base_RegisterPostback()

					End Sub
		''' <summary>
		''' A postback whose __EVENTTARGET is neither "ChildWindowPostBack" nor "isd_geo_location"
		''' returns early, leaving view-state values in place. A first GET always reaches LoadData.
		''' </summary>
		Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) _
		Handles Me.Load

			Dim visitedPostBack As Boolean = Me.IsPostBack


			If Me.IsPostBack Then
				If Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location") Then
					Return
				End If
			End If


			LoadData()
		End Sub
      
#End Region

#Region "Helper Functions"
  
		''' <summary>
		''' The recordID is URL-decoded when not Nothing, and the fetched text is HTML-encoded for
		''' display. The reply array orders width before height, opposite to the parameters, and is
		''' read by position.
		''' </summary>
		Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		   	
			If Not IsNothing(recordID) Then
				recordID = HttpUtility.UrlDecode(recordID)
			End If					

			Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
			fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)
			
			' Return values as array here. 
			' This is required because the WebMehtod expects one return value.
			Return New Object() {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
			
		End Function

		''' <summary>
		''' This returns markup rather than image bytes: an IMG tag whose src targets
		''' ExportFieldValue.aspx with table, field and record attribute-encoded. recordID is used
		''' without URL-decoding. The array carries a trailing Nothing, making eight entries against
		''' seven in the field-value reply.
		''' </summary>
		Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
       
			Dim imageValue As String = "<IMG alt ="""+HttpUtility.HtmlAttributeEncode(title)+""" src =""../Shared/ExportFieldValue.aspx?Table="+HttpUtility.HtmlAttributeEncode(tableName)+"&amp;Field="+HttpUtility.HtmlAttributeEncode(columnName)+"&amp;Record="+HttpUtility.HtmlAttributeEncode(recordID)+"""/>"
	
			' Return values as array here. 
			' This is required because the WebMehtod expects one return value.
			Return New Object() {title, closeBtnText, imageValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
			
		End Function
 
		Public Sub SetControl_Base(control As String)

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

		Public Sub Page_PreRender_Base(sender As Object, e As EventArgs) 	
			
		End Sub
	
		''' <summary>
		''' The start and end tests are identical, which pairs every StartTransaction with one
		''' EndTransaction in Finally. Errors are shown as a script alert under
		''' "Page_Load_Error_Message" and not rethrown.
		''' </summary>
		Public Sub LoadData_Base()
			
			Try
				If (Not Me.IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
					Utils.DbUtils.StartTransaction()
				End If
				
					Me.DataBind()

					'Call the Set methods for each controller

					SetButton()
				
			Catch ex As Exception
				Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
			Finally
				If (Not Me.IsPostBack) OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
					DbUtils.EndTransaction()
				End If
			End Try

		End Sub
		
			
		'''----------------------------------------------------------------------------
		''' <summary>
		''' Evaluates the pass formula after setting up the data context and local defined variables.
		''' </summary>
		''' <param name="formula">formula to be evaluated</param>
		''' <param name="dataSourceForEvaluate">data context for formula evaluation</param>
		''' <param name="format">Formats the evaluated value based on this format string (optional)</param>
		''' <param name="variables">Variables referenced in the formula (optional)</param>
		''' <param name="includeDS">Include datasource name in the formula if true. The data source name is stored in "DS"
		''' variable</param>
		''' <returns></returns>
		''' <remarks></remarks>
		'''----------------------------------------------------------------------------
		Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

			' Variables from the dictionary are added to a fresh evaluator, which is then given
			' this control as caller and the record as data source.
			Dim eval As New FormulaEvaluator(Nothing)

			If (variables IsNot Nothing) Then
				For Each item As KeyValuePair(Of String, Object) In variables
					eval.Variables.Add(item.Key, item.Value)
				Next
			End If

			eval.CallingControl = Me
			eval.DataSource = dataSourceForEvaluate

			Dim evalValue As Object = eval.Evaluate(formula)

			' A Nothing result is turned into an empty string.
			If (evalValue Is Nothing) Then
				Return ""
			End If

			' Formatting is skipped when the formula already contains "Format(". With format "N2",
			' formula "x" is passed to BaseFormulaUtilsGEN.Format, but "Format(x, 'C')" comes back
			' as evalValue.ToString().
			If (Not String.IsNullOrEmpty(format)) Then
				If (String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0)) Then
					Return BaseFormulaUtilsGEN.Format(evalValue, format)
				End If
			End If

			Return evalValue.ToString()

		End Function	

		''' <summary>
		''' These convenience overloads supply Nothing for missing arguments and True for includeDS
		''' when it is not passed.
		''' </summary>
		Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

			Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)

		End Function

		Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String

			Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)

		End Function

		Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

			Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)

		End Function

		Public Function EvaluateFormula(ByVal formula As String) As String

			Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True)

		End Function
		Public Sub SetButton_Base()
		End Sub
				
		''' <summary>
		''' An exception inside the Try flags ErrorOnPage on the host page and raises a script alert
		''' keyed "BUTTON_CLICK_MESSAGE".
		''' </summary>
		Public Sub Button_Click_Base(ByVal sender As Object, ByVal args As EventArgs)
		Try

		Catch ex As Exception
			Me.Page.ErrorOnPage = True
			Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
		End Try
		End Sub

#End Region

  
#Region "Controls"

		<System.ComponentModel.Category("Behavior"), _
		System.ComponentModel.NotifyParentProperty(True), _
		System.ComponentModel.Bindable(True), _
		System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
		System.ComponentModel.DefaultValue("")> _
		Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IMenu_Item_HighlightedVertical.Button
			Get
				' Each access searches the control tree recursively for ID "_Button". A missing
				' control yields Nothing, which makes the Init AddHandler fail. A non-LinkButton
				' control makes the cast throw.
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
			End Get
		End Property

		''' <summary>
		''' This property just forwards to the base Visible so that the interface member is
		''' implemented.
		''' </summary>
		Public Overrides Property Visible() As Boolean Implements IMenu_Item_HighlightedVertical.Visible
			Get
				Return MyBase.Visible
			End Get
			Set(ByVal value As Boolean)
				MyBase.Visible = value
			End Set
		End Property

		''' <summary>
		''' The host page is cast to BaseApplicationPage, and the cast throws for any other page
		''' type. Button_Click_Base uses it to set ErrorOnPage.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return CType(MyBase.Page, BaseApplicationPage)
			End Get
		End Property

#End Region

	
End Class
