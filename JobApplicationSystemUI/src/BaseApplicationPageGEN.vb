Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Web.UI
Imports BaseClasses.Data

''' <summary>
''' The application's part of every page: the state a request keeps (errors, refreshes, saving the
''' controls' values to session), the expressions of redirect URLs and resource texts, and the
''' hooks the pages override. Sign-in, transactions, encryption and the navigation history come
''' from BasePage.
''' </summary>
Public Class BaseApplicationPageGEN
    Inherits BaseClasses.Web.UI.BasePage

    Private Const AppName As String = "JobApplicationSystem"

    Private _errorOnPage As Boolean = False
    Private _shouldSaveControlsToSession As Boolean = False
    Private _isPageRefresh As Boolean = False

#Region "Request state"

    ''' <summary>
    ''' Set when a handler failed, so the controls keep the user's input instead of reloading.
    ''' </summary>
    Public Property ErrorOnPage() As Boolean
        Get
            Return _errorOnPage
        End Get
        Set(ByVal value As Boolean)
            _errorOnPage = value
        End Set
    End Property

    ''' <summary>
    ''' Set before leaving the page, so the page and its controls save their values to session as
    ''' the page is unloaded.
    ''' </summary>
    Public Property ShouldSaveControlsToSession() As Boolean
        Get
            Return _shouldSaveControlsToSession
        End Get
        Set(ByVal value As Boolean)
            _shouldSaveControlsToSession = value
        End Set
    End Property

    ''' <summary>
    ''' True when this postback repeats one already processed (the browser sent the same form
    ''' again, e.g. on refresh): its ticket is not the one the last response of this page issued.
    ''' </summary>
    Public ReadOnly Property IsPageRefresh() As Boolean
        Get
            Return _isPageRefresh
        End Get
    End Property

    Private ReadOnly Property RefreshTicketKey() As String
        Get
            Return "PageTicket:" & Me.AppRelativeVirtualPath
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Me.IsPostBack AndAlso Me.Session IsNot Nothing Then
            Dim posted As String = CStr(Me.ViewState("PageTicket"))
            Dim issued As String = CStr(Me.Session(RefreshTicketKey))
            _isPageRefresh = posted IsNot Nothing AndAlso issued IsNot Nothing AndAlso posted <> issued
        End If
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Issues a new ticket with each response.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        If Me.Session IsNot Nothing Then
            Dim ticket As String = Guid.NewGuid().ToString("N")
            Me.ViewState("PageTicket") = ticket
            Me.Session(RefreshTicketKey) = ticket
        End If
        Return MyBase.SaveViewState()
    End Function

    Private Sub Page_SaveControls_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        If Me.ShouldSaveControlsToSession Then
            SaveControlsToSession()
        End If
    End Sub

#End Region

#Region "Hooks the pages override"

    Protected Overridable Sub SaveControlsToSession()
    End Sub

    Protected Overridable Sub ClearControlsFromSession()
    End Sub

    Public Overridable Sub SetControl(ByVal control As String)
    End Sub

    Public Overridable Sub SaveData()
    End Sub

#End Region

#Region "Controls"

    ''' <summary>
    ''' The first control with the given ID anywhere in the page, depth first.
    ''' </summary>
    Public Function FindControlRecursively(ByVal id As String) As Control
        Return FindControlRecursively(Me, id)
    End Function

    Private Shared Function FindControlRecursively(ByVal parent As Control, ByVal id As String) As Control
        Dim c As Control
        For Each c In parent.Controls
            If String.Compare(c.ID, id, True) = 0 Then
                Return c
            End If
            Dim found As Control = FindControlRecursively(c, id)
            If found IsNot Nothing Then
                Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The encoding the form needs: multipart when the page holds a file upload.
    ''' </summary>
    Public Overridable ReadOnly Property Enctype() As String
        Get
            If HasFileUpload(Me) Then
                Return "multipart/form-data"
            End If
            Return ""
        End Get
    End Property

    Private Shared Function HasFileUpload(ByVal parent As Control) As Boolean
        Dim c As Control
        If Not parent.HasControls() Then Return False
        For Each c In parent.Controls
            If TypeOf c Is FileUpload OrElse HasFileUpload(c) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A gallery tile: the image kept in a field of the record, with the text of other fields laid
    ''' over it, linking to the URL given. otherFieldName is one field name or a list of them.
    ''' </summary>
    Public Function GetImageWithOverlaidText(ByVal imgFieldName As String, ByVal record As BaseRecord, ByVal otherFieldName As Object, ByVal redirectURL As String) As String
        If record Is Nothing Then Return ""
        Dim columns As ColumnList = record.TableAccess.TableDefinition.ColumnList
        Dim names As New List(Of String)()
        If TypeOf otherFieldName Is String Then
            names.Add(CStr(otherFieldName))
        ElseIf TypeOf otherFieldName Is IEnumerable Then
            Dim name As Object
            For Each name In CType(otherFieldName, IEnumerable)
                names.Add(CStr(name))
            Next
        End If
        Dim text As New System.Text.StringBuilder()
        Dim fieldName As String
        For Each fieldName In names
            Dim col As BaseColumn = columns.GetByAnyName(fieldName)
            If col IsNot Nothing Then text.Append(HttpUtility.HtmlEncode(record.Format(col))).Append("<br/>")
        Next
        Dim image As ImageColumn = TryCast(columns.GetByAnyName(imgFieldName), ImageColumn)
        Dim src As String = ""
        If image IsNot Nothing Then
            src = CType(record, PrimaryKeyRecord).FormatImageUrl(image, record.TableAccess.TableDefinition.TableCodeName, imgFieldName, CType(record, PrimaryKeyRecord).GetID().ToXmlString(), Nothing)
        End If
        Return "<a href=""" & HttpUtility.HtmlAttributeEncode(redirectURL) & """ style=""position:relative;display:inline-block"">" & _
            "<img src=""" & HttpUtility.HtmlAttributeEncode(src) & """ alt="""" />" & _
            "<span style=""position:absolute;left:0;bottom:0"">" & text.ToString() & "</span></a>"
    End Function

    ''' <summary>
    ''' Whether the user can enter or pick a value in the control: an enabled text box that is not
    ''' read-only, list, check box or file upload. With recursive, a control that holds such a
    ''' control counts too.
    ''' </summary>
    Public Function IsControlEditable(ByVal ctl As Control, ByVal recursive As Boolean) As Boolean
        Dim web As WebControl = TryCast(ctl, WebControl)
        If web IsNot Nothing AndAlso web.Enabled Then
            Dim box As TextBox = TryCast(ctl, TextBox)
            If box IsNot Nothing Then Return Not box.ReadOnly
            If TypeOf ctl Is ListControl OrElse TypeOf ctl Is CheckBox OrElse TypeOf ctl Is FileUpload Then Return True
        End If
        If recursive Then
            Dim c As Control
            For Each c In ctl.Controls
                If IsControlEditable(c, True) Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Puts the focus on the first visible, enabled text box of the page.
    ''' </summary>
    Public Sub SetFocusOnLoad()
        Dim box As TextBox = FindFirstTextBox(Me)
        If box IsNot Nothing Then
            Me.SetFocus(box)
        End If
    End Sub

    Private Shared Function FindFirstTextBox(ByVal parent As Control) As TextBox
        Dim c As Control
        For Each c In parent.Controls
            If Not c.Visible Then
                Continue For
            End If
            Dim box As TextBox = TryCast(c, TextBox)
            If box IsNot Nothing AndAlso box.Enabled AndAlso Not box.ReadOnly Then
                Return box
            End If
            box = FindFirstTextBox(c)
            If box IsNot Nothing Then
                Return box
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the language the user chose (kept in session by the header's language selector)
    ''' to this request, and returns it; "" when none was chosen.
    ''' </summary>
    Public Function GetSelectedLanguage() As String
        Dim language As String = Nothing
        If Me.Session IsNot Nothing Then
            language = CStr(Me.Session("AppCultureUI"))
        End If
        If String.IsNullOrEmpty(language) Then
            Return ""
        End If
        Dim culture As New System.Globalization.CultureInfo(language)
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture
        Return language
    End Function

#End Region

#Region "Resources"

    ''' <summary>
    ''' Replaces each {Key} of the text (e.g. "{Title:Add} Departments") with the application's
    ''' resource text of that key.
    ''' </summary>
    Public Function ExpandResourceValue(ByVal text As String) As String
        If text Is Nothing Then
            Return Nothing
        End If
        Return BaseApplicationControl.ReplaceTokens(text, Function(key As String) If(Me.GetResourceValue(key, AppName), ""))
    End Function

#End Region

#Region "Expressions"

    Public Overridable Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, bEncrypt)
    End Function

    ''' <summary>
    ''' Expands the URL's expressions from every record and table control of the page, in page
    ''' order; an expression prefixed with a control's ID is expanded by that control only.
    ''' </summary>
    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        If url Is Nothing OrElse url.IndexOf("{"c) < 0 Then
            Return url
        End If
        Dim controls As New List(Of Control)()
        CollectRecordAndTableControls(Me, controls)
        Dim ctl As Control
        For Each ctl In controls
            If url.IndexOf("{"c) < 0 Then
                Exit For
            End If
            url = EvaluateExpressions(url, arg, bEncrypt, ctl)
        Next
        Return url
    End Function

    ''' <summary>
    ''' Expands the URL's expressions from the given record or table control.
    ''' </summary>
    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal ctl As Control) As String
        If TypeOf ctl Is BaseApplicationRecordControl Then
            Return CType(ctl, BaseApplicationRecordControl).EvaluateExpressions(url, arg, bEncrypt)
        ElseIf TypeOf ctl Is BaseApplicationTableControl Then
            Return CType(ctl, BaseApplicationTableControl).EvaluateExpressions(url, arg, bEncrypt)
        End If
        Return url
    End Function

    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal ctl As Control, ByVal includeSession As Boolean) As String
        If TypeOf ctl Is BaseApplicationRecordControl Then
            Return CType(ctl, BaseApplicationRecordControl).EvaluateExpressions(url, arg, bEncrypt, includeSession)
        ElseIf TypeOf ctl Is BaseApplicationTableControl Then
            Return CType(ctl, BaseApplicationTableControl).EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End If
        Return url
    End Function

    Private Shared Sub CollectRecordAndTableControls(ByVal parent As Control, ByVal list As List(Of Control))
        Dim c As Control
        For Each c In parent.Controls
            If TypeOf c Is BaseApplicationRecordControl OrElse TypeOf c Is BaseApplicationTableControl Then
                list.Add(c)
            End If
            CollectRecordAndTableControls(c, list)
        Next
    End Sub

