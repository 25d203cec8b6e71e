#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_User_Mobile

''' <summary>
''' Record panel for one user on the mobile show page: it binds the user's fields as HTML-encoded
''' literals and handles edit, delete and back.
''' </summary>
Public Class BaseUserRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl


  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
  End Sub

  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The confirm dialog runs in the browser before postback; choosing Cancel returns false and
    ' the server handler never runs.
    Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

    AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
    AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
    AddHandler Me.EditButton.Click, AddressOf EditButton_Click
  End Sub

        
  Public Overridable Sub LoadData()
    ' Load the data from the database into DataSource
              Dim whereClause As WhereClause
      Dim wcPanel As Panel
      Dim wcTempRecords() As UserRecord

    If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
      ' A known record id wins over the query string; no where clause is built in that case.
      DataSource = BaseUserTable.GetRecord(RecordUniqueId, True)
      Return
    End If

    whereClause = CreateWhereClause()
    ' Get a reference to the panel control. If not null the set it to Visible
    wcPanel = CType(MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), Panel)
    If Not wcPanel Is Nothing Then
      wcPanel.Visible = True
    End If

    ' If there is no whereClause, then just create a blank record 
    If whereClause Is Nothing OrElse whereClause.RunQuery = False Then
      ' With no query to run, an empty UserRecord is bound and the panel is hidden, so the Set
      ' methods fall back to column defaults.
      DataSource = New UserRecord()
      If Not wcPanel Is Nothing Then
        wcPanel.Visible = False
      End If
      Return
    End If

    ' Get the array of database records that satisfy the where clause.
      wcTempRecords = BaseUserTable.GetRecords(whereClause, Nothing, 0, 2)

      ' If nothing was returned by the query (meaning no record matches the where 
      ' clause), then hide the panel. 
      If wcTempRecords.Length = 0 Then
      whereClause.RunQuery = False
      If Not wcPanel Is Nothing Then
        wcPanel.Visible = False
      End If
      Return
    End If
      ' If one or more records were returned by the query (meaning at least one 
      ' record matches the where clause), then pick the first record.
            ' Pick the first record
      DataSource= BaseUserTable.GetRecord(wcTempRecords(0).GetID.ToXmlString(), True)

  End Sub

  
  ' Databind
  ' ----------------------------------------------------
  ' This functions sets the values of the data-bound
  ' controls in this composite control
  ' ----------------------------------------------------
  Public Overrides Sub DataBind()
    MyBase.DataBind()
    ' Session state for this control is cleared before every bind, even when there is no
    ' DataSource.
    ClearControlsFromSession()
    If Me.DataSource Is Nothing Then Return

    SetEmail()
    SetEmailLabel()
    SetFirstname()
    SetFirstnameLabel()
    SetLastname()
    SetLastnameLabel()
    SetPhone()
    SetPhoneLabel()
    SetUserName0()
    SetUsernameLabel()

    SetCancelButton()
    SetDeleteButton()
    SetEditButton()


    ' IsNewRecord is set after the field setters have run. A record that exists in the table
    ' copies its key into RecordUniqueId, so later postbacks reload and delete by that key through
    ' ViewState.
    IsNewRecord = True
    If Me.DataSource.IsCreated Then
      IsNewRecord = False
      If Not (Me.DataSource.GetID() Is Nothing) Then
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If

    Dim bEnableFormatFar As Boolean = False
    Dim UserRoleTableControlObj as UserRoleTableControl = Ctype(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
        
    ' bEnableFormatFar is always False here, so the role table is reset only on a page refresh.
    If (bEnableFormatFar OrElse Page.IsPageRefresh) Then
      
      ' Use a flag variable here.. that is
      ' call ResetControl() here.. (Set flag=false)
      ' later in the databind.. set it to true

      UserRoleTableControlObj.ResetControl()

    End If


    ' Runs on every bind that has a DataSource, after the record fields are set.
    Page.SetControl("UserRoleTableControl")
        

  End Sub


  
  
  Public Overridable Sub SetEmail()
    ' Set the literal string
    ' If the value is not defaulted in the table, then check the field value, else 
    ' use the Picture field's format DefaultValue.
    If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.EmailSpecified Then
      Dim temp As String
      temp = Me.DataSource.Format(BaseUserTable.Email)
      temp = HttpUtility.HtmlEncode(temp)
      If Not IsNothing(temp) Then
        If temp.IndexOf("<") < 0 OrElse temp.IndexOf(">") < 0 Then

          ' After HtmlEncode the text holds no raw angle brackets, so this test always passes and
          ' the break pass always runs. The pattern matches, in order, HTML comments, tags,
          ' entities, or any run of 11 characters with no space, ampersand or angle bracket, and
          ' appends a <wbr/> after each match so long values can wrap on a narrow screen. Example:
          ' "abcdefghijklmnop" becomes "abcdefghijk<wbr/>lmnop"; "&amp;" is kept whole and becomes
          ' "&amp;<wbr/>".
          temp = System.Text.RegularExpressions.Regex.Replace(temp, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")

        End If
      End If
      Me.Email.Text = temp
    Else
      Me.Email.Text = BaseUserTable.Email.Format(BaseUserTable.Email.DefaultValue)
    End If
    ' Set the text if the value is still not defined.
    If Me.Email.Text Is Nothing OrElse Me.Email.Text.Trim() = "" Then
      ' Blank or whitespace-only output is replaced with a non-breaking space entity, so the
      ' literal never renders empty.
      Me.Email.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub SetFirstname()
    ' Set the literal string
    ' If the value is not defaulted in the table, then check the field value, else 
    ' use the Picture field's format DefaultValue.
    If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.FirstnameSpecified Then
      Dim temp As String
      temp = Me.DataSource.Format(BaseUserTable.Firstname)
      temp = HttpUtility.HtmlEncode(temp)
      If Not IsNothing(temp) Then
        If temp.IndexOf("<") < 0 OrElse temp.IndexOf(">") < 0 Then

          temp = System.Text.RegularExpressions.Regex.Replace(temp, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")

        End If
      End If
      Me.Firstname.Text = temp
    Else
      Me.Firstname.Text = BaseUserTable.Firstname.Format(BaseUserTable.Firstname.DefaultValue)
    End If
    ' Set the text if the value is still not defined.
    If Me.Firstname.Text Is Nothing OrElse Me.Firstname.Text.Trim() = "" Then
      Me.Firstname.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub SetLastname()
    ' Set the literal string
    ' If the value is not defaulted in the table, then check the field value, else 
    ' use the Picture field's format DefaultValue.
    If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.LastnameSpecified Then
      Dim temp As String
      temp = Me.DataSource.Format(BaseUserTable.Lastname)
      temp = HttpUtility.HtmlEncode(temp)
      If Not IsNothing(temp) Then
        If temp.IndexOf("<") < 0 OrElse temp.IndexOf(">") < 0 Then

          temp = System.Text.RegularExpressions.Regex.Replace(temp, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")

        End If
      End If
      Me.Lastname.Text = temp
    Else
      Me.Lastname.Text = BaseUserTable.Lastname.Format(BaseUserTable.Lastname.DefaultValue)
    End If
    ' Set the text if the value is still not defined.
    If Me.Lastname.Text Is Nothing OrElse Me.Lastname.Text.Trim() = "" Then
      Me.Lastname.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub SetPhone()
    ' Set the literal string
    ' If the value is not defaulted in the table, then check the field value, else 
    ' use the Picture field's format DefaultValue.
    If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PhoneSpecified Then
      Dim temp As String
      temp = Me.DataSource.Format(BaseUserTable.Phone)
      temp = HttpUtility.HtmlEncode(temp)
      If Not IsNothing(temp) Then
        If temp.IndexOf("<") < 0 OrElse temp.IndexOf(">") < 0 Then

          temp = System.Text.RegularExpressions.Regex.Replace(temp, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")

        End If
      End If
      Me.Phone.Text = temp
    Else
      Me.Phone.Text = BaseUserTable.Phone.Format(BaseUserTable.Phone.DefaultValue)
    End If
    ' Set the text if the value is still not defined.
    If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim() = "" Then
      Me.Phone.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub SetUserName0()
    ' Set the literal string
    ' If the value is not defaulted in the table, then check the field value, else 
    ' use the Picture field's format DefaultValue.
    If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.UserName0Specified Then
      Dim temp As String
      temp = Me.DataSource.Format(BaseUserTable.UserName0)
      temp = HttpUtility.HtmlEncode(temp)
      If Not IsNothing(temp) Then
        If temp.IndexOf("<") < 0 OrElse temp.IndexOf(">") < 0 Then

          temp = System.Text.RegularExpressions.Regex.Replace(temp, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")

        End If
      End If
      Me.UserName0.Text = temp
    Else
      Me.UserName0.Text = BaseUserTable.UserName0.Format(BaseUserTable.UserName0.DefaultValue)
    End If
    ' Set the text if the value is still not defined.
    If Me.UserName0.Text Is Nothing OrElse Me.UserName0.Text.Trim() = "" Then
      Me.UserName0.Text = "&nbsp;"
    End If
  End Sub

  Public Overridable Sub SetEmailLabel()
  End Sub
  
  Public Overridable Sub SetFirstnameLabel()
  End Sub
  
  Public Overridable Sub SetLastnameLabel()
  End Sub
  
  Public Overridable Sub SetPhoneLabel()
  End Sub
  
  Public Overridable Sub SetUsernameLabel()
  End Sub
  
  

    Public Overridable Sub ResetControl()
    End Sub

  ' Return formatted text for each user record.  User developers can add to this 
  ' formula in the ASPX layout for personalization.
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

  
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                       ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                       ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' Variables are cleared first so an evaluator passed in again keeps nothing from an
        ' earlier call.
        e.Variables.Clear()
        If (variables IsNot Nothing) Then
            Dim enum1 As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            Do While (enum1.MoveNext())
                e.Variables.Add(enum1.Current.Key, enum1.Current.Value)
            Loop
        End If
        ' With no record given, formulas read this control's own record.
        If (dataSourceForEvaluate Is Nothing) Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim res As Object = e.Evaluate(formula)
        ' A formula that yields Nothing produces an empty string, never Nothing.
        If (res Is Nothing) Then
            Return ""
        End If
        ' The format string is applied only when the formula does not call Format( itself, so a
        ' value is never formatted twice.
        If (Not String.IsNullOrEmpty(format)) Then
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(res, format)
            End If
        End If
        Return res.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                        ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                ByVal includeDS As Boolean) As String
        ' Overloads below fill the missing arguments with Nothing, and includeDS with True unless
        ' given.
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                        ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                        ByVal format As String) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                        ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function


    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
     


  Private _PreviousUIData As New System.Collections.Hashtable()
  Public Overridable Property PreviousUIData() As System.Collections.Hashtable
    Get
      Return _PreviousUIData
    End Get
    Set(ByVal value As System.Collections.Hashtable)
      _PreviousUIData = value
    End Set
  End Property


    Public Overridable Sub RegisterPostback()
    End Sub

  ' Save Changes To Database 
  ' ----------------------------------------------------
  ' This function will save any changes made 
  ' to the database.
  Public Overridable Sub SaveData()
    ' It is possible that this is a new record being inserted in user record control 
    ' (which is embedded in the Show- page) because another record was being inserted through
    ' a tab/grid/record control insert link. This can happen if the TRC is refreshed after
    ' the inserted record is saved (on the Add- page), but before "ShowDetailTables" is
    ' called... In such a case, DataSource will be null because DataSource gets loaded based
    ' on a query string parameter. This condition is detected below.
    LoadData()
    Dim wcPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), Panel)
    ' A hidden panel means no record matched, so nothing is validated or saved.
    If Not IsNothing(wcPanel) AndAlso Not wcPanel.Visible Then Return
    If (IsNothing(DataSource)) Then Return

        Validate()
        GetUIData()
        ' The record is written only when a value changed; DataChanged and ResetData are set
        ' either way so PreRender reloads and rebinds.
        If (DataSource.IsAnyValueChanged) Then
            DataSource.Save()
        End If

        DataChanged = True
        ResetData = True
    
    Dim UserRoleTableControl As UserRoleTableControl = CType(MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
    ' The role table is saved after the user record, inside the same request.
    UserRoleTableControl.SaveData()
            
  End Sub

  ' Get UI Data
  ' ----------------------------------------------------
  ' This function reads all the data from the
  ' UI controls and populates the active record
  ' in memory.
  ' ----------------------------------------------------
  Public Overridable Sub GetUIData()
    ' The field getters below are empty in this class; subclasses fill them to copy UI values into
    ' the record.
    Me.GetEmail()
    Me.GetFirstname()
    Me.GetLastname()
    Me.GetPhone()
    Me.GetUserName0()
  End Sub

  
  Public Overridable Sub GetEmail()
  End Sub
  Public Overridable Sub GetFirstname()
  End Sub
  Public Overridable Sub GetLastname()
  End Sub
  Public Overridable Sub GetPhone()
  End Sub
  Public Overridable Sub GetUserName0()
  End Sub


  ' Create Where Clause
  ' ----------------------------------------------------
  ' This function returns an object of the 
  ' WhereClause class with appropriate search criteria
  ' specified
  ' ----------------------------------------------------
    Public Overridable Function CreateWhereClause() As WhereClause

    Dim isParamMissing As Boolean = False
    Dim isSearch As Boolean = False

    ' Clearing the table's inner filter stops an earlier filter from being combined with this one.
    UserTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()

            ' The User query-string value is decrypted first; a missing or blank value stops the
            ' page with the UrlParamMissing message, with {URL} replaced by the parameter name.
            Dim firstQuery As String = Me.Page.Decrypt(Me.Page.Request.QueryString("User"))
            If firstQuery Is Nothing OrElse firstQuery.Trim = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "User"))
            End If

            ' save the value in Session for later usage: for example GridLoadLocation=Session in Normal list page
            Web.HttpContext.Current.Session("QueryString in Show-User-Mobile") = firstQuery
            Dim UserId0 As System.String
            ' The key may arrive as an XML key or as the raw id; both give the same equality test
            ' on UserId0.
            If (KeyValue.IsXmlKey(firstQuery)) Then
                Dim UserId0_def As KeyValue = KeyValue.XmlToKey(firstQuery)
                wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, UserId0_def.GetColumnValueString(BaseUserTable.UserId0))
            Else
                UserId0 = firstQuery
                wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, UserId0)
            End If
            
    Return wc
  End Function

    ''' <summary>
    ''' Search overload: it clears the inner filter and returns a where clause with no conditions.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

        UserTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim searchText_lcase As String
        ' CUSTOMIZE Search FOR EACH COLUMN:
        ' ==================================================
        'Begin Column Comparison:
        ' Any search comparison to a table column named 'xyz' will go in this section
        '
        ' For Date columns, when searching for an exact date (not a date range), you may 
        ' want to consider changing the Like comparison to an EqualsTo comparison.

        'End Column Comparison


        ' BEGIN DEVELOPER-DEFINED SEARCH 
        ' (leave the next line intact for the code generator)
        ' END DEVELOPER-DEFINED SEARCH 
        ' ==================================================

        ' Replace the call to addCalendarBetweenDatesClause(...) with calls to 
        ' addBetweenDatesClause(...) for other columns of Calendar Popup type.


    Dim terms() As String
    Dim isFound As Boolean = False
    Dim isSearch As Boolean = False
    Dim strName As String = ""

            Dim appPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
            Return wc
  End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                        ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function


    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                                         ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        Dim SuggestionString As String = ""
        Dim needleValuePos, nS, nE As Integer
        Dim beginningWordsearch, found As Boolean
        Dim lenSearchString As Integer
        Dim regex As System.Text.RegularExpressions.Regex = Nothing
        Dim regex1 As System.Text.RegularExpressions.Regex = Nothing
        beginningWordsearch = False
        found = False
        ' With stripHTML both strings are reduced to plain text before matching, so markup cannot
        ' split or hide a match.
        If stripHTML = True Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' Case-insensitive position of the prefix under the current culture; -1 when absent, 0
        ' when the item starts with it.
        needleValuePos = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And needleValuePos <> 0 Then
            regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If regex.IsMatch(resultItem) Then
                needleValuePos = regex.Match(resultItem).Index
                beginningWordsearch = True
            End If
            If needleValuePos >= 0 AndAlso resultItem(needleValuePos).ToString <> " " Then
                regex1 = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regex1.IsMatch(resultItem) Then
                    needleValuePos = regex1.Match(resultItem).Index
                    beginningWordsearch = True
                End If
            End If
        End If

        ' Items are formatted only when they start with the prefix, matched at a word start, or
        ' the mode allows a match anywhere; otherwise nothing is added and False is returned.
        If needleValuePos = 0 Or beginningWordsearch = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

            '2nd argument gets set in specific cases below.  It centers the string less than
            ' the length of the search if the space before or after the search term is 
            ' less than 1/2 length.
            'Find word boundaries or use columnLength to make sure we won't display characters
            ' before the beginning of the string or after the end of it
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim regex2 As System.Text.RegularExpressions.Regex
                regex2 = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex2.IsMatch(resultItem) Then
                    needleValuePos = regex2.Match(resultItem).Index
                    beginningWordsearch = True
                End If
                ' If everything from the match to the end fits in columnLength, show it all;
                ' otherwise cut a window of columnLength characters starting at the match,
                ' extended forward to whole words. Example: length 50, match at 10, columnLength
                ' 20 asks for positions 10 to 30.
                If Len(resultItem) - needleValuePos <= columnLength Then
                    If needleValuePos = 0 Then
                        SuggestionString = resultItem
                    Else
                        SuggestionString = resultItem.Substring((needleValuePos))
                    End If
                Else
                    ' Determine the substring to display
                    SuggestionString = StringUtils.GetSubstringWithWholeWords(resultItem, needleValuePos, needleValuePos + columnLength, StringUtils.Direction.forward)
                End If

            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                Dim displayLength As Integer
                ' CInt rounds half to even: a columnLength of 25 gives 12, 15 gives 8. The match
                ' is centred in a window of columnLength characters starting displayLength before
                ' it.
                displayLength = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    SuggestionString = resultItem
                ElseIf needleValuePos + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - needleValuePos < displayLength Then
                    'if search string is at the end of or after the end of the string
                    ' put it at end of txt
                    SuggestionString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                ElseIf needleValuePos <= displayLength Then
                    ' if the needle is less than a 1/2 length from the beginning put
                    ' in at beginning of txt
                    SuggestionString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                Else
                    ' otherwise put it in the middle of txt
                    SuggestionString = StringUtils.GetSubstringWithWholeWords(resultItem, needleValuePos - displayLength, needleValuePos - displayLength + columnLength, StringUtils.Direction.both)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim regex2 As System.Text.RegularExpressions.Regex
                regex2 = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' The end point moves to the first whitespace after the matched text, or to the end
                ' of the text if there is none, so the shown text ends on a whole word.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(needleValuePos, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), needleValuePos + 1) Else endOfMatch = needleValuePos + 1
                If regex2.IsMatch(resultItem, endOfMatch) Then
                    needleValuePos = regex2.Match(resultItem, endOfMatch).Index
                Else
                    needleValuePos = resultItem.Length()
                End If
                If needleValuePos > Len(resultItem) Then
                    needleValuePos = Len(resultItem)
                End If
                ' When the end point is within columnLength of the start, the text is shown from
                ' its beginning; otherwise only the columnLength characters before the end point,
                ' cut backward to whole words.
                If needleValuePos <= columnLength Then
                    SuggestionString = resultItem.Substring(0, needleValuePos)
                Else
                    ' Determine the substring to display
                    SuggestionString = StringUtils.GetSubstringWithWholeWords(resultItem, needleValuePos - columnLength, needleValuePos, StringUtils.Direction.backward)
                End If
            End If

            'Will the string contain a newline?
            nS = -1
            ' This is the position of the match inside the chosen window, not a length. Both
            ' newline searches start from it.
            lenSearchString = SuggestionString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If lenSearchString < 0 Then ' Should never happen, but check anyway
                Return False
            End If
            Dim regex2s As System.Text.RegularExpressions.Regex
            regex2s = New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Cut at the first line break after the match, so only the matched line is shown.
            If regex2s.IsMatch(SuggestionString, lenSearchString) Then nS = regex2s.Match(SuggestionString, lenSearchString).Index

            'If the string contains a newline, then only display the part of the string before it
            If nS > -1 Then
                SuggestionString = SuggestionString.Substring(0, nS)
            End If

            'Now, search backwards from the search string looking for a newline.
            nE = -1
            Dim regex2e As System.Text.RegularExpressions.Regex

            regex2e = New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            ' The right-to-left search finds the last line break before the match; text up to and
            ' including it is dropped.
            If regex2e.IsMatch(SuggestionString, lenSearchString) Then nE = regex2e.Match(SuggestionString, lenSearchString).Index

            'If the string contains a newline, then only display the part of the string after it
            If nE > -1 Then
                SuggestionString = SuggestionString.Substring(nE + regex2e.Match(SuggestionString, lenSearchString).Length)
            End If

            ' Empty strings and values already in the list are skipped, so each suggestion appears
            ' once. The function returns True only when it added an entry.
            If Not String.IsNullOrEmpty(SuggestionString) AndAlso
                (Not resultList.Contains(SuggestionString)) Then

                resultList.Add(SuggestionString)

                found = True
            End If
        End If
        Return found
    End Function


