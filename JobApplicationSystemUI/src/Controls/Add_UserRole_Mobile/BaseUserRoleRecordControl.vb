' Backs a form for creating or editing one user-role record, with one dropdown for the role and
' one for the user. When PreRender decides to refresh, it works inside a database transaction:
' LoadData finds the record and DataBind fills both dropdowns from the role and user tables and
' selects the record's values. LoadData looks first for the key kept in view state, then for the
' encrypted "UserRole" query-string value, and otherwise uses a blank new record. SaveData reloads
' the record, parses the posted dropdown values into it and saves only changed data. It then
' raises DataChanged and ResetData so the next PreRender rebinds. RecordUniqueId, IsNewRecord and
' CheckSum persist across postbacks in view state, and the class also carries helpers for formula
' evaluation and type-ahead suggestions.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.ComponentModel

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports AjaxControlToolkit

#End Region

Namespace Controls.Add_UserRole_Mobile

#Region "Section 1: Do not change this section."

Public Class BaseUserRoleRecordControl
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' Delegate bound to this instance's EvaluateFormula, so code that only holds a data source can
    ''' call back into this control's formula evaluation with the control as context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    ''' <summary>
    ''' Handlers are attached on every Load because ASP.NET recreates the control objects on each
    ''' request, and wiring from an earlier request does not carry over.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
        AddHandler Me.RoleID.SelectedIndexChanged, AddressOf RoleID_SelectedIndexChanged
        AddHandler Me.UserId0.SelectedIndexChanged, AddressOf UserId0_SelectedIndexChanged
    End Sub

#End Region

