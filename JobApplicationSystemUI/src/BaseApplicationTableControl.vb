Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Data

''' <summary>
''' Base of the table controls. It holds the page of records shown, the paging state, the values
''' of rows not yet saved, and the values kept in session per page; and it expands the expressions
''' of the URLs its buttons build from the selected row. Child markup parses as child controls.
''' </summary>
<ParseChildren(False)> _
Public Class BaseApplicationTableControl
    Inherits BaseApplicationControl

    ''' <summary>
    ''' The records shown, in the order of the rows; subclasses type it through their DataSource
    ''' property.
    ''' </summary>
    Protected _DataSource As BaseRecord()

    Private _pageIndex As Integer = 0
    Private _pageSize As Integer = 0
    Private _addNewRecord As Integer = 0
    Private _uiData As New List(Of Hashtable)()

    ''' <summary>
    ''' Zero-based index of the page shown.
    ''' </summary>
    Public Property PageIndex() As Integer
        Get
            Return _pageIndex
        End Get
        Set(ByVal value As Integer)
            _pageIndex = value
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return _pageSize
        End Get
        Set(ByVal value As Integer)
            _pageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Number of new empty rows to add on the next load.
    ''' </summary>
    Public Property AddNewRecord() As Integer
        Get
            Return _addNewRecord
        End Get
        Set(ByVal value As Integer)
            _addNewRecord = value
        End Set
    End Property

    ''' <summary>
    ''' The values typed into each row, in the order of the rows, kept across a reload.
    ''' </summary>
    Public Property UIData() As List(Of Hashtable)
        Get
            Return _uiData
        End Get
        Set(ByVal value As List(Of Hashtable))
            _uiData = value
        End Set
    End Property

    ''' <summary>
    ''' The response of the page's request.
    ''' </summary>
    Protected ReadOnly Property Response() As HttpResponse
        Get
            Return Me.Page.Response
        End Get
    End Property

    ''' <summary>
    ''' Runs before the rows are bound. The typed values of the rows are already in UIData.
    ''' </summary>
    Public Overridable Sub PreDataBind()
    End Sub

    ''' <summary>
    ''' True when url (after filling the numbered placeholders from arg) holds an expression
    ''' prefixed with this control's ID or with the ID of one of its rows.
    ''' </summary>
    Public Overridable Function AreAnyUrlParametersForMe(ByVal url As String, ByVal arg As String) As Boolean
        If url Is Nothing Then
            Return False
        End If
        url = FillNumberedPlaceholders(url, arg)
        If url.IndexOf("{"c) < 0 Then
            Return False
        End If
        Dim names As New List(Of String)()
        If Me.ID IsNot Nothing Then
            names.Add(Me.ID)
        End If
        CollectRowIds(Me, names)
        Dim name As String
        For Each name In names
            If url.IndexOf("{" & name & ":", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Sub CollectRowIds(ByVal parent As Control, ByVal names As List(Of String))
        Dim c As Control
        For Each c In parent.Controls
            If TypeOf c Is BaseApplicationRecordControl Then
                If c.ID IsNot Nothing AndAlso Not names.Contains(c.ID) Then
                    names.Add(c.ID)
                End If
            ElseIf Not TypeOf c Is BaseApplicationTableControl Then
                CollectRowIds(c, names)
            End If
        Next
    End Sub

#Region "Expressions"

    ''' <summary>
    ''' Replaces each {PK}, {FV:Field} and {FK:ForeignKey} of the URL, bare or prefixed with this
    ''' control's ID or its rows' ID, with the value from rec (the selected row's record), encrypted when bEncrypt
    ''' is set. No expression the code builds reads the session, so includeSession changes nothing
    ''' here.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal rec As IRecord, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim names As New List(Of String)()
        names.Add(Me.ID)
        CollectRowIds(Me, names)
        Dim name As String
        For Each name In names
            url = BaseApplicationRecordControl.ExpandRecordExpressions(url, arg, rec, bEncrypt, name, TryCast(Me.Page, BaseApplicationPage))
            arg = Nothing
        Next
        Return url
    End Function

#End Region

#Region "Desktop tables"

    Private _duplicateItemIds As ArrayList

    ''' <summary>
    ''' Names the controls of a row whose text is not shown again where it repeats the row above
    ''' (the grouped columns of a group-by table).
    ''' </summary>
    Protected Overridable Sub InitializeDuplicateItems(ByVal ids As ArrayList)
        _duplicateItemIds = ids
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        If _duplicateItemIds Is Nothing Then Return
        Dim id As String
        For Each id In _duplicateItemIds
            Dim previous As String = Nothing
            Dim item As Control
            For Each item In BaseClasses.Utils.MiscUtils.FindControlsRecursively(Me, id)
                Dim text As ITextControl = TryCast(item, ITextControl)
                If text IsNot Nothing Then
                    If text.Text = previous Then item.Visible = False
                    previous = text.Text
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' On a quick selector page (one holding the QSSelection list of the records picked), makes the
    ''' ClearButton call the client function ClearSelection, which empties that list (and in single
    ''' selection hands the opener's field its EmptyValue).
    ''' </summary>
    Public Overridable Sub RegisterJSClearSelection()
        RegisterSelection("ClearButton", "ClearSelection(); return false;")
    End Sub

    ''' <summary>
    ''' Makes the CommitButton call the client function CommitSelection, which hands the records in
    ''' QSSelection to the opener's field (its EmptyValue when there are none) and closes the
    ''' selector. The list carries the URL's Target, EmptyValue and EmptyDisplayText for these
    ''' functions; in FieldFilterMultiSelection mode it holds several records, otherwise a row click
    ''' replaces the one it holds.
    ''' </summary>
    Public Overridable Sub RegisterJSCommitSelection()
        RegisterSelection("CommitButton", "CommitSelection(); return false;")
    End Sub

    Private Sub RegisterSelection(ByVal buttonId As String, ByVal script As String)
        Dim thisPage As BaseApplicationPage = DirectCast(Me.Page, BaseApplicationPage)
        Dim selection As BaseClasses.Web.UI.WebControls.QuickSelector = TryCast(thisPage.FindControlRecursively("QSSelection"), BaseClasses.Web.UI.WebControls.QuickSelector)
        If selection Is Nothing Then Return
        If thisPage.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection" Then
            selection.SelectionMode = ListSelectionMode.Multiple
        End If
        For Each param As String In New String() {"Target", "EmptyValue", "EmptyDisplayText"}
            selection.Attributes("data-" & param.ToLowerInvariant()) = If(thisPage.GetDecryptedURLParameter(param), "")
        Next
        Dim button As IThemeButton = TryCast(FindControlRecursively(Me, buttonId), IThemeButton)
        If button IsNot Nothing Then
            button.Button.OnClientClick = script
        End If
    End Sub

#End Region

End Class
