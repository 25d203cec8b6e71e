' Displays one UserRole record on a mobile page: it decrypts a key from the query string, loads
' the matching record and shows its RoleID and UserId0 values as links. LoadData fills DataSource.
' DataBind writes it into the child controls and stores the record key in ViewState, so later
' postbacks reload by that key. PreRender repeats load and bind inside a transaction whenever data
' changed, was reset or the page was refreshed. The button handlers delete the record, close a
' popup, or redirect to the edit, role and user pages, with brace placeholders in their URLs
' filled from the current record. FormatSuggestions cuts a matched text down to a short type-ahead
' suggestion, and many Set, Get and Validate members are empty overridable hooks.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls.Show_UserRole_Mobile

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


#End Region


Namespace Controls.Show_UserRole_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' Every handler and hook is Overridable, so a derived class can replace a single step without
''' copying the whole load, bind and save flow.
''' </summary>
Public Class BaseUserRoleRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

    ''' <summary>
    ''' Holds this control's EvaluateFormula as a delegate value; AddressOf picks the overload whose
    ''' parameters match the delegate type, and because it is bound through Me, an override of that
    ''' overload is the one called.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The script returns the result of confirm, so choosing Cancel in the browser stops the
        ' postback and DeleteButton_Click never runs.
        Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

        ' Load runs on every request, so the click handlers are attached again each time before
        ' postback events are raised.
        AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
        AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
        AddHandler Me.EditButton.Click, AddressOf EditButton_Click
        AddHandler Me.RoleID.Click, AddressOf RoleID_Click
        AddHandler Me.UserId0.Click, AddressOf UserId0_Click
    End Sub

    Public Overridable Sub LoadData()
        ' Once DataBind has stored a key in RecordUniqueId, later loads go straight to that record
        ' and skip the query-string filter, so the URL parameter is needed only on the first
        ' display.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Dim recordPanel As System.Web.UI.WebControls.Panel
        Dim recList() As UserRoleRecord
        Dim wc As WhereClause = Me.CreateWhereClause()

        ' The panel is made visible first and hidden again only when no record can be shown.
        recordPanel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
        If Not recordPanel Is Nothing Then
            recordPanel.Visible = True
        End If

        ' With no filter to run, an empty record is assigned. If the panel exists it is hidden and
        ' the method stops; without a panel that empty record is what DataBind shows.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            Me.DataSource = New UserRoleRecord()
            If Not recordPanel Is Nothing Then
                recordPanel.Visible = False
                Return
            End If
        Else
            ' At most two rows are requested and only the first is used. It is fetched again by
            ' its XML key, matching how the RecordUniqueId path loads. If nothing matches and
            ' there is no panel, DataSource keeps whatever value it already had.
            recList = UserRoleTable.GetRecords(wc, Nothing, 0, 2)
            If recList.Length = 0 Then
                wc.RunQuery = False
                If Not recordPanel Is Nothing Then
                    recordPanel.Visible = False
                    Return
                End If
            Else
                Me.DataSource = UserRoleTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            End If
        End If
    End Sub

    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Saved control state is cleared before the controls are filled, so values from the record
        ' win.
        Me.ClearControlsFromSession()

        ' Without a record nothing is bound and the child controls keep their markup values.
        If Me.DataSource Is Nothing Then
            Return
        End If

        SetRoleID()
        SetRoleIDLabel()
        SetUserId0()
        SetUserIDLabel()
        SetCancelButton()
        SetDeleteButton()
        SetEditButton()

        ' IsNewRecord stays True unless the record already exists in the table; Delete relies on
        ' this flag to skip unsaved records. Storing the key here is what lets LoadData take its
        ' fast path on the next postback.
        Me.IsNewRecord = True

        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    End Sub

    Public Overridable Sub SetRoleID()
        ' An unset RoleID falls through to the formatted column default.
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RoleIDSpecified Then
            Dim isExpandableForeignKey As Boolean
            Dim formattedValue As String = ""
            isExpandableForeignKey = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.RoleID)
            ' The display text comes from the DFKA lookup only when the column is an expandable
            ' foreign key with display-as enabled. A lookup that returns Nothing falls back to the
            ' record's Format, and any other column shows the raw value.
            If isExpandableForeignKey AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then
                formattedValue = UserRoleTable.GetDFKA(Me.DataSource.RoleID.ToString(), UserRoleTable.RoleID, Nothing)
                If formattedValue Is Nothing Then
                    formattedValue = Me.DataSource.Format(UserRoleTable.RoleID)
                End If
            Else
                formattedValue = Me.DataSource.RoleID.ToString()
            End If

            ' Encoding happens before break tags are inserted, so the only markup in the final
            ' text is the inserted <wbr/> tags.
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    ' The replacement appends <wbr/> after each comment, tag or entity, and after
                    ' every run of 11 characters that are not spaces or &, < or >. For example, a
                    ' 25-letter word gets breaks after letters 11 and 22, so narrow screens can
                    ' wrap it.
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.RoleID.Text = formattedValue
            ' The tooltip removes the break tags and decodes entities, so it shows the plain
            ' value.
            Me.RoleID.ToolTip = "Go to " & HttpUtility.HtmlDecode(Me.RoleID.Text.Replace("<wbr/>", ""))
        Else
            Me.RoleID.Text = UserRoleTable.RoleID.Format(UserRoleTable.RoleID.DefaultValue)
        End If
    End Sub

    Public Overridable Sub SetUserId0()
        ' Same display pipeline as SetRoleID, applied to the UserId0 column and link.
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserId0Specified Then
            Dim isExpandableForeignKey As Boolean
            Dim formattedValue As String = ""
            isExpandableForeignKey = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.UserId0)
            If isExpandableForeignKey AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then
                formattedValue = UserRoleTable.GetDFKA(Me.DataSource.UserId0.ToString(), UserRoleTable.UserId0, Nothing)
                If formattedValue Is Nothing Then
                    formattedValue = Me.DataSource.Format(UserRoleTable.UserId0)
                End If
            Else
                formattedValue = Me.DataSource.UserId0.ToString()
            End If

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If

            Me.UserId0.Text = formattedValue
            Me.UserId0.ToolTip = "Go to " & HttpUtility.HtmlDecode(Me.UserId0.Text.Replace("<wbr/>", ""))
        Else
            Me.UserId0.Text = UserRoleTable.UserId0.Format(UserRoleTable.UserId0.DefaultValue)
        End If
    End Sub

    ''' <summary>
    ''' Empty hooks; the label literals keep their markup text unless a derived class sets them.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel()
    End Sub

    Public Overridable Sub SetUserIDLabel()
    End Sub

    Public Overridable Sub ResetControl()
    End Sub

    ''' <summary>
    ''' Main overload that all others reach. It prepares an evaluator (a new one when none is
    ''' passed), loads the given variables, points it at a record and this control, then evaluates
    ''' the formula and optionally formats the result.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first keeps names from an earlier call on a reused evaluator out of this
        ' evaluation.
        e.Variables.Clear()

        Dim resultObj As Object

        If variables IsNot Nothing Then
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        If dataSourceForEvaluate Is Nothing Then
            ' Without an explicit record the formula reads from this control's current DataSource.
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me

        resultObj = e.Evaluate(formula)
        ' A formula that evaluates to Nothing yields an empty string rather than an exception from
        ' ToString.
        If resultObj Is Nothing Then
            Return ""
        End If

        If Not String.IsNullOrEmpty(format) Then
            ' The format string is applied only when the formula does not already contain
            ' "Format(". For example, format "C" is applied to the result of "=Price", while
            ' "=Format(Price, ""C"")" is returned as the evaluator produced it.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
        End If

        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads only fill in defaults (includeDS True, no format, no variables, a
    ''' fresh evaluator) before delegating.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Sub RegisterPostback()
    End Sub

    Public Overridable Sub SaveData()
        ' Reloading first means the save works on the record currently in the table, not on a copy
        ' from an earlier request.
        Me.LoadData()

        Dim recordPanel As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
        ' A hidden panel means LoadData found no record, so there is nothing to save.
        If Not IsNothing(recordPanel) AndAlso Not recordPanel.Visible Then
            Return
        End If

        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Validate and GetUIData are empty here. Unless a derived class copies UI values into
        ' DataSource, IsAnyValueChanged stays False and Save is skipped.
        Me.Validate()
        Me.GetUIData()

        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        ' These flags make Control_PreRender reload and rebind after the save.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Collects each field in turn; both getters are empty hooks in this class.
    ''' </summary>
    Public Overridable Sub GetUIData()
        GetRoleID()
        GetUserId0()
    End Sub

    Public Overridable Sub GetRoleID()
    End Sub

    Public Overridable Sub GetUserId0()
    End Sub

    Public Overridable Function CreateWhereClause() As WhereClause
        ' The shared table instance's InnerFilter is reset, so a filter left by earlier code does
        ' not narrow this lookup.
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim recordKeyValue As String
        Dim wc As WhereClause = New WhereClause()

        ' The "UserRole" URL parameter is decrypted before use. An empty or missing value raises
        ' an exception whose message has "{URL}" replaced by the parameter name.
        recordKeyValue = Me.Page.Decrypt(Me.Page.Request.QueryString("UserRole"))
        If recordKeyValue Is Nothing OrElse recordKeyValue.Trim = "" Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "UserRole"))
        End If
        ' The decrypted key is also kept in session under a page-specific name.
        HttpContext.Current.Session("QueryString in Show-UserRole-Mobile") = recordKeyValue

        ' An XML key is parsed and only its UserId0 column value is used. Any other string is
        ' compared to UserId0 directly, so either form filters on that one column.
        If KeyValue.IsXmlKey(recordKeyValue) Then
            Dim recordKey As KeyValue = KeyValue.XmlToKey(recordKeyValue)
            wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recordKey.GetColumnValueString(UserRoleTable.UserId0))
        Else
            wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recordKeyValue)
        End If

        Return wc
    End Function

    ''' <summary>
    ''' The search-based overload applies no condition and returns an empty clause, so a query built
    ''' from it is unfiltered.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                  ByVal resultList As ArrayList) As Boolean
        ' Defaults stripHTML to False, so the texts are matched as given.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Adds to resultList a piece of resultItem around where prefixText matches, cut to about
    ''' columnLength characters and to one line. It returns True only when a new, non-empty entry
    ''' was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                  ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' The match position is found case-insensitively under the current thread culture; -1
        ' means no match and 0 means resultItem starts with the prefix.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' In the word-start mode a match that is not at position 0 counts only when the separator
        ' pattern directly precedes the prefix; the second regex then moves the index back to the
        ' start of the word holding that separator.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
            ' The separators are read as regex syntax; the prefix is escaped so it matches as
            ' literal text.
            Dim separatorRegex As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If separatorRegex.IsMatch(resultItem) Then
                index = separatorRegex.Match(resultItem).Index
                isFound = True
            End If
            If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                Dim wordRegex As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordRegex.IsMatch(resultItem) Then
                    index = wordRegex.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' Items that match at position 0, at a word start, or anywhere in anywhere mode are
        ' processed; all others return False without touching the list.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode the index moves back to the start of the word containing the
                ' match. Example: "Senior Software Engineer" with prefix "soft" and width 20 gives
                ' index 7; 24 - 7 = 17 fits, so "Software Engineer" is used.
                Dim beginRegex As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginRegex.IsMatch(resultItem) Then
                    index = beginRegex.Match(resultItem).Index
                    isFound = True
                End If
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        itemToAdd = resultItem
                    Else
                        itemToAdd = resultItem.Substring(index)
                    End If
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' With width 20 the match is centred with 10 characters before it. For a
                ' 50-character item, a 4-character prefix at 30 and no end-of-text case, the
                ' window runs from 20 to 40. A match near the end shows the last 20 characters,
                ' and one within the first 10 shows the first 20.
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf index <= subStringBeginIndex Then
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim spaceRegex As New Regex("\s", RegexOptions.IgnoreCase)
                ' Moves the index to the next whitespace after the matched text, or to the end of
                ' the item. Up to columnLength characters ending there are shown. For example,
                ' with width 10 and the next space at 25, the window runs from 15 to 25.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                ' The whitespace search starts after the matched text, and at least one position
                ' past index, so the window always ends after the match.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If spaceRegex.IsMatch(resultItem, endOfMatch) Then
                    index = spaceRegex.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                ' The end position is capped at the item length, keeping the Substring and window
                ' calls in range.
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' The cut can drop the prefix, for example when whole-word trimming shortens the
            ' window; such items are rejected.
            Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If prefixTextIndex < 0 Then
                Return False
            End If

            ' The suggestion is cut at the first CRLF or LF after the prefix, keeping only the
            ' line that holds the match.
            Dim newLineRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim nextNewLineIndex As Integer = -1
            If newLineRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                nextNewLineIndex = newLineRegex.Match(itemToAdd, prefixTextIndex).Index
            End If
            If nextNewLineIndex > -1 Then
                itemToAdd = itemToAdd.Substring(0, nextNewLineIndex)
            End If

            ' A right-to-left search from the prefix position finds the last line break before the
            ' match, and the text up to and including it is removed. Because the earlier cut only
            ' removed text after the match, prefixTextIndex is still valid here.
            Dim previousNewLineRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim previousNewLineIndex As Integer = -1
            If previousNewLineRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                previousNewLineIndex = previousNewLineRegex.Match(itemToAdd, prefixTextIndex).Index
            End If
            If previousNewLineIndex > -1 Then
                itemToAdd = itemToAdd.Substring(previousNewLineIndex + previousNewLineRegex.Match(itemToAdd, prefixTextIndex).Length)
            End If

            ' Duplicates and empty strings are skipped, so the return value tells the caller
            ' whether the list grew.
            If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                resultList.Add(itemToAdd)
                isAdded = True
            End If
        End If

        Return isAdded
    End Function

    ''' <summary>
    ''' Empty hook called by SaveData before the UI values are read.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

    Public Overridable Sub Delete()
        ' A record that was never stored has nothing to delete; the key is rebuilt from the XML in
        ' RecordUniqueId.
        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        UserRoleTable.DeleteRecord(pkValue)
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' Reloading and binding happen inside one transaction, which is ended in Finally even
            ' when binding throws.
            DbUtils.StartTransaction()

            Me.RegisterPostback()

            ' Rebinding is skipped when a handler already reported an error, so the failed state
            ' stays on screen; otherwise a refresh, a change or a reset request reloads from the
            ' table.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Load or bind errors are shown as a browser alert instead of failing the page.
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        ' IsNewRecord and CheckSum are kept in ViewState as strings; empty values leave the
        ' current properties unchanged.
        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' Both values are written before the base call, so they are part of the state it returns.
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    Public Overridable Sub SetCancelButton()
    End Sub

    Public Overridable Sub SetDeleteButton()
    End Sub

    Public Overridable Sub SetEditButton()
    End Sub

    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Try
            ' When the page was opened with a "target" parameter it is treated as a popup and
            ' closed by script; otherwise the user is sent back to the previous page.
            If Me.Page.Request("target") <> "" Then
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
        Catch ex As Exception
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

    Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = ""
        Try
            DbUtils.StartTransaction()

            ' The delete runs only when the request is not a page refresh, so posting the same
            ' click again does not repeat it.
            If Not Me.Page.IsPageRefresh Then
                If IsNothing(Me.GetRecord()) Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                End If
                Me.Delete()
                Me.DataChanged = True
                Me.ResetData = True
            End If

            ' The commit comes before the response script is built, so the script describes a
            ' delete that has already been stored.
            Me.Page.CommitTransaction(sender)

            Dim DFKA As String
            Dim indexField As String = ""
            Dim formula As String = ""
            DFKA = ""
            Dim id As String
            Dim value As String = ""
            id = ""

            If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                target = Me.Page.GetDecryptedURLParameter("Target")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                indexField = Me.Page.GetDecryptedURLParameter("IndexField")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                formula = Me.Page.GetDecryptedURLParameter("Formula")
            End If
            If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                DFKA = Me.Page.GetDecryptedURLParameter("DFKA")
            End If

            ' With both Target and IndexField, id is the IndexField column value. The label is the
            ' formula result if a formula was passed, else id when DFKA is empty, else the value
            ' of the DFKA column. DataSource still holds the record as read before the delete.
            If target <> "" AndAlso indexField <> "" Then
                If Me.DataSource IsNot Nothing Then
                    id = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString()
                    If formula <> "" Then
                        Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                        variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
                        value = EvaluateFormula(formula, Me.DataSource, Nothing, variables)
                    ElseIf DFKA = "" Then
                        value = id
                    Else
                        value = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DFKA)).ToString()
                    End If
                End If
                ' A formula that yields Nothing falls back to the id.
                If value Is Nothing Then
                    value = id
                End If
                MiscUtils.RegisterAddButtonScript(Me, target, id, value)
                shouldRedirect = False
            ElseIf target <> "" Then
                MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                shouldRedirect = False
            End If
        Catch ex As Exception
            ' Any failure rolls back the delete, cancels the redirect and shows the message as an
            ' alert.
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

    Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean
        ' {PK} is filled in by the two ModifyRedirectUrl passes below, first this control's and
        ' then the page's, with encryption requested; RedirectStyle is copied over from the
        ' current request.
        Dim url As String = "../UserRole/Edit-UserRole-Mobile.aspx?UserRole={PK}"

        If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        shouldRedirect = True
        Try
            DbUtils.StartTransaction()
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    Public Overridable Sub RoleID_Click(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean
        ' Same redirect flow as EditButton_Click. The placeholder names this control and a foreign
        ' key, so the Role page receives the key taken from the current record.
        Dim url As String = "../Role/Show-Role-Mobile.aspx?Role={UserRoleRecordControl:FK:RoleUserRole}"

        If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        shouldRedirect = True
        Try
            DbUtils.StartTransaction()
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    Public Overridable Sub UserId0_Click(ByVal sender As Object, ByVal args As EventArgs)
        Dim shouldRedirect As Boolean
        ' Same redirect flow as RoleID_Click, pointing to the User page with the user foreign key
        ' taken from the current record.
        Dim url As String = "../User/Show-User-Mobile.aspx?User={UserRoleRecordControl:FK:UserUserRole}"

        If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If

        shouldRedirect = True
        Try
            DbUtils.StartTransaction()
            url = Me.ModifyRedirectUrl(url, "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub

    ''' <summary>
    ''' Starts as an empty table per control instance and is only read or replaced through this
    ''' property here.
    ''' </summary>
    Private _PreviousUIData As New Hashtable
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    Public Property RecordUniqueId() As String
        Get
          ' Kept in ViewState so the key written by DataBind survives postbacks and drives
          ' LoadData, GetRecord and Delete.
          Return CType(ViewState("BaseUserRoleRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
          ViewState("BaseUserRoleRecordControl_Rec") = value
        End Set
    End Property

    Public Property DataSource() As UserRoleRecord
        Get
            ' Typed view of the base class's _DataSource; a value of another record type would
            ' fail this cast.
            Return CType(Me._DataSource, UserRoleRecord)
        End Get
        Set(ByVal value As UserRoleRecord)
            Me._DataSource = value
        End Set
    End Property

  Private _checkSum As String
  ''' <summary>
  ''' Restored from and saved to ViewState by the overrides above.
  ''' </summary>
  Public Overridable Property CheckSum() As String 
    Get
      Return _checkSum
    End Get
    Set(ByVal value As String)
      _checkSum = value
    End Set
  End Property

