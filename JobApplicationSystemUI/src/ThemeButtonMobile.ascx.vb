#Region "Imports statements"

Option Strict On
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections
Imports System.Collections.Generic

#End Region

' You can add custom code to this file. Changes that you make to this file will not 
' be overwritten by the code generator.


Partial Public Class ThemeButtonMobile
              Inherits BaseApplicationUserControl
    implements IThemeButtonMobile
#Region "Variables declaration"

    
    
    
    
#End Region
  
#Region "Event handlers"

    ''' <summary>
    ''' Created once per instance at construction and bound to the private EvaluateFormula below,
    ''' letting holders of this public delegate reach that private overload; the method's signature
    ''' must stay compatible with the delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
    
    ''' <summary>
    ''' Handles MyBase.Init makes this run during the Init stage, ahead of view state loading, with
    ''' sender and e forwarded untouched.
    ''' </summary>
    Public Sub Page_InitializeEventHandlers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init


        Page_InitializeEventHandlers_Base(sender, e)
    End Sub 'Page_InitializeEventHandlers

    Protected Overrides Sub SaveControlsToSession()
    
        SaveControlsToSession_Base()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        ClearControlsFromSession_Base()
    End Sub

    ''' <summary>
    ''' The argument is whatever SaveViewState returned on the prior request, so the two overrides
    ''' must agree on the saved shape.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)

        LoadViewState_Base(savedState)
    End Sub
    
    ''' <summary>
    ''' This return value is stored with the page and handed to LoadViewState when the page posts
    ''' back.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
    
        Return   SaveViewState_Base()
    End Function


    Public Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Page_PreRender_Base(sender, e)
    End Sub
#End Region
  
#Region "Data Load Events"

    Public Sub LoadData()
        LoadData_Base()
    End Sub

    ''' <summary>
    ''' Forwards formula, record, format, variables and includeDS in the same order; Overloads
    ''' allows it alongside same-named base members.
    ''' </summary>
    private Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        return EvaluateFormula_Base(formula, dataSourceForEvaluate, format, variables, includeDS)
    End Function

#End Region

#Region "SetControl"

    Public Overrides Sub SetControl(ByVal control As String)
    
        SetControl_Base(control)
    End Sub

#End Region

#Region "Page Overrides"

    ''' <summary>
    ''' As a Shared method it cannot touch any control instance state; everything comes in as
    ''' parameters and goes to the base routine as is.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function GetRecordFieldValue(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal fieldName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    
    
        Return GetRecordFieldValue_Base(tableName, recordID, columnName, fieldName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
    
    End Function

    ''' <summary>
    ''' Mirrors GetRecordFieldValue's pass-through, minus the fieldName parameter.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function GetImage(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String, ByVal title As String, ByVal closeBtnText As String, ByVal persist As Boolean, ByVal popupWindowHeight As Integer, ByVal popupWindowWidth As Integer, ByVal popupWindowScrollBar As Boolean) As Object()
    
    
        Return GetImage_Base(tableName, recordID, columnName, title, closeBtnText, persist, popupWindowHeight, popupWindowWidth, popupWindowScrollBar)
   
    End Function

    Protected Overrides Sub BasePage_PreRender(sender As Object, e As EventArgs)

        ' Base pre-render processing completes first, and only afterwards is Base_RegisterPostback
        ' invoked.
        MyBase.BasePage_PreRender(sender, e)
        Base_RegisterPostback()
    End Sub

#End Region

#Region "Control Methods"

    ' Button_Click event handler
    Public Sub Button_Click(ByVal sender As Object, ByVal args As System.EventArgs)

        ' Lacking a Handles clause, this fires only once markup or AddHandler wires it to a
        ' button's Click event.
        Button_Click_Base(sender, args) 
    End Sub


     'Sets the various properties of the Button button
    Public Sub SetButton()
        
        SetButton_Base()
    
    
    End Sub

#End Region

#Region "Utility functions"
            
#End Region

End Class
