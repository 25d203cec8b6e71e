Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Data

''' <summary>
''' Base of the record controls and of the rows of the table controls. It holds one record and the
''' state the page keeps for it between requests, and expands the expressions of the URLs its
''' buttons build from that record. Child markup parses as child controls.
''' </summary>
<ParseChildren(False)> _
Public Class BaseApplicationRecordControl
    Inherits BaseApplicationControl

    ''' <summary>
    ''' The record shown by the control; subclasses type it through their DataSource property.
    ''' </summary>
    Protected _DataSource As BaseRecord

    Public Property DataSource() As BaseRecord
        Get
            Return _DataSource
        End Get
        Set(ByVal value As BaseRecord)
            _DataSource = value
        End Set
    End Property

    Private _isNewRecord As Boolean = True

    Public Property IsNewRecord() As Boolean
        Get
            Return _isNewRecord
        End Get
        Set(ByVal value As Boolean)
            _isNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' The table control this row belongs to: the nearest table control among its parents.
    ''' </summary>
    Public Overridable Function GetParentTableControl() As Control
        Dim ctl As Control = Me.Parent
        While ctl IsNot Nothing
            If TypeOf ctl Is BaseApplicationTableControl Then
                Return ctl
            End If
            ctl = ctl.Parent
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' The values now in the control's input fields, by field ID (text of text boxes, selected
    ''' value of lists, "True"/"False" of check boxes), so a row rebuilt on reload gets them back
    ''' through PreviousUIData. Fields of nested record and table controls are theirs.
    ''' </summary>
    Public Overridable Function PreservedUIData() As Hashtable
        Dim data As New Hashtable()
        CollectUIData(Me, data)
        Return data
    End Function

    Private Shared Sub CollectUIData(ByVal parent As Control, ByVal data As Hashtable)
        Dim c As Control
        For Each c In parent.Controls
            If c.ID IsNot Nothing Then
                If TypeOf c Is CheckBox Then
                    data(c.ID) = CType(c, CheckBox).Checked.ToString()
                ElseIf TypeOf c Is TextBox Then
                    data(c.ID) = CType(c, TextBox).Text
                ElseIf TypeOf c Is ListControl Then
                    data(c.ID) = CType(c, ListControl).SelectedValue
                End If
            End If
            If Not TypeOf c Is BaseApplicationRecordControl AndAlso Not TypeOf c Is BaseApplicationTableControl Then
                CollectUIData(c, data)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies back into the caller's variables the values the formula evaluator ended with.
    ''' </summary>
    Public Overridable Sub SetVariableLookups(ByVal variables As IDictionary(Of String, Object), ByVal evaluator As Object)
        If variables Is Nothing OrElse evaluator Is Nothing Then
            Return
        End If
        Dim evaluatorVariables As Object = evaluator.Variables
        Dim key As String
        For Each key In New List(Of String)(variables.Keys)
            If evaluatorVariables.ContainsKey(key) Then
                variables(key) = evaluatorVariables(key)
            End If
        Next
    End Sub

#Region "Expressions"

    ''' <summary>
    ''' Expands the URL's expressions from the control's record; subclasses pass their record to the
    ''' four-argument form.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return EvaluateExpressions(url, arg, _DataSource, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return EvaluateExpressions(url, arg, _DataSource, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Replaces each {PK}, {FV:Field} and {FK:ForeignKey} of the URL, bare or prefixed with this
    ''' control's ID ({ID:PK}), with the value from rec, encrypted when bEncrypt is set. No
    ''' expression the code builds reads the session, so includeSession changes nothing here.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal rec As IRecord, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return ExpandRecordExpressions(url, arg, rec, bEncrypt, Me.ID, TryCast(Me.Page, BaseApplicationPage))
    End Function

    ''' <summary>
    ''' Expands the expressions of url that belong to the control named controlId (bare ones or
    ''' those prefixed with controlId) from rec. Numbered placeholders {0}, {1}… are first filled
    ''' with the comma-separated names in arg. Expressions that rec cannot resolve stay as they are.
    ''' </summary>
    Friend Shared Function ExpandRecordExpressions(ByVal url As String, ByVal arg As String, ByVal rec As IRecord, ByVal bEncrypt As Boolean, ByVal controlId As String, ByVal page As BaseApplicationPage) As String
        If url Is Nothing OrElse url.IndexOf("{"c) < 0 Then
            Return url
        End If
        url = FillNumberedPlaceholders(url, arg)
        Dim record As BaseRecord = TryCast(rec, BaseRecord)
        If record Is Nothing Then
            Return url
        End If
        Return ReplaceTokens(url, Function(token As String) ExpandedValue(token, record, controlId, bEncrypt, page))
    End Function

    Private Shared Function ExpandedValue(ByVal token As String, ByVal record As BaseRecord, ByVal controlId As String, ByVal bEncrypt As Boolean, ByVal page As BaseApplicationPage) As String
        Dim value As String = GetExpressionValue(token, record, controlId)
        If value Is Nothing Then
            Return Nothing
        End If
        If bEncrypt AndAlso page IsNot Nothing Then
            value = page.Encrypt(value, True)
        End If
        Return HttpUtility.UrlEncode(value)
    End Function

    ''' <summary>
    ''' The value of one expression (without braces) for rec, or Nothing when it is not one of this
    ''' control's or rec has no value for it.
    ''' </summary>
    Private Shared Function GetExpressionValue(ByVal token As String, ByVal rec As BaseRecord, ByVal controlId As String) As String
        Dim parts As String() = token.Split(":"c)
        Dim start As Integer = 0
        If parts.Length > 1 AndAlso Not IsExpressionKind(parts(0)) Then
            ' Prefixed with a control ID: only that control expands it.
            If controlId Is Nothing OrElse String.Compare(parts(0), controlId, True) <> 0 Then
                Return Nothing
            End If
            start = 1
        End If
        Dim kind As String = parts(start).Trim().ToUpperInvariant()
        Dim name As String = Nothing
        If parts.Length > start + 1 Then
            name = parts(start + 1).Trim()
        End If

        Dim pkRec As PrimaryKeyRecord = TryCast(rec, PrimaryKeyRecord)
        Select Case kind
            Case "PK"
                If pkRec Is Nothing OrElse Not rec.IsCreated OrElse pkRec.GetID() Is Nothing Then
                    Return Nothing
                End If
                Return pkRec.GetID().ToXmlString()
            Case "FV"
                If name Is Nothing Then
                    Return Nothing
                End If
                Dim col As BaseColumn = CType(rec.TableAccess, BaseTable).TableDefinition.ColumnList.GetByAnyName(name)
                If col Is Nothing Then
                    Return Nothing
                End If
                Return ColumnValueText(rec.GetValue(col))
            Case "FK"
                If name Is Nothing Then
                    Return Nothing
                End If
                Return ForeignKeyValue(rec, name)
        End Select
        Return Nothing
    End Function

    Private Shared Function IsExpressionKind(ByVal s As String) As Boolean
        Select Case s.Trim().ToUpperInvariant()
            Case "PK", "FV", "FK"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The value of the column of rec that refers to the parent table of the named foreign key.
    ''' A foreign key is named after the parent table followed by the child table, e.g.
    ''' DepartmentsJobOpenings for JobOpenings.DepartmentID.
    ''' </summary>
    Private Shared Function ForeignKeyValue(ByVal rec As BaseRecord, ByVal keyName As String) As String
        Dim def As TableDefinition = CType(rec.TableAccess, BaseTable).TableDefinition
        Dim col As BaseColumn
        For Each col In def.Columns
            Dim fk As ForeignKey = def.GetExpandableNonCompositeForeignKey(col)
            If fk IsNot Nothing AndAlso String.Compare(fk.PrimaryKeyTableDefinition.TableCodeName & def.TableCodeName, keyName, True) = 0 Then
                Return ColumnValueText(rec.GetValue(col))
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function ColumnValueText(ByVal value As Object) As String
        If value Is Nothing Then
            Return Nothing
        End If
        Return value.ToString()
    End Function

#End Region

#Region "Postbacks"

    ''' <summary>
    ''' Makes the buttons inside the record post the whole page back (not a partial postback).
    ''' </summary>
    Public Overridable Sub RegisterChildPostbacks()
        Dim manager As ScriptManager = ScriptManager.GetCurrent(Me.Page)
        If manager Is Nothing Then Return
        RegisterButtons(manager, Me)
    End Sub

    Private Shared Sub RegisterButtons(ByVal manager As ScriptManager, ByVal parent As Control)
        Dim c As Control
        For Each c In parent.Controls
            If TypeOf c Is IButtonControl Then manager.RegisterPostBackControl(c)
            RegisterButtons(manager, c)
        Next
    End Sub

#End Region

End Class
