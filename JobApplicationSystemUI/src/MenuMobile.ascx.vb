#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Utils.StringUtils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Web.Services
Imports BaseClasses.Utils

#End Region

  
#Region "Class MenuMobile"

''' <summary>
''' UI controller class for Web User Control MenuMobile
''' </summary>
Public Class MenuMobile
  Inherits BaseApplicationMenuControl
  Implements IMenuMobile

	''' <summary>
	''' Delegate bound to the private five-argument EvaluateFormula overload, so a data source can
	''' evaluate formulas in the context of this control.
	''' </summary>
	Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
  
	Public Overloads Sub LoadData()
		LoadData_Base()
	End Sub

	Private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
	End Function

	''' <summary>
	''' Runs on Init, so the menu handler is attached and session state cleared before Page_Load
	''' calls LoadData and the menu binds.
	''' </summary>
	Public Overloads Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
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

	Public Overrides Sub SetControl(ByVal control As String)
		SetControl_Base(control)
	End Sub

	''' <summary>
	''' Attached to MultiLevelMenu.MenuItemDataBound during Init, so it runs once for each menu item
	''' as the menu binds.
	''' </summary>
	Public Sub ModifyMenuItem(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
		ModifyMenuItem_Base(sender, e)
	End Sub

	''' <summary>
	''' Static page method reachable from client script; it returns an array of popup settings plus
	''' the field value, built by GetRecordFieldValue_Base.
	''' </summary>
	<WebMethod()> _
	Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

	<WebMethod()> _
	Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
	End Function

	''' <summary>
	''' The base pre-render runs first, then the local postback registration.
	''' </summary>
	Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
		MyBase.BasePage_PreRender(sender, e)
		Base_RegisterPostback()

	End Sub

#Region "UI Event Handlers Base"

	Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
		' Must be attached before DataBind in LoadData_Base, otherwise items would bind without
		' their resource text and image replacement.
		AddHandler Me.MultiLevelMenu.MenuItemDataBound, AddressOf ModifyMenuItem
		Me.ClearControlsFromSession()
		' Overwrites the session's geo-location value with a fixed XML fragment on every Init of
		' this control.
		System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

	End Sub

	Private Sub Base_RegisterPostback()

	End Sub

	Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Data loads on the first request, or on postbacks whose event target is
		' "ChildWindowPostBack" or "isd_geo_location"; any other postback relies on view state
		' instead.
		If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
			LoadData()
		End If

	End Sub

#End Region

