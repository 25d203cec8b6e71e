Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Data.InformationSchema
Imports JobApplicationSystem.UI.Controls.Add_EmploymentHistory_Mobile


Partial Public Class Add_EmploymentHistory_Mobile
    Inherits JobApplicationSystem.UI.BaseApplicationPage
#Region "Section 1: Do not modify this section."

    Public Sub SetPageFocus()
        Me.SetFocusOnLoad()
    End Sub

    Public Sub LoadData()
        Me.LoadData_Base()
    End Sub

    ' Setting the delegate for formula evaluation.
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Private Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function


    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Me.Page_InitializeEventHandlers_Base(sender, e)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        Me.SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        Me.ClearControlsFromSession_Base()
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Me.LoadViewState_Base(savedState)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return Me.SaveViewState_Base()
    End Function

    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Me.Page_PreRender_Base(sender, e)
    End Sub

    Public Overrides Sub SaveData()
        Me.SaveData_Base()
    End Sub

    Public Overrides Sub SetControl(ByVal control As String)
        Me.SetControl_Base(control)
    End Sub

    Public Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
        Try
            Me.PreInit_Base()
        Catch ex As Exception
        End Try
    End Sub

    <System.Web.Services.WebMethod()> Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return Add_EmploymentHistory_Mobile.GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    <System.Web.Services.WebMethod()> Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
        Return Add_EmploymentHistory_Mobile.GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    End Function

    Protected Overrides Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.BasePage_PreRender(sender, e)
        Me.Base_RegisterPostback()
    End Sub


    Public Sub SaveButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Me.SaveButton_Click_Base(sender, args)
    End Sub

    Public Sub SetEmploymentHistoryRecordControl()
        Me.SetEmploymentHistoryRecordControl_Base()
    End Sub

    Public Sub SetSaveButton()
        Me.SetSaveButton_Base()
    End Sub


#End Region

    ' Summary:
    '     The ApplicantID dropdown control.
    Public WithEvents ApplicantID As System.Web.UI.WebControls.DropDownList

    ' Summary:
    '     The ApplicantIDLabel Literal control.
    Public WithEvents ApplicantIDLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The CancelButton ImageButton control.
    Public WithEvents CancelButton As System.Web.UI.WebControls.ImageButton

    ' Summary:
    '     The DateLeftLabel Literal control.
    Public WithEvents DateLeftLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The DateStartedLabel Literal control.
    Public WithEvents DateStartedLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The EmployerLocationLabel Literal control.
    Public WithEvents EmployerLocationLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The EmployerNameLabel Literal control.
    Public WithEvents EmployerNameLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The EmploymentHistoryRecordControl control.
    Public WithEvents EmploymentHistoryRecordControl As JobApplicationSystem.UI.Controls.Add_EmploymentHistory_Mobile.EmploymentHistoryRecordControl

    ' Summary:
    '     The JobTitleLabel Literal control.
    Public WithEvents JobTitleLabel As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The PageTitle Literal control.
    Public WithEvents PageTitle As System.Web.UI.WebControls.Literal

    ' Summary:
    '     The SaveButton ImageButton control.
    Public WithEvents SaveButton As System.Web.UI.WebControls.ImageButton

    ' Summary:
    '     The ValidationSummary1 ValidationSummary control.
    Public WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary

End Class
