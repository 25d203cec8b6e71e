#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System.Text.RegularExpressions

#End Region

Namespace Controls.Add_User

''' <summary>
''' Binds one user record to the Email, Firstname, Lastname, Password, Phone and UserName0 text
''' boxes and writes edits back to the user table. The record comes from RecordUniqueId when set,
''' otherwise from an encrypted "User" query-string key that CreateWhereClause turns into a filter
''' on UserTable.UserId0; with neither, LoadData binds a blank new record. When no page error is
''' flagged and the page is refreshed or SaveData has flagged a change, Control_PreRender reloads
''' and rebinds inside a database transaction. DataBind and SaveData both reach the page's
''' UserRoleTableControl, so the role list is reset and saved alongside the user. RecordUniqueId,
''' IsNewRecord and CheckSum are kept in view state across postbacks, and the class also holds
''' formula evaluation, type-ahead suggestion formatting and URL-expression helpers that work on the
''' current record.
''' </summary>
Public Class BaseUserRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to whichever EvaluateFormula overload matches the delegate's signature. This lets
        ''' data-layer code call back into this control's formula evaluation, with this control's
        ''' record as the default data source.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

		Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) Handles MyBase.Init
		End Sub

		''' <summary>
		''' Runs on every load, including postbacks, so each text box's TextChanged event reaches
		''' its overridable handler below. The Set methods also attach the same handlers when the
		''' record is bound.
		''' </summary>
		Protected Overridable Sub Control_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		
			AddHandler Me.Email.TextChanged, AddressOf Email_TextChanged
			AddHandler Me.Firstname.TextChanged, AddressOf Firstname_TextChanged
			AddHandler Me.Lastname.TextChanged, AddressOf Lastname_TextChanged
			AddHandler Me.Password.TextChanged, AddressOf Password_TextChanged
			AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
			AddHandler Me.UserName0.TextChanged, AddressOf UserName0_TextChanged

		End Sub

#End Region

#Region "Data Binding"

        ''' <summary>
        ''' Chooses the record in order of priority. A non-blank RecordUniqueId (an XML key) wins.
        ''' Next comes the query-string filter. Failing both, a new empty UserRecord is used, which
        ''' makes DataBind treat the form as a new entry.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = UserTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Dim recList() As UserRecord
            Dim wc As WhereClause = Me.CreateWhereClause()
            ' A Nothing clause means the query string had no usable key. A clause whose RunQuery
            ' is off is also not queried, so both cases bind a fresh record instead.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                Me.DataSource = New UserRecord()
                Return
            End If

            ' Passes 0 and 2 as the paging arguments, and only the first returned record is bound.
            recList = UserTable.GetRecords(wc, Nothing, 0, 2)
            If recList.Length = 0 Then
                ' No match found: the clause is marked as not to be run, and DataSource is left as
                ' it was.
                wc.RunQuery = False
                Return
            End If

            ' Binds a copy made by BaseRecord.Copy rather than the fetched array element itself.
            Me.DataSource = CType(BaseRecord.Copy(recList(0), False), UserRecord)
        End Sub

        ''' <summary>
        ''' Fills every field from DataSource, then works out whether the record is new. A record
        ''' not yet created in the database stays IsNewRecord = True, and Delete relies on this
        ''' flag. For a stored record, RecordUniqueId is refreshed from its ID so later loads and
        ''' deletes can find it again.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Cleared before binding, so values saved in session for the controls do not linger
            ' over freshly bound data.
            Me.ClearControlsFromSession()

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

            ' New until proven otherwise. IsCreated is what switches the control into edit mode.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            Dim recUserRoleTableControl As UserRoleTableControl
            ' This flag is never set to True here, so only a page refresh resets the role table.
            Dim shouldResetControl As Boolean = False
            ' The role table is found by its ID anywhere on the page, not only inside this
            ' control.
            recUserRoleTableControl = CType(MiscUtils.FindControlRecursively(Me.Page, "UserRoleTableControl"), UserRoleTableControl)
            If shouldResetControl OrElse Me.Page.IsPageRefresh Then
                recUserRoleTableControl.ResetControl()
            End If
            Me.Page.SetControl("UserRoleTableControl")
        End Sub

        ''' <summary>
        ''' A stored value is shown through the record's own Format. An unset field shows the
        ''' column's formatted DefaultValue instead, so a new record opens with defaults rather than
        ''' blanks. The five Set methods below follow the same pattern for their own columns.
        ''' </summary>
        Public Overridable Sub SetEmail()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Email)
                Me.Email.Text = formattedValue
            Else
                Me.Email.Text = UserTable.Email.Format(UserTable.Email.DefaultValue)
            End If
            AddHandler Me.Email.TextChanged, AddressOf Email_TextChanged
        End Sub

        Public Overridable Sub SetFirstname()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstnameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Firstname)
                Me.Firstname.Text = formattedValue
            Else
                Me.Firstname.Text = UserTable.Firstname.Format(UserTable.Firstname.DefaultValue)
            End If
            AddHandler Me.Firstname.TextChanged, AddressOf Firstname_TextChanged
        End Sub

        Public Overridable Sub SetLastname()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastnameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Lastname)
                Me.Lastname.Text = formattedValue
            Else
                Me.Lastname.Text = UserTable.Lastname.Format(UserTable.Lastname.DefaultValue)
            End If
            AddHandler Me.Lastname.TextChanged, AddressOf Lastname_TextChanged
        End Sub

        Public Overridable Sub SetPassword()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PasswordSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Password)
                Me.Password.Text = formattedValue
            Else
                Me.Password.Text = UserTable.Password.Format(UserTable.Password.DefaultValue)
            End If
            AddHandler Me.Password.TextChanged, AddressOf Password_TextChanged
        End Sub

        Public Overridable Sub SetPhone()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Phone)
                Me.Phone.Text = formattedValue
            Else
                Me.Phone.Text = UserTable.Phone.Format(UserTable.Phone.DefaultValue)
            End If
            AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged
        End Sub

        Public Overridable Sub SetUserName0()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UserName0Specified Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.UserName0)
                Me.UserName0.Text = formattedValue
            Else
                Me.UserName0.Text = UserTable.UserName0.Format(UserTable.UserName0.DefaultValue)
            End If
            AddHandler Me.UserName0.TextChanged, AddressOf UserName0_TextChanged
        End Sub

        ''' <summary>
        ''' The label setters and ResetControl are empty overridable hooks. DataBind calls the label
        ''' setters after each field setter, so a subclass can fill or relabel the Literal controls
        ''' there.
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

#End Region

#Region "Formula Evaluation"

        ''' <summary>
        ''' Loads the caller's variables into a cleared evaluator and points it at a data source,
        ''' using the given record or else this control's DataSource. It evaluates the formula and
        ''' turns the result into text. A Nothing result returns "". When a format is given, it is
        ''' applied only if the formula does not already call Format(. For example, formula "Salary"
        ''' with format "C" goes through BaseFormulaUtilsGEN.Format, but "Format(Salary, 'C')"
        ''' returns the evaluator's own string so the value is not formatted twice.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' The evaluator may be passed in and reused, so variables from an earlier call are
            ' removed before this call's ones are added.
            e.Variables.Clear()

            Dim resultObj As Object

            If Not variables Is Nothing Then
                Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            ' Gives the formula access to this control as its caller.
            e.CallingControl = Me

            resultObj = e.Evaluate(formula)
            If resultObj Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(resultObj, format)
                End If
            End If

            Return resultObj.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads below all end in the six-argument version. Missing data source,
        ''' format and variables pass as Nothing, a missing includeDS as True, and a missing
        ''' evaluator as Nothing so a new one is created.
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

#End Region

#Region "Saving Data"

        ''' <summary>
        ''' Empty hook, called at the start of every PreRender inside the transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Reloads the record before reading the form, so the typed values are parsed onto the
        ''' current database copy, not onto a stale object. Save runs only when Parse changed a
        ''' value. DataChanged and ResetData then make Control_PreRender reload and rebind, and the
        ''' user-role table is saved last on the same request.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()

            ' Overridable hook, empty here. A subclass override that throws stops the save before
            ' any value is parsed.
            Me.Validate()

            Me.GetUIData()

            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            Me.DataChanged = True
            Me.ResetData = True

            Dim recUserRoleTableControl As UserRoleTableControl = CType(MiscUtils.FindControlRecursively(Me.Page, "UserRoleTableControl"), UserRoleTableControl)
            recUserRoleTableControl.SaveData()
        End Sub

        ''' <summary>
        ''' Copies each text box into DataSource through the column's Parse. DataSource must already
        ''' be set, which SaveData ensures by calling LoadData first.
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
            Me.DataSource.Parse(Me.Email.Text, UserTable.Email)
        End Sub

        Public Overridable Sub GetFirstname()
            Me.DataSource.Parse(Me.Firstname.Text, UserTable.Firstname)
        End Sub

        Public Overridable Sub GetLastname()
            Me.DataSource.Parse(Me.Lastname.Text, UserTable.Lastname)
        End Sub

        Public Overridable Sub GetPassword()
            ' ASP.NET does not send a password box's text back to the browser, so a blank
            ' password-mode box means "keep the current password". The value is parsed only when
            ' the box is in another mode or holds text.
            If Me.Password.TextMode <> TextBoxMode.Password OrElse Me.Password.Text.Trim <> "" Then
                Dim formattedValue As String = Me.DataSource.Format(UserTable.Password)
                ' Text equal to the stored formatted value is skipped, so an unchanged password
                ' does not mark the record as changed.
                If Me.Password.Text.Trim <> formattedValue Then
                    Me.DataSource.Parse(Me.Password.Text, UserTable.Password)
                End If
            End If
        End Sub

        Public Overridable Sub GetPhone()
            Me.DataSource.Parse(Me.Phone.Text, UserTable.Phone)
        End Sub

        Public Overridable Sub GetUserName0()
            Me.DataSource.Parse(Me.UserName0.Text, UserTable.UserName0)
        End Sub

#End Region

#Region "Where Clauses and Suggestions"

        ''' <summary>
        ''' Builds the filter for LoadData from the "User" query-string parameter. A missing key, or
        ''' one that decrypts to blank, returns Nothing so a new record is shown. The decrypted key
        ''' is saved in session under "QueryString in Add-User".
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            ' The table's shared inner filter is cleared first, so a filter left by earlier code
            ' cannot narrow this lookup.
            UserTable.Instance.InnerFilter = Nothing

            Dim recId As String
            Dim wc As WhereClause = New WhereClause()

            recId = Me.Page.Request.QueryString.Item("User")
            If recId Is Nothing OrElse recId.Trim = "" Then
                Return Nothing
            End If

            recId = Me.Page.Decrypt(recId)
            If recId Is Nothing OrElse recId.Trim = "" Then
                Return Nothing
            End If

            HttpContext.Current.Session("QueryString in Add-User") = recId

            ' The key may be a serialized KeyValue or a raw ID. Either way only the UserId0 value
            ' is compared for equality.
            If KeyValue.IsXmlKey(recId) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
                wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(UserTable.UserId0))
            Else
                wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recId)
            End If

            Return wc
        End Function

        ''' <summary>
        ''' This overload clears the table's inner filter and returns a new WhereClause with no
        ''' conditions.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            UserTable.Instance.InnerFilter = Nothing

            Dim wc As WhereClause = New WhereClause()

            Return wc
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the chosen search mode, cuts a
        ''' display snippet of about columnLength characters, and adds it to resultList. Returns
        ''' True only when a new, non-empty snippet was added. Matching ignores case, using the
        ''' current culture.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Start position of the prefix in the item, or -1 if absent. Index 0 is a match for
            ' every mode.
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim isAdded As Boolean
            Dim isFound As Boolean
            Dim itemToAdd As String = ""
            isFound = False
            isAdded = False

            ' In word-start mode, a prefix not at position 0 must follow a word separator, and
            ' AutoTypeAheadWordSeparators is used as a regex fragment placed before the escaped
            ' prefix. With separators "\s", prefix "jo" and item "Mary Jones", "\sjo" matches at
            ' 4, so index becomes 4 and isFound is set.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
                Dim separatorRegex As Regex = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If separatorRegex.IsMatch(resultItem) Then
                    index = separatorRegex.Match(resultItem).Index
                    isFound = True
                End If
                ' When no separator match was found but the prefix sits inside a non-blank run,
                ' the search widens to the whole run of non-space characters ending in separator
                ' plus prefix.
                If index >= 0 AndAlso resultItem.Chars(index).ToString() <> " " Then
                    Dim wordRegex As Regex = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If wordRegex.IsMatch(resultItem) Then
                        index = wordRegex.Match(resultItem).Index
                        isFound = True
                    End If
                End If
            End If

            If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' Snippet starts at the match. In the "Mary Jones" example, index 4 with
                ' columnLength 20 gives 10 - 4 = 6 <= 20, so the snippet is Substring(4) = "
                ' Jones". Longer tails are cut forward to whole words.
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim wordStartRegex As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    ' Only in anywhere-in-string mode is the start moved back to the beginning of
                    ' the word that contains the prefix.
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordStartRegex.IsMatch(resultItem) Then
                        index = wordStartRegex.Match(resultItem).Index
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
                    ' CInt rounds halves to even, so columnLength 15 gives 8 and columnLength 5
                    ' gives 2.
                    Dim halfColumnLength As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        itemToAdd = resultItem
                    ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < halfColumnLength Then
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                    ElseIf index <= halfColumnLength Then
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - halfColumnLength, index - halfColumnLength + columnLength, StringUtils.Direction.both)
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim whitespaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' Finds where the matched prefix ends, at least one character past index, then
                    ' extends to the next whitespace or to the end of the string. For "Mary Jones
                    ' Smith" with "jo" at 5, the end is 7, the next space is at 10, and with
                    ' columnLength 20 the snippet is "Mary Jones".
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                    If whitespaceRegex.IsMatch(resultItem, endOfMatch) Then
                        index = whitespaceRegex.Match(resultItem, endOfMatch).Index
                    Else
                        index = resultItem.Length
                    End If
                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If
                    If index <= columnLength Then
                        itemToAdd = resultItem.Substring(0, index)
                    Else
                        itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                    End If
                End If

                ' A snippet cut so that it no longer contains the prefix is rejected.
                Dim prefixIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If prefixIndex < 0 Then
                    Return False
                End If

                ' Keeps only the line holding the prefix. Text after the next line break is cut
                ' here, and text up to and including the previous break is cut below.
                Dim nextNewLineRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim nextNewLine As Integer = -1
                If nextNewLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                    nextNewLine = nextNewLineRegex.Match(itemToAdd, prefixIndex).Index
                End If
                If nextNewLine > -1 Then
                    itemToAdd = itemToAdd.Substring(0, nextNewLine)
                End If

                Dim previousNewLineRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim previousNewLine As Integer = -1
                If previousNewLineRegex.IsMatch(itemToAdd, prefixIndex) Then
                    previousNewLine = previousNewLineRegex.Match(itemToAdd, prefixIndex).Index
                End If
                If previousNewLine > -1 Then
                    itemToAdd = itemToAdd.Substring(previousNewLine + previousNewLineRegex.Match(itemToAdd, prefixIndex).Length)
                End If

                ' Empty snippets and duplicates already in resultList are not added.
                If Not String.IsNullOrEmpty(itemToAdd) AndAlso Not resultList.Contains(itemToAdd) Then
                    resultList.Add(itemToAdd)
                    isAdded = True
                End If
            End If

            Return isAdded
        End Function

