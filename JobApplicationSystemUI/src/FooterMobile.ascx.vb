#Region "Imports statements"

#End Region

#Region "Section 1: Do not modify this section."
''' <summary>
''' Renders a mobile page footer user control in which every public or overriding member hands off
''' to a matching _Base method that does the work. Init resets session-held control state and stores
''' a fixed location-disabled XML value under the isd_geo_location session key. Load binds data
''' inside a database transaction on a first request or on a postback aimed at ChildWindowPostBack
''' or isd_geo_location, and shows any failure as a script alert. Two shared web methods return
''' position-indexed arrays for a client popup, and formula evaluation runs with this control as its
''' context.
''' </summary>
Public Class FooterMobile
        Inherits BaseApplicationUserControl
        Implements IFooterMobile

        ''' <summary>
        ''' Delegate that lets data-source code evaluate formulas against this control; AddressOf
        ''' picks the EvaluateFormula overload whose parameters match the delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ''' <summary>
        ''' Invoked from Page_Load and open to other callers; because LoadData_Base re-checks the
        ''' postback condition, a call on an ordinary postback still binds but opens no transaction.
        ''' </summary>
        Public Sub LoadData()
            LoadData_Base()
        End Sub

        ''' <summary>
        ''' Every other EvaluateFormula overload ends up here, so overriding EvaluateFormula_Base
        ''' changes them all.
        ''' </summary>
        Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function

        ''' <summary>
        ''' Handles Init, which precedes Load, so the session reset happens before any binding.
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

        ''' <summary>
        ''' Passes restored view state to the base class; it must mirror SaveViewState so the
        ''' persisted object survives each postback.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            LoadViewState_Base(savedState)
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return SaveViewState_Base()
        End Function

        Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Page_PreRender_Base(sender, e)
        End Sub

        Public Overrides Sub SetControl(ByVal control As String)
            SetControl_Base(control)
        End Sub

        ''' <summary>
        ''' Shared page method for client script; returns popup settings along with the HTML-encoded
        ''' value of one record field.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        ''' <summary>
        ''' Shared page method returning popup settings along with IMG markup pointing at
        ''' ExportFieldValue.aspx for the given table, column and record.
        ''' </summary>
        <System.Web.Services.WebMethod()> _
        Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
        End Function

        ''' <summary>
        ''' Base pre-render runs before the postback registration step.
        ''' </summary>
        Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub

#Region "Event Handlers"
		
		''' <summary>
		''' Clears session-held control values, then replaces the isd_geo_location session entry
		''' with a fixed error document on each Init, so no location from a previous request
		''' survives.
		''' </summary>
		Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)
			Call ClearControlsFromSession()
            System.Web.HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        End Sub