#End Region

#Region "Records"

    ''' <summary>
    ''' Called before rows show the display values of a foreign key column. The values are read
    ''' row by row, so there is nothing to fetch ahead.
    ''' </summary>
    Public Sub PregetDfkaRecords(ByVal column As BaseColumn, ByVal records As BaseRecord())
    End Sub

#End Region

#Region "Transaction"

    Private ReadOnly _systemUtils As New TransactionState()

    ''' <summary>
    ''' The state of the request's transaction.
    ''' </summary>
    Public ReadOnly Property SystemUtils() As TransactionState
        Get
            Return _systemUtils
        End Get
    End Property

    Public Class TransactionState

        Private _shouldRollBackTransaction As Boolean = False

        ''' <summary>
        ''' Setting it rolls back what the request's transaction has done so far.
        ''' </summary>
        Public Property shouldRollBackTransaction() As Boolean
            Get
                Return _shouldRollBackTransaction
            End Get
            Set(ByVal value As Boolean)
                _shouldRollBackTransaction = value
                If value Then
                    BaseClasses.Utils.DbUtils.RollBackTransaction()
                End If
            End Set
        End Property

    End Class

#End Region

#Region "Window"

    ''' <summary>
    ''' Closes the pop-up window the page was opened in, through client script once the response
    ''' is shown.
    ''' </summary>
    Public Sub CloseWindow(ByVal afterResponse As Boolean)
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", "closePopupPage();", True)
    End Sub