#Region "Data Functions"

    ''' <summary>
    ''' The record source is chosen in a fixed order: the key kept in RecordUniqueId, then the
    ''' query-string where clause, then a blank new record. The first source that applies wins.
    ''' </summary>
    Public Overridable Sub LoadData()
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' A stored key means the record was bound on an earlier request, so it is fetched
            ' again by that key instead of rebuilding the query.
            Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Dim recList() As UserRoleRecord
        Dim wc As WhereClause = Me.CreateWhereClause()
        ' No usable query-string key gives an unsaved blank record, so DataBind will later mark
        ' the control as a new record.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            Me.DataSource = New UserRoleRecord()
            Return
        End If

        ' Fetches page 0 with a page size of 2 and no sort order; only the first row is used
        ' below.
        recList = BaseUserRoleTable.GetRecords(wc, Nothing, 0, 2)
        ' When nothing matches, DataSource is left as it was, and it may still be Nothing;
        ' DataBind then returns early and binds nothing.
        If recList.Length = 0 Then
            wc.RunQuery = False
            Return
        End If

        ' The control works on a copy of the fetched row rather than on the row object the table
        ' call returned.
        Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), UserRoleRecord)
    End Sub

    ''' <summary>
    ''' Clears any control values saved in the session before binding, so the values bound here take
    ''' their place.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        Me.ClearControlsFromSession()

        If Me.DataSource Is Nothing Then
            Return
        End If

        ' The dropdowns are filled before IsNewRecord is recomputed; the Set methods decide
        ' between the record's value and the URL value by checking DataSource.IsCreated directly.
        SetRoleID()
        SetRoleIDLabel()
        SetUserId0()
        SetUserIDLabel()
        SetCancelButton()

        ' A record that exists in the table switches the form to edit mode, and its key is kept as
        ' XML so that later postbacks reload it through LoadData's first branch and Delete can
        ' rebuild it.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID() IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
            End If
        End If

        Dim shouldResetControl As Boolean = False
    End Sub

    ''' <summary>
    ''' An existing record preselects its stored RoleID; a new record takes its initial selection
    ''' from the URL("RoleID") formula instead. The list is capped at 100 entries.
    ''' </summary>
    Public Overridable Sub SetRoleID()
        Dim selectedValue As String = Nothing
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
            selectedValue = Me.DataSource.RoleID.ToString()
        Else
            selectedValue = EvaluateFormula("URL(""RoleID"")")
        End If
        ' The value may name a role beyond the first 100; PopulateRoleIDDropDownList then looks
        ' that role up on its own so it can still be selected.
        PopulateRoleIDDropDownList(selectedValue, 100)
    End Sub

    ''' <summary>
    ''' Same choice as SetRoleID, for the user: the stored UserId0 for an existing record, otherwise
    ''' the URL("UserId0") formula.
    ''' </summary>
    Public Overridable Sub SetUserId0()
        Dim selectedValue As String = Nothing
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
            selectedValue = Me.DataSource.UserId0.ToString()
        Else
            selectedValue = EvaluateFormula("URL(""UserId0"")")
        End If
        PopulateUserId0DropDownList(selectedValue, 100)
    End Sub

    ''' <summary>
    ''' Does nothing here; DataBind calls it after the role dropdown is filled, so a derived class
    ''' can override it to set the label.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel()
    End Sub

    Public Overridable Sub SetUserIDLabel()
    End Sub

    ''' <summary>
    ''' Empty overridable hook.
    ''' </summary>
    Public Overridable Sub ResetControl()
    End Sub

    ''' <summary>
    ''' The full evaluator that every other overload reaches. A caller may pass its own
    ''' FormulaEvaluator to reuse; otherwise a fresh one is made. The result is an empty string for
    ''' a Nothing result, and otherwise a plain or formatted string.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first keeps variables from an earlier call on a reused evaluator out of this
        ' evaluation.
        e.Variables.Clear()

        Dim resultObj As Object
        If variables IsNot Nothing Then
            Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        ' When no record is given, formulas read fields from this control's own DataSource.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me

        resultObj = e.Evaluate(formula)
        If resultObj Is Nothing Then
            Return ""
        End If

        ' The format is applied only when the formula does not already call Format( itself, so a
        ' value is not formatted twice. For example, with format "d", a formula containing
        ' "Format(" returns its result's ToString() unchanged.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
        End If
        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' Each shorter overload forwards to the six-argument version. Missing arguments become
    ''' Nothing, and includeDS becomes True except in the overloads that take it explicitly.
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

    ''' <summary>
    ''' PreRender calls this on every request before any reload; it is empty here, for derived
    ''' classes to override.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    ''' <summary>
    ''' Reloading first gives the posted values a freshly loaded record to land in: the stored
    ''' record when a key is kept, otherwise a new or query-matched one. The steps after this need
    ''' LoadData to leave a DataSource.
    ''' </summary>
    Public Overridable Sub SaveData()
        Me.LoadData()
        Me.Validate()
        Me.GetUIData()

        ' Save runs only when parsing changed a value, so posting back the same selections writes
        ' nothing.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        ' Both flags are set even when nothing was saved, so the next PreRender reloads and
        ' rebinds the form from the table.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies each dropdown's posted selection into the matching column of DataSource; SaveData
    ''' calls it after LoadData and Validate.
    ''' </summary>
    Public Overridable Sub GetUIData()
        GetRoleID()
        GetUserId0()
    End Sub

    Public Overridable Sub GetRoleID()
        ' The value is taken from the posted request for the dropdown and parsed into the RoleID
        ' column through the record's own parsing.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), BaseUserRoleTable.RoleID)
    End Sub

    Public Overridable Sub GetUserId0()
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), BaseUserRoleTable.UserId0)
    End Sub

    ''' <summary>
    ''' Builds the query for LoadData from the "UserRole" query-string value. It returns Nothing
    ''' when the value is missing, blank, or blank after decryption, and LoadData then falls back to
    ''' a new record.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        Dim hasFiltersUserRoleRecordControl As Boolean = False
        ' The table instance is shared, so its InnerFilter is reset before the where clause is
        ' built, keeping filters set elsewhere out of this query.
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim recId As String
        Dim wc As WhereClause = New WhereClause()

        recId = Me.Page.Request.QueryString.Item("UserRole")
        If recId Is Nothing OrElse recId.Trim = "" Then
            Return Nothing
        End If

        recId = Me.Page.Decrypt(recId)
        If recId Is Nothing OrElse recId.Trim = "" Then
            Return Nothing
        End If

        ' The decrypted key is also stored in the session under a page-specific name.
        HttpContext.Current.Session("QueryString in Add-UserRole-Mobile") = recId

        ' The key may arrive as an XML key or as a bare value. Either way the filter compares only
        ' the UserId0 column, and LoadData then takes the first of at most two matches.
        If KeyValue.IsXmlKey(recId) Then
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
            wc.iAND(BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseUserRoleTable.UserId0))
        Else
            wc.iAND(BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recId)
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Clears the table's InnerFilter and returns a new WhereClause with no filters added.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim appRelativeVirtualPath As String
        Dim hasFiltersUserRoleRecordControl As Boolean
        Dim wc As WhereClause = New WhereClause()
        hasFiltersUserRoleRecordControl = False
        appRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        Return wc
    End Function

    ''' <summary>
    ''' Same as the full overload, with stripHTML set to False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Decides whether resultItem matches prefixText under the autoTypeAheadSearch mode and picks a
    ''' window of at most about columnLength characters around the match, as set by
    ''' AutoTypeAheadDisplayFoundText. It adds that text to resultList and returns True only when a
    ''' new, non-empty entry was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' The case-insensitive position of the prefix under the current culture, or -1 if it does
        ' not occur.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' In word mode a match not at position 0 counts only after a word separator.
        ' AutoTypeAheadWordSeparators is a regex fragment placed before the escaped prefix. For
        ' example, "Senior Developer" with prefix "dev" and separators "[ ]" matches at 6, the
        ' space, and sets isFound.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
            Dim wordRegex As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If wordRegex.IsMatch(resultItem) Then
                index = wordRegex.Match(resultItem).Index
                isFound = True
            End If
            ' When the separator is not a space, index is moved back to the start of the run of
            ' non-space characters that holds the separator and prefix, so the shown text begins
            ' on a whole word.
            If index >= 0 AndAlso resultItem.Chars(index).ToString() <> " " Then
                Dim wordSeparatorRegex As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordSeparatorRegex.IsMatch(resultItem) Then
                    index = wordSeparatorRegex.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' An item is taken when the prefix starts it, when word mode found it, or in
        ' "anywhereinstring" mode. Otherwise nothing is added and the result is False.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim beginRegex As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' In "anywhereinstring" mode, index moves back to the start of the word holding
                ' the prefix. For "Senior Developer" with prefix "velo", index goes from 9 to 7;
                ' with columnLength 20, 16 - 7 = 9 fits, so "Developer" is shown.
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
                    ' Too long to show from index onward: a window of columnLength characters
                    ' starting at the match is cut forward to whole words.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Half the window, used to centre the match; CInt rounds halves to even, so 15
                ' gives 8 and 25 gives 12.
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf index <= subStringBeginIndex Then
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    ' For example, with columnLength 20, a 60-character item and a match at 30,
                    ' the window runs from 20 to 40 and is trimmed to whole words in both
                    ' directions.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim endRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' Moves the index to the first whitespace after the end of the match, or to the item's
                ' end, so the shown text ends on a word boundary.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                ' The match end is at least index + 1. For example, in "Senior Developer Lead"
                ' with prefix "dev" and index 6, the prefix is found at 7, so endOfMatch is 10;
                ' the next whitespace is at 16, and with columnLength 20 the text shown is "Senior
                ' Developer".
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If endRegex.IsMatch(resultItem, endOfMatch) Then
                    index = endRegex.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                ' Keeps index within the item before it is used as a length below.
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' Whole-word trimming can cut the prefix out of the window; such a window is rejected.
            ' For a non-empty prefix this also rejects an unrecognised display option, which
            ' leaves itemToAdd empty.
            Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If prefixTextIndex < 0 Then
                Return False
            End If

            ' Keeps only the line holding the match. The text after the match is cut first, so
            ' prefixTextIndex still points at the match for the backward search below.
            Dim newLineRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLineIndexAfter As Integer = -1
            If newLineRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                newLineIndexAfter = newLineRegex.Match(itemToAdd, prefixTextIndex).Index
            End If
            If newLineIndexAfter > -1 Then
                itemToAdd = itemToAdd.Substring(0, newLineIndexAfter)
            End If

            ' RightToLeft searches backward from the match for the last line break before it, and
            ' the text up to and including that break is dropped.
            Dim newLineRegexBefore As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newLineIndexBefore As Integer = -1
            If newLineRegexBefore.IsMatch(itemToAdd, prefixTextIndex) Then
                newLineIndexBefore = newLineRegexBefore.Match(itemToAdd, prefixTextIndex).Index
            End If
            If newLineIndexBefore > -1 Then
                itemToAdd = itemToAdd.Substring(newLineIndexBefore + newLineRegexBefore.Match(itemToAdd, prefixTextIndex).Length)
            End If

            ' Duplicates already in resultList and empty results are skipped, so the same
            ' suggestion is never listed twice.
            If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                resultList.Add(itemToAdd)
                isAdded = True
            End If
        End If
        Return isAdded
    End Function

    ''' <summary>
    ''' SaveData calls this between LoadData and GetUIData; it is empty here, for derived classes to
    ''' add checks.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

    ''' <summary>
    ''' A new record has nothing in the table to delete. Otherwise the key is rebuilt from the XML
    ''' that DataBind stored in RecordUniqueId.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BaseUserRoleTable.DeleteRecord(pkValue)
    End Sub

    ''' <summary>
    ''' All reloading for the request runs inside one transaction that the Finally block always
    ''' ends. Errors are shown as a script alert rather than thrown to the page.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction()
            Me.RegisterPostback()
            ' No reload when the page has an error, so entries that failed to save are not
            ' overwritten by a rebind; otherwise a reload happens on refresh or after SaveData set
            ' DataChanged or ResetData.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