#End Region

#Region "Validation, Deletion and Rendering"

        ''' <summary>
        ''' Empty hook called by SaveData before the form values are parsed.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A record never stored has nothing to delete. Otherwise RecordUniqueId must hold the XML
        ''' key that DataBind stored.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            UserTable.DeleteRecord(pkValue)
        End Sub

        ''' <summary>
        ''' All loading in this phase shares one transaction. Any exception is shown as a JavaScript
        ''' alert instead of failing the page, and EndTransaction runs in every case. The record is
        ''' reloaded and rebound only when no error is flagged on the page and there was a refresh,
        ''' a save or a reset request.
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
        ''' Restores the new-record flag, stored as "True" or "False" text, and the checksum. Blank
        ''' or missing entries leave the current values unchanged.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim newRecordState As String = CType(ViewState("IsNewRecord"), String)
            If Not newRecordState Is Nothing AndAlso newRecordState.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(newRecordState)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        ''' <summary>
        ''' Values are written into ViewState before the base call so that they are part of the
        ''' state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        ''' <summary>
        ''' Empty overridable handlers for the TextChanged events wired in Control_Load and the Set
        ''' methods.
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

        ''' <summary>
        ''' Starts as an empty Hashtable, not Nothing.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable

		''' <summary>
		''' Kept in view state so the record key survives postbacks. DataBind sets it from the
		''' record ID, and LoadData, GetRecord and Delete read it.
		''' </summary>
		Public Property RecordUniqueId() As String
			Get
				Return CType(ViewState("BaseUserRecordControl_Rec"), String)
			End Get
			Set(ByVal value As String)
				ViewState("BaseUserRecordControl_Rec") = value
			End Set
		End Property


		''' <summary>
		''' Hides the base DataSource with a typed view of the same underlying field. Assigning a
		''' record that is not a UserRecord to the base field makes the getter's cast fail.
		''' </summary>
		Public Shadows Property DataSource() As UserRecord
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
        ''' Setting the total also recomputes TotalPages, rounding up, but only when PageSize is
        ''' already positive. 45 records with PageSize 10 gives 5 pages, while PageSize 0 leaves
        ''' TotalPages unchanged. Set PageSize before TotalRecords.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CType(Math.Ceiling((CType(value, Double) / CType(Me.PageSize, Double))), Integer)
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

		' Controls
		
		Public ReadOnly Property Email() As System.Web.UI.WebControls.TextBox
			Get
				' Each field and label property searches this control's tree by ID on every
				' access. A missing ID gives Nothing, and a control of another type fails the
				' cast.
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Email"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property EmailLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailLabel"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property Firstname() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Firstname"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property FirstnameLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property Lastname() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Lastname"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property LastnameLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastnameLabel"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property Password() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property PasswordLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property Phone() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
			End Get
		End Property
		
		Public ReadOnly Property UserName0() As System.Web.UI.WebControls.TextBox
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserName0"), TextBox)
			End Get
		End Property
		
		Public ReadOnly Property UsernameLabel() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UsernameLabel"), Literal)
			End Get
		End Property
		

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Lets the page expand the URL's expressions with this control as context.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
			Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		
		Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
			Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
		End Function
		
		''' <summary>
		''' Expands {…} expressions in the URL against this control's record. An error from
		''' GetRecord is swallowed, so a URL without braces still resolves. With braces and no
		''' record, a localized "data source not initialized" error is thrown instead.
		''' </summary>
		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
			Dim rec As UserRecord = Nothing
			
			Try
				rec = Me.GetRecord()
			Catch ex as System.Exception
				' Do not throw an exception if GetRecord has thrown an exception.
				' Any expressions that cannot be evaluated will evaluate to empty string. 
			End Try
			
			If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Expression {0} in the URL is unable to be evaluated.  Either the control is implemented using a data source control that is not a subclass of BaseDataSource, or the record could not be found for the control.
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			
			Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
		End Function
		
		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
			Dim rec As UserRecord = Nothing
			
			Try
				rec = Me.GetRecord()
			Catch ex as System.Exception
				' Do not throw an exception if GetRecord has thrown an exception.
				' Any expressions that cannot be evaluated will evaluate to empty string. 
			End Try
			
			If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Expression {0} in the URL is unable to be evaluated.  Either the control is implemented using a data source control that is not a subclass of BaseDataSource, or the record could not be found for the control.
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			
			' When session values are excluded, the overload with an extra False argument is
			' called instead.
			If includeSession Then
				Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
			Else
				Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
			End If
		
        End Function
        
        ''' <summary>
        ''' Prefers the bound DataSource, then a fresh load by RecordUniqueId. With neither, it
        ''' returns a new empty UserRecord.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRecord
            If (Not Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Return UserTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Return New UserRecord()
        End Function
		
		''' <summary>
		''' Narrows the base Page to BaseApplicationPage so this control can use its Decrypt,
		''' ErrorOnPage, IsPageRefresh and resource lookups.
		''' </summary>
		Public ReadOnly Property Page() As BaseApplicationPage
		      Get
		          Return CType(MyBase.Page, BaseApplicationPage)
		      End Get
		End Property

#End Region
		
End Class

End Namespace
