Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports Drawing = System.Drawing

#Region "Class:InfinitePagination"

''' <summary>
''' Control class for user control "InfinitePagination"
''' </summary>
Public Class InfinitePagination
               Inherits BaseApplicationUserControl
               Implements IInfinitePagination

#Region "Member Variables"

#End Region

    ''' <summary>
    ''' A pager user control that looks up its child controls (current page box, navigation image
    ''' buttons, page-size box and selector, summary box) by ID and exposes them through
    ''' IInfinitePagination, so a host table can drive paging through them. Each event handler and
    ''' override forwards to a matching _Base method, which holds the logic. On first load, or on a
    ''' postback whose event target is "ChildWindowPostBack" or "isd_geo_location", Page_Load calls
    ''' LoadData, which data-binds inside a database transaction. PreRender then makes the page-size
    ''' dropdown show the size held in the _PageSize text box, and GetCurrentPageSize reads it back,
    ''' preferring the dropdown. Two shared web methods build popup payloads for a record's field
    ''' value or image, and the public delegate field points at an EvaluateFormula overload so
    ''' formula evaluation can be handed to data-source code.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate _
			= AddressOf EvaluateFormula

#Region "Page Load"

    ''' <summary>
    ''' Page_Load calls this only on first load or a child-window or geolocation postback;
    ''' LoadData_Base starts the transaction under that same test.
    ''' </summary>
    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Every other EvaluateFormula overload funnels into this one, which hands off to the
    ''' overridable EvaluateFormula_Base so a subclass can change how evaluation works.
    ''' </summary>
    Private Function EvaluateFormula(ByVal formula As String, _
    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
    ByVal format As String, _
    ByVal variables As IDictionary(Of String, Object), _
    ByVal includeDS As Boolean) As String
			Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

    ''' <summary>
    ''' Runs on Init, before Page_Load, so the session cleanup and the geolocation session value are
    ''' in place before any data binding.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles MyBase.Init
        Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base()
    End Sub

    ''' <summary>
    ''' The view-state pair forwards straight to the base class; this control adds nothing of its
    ''' own to view state.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return SaveViewState_Base()
    End Function

    ''' <summary>
    ''' Runs on every request, postback or not, so the dropdown reflects the current page size even
    ''' when LoadData was skipped.
    ''' </summary>
    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub

    Public Function GetCurrentPageSize() As Integer Implements IInfinitePagination.GetCurrentPageSize
        Return GetCurrentPageSize_Base()
    End Function

    Public Overrides Sub SetControl(ByVal control As String)
        SetControl_Base(control)
    End Sub

''' <summary>
''' Shared and marked as a WebMethod, so it runs with no control instance; all the work is in
''' GetRecordFieldValue_Base.
''' </summary>
<System.Web.Services.WebMethod> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, _
                ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
                ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, _
                                            persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

''' <summary>
''' Same shape as GetRecordFieldValue, but the content is an image tag rather than the field's text.
''' </summary>
<System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, _
                        ByVal columnName As String, ByVal title As String, _
                        ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                        ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, _
                                        popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

    End Function

    ''' <summary>
    ''' The base pre-render runs first, then this control's postback registration hook.
    ''' </summary>
    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.BasePage_PreRender(sender, e)

			Base_RegisterPostback()

    End Sub

#End Region
#Region "Accessors"

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' CType throws InvalidCastException if the control sits on a page that is not a
            ' BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

    ''' <summary>
    ''' Overridden only so the property can satisfy IInfinitePagination.Visible; get and set go
    ''' straight to the base.
    ''' </summary>
    Public Overrides Property Visible() As Boolean Implements IInfinitePagination.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      NotifyParentProperty(True)> _
    Public Shadows ReadOnly Property CurrentPage() As System.Web.UI.WebControls.TextBox Implements IInfinitePagination.CurrentPage
        Get
            ' The child is found by ID anywhere below this control. A Nothing result passes
            ' through the cast unchanged, but a control with that ID and a different type makes
            ' the cast throw.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_CurrentPage"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property FirstPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePagination.FirstPage
        Get
            ' Same lookup as CurrentPage; the four navigation buttons differ only in the ID
            ' searched and share the ImageButton cast.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_FirstPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property LastPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePagination.LastPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_LastPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property NextPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePagination.NextPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_NextPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property PageSize() As System.Web.UI.WebControls.TextBox Implements IInfinitePagination.PageSize
        Get
            ' This is the same "_PageSize" text box that Page_PreRender_Base and
            ' GetCurrentPageSize_Base look up for themselves.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property PageSizeButton() As System.Web.UI.WebControls.LinkButton Implements IInfinitePagination.PageSizeButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeButton"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property PreviousPage() As System.Web.UI.WebControls.ImageButton Implements IInfinitePagination.PreviousPage
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PreviousPage"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    <Bindable(True), Category("Behavior"), DefaultValue(""), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
  NotifyParentProperty(True)> _
            Public Shadows ReadOnly Property Summary() As System.Web.UI.WebControls.TextBox Implements IInfinitePagination.Summary
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Summary"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

