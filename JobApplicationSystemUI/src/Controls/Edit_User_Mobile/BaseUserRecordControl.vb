' Loads one user record, shows its email, first name, last name, password, phone and user name in
' text boxes, and writes edited values back to the database. Control_PreRender drives display
' inside a database transaction: LoadData picks the record and DataBind fills the boxes through
' the Set methods. SaveData reloads the record, copies box text onto it through the Get methods,
' and saves only when a value changed. It then sets DataChanged and ResetData so the next
' PreRender reloads and rebinds. The record's XML key travels between postbacks in ViewState as
' RecordUniqueId, next to IsNewRecord and CheckSum, and Delete and GetRecord depend on it. The
' file also holds formula evaluation helpers, the type-ahead snippet builder FormatSuggestions,
' and redirect-URL expression expansion against the current record.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Imports BaseClasses.Data.BaseFilter
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Data.DataAccess

Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Controls.Edit_User_Mobile


'
' This is the baseclass for the user record user control that must be derrived from. 
'  Functions included here manage the loading, display and event handling for
' the fields.
'
Public class BaseUserRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' AddressOf binds this to whichever EvaluateFormula overload matches the delegate type. A
        ''' data source can therefore call back into this control's evaluation, which uses this
        ''' control as the calling control and its record as the default data source.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        Dim _PreviousUIData As New System.Collections.Hashtable