#End Region
		
		Private Sub Base_RegisterPostback()
		End Sub
		
		Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' When __EVENTTARGET is missing, VB treats Nothing as an empty string in the
            ' comparison, so both tests are False and only Not IsPostBack can start loading; other
            ' postbacks rely on view state instead.
            If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                Call LoadData()
            End If
		End Sub

        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            ' Record IDs are URL-decoded before lookup; a Nothing ID passes through untouched.
            If Not IsNothing(recordID) Then recordID = System.Web.HttpUtility.UrlDecode(recordID)

            Dim value As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            ' Encoding lets the returned text sit inside HTML without being read as markup.
            value = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(value)

            ' Seven slots, 0 to 6, read by index on the client; slot 4 holds width and slot 5
            ' height, opposite to the parameter order.
            Dim returnvalue(6) As Object
            returnvalue(0) = title
            returnvalue(1) = closeBtnText
            returnvalue(2) = value
            returnvalue(3) = persist
            returnvalue(4) = popupWindowWidth
            returnvalue(5) = popupWindowHeight
            returnvalue(6) = popupWindowScrollBar
            Return returnvalue
        End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
            ' Title, table, column and record are each attribute-encoded before insertion, while
            ' the & between query parameters stays literal.
            Dim strHTML As String = "<IMG alt =""" & System.Web.HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & System.Web.HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & System.Web.HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & System.Web.HttpUtility.HtmlAttributeEncode(recordID) & """/>"

            ' Slots 0 to 6 use the same layout as GetRecordFieldValue_Base, except that slot 2
            ' carries the IMG markup instead of field text.
            Dim returnvalue(7) As Object
            returnvalue(0) = title
            returnvalue(1) = closeBtnText
            returnvalue(2) = strHTML
            returnvalue(3) = persist
            returnvalue(4) = popupWindowWidth
            returnvalue(5) = popupWindowHeight
            returnvalue(6) = popupWindowScrollBar
            Return returnvalue
        End Function
		
		Public Sub SetControl_Base(control As String)
		End Sub
		
		Protected Sub SaveControlsToSession_Base()
			Call MyBase.SaveControlsToSession
		End Sub
		
		Protected Sub ClearControlsFromSession_Base()
			Call MyBase.ClearControlsFromSession
		End Sub
		
		Protected Sub LoadViewState_Base(ByVal savedState As Object)
			Call MyBase.LoadViewState(savedState)
		End Sub
		
		Protected Function SaveViewState_Base() As Object
			Return MyBase.SaveViewState
		End Function
		
		Public Sub Page_PreRender_Base(sender As Object, e As EventArgs)
        End Sub
	
		Public Sub LoadData_Base()
		Try
			' One shared condition guards both StartTransaction here and EndTransaction in
			' Finally, so a request ends a transaction only if it began one.
			If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                BaseClasses.Utils.DbUtils.StartTransaction()
			End If
			' Executes whether or not a transaction is open.
			Me.DataBind()
		Catch ex As Exception
            ' The exception is swallowed; its message becomes a script alert keyed
            ' Page_Load_Error_Message, and Finally still runs to close the transaction.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
		Finally
			If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then
                BaseClasses.Utils.DbUtils.EndTransaction()
			End If
		End Try
	End Sub


			
		''' <summary>
		''' Builds a fresh FormulaEvaluator, loads the caller's variables, sets this control as
		''' calling context and the record as data source, then evaluates; a Nothing result returns
		''' an empty string.
		''' </summary>
		Public Overridable Function EvaluateFormula_Base(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), includeDS As Boolean) As String
			Dim eval As New FormulaEvaluator(Nothing)
			If Not variables Is Nothing Then
				For Each v As KeyValuePair(Of String, Object) In variables
					eval.Variables.Add(v.Key, v.Value)
				Next
			End If
            eval.CallingControl = Me
			eval.DataSource = dataSourceForEvaluate
						
			Dim ret As Object = eval.Evaluate(formula)
			
			If ret Is Nothing Then
				Return ""
			End If
			
            ' Formats only when the formula has no Format( call of its own: with format "N2",
            ' "=Total" is formatted, but "=Format(Total, "N2")" just returns ToString, avoiding
            ' double formatting. An empty format always uses ToString.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(ret, format)
            Else
                Return ret.ToString()
            End If
		End Function
	
		''' <summary>
		''' Public four-argument form that fixes includeDS at True.
		''' </summary>
		Public Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
		End Function
	
		''' <summary>
		''' This overload and the two after it supply Nothing for any data source, format or
		''' variables they omit, and True for includeDS unless the caller passes it.
		''' </summary>
		Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
		End Function
	
		Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
		End Function
	
		Public Function EvaluateFormula(ByVal formula As String) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
		End Function

		<System.ComponentModel.Bindable(True)> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
		<System.ComponentModel.NotifyParentProperty(True)> _
		<System.ComponentModel.DefaultValue(""), System.ComponentModel.Category("Behavior")> _
		Public ReadOnly Property CopyrightMobile() As System.Web.UI.WebControls.Literal Implements IFooterMobile.CopyrightMobile
			Get
				' Searches for "_CopyrightMobile" beneath this control on each access; no match
				' yields Nothing, and a non-Literal with that ID makes CType throw
				' InvalidCastException.
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_CopyrightMobile"), System.Web.UI.WebControls.Literal)
			End Get
		End Property
				
		''' <summary>
		''' Exists only so the inherited Visible satisfies IFooterMobile.Visible; both accessors
		''' defer to the base control.
		''' </summary>
		Public Overrides Property Visible() As Boolean Implements IFooterMobile.Visible
			Get
				Return MyBase.Visible
			End Get
			Set(ByVal value As Boolean)
				MyBase.Visible = value
			End Set
		End Property
		
			''' <summary>
			''' Typed shadow of Page; placing this control on a page that is not a
			''' BaseApplicationPage makes the cast throw InvalidCastException.
			''' </summary>
			Public Overloads ReadOnly Property Page() As BaseApplicationPage
				Get
					Return CType(MyBase.Page, BaseApplicationPage)
				End Get
			End Property
		
End Class
#End Region