#Region "Paging"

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

  Private _TotalRecords As Integer
  Public Property TotalRecords() As Integer
    Get
      Return _TotalRecords
    End Get
    Set(ByVal value As Integer)
      ' TotalPages is derived here, so PageSize must be set first. Example: 45 records with page
      ' size 10 gives Ceiling(4.5) = 5 pages; a page size of 0 leaves TotalPages unchanged.
      If PageSize > 0 Then
        TotalPages = CInt(Math.Ceiling(CDbl(value) / PageSize))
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

#Region "Helper Properties"
  
    ''' <summary>
    ''' Each helper searches the control tree by ID on every access instead of caching the result,
    ''' and casts what it finds to the expected control type.
    ''' </summary>
    Public ReadOnly Property CancelButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
        End Get
    End Property

    Public ReadOnly Property DeleteButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
        End Get
    End Property

    Public ReadOnly Property EditButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditButton"), ImageButton)
        End Get
    End Property

    Public ReadOnly Property RoleID() As LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), LinkButton)
        End Get
    End Property

    Public ReadOnly Property RoleIDLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Title() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
        End Get
    End Property

    Public ReadOnly Property UserId0() As LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), LinkButton)
        End Get
    End Property

    Public ReadOnly Property UserIDLabel() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), Literal)
        End Get
    End Property

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, _
    bEncrypt As Boolean) As String
      ' Placeholders are resolved by the page, which is given this control as the source of record
      ' values.
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, _
    bEncrypt As Boolean, includeSession As Boolean) As String
    
            ' Without session values the control's own evaluation is used, with session lookup
            ' turned off.
            If Not includeSession Then
                Return Me.EvaluateExpressions(url, arg, bEncrypt, False)
            End If
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, _
    bEncrypt As Boolean) As String
    
    Dim rec As Business.UserRoleRecord = Nothing
    
    ' A missing record is tolerated here; it matters only when the URL contains a brace
    ' placeholder that needs one.
    Try
      rec = Me.GetRecord()
    Catch 
       ' Record not available
    End Try

    ' A plain URL with no "{" passes through even without a record, while one with placeholders
    ' fails with a localized message.
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    
    Dim rec As Business.UserRoleRecord = Nothing

    Try
      rec = Me.GetRecord()
    Catch
      ' Record not available
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    ' Chooses the underlying evaluation with or without session values, passing the same record
    ' either way.
    If includeSession Then
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function

  Public Overridable Function GetRecord() As Business.UserRoleRecord
    
    ' DataSource is preferred. Otherwise the record is loaded from RecordUniqueId, and when
    ' neither exists an exception is thrown rather than returning Nothing.
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If

    If Me.RecordUniqueId IsNot Nothing Then
      Return Business.UserRoleTable.GetRecord(Me.RecordUniqueId, True)
    End If
            ' Localization.
    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
  End Function

    Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
        Get
            ' Hides the base Page property with the application page type, so members such as
            ' GetResourceValue, Decrypt and ErrorOnPage can be used without casts; it fails if the
            ' control is hosted on another page type.
            Return DirectCast(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

#End Region

End Namespace
