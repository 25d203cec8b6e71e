' Binds one user record to a form of six text boxes (email, first name, last name, password,
' phone, user name) and writes edited values back to that record. The record is found from a kept
' RecordUniqueId in view state or, failing that, from the "User" query-string value, which is
' decrypted and turned into a filter on BaseUserTable.UserId0. On PreRender, inside a database
' transaction, LoadData and then DataBind refill the controls when the page is refreshed or the
' data was changed or reset. SaveData runs LoadData, Validate and GetUIData in that order and
' saves only when a value changed. IsNewRecord and CheckSum are carried across postbacks in view
' state, and FormatSuggestions cuts type-ahead snippets around a matched prefix.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports BaseClasses.Data.SqlBuilder
Imports System.Collections.Generic
Imports BaseClasses
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions


#End Region

Namespace Controls.Add_User_Mobile

Public Class BaseUserRecordControl 
        Inherits BaseApplicationRecordControl
        
#Region "Event Handler"

    ''' <summary>
    ''' Bound to whichever EvaluateFormula overload matches the DataSource.EvaluateFormulaDelegate
    ''' signature, so code holding the delegate evaluates formulas with this control as the calling
    ''' control.
    ''' </summary>
    Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Init

    End Sub

    ''' <summary>
    ''' The change handlers are attached on every Load, before postback change events are raised;
    ''' the Set methods attach the same handlers again during DataBind.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        AddHandler CancelButton.Click, AddressOf CancelButton_Click
        AddHandler Email.TextChanged, AddressOf Email_TextChanged
        AddHandler Firstname.TextChanged, AddressOf Firstname_TextChanged
        AddHandler Lastname.TextChanged, AddressOf Lastname_TextChanged
        AddHandler Password.TextChanged, AddressOf Password_TextChanged
        AddHandler Phone.TextChanged, AddressOf Phone_TextChanged
        AddHandler UserName0.TextChanged, AddressOf UserName0_TextChanged
        
    End Sub

#End Region

