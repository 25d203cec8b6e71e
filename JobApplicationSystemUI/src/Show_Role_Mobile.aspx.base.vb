#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Partial Public Class Show_Role_Mobile
       Inherits BaseApplicationPage

        Protected Sub Page_InitializeEventHandlers_Base(ByVal sender As Object, ByVal e As System.EventArgs)

            If (Not (String.IsNullOrEmpty(Me.Enctype))) Then
                Me.Page.Form.Enctype = Me.Enctype
            End If

            Me.ClearControlsFromSession()
            Page.Session("isd_geo_location") = "<location><error>LOCATION_ERROR_DISABLED</error></location>"
            Dim newScript As HtmlGenericControl = New HtmlGenericControl("script")
            newScript.Attributes.Add("type", "text/javascript")
            newScript.InnerHtml = "var iframeName = """";var bolea = """ + "False" + _
            """;if(window.frameElement != null){iframeName =window.frameElement.id;}if(iframeName.indexOf(""Infiniteframe"") == -1){bolea = ""True"";}if (bolea == ""False"") {window.alert = function() {};}"
            newScript.ID = "InfiScript"
            Page.Header.Controls.Add(newScript)

        End Sub

        Private Sub Base_RegisterPostback()
        End Sub


        Public Shared Function GetRecordFieldValue_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, 
                  ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            If (Not IsNothing(recordID))
                recordID = HttpUtility.UrlDecode(recordID)
            End If

            If Not BaseClasses.Configuration.ApplicationSettings.Current.SecurityDisabled AndAlso New BaseClasses.Utils.SecurityControls().GetUserStatus() = "" Then Throw New UnauthorizedAccessException()
            Dim fieldValue As String = MiscUtils.GetFieldData(tableName, recordID, columnName)
            fieldValue = NetUtils.EncodeStringForHtmlDisplay(fieldValue)

            Return New object(6) {title, closeBtnText, fieldValue, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar}
        End Function

        Public Shared Function GetImage_Base(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, 
                  ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()

            Dim tag As String = "<IMG alt =""" & HttpUtility.HtmlAttributeEncode(title) & _
                """ src =""../Shared/ExportFieldValue.aspx?Table=" & HttpUtility.HtmlAttributeEncode(tableName) & _
                "&Field=" & HttpUtility.HtmlAttributeEncode(columnName) & "&Record=" & HttpUtility.HtmlAttributeEncode(recordID) & """/>"

            Return New object(7) {title, closeBtnText, tag, persist, popupWindowWidth, popupWindowHeight, popupWindowScrollBar, Nothing}
        End Function

        Public Sub SetControl_Base(ByVal control As String)

            Select Case control

                Case "RoleRecordControl"

                    SetRoleRecordControl()

                Case "UserRoleTableControl"

                    SetUserRoleTableControl()

            End Select

        End Sub

        ' Save the data that the user has entered into the database. The current
        ' record is part of a dataset. A dataset contains all records that match
        ' the current criteria.  The navigation at the top of a record lets a 
        ' user page through the records in a dataset.  A dataset may contain
        ' one or more records.
        Public Sub SaveData_Base()
            ' The RoleRecordControl RecordControl handles most of the data in this page.
            Me.RoleRecordControl.SaveData()

        End Sub


        ' This routine is used for clearing control data from the session
        ' and caching for faster retrieval.  Only data that needs to be
        ' retained for the entirer session is put in the Session Cache.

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

        Public Sub PreInit_Base()

            GetSelectedLanguage()

        End Sub

        Sub Page_PreRender_Base(ByVal sender As Object, ByVal e As System.EventArgs)


               If CType(Me.Page, BaseApplicationPage).GetDecryptedURLParameter("RedirectStyle") = "Popup" Then
                    ScriptManager.RegisterStartupScript(me, Me.GetType(), "QPopupCreateHeader", "QPopupCreateHeader();", true)

                End If

        End Sub  ' End of Page_PreRender

   Public Sub LoadData_Base()
      ' Load data from each table into the page's user interface.

      Try
       If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

        DbUtils.StartTransaction

    End If

         DataBind()

         ' Load data for each record and table UI control.
         ' Ordering is important because child controls get
         ' their parent ids from their parent UI controls.
         

         Me.SetRoleRecordControl()

         If IsNothing(Me.Master) = False Then
            Dim menu As BaseClasses.IMenuComponent = DirectCast(Master.FindControl("_MenuV"), BaseClasses.IMenuComponent)
            If IsNothing(menu) = False Then
                menu.HiliteSettings = "RoleMenuItem"
            End If
         End If
      Catch ex As Exception
         MiscUtils.RegisterJScriptAlert (Me, "Page_Load_Error_Message", ex.Message)
      Finally
       If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

            DbUtils.EndTransaction

    End If
      End Try

   End Sub

   Public Overridable Function EvaluateFormula_Base(ByVal formula as String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format as String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) as String
      Dim formulaEvaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

      If Not variables Is Nothing Then
         Dim variablesEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
         While variablesEnumerator.MoveNext
            formulaEvaluator.Variables.Add(variablesEnumerator.Current.Key, variablesEnumerator.Current.Value)
         End While
      End If

      formulaEvaluator.CallingControl = Me

      formulaEvaluator.DataSource = dataSourceForEvaluate

      Dim value as Object = formulaEvaluator.Evaluate(formula)

      If value Is Nothing Then
         return ""
      Else
         If Not String.IsNullOrEmpty(format) AndAlso ( String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
         Else
            Return value.ToString
         End If
      End If
   End Function

    Public Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format as String, ByVal variables As IDictionary(Of String, Object)) as String
        return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Private Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) as String
        return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True)
    End Function

    Public Function EvaluateFormula(ByVal formula as String, ByVal includeDS As Boolean) as String
        return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Function EvaluateFormula(ByVal formula as String) as String
        return EvaluateFormula(formula, Nothing, Nothing, Nothing, True)
    End Function


   ' Create Set and Get methods for each subpage and its associated row identifier.
   ' Ordering is important because child controls get
   ' their parent ids from their parent UI controls.
   Public Sub SetRoleRecordControl_Base()
      If Me.RoleRecordControl.Visible Then
         Me.RoleRecordControl.LoadData()
         Me.RoleRecordControl.DataBind()
      End If
   End Sub

    Public Sub SetUserRoleTableControl_Base()
      If Me.UserRoleTableControl.Visible Then
         Me.UserRoleTableControl.LoadData()
         Me.UserRoleTableControl.DataBind()
      End If
   End Sub


End Class 'Show_Role_MobileBase