#Region "Validate Function"

  ' 
  Public Overridable Sub Validate()
  End Sub

#End Region

#Region "Delete Function"

    ''' <summary>
    ''' A record that was never saved has no database row, so there is nothing to delete.
    ''' </summary>
    Public Overridable Sub Delete()

        ' Checking If AutoTab Refresh
        If (IsNewRecord) Then Return

        ' Delete record from the database
        Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        BaseUserTable.DeleteRecord(pkValue)
    End Sub
#End Region
 
  ' Page_PreRender
  ' -----------------------------
  ' This function sets up the 
  ' event handlers and also
  ' databinds the controls with
  ' values from the dataSource.
  ' -----------------------------
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ' Load and bind run inside one transaction that is always ended in Finally; errors surface as
    ' a browser alert, not an exception.
    Try
      DbUtils.StartTransaction()
      RegisterPostback()

      ' Page setup
      ' ----------------------
      If Page.ErrorOnPage = False AndAlso (Page.IsPageRefresh = False) Then

        ' Load data from the database into DataSource if DataChanged is set
        ' After the data is loaded, then databind. If DataChanged is true, but
        ' reset is false, then don't load the data, but databind. This is
        ' the case when in-place insert occurs in the Page_Load (e.g., social security no)
        If DataChanged = True OrElse ResetData = True Then
          LoadData()
          DataBind()
        End If
      End If

    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

    Finally
      DbUtils.EndTransaction()
    End Try
  End Sub
  
  ' Save page/control state to Session
  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' You can add custom code here.

  End Sub

  ' Clears page/control state from Session
  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    ' You can add custom code here.

  End Sub

  ' Load ViewState
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)
    Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)

    ' IsNewRecord is stored as "True"/"False" text; a missing or blank value keeps the current
    ' setting.
    If Not isNewRecordStr Is Nothing AndAlso isNewRecordStr.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
    End If

    
    Dim checkSumStr As String = CType(ViewState("CheckSum"), String)
    If Not checkSumStr Is Nothing AndAlso checkSumStr.Trim <> "" Then
      Me.CheckSum = checkSumStr
    End If

  End Sub
  
  ' Save ViewState
  Protected Overrides Function SaveViewState() As Object

    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()

    ViewState("CheckSum") = Me.CheckSum

    Return MyBase.SaveViewState()
  End Function
    
#Region "Event handler functions"


  
  Public Overridable Sub SetCancelButton()
  End Sub
    
  
  Public Overridable Sub SetDeleteButton()
  End Sub
    
  
  Public Overridable Sub SetEditButton()
  End Sub
    

    
  Private _checkSum As String
  Public Overridable Property CheckSum() As String
    Get
      Return Me._checkSum
    End Get
    Set(ByVal Value As String)
      Me._checkSum = Value
    End Set
  End Property

  ' Click handler for CancelButton.
  Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Dim okFlag As Boolean = True
    Dim url As String = ""

    Try
      ' Enclose all database retrieval/update code within a Transaction boundary

      ' WARNING: If you are accessing values from any other control preferably the
      ' dataSource, then call DbUtils.StartTransaction() here. DB Transaction is started
      ' automatically in DataSource. Starting transaction before the DataSource load
      ' gives a performance advantage.

      ' NOTE:

      ' Code that accesses the database. This code is generatedins
      ' the Cancel-Edit.aspx.vb/Cancel-Add.aspx.vb pages and not of the 
      ' Show.aspx.vb pages.
      If Page.Request("target") <> "" Then
        okFlag = False
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
      End If

    Catch ex As Exception
      okFlag = False
      Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

    Finally
      
    End Try
    
    If (okFlag) Then
      Page.ShouldSaveControlsToSession = True
      Page.RedirectBack()
    End If
  End Sub

  ' Click handler for DeleteButton.
  Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    Dim okFlag As Boolean = True
    Dim url As String = ""
    Dim strParamName As String = ""
    Dim strParamValue As String = ""

    Try
      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction()

      ' On a page refresh the delete is skipped, so a repeated post does not delete again; the
      ' transaction is still committed.
      If (Not Page.IsPageRefresh) Then
        
        ' This record is being deleted by this user or by another user. Check time-stamp
        ' to confirm that the record is not changed by another user.

        If IsNothing(Me.GetRecord()) Then
          Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If

        ' Delete record from the database
        Delete()
                
        DataChanged = True
        ResetData = True
      End If

      ' The delete is committed before the panel target is handled, so the opener is told only
      ' about a finished delete.
      Page.CommitTransaction(sender)

      ' Setting the Panel Visiblity 
      Dim strPnlTarget As String = ""
      Dim strPnlIndexField As String = ""
      Dim strPnlFormula As String = ""

      Dim strPnlRedirectValue As String = ""
      Dim strPnlDFKAValue As String = ""
      ' DFKA
      Dim strPnlDFKA As String = ""

      If (Not String.IsNullOrEmpty(Page.Request("Target"))) Then
        strPnlTarget = Page.GetDecryptedURLParameter("Target")
      End If
      If (Not String.IsNullOrEmpty(Page.Request("IndexField"))) Then
        strPnlIndexField = Page.GetDecryptedURLParameter("IndexField")
      End If
      If (Not String.IsNullOrEmpty(Page.Request("Formula"))) Then
        strPnlFormula = Page.GetDecryptedURLParameter("Formula")
      End If
     
      ' DFKA
      If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
        strPnlDFKA = Page.GetDecryptedURLParameter("DFKA")
      End If

      ' With both Target and IndexField, the opener gets the record's index value and a display
      ' value: a formula result if Formula is given, else the DFKA column, else the index value
      ' itself.
      If ((strPnlTarget <> "") AndAlso (strPnlIndexField <> "")) Then
        If Not (Me Is Nothing) Then
          If Not (Me.DataSource Is Nothing) Then
            strPnlRedirectValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(strPnlIndexField)).ToString()
                        
            If (strPnlFormula <> "") Then
              Dim source As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
              source.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
              strPnlDFKAValue = EvaluateFormula(strPnlFormula, Me.DataSource, Nothing, source)
            Else
              If (strPnlDFKA = "") Then
                strPnlDFKAValue = strPnlRedirectValue
              Else
                strPnlDFKAValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(strPnlDFKA)).ToString()
              End If
            End If
          End If
        End If
        If (strPnlDFKAValue Is Nothing) Then
          strPnlDFKAValue = strPnlRedirectValue
        End If
        MiscUtils.RegisterAddButtonScript(Me, strPnlTarget, strPnlRedirectValue, strPnlDFKAValue)
        okFlag = False
      ElseIf (strPnlTarget <> "") Then
        MiscUtils.RegisterAddButtonScript(Me, strPnlTarget, Nothing, Nothing)
        okFlag = False
      End If
      
    Catch ex As Exception
      ' Any failure rolls back the delete, blocks the redirect and shows the message as an alert.
      Page.RollBackTransaction(sender)
      okFlag = False
      Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

    Finally
      DbUtils.EndTransaction()
    End Try
    
    If (okFlag) Then
      Page.ShouldSaveControlsToSession = True
      Page.RedirectBack()
    End If
  End Sub

  ' Click handler for EditButton.
  Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' {PK} is replaced with the record key by ModifyRedirectUrl; the final True asks for
    ' encryption of the values.
    Dim url As String = "../User/Edit-User-Mobile.aspx?User={PK}"
  
        If (Me.Page.Request("RedirectStyle") <> "") Then
            url &= "&RedirectStyle=" & Page.Request("RedirectStyle")
        End If
                
    Dim okFlag As Boolean = True
    Dim strParamName As String = ""
    Dim strParamValue As String = ""

    Try
      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction()

      ' Control expressions are resolved first, then page-level ones.
      url = Me.ModifyRedirectUrl(url, "", True)
      url = Page.ModifyRedirectUrl(url, "", True)
    Catch ex As Exception
      Page.RollBackTransaction(sender)
      okFlag = False
      Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

    Finally
      DbUtils.EndTransaction()
    End Try
    
    If (okFlag) Then
      Page.ShouldSaveControlsToSession = True
      ' The redirect runs only after the transaction has ended in Finally.
      Page.Response.Redirect(url)
    End If
  End Sub
  

#End Region

#Region "Properties"
  Public Property RecordUniqueId() As String
     Get
        Return CType(Me.ViewState("BaseUserRecordControl_Rec"), String)
     End Get
     Set(ByVal value As String)
        Me.ViewState("BaseUserRecordControl_Rec") = value
     End Set
  End Property

  Public Shadows Property DataSource() As UserRecord
    Get
      Return CType(Me._DataSource, UserRecord)
    End Get
    Set(ByVal Value As UserRecord)
      Me._DataSource = value
    End Set
  End Property

  Private _TotalPages As Integer
  Public Property TotalPages() As Integer
    Get
      Return Me._TotalPages
    End Get
    Set(ByVal value As Integer)
      Me._TotalPages = value
    End Set
  End Property

  Private _PageIndex As Integer
  Public Property PageIndex() As Integer
    Get
      Return Me._PageIndex
    End Get
    Set(ByVal value As Integer)
      Me._PageIndex = value
    End Set
  End Property

  Private _PageSize As Integer
  Public Property PageSize() As Integer
    Get
      Return Me._PageSize
    End Get
    Set(ByVal value As Integer)
      Me._PageSize = value
    End Set
  End Property

  Private _TotalRecords As Integer
  Public Property TotalRecords() As Integer
    Get
      Return Me._TotalRecords
    End Get
    Set(ByVal value As Integer)
      If Me.PageSize > 0 Then
        ' Needs PageSize set first: pages are recomputed only when PageSize is above zero.
        ' Example: 45 records with PageSize 10 gives 5 pages.
        Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
      End If
      Me._TotalRecords = value
    End Set
  End Property

  Private _DisplayLastPage As Boolean
  Public Property DisplayLastPage() As Boolean
    Get
      Return Me._DisplayLastPage
    End Get
    Set(ByVal value As Boolean)
      Me._DisplayLastPage = value
    End Set
  End Property

  
 
  
  Public ReadOnly Property CancelButton() As ImageButton
    Get
      ' Each access searches the control tree again and returns Nothing when no control has this
      ' ID.
      Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property DeleteButton() As ImageButton
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property EditButton() As ImageButton
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "EditButton"), ImageButton)
    End Get
  End Property
  
  Public ReadOnly Property Email() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "Email"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property EmailLabel() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "EmailLabel"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property Firstname() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "Firstname"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property FirstnameLabel() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property Lastname() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "Lastname"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property LastnameLabel() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "LastnameLabel"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property Phone() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "Phone"), Literal)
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
  
  Public ReadOnly Property UserName0() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "UserName0"), Literal)
    End Get
  End Property
  
  Public ReadOnly Property UsernameLabel() As Literal
    Get
      Return CType(MiscUtils.FindControlRecursively(Me, "UsernameLabel"), Literal)
    End Get
  End Property
  
 
#End Region

#Region "Helper Properties"
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function

  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As JobApplicationSystem.Business.UserRecord = Nothing
    ' Failure to get a record is ignored here; it matters only when the URL holds a {...}
    ' expression that needs one.
    Try
      rec = GetRecord()
    Catch ex As Exception
    End Try
    If (rec Is Nothing) AndAlso url.IndexOf("{") >= 0 Then
      ' Replace record-based expressions in the URL with actual values
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
    Dim rec As JobApplicationSystem.Business.UserRecord = Nothing
    Try
      rec = GetRecord()
    Catch ex As Exception
    End Try
    If (rec Is Nothing) AndAlso url.IndexOf("{") >= 0 Then
      ' Replace record-based expressions in the URL with actual values
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    ' With includeSession False the five-argument overload is called with false.
    If (includeSession) Then
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      return EvaluateExpressions(url, arg, rec, bEncrypt, false)
    End If
  End Function


    ''' <summary>
    ''' Prefers the loaded record, then reloads by RecordUniqueId; throws when neither is available.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRecord
    If Not Me.DataSource Is Nothing Then
      Return Me.DataSource
    End If

    If Not RecordUniqueId Is Nothing Then
      Return BaseUserTable.GetRecord(RecordUniqueId, True)
    End If

    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
  End Function


  ' Get the page that contains this control
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      ' The hosting page must derive from BaseApplicationPage, or this cast throws.
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

End Class
  
End Namespace
