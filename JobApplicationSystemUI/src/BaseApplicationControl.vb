Imports System.Web
Imports System.Web.UI
Imports System.Collections.Generic

Imports BaseClasses

''' <summary>
''' What the record controls and the table controls share: the reload flags, the values they keep
''' in session per page, and the forms of ModifyRedirectUrl and EvaluateExpressions that lead to
''' the five-argument EvaluateExpressions each of them overrides. Child markup parses as child
''' controls.
''' </summary>
<ParseChildren(False)> _
Public Class BaseApplicationControl
    Inherits System.Web.UI.Control

    Private _dataChanged As Boolean = False
    Private _resetData As Boolean = False

    ''' <summary>
    ''' Set when records were saved or deleted, so the control reloads them at PreRender.
    ''' </summary>
    Public Property DataChanged() As Boolean
        Get
            Return _dataChanged
        End Get
        Set(ByVal value As Boolean)
            _dataChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Set when the control must reload and rebind its data at PreRender.
    ''' </summary>
    Public Property ResetData() As Boolean
        Get
            Return _resetData
        End Get
        Set(ByVal value As Boolean)
            _resetData = value
        End Set
    End Property

    ''' <summary>
    ''' The first control with the given ID under parent, depth first.
    ''' </summary>
    Public Shared Function FindControlRecursively(ByVal parent As Control, ByVal id As String) As Control
        Return BaseClasses.Utils.MiscUtils.FindControlRecursively(parent, id)
    End Function

#Region "Session"

    ' Values are kept per session and per page, like the menu controls keep theirs.

    Public Overridable Sub SaveToSession(ByVal control As Control, ByVal value As String)
        SaveToSession(control.UniqueID, value)
    End Sub

    Public Overridable Sub SaveToSession(ByVal control As Control, ByVal variable As String, ByVal value As String)
        SaveToSession(control.UniqueID & variable, value)
    End Sub

    Public Overridable Sub SaveToSession(ByVal name As String, ByVal value As String)
        Me.Page.Session.Item(GetValueKey(name)) = value
    End Sub

    Public Overridable Function GetFromSession(ByVal control As Control) As String
        Return GetFromSession(control.UniqueID, Nothing)
    End Function

    Public Overridable Function GetFromSession(ByVal control As Control, ByVal defaultValue As String) As String
        Return GetFromSession(control.UniqueID, defaultValue)
    End Function

    Public Overridable Function GetFromSession(ByVal control As Control, ByVal variable As String, ByVal defaultValue As String) As String
        Return GetFromSession(control.UniqueID & variable, defaultValue)
    End Function

    Public Overridable Function GetFromSession(ByVal name As String) As String
        Return GetFromSession(name, Nothing)
    End Function

    Public Overridable Function GetFromSession(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = CStr(Me.Page.Session.Item(GetValueKey(name)))
        If value Is Nothing OrElse value.Trim = "" Then
            value = defaultValue
        End If
        Return value
    End Function

    Public Overridable Sub RemoveFromSession(ByVal control As Control)
        RemoveFromSession(control.UniqueID)
    End Sub

    Public Overridable Sub RemoveFromSession(ByVal control As Control, ByVal variable As String)
        RemoveFromSession(control.UniqueID & variable)
    End Sub

    Public Overridable Sub RemoveFromSession(ByVal name As String)
        Me.Page.Session.Remove(GetValueKey(name))
    End Sub

    Public Overridable Function InSession(ByVal control As Control) As Boolean
        Return InSession(control.UniqueID)
    End Function

    Public Overridable Function InSession(ByVal control As Control, ByVal variable As String) As Boolean
        Return InSession(control.UniqueID & variable)
    End Function

    Public Overridable Function InSession(ByVal name As String) As Boolean
        Return Me.Page.Session.Item(GetValueKey(name)) IsNot Nothing
    End Function

    Public Overridable Function GetValueKey(ByVal name As String) As String
        Return Me.Page.Session.SessionID & Me.Page.AppRelativeVirtualPath & name
    End Function

    ''' <summary>
    ''' Saves the control's values when the page asks for it, as the page is unloaded.
    ''' </summary>
    Private Sub Control_SaveControls_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Dim thisPage As BaseApplicationPage = TryCast(Me.Page, BaseApplicationPage)
        If thisPage IsNot Nothing AndAlso thisPage.ShouldSaveControlsToSession Then
            SaveControlsToSession()
        End If
    End Sub

    Protected Overridable Sub SaveControlsToSession()
    End Sub

    Protected Overridable Sub ClearControlsFromSession()
    End Sub

#End Region

#Region "Expressions"

    Public Overridable Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, bEncrypt)
    End Function

    Public Overridable Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Without a record only the numbered placeholders are filled; a record control passes its
    ''' record, a table control's subclasses the record of the selected row.
    ''' </summary>
    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, CType(Nothing, IRecord), bEncrypt)
    End Function

    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return EvaluateExpressions(url, arg, CType(Nothing, IRecord), bEncrypt, includeSession)
    End Function

    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal rec As IRecord, ByVal bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, rec, bEncrypt, True)
    End Function

    Public Overridable Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal rec As IRecord, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return FillNumberedPlaceholders(url, arg)
    End Function

    ''' <summary>
    ''' Fills the numbered placeholders {0}, {1}… of url with the comma-separated names in arg.
    ''' </summary>
    Friend Shared Function FillNumberedPlaceholders(ByVal url As String, ByVal arg As String) As String
        If url IsNot Nothing AndAlso Len(arg) > 0 Then
            Dim args As String() = Split(arg, ",")
            For i As Integer = 0 To args.Length - 1
                url = url.Replace("{" & i.ToString() & "}", "{" & args(i).Trim() & "}")
            Next
        End If
        Return url
    End Function

    ''' <summary>
    ''' Replaces each {token} of text with valueOf(token); a token whose value is Nothing stays as
    ''' it is.
    ''' </summary>
    Friend Shared Function ReplaceTokens(ByVal text As String, ByVal valueOf As Func(Of String, String)) As String
        Dim result As New System.Text.StringBuilder()
        Dim pos As Integer = 0
        While pos < text.Length
            Dim openAt As Integer = text.IndexOf("{"c, pos)
            Dim closeAt As Integer = -1
            If openAt >= 0 Then
                closeAt = text.IndexOf("}"c, openAt + 1)
            End If
            If openAt < 0 OrElse closeAt < 0 Then
                result.Append(text.Substring(pos))
                Exit While
            End If
            result.Append(text.Substring(pos, openAt - pos))
            Dim value As String = valueOf(text.Substring(openAt + 1, closeAt - openAt - 1))
            If value Is Nothing Then
                result.Append(text.Substring(openAt, closeAt - openAt + 1))
            Else
                result.Append(value)
            End If
            pos = closeAt + 1
        End While
        Return result.ToString()
    End Function

#End Region

End Class