#Region " Control Event Handlers"
' Control Event handlers
' 1. Control_Init event performs basic control initializations.
' 2. Control_Load event attaches the event handlers of the controls.
' 3. Control_PreRender event loads and shows the data.
'   The user control has its own data saving/deleting operations
'   that are not initiated by the page.

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                       Handles MyBase.Init

        End Sub

        ''' <summary>
        ''' Runs on every request, so the Cancel click and the six TextChanged handlers are attached
        ''' each time. The TextChanged handlers are empty overridable hooks further down.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                       Handles MyBase.Load
            AddHandler Me.CancelButton.Click, New System.Web.UI.ImageClickEventHandler(AddressOf Me.CancelButton_Click)
            AddHandler Me.Email.TextChanged, AddressOf Me.Email_TextChanged
            AddHandler Me.Firstname.TextChanged, AddressOf Me.Firstname_TextChanged
            AddHandler Me.Lastname.TextChanged, AddressOf Me.Lastname_TextChanged
            AddHandler Me.Password.TextChanged, AddressOf Me.Password_TextChanged
            AddHandler Me.Phone.TextChanged, AddressOf Me.Phone_TextChanged
            AddHandler Me.UserName0.TextChanged, AddressOf Me.UserName0_TextChanged

        End Sub

#End Region

#Region "LoadData Methods"

        ''' <summary>
        ''' Chooses the record in one of three ways: by the key already kept in RecordUniqueId, by
        ''' the first record matching CreateWhereClause, or as a blank UserRecord when there is no
        ''' runnable filter. The panel is shown first and hidden again on the two paths that find
        ''' nothing to edit. SaveData reads that hidden panel as the signal to skip saving.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' retrieve the record id from the URL parameter
            Dim recId As String = Me.RecordUniqueId

            ' DataBind fills RecordUniqueId once an existing record is bound, so on later
            ' postbacks this branch re-reads the same record by its XML key instead of repeating
            ' the query-string lookup.
            If recId IsNot Nothing AndAlso _
                      recId.Trim <> "" Then
                Me.DataSource = UserTable.GetRecord(recId, True)
            Else
                ' there is no record id. 
                ' UI could be storing the record id a web control like Hidden Field.

                Dim whereClause As WhereClause = Me.CreateWhereClause()
                ' Found by id anywhere below this control; the code allows for its absence, so
                ' every visibility change is guarded.
                Dim UserRecordControlPanel As Panel = CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "UserRecordControlPanel"), Panel)
                If (Not UserRecordControlPanel Is Nothing) Then
                    UserRecordControlPanel.Visible = True
                End If
                ' A derived override of CreateWhereClause may return Nothing or switch RunQuery
                ' off. The blank record then gives DataBind a non-null source that shows column
                ' defaults.
                If (whereClause Is Nothing OrElse Not whereClause.RunQuery) Then
                    ' there is no filter,
                    ' do not show any thing.
                    Me.DataSource = New Business.UserRecord()
                    If (Not UserRecordControlPanel Is Nothing) Then
                        UserRecordControlPanel.Visible = False
                    End If
                    Exit Sub
                End If


                ' Only the first returned record is used, and the array is checked for zero length
                ' before it is indexed.
                Dim recList As Business.UserRecord() = UserTable.GetRecords(whereClause, Nothing, 0, 2)
                ' With no match, DataSource keeps whatever it held before and the panel is hidden,
                ' so nothing is shown for editing.
                If (recList.Length = 0) Then
                    ' there are no records, we need to display a message.
                    whereClause.RunQuery = False
                    If (Not UserRecordControlPanel Is Nothing) Then
                        UserRecordControlPanel.Visible = False
                    End If
                    Exit Sub
                End If

                ' The match is fetched again by its own id rendered as an XML key, the same form
                ' RecordUniqueId holds, so both branches load through the same GetRecord call.
                Me.DataSource = UserTable.GetRecord(recList(0).GetID.ToXmlString, True)
            End If


        End Sub


        ''' <summary>
        ''' Must run after LoadData. A Nothing DataSource ends the method right after the base
        ''' binding and the session-clearing hook, leaving every box untouched.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user control to the DataSource.
            ' Typically the DataSource is a Record, but for user controls, that
            ' display lists of records, the DataSource could be a table,
            ' View (List<Record>).

            ' The DataBind method calls the PopulateControl methods.
            ' These are responsible for setting the UI to the values
            ' contained within the record.

            ' Call the base class's method first.
            ' The base class handles the Visibility and Security. 
            MyBase.DataBind()

            ' Runs before the null check, so the session-clearing hook runs even when there is
            ' nothing to bind.
            Me.ClearControlsFromSession()


            If Me.DataSource Is Nothing _
                    Then
                ' No data source, return
                Exit Sub
            End If

            ' Each Set method shows the record's formatted column value, or the column's formatted
            ' default when the record does not have that column specified.
            Me.SetEmail()
            Me.SetEmailLabel()
            Me.SetFirstname()
            Me.SetFirstnameLabel()
            Me.SetLastname()
            Me.SetLastnameLabel()
            Me.SetPassword()
            Me.SetPasswordLabel()
            Me.SetPhone()
            Me.SetPhoneLabel()
            Me.SetUserName0()
            Me.SetUsernameLabel()
            Me.SetCancelButton()

            ' A record counts as existing only once IsCreated is true. Delete skips new records,
            ' and this flag is carried across postbacks by SaveViewState and LoadViewState.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If (Not Me.DataSource.GetID Is Nothing) Then
                    ' Storing the key here lets the next LoadData and GetRecord re-read this
                    ' record by id without needing the query string again.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

            Dim shouldResetControl As Boolean = False


        End Sub
#End Region

#Region "Set Data Source Methods"
        'The following methods set the UI controls with Data Object values.

        Public Overridable Sub SetEmail()

            ' The Specified flag separates an unset column from one holding a value. Unset columns
            ' fall back to the column default, formatted the same way, so a blank record still
            ' shows defaults.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailSpecified _
                     Then
                Dim fvalue As String = Me.DataSource.Format(UserTable.Email)
                Me.Email.Text = fvalue
            Else
                Me.Email.Text = UserTable.Email.Format(UserTable.Email.DefaultValue)
            End If
            AddHandler Me.Email.TextChanged, AddressOf Me.Email_TextChanged
        End Sub

        Public Overridable Sub SetFirstname()

            ' Same pattern as SetEmail, for the first name column.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.FirstnameSpecified _
                     Then
                Dim fvalue As String = Me.DataSource.Format(UserTable.Firstname)
                Me.Firstname.Text = fvalue
            Else
                Me.Firstname.Text = UserTable.Firstname.Format(UserTable.Firstname.DefaultValue)
            End If
            AddHandler Me.Firstname.TextChanged, AddressOf Me.Firstname_TextChanged
        End Sub

        Public Overridable Sub SetLastname()

            ' Same pattern as SetEmail, for the last name column.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.LastnameSpecified _
                     Then
                Dim fvalue As String = Me.DataSource.Format(UserTable.Lastname)
                Me.Lastname.Text = fvalue
            Else
                Me.Lastname.Text = UserTable.Lastname.Format(UserTable.Lastname.DefaultValue)
            End If
            AddHandler Me.Lastname.TextChanged, AddressOf Me.Lastname_TextChanged
        End Sub

        Public Overridable Sub SetPassword()

            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.PasswordSpecified _
                     Then
                ' The stored password is formatted into the box like any other column. GetPassword
                ' compares against this same formatted text to tell whether the user changed it.
                Dim fvalue As String = Me.DataSource.Format(UserTable.Password)
                Me.Password.Text = fvalue
            Else
                Me.Password.Text = UserTable.Password.Format(UserTable.Password.DefaultValue)
            End If
            AddHandler Me.Password.TextChanged, AddressOf Me.Password_TextChanged
        End Sub

        Public Overridable Sub SetPhone()

            ' Same pattern as SetEmail, for the phone column.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.PhoneSpecified _
                     Then
                Dim fvalue As String = Me.DataSource.Format(UserTable.Phone)
                Me.Phone.Text = fvalue
            Else
                Me.Phone.Text = UserTable.Phone.Format(UserTable.Phone.DefaultValue)
            End If
            AddHandler Me.Phone.TextChanged, AddressOf Me.Phone_TextChanged
        End Sub

        Public Overridable Sub SetUserName0()

            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.UserName0Specified _
                     Then
                ' Same pattern as SetEmail, for the user name column.
                Dim fvalue As String = Me.DataSource.Format(UserTable.UserName0)
                Me.UserName0.Text = fvalue
            Else
                Me.UserName0.Text = UserTable.UserName0.Format(UserTable.UserName0.DefaultValue)
            End If
            AddHandler Me.UserName0.TextChanged, AddressOf Me.UserName0_TextChanged
        End Sub

        ''' <summary>
        ''' The label setters are empty overridable hooks that DataBind calls after each field
        ''' setter, so a derived class can fill the Literal labels.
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