#End Region

#Region "ViewState Functions"

	Protected Overrides Sub SaveControlsToSession()
		MyBase.SaveControlsToSession()
		
	End Sub

	''' <summary>
	''' DataBind calls this so session-saved control values do not outlive the bind.
	''' </summary>
	Protected Overrides Sub ClearControlsFromSession()
		MyBase.ClearControlsFromSession()
	End Sub

	''' <summary>
	''' Restores the two values that SaveViewState wrote. Missing or blank entries leave the current
	''' values, and IsNewRecord is parsed back from the "True" or "False" text of Boolean.ToString.
	''' </summary>
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		MyBase.LoadViewState(savedState)
		
			Dim IsNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
			If IsNewRecord IsNot Nothing AndAlso Not IsNewRecord.Trim = "" Then
				Me.IsNewRecord = Boolean.Parse(IsNewRecord)
			End If
			Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
			If myCheckSum IsNot Nothing AndAlso Not myCheckSum.Trim = "" Then
				Me.CheckSum = myCheckSum
			End If
			
	End Sub

	''' <summary>
	''' The values are written before the base call so they are part of the state it returns.
	''' </summary>
	Protected Overrides Function SaveViewState() As Object
		
			Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
			Me.ViewState("CheckSum") = Me.CheckSum
			
		Return MyBase.SaveViewState()
	End Function

