Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

''' <summary>
''' A user control built from a LinkButton and an arrow Image, both located by ID. Its public and
''' overriding members forward to _Base members in this class. Init wires the click handler, and
''' Load binds data only on first requests and the two named postback targets.
''' </summary>
Public Class ThemeButtonWithArrow
        Inherits BaseApplicationUserControl
        Implements IThemeButtonWithArrow

#Region "Data Methods"

        ''' <summary>
        ''' Exposes the private five-argument EvaluateFormula as a
        ''' DataSource.EvaluateFormulaDelegate, so code holding this field can evaluate formulas in
        ''' this control's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        Public Sub LoadData()
            LoadData_Base()
        End Sub

        ''' <summary>
        ''' Every overload ends here and then in the Overridable EvaluateFormula_Base. A subclass
        ''' that overrides EvaluateFormula_Base therefore changes all of them.
        ''' </summary>
        Private Function EvaluateFormula(formula As String,
             dataSourceForEvaluate As BaseClasses.Data.BaseRecord,
             format As String,
             variables As IDictionary(Of String, Object),
             includeDS As Boolean) As String
            Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
        End Function

#End Region

        ''' <summary>
        ''' Handles Init, which comes before Load, so the click handler is in place before ASP.NET
        ''' raises postback events after Load.
        ''' </summary>
        Sub Page_InitializeEventHandlers(sender As Object, e As EventArgs) Handles Me.Init
            Page_InitializeEventHandlers_Base(sender, e)
        End Sub

#Region "View State Methods"

        ''' <summary>
        ''' The view-state and session overrides go through _Base wrappers that call MyBase. Calling
        ''' SaveControlsToSession directly from here would call this same override again without
        ''' end.
        ''' </summary>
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

#End Region

        ''' <summary>
        ''' Forwards to Page_PreRender_Base, whose body is empty.
        ''' </summary>
        Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            Page_PreRender_Base(sender, e)
        End Sub

        Public Overrides Sub SetControl(control As String)
            SetControl_Base(control)
        End Sub

#Region "Web Methods"


        ''' <summary>
        ''' Shared and marked WebMethod, so it needs no control instance; the arguments pass
        ''' unchanged to GetRecordFieldValue_Base.
        ''' </summary>
        <System.Web.Services.WebMethod()>
        Public Shared Function GetRecordFieldValue(tableName As String,
                                                    recordID As String,
                                                    columnName As String,
                                                    fieldName As String,
                                                    title As String,
                                                    closeBtnText As String,
                                                    persist As Boolean,
                                                    popupWindowHeight As Integer,
                                                    popupWindowWidth As Integer,
                                                    popupWindowScrollBar As Boolean) As Object()

            Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)


        End Function

        ''' <summary>
        ''' Forwards unchanged to GetImage_Base, which returns eight slots rather than seven.
        ''' </summary>
        <System.Web.Services.WebMethod()>
        Public Shared Function GetImage(tableName As String,
                                            recordID As String,
                                            columnName As String,
                                            title As String,
                                            closeBtnText As String,
                                            persist As Boolean,
                                            popupWindowHeight As Integer,
                                            popupWindowWidth As Integer,
                                            popupWindowScrollBar As Boolean) As Object()
            Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)

        End Function

