' Drives an edit form for a single role record. The record comes either from a key kept in view
' state or from an encrypted "Role" query-string value. The form binds the record's name to a text
' box and parses the text back when saving. In PreRender, inside a database transaction, it
' reloads and rebinds the record when the page is refreshed or data has changed. SaveData reloads
' the record, parses the UI, saves only if something changed, then has a UserRoleTableControl
' found on the page save too. Formula, redirect-expression and type-ahead helpers resolve text
' against the current record.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses.Web.UI.WebControls
Imports System.Text.RegularExpressions

Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_Role

''' <summary>
''' Page-level record control for one role, built on the application's record control; the whole
''' state it needs across postbacks is its record key, new-record flag and checksum in view state.
''' </summary>
Public Class BaseRoleRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Exposes EvaluateFormula as a delegate so data-source code can call back into this
        ''' control; binding through Me lets a derived class's override be the one invoked.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles MyBase.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) _
                Handles MyBase.Load
        ' Attaches the name box's TextChanged event to the overridable handler, which is empty
        ' here, so derived classes can react to edits.
        AddHandler Me.RoleName.TextChanged, AddressOf RoleName_TextChanged
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Fills DataSource in one of two ways: directly by RecordUniqueId when it is set, otherwise
    ''' through the query-string filter from CreateWhereClause.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load the data from the database into DataSource and other member variables.

        If Not (Me.RecordUniqueId Is Nothing) AndAlso Not (Me.RecordUniqueId.Trim = "") Then
            ' In this mode, the control represents a specific existing record.
            Me.DataSource = BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
            ' The key path returns early so the filter below is never built for a known record.
            Return
        End If

        ' We are in the mode that uses the filter and search criteria to retreive 
        ' one record and display it.
        Dim wc As WhereClause = CreateWhereClause()
        ' With no usable "Role" value, CreateWhereClause returns Nothing and a blank RoleRecord is
        ' bound, so the form acts as an add form.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            Me.DataSource = New RoleRecord()
            Return
        End If

        ' Only the first returned record is used below.
        Dim recList() As RoleRecord = BaseRoleTable.GetRecords(wc, Nothing, 0, 2)
        If recList.Length = 0 Then
            ' With no match, RunQuery is turned off and DataSource is left as it was.
            wc.RunQuery = False
            Return
        End If

        ' The first match is passed through BaseRecord.Copy and cast back to RoleRecord before
        ' being bound.
        Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), RoleRecord)
    End Sub

    ''' <summary>
    ''' Bind the data from DataSource to the controls
    ''' </summary>
    Public Overrides Sub DataBind()
        ' Session-saved control values are cleared after the base bind, so the values set from
        ' DataSource below are what the controls show.
        MyBase.DataBind()
        ClearControlsFromSession()
        ' Without a record, the name box and the child table setup are left untouched.
        If DataSource Is Nothing Then
            Return
        End If

        Me.SetRoleName()
        Me.SetRoleNameLabel()

        ' Defaults to new and flips only for a record that already exists in the database. That
        ' record's ID is then kept as an XML key, so later LoadData calls take the direct-record
        ' path.
        Me.IsNewRecord = True
        ' We only care if the DataSource is created otherwise the default is fine.
        If Me.DataSource.IsCreated Then
            ' We now know that the record is not new.
            Me.IsNewRecord = False

            If Not DataSource.GetID Is Nothing Then
                Me.RecordUniqueId = DataSource.GetID.ToXmlString()
            End If
        End If

        Dim userRoleTableCtrl As UserRoleTableControl
        Dim resetChildControls As Boolean = False
        ' Locates the user-role table anywhere on the page, resets it on a page refresh, then
        ' registers it with the page by its ID.
        userRoleTableCtrl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
        If resetChildControls OrElse Page.IsPageRefresh Then userRoleTableCtrl.ResetControl()
        Page.SetControl("UserRoleTableControl")

    End Sub


    ''' <summary>
    ''' Shows the stored, formatted role name when the record has one, otherwise the column's
    ''' formatted default value.
    ''' </summary>
    Public Overridable Sub SetRoleName()
        If DataSource IsNot Nothing AndAlso DataSource.RoleNameSpecified Then
            Dim value As String = DataSource.Format(BaseRoleTable.RoleName)

            Me.RoleName.Text = value
        Else
            Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
        End If
        AddHandler Me.RoleName.TextChanged, AddressOf RoleName_TextChanged
    End Sub

    Public Overridable Sub SetRoleNameLabel()

    End Sub

    Public Overridable Sub ResetControl()
    End Sub

#Region "Formula Evaluation Methods"

    ''' <summary>
    ''' Every overload below lands here. The evaluator's variables are cleared and refilled from the
    ''' dictionary on each call, so nothing carries over from an earlier evaluation with the same
    ''' evaluator. The caller's record is used when given, otherwise this control's DataSource.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        Dim result As Object
        ' if the user did not specify an evaluator, create one.
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        e.Variables.Clear()
        If (Not variables Is Nothing) Then
            Dim var As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While var.MoveNext()
                e.Variables.Add(var.Current.Key, var.Current.Value)
            End While
        End If
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = DataSource
        Else 'used for evaluating expressions on the basis of the supplied DataSource.
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        result = e.Evaluate(formula)
        ' A formula that evaluates to Nothing yields an empty string rather than an exception.
        If result Is Nothing Then
            Return ""
        ElseIf Not String.IsNullOrEmpty(format) Then
            ' The format string is applied only when the formula does not already call Format(.
            ' For example, "RoleName" with format "N2" is formatted, but a formula containing
            ' "Format(" is returned as evaluated.
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
        Return result.ToString()
    End Function
    ''' <summary>
    ''' The shorter overloads fill defaults: no format, no variables, no evaluator, and includeDS
    ''' True unless given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