#End Region

#Region "Control Functions"

    Public Overridable Sub SetCancelButton()
    End Sub

    ''' <summary>
    ''' Returns a where clause with no filters, so every role is a candidate; override it to narrow
    ''' the dropdown.
    ''' </summary>
    Public Overridable Function CreateWhereClause_RoleIDDropDownList() As WhereClause
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    Public Overridable Function CreateWhereClause_UserId0DropDownList() As WhereClause
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    ''' <summary>
    ''' Rebuilds the role dropdown. It holds a placeholder first, then up to maxItems roles in
    ''' RoleName order, fetched page by page, and ends with selectedValue selected when it can be
    ''' found.
    ''' </summary>
    Protected Overridable Sub PopulateRoleIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        Me.RoleID.Items.Clear()
        ' The placeholder carries the fixed value "--PLEASE_SELECT--", so it can be told apart
        ' from any role id.
        Me.RoleID.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

        Dim evaluator As FormulaEvaluator
        Dim itemValues() As RoleRecord
        Dim sortOrder As OrderBy
        Dim variables As System.Collections.Generic.IDictionary(Of String, Object)
        Dim wc As WhereClause = CreateWhereClause_RoleIDDropDownList()

        sortOrder = New OrderBy(False, False)
        sortOrder.Add(BaseRoleTable.RoleName, OrderByItem.OrderDir.Asc)

        variables = New System.Collections.Generic.Dictionary(Of String, Object)
        itemValues = Nothing
        evaluator = New FormulaEvaluator(Nothing)

        ' A derived class can switch the query off through RunQuery, leaving only the placeholder
        ' in the list.
        If wc.RunQuery Then
            Dim counter As Integer = 0
            Dim pageNum As Integer = 0
            Dim listDuplicates As ArrayList = New ArrayList()

            ' For example, with maxItems 100, a full first page that adds 98 items leads to page 1
            ' being fetched, and the loop stops once 100 are added or a page comes back short.
            Do
                itemValues = BaseRoleTable.GetRecords(wc, sortOrder, pageNum, maxItems)
                For Each itemValue As RoleRecord In itemValues
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If itemValue.RoleIDSpecified Then
                        cvalue = itemValue.RoleID.ToString()
                        ' Roles without an id, or whose id is already listed, are skipped and do
                        ' not count toward maxItems.
                        If counter < maxItems AndAlso Me.RoleID.Items.FindByValue(cvalue) Is Nothing Then
                            Dim isExpandableForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                            If isExpandableForeignKey AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                                ' Display text comes from GetDFKA only for an expandable foreign
                                ' key with display-as applied; otherwise the formatted RoleName is
                                ' used, and the id is the last fallback.
                                fvalue = BaseUserRoleTable.GetDFKA(itemValue, BaseUserRoleTable.RoleID)
                            End If
                            If (Not isExpandableForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                                fvalue = itemValue.Format(BaseRoleTable.RoleName)
                            End If
                            If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                                fvalue = cvalue
                            End If
                            If IsNothing(fvalue) Then
                                fvalue = ""
                            End If
                            fvalue = fvalue.Trim()
                            ' Long names are cut, so a 60-character name shows as its first 50
                            ' characters followed by "...".
                            If fvalue.Length > 50 Then
                                fvalue = fvalue.Substring(0, 50) & "..."
                            End If

                            ' For two roles both named "Admin", with ids 3 and 7, the first item
                            ' is renamed "Admin (ID 3)" and the second becomes "Admin (ID 7)". At
                            ' most 38 characters of the id are used.
                            Dim dupItem As ListItem = Me.RoleID.Items.FindByText(fvalue)
                            If Not IsNothing(dupItem) Then
                                listDuplicates.Add(fvalue)
                                If Not String.IsNullOrEmpty(dupItem.Value) Then
                                    dupItem.Text = fvalue & " (ID " & dupItem.Value.Substring(0, Math.Min(dupItem.Value.Length, 38)) & ")"
                                End If
                            End If

                            Dim newItem As ListItem = New ListItem(fvalue, cvalue)
                            Me.RoleID.Items.Add(newItem)

                            ' Once the first item has been renamed, FindByText no longer finds the
                            ' bare text, so listDuplicates is what gives a third "Admin" its id
                            ' suffix.
                            If listDuplicates.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(cvalue) Then
                                newItem.Text = fvalue & " (ID " & cvalue.Substring(0, Math.Min(cvalue.Length, 38)) & ")"
                            End If

                            counter += 1
                        End If
                    End If
                Next
                pageNum += 1
            Loop While itemValues.Length = maxItems AndAlso counter < maxItems
        End If

        ' The value is tried first as an item value, then as display text. If neither is in the
        ' list, the single matching role is fetched by id and put into the list as the selection,
        ' so a role beyond maxItems can still be shown as selected. Lookup errors are swallowed
        ' and leave no match.
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.RoleID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.RoleID, selectedValue) Then
            Dim filter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim whereClause2 As WhereClause = New WhereClause()
            filter2.AddFilter(New ColumnValueFilter(BaseRoleTable.RoleID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            whereClause2.AddFilter(filter2, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim rc() As RoleRecord = BaseRoleTable.GetRecords(whereClause2, New OrderBy(False, False), 0, 1)
                Dim vars As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                If rc IsNot Nothing AndAlso rc.Length = 1 Then
                    Dim selectedRecord As RoleRecord = rc(0)
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If selectedRecord.RoleIDSpecified Then
                        cvalue = selectedRecord.RoleID.ToString()
                        Dim isExpandableForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                        If isExpandableForeignKey AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                            fvalue = BaseUserRoleTable.GetDFKA(selectedRecord, BaseUserRoleTable.RoleID)
                        End If
                        If (Not isExpandableForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                            fvalue = selectedRecord.Format(BaseRoleTable.RoleName)
                        End If
                        If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                            fvalue = cvalue
                        End If
                        MiscUtils.ResetSelectedItem(Me.RoleID, New ListItem(fvalue, cvalue))
                    End If
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as PopulateRoleIDDropDownList, for users sorted by Lastname then
    ''' Firstname; the fallback display text is the formatted UserId0 column rather than a name.
    ''' </summary>
    Protected Overridable Sub PopulateUserId0DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        Me.UserId0.Items.Clear()
        Me.UserId0.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

        Dim evaluator As FormulaEvaluator
        Dim itemValues() As UserRecord
        Dim sortOrder As OrderBy
        Dim variables As System.Collections.Generic.IDictionary(Of String, Object)
        Dim wc As WhereClause = CreateWhereClause_UserId0DropDownList()

        sortOrder = New OrderBy(False, False)
        sortOrder.Add(BaseUserTable.Lastname, OrderByItem.OrderDir.Asc)
        sortOrder.Add(BaseUserTable.Firstname, OrderByItem.OrderDir.Asc)

        variables = New System.Collections.Generic.Dictionary(Of String, Object)
        itemValues = Nothing
        evaluator = New FormulaEvaluator(Nothing)

        If wc.RunQuery Then
            Dim counter As Integer = 0
            Dim pageNum As Integer = 0
            Dim listDuplicates As ArrayList = New ArrayList()

            Do
                itemValues = BaseUserTable.GetRecords(wc, sortOrder, pageNum, maxItems)
                For Each itemValue As UserRecord In itemValues
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If itemValue.UserId0Specified Then
                        cvalue = itemValue.UserId0.ToString()
                        If counter < maxItems AndAlso Me.UserId0.Items.FindByValue(cvalue) Is Nothing Then
                            Dim isExpandableForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                            If isExpandableForeignKey AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                                fvalue = BaseUserRoleTable.GetDFKA(itemValue, BaseUserRoleTable.UserId0)
                            End If
                            If (Not isExpandableForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                                fvalue = itemValue.Format(BaseUserTable.UserId0)
                            End If
                            If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                                fvalue = cvalue
                            End If
                            If IsNothing(fvalue) Then
                                fvalue = ""
                            End If
                            fvalue = fvalue.Trim()
                            If fvalue.Length > 50 Then
                                fvalue = fvalue.Substring(0, 50) & "..."
                            End If

                            Dim dupItem As ListItem = Me.UserId0.Items.FindByText(fvalue)
                            If Not IsNothing(dupItem) Then
                                listDuplicates.Add(fvalue)
                                If Not String.IsNullOrEmpty(dupItem.Value) Then
                                    dupItem.Text = fvalue & " (ID " & dupItem.Value.Substring(0, Math.Min(dupItem.Value.Length, 38)) & ")"
                                End If
                            End If

                            Dim newItem As ListItem = New ListItem(fvalue, cvalue)
                            Me.UserId0.Items.Add(newItem)

                            If listDuplicates.Contains(fvalue) AndAlso Not String.IsNullOrEmpty(cvalue) Then
                                newItem.Text = fvalue & " (ID " & cvalue.Substring(0, Math.Min(cvalue.Length, 38)) & ")"
                            End If

                            counter += 1
                        End If
                    End If
                Next
                pageNum += 1
            Loop While itemValues.Length = maxItems AndAlso counter < maxItems
        End If

        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.UserId0, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.UserId0, selectedValue) Then
            Dim filter2 As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim whereClause2 As WhereClause = New WhereClause()
            filter2.AddFilter(New ColumnValueFilter(BaseUserTable.UserId0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            whereClause2.AddFilter(filter2, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim rc() As UserRecord = BaseUserTable.GetRecords(whereClause2, New OrderBy(False, False), 0, 1)
                Dim vars As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)
                If rc IsNot Nothing AndAlso rc.Length = 1 Then
                    Dim selectedRecord As UserRecord = rc(0)
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If selectedRecord.UserId0Specified Then
                        cvalue = selectedRecord.UserId0.ToString()
                        Dim isExpandableForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                        If isExpandableForeignKey AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                            fvalue = BaseUserRoleTable.GetDFKA(selectedRecord, BaseUserRoleTable.UserId0)
                        End If
                        If (Not isExpandableForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                            fvalue = selectedRecord.Format(BaseUserTable.UserId0)
                        End If
                        If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                            fvalue = cvalue
                        End If
                        MiscUtils.ResetSelectedItem(Me.UserId0, New ListItem(fvalue, cvalue))
                    End If
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' When the request carries a non-empty "target" value, the page is treated as a popup and a
    ''' closePopupPage() script is emitted instead of redirecting. Otherwise the controls are marked
    ''' for saving to the session and the page returns to where it came from.
    ''' </summary>
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Dim target As String = ""

        Try
            ' A missing parameter returns Nothing, which the VB string <> operator treats like an
            ' empty string, so the redirect path is taken.
            If Me.Page.Request("target") <> "" Then
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
        Catch ex As Exception
            ' An error also cancels the redirect and sets ErrorOnPage, so the next PreRender skips
            ' its reload.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

    ''' <summary>
    ''' Picks up a role choice left in the session under this dropdown's ClientID. The choice is
    ''' added as a new item and selected, and both keys are removed so it applies only once.
    ''' </summary>
    Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Dim selectedDisplayText As String
        Dim selectedValue As String = CType(Me.Page.Session(Me.RoleID.ClientID & "_SelectedValue"), String)
        selectedDisplayText = CType(Me.Page.Session(Me.RoleID.ClientID & "_SelectedDisplayText"), String)
        ' The VB <> operator treats a Nothing session value as an empty string, so a missing value
        ' or text skips the whole step.
        If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
            Me.RoleID.Items.Add(New ListItem(selectedDisplayText, selectedValue))
            Me.RoleID.SelectedIndex = Me.RoleID.Items.Count - 1
            Me.Page.Session.Remove(Me.RoleID.ClientID & "_SelectedValue")
            Me.Page.Session.Remove(Me.RoleID.ClientID & "_SelectedDisplayText")
        End If
    End Sub

    ''' <summary>
    ''' Same session hand-off as RoleID_SelectedIndexChanged, for the user dropdown.
    ''' </summary>
    Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        Dim selectedDisplayText As String
        Dim selectedValue As String = CType(Me.Page.Session(Me.UserId0.ClientID & "_SelectedValue"), String)
        selectedDisplayText = CType(Me.Page.Session(Me.UserId0.ClientID & "_SelectedDisplayText"), String)
        If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
            Me.UserId0.Items.Add(New ListItem(selectedDisplayText, selectedValue))
            Me.UserId0.SelectedIndex = Me.UserId0.Items.Count - 1
            Me.Page.Session.Remove(Me.UserId0.ClientID & "_SelectedValue")
            Me.Page.Session.Remove(Me.UserId0.ClientID & "_SelectedDisplayText")
        End If
    End Sub

#End Region

#Region "Helper Properties"
	
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable = New System.Collections.Hashtable
		
        ''' <summary>
        ''' Holds the record key as the XML string that DataBind stores. Keeping it in view state
        ''' lets each postback reload the same record through LoadData and GetRecord.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                ' This is the ID for the detail record being edited.
                Return CType(Me.ViewState("BaseUserRoleRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseUserRoleRecordControl_Rec") = value
            End Set
        End Property
				
        ''' <summary>
        ''' Typed view over the base class's _DataSource field; any other record type stored there
        ''' makes the getter's cast fail.
        ''' </summary>
        Public Property DataSource() As JobApplicationSystem.Business.UserRoleRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.UserRoleRecord)
            End Get
            Set(ByVal value As JobApplicationSystem.Business.UserRoleRecord)
                Me._DataSource = value
            End Set
        End Property

		''' <summary>
		''' Carried across postbacks by SaveViewState and LoadViewState.
		''' </summary>
		Public Overridable Property CheckSum() As String
			Get
				Return Me._checkSum
			End Get
			Set(ByVal value As String)
				Me._checkSum = value
			End Set
		End Property
		Private _checkSum As String		

		Public Property TotalPages() As Integer
			Get
				Return Me._TotalPages
			End Get
			Set(ByVal value As Integer)
				Me._TotalPages = value
			End Set
		End Property
		Private _TotalPages As Integer

		Public Property PageIndex() As Integer
			Get
				Return Me._PageIndex
			End Get
			Set(ByVal value As Integer)
				Me._PageIndex = value
			End Set
		End Property
		Private _PageIndex As Integer

		Public Property PageSize() As Integer
			Get
				Return Me._PageSize
			End Get
			Set(ByVal value As Integer)
				Me._PageSize = value
			End Set
		End Property
		Private _PageSize As Integer

		''' <summary>
		''' Setting the total also derives TotalPages when PageSize is positive: 45 records with
		''' PageSize 20 give Ceiling(2.25) = 3. With PageSize 0, TotalPages is left unchanged, and
		''' changing PageSize later does not recompute it.
		''' </summary>
		Public Property TotalRecords() As Integer
			Get
				Return Me._TotalRecords
			End Get
			Set(ByVal value As Integer)
				If Me.PageSize > 0 Then
					Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
				End If
				Me._TotalRecords = value
			End Set
		End Property
		Private _TotalRecords As Integer
		
		Public Property DisplayLastPage() As Boolean
			Get
				Return Me._DisplayLastPage
			End Get
			Set(ByVal value As Boolean)
				Me._DisplayLastPage = value
			End Set
		End Property
		Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' Each of these control properties searches the control tree by ID on every access rather
        ''' than caching the result.
        ''' </summary>
        Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property RoleID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property RoleIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property UserId0() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property

        Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