#End Region

#Region "Device"

    ''' <summary>
    ''' "Small" for phones and other mobile browsers, "Large" otherwise.
    ''' </summary>
    Public Function CheckDeviceSize() As String
        Dim agent As String = Me.Request.UserAgent
        If Me.Request.Browser IsNot Nothing AndAlso Me.Request.Browser.IsMobileDevice Then
            Return "Small"
        End If
        If agent IsNot Nothing AndAlso (agent.IndexOf("Mobi", StringComparison.OrdinalIgnoreCase) >= 0 OrElse agent.IndexOf("Android", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return "Small"
        End If
        Return "Large"
    End Function

#End Region

#Region "Desktop pages"

    Private _forceDBQuery As Boolean = False

    ''' <summary>
    ''' When set, table controls read the database during a callback too.
    ''' </summary>
    Public Property ForceDBQuery() As Boolean
        Get
            Return _forceDBQuery
        End Get
        Set(ByVal value As Boolean)
            _forceDBQuery = value
        End Set
    End Property

    ''' <summary>
    ''' Makes the control post the whole page back, as a button that sends a file must.
    ''' </summary>
    Public Sub RegisterPostBackTrigger(ByVal control As Control)
        Dim manager As ScriptManager = ScriptManager.GetCurrent(Me)
        If manager IsNot Nothing AndAlso control IsNot Nothing Then
            manager.RegisterPostBackControl(control)
        End If
    End Sub

    ''' <summary>
    ''' The URL with the value of each of its query parameters encrypted.
    ''' </summary>
    Public Function EncryptUrlParameter(ByVal url As String) As String
        Dim query As Integer = url.IndexOf("?"c)
        If query < 0 Then Return url
        Dim parts() As String = url.Substring(query + 1).Split("&"c)
        For i As Integer = 0 To parts.Length - 1
            Dim eq As Integer = parts(i).IndexOf("="c)
            If eq > 0 Then
                parts(i) = parts(i).Substring(0, eq + 1) & Me.Encrypt(HttpUtility.UrlDecode(parts(i).Substring(eq + 1)), True)
            End If
        Next
        Return url.Substring(0, query + 1) & String.Join("&", parts)
    End Function

#End Region

End Class
