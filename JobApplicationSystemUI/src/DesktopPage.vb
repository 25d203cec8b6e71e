Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

''' <summary>
''' The page class of every desktop page (Add-, Edit- and Show-T, the T tables, the quick selectors). The
''' pages differ only in their markup: this class does for each of them what each mobile page class does
''' for its own page, with the record and table controls and the page buttons the markup holds.
''' </summary>
Public Class DesktopPage
    Inherits BaseApplicationPage

    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreInit
        Me.GetSelectedLanguage()
    End Sub

    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        If Not String.IsNullOrEmpty(Me.Enctype) Then
            Me.Page.Form.Enctype = Me.Enctype
        End If
        AddButtonHandler("SaveButton", AddressOf SaveButton_Click)
        AddButtonHandler("OKButton", AddressOf SaveButton_Click)
        AddButtonHandler("SaveAndNewButton", AddressOf SaveAndNewButton_Click)
        AddButtonHandler("CancelButton", AddressOf CancelButton_Click)
        AddButtonHandler("BackButton", AddressOf CancelButton_Click)
        AddButtonHandler("EditButton", AddressOf EditButton_Click)
    End Sub

    Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Authorize("")
        If Not Me.IsPostBack OrElse Me.Request("__EVENTTARGET") = "ChildWindowPostBack" Then
            Me.LoadData()
        End If
    End Sub

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        If Me.GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", True)
        End If
        Dim saveAndNew As Control = Me.FindControlRecursively("SaveAndNewButton")
        If saveAndNew IsNot Nothing AndAlso Me.GetDecryptedURLParameter("SaveAndNewVisible") = "False" Then
            saveAndNew.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The page methods of the controls' hover previews (PopupDisplayWindowCallBackWith20): title, close
    ''' button text, content (the image of a record's field, or the whole text of a shortened field),
    ''' persist, width, height and scroll bar of the box, as the desktop header control (on every desktop page) makes them.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return Global.JobApplicationSystem.UI.Header.GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> _
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return Global.JobApplicationSystem.UI.Header.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    ''' <summary>
    ''' Loads and binds, in one transaction, each record and table control of the page that is not inside
    ''' another one (those are loaded by their parent).
    ''' </summary>
    Public Sub LoadData()
        Try
            DbUtils.StartTransaction()
            Me.DataBind()
            For Each ctl As Control In PageLevelControls(True)
                If ctl.Visible Then
                    LoadControl(ctl)
                End If
            Next
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "Page_Load_Error_Message", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Public Overrides Sub SetControl(ByVal control As String)
        LoadControl(Me.FindControlRecursively(control))
    End Sub

    Private Shared Sub LoadControl(ByVal ctl As Object)
        If ctl IsNot Nothing Then
            ctl.LoadData()
            ctl.DataBind()
        End If
    End Sub

    Public Overrides Sub SaveData()
        For Each ctl As Object In PageLevelControls(True)
            If TypeOf ctl Is BaseApplicationRecordControl Then
                ctl.SaveData()
            End If
        Next
    End Sub

#Region "Page buttons"

    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        If SaveRecords(sender) Then
            Me.ShouldSaveControlsToSession = True
            Me.RedirectBack()
        End If
    End Sub

    Public Sub SaveAndNewButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        If SaveRecords(sender) Then
            Me.ShouldSaveControlsToSession = True
            Me.Response.Redirect(SiblingPage("Add"))
        End If
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.ShouldSaveControlsToSession = True
        Me.RedirectBack()
    End Sub

    Public Sub EditButton_Click(ByVal sender As Object, ByVal args As EventArgs)
        Me.ShouldSaveControlsToSession = True
        Me.Response.Redirect(SiblingPage("Edit") & Me.Request.Url.Query)
    End Sub

    ''' <summary>
    ''' Saves every record control of the page in one transaction. A page opened from another page's
    ''' field (Target, IndexField, Formula, DFKA) hands the saved record back to that field instead of
    ''' going back. False when the page stays: after a failure (shown as an alert) or a hand-back.
    ''' </summary>
    Private Function SaveRecords(ByVal sender As Object) As Boolean
        Dim shouldRedirect As Boolean = True
        Try
            DbUtils.StartTransaction()
            If Not Me.IsPageRefresh Then
                Me.SaveData()
            End If
            Me.CommitTransaction(sender)

            Dim target As String = UrlParameter("Target")
            Dim field As String = UrlParameter("IndexField")
            Dim formula As String = UrlParameter("Formula")
            Dim displayFieldName As String = UrlParameter("DFKA")
            If target <> "" AndAlso field <> "" Then
                Dim rec As PrimaryKeyRecord = Nothing
                For Each ctl As Control In PageLevelControls(True)
                    If TypeOf ctl Is BaseApplicationRecordControl Then
                        rec = CType(CType(ctl, BaseApplicationRecordControl).DataSource, PrimaryKeyRecord)
                        Exit For
                    End If
                Next
                Dim id As String = ""
                Dim value As String = ""
                If rec IsNot Nothing Then
                    Dim table As BaseTable = CType(rec.TableAccess, BaseTable)
                    id = rec.GetValue(table.TableDefinition.ColumnList.GetByAnyName(field)).ToString()
                    If formula <> "" Then
                        Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                        variables.Add(table.TableDefinition.TableCodeName, rec)
                        value = EvaluateFormula(formula, rec, variables)
                    ElseIf displayFieldName = "" Then
                        value = id
                    Else
                        value = rec.GetValue(table.TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
                    End If
                End If
                MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                shouldRedirect = False
            ElseIf target <> "" Then
                MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                shouldRedirect = False
            End If
        Catch ex As Exception
            Me.RollBackTransaction(sender)
            shouldRedirect = False
            Me.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
        Return shouldRedirect
    End Function

    Private Function EvaluateFormula(ByVal formula As String, ByVal rec As BaseRecord, ByVal variables As IDictionary(Of String, Object)) As String
        Dim evaluator As New FormulaEvaluator(Nothing)
        For Each kvp As KeyValuePair(Of String, Object) In variables
            evaluator.Variables.Add(kvp.Key, kvp.Value)
        Next
        evaluator.CallingControl = Me
        evaluator.DataSource = rec
        Dim result As Object = evaluator.Evaluate(formula)
        Return If(result Is Nothing, "", result.ToString())
    End Function

    Private Function UrlParameter(ByVal name As String) As String
        If String.IsNullOrEmpty(Me.Request(name)) Then
            Return ""
        End If
        Return Me.GetDecryptedURLParameter(name)
    End Function

    ''' <summary>
    ''' The page of the same table with another prefix: Edit-Departments.aspx for "Edit" on Show-Departments.aspx.
    ''' </summary>
    Private Function SiblingPage(ByVal prefix As String) As String
        Dim name As String = VirtualPathUtility.GetFileName(Me.AppRelativeVirtualPath)
        Return prefix & name.Substring(name.IndexOf("-"c))
    End Function

    Private Sub AddButtonHandler(ByVal id As String, ByVal handler As EventHandler)
        For Each ctl As Control In PageLevelControls(False)
            If TypeOf ctl Is IThemeButton AndAlso String.Compare(ctl.ID, id, True) = 0 Then
                AddHandler CType(ctl, IThemeButton).Button.Click, handler
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' The controls of the page outside its record and table controls, in page order; with
    ''' recordAndTableControls, only the record and table controls among them.
    ''' </summary>
    Private Function PageLevelControls(ByVal recordAndTableControls As Boolean) As List(Of Control)
        Dim list As New List(Of Control)()
        CollectPageLevelControls(Me, recordAndTableControls, list)
        Return list
    End Function

    Private Shared Sub CollectPageLevelControls(ByVal parent As Control, ByVal recordAndTableControls As Boolean, ByVal list As List(Of Control))
        For Each c As Control In parent.Controls
            Dim isDataControl As Boolean = TypeOf c Is BaseApplicationRecordControl OrElse TypeOf c Is BaseApplicationTableControl
            If isDataControl OrElse Not recordAndTableControls Then
                list.Add(c)
            End If
            If Not isDataControl Then
                CollectPageLevelControls(c, recordAndTableControls, list)
            End If
        Next
    End Sub

End Class
