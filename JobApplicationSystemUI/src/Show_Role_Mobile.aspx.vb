#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Partial Public Class Show_Role_Mobile
 Inherits BaseApplicationPage


    Public Sub SetPageFocus()
        SetFocusOnLoad()
    End Sub

    ' Load data from each table into the page's user interface.
    ' This routine is called by the Page_Load event handler
    Public Sub LoadData()
            LoadData_Base()


    End Sub

    Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

   Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

           Return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)

   End Function 

   Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
           Page_InitializeEventHandlers_Base(sender, e)
    End Sub  ' End of Page_Init


   ' This routine is used for clearing control data from the session
   ' and caching for faster retrieval.  Only data that needs to be
   ' retained for the entirer session is put in the Session Cache.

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
        Return SaveViewState_Base
    End Function

   Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Page_PreRender_Base(sender, e)
    End Sub  ' End of Page_PreRender

   'The SaveData event handler provides a mechanism to save processed record data 
   ' into the database that is safe and convenient for both developers and application
   ' users.  To further enhance the utility of this function, call this function in 
   ' Event_handlers.  Optionally, any number of checks can be performed once
   ' the data from the page is saved.  For example, the record could be "handled" in
   ' such a way that subsequent changes by the user would cause  a new record to
   ' be created instead of updating the currently displayed one.
   Public Overrides Sub SaveData()
           SaveData_Base()
   End Sub  'SaveData

   Public Overrides Sub SetControl(ByVal control As String)
           SetControl_Base(control)
   End Sub

   Public Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
      Try
         PreInit_Base()
      Catch ex As Exception
         ' Ignore errors
      End Try
   End Sub  'Page_PreInit


   <System.Web.Services.WebMethod()> _
   Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
   End Function

   <System.Web.Services.WebMethod()> _
   Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
  End Function


    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

   Public Sub SetRoleRecordControl()
      SetRoleRecordControl_Base()
   End Sub

   Public Sub SetUserRoleTableControl()
      SetUserRoleTableControl_Base()
   End Sub

   Protected Overridable Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      If Me.FindControlRecursively("Infiniteframe") Is Nothing Then
            Dim infiScript As Control = FindControlRecursively("InfiScript")
            Page.Header.Controls.Remove(infiScript)
      End If

      Authorize("")

      If Not IsPostBack Then
         ValidationSummary1.HeaderText = GetResourceValue("ValidationSummaryHeaderText", "JobApplicationSystem")  'EITHER CHANGE THE VALUE IN GENERATED CODE OR CHANGE THE  KEY IN RESOURCE FILE
      End If


    If Not IsPostBack OrElse Request("__EVENTTARGET") = "ChildWindowPostBack" OrElse Request("__EVENTTARGET") = "isd_geo_location" Then

            LoadData()


    End If

      Me.Page.Title = "Role"

       If Not IsPostBack
       ScriptManager.RegisterStartupScript(me, Me.GetType(), "PopupScript", "openPopupPage('QPageSize');", true)
           
        End if
  End Sub 'Page_Load
  
End Class


Namespace Controls.Show_Role_Mobile


Public Class UserRoleTableControlRow
  Inherits BaseUserRoleTableControlRow
  
    End Class


Public Class UserRoleTableControl
  Inherits BaseUserRoleTableControl
  
End Class

Public Class RoleRecordControl
  Inherits BaseRoleRecordControl
  
End Class ' RoleRecordControl

End Namespace