#Region "FormulaEvaluator functions"

        ''' <summary>
        ''' Core overload that every other EvaluateFormula overload forwards to. It clears the
        ''' evaluator's variables before copying in the caller's, so a reused evaluator keeps
        ''' nothing from an earlier call. It points the evaluator at the given record, or else at
        ''' this control's DataSource, and turns a Nothing result into an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then
                ' With no evaluator supplied, a fresh one is created for this call alone.
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()
            If (Not variables Is Nothing) Then
                Dim variablesEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While variablesEnumerator.MoveNext
                    e.Variables.Add(variablesEnumerator.Current.Key, variablesEnumerator.Current.Value)
                Loop
            End If
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = DirectCast(Me.DataSource, BaseRecord)
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim val As Object = e.Evaluate(formula)
            If (val Is Nothing) Then
                Return ""
            End If
            ' A format string is applied only when the formula does not format itself. Formula
            ' '=Salary' with a format goes through BaseFormulaUtilsGEN.Format, while a formula
            ' containing 'Format(' returns its own text through ToString. An empty formula with a
            ' format also takes the formatting path.
            If Not String.IsNullOrEmpty(format) Then
                If (String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0)) Then
                    Return BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If
            Return val.ToString

        End Function

        ''' <summary>
        ''' The shorter overloads below fill missing arguments with Nothing for the record, format
        ''' and variables, and True for includeDS. Except for one that takes an evaluator, they pass
        ''' Nothing as the evaluator so the core overload creates one.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

#End Region

#Region "SaveData Methods"

        ''' <summary>
        ''' Empty hook that Control_PreRender calls before any loading, so a derived class can
        ''' register controls for postback.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' Called by the page rather than by this control's own events. Because LoadData runs
        ''' first, the user's typed values are applied to a freshly read copy of the record, not to
        ''' whatever was bound earlier.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' The SaveData reloads the record,
            ' updates it by calling the 'GetUIData' method.
            ' The Record is then saved to the database.

            Me.LoadData()

            Dim UserRecordControlPanel As Panel = CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "UserRecordControlPanel"), Panel)

            ' A hidden panel means LoadData found no record to edit, so there is nothing to save.
            If IsNothing(UserRecordControlPanel) = False AndAlso UserRecordControlPanel.Visible = False Then
                ' Do Nothing
                Exit Sub
            End If

            If IsNothing(Me.DataSource) = True Then
                Exit Sub
            End If

            ' Validate is an empty hook here. An override that throws stops the save before
            ' GetUIData touches the record.
            Me.Validate()
            Me.GetUIData()
            ' Save is called only when the record reports a changed value, so a form whose parsed
            ' fields match the stored ones causes no database write.
            If DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            ' Both flags are set even when nothing was saved. Control_PreRender sees them and
            ' reloads and rebinds the record from the database on this request.
            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        ''' <summary>
        ''' Copies each text box back into the record through the column's Parse. Each call targets
        ''' a different column, so their order has no effect on the result.
        ''' </summary>
        Public Overridable Sub GetUIData() 

            Me.GetEmail()
            Me.GetFirstname()
            Me.GetLastname()
            Me.GetPassword()
            Me.GetPhone()
            Me.GetUserName0()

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
        ''' <summary>
        ''' An empty Password-mode box counts as unchanged, so the stored password is kept instead
        ''' of being blanked.
        ''' </summary>
        Public Overridable Sub GetPassword()

            If (Me.Password.TextMode = TextBoxMode.Password) AndAlso (Me.Password.Text.Trim = "") Then
                Return
            End If
            ' Text that matches the formatted current value after trimming is also skipped, so a
            ' box that still shows the existing password does not re-parse it.
            Dim formattedValue As String = Me.DataSource.Format(UserTable.Password)
            If (Me.Password.Text.Trim = formattedValue) Then
                Return
            End If
            Me.DataSource.Parse(Me.Password.Text, UserTable.Password)
        End Sub
        Public Overridable Sub GetPhone()

            Me.DataSource.Parse(Me.Phone.Text, UserTable.Phone)
        End Sub
        Public Overridable Sub GetUserName0()

            Me.DataSource.Parse(Me.UserName0.Text, UserTable.UserName0)
        End Sub