#End Region

#Region "RegisterPostback method"
	
	Public Overridable Sub RegisterPostback()

	End Sub
#End Region

	''' <summary>
	''' Order matters here. LoadData first sets DataSource to the stored record, or a blank one for
	''' an add, and then the text box values are parsed onto it.
	''' </summary>
	Public Overridable Sub SaveData()
        LoadData()
        If Me.DataSource Is Nothing Then
            ' The message is the localized resource text for an uninitialized record data source.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Me.Validate()
        GetUIData()

        ' Unchanged records skip the database write, but the flags below are still set.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        ' These flags make Control_PreRender reload and rebind after the save.
        Me.DataChanged = True
        Me.ResetData = True

        Dim userRoleTableCtrl As UserRoleTableControl
        userRoleTableCtrl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
        ' The child user-role table is saved after the role itself.
        userRoleTableCtrl.SaveData()
    End Sub

	Public Overridable Sub GetUIData()

        Me.GetRoleName()
    End Sub
	''' <summary>
	''' Parses the text box into the RoleName column using the column's own parsing rules.
	''' </summary>
	Public Overridable Sub GetRoleName()
		Me.DataSource.Parse(Me.RoleName.Text, BaseRoleTable.RoleName)
	End Sub

	''' <summary>
	''' Builds a filter on RoleID from the encrypted "Role" query-string value. It returns Nothing
	''' when the value is missing or blank before or after decryption, which LoadData treats as a
	''' new record.
	''' </summary>
	Public Overridable Function CreateWhereClause() As WhereClause
		Dim needToHandle As Boolean = False
		Dim needToProcessQuery As Boolean = False


		' Clears any inner filter left on the shared RoleTable instance before a new clause is
		' composed.
		RoleTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()
    Dim qs as String

	' Compose the WHERE clause consiting of:
	' 1. Static clause defined at design time @ pre-processor INCLUDE_FILTER directive.
	' 2. User selected search criteria.
	' 3. User selected tab.
	' 4. Stored procedure.

		' Here we will set the base filter.
        qs  = Page.Request.QueryString("Role")
        If qs Is Nothing OrElse qs.Trim() = "" Then
            Return Nothing
        End If
        ' Decryption goes through the page, so the link must carry a value encrypted the same way.
        qs = Page.Decrypt(qs)
        If qs Is Nothing OrElse qs.Trim() = "" Then
            Return Nothing
        End If
        ' The decrypted value is also kept in session under a page-specific key for later use in
        ' this session.
        HttpContext.Current.Session("QueryString in Add-Role") = qs
        ' The value may be a full XML key, whose RoleID column value is extracted, or a bare ID
        ' compared directly.
        If BaseClasses.Data.KeyValue.IsXmlKey(qs) Then
            Dim key As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(qs)
            wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValueString(BaseRoleTable.RoleID))
        Else
            wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, qs)
        End If

		Return wc
	End Function

	''' <summary>
	''' The search arguments do not shape the result: a WhereClause with no conditions is returned.
	''' </summary>
	Public Overridable Function CreateWhereClause(ByVal searchText As String, _
		ByVal fromSearchControl As String, _
		ByVal AutoTypeAheadSearch As String, _
		ByVal AutoTypeAheadWordSeparators As String) As WhereClause

		RoleTable.Instance.InnerFilter = Nothing
		Dim wc As WhereClause = New WhereClause()

	' Compose the WHERE clause consiting of:
	' 1. Static clause defined at design time @ pre-processor INCLUDE_FILTER directive.
	' 2. User selected search criteria.
	' 3. User selected tab.
	' 4. Stored procedure.

		Dim appRelativeVirtualPath As String

		Dim needToHandle, needToProcessQuery As Boolean
		needToHandle = False
		needToProcessQuery = False

        appRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

		Return wc
	End Function


    ''' <summary>
    ''' Same as the overload below with HTML kept as is.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Finds the prefix in the item and cuts a snippet of about columnLength characters positioned
    ''' by the display mode. It keeps only the line holding the match and adds the snippet to
    ''' resultList if it is new. Returns True only when something was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        If stripHTML Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Culture-aware, case-insensitive position of the prefix; -1 when absent and 0 when the
        ' item starts with it.
        Dim index As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim actualResultItem As String = ""
        Dim regMatch As Boolean = False
        Dim isAdded As Boolean = False

        ' In words-starting mode with no match at position 0, the separator text is used as raw
        ' regex text in front of the escaped prefix to find a match at the start of a later word.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then

            ' First word case: Search item start with prefix text.
            Dim AutoTypeAheadRegex As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If AutoTypeAheadRegex.IsMatch(resultItem) Then
                index = AutoTypeAheadRegex.Match(resultItem).Index
                regMatch = True
            End If

            ' Second word case: More than one word in search term.
            ' Search first word with prefix text.
            If index >= 0 AndAlso resultItem.Chars(index).ToString <> " " Then
                ' Allowing non-space characters before the separator moves the index back to the
                ' start of the word that precedes the separator.
                Dim TwoWordAutoTypeAheadRegex As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If TwoWordAutoTypeAheadRegex.IsMatch(resultItem) Then
                    index = TwoWordAutoTypeAheadRegex.Match(resultItem).Index
                    regMatch = True
                End If
            End If
        End If

        ' Snippets are built only for a match at the start, a word-start regex match, or anywhere
        ' mode.
        If (index = 0 Or regMatch = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                ' In anywhere mode the index is moved back to the start of the word containing the
                ' match.
                Dim anyWordOrValueRegex As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso anyWordOrValueRegex.IsMatch(resultItem) Then
                    index = anyWordOrValueRegex.Match(resultItem).Index
                    regMatch = True
                End If
                'If the text cannot be completely displayed from that index then display it with whole words starting from the waypoint.
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        actualResultItem = resultItem
                    Else
                        'extract the substring 
                        actualResultItem = resultItem.Substring(index)
                    End If
                Else
                    actualResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.FORWARD)
                End If

            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then


                ' Half the width is used to centre the match. CInt rounds half to even, so a width
                ' of 25 gives 12.
                Dim startIndex As New Integer
                startIndex = CInt(columnLength / 2)

                If Len(resultItem) <= columnLength Then
                    actualResultItem = resultItem
                    ' If match string is near right end
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - index) < startIndex Then
                    ' Example: width 20, item length 100, match at 95. Then 100 - 95 < 10, so the
                    ' window runs backward from 79 to 99.
                    actualResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.BACKWARD)
                    ' If match string is near left end
                ElseIf index <= startIndex Then
                    actualResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.FORWARD)

                    ' Search string in middle of string box.
                Else
                    ' Example: width 20, length 100, match at 50: whole words around 40 to 60,
                    ' trimmed in both directions.
                    actualResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, index - startIndex, index - startIndex + columnLength, StringUtils.Direction.Both)
                End If

            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                ' Move index to the first whitespace after the end of the match, or to the end of the
                ' item. The snippet then ends on a word boundary.
                Dim anyWhiteSpace As New Regex("\s", RegexOptions.IgnoreCase)
                ' Finds where the match ends, then the next whitespace after it, so the snippet
                ' ends on a word boundary. Example: "senior data analyst" with prefix "dat" at 7
                ' ends at 10; the whitespace is at 11, giving "senior data" when columnLength is
                ' at least 11.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                ' The end is at least one past the start, even when the prefix is not found again
                ' from index.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If anyWhiteSpace.IsMatch(resultItem, endOfMatch) Then
                    index = anyWhiteSpace.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If

                ' Keeps index within the item so Substring below cannot overrun.
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If

                If index <= columnLength Then
                    actualResultItem = resultItem.Substring(0, index)
                Else
                    actualResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.BACKWARD)
                End If
            End If

            Dim IndexPrefix As Integer
            ' A snippet that lost the prefix during trimming is rejected.
            IndexPrefix = actualResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If IndexPrefix < 0 Then
                Return False
            End If

            Dim startNewLine As New Integer
            ' Cuts the snippet at the first line break at or after the match.
            Dim startNewLineRegex As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase)
            startNewLine = -1
            If startNewLineRegex.IsMatch(actualResultItem, IndexPrefix) Then
                startNewLine = startNewLineRegex.Match(actualResultItem, IndexPrefix).Index
            End If
            If startNewLine > -1 Then
                actualResultItem = actualResultItem.Substring(0, startNewLine)
            End If

            Dim finalNewLine As New Integer
            ' Scanning right to left from the match finds the last line break before it. The text
            ' up to and including that break is dropped, leaving only the matched line.
            Dim finalNewLineRegex As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            finalNewLine = -1
            If finalNewLineRegex.IsMatch(actualResultItem, IndexPrefix) Then
                finalNewLine = finalNewLineRegex.Match(actualResultItem, IndexPrefix).Index
            End If
            If finalNewLine > -1 Then
                actualResultItem = actualResultItem.Substring(finalNewLine + finalNewLineRegex.Match(actualResultItem, IndexPrefix).Length)
            End If

            ' Empty and duplicate snippets are not added, so isAdded stays False for them.
            If Not String.IsNullOrEmpty(actualResultItem) AndAlso Not resultList.Contains(actualResultItem) Then
                resultList.Add(actualResultItem)
                isAdded = True
            End If

        End If
        Return isAdded
    End Function

#End Region

    Public Overridable Sub Validate()

    End Sub

    ''' <summary>
    ''' A new record has nothing stored, so there is nothing to delete. Otherwise the kept XML key
    ''' is parsed and the row is deleted by that key.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        BaseRoleTable.DeleteRecord(pkValue)

    End Sub

    ''' <summary>
    ''' Reloading and binding run inside one database transaction that is ended in Finally. Any
    ''' error is shown to the user as a script alert instead of propagating.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction()
            Me.RegisterPostback()
            ' Rebinds only when no error is on the page and a refresh, save or reset asked for it.
            If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

#Region "State Management"

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores the new-record flag and checksum written by SaveViewState; blank entries leave the
    ''' current values.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' The two values are written before the base save so they are part of the persisted view
    ''' state.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    Protected Overridable Sub RoleName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    Private _PreviousUIData As Hashtable = New Hashtable
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' The record key is kept in view state, so it survives postbacks and lets LoadData find the
    ''' same record again.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseRoleRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseRoleRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the base class's _DataSource field as a RoleRecord.
    ''' </summary>
    Public Shadows Property DataSource() As RoleRecord
        Get
            Return CType(Me._DataSource, RoleRecord)
        End Get
        Set(ByVal value As RoleRecord)
            Me._DataSource = value
        End Set
    End Property

    Private _checkSum As String
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the total also recomputes page count when PageSize is positive. For example, 45
    ''' records with size 10 gives Ceiling(4.5) = 5 pages. With size 0, TotalPages is left
    ''' unchanged.
    ''' </summary>
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
#End Region

