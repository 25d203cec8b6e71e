' Loads a single role record and shows its role name in a text box for editing, then writes edits
' back and saves the child UserRoleTableControl after it. LoadData fetches the record by
' RecordUniqueId, which is kept in view state, or else by a where clause that CreateWhereClause
' builds from the encrypted "Role" query-string value. DataBind copies the record into the
' controls and works out IsNewRecord and RecordUniqueId. SaveData reloads the record, overlays the
' text box value and saves only changed data. PreRender reloads and rebinds inside a database
' transaction after a save or a page refresh. The EvaluateFormula overloads all funnel into one
' evaluator routine, and FormatSuggestions builds type-ahead suggestion text.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business


#End Region

  
Namespace Controls.Edit_Role

#Region "Class BaseRoleRecordControl"

'
' Base class for the RoleRecordControl control on the Edit_Role page.
' Do not modify this class. Instead override any method in RoleRecordControl.
'
Public Class BaseRoleRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to the EvaluateFormula overload whose signature matches
        ''' DataSource.EvaluateFormulaDelegate; because that overload is Overridable, calls through
        ''' this field reach a subclass override.
        ''' </summary>
        Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        #Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
                ' Event handlers are not kept across postbacks, so the TextChanged handler is
                ' attached again on every load.
                AddHandler RoleName.TextChanged, AddressOf RoleName_TextChanged

  
        End Sub

        ''' <summary>
        ''' There are two lookup paths: a stored RecordUniqueId fetches the record directly, and
        ''' otherwise the query-string where clause is run.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
                Me.DataSource = JobApplicationSystem.Business.BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Dim recordPanel As System.Web.UI.WebControls.Panel
            Dim recList() As JobApplicationSystem.Business.RoleRecord
            ' CreateWhereClause throws when the "Role" query value is missing or blank, and that
            ' exception leaves LoadData.
            Dim wc As WhereClause = Me.CreateWhereClause()

            ' The panel is searched for recursively, so it may be Nothing; every later use is
            ' guarded.
            recordPanel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If recordPanel IsNot Nothing Then
                recordPanel.Visible = True
            End If

            ' Without a where clause a new, blank record is used.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' The panel is hidden and the method returns only when the panel exists; without
                ' it, execution falls through with the blank record as DataSource.
                Me.DataSource = New JobApplicationSystem.Business.RoleRecord()
                If recordPanel IsNot Nothing Then
                    recordPanel.Visible = False
                    Return
                End If
            Else
                ' Fetches at most two matching rows with no ordering, starting at page 0; only the
                ' first is used.
                recList = JobApplicationSystem.Business.BaseRoleTable.GetRecords(wc, Nothing, 0, 2)
                If recList.Length = 0 Then
                    wc.RunQuery = False
                    ' When nothing matched and no panel exists, DataSource keeps whatever value it
                    ' already had.
                    If recordPanel IsNot Nothing Then
                        recordPanel.Visible = False
                        Return
                    End If
                Else
                    ' The first match's key is turned into its XML string and the record is
                    ' fetched again by that key.
                    Me.DataSource = JobApplicationSystem.Business.BaseRoleTable.GetRecord(recList(0).GetID().ToXmlString(), True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The order matters: the base bind runs first, session-held control values are cleared,
        ''' field controls are filled, and only then are the new-record state and the child table
        ''' handled.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' With no record, the field controls and IsNewRecord are left untouched.
            If Me.DataSource Is Nothing Then
                Return
            End If

            SetRoleName()
            SetRoleNameLabel()

            ' A record that has not yet been created in the database counts as new, and Delete
            ' then does nothing.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Me.DataSource.GetID() IsNot Nothing Then
                    ' Storing the key in view state makes the next LoadData take the direct fetch
                    ' path instead of rereading the query string.
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            Dim shouldResetControl As Boolean = False
            ' The child table is looked up across the whole page, not just inside this control.
            Dim recUserRoleTableControl As UserRoleTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "UserRoleTableControl"), UserRoleTableControl)
            ' shouldResetControl is False here, so the child table is reset only on a page
            ' refresh.
            If shouldResetControl OrElse Me.Page.IsPageRefresh Then
                recUserRoleTableControl.ResetControl()
            End If
            Me.Page.SetControl("UserRoleTableControl")
        End Sub

        ''' <summary>
        ''' Shows the record's formatted role name when the field is specified; otherwise it shows
        ''' the column's default value, formatted the same way.
        ''' </summary>
        Public Overridable Sub SetRoleName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RoleNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(JobApplicationSystem.Business.BaseRoleTable.RoleName)
                Me.RoleName.Text = formattedValue
            Else
                Me.RoleName.Text = JobApplicationSystem.Business.BaseRoleTable.RoleName.Format(JobApplicationSystem.Business.BaseRoleTable.RoleName.DefaultValue)
            End If
            AddHandler Me.RoleName.TextChanged, AddressOf RoleName_TextChanged
        End Sub

        Public Overridable Sub SetRoleNameLabel()
        End Sub

        Public Overridable Sub ResetControl()
        End Sub

        ''' <summary>
        ''' Every other overload ends here. Variables are cleared first so that values from earlier
        ''' calls on a shared evaluator do not carry over. A null data source falls back to this
        ''' control's record. A null result gives "". A format string is applied only when the
        ''' formula has no "Format(" call of its own: for example, format "N2" with formula "=Total"
        ''' is formatted here, while "Format(Total, ...)" is returned as its own ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()

            Dim resultObj As Object

            If variables IsNot Nothing Then
                Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    ' Add is used rather than an indexer, so a duplicate key from a dictionary is
                    ' not possible here, and the entries are copied in enumeration order.
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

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

            If Not String.IsNullOrEmpty(format) Then
                ' An empty or null formula counts as having no Format call, so the format is
                ' applied to the result.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
                End If
            End If
            Return resultObj.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads fill in defaults: a Nothing data source means this control's
        ''' record, a Nothing format means no formatting, includeDS defaults to True, and a Nothing
        ''' evaluator means a new one is created.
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

        ''' <summary>
        ''' The record is reloaded first so that the text box value is laid over the stored record
        ''' rather than a stale one. A hidden record panel means no record is shown, so nothing is
        ''' saved.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()

            Dim recordPanel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If Not IsNothing(recordPanel) AndAlso Not recordPanel.Visible Then
                Return
            End If
            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' Validate is empty here; an override that throws stops the save before any value is
            ' parsed or written.
            Me.Validate()
            Me.GetUIData()

            ' The role row is written only when a field changed, but DataChanged and ResetData are
            ' set regardless, so PreRender always reloads and rebinds after a save.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            Me.DataChanged = True
            Me.ResetData = True

            Dim recUserRoleTableControl As UserRoleTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "UserRoleTableControl"), UserRoleTableControl)
            ' The child user-role table is saved after the role record.
            recUserRoleTableControl.SaveData()
        End Sub

        Public Overridable Sub GetUIData()
            GetRoleName()
        End Sub

        ''' <summary>
        ''' Parses the text box contents through the RoleName column into the record; nothing is
        ''' written to the database here.
        ''' </summary>
        Public Overridable Sub GetRoleName()
            Me.DataSource.Parse(Me.RoleName.Text, JobApplicationSystem.Business.BaseRoleTable.RoleName)
        End Sub

        ''' <summary>
        ''' Clears the shared table instance's InnerFilter, then decrypts the "Role" query value. A
        ''' missing value throws the resource message with {URL} replaced by "Role". The decrypted
        ''' id is stored in session. An XML-form key has its RoleID column value extracted; any
        ''' other value is compared to RoleID as it is.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            JobApplicationSystem.Business.RoleTable.Instance.InnerFilter = Nothing
            Dim recId As String
            Dim wc As WhereClause = New WhereClause()

            recId = Me.Page.Decrypt(Me.Page.Request.QueryString("Role"))
            If recId Is Nothing OrElse recId.Trim() = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Role"))
            End If
            HttpContext.Current.Session("QueryString in Edit-Role") = recId

            If KeyValue.IsXmlKey(recId) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
                wc.iAND(JobApplicationSystem.Business.BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobApplicationSystem.Business.BaseRoleTable.RoleID))
            Else
                wc.iAND(JobApplicationSystem.Business.BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, recId)
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Ignores all of its arguments and returns an empty where clause after clearing the same
        ''' InnerFilter.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            JobApplicationSystem.Business.RoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Return wc
        End Function

        ''' <summary>
        ''' Same as the full overload with stripHTML set to False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the autoTypeAheadSearch mode and, if
        ''' it does, cuts a display window of about columnLength characters chosen by
        ''' AutoTypeAheadDisplayFoundText. That window is then trimmed to the line holding the
        ''' prefix and added to resultList when it is new. Returns True only when something was
        ''' added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' A culture-aware, case-insensitive position of the prefix: for example, "Senior
            ' Manager" with prefix "man" gives 7, and an item without the prefix gives -1.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim itemToAdd As String = ""
            Dim isFound As Boolean = False
            Dim isAdded As Boolean = False

            ' Word-start mode does extra work only when the prefix is not already at position 0.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
                ' The separators are read as regex pattern syntax. The search text is escaped and
                ' matched literally.
                Dim separatorRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If separatorRegex.IsMatch(resultItem) Then
                    index = separatorRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' If the separator pattern failed, index is still the raw IndexOf result. The
                ' "\S*" pattern then moves the start back to the beginning of the non-space run
                ' that holds the separator.
                If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                    Dim wordStartRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If wordStartRegex.IsMatch(resultItem) Then
                        index = wordStartRegex.Match(resultItem).Index
                        isFound = True
                    End If
                End If
            End If

            ' In anywhereinstring mode, an item that lacks the prefix also enters this block; the
            ' prefixTextIndex check below then rejects it.
            If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' "\S*" before the escaped prefix moves the match start to the start of the
                    ' word containing it: "Senior Manager" with prefix "nag" starts at 7.
                    Dim beginRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso beginRegex.IsMatch(resultItem) Then
                        index = beginRegex.Match(resultItem).Index
                        isFound = True
                    End If
                    ' When the text from index onward fits, the rest of the item is used;
                    ' otherwise whole words are taken forward from index. For example, length 14,
                    ' index 7 and columnLength 10 give 7 <= 10, so the text is "Manager".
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
                    ' CInt rounds halves to even, so a columnLength of 15 gives 8 and a
                    ' columnLength of 5 gives 2.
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
                    ' The shown text ends at the first whitespace after the end of the match, or at the
                    ' end of the item. At most columnLength characters ending there are kept.
                    Dim whiteSpaceRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' The search for the prefix starts at index, or at 0 when index is -1. The end
                    ' is the later of the match end and index + 1. For example, "Senior Manager"
                    ' with "man" at 7 gives endOfMatch 10; there is no whitespace after that, so
                    ' index becomes 14, and with columnLength 10 the backward window runs from 4
                    ' to 14.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                    If whiteSpaceRegex.IsMatch(resultItem, endOfMatch) Then
                        index = whiteSpaceRegex.Match(resultItem, endOfMatch).Index
                    Else
                        index = resultItem.Length
                    End If
                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If
                    ' When the end position is within columnLength, the window simply starts at 0.
                    If index <= columnLength Then
                        itemToAdd = resultItem.Substring(0, index)
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                    End If
                End If

                ' Cutting a window can drop the prefix, and such an item is rejected rather than
                ' shown without the search text.
                Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If prefixTextIndex < 0 Then
                    Return False
                End If

                ' Show the text only up to a newline after the search text.
                Dim newLineAfterRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim newLineIndexAfterPrefix As Integer = -1
                ' The search runs forward from the prefix, so only a line break after the search
                ' text ends the item.
                If newLineAfterRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                    newLineIndexAfterPrefix = newLineAfterRegex.Match(itemToAdd, prefixTextIndex).Index
                End If
                If newLineIndexAfterPrefix > -1 Then
                    itemToAdd = itemToAdd.Substring(0, newLineIndexAfterPrefix)
                End If

                ' Show the text only from a newline before the search text.
                Dim newLineBeforeRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim newLineIndexBeforePrefix As Integer = -1
                ' With RightToLeft, startat is where the leftward scan begins, so this finds the
                ' last line break before the prefix. The substring then skips that break's one or
                ' two characters.
                If newLineBeforeRegex.IsMatch(itemToAdd, prefixTextIndex) Then
                    newLineIndexBeforePrefix = newLineBeforeRegex.Match(itemToAdd, prefixTextIndex).Index
                End If
                If newLineIndexBeforePrefix > -1 Then
                    itemToAdd = itemToAdd.Substring(newLineIndexBeforePrefix + newLineBeforeRegex.Match(itemToAdd, prefixTextIndex).Length)
                End If

                ' ArrayList.Contains compares strings exactly, so suggestions that differ only in
                ' case are both kept.
                If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    isAdded = True
                End If
            End If
            Return isAdded
        End Function

        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' New records have no stored row, so nothing is deleted. Otherwise the XML key kept in
        ''' RecordUniqueId is turned back into a KeyValue.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            JobApplicationSystem.Business.BaseRoleTable.DeleteRecord(pkValue)
        End Sub

        ''' <summary>
        ''' The reload and rebind happen only when the page has no error and there was a refresh, a
        ''' save or a reset request. Any exception is shown as a script alert instead of being
        ''' raised, and the transaction is ended in every case.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction()

                Me.RegisterPostback()

                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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

        ''' <summary>
        ''' Restores the values that SaveViewState wrote; blank or missing entries leave the current
        ''' values. Boolean.Parse accepts the "True" or "False" text that Boolean.ToString produced.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim() <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These are written before the base call so that they are part of the state it
            ' returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Protected Overridable Sub RoleName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        End Sub

        #End Region

        #Region "Helper Properties"
        ''' <summary>
        ''' Each control instance starts with its own empty table.
        ''' </summary>
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable = New System.Collections.Hashtable
        ''' <summary>
        ''' Kept in view state, so it survives postbacks and lets LoadData skip the query string
        ''' once a record has been bound.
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
        ''' A typed view over the inherited record field; CType throws if that field holds a record
        ''' of another type.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.RoleRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.RoleRecord)
            End Get
            Set(ByVal value As JobApplicationSystem.Business.RoleRecord)
                Me._DataSource = value
            End Set
        End Property

    Private _checkSum As String
    ''' <summary>
    ''' Kept across postbacks only through SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set(ByVal value As String)
        _checkSum = value
      End Set
    End Property
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal value As Integer)
        Me._TotalPages = value
      End Set
    End Property
    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal value As Integer)
        Me._PageIndex = value
      End Set
    End Property
    Public Property PageSize() As Integer
      Get
        Return Me._PageSize
      End Get
      Set(ByVal value As Integer)
        Me._PageSize = value
      End Set
    End Property
    Private _TotalRecords As Integer
    ''' <summary>
    ''' Setting this also recomputes TotalPages when PageSize is positive: 25 records with PageSize
    ''' 10 gives Ceiling(2.5) = 3. With PageSize 0, TotalPages is left unchanged.
    ''' </summary>
    Public Property TotalRecords() As Integer
      Get
        Return _TotalRecords
      End Get
      Set(ByVal value As Integer)
        If Me.PageSize > 0 Then
          TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
        End If
        _TotalRecords = value
      End Set
    End Property
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Private _TotalPages As Integer
    Private _PageIndex As Integer
    Private _PageSize As Integer
    Private _DisplayLastPage As Boolean