#End Region

#Region "Create Where Clause Methods"

        'The CreateWhereClause Methods are used by the LoadData Method to
        'retrieve the database record.
        '
        ' The CreateWhereClause() method creates a where clause that creates
        ' a where clause from sources other than SearchControls.
        ' Generally, in this method, you just create a default where clause that
        ' gives you the normal list of records that you would expect on page load.
        '
        Public Overridable Function CreateWhereClause() As WhereClause
            ' Builds the filter for the record named by the 'User' query-string parameter. It
            ' clears UserTable's shared InnerFilter, decrypts the parameter through the page, and
            ' throws a resource-based error naming the parameter when it is missing or blank.
            ' Control_PreRender turns that error into a script alert.
            Dim wc As WhereClause
            Dim isSearchTab As Boolean = False
            UserTable.Instance.InnerFilter = Nothing
            wc = New WhereClause()
            ' Get the value of the page parameter 'User'

            Dim User As String = Me.Page.Decrypt(Me.Page.Request.QueryString("User"))

            If (User Is Nothing) OrElse (User.Trim = "") Then
                Throw New Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "User"))
            Else

                ' Save the query string in the session.
                ' This is used to re-display the page when the user clicks the Back from the Edit page.
                System.Web.HttpContext.Current.Session("QueryString in Edit-User-Mobile") = User
                ' The value is either a serialized XML key, from which the UserId0 column value is
                ' taken, or a plain id used as is. Either way the clause tests UserId0 for
                ' equality.
                If KeyValue.IsXmlKey(User) Then
                    Dim pkVal As KeyValue = KeyValue.XmlToKey(User)
                    wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkVal.GetColumnValueString(UserTable.UserId0))
                Else
                    wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, User)
                End If


            End If


            Return wc
        End Function

        ''' <summary>
        ''' Search overload: it resets InnerFilter and returns an empty WhereClause whatever
        ''' arguments it receives.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            UserTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause
            Dim isSearchTab As Boolean = False
            Dim target As String
            target = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            Return wc
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Adds to resultList a display snippet of resultItem around prefixText, and returns True
        ''' only when a new, non-empty snippet was added. autoTypeAheadSearch picks the matching
        ''' rule and AutoTypeAheadDisplayFoundText picks which window, sized by columnLength, is
        ''' shown. All of these option strings are compared in lower case.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            Dim returnValue As String = ""
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If


            ' Culture-aware, case-insensitive position of the prefix: 0 means resultItem starts
            ' with it, and -1 means it does not occur at all.
            Dim found As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))


            Dim result As Boolean = False
            Dim isRegex As Boolean = False

            ' Under the word-start rule, a match not at position 0 must follow a word separator.
            ' AutoTypeAheadWordSeparators is used as a raw regex fragment before the escaped
            ' prefix. With separator pattern \s, prefix 'sm' and item 'Diane Smith', the match is
            ' the space at 5, so found becomes 5.
            If ([StringUtils].InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (found <> 0) Then
                Dim re As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If re.IsMatch(resultItem) Then
                    found = re.Match(resultItem).Index
                    isRegex = True
                End If
                ' This second pattern also runs when the first one failed and found is still the
                ' plain IndexOf position. If neither pattern matches, isRegex stays False and,
                ' since found is not 0, the item is rejected below. Prefix 'an' in 'Diane' gives
                ' found 2 and no separator match, so it is skipped.
                If found >= 0 AndAlso resultItem(found).ToString <> " " Then
                    re = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If re.IsMatch(resultItem) Then
                        found = re.Match(resultItem).Index
                        isRegex = True
                    End If
                End If
            End If

            ' An item is accepted when it starts with the prefix, when a word-start pattern
            ' matched, or when the anywhere rule is in force.
            If (found = 0) Or isRegex Or [StringUtils].InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                ' Beginning mode shows text from the start of the matched word; under the anywhere
                ' rule, found moves back over the non-space run before the prefix. For prefix
                ' 'an', item 'Diane Smith' and columnLength 20, the regex matches 'Dian' at 0. The
                ' 11 remaining characters fit, so the whole item is returned.
                If [StringUtils].InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim reBegin As Regex
                    reBegin = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If [StringUtils].InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso reBegin.IsMatch(resultItem) Then
                        found = reBegin.Match(resultItem).Index
                        isRegex = True
                    End If

                    If (Len(resultItem) - found) <= columnLength Then
                        If found = 0 Then
                            returnValue = resultItem
                        Else
                            returnValue = resultItem.Substring(found)
                        End If
                    Else
                        returnValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, found, found + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                ElseIf [StringUtils].InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Middle mode centres the window on the match. CType rounds the half width to
                    ' the nearest even integer, so columnLength 15 gives 8 and 10 gives 5. Items
                    ' no longer than columnLength are returned whole, and a match near the end
                    ' takes the last columnLength characters. A match within the first half width
                    ' takes the first columnLength characters.
                    Dim halfColumnLength As Integer = CType(columnLength / 2, Integer)
                    If Len(resultItem) <= columnLength Then
                        returnValue = resultItem
                    ElseIf (found + Len(prefixText) >= Len(resultItem) - 1) Or (Len(resultItem) - found) < halfColumnLength Then
                        returnValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                    Else
                        If found <= halfColumnLength Then
                            returnValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                        Else
                            returnValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, found - halfColumnLength, found - halfColumnLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                        End If
                    End If
                ElseIf [StringUtils].InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' End mode ends the snippet at the first whitespace after the matched prefix,
                    ' or at the end of the item. For prefix 'di' in 'Diane Smith' with found 0,
                    ' the prefix ends at 2 and the next space is at 5. The first 5 characters,
                    ' 'Diane', are returned when columnLength is at least 5.
                    Dim reEnd As Regex
                    reEnd = New Regex("\s", RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(found, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' endOfMatch is at least found + 1, so the whitespace search always starts
                    ' past the match start, even when the prefix is not found again from found.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), found + 1) Else endOfMatch = found + 1
                    If reEnd.IsMatch(resultItem, endOfMatch) Then
                        found = reEnd.Match(resultItem, endOfMatch).Index
                    Else
                        found = resultItem.Length
                    End If
                    If found > Len(resultItem) Then
                        found = Len(resultItem)
                    End If
                    If found <= columnLength Then
                        returnValue = resultItem.Substring(0, found)
                    Else
                        returnValue = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, found - columnLength, found, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If
                End If
                ' The cut window may no longer contain the prefix; such snippets are rejected with
                ' False.
                Dim indexResult As Integer = returnValue.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If indexResult < 0 Then
                    Return False
                End If

                ' The snippet is trimmed to the single line that holds the match. The first
                ' pattern finds the line break after the match and drops the rest. The
                ' right-to-left pattern searches back from the match for the break before it and
                ' drops everything up to and including that break. For 'Line one', a newline, then
                ' 'Smith road', with the match in the second line, 'Smith road' is kept.
                Dim lineBreakRE As Regex = New Regex("((\r\n)|\n)", RegexOptions.IgnoreCase)
                Dim indexLineBreakBefore As Integer = -1
                If lineBreakRE.IsMatch(returnValue, indexResult) Then
                    indexLineBreakBefore = lineBreakRE.Match(returnValue, indexResult).Index
                End If
                If indexLineBreakBefore > -1 Then
                    returnValue = returnValue.Substring(0, indexLineBreakBefore)
                End If

                Dim lineBreakREEndDelim As Regex = New Regex("((\r\n)|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim indexLineBreakAfter As Integer = -1
                If lineBreakREEndDelim.IsMatch(returnValue, indexResult) Then
                    indexLineBreakAfter = lineBreakREEndDelim.Match(returnValue, indexResult).Index
                End If
                If indexLineBreakAfter > -1 Then
                    returnValue = returnValue.Substring(indexLineBreakAfter + lineBreakREEndDelim.Match(returnValue, indexResult).Length)
                End If
                ' A snippet already in the list is not added again, so the same text produced by
                ' several rows appears once.
                If Not String.IsNullOrEmpty(returnValue) AndAlso Not resultList.Contains(returnValue) Then
                    resultList.Add(returnValue)
                    result = True
                End If
            End If

            Return result
        End Function

#End Region

#Region "Validate Method"
        ''' <summary>
        ''' Empty hook that SaveData calls before GetUIData copies the boxes into the record.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub
#End Region

#Region "Delete Methods"

        ''' <summary>
        ''' Deletes by the key DataBind stored in RecordUniqueId; a record that was never created is
        ''' skipped, since it has no stored key to delete by.
        ''' </summary>
        Public Overridable Sub Delete() 
            If Me.IsNewRecord Then
                Return
            End If
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            UserTable.DeleteRecord(pk)
        End Sub
#End Region


#Region "Control Overrides"
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
                       Handles MyBase.PreRender

            Try

                ' Loading and binding run inside one database transaction, and the Finally block
                ' ends it even when LoadData or DataBind throws.
                DbUtils.StartTransaction

                Me.RegisterPostback()

                ' Data is reloaded on a page refresh, or after SaveData set DataChanged or
                ' ResetData. It is never reloaded once an error is flagged on the page, so the
                ' posted values stay in the boxes.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load Data from the database
                    Me.LoadData()
                    ' Data Bind will call the PopulateControl methods to set the UI.
                    ' The DataBind method will also Bind Data to other List controls
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Errors, including the missing-parameter exception from CreateWhereClause, reach
                ' the user as a script alert instead of an error page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' You can put logic to verify if you need to save
            ' the control values and the kind of event
            ' that is occuring.
            ' For example,  if a button is clicked that takes the user to
            ' another page, you may want to save the control
            ' values in the session.

            

        End Sub

        ''' <summary>
        ''' Called at the start of DataBind; here it only defers to the base class.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' You can put logic to verify if you need to clear the controls 
            ' the kind of event
            ' that is occuring.
            ' Examine the event object or set some other page property
            ' to conditionally clear the controls.


        End Sub

        ''' <summary>
        ''' Restores the two values SaveViewState stores; missing or empty entries leave IsNewRecord
        ''' and CheckSum unchanged. IsNewRecord is stored as its ToString text, which Boolean.Parse
        ''' reads back.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim sIsNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If (Not sIsNewRecord Is Nothing) AndAlso _
                (sIsNewRecord.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(sIsNewRecord)
            End If
            Dim sCheckSum As String = CType(ViewState("CheckSum"), String)
            If (Not sCheckSum Is Nothing) AndAlso _
                 (sCheckSum.Trim() <> "") Then
                CheckSum = sCheckSum
            End If

        End Sub

        ''' <summary>
        ''' The values are written before the base call, so they are part of the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = CheckSum

            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "CancelButton Button Setting"
        Public Overridable Sub SetCancelButton()
        End Sub
        ''' <summary>
        ''' When the request carries a non-empty 'target' value, the control closes itself through a
        ''' client script instead of redirecting. Otherwise it tells the page to keep control values
        ''' in session and go back.
        ''' </summary>
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim isValid As Boolean = True

            ' This is a good place to put Client Navigation code
            ' you may have to set some thing in the Session before you navigate
            ' to another page.

            Dim sourceForm As String = ""
            Try
                If Not Me.Page.Request("target") = "" Then
                    ' We are in a review
                    isValid = False
                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "ClosePopup", "closePopupPage();", True)
                End If
            Catch ex As Exception
                isValid = False
                ' Flagging ErrorOnPage also stops Control_PreRender from reloading data on this
                ' request.
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try

            If isValid Then
                Me.Page.ShouldSaveControlsToSession = True
                ' Reached only when no popup close was scheduled and no exception occurred.
                Me.Page.RedirectBack()
            End If
        End Sub
#End Region

#Region "Event Handler Wrappers"

        ''' <summary>
        ''' Empty overridable hooks, wired in Control_Load and again in each Set method.
        ''' </summary>
        Protected Overridable Sub Email_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Firstname_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Lastname_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Password_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub
        Protected Overridable Sub UserName0_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub


#End Region

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                return _PreviousUIData
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                _PreviousUIData = value
            End Set
        End Property 


#Region "Helper Properties"

        ''' <summary>
        ''' Kept in ViewState, so the bound record's XML key survives postbacks. It is Nothing until
        ''' DataBind binds an existing record or a caller sets it.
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
        ''' Typed view over the base class's _DataSource; CType throws if that field holds an object
        ''' that is not a UserRecord.
        ''' </summary>
        Public Property DataSource() As UserRecord
            Get
                Return CType(Me._DataSource, UserRecord)
            End Get
            Set(ByVal value As UserRecord)
                Me._DataSource = value
            End Set
        End Property
        Private _checkSum As String
        ''' <summary>
        ''' Carried across postbacks by SaveViewState and LoadViewState; nothing in this class
        ''' computes it.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property


        ' This property represents the total number of pages.
        Private _TotalPages As Integer

        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property

        ' The current page index.
        Private _PageIndex As Integer

        Public Property PageIndex() As Integer
            Get

                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property

        ' This value should be set to the number of records
        ' that the pagenator should display in 1 page.
        Private _PageSize As Integer

        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property

        ' This property should be set to the total number of 
        ' records.
        Private _TotalRecords As Integer

        ''' <summary>
        ''' Setting this also recomputes TotalPages when PageSize is positive, so PageSize must be
        ''' set first. 25 records at PageSize 10 gives Ceiling(2.5) = 3 pages; with PageSize 0,
        ''' TotalPages keeps its old value.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If PageSize > 0 Then
                    TotalPages = CType(Math.Ceiling(value / PageSize), Integer)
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

#Region "Section for Trackers"
#End Region

#Region "Section for Grids on DetailForms"
#End Region


#Region "Section for Subpage Buttons"
#End Region


#Region "Controls"
        ''' <summary>
        ''' Each control property searches the control tree by id on every access rather than
        ''' caching the result.
        ''' </summary>
        Public ReadOnly Property CancelButton() As ImageButton
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "CancelButton"), ImageButton)
            End Get
        End Property
        Public ReadOnly Property Email() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Email"), TextBox)
            End Get
        End Property
        Public ReadOnly Property EmailLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "EmailLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property Firstname() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Firstname"), TextBox)
            End Get
        End Property
        Public ReadOnly Property FirstnameLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "FirstnameLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property Lastname() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Lastname"), TextBox)
            End Get
        End Property
        Public ReadOnly Property LastnameLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "LastnameLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property Password() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Password"), TextBox)
            End Get
        End Property
        Public ReadOnly Property PasswordLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "PasswordLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property Phone() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Phone"), TextBox)
            End Get
        End Property
        Public ReadOnly Property PhoneLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "PhoneLabel"), Literal)
            End Get
        End Property
        Public ReadOnly Property Title() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "Title"), Literal)
            End Get
        End Property
        Public ReadOnly Property UserName0() As TextBox
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "UserName0"), TextBox)
            End Get
        End Property
        Public ReadOnly Property UsernameLabel() As Literal
            Get
                Return CType([BaseClasses].[Utils].[MiscUtils].FindControlRecursively(Me, "UsernameLabel"), Literal)
            End Get
        End Property
#End Region

#Region "Links"


#End Region

#Region "Utility Functions"

#Region "EvaluateExpressions"

        ''' <summary>
        ''' Delegates to the page's expression evaluator and passes this control so its record can
        ''' supply values.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        ''' <summary>
        ''' Any failure to get the record is swallowed. The URL is still expanded, unless it
        ''' contains a '{' placeholder while no record is available, in which case a resource-based
        ''' error is thrown.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As Business.UserRecord = Nothing

            Try
                rec = Me.GetRecord
            Catch ex As Exception
            End Try

            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' this means that the EvaluateExpressions is being called in the page using the control
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))

            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function


        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As Business.UserRecord = Nothing

            Try
                rec = Me.GetRecord
            Catch ex As Exception
            End Try

            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' this means that the EvaluateExpressions is being called in the page using the control
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))

            End If
            ' includeSession True uses the same four-argument call as the overload above; False
            ' selects the five-argument overload with False.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)

        End Function

        ''' <summary>
        ''' Prefers the bound DataSource, then re-reads by RecordUniqueId, and throws a
        ''' resource-based error when neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As Business.UserRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return UserTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function
#End Region

        ''' <summary>
        ''' Shadows Control.Page so callers get the application page type; DirectCast throws
        ''' InvalidCastException if the control is hosted on any other page type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

    End Class
End Namespace