#Region "Control Properties"

    ''' <summary>
    ''' Each access searches this control's tree by ID again rather than caching the result.
    ''' </summary>
    Public ReadOnly Property RoleName() As TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), TextBox)
        End Get
    End Property

    Public ReadOnly Property RoleNameLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Title() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
        End Get
    End Property

#End Region

#Region "Redirect Modificaiton routine"

    ' These functions are not intended to be directly used in your code. 
    ' Use EvaluateExpressions where ever you want to resolve the expressions in the url.
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As string

        ' Hands URL expression resolution to the page, passing this control as the context.
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Failures loading the record are swallowed. The error is raised only when the URL contains
    ''' "{" placeholders that would need a record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As RoleRecord = Nothing
        Try
            rec = GetRecord()
        Catch ex As Exception
        End Try
        If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As RoleRecord = Nothing
        Try
            rec = GetRecord()
        Catch ex As Exception
        End Try
        If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' When session values are excluded, the overload taking a trailing False is used.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' With no DataSource set, it loads the record by RecordUniqueId when one is kept, and
    ''' otherwise returns a blank record.
    ''' </summary>
    Public Overridable Function GetRecord() As RoleRecord
        ' The record already bound in this request takes precedence over a fresh database read.
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        Return New RoleRecord()
    End Function

#End Region

#Region "Page"

    ''' <summary>
    ''' Typed access to the application page, which supplies decryption, resources and control
    ''' registration used above.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
	End Property


#End Region

End Class

End Namespace