#End Region

  


#Region " Helper Properties"

    ''' <summary>
    ''' Searches the control tree on every access and gives Nothing when no control of that id
    ''' exists.
    ''' </summary>
    Public ReadOnly Property RoleName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property RoleNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Helper Functions"

  ''' <summary>
  ''' Hands URL expression expansion to the page, with this control as the source of record values.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function

  ' This EvaluateExpressions is for compatibility. 
  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

      ' Errors from GetRecord are swallowed. A missing record matters only when the URL contains
      ' "{", and then a resource error is thrown; otherwise the URL is expanded with Nothing.
      Dim rec As JobApplicationSystem.Business.RoleRecord = Nothing

      Try
          rec = Me.GetRecord()
      Catch ex As Exception 
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Cannot evaluate the expression due to an error...
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If

      Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

    
  ''' <summary>
  ''' Behaves the same, but with includeSession False the five-argument overload is called with
  ''' False, while True uses the four-argument overload.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

        Dim rec As JobApplicationSystem.Business.RoleRecord = Nothing

        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Cannot evaluate the expression due to an error...
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Returns the bound record first, then a fresh fetch by RecordUniqueId, and throws a resource
    ''' error when neither is available; the EvaluateExpressions callers catch that error.
    ''' </summary>
    Public Overridable Function GetRecord() As JobApplicationSystem.Business.RoleRecord

        If DataSource IsNot Nothing Then
            Return DataSource
        End If

        If (Not Me.RecordUniqueId Is Nothing) Then
            Return JobApplicationSystem.Business.BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    ''' <summary>
    ''' Casts the host page, so a page that is not a BaseApplicationPage makes this property throw.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

#End Region

End Namespace