#Region "Record Methods"

    ''' <summary>
    ''' A kept RecordUniqueId takes priority over the query string; only when it is empty is
    ''' CreateWhereClause consulted.
    ''' </summary>
    Public Overridable Sub LoadData()

        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = BaseUserTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Dim recList() As UserRecord
        Dim wc As WhereClause = Me.CreateWhereClause()

        ' No usable filter means a new, blank UserRecord is bound, which DataBind then marks as a
        ' new record.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            Me.DataSource = New UserRecord()
            Return
        End If

        ' Reads at most two rows from offset 0 with no ordering; only the first is used.
        recList = BaseUserTable.GetRecords(wc, CType(Nothing, OrderBy), 0, 2)
        ' When nothing matches, RunQuery is cleared and DataSource is left as it was before this
        ' call.
        If recList.Length = 0 Then
            wc.RunQuery = False
            Return
        End If

        ' The first match is passed through BaseRecord.Copy and the result becomes DataSource.
        Me.DataSource = CType(BaseRecord.Copy(recList(0), False), UserRecord)

    End Sub

    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Values kept in session for these controls are cleared after the base bind, so the fresh
        ' record values below are what the form shows.
        Me.ClearControlsFromSession()

        ' With no record there is nothing to bind, and IsNewRecord and RecordUniqueId keep their
        ' previous values.
        If Me.DataSource Is Nothing Then
            Return
        End If

        SetEmail()
        SetEmailLabel()
        SetFirstname()
        SetFirstnameLabel()
        SetLastname()
        SetLastnameLabel()
        SetPassword()
        SetPasswordLabel()
        SetPhone()
        SetPhoneLabel()
        SetUserName0()
        SetUsernameLabel()
        SetCancelButton()

        ' IsNewRecord becomes False only for a record that already exists in storage;
        ' RecordUniqueId is then refreshed from its key as XML, which is the form LoadData,
        ' GetRecord and Delete read back.
        Me.IsNewRecord = True

        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the record's own value, formatted by the record, when it has one; otherwise the column
    ''' default is formatted the same way. The other field setters below follow this pattern.
    ''' </summary>
    Public Overridable Sub SetEmail()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmailSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Email)
            Me.Email.Text = formattedValue
        Else
            Me.Email.Text = BaseUserTable.Email.Format(BaseUserTable.Email.DefaultValue)
        End If
        AddHandler Me.Email.TextChanged, AddressOf Email_TextChanged
    End Sub

    Public Overridable Sub SetFirstname()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FirstnameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Firstname)
            Me.Firstname.Text = formattedValue
        Else
            Me.Firstname.Text = BaseUserTable.Firstname.Format(BaseUserTable.Firstname.DefaultValue)
        End If
        AddHandler Me.Firstname.TextChanged, AddressOf Firstname_TextChanged
    End Sub

    Public Overridable Sub SetLastname()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.LastnameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Lastname)
            Me.Lastname.Text = formattedValue
        Else
            Me.Lastname.Text = BaseUserTable.Lastname.Format(BaseUserTable.Lastname.DefaultValue)
        End If
        AddHandler Me.Lastname.TextChanged, AddressOf Lastname_TextChanged
    End Sub

    ''' <summary>
    ''' The stored password is formatted into the box; a TextBox in Password mode does not render
    ''' its Text back to the browser, which GetPassword allows for.
    ''' </summary>
    Public Overridable Sub SetPassword()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PasswordSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Password)
            Me.Password.Text = formattedValue
        Else
            Me.Password.Text = BaseUserTable.Password.Format(BaseUserTable.Password.DefaultValue)
        End If
        AddHandler Me.Password.TextChanged, AddressOf Password_TextChanged
    End Sub

    Public Overridable Sub SetPhone()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Phone)
            Me.Phone.Text = formattedValue
        Else
            Me.Phone.Text = BaseUserTable.Phone.Format(BaseUserTable.Phone.DefaultValue)
        End If
        AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
    End Sub

    Public Overridable Sub SetUserName0()
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserName0Specified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.UserName0)
            Me.UserName0.Text = formattedValue
        Else
            Me.UserName0.Text = BaseUserTable.UserName0.Format(BaseUserTable.UserName0.DefaultValue)
        End If
        AddHandler Me.UserName0.TextChanged, AddressOf UserName0_TextChanged
    End Sub

    ''' <summary>
    ''' The label setters, like ResetControl, RegisterPostback and SetCancelButton, are empty hooks
    ''' that a derived control can override; DataBind calls each label setter after its field
    ''' setter.
    ''' </summary>
    Public Overridable Sub SetEmailLabel()
    End Sub

    Public Overridable Sub SetFirstnameLabel()
    End Sub

    Public Overridable Sub SetLastnameLabel()
    End Sub

    Public Overridable Sub SetPasswordLabel()
    End Sub

    Public Overridable Sub SetPhoneLabel()
    End Sub

    Public Overridable Sub SetUsernameLabel()
    End Sub

    Public Overridable Sub ResetControl()
    End Sub

    ''' <summary>
    ''' A passed evaluator is reused, and its variables are cleared first so values from an earlier
    ''' call do not carry into this one.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        e.Variables.Clear()

        Dim resultObj As Object

        ' Each entry of the given dictionary is copied into the evaluator; keys are unique there
        ' and the evaluator's set was just cleared, so no key is added twice.
        If variables IsNot Nothing Then
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        ' Without an explicit record, the formula sees this control's DataSource.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me

        resultObj = e.Evaluate(formula)
        ' A Nothing result is shown as an empty string rather than failing on ToString.
        If resultObj Is Nothing Then
            Return ""
        End If

        ' The format is applied only when the formula does not itself call Format(; for example
        ' format "c" with formula "=Salary" is formatted here, while "=Format(Salary, 'c')" is
        ' returned as evaluated.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
            End If
        End If

        Return resultObj.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads fill in defaults and end in the full one: includeDS True unless given,
    ''' no format or variables, and a Nothing evaluator so a new one is built for that call.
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
    ''' The record is reloaded first so the parsed form values land on the current stored row;
    ''' Validate runs before GetUIData, so an override there sees the record without the new form
    ''' values.
    ''' </summary>
    Public Overridable Sub SaveData()
        Me.LoadData()

        Me.Validate()

        Me.GetUIData()

        ' Save runs only when parsing changed a value, but DataChanged and ResetData are set
        ' either way so PreRender rebinds the form from storage.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Each getter parses one text box into its column on DataSource; DataSource must be set, which
    ''' SaveData ensures by calling LoadData first.
    ''' </summary>
    Public Overridable Sub GetUIData()
        GetEmail()
        GetFirstname()
        GetLastname()
        GetPassword()
        GetPhone()
        GetUserName0()
    End Sub

    Public Overridable Sub GetEmail()
        Me.DataSource.Parse(Me.Email.Text, BaseUserTable.Email)
    End Sub

    Public Overridable Sub GetFirstname()
        Me.DataSource.Parse(Me.Firstname.Text, BaseUserTable.Firstname)
    End Sub

    Public Overridable Sub GetLastname()
        Me.DataSource.Parse(Me.Lastname.Text, BaseUserTable.Lastname)
    End Sub

    Public Overridable Sub GetPassword()
        ' A blank box in Password mode keeps the stored password, since the browser posts back an
        ' empty value when the user leaves it alone; otherwise the text is parsed only when its
        ' trimmed form differs from the formatted stored value, so stored "abc" and typed "abc "
        ' leave the record unchanged.
        If Me.Password.TextMode <> TextBoxMode.Password OrElse Me.Password.Text.Trim() <> "" Then
            Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Password)
            If Me.Password.Text.Trim() <> formattedValue Then
                Me.DataSource.Parse(Me.Password.Text, BaseUserTable.Password)
            End If
        End If
    End Sub

    Public Overridable Sub GetPhone()
        Me.DataSource.Parse(Me.Phone.Text, BaseUserTable.Phone)
    End Sub

    Public Overridable Sub GetUserName0()
        Me.DataSource.Parse(Me.UserName0.Text, BaseUserTable.UserName0)
    End Sub

    ''' <summary>
    ''' The shared UserTable inner filter is cleared before the key is read. A missing or blank
    ''' "User" value, before or after Page.Decrypt, yields Nothing, which LoadData treats as a new
    ''' record.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        UserTable.Instance.InnerFilter = Nothing

        Dim recId As String
        Dim wc As WhereClause = New WhereClause()

        recId = Me.Page.Request.QueryString.Item("User")
        If recId Is Nothing OrElse recId.Trim() = "" Then
            Return Nothing
        End If

        recId = Me.Page.Decrypt(recId)
        If recId Is Nothing OrElse recId.Trim() = "" Then
            Return Nothing
        End If

        ' The decrypted key is kept in session under a fixed name for later requests.
        System.Web.HttpContext.Current.Session("QueryString in Add-User-Mobile") = recId

        ' An XML key is reduced to its UserId0 column value; any other text is compared to UserId0
        ' as it stands.
        If KeyValue.IsXmlKey(recId) Then
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
            wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseUserTable.UserId0))
        Else
            wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recId)
        End If

        Return wc
    End Function

    ''' <summary>
    ''' Returns a WhereClause with no conditions; none of the search arguments affect it.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        UserTable.Instance.InnerFilter = Nothing

        Dim appRelativeVirtualPath As String
        Dim wc As WhereClause = New WhereClause()

        appRelativeVirtualPath = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))

        Return wc
    End Function

    ''' <summary>
    ''' Same as the full overload with HTML left in place.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Adds at most one snippet of resultItem to resultList and returns True only when it was
    ''' added; index starts as the case-insensitive, current-culture position of prefixText, or -1
    ''' when absent.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim isAdded As Boolean
        Dim isFound As Boolean
        Dim itemToAdd As String = ""
        isFound = False
        isAdded = False

        ' In word-start mode with the prefix not at position 0, the prefix must follow a
        ' separator. For example, with separators " ", item "Senior Java Developer" and prefix
        ' "dev", the match is at 11, the space before "Developer", and isFound is set.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as pattern syntax; prefixText
            ' is escaped and matched literally.
            Dim separatorRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If separatorRegex.IsMatch(resultItem) Then
                index = separatorRegex.Match(resultItem).Index
                isFound = True
            End If
            ' When the separator match does not begin with a space, index moves back to the start
            ' of the run of non-whitespace before the separator.
            If index >= 0 AndAlso resultItem.Chars(index).ToString() <> " " Then
                Dim wordRegex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordRegex.IsMatch(resultItem) Then
                    index = wordRegex.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' The item is used when the prefix starts it, a word-start match was found, or the search
        ' mode allows matches anywhere.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' The snippet begins at the match; in anywhere mode index first moves back to the
            ' start of the word that contains the prefix.
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim wordStartRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordStartRegex.IsMatch(resultItem) Then
                    index = wordStartRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' If the rest of the item fits columnLength it is taken as is; otherwise, for
                ' example a 40-character item with index 5 and columnLength 20, whole words
                ' between positions 5 and 25 are taken going forward.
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
                ' CInt rounds half to even, so columnLength 15 gives 8 and 25 gives 12. With
                ' columnLength 20 (half 10), a 60-character item, index 30 and a 3-character
                ' prefix, the snippet is whole words around positions 20 to 40.
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    itemToAdd = resultItem
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < subStringBeginIndex Then
                    ' A match that reaches the last character, or lies within half a column of the
                    ' end, is shown through the last columnLength characters, working backward.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf index <= subStringBeginIndex Then
                    ' A match within the first half column is shown through the first columnLength
                    ' characters, working forward.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - subStringBeginIndex, index - subStringBeginIndex + columnLength, StringUtils.Direction.both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' The match is extended to the next whitespace after its end, or to the end of
                ' the item. The snippet is the text before that point. When that is longer than
                ' columnLength, the last columnLength characters are taken, working backward.
                Dim whitespaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' For "Java Developer Role", prefix "dev" and index 5, the prefix ends at 8, the
                ' next whitespace is at 14, and with columnLength 20 the snippet is "Java
                ' Developer".
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If whitespaceRegex.IsMatch(resultItem, endOfMatch) Then
                    index = whitespaceRegex.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                ' Keeps index within the item so the Substring below stays in range.
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' Whole-word trimming can cut the prefix off; such a snippet is dropped and False is
            ' returned with nothing added.
            Dim prefixIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If prefixIndex < 0 Then
                Return False
            End If

            ' Cuts the snippet at the first line break at or after the prefix.
            Dim newLineRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLineEnd As Integer = -1
            If newLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                newLineEnd = newLineRegex.Match(itemToAdd, prefixIndex).Index
            End If
            If newLineEnd > -1 Then
                itemToAdd = itemToAdd.Substring(0, newLineEnd)
            End If

            ' Searching right to left from the prefix finds the last line break before it; the
            ' text after that break is kept, so the snippet is the single line holding the prefix.
            ' The first cut is after prefixIndex, so prefixIndex still points at the prefix here.
            Dim newLineReverseRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newLineStart As Integer = -1
            If newLineReverseRegex.IsMatch(itemToAdd, prefixIndex) Then
                newLineStart = newLineReverseRegex.Match(itemToAdd, prefixIndex).Index
            End If
            If newLineStart > -1 Then
                itemToAdd = itemToAdd.Substring(newLineStart + newLineReverseRegex.Match(itemToAdd, prefixIndex).Length)
            End If

            ' Empty snippets and ones already in the list are skipped; ArrayList.Contains compares
            ' strings exactly, so snippets differing only in case are both added.
            If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                resultList.Add(itemToAdd)
                isAdded = True
            End If
        End If

        Return isAdded
    End Function

    ''' <summary>
    ''' Empty hook called by SaveData before the form values are parsed.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

    ''' <summary>
    ''' A record that was never stored has no key, so nothing is deleted; otherwise the XML key kept
    ''' in RecordUniqueId by DataBind selects the row.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BaseUserTable.DeleteRecord(pkValue)
    End Sub

    ''' <summary>
    ''' Reload and rebind happen only without a page error, so after a failed save the user's typed
    ''' values stay on the form. An exception is shown as a script alert, and EndTransaction runs in
    ''' every case through Finally.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.PreRender

        Try
            DbUtils.StartTransaction()

            Me.RegisterPostback()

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

    ''' <summary>
    ''' Both session overrides only defer to the base class, leaving a place for a derived control
    ''' to add its own handling.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores the values SaveViewState wrote; a missing or blank entry leaves the current value,
    ''' and IsNewRecord is read back from the "True" or "False" text of Boolean.ToString.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CStr(Me.ViewState("IsNewRecord"))
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim() <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If

        Dim myCheckSum As String = CStr(Me.ViewState("CheckSum"))
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim() <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' The entries are written before the base call because view state is captured there; values
    ''' set afterwards would not survive the postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    Public Overridable Sub SetCancelButton()
    End Sub

    ''' <summary>
    ''' A non-empty "target" request value means the page is open as a popup, so a startup script
    ''' closes it instead of redirecting. An exception sets ErrorOnPage, shows an alert and cancels
    ''' the redirect. RedirectBack is outside the Try, so its exceptions are not caught here.
    ''' </summary>
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True

        Try
            If Me.Page.Request("target") <> "" Then
                shouldRedirect = False
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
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

    ''' <summary>
    ''' The TextChanged handlers are empty hooks for derived controls.
    ''' </summary>
    Protected Overridable Sub Email_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub Firstname_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub Lastname_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub Password_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub UserName0_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

#End Region

#Region "Helper Properties"
    
    Public Overridable Property PreviousUIData() As Hashtable = New Hashtable()    

    ''' <summary>
    ''' Lives in view state so it survives postbacks; it holds the record key in the XML form that
    ''' KeyValue.XmlToKey reads.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseUserRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseUserRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view over the base class's stored record.
    ''' </summary>
    Public Property DataSource() As UserRecord
        Get
            Return CType(Me._DataSource, UserRecord)            
        End Get
        Set(ByVal value As UserRecord)
            Me._DataSource = value
        End Set
    End Property
    
    ''' <summary>
    ''' Round-tripped through view state by SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal Value As String)
            _checkSum = Value
        End Set
    End Property
    
    Private _checkSum As String

    'Number of total pages in a search result
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property

    Private _TotalPages As Integer

    'PageIndex for the current page
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property

    Private _PageIndex As Integer

    'Number of records in a page
    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property

    Private _PageSize As Integer

    'Total Number Of Records in the search
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            If (Me.PageSize > 0) Then
                TotalPages = CInt(Math.Ceiling(CDbl(value) / PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property

    Private _TotalRecords As Integer

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property

    Private _DisplayLastPage As Boolean

#End Region

#Region "Control Helper Properties"
        
    ''' <summary>
    ''' Each control accessor searches the control tree by ID on every call; it returns Nothing when
    ''' no control has that ID, and the cast fails if the found control has another type.
    ''' </summary>
    Public ReadOnly Property CancelButton() As ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
        End Get
    End Property

    Public ReadOnly Property Email() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Email"), TextBox)
        End Get
    End Property

    Public ReadOnly Property EmailLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "EmailLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Firstname() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Firstname"), TextBox)
        End Get
    End Property

    Public ReadOnly Property FirstnameLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Lastname() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Lastname"), TextBox)
        End Get
    End Property

    Public ReadOnly Property LastnameLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "LastnameLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Password() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Password"), TextBox)
        End Get
    End Property

    Public ReadOnly Property PasswordLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PasswordLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Phone() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Phone"), TextBox)
        End Get
    End Property

    Public ReadOnly Property PhoneLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Literal)
        End Get
    End Property

    Public ReadOnly Property Title() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "Title"), Literal)
        End Get
    End Property

    Public ReadOnly Property UserName0() As TextBox
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UserName0"), TextBox)
        End Get
    End Property

    Public ReadOnly Property UsernameLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UsernameLabel"), Literal)
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Both overloads hand the URL to the page's expression evaluator with this control as context.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String      
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' A failing GetRecord is ignored, so rec may be Nothing; that matters only when the URL
    ''' contains "{" placeholders.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

        Dim rec As UserRecord = Nothing

        Try
                  rec = Me.GetRecord

        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Exception leaving this here as this methods are auto-generated, however if you are going to call the EvaluateExpression
            ' from a blank/new record, then add a check on rec for nothing() before calling the Evaluate Expression. 
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

        Dim rec As UserRecord = Nothing

        Try
                rec = Me.GetRecord

        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Exception leaving this here as this methods are auto-generated, however if you are going to call the EvaluateExpression
            ' from a blank/new record, then add a check on rec for nothing() before calling the Evaluate Expression. 
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))

        End If

        ' Without session values, the call goes to the overload that takes an extra False.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If

    End Function

    ''' <summary>
    ''' This never returns Nothing; a blank record stands in when there is no data source and no kept RecordUniqueId.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRecord
        ' Prefers the record already in memory, then a fetch by the kept key; a fetched record is
        ' returned without being stored in DataSource.
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Return BaseUserTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Return New UserRecord()
    End Function

    ''' <summary>
    ''' Hides the base Page with the application page type; the cast throws when the control sits on
    ''' a page of another type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region
    
End Class

End Namespace