#End Region
	
#Region "Helper Functions"

    ''' <summary>
    ''' The page evaluates the URL's expressions with this control as the context.
    ''' </summary>
    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function

    ''' <summary>
    ''' The page evaluates the expressions with this control as the context, including session values
    ''' only when includeSession is True.
    ''' </summary>
    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
	End Function

    ''' <summary>
    ''' Errors from GetRecord are swallowed. A URL holding "{" placeholders needs a record for its
    ''' values, so a missing record raises a localized error; otherwise evaluation goes on with
    ''' whatever record was found.
    ''' </summary>
    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
				Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
				Try
					rec = Me.GetRecord()
				Catch
				End Try
				If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
				End If
		Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
	End Function
		
	Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
				Dim rec As JobApplicationSystem.Business.UserRoleRecord = Nothing
				Try
					rec = Me.GetRecord()
				Catch
				End Try
				If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
					' Localization.
					Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
				End If
		' When session values are excluded, False is passed on to the five-argument overload.
		If includeSession Then
			Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)	
		Else
			Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
		End If
	End Function
	
    ''' <summary>
    ''' The new record is not stored on the control, so each call without a DataSource or a kept
    ''' RecordUniqueId returns a different instance.
    ''' </summary>
    Public Overridable Function GetRecord() As JobApplicationSystem.Business.UserRoleRecord
        '
        ' If a record object has been instantiated and associated with this control
        ' then return a reference to it. Otherwise, return a new record.
        '
        If Not (Me.DataSource Is Nothing) Then
            Return Me.DataSource
        End If
        ' A record fetched by its stored key is not assigned to DataSource either, so each call
        ' reads it from the table again.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Return BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Return New JobApplicationSystem.Business.UserRoleRecord()
    
    End Function

    ''' <summary>
    ''' Hides the base Page property behind a cast to BaseApplicationPage, which gives access to
    ''' Decrypt, GetResourceValue, ErrorOnPage and RedirectBack. The cast fails with
    ''' InvalidCastException if the control sits on any other page type.
    ''' </summary>
    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
	
#End Region

End Class

#End Region

End Namespace