#End Region
#Region "Base Methods"

    Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, _
    ByVal e As System.EventArgs)

        ' Calls the overridable member rather than the _Base helper, so a subclass override of
        ' ClearControlsFromSession also runs on every Init.
        ClearControlsFromSession()

				' The session key has the same name as the event target that makes Page_Load
				' reload data. The value is a fixed location element whose error reads
				' LOCATION_ERROR_DISABLED.
				HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"

    End Sub

    Private Sub Base_RegisterPostback()

    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Read once into a local that shadows the property name, so the test below uses a single
        ' snapshot.
        Dim IsPostBack As Boolean = Me.IsPostBack

        ' An ordinary postback whose __EVENTTARGET is anything else skips LoadData, and the
        ' controls keep the state restored from view state.
        If (Not IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

						LoadData()

        End If


    End Sub

    Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, _
                    ByVal columnName As String, ByVal fieldName As String, ByVal title As String, _
                    ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                    ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        ' The record ID arrives URL-encoded from the client and is decoded before the lookup; a
        ' Nothing ID is passed on as is.
        If Not IsNothing(recordID) Then
            recordID = HttpUtility.UrlDecode(recordID)
        End If
        Dim recStr As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
        ' The field text is HTML-encoded because it is returned as popup content.
        recStr = NetUtils.EncodeStringForHtmlDisplay(recStr)
        ' Array order is title, close text, content, persist, width, height, scrollbar, so width
        ' comes before height even though the parameters list height first. For example, height
        ' 300 and width 500 give element 4 = 500 and element 5 = 300.
        Return New Object() {title, closeBtnText, recStr, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
    End Function

    Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, _
                    ByVal columnName As String, ByVal title As String, _
                    ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, _
                    ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

        Dim recStr As String
        ' Builds an IMG tag whose src points at ExportFieldValue.aspx with Table, Field and Record
        ' query values. Each value is attribute-encoded before it goes into the tag, and the
        ' relative path resolves against the calling page's URL.
        recStr = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & """ src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"
        ' Same element order as GetRecordFieldValue_Base, plus an eighth element set to Nothing.
        Return New Object() {title, closeBtnText, recStr, persist, popupWindowWidth, _
    popupWindowHeight, popupWindowScrollBar, Nothing}
    End Function


    Public Sub SetControl_Base(ByVal control As String)
    End Sub


    ''' <summary>
    ''' These helpers call MyBase directly. Calling the overriding members here instead would route
    ''' back into this class's overrides and recurse without end.
    ''' </summary>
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


    Public Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim pageSizeSelector As System.Web.UI.WebControls.DropDownList = _
            DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), System.Web.UI.WebControls.DropDownList)

        Dim pageSizeTextBox As System.Web.UI.WebControls.TextBox = _
           DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)

        ' Nothing is done unless both controls exist and the text box holds a page size.
        If Not IsNothing(pageSizeSelector) AndAlso Not IsNothing(pageSizeTextBox) AndAlso pageSizeTextBox.Text <> "" Then
            'insert the page size into the dropdown  if it doesn't exist
            If IsNothing(pageSizeSelector.Items.FindByText(pageSizeTextBox.Text)) Then
                ' Finds the position that keeps the list in numeric order. For example, with items
                ' 5, 10, 25, 50, 100 and size "30", the loop passes 5, 10 and 25, stops at 50, and
                ' inserts at index 3.
                Dim insertIndex As Integer = 0
                Dim item As System.Web.UI.WebControls.ListItem
                For Each item In pageSizeSelector.Items
                    ' Digit strings are compared as strings. At equal length, string order matches
                    ' numeric order, and a longer string means a larger number, so either test
                    ' marks the first item bigger than the new size.
                    If (item.Value > pageSizeTextBox.Text AndAlso item.Value.Length = pageSizeTextBox.Text.Length) Then
                        Exit For
                    ElseIf item.Value.Length > pageSizeTextBox.Text.Length Then
                        Exit For
                    End If
                    insertIndex += 1
                Next
                'Insert the current page size in the page size dropdown list
                pageSizeSelector.Items.Insert(insertIndex, pageSizeTextBox.Text)
            End If
            ' Setting Text on a DropDownList selects the item whose value matches, which now
            ' always exists.
            pageSizeSelector.Text = pageSizeTextBox.Text
        End If

    End Sub

    ''' <summary>
    ''' The dropdown wins over the text box. Integer.Parse throws FormatException on an empty or
    ''' non-numeric value, and 1 is returned only when neither control is found.
    ''' </summary>
    Public Function GetCurrentPageSize_Base() As Integer
        Dim pageSizeSelector As System.Web.UI.WebControls.DropDownList = _
            DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSizeSelector"), System.Web.UI.WebControls.DropDownList)

        Dim pageSizeTextBox As System.Web.UI.WebControls.TextBox = _
           DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_PageSize"), System.Web.UI.WebControls.TextBox)

        If Not IsNothing(pageSizeSelector) Then
            Return Integer.Parse(pageSizeSelector.SelectedValue)
        ElseIf Not IsNothing(pageSizeTextBox) Then
            Return Integer.Parse(pageSizeTextBox.Text)
        End If

        'Return one by default
        Return 1

    End Function

    Public Sub LoadData_Base()


        Try


				' Uses the same test as Page_Load. If LoadData is called from elsewhere on another
				' postback, it data-binds without starting a transaction.
				If (Not Me.IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

            DbUtils.StartTransaction()


				End If

            ' DataBind runs whether or not a transaction was started.
            Me.DataBind()


        Catch ex As Exception

            ' The exception is not rethrown; its message is registered as a script alert under
            ' this key and shown in the browser.
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

        Finally


				' The test is repeated in Finally so that EndTransaction pairs with
				' StartTransaction, even when DataBind throws.
				If (Not Me.IsPostBack) OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

            DbUtils.EndTransaction()


				End If

        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh evaluator per call from the caller's variables, this control and the record,
    ''' then turns the result into a string.
    ''' </summary>
    Public Overridable Function EvaluateFormula_Base(ByVal formula As String, _
        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        ByVal format As String, _
        ByVal variables As IDictionary(Of String, Object), _
        ByVal includeDS As Boolean) As String

        Dim evaluator As New FormulaEvaluator()

        If Not variables Is Nothing Then
            For Each pair As KeyValuePair(Of String, Object) In variables
                evaluator.Variables.Add(pair.Key, pair.Value)
            Next
        End If

        ' The evaluator receives this control and the record so the formula can refer to both.
        evaluator.CallingControl = Me
        evaluator.DataSource = dataSourceForEvaluate

        'Let's evaluate the formula
        Dim value As Object = evaluator.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never get Nothing back.
        If value Is Nothing Then
            Return ""
        End If

        ' The format is applied only if it is non-empty, the value is not already a String or
        ' Char, and the formula does not contain "Format(" (a case-sensitive check). For example,
        ' a number with format "C" is formatted here, but the same number from a formula that
        ' calls Format( is just converted with ToString.
        If Not String.IsNullOrEmpty(format) AndAlso Not TypeOf value Is String AndAlso _
            Not TypeOf value Is Char AndAlso (String.IsNullOrEmpty(formula) OrElse _
                formula.IndexOf("Format(") < 0) Then
            Return BaseClasses.Data.UniversalField.Format(value, format)
        Else
            Return value.ToString()
        End If

    End Function

    Public Function EvaluateFormula(ByVal formula As String, _
       ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
       ByVal format As String, _
       ByVal variables As IDictionary(Of String, Object)) As String

        ' Public four-argument entry point; includeDS is always True here.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        ' Record-only overload; format and variables are Nothing, so the result is plain ToString
        ' output.
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    Public Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        ' No data record is supplied, so the formula can use only this control and its own
        ' constants.
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function

#End Region

End Class

#End Region