#End Region
        ''' <summary>
        ''' Runs the base PreRender first, then Base_RegisterPostback, whose body is empty.
        ''' </summary>
        Protected Overrides Sub BasePage_PreRender(sender As Object, e As EventArgs)
            MyBase.BasePage_PreRender(sender, e)
            Base_RegisterPostback()
        End Sub
        Public Sub Button_Click(sender As Object, args As EventArgs)
            Button_Click_Base(sender, args)
        End Sub


        Public Sub SetButton()
            SetButton_Base()
        End Sub

        ''' <summary>
        ''' Reads the Button property, so "_Button" must already be in the control tree at Init.
        ''' ClearControlsFromSession resolves to the override in this class and so to the base
        ''' implementation. The session write replaces any earlier "isd_geo_location" value on every
        ''' Init.
        ''' </summary>
        Protected Sub Page_InitializeEventHandlers_Base(sender As Object, e As EventArgs)
            AddHandler Button.Click, AddressOf Button_Click
            ClearControlsFromSession()
            HttpContext.Current.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
        End Sub

        Private Sub Base_RegisterPostback()
        End Sub

        Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Dim isCallback As Boolean = Me.IsPostBack

            ' The test is true for a postback whose target is neither "ChildWindowPostBack" nor
            ' "isd_geo_location", such as the button's own click, and that request returns without
            ' loading. A first request, or either named target, falls through to LoadData.
            If (Me.IsPostBack AndAlso Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location")) Then
                Return
            End If

            LoadData()
        End Sub

        Public Shared Function GetRecordFieldValue_Base(tableName As String,
                                        recordID As String,
                                        columnName As String,
                                        fieldName As String,
                                        title As String,
                                        closeBtnText As String,
                                        persist As Boolean,
                                        popupWindowHeight As Integer,
                                        popupWindowWidth As Integer,
                                        popupWindowScrollBar As Boolean) As Object()

            ' recordID arrives URL-encoded and is decoded first, so "7%2F2" becomes "7/2". A
            ' Nothing recordID is passed on to GetFieldData as it is.
            If Not IsNothing(recordID) Then
                recordID = HttpUtility.UrlDecode(recordID)
            End If
            Dim textAreaContent As String = BaseClasses.Utils.MiscUtils.GetFieldData(tableName, recordID, columnName)
            textAreaContent = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(textAreaContent)
            ' The seven slots are title, close text, content, persist, width, height and
            ' scrollbar. Width comes before height, the opposite of the parameter order.
            Return New Object() {title, closeBtnText, textAreaContent, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}

        End Function
        Public Shared Function GetImage_Base(tableName As String,
                                            recordID As String,
                                            columnName As String,
                                            title As String,
                                            closeBtnText As String,
                                            persist As Boolean,
                                            popupWindowHeight As Integer,
                                            popupWindowWidth As Integer,
                                            popupWindowScrollBar As Boolean) As Object()

            ' The query values are appended as given. The full string is attribute-encoded on the
            ' next line, so each & is written as &amp; inside src, as in
            ' ../Shared/ExportFieldValue.aspx?Table=T&amp;Field=C&amp;Record=5.
            Dim imageSource As String = "../Shared/ExportFieldValue.aspx?Table=" + tableName + "&Field=" + columnName + "&Record=" + recordID
            Dim imageElement As String = "<IMG alt =" + """" + HttpUtility.HtmlAttributeEncode(title) + """" + " src =" + """" + HttpUtility.HtmlAttributeEncode(imageSource) + """" + "/>"
            ' Holds the same first seven slots as GetRecordFieldValue_Base, plus an eighth slot
            ' holding Nothing.
            Return New Object() {title, closeBtnText, imageElement, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}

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

        Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        ''' <summary>
        ''' Starts a transaction only when Page_Load would load data, then binds and calls
        ''' SetButton. Finally repeats the same test on the same request, so EndTransaction runs
        ''' just when StartTransaction ran, even after an exception.
        ''' </summary>
        Public Sub LoadData_Base()

            Try

                If (Me.IsPostBack AndAlso Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location")) Then

                Else
                    BaseClasses.Utils.DbUtils.StartTransaction()

                End If

                Me.DataBind()
                ' loading data: Setting the ButtonState
                SetButton()

            Catch ex As Exception

                ' Register a JScript Alert
                MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)

            Finally

                ' The exception has already become a script alert keyed "Page_Load_Error_Message"
                ' and is swallowed, so this Finally still runs and closes the transaction.
                If (Me.IsPostBack AndAlso Not (Me.Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Me.Request("__EVENTTARGET") = "isd_geo_location")) Then

                Else
                    DbUtils.EndTransaction()

                End If
            End Try


        End Sub

        ''' <summary>
        ''' Copies the variables into a new FormulaEvaluator, sets this control as caller and the
        ''' record as data source, then evaluates. A Nothing result becomes an empty string; any
        ''' other result is either formatted or converted with ToString.
        ''' </summary>
        Overridable Public Function EvaluateFormula_Base(formula As String,
                            dataSourceForEvaluate As BaseClasses.Data.BaseRecord,
                            format As String,
                            variables As IDictionary(Of String, Object),
                            includeDS As Boolean) As String

            Dim evaluator As FormulaEvaluator = New FormulaEvaluator
            If (Not variables Is Nothing) Then
                Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                ' The dictionary's keys are unique, so each one is added to the evaluator once.
                While enumerator.MoveNext
                    evaluator.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If
            evaluator.CallingControl = Me
            evaluator.DataSource = dataSourceForEvaluate
            Dim result As Object = evaluator.Evaluate(formula)
            If (result Is Nothing) Then
                Return ""
            End If
            ' With format "C" and formula "=Salary", the result goes through
            ' BaseFormulaUtilsGEN.Format. With "=Format(Salary, "C")", IndexOf finds "Format(" and
            ' plain ToString is returned instead. The search is case-sensitive.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                'for formula with format() we will cancel formatting to avoid double formatting
                Return BaseFormulaUtilsGEN.Format(result, format)
            Else
                Return result.ToString
            End If
        End Function


        Public Function EvaluateFormula(formula As String,
                dataSourceForEvaluate As BaseClasses.Data.BaseRecord,
                format As String,
                variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
        End Function

        Private Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            ' Passing Nothing as format makes String.IsNullOrEmpty true, so this overload and the
            ' two below never format the result.
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
        End Function

        Public Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
        End Function

        Public Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
        End Function

        ''' <summary>
        ''' Has an empty body; LoadData_Base calls it through SetButton after DataBind.
        ''' </summary>
        Sub SetButton_Base()


        End Sub

        ''' <summary>
        ''' An exception raised in the Try sets ErrorOnPage and shows its message in a script alert
        ''' keyed "BUTTON_CLICK_MESSAGE"; nothing is rethrown.
        ''' </summary>
        Sub Button_Click_Base(sender As Object, args As EventArgs)
            Try

            Catch ex As Exception

                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
        End Sub

        <System.ComponentModel.Category("Behavior")>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
        <System.ComponentModel.NotifyParentPropertyAttribute(True)>
        <System.ComponentModel.Bindable(True),
        System.ComponentModel.DefaultValue("")>
        Public ReadOnly Property ArrowImage() As System.Web.UI.WebControls.Image Implements IThemeButtonWithArrow.ArrowImage
            Get
                ' Found again by ID "_ArrowImage" on each access; CType throws if that control is
                ' not an Image.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_ArrowImage"), System.Web.UI.WebControls.Image)
            End Get
        End Property

        <System.ComponentModel.DefaultValue("")>
        <System.ComponentModel.NotifyParentPropertyAttribute(True)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
        <System.ComponentModel.Category("Behavior")>
        <System.ComponentModel.Bindable(True)>
        Public ReadOnly Property Button() As System.Web.UI.WebControls.LinkButton Implements IThemeButtonWithArrow.Button
            Get
                ' Uses the same lookup for "_Button" and casts it to LinkButton. Init depends on
                ' it to attach Button_Click.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "_Button"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the base Visible unchanged.
        ''' </summary>
        Public Overrides Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Gives a typed view of the hosting page, which Button_Click_Base uses to set
                ' ErrorOnPage. CType throws if the page is not a BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    End Class
