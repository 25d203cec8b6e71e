Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Web.UI
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils


Public Class BaseApplicationMenuControlGEN
    Inherits BaseMenuControl

		#Region "Utils"
		

    ''' <summary>
    ''' Set while EvaluateExpressions runs, so that a control evaluating the same URL cannot
    ''' re-enter this method.
    ''' </summary>
    Private _modifyRedirectUrlInProgress As Boolean = False

    ' ****************************************************************************
    ' This function is used to evaluate as a whole
    '    the properties that are sensitive to expressions (redirect, confirmation messages, etc)
    ' It returns a string that can be used as the new value for each such property
    '   placed between "{" and "}" are identifiers that need to be replaced by the appropriate value
    '      each identifier is expected to be a sequence of records (linked together with "." or ".child.")
    '      . record links are replaced with "_x002E_" before looking into the list of controls
    '   if a value from a page control, it will look for an expression field/get_field_html
    '   if a value from a page parameter, it will use that value (overrides any control with the same id)
    '   most such expressions can be modured to indicate that the value should be encoded before replacement.
    '{field[;encode]} or {control-id.field[;encode]} or {field_html[;encode]} or {control-id.field_html[;encode]}
    ' ****************************************************************************

    Public Overridable Function ModifyRedirectUrl( _
                        ByVal redirectUrl As String, ByVal redirectArgument As String _
                        ) As String

      Return EvaluateExpressions(redirectUrl, redirectArgument, False)

    End Function

    Public Overridable Function ModifyRedirectUrl( _
                        ByVal redirectUrl As String, ByVal redirectArgument As String, _
                        ByVal bEncrypt As Boolean _
                        ) As String

      Return EvaluateExpressions(redirectUrl, redirectArgument, bEncrypt)

    End Function

    Public Overridable Function EvaluateExpressions( _
                        ByVal redirectUrl As String, ByVal redirectArgument As String, _
                        ByVal bEncrypt As Boolean _
                        ) As String

      ' A nested call made while an evaluation is already running gets Nothing rather than a URL,
      ' so callers must handle a Nothing result.
      If _modifyRedirectUrlInProgress Then
        ' This could happen when executing close-dialog functions
        Return Nothing
      End If
      _modifyRedirectUrlInProgress = True
      Dim destUrl As String = redirectUrl

      ' A null or blank URL yields an empty string, not Nothing.
      If destUrl Is Nothing OrElse destUrl.Trim = "" Then
        _modifyRedirectUrlInProgress = False
        Return ""
      End If
      ' if no expressions then just stick with it
      If destUrl.IndexOf("{"c) < 0 Then
        _modifyRedirectUrlInProgress = False
        Return destUrl
      End If

      ' if this is a server button, there must be a redirect that has a parent table control
      ' otherwise no point in doing the replace, arguments just get ignored
      Dim identifier, remainingUrl As String
      Dim ctl As Control
      Dim controls As Hashtable
      Dim allRecordControls, leadList As ArrayList
      If Len(redirectArgument) > 0 Then
        ' arguments are passed in as extra expressions - this is for legacy code
        Dim args As String() = Split(redirectArgument, ",")
        Dim i As Integer
        For i = 0 To args.Length - 1
          ' Each legacy argument fills a numbered placeholder, e.g. "id={0}" with argument
          ' "Rec.ID" becomes "id={Rec.ID}". The new identifier is then resolved like any other
          ' expression.
          destUrl = destUrl.Replace("{" & i.ToString & "}", "{" & args(i) & "}")
        Next
        ' The arguments are already merged into the URL, so they are not passed again to the
        ' record and table controls.
        redirectArgument = ""
      End If

      allRecordControls = GetAllRecordAndTableControls()
      If allRecordControls.Count = 0 Then
        ' nothing to replace
        _modifyRedirectUrlInProgress = False
        Return destUrl
      End If
      ' Use a hash table to make look-up faster
      controls = New Hashtable()
      For Each ctl In allRecordControls
        ' Keys are UniqueIDs, so an identifier prefix only picks a lead control when it matches a
        ' control's UniqueID exactly.
        controls.Add(ctl.UniqueID, ctl)
      Next

      ' now for each identifier {ctl.field,...} look for the record control and replace the value
      leadList = New ArrayList()
      remainingUrl = destUrl
      ' Walks the identifiers from left to right. It stops at the first "}" that comes before the
      ' next "{", so nothing after that point is scanned.
      While remainingUrl.IndexOf("{"c) >= 0 And _
          remainingUrl.IndexOf("}"c) > 0 And _
          remainingUrl.IndexOf("{"c) < remainingUrl.IndexOf("}"c)

        Dim beginIdentifier As Integer = remainingUrl.IndexOf("{"c)
        Dim endIdentifier As Integer = remainingUrl.IndexOf("}"c)
        ' For "a.aspx?x={Rec:ID}&y=1", identifier is "Rec:ID" and the scan continues on "&y=1".
        identifier = remainingUrl.Substring(beginIdentifier + 1, endIdentifier - beginIdentifier - 1)
        remainingUrl = remainingUrl.Substring(endIdentifier + 1)

        Dim prefix As String = Nothing

        ' A colon at index 0 gives no prefix, so ":ID" is not tied to any control.
        If identifier.IndexOf(":") > 0 Then
          prefix = identifier.Substring(0, identifier.IndexOf(":"))
        End If

        If Not IsNothing(prefix) AndAlso prefix.Length > 0 AndAlso _
           StringUtils.InvariantLCase(prefix) <> StringUtils.InvariantLCase("NoUrlEncode:") AndAlso _
           Not BaseRecord.IsKnownExpressionPrefix(prefix) AndAlso _
           (controls.Contains(prefix) And Not leadList.Contains(prefix)) Then
          leadList.Add(prefix)
        End If
      End While

      ' Controls named as prefixes evaluate first, so they replace their identifiers before any
      ' other control with a compatible table can.
      For Each identifier In leadList
        ' prefix is the name of the record control
        ctl = controls.Item(identifier)
        If Not IsNothing(ctl) Then
          If TypeOf (ctl) Is BaseApplicationRecordControl Then
            destUrl = CType(ctl, BaseApplicationRecordControl).EvaluateExpressions(destUrl, redirectArgument, bEncrypt)
          ElseIf TypeOf (ctl) Is BaseApplicationTableControl Then
            destUrl = CType(ctl, BaseApplicationTableControl).EvaluateExpressions(destUrl, redirectArgument, bEncrypt)
          End If
        End If
      Next

      ' The remaining controls then evaluate the URL that the lead controls have already
      ' rewritten.
      For Each ctl In allRecordControls
        ' if this control was not already processed follow the ID expression, replace this one
        If leadList.IndexOf(ctl.ID) < 0 Then
          ' include the "." to make sure no other control (with a compatible
          ' DB table) ends up handling this replacement
          If TypeOf (ctl) Is BaseApplicationRecordControl Then
            destUrl = CType(ctl, BaseApplicationRecordControl).EvaluateExpressions(destUrl, redirectArgument, bEncrypt)
          ElseIf TypeOf (ctl) Is BaseApplicationTableControl Then
            destUrl = CType(ctl, BaseApplicationTableControl).EvaluateExpressions(destUrl, redirectArgument, bEncrypt)
          End If
        End If
      Next

      _modifyRedirectUrlInProgress = False
      Return destUrl
    End Function

    Protected Overridable Function GetAllRecordAndTableControls() As ArrayList
      Dim coll As ArrayList = New ArrayList()
      GetAllRecordAndTableControls(Me, coll)
      Return coll
    End Function

    ''' <summary>
    ''' Depth-first and parent before children, starting with the menu control itself, so nested
    ''' record and table controls are also collected.
    ''' </summary>
    Protected Overridable Sub GetAllRecordAndTableControls(ByVal ctl As Control, ByVal controlList As ArrayList)
      If ctl Is Nothing Then
        Return
      End If

      If TypeOf (ctl) Is BaseApplicationRecordControl OrElse _
               TypeOf (ctl) Is BaseApplicationTableControl Then
        controlList.Add(ctl)
      End If

      Dim c As Control
      For Each c In ctl.Controls
        GetAllRecordAndTableControls(c, controlList)
      Next
    End Sub

	''' <summary>
	''' Assumes the host page derives from BaseApplicationPage. The save only happens when the page
	''' asks for it.
	''' </summary>
	Protected Overridable Sub Control_SaveControls_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
					
						Dim thisPage As BaseApplicationPage = Me.Page
						
					If thisPage.ShouldSaveControlsToSession Then
					SaveControlsToSession()
				End If
				
	End Sub

	''' <summary>
	''' Empty hook. Derived controls override it to store their values.
	''' </summary>
	Protected Overridable Sub SaveControlsToSession()
		
	End Sub


			Public Overridable Sub SetControl(ByVal chartCtrlName As String)

			End Sub

	''' <summary>
	''' PreRender runs before Unload in the same request. Values saved at the last Unload stay
	''' available until this point and are then cleared, and Unload saves them again if the page
	''' asks.
	''' </summary>
	Protected Overridable Sub Control_ClearControls_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
				ClearControlsFromSession()
	End Sub

	''' <summary>
	''' Empty hook. Derived controls override it to remove their stored values.
	''' </summary>
	Protected Overridable Sub ClearControlsFromSession()
		
	End Sub

    Public Overridable Sub SaveToSession(ByVal control As System.Web.UI.Control, ByVal value As String)
      ' convenience method - explicit Page call not needed
      SaveToSession(control.UniqueID, value)
    End Sub

    Public Overridable Function GetFromSession(ByVal control As System.Web.UI.Control, ByVal defaultValue As String) As String
      ' convenience method - explicit Page call not needed
      Return GetFromSession(control.UniqueID, defaultValue)
    End Function

    Public Overridable Function GetFromSession(ByVal control As System.Web.UI.Control) As String
      ' convenience method - explicit Page call not needed
      Return GetFromSession(control.UniqueID, Nothing)
    End Function

    Public Overridable Sub RemoveFromSession(ByVal control As System.Web.UI.Control)
      ' convenience method - explicit Page call not needed
      RemoveFromSession(control.UniqueID)
    End Sub

    Public Overridable Function InSession(ByVal control As System.Web.UI.Control) As Boolean
      ' convenience method - explicit Page call not needed
      Return InSession(control.UniqueID)
    End Function

    ''' <summary>
    ''' The variable name is appended to the UniqueID with no separator.
    ''' </summary>
    Public Overridable Sub SaveToSession(ByVal control As System.Web.UI.Control, ByVal variable As String, ByVal value As String)
      ' convenience method - explicit Page call not needed
      SaveToSession(control.UniqueID & variable, value)
    End Sub

    Public Overridable Function GetFromSession(ByVal control As System.Web.UI.Control, ByVal variable As String, ByVal defaultValue As String) As String
      ' convenience method - explicit Page call not needed
      Return GetFromSession(control.UniqueID & variable, defaultValue)
    End Function

    Public Overridable Sub RemoveFromSession(ByVal control As System.Web.UI.Control, ByVal variable As String)
      ' convenience method - explicit Page call not needed
      RemoveFromSession(control.UniqueID & variable)
    End Sub

    Public Overridable Function InSession(ByVal control As System.Web.UI.Control, ByVal variable As String) As Boolean
      ' convenience method - explicit Page call not needed
      Return InSession(control.UniqueID & variable)
    End Function

    Public Overridable Sub SaveToSession(ByVal name As String, ByVal value As String)
      Me.Page.Session.Item(GetValueKey(name)) = value
    End Sub

    Public Overridable Function GetFromSession(ByVal name As String, ByVal defaultValue As String) As String
      Dim value As String = CStr(Me.Page.Session.Item(GetValueKey(name)))
      ' A stored empty or whitespace value reads as missing and returns the default. InSession
      ' still reports it as present.
      If value Is Nothing OrElse value.Trim = "" Then
        ' either the value does not exist in session or is empty-string: return the default
        value = defaultValue
      End If
      Return value
    End Function

    Public Overridable Function GetFromSession(ByVal name As String) As String
      Return GetFromSession(name, Nothing)
    End Function

    Public Overridable Sub RemoveFromSession(ByVal name As String)
      Me.Page.Session.Remove(GetValueKey(name))
    End Sub

    Public Overridable Function InSession(ByVal name As String) As Boolean
      Return Not Me.Page.Session.Item(GetValueKey(name)) Is Nothing
    End Function

    Public Overridable Function GetValueKey(ByVal name As String) As String
      ' Scopes each value to this session and this page. For example, name "Status" on
      ' "~/Jobs/Edit.aspx" gives the session ID followed by "~/Jobs/Edit.aspxStatus".
      Return Me.Page.Session.SessionID & Me.Page.AppRelativeVirtualPath & name
    End Function

    Public Overridable Function GetResourceValue(ByVal keyVal As String, ByVal appName As String) As String
      ' convenience access to resource
      Return BaseClasses.Resources.AppResources.GetResourceValue(keyVal, appName)
    End Function

    Public Overridable Function GetResourceValue(ByVal keyVal As String) As String
      ' convenience access to resource
      Return BaseClasses.Resources.AppResources.GetResourceValue(keyVal, Nothing)
    End Function


#End Region

End Class