#Region "UI Methods Base"
	Public Shared Overloads Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' The record ID is URL-decoded before the lookup; Nothing is passed through unchanged.
		If Not (IsNothing(recordID)) Then
			recordID = System.Web.HttpUtility.UrlDecode(recordID)
		End If

		Dim recFldVal As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
		' The raw field value is HTML-encoded because the caller receives it as display text for
		' the popup.
		recFldVal = NetUtils.EncodeStringForHtmlDisplay(recFldVal)

		' Element order is title, close text, value, persist, width, height, scroll bar; width
		' comes before height, which is the reverse of the parameter order.
		Return New Object() {title, closeBtnText, recFldVal, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
	End Function

	Public Shared Overloads Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
		' Builds a relative URL to the shared export page, which serves the column's content for
		' the given table and record.
		Dim imgSrc As String = "../Shared/ExportFieldValue.aspx?Table=" & tableName & "&Field=" & columnName & "&Record=" & recordID
		' Both the alt text and the src are attribute-encoded, so quotes or ampersands in the
		' title or URL cannot break out of the tag.
		Dim img As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """" & " src =""" & System.Web.HttpUtility.HtmlAttributeEncode(imgSrc) & """/>"

		' Eight elements, one more than GetRecordFieldValue_Base returns, with the last one
		' Nothing.
		Return New Object() {title, closeBtnText, img, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
	End Function

	Public Overloads Sub SetControl_Base(ByVal control As String)
	End Sub

	Protected Overloads Sub SaveControlsToSession_Base()

		MyBase.SaveControlsToSession()

	End Sub

	Protected Overloads Sub ClearControlsFromSession_Base()

		MyBase.ClearControlsFromSession()

	End Sub

	Protected Overloads Sub LoadViewState_Base(ByVal savedState As Object)

		MyBase.LoadViewState(savedState)

	End Sub

	Protected Overloads Function SaveViewState_Base() As Object

		Return MyBase.SaveViewState()

	End Function

	Public Overloads Sub ModifyMenuItem_Base(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs)
		' Text and tooltip may hold "{key}" placeholders that are swapped for localized resource
		' values.
		e.Item.Text = ReplaceTextWithResourceValue(e.Item.Text)
		e.Item.ToolTip = ReplaceTextWithResourceValue(e.Item.ToolTip)
		' The bound item is a SiteMapNode; its custom "imageUrl" attribute replaces the item image
		' only when it is non-blank.
		Dim navurl As String = CType(e.Item.DataItem, SiteMapNode)("imageUrl")
		If Not navurl Is Nothing AndAlso Not navurl.Trim().Equals("") Then
			e.Item.ImageUrl = navurl
		End If

	End Sub


	''' <summary>
	''' Repeatedly takes the first "{", finds the next "}" after it, looks up the enclosed key and
	''' replaces the whole "{key}" text. For "Home {Welcome}": startIndex is 6, closeIndex is 13,
	''' key is "Welcome", and the substring from 5 with length 9, "{Welcome}", is replaced.
	''' String.Replace replaces every occurrence of that placeholder at once.
	''' </summary>
	Private Function ReplaceTextWithResourceValue(ByVal value As String) As String
		Dim openReg As New Regex("{")
		While openReg.IsMatch(value)
			Dim startIndex As Integer = (openReg.Match(value).Index + openReg.Match(value).Length)
			If (value.IndexOf("}"c, startIndex) >= 0) Then
				Dim closeIndex As Integer = value.IndexOf("}"c, startIndex)
				Dim key As String = value.Substring(startIndex, closeIndex - startIndex)

				value = value.Replace(value.Substring(startIndex - 1, closeIndex - startIndex + 2), _
					Me.GetResourceValue(key, "JobApplicationSystem"))
			Else
				' A "{" with no later "}" ends the loop and leaves the rest of the text as it is.
				Exit While
			End If
		End While
		Return value
	End Function

	Public Overloads Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)
	End Sub

	Public Overloads Sub LoadData_Base()
		Try

			' Call StartTransaction only when current page will update the database.
			' If this page does not change the database, remove this call.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				' Starts the transaction under exactly the same condition as the EndTransaction in
				' Finally, so the two calls stay paired.
				DbUtils.StartTransaction()
			End If

			' Binding the control also binds MultiLevelMenu, which raises MenuItemDataBound for
			' ModifyMenuItem.
			Me.DataBind()
		Catch ex As Exception
			' Load errors are shown to the user as a script alert instead of propagating, and
			' Finally still ends the transaction.
			Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally

			' Call EndTransaction only if StartTransaction has been called.
			' If Startransaction is not called, remove this call.
			If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location" Then
				DbUtils.EndTransaction()
			End If
		End Try

	End Sub

	''' <summary>
	''' Copies the caller's variables into a new evaluator, sets this control and the record as its
	''' context, and evaluates the formula. A Nothing result becomes "". Otherwise the value is
	''' formatted or converted to a string.
	''' </summary>
	Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

		Dim eval As New FormulaEvaluator(Nothing)

		If (Not variables Is Nothing) Then
			Dim e As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
			While e.MoveNext()
				eval.Variables.Add(e.Current.Key, e.Current.Value)
			End While
		End If

		eval.CallingControl = Me
		eval.DataSource = dataSourceForEvaluate

		Dim value As Object = eval.Evaluate(formula)

		If value Is Nothing Then
			Return ""
		End If

		If Not String.IsNullOrEmpty(format) Then
			' The format is applied only when the formula has no "Format(" call of its own, to
			' avoid formatting twice. For example, "Format(Amount, ...)" with format "c" returns
			' the formula's own output unchanged.
			If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
			End If
		End If

		Return value.ToString()

	End Function
	

	''' <summary>
	''' The convenience overloads below fill the missing arguments with Nothing and pass includeDS
	''' as True, except the overload that takes includeDS explicitly.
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

#End Region

#Region "Properties Base"

	<System.ComponentModel.Bindable(True), _
	System.ComponentModel.Category("Behavior"), _
	System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.NotifyParentProperty(True)> _
	Public ReadOnly Property MultiLevelMenu() As System.Web.UI.WebControls.Menu Implements IMenuMobile.MultiLevelMenu
		Get
			' The menu is found by ID through a recursive search on every access, not cached; if
			' no control with that ID exists, Nothing is returned.
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "MultiLevelMenu"), System.Web.UI.WebControls.Menu)
		End Get
	End Property


	''' <summary>
	''' Simple pass-through to the base Visible, declared so it can implement IMenuMobile.Visible.
	''' </summary>
	Public Overrides Property Visible() As Boolean Implements IMenuMobile.Visible
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal value As Boolean)
			MyBase.Visible = value
		End Set
	End Property

#End Region


#Region "Helper Properties"

	''' <summary>
	''' Hides the base Page with a typed version; the cast fails if the hosting page does not derive
	''' from BaseApplicationPage.
	''' </summary>
	Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
		Get
			Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
		End Get
	End Property

#End Region

End Class

#End Region
  
