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
Imports System.Threading
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls

#End Region

  
Namespace Controls.Show_Role_Mobile

#Region "Section 1: Do not modify this section."

'
' The Base Role Record Control class
'
Public Class BaseRoleRecordControl
        Inherits BaseApplicationRecordControl

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' This delegate is bound to this instance at construction. Calls through it reach
        ''' EvaluateFormula, including an override in a derived control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#End Region

#Region "Handlers for Validator Controls"

#End Region

#Region "Utility Functions"

#End Region

#Region "Event Handlers"

        ' 
        ' This event is raised when the control is initialized.
        ' 
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        '
        ' This event is raised when the Control is being Loaded.
        ' Here the button handlers are attached.
        '
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' If the user declines the confirm dialog, the script returns false and no postback is
            ' sent.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")
            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.EditButton.Click, AddressOf EditButton_Click
        End Sub

        '
        ' This method loads a record based on parameters that are passed in the query string.
        ' Override this method if you want to change how a record is loaded.
        '
        Overridable Sub LoadData()

      ' The primary key is specified on the URL so there
      ' is just one record to load.
      If Not (Me.RecordUniqueId Is Nothing OrElse Me.RecordUniqueId.Trim = "") Then

        ' Load the record based on the record id that was specified Me.RecordUniqueId
        Me.DataSource= BaseRoleTable.GetRecord(Me.RecordUniqueId, True)

        ' Once RecordUniqueId is known (it is kept in ViewState), the record is reloaded by that
        ' key and the query string is not read again.
        Return

      End If

      ' The where clause will be populated with the primary key from query string.
      Dim wc As WhereClause = CreateWhereClause()

      ' Find the "Master" panel that contains all the controls on the page.  This
      ' panel is used as a container of data for the page.
      Dim pnl As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), System.Web.UI.WebControls.Panel)

      If pnl IsNot Nothing Then
        ' Make the container panel visible.
        pnl.Visible = True
      End If

      ' A blank RoleRecord is used here so that DataBind still runs, while the panel stays hidden.
      If wc Is Nothing OrElse wc.RunQuery = False Then
        ' No WHERE clause could be produced.
        Me.DataSource = New RoleRecord()

        If pnl IsNot Nothing Then
          pnl.Visible = false
        End If

        ' This returns before the query is run.
        Return
      End If

      ' Only the first match is used. It is then reloaded by its own key below.
      Dim recList As RoleRecord() = BaseRoleTable.GetRecords(wc, Nothing, 0, 2)

      ' When nothing matches, DataSource is left as it was and the panel is hidden.
      If recList.Length = 0 Then
        ' No records match the where clause.
        wc.RunQuery = false

        If pnl IsNot Nothing Then
          pnl.Visible = false
        End If
        Return
      Else

        ' Load the record based on the record id that was specified.
        Me.DataSource = BaseRoleTable.GetRecord(recList(0).GetID.ToXmlString(), True)

      End If

    End Sub


        '
        ' This method populates data in child web controls 
        ' Don't override this method. Instead, override the DataBind method in  children
        ' web controls to get custom data binding.
        '
        Public Overrides Sub DataBind()

            '  first, clear the controls
            MyBase.DataBind()
            ' Values held in Session for these controls are discarded after the base binding.
            Me.ClearControlsFromSession()

            '
            ' Do not do any data binding if no data source.
            ' If you want to display a blank record then
            ' set the DataSource to a new record.
            '
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Call the Set methods for each controls on the panel
            Me.SetRoleName()
            Me.SetRoleNameLabel()
            Me.SetCancelButton()
            Me.SetDeleteButton()
            Me.SetEditButton()

            '
            ' Check to see if the DataSource is a new Record.
            ' If it is not set by the Base class then it may mean
            ' that there may be more than one record and therefore
            ' the record may not have been initialized as yet.
            '
            Me.IsNewRecord = True
            ' Only a record that exists in the database clears IsNewRecord and sets
            ' RecordUniqueId. Delete and later reloads depend on that key.
            If CType(Me.DataSource, BaseClasses.Data.BaseRecord).IsCreated Then
                Me.IsNewRecord = False

                If CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID IsNot Nothing Then
                    Me.RecordUniqueId = CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToXmlString
                End If
            End If

            ' Reset the control state if necessary.
            Dim shouldReset As Boolean = False
            Dim theUserRoleTableControl As UserRoleTableControl = CType(MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
            ' shouldReset is always False here, so the user list is reset only on a page refresh.
            If shouldReset OrElse Page.IsPageRefresh Then
              theUserRoleTableControl.ResetControl()
            End If

            Page.SetControl("UserRoleTableControl")

          End Sub ' DataBind


        '
        ' Set data into the RoleName controls.
        ' Called from the DataBind method to set the data into the web controls.
        ' This method is overridden in the Role Record control.
        '
        Overridable Sub SetRoleName()

            If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource,JobApplicationSystem.Business.BaseRoleRecord).RoleNameSpecified Then
                ' Set the primitive value from the record into the field.
                Dim fvalue As String = CType(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseRoleTable.RoleName)

                fvalue = System.Web.HttpUtility.HtmlEncode(fvalue)

                If Not IsNothing(fvalue) Then
                    ' The wbr tags (word break tags) add the capability to word wrap
                    ' very long words (like the ones with no space) in the html display
                    ' when needed.
                    If fvalue.IndexOf("<") < 0 OrElse fvalue.IndexOf(">") < 0 Then
                        ' Each match is kept and followed by a wbr tag. Whole HTML comments, tags
                        ' and entities such as &amp; count as single matches, so a break is never
                        ' placed inside one. Any other run of 11 characters that are not spaces or
                        ' markup also gets a break after it. For example, "abcdefghijklmnop" (16
                        ' characters) becomes "abcdefghijk<wbr/>lmnop".
                        fvalue = System.Text.RegularExpressions.Regex.Replace(fvalue, "(" & "<!" & "--" & "(.|\s)*?" & "-" & "->)" & "+" & "|(" & "<" & "[" & "^" & ">]*" & ">)+|(" & "&" & "[" & "^" & ";&<>]*" & ";)+" & "|" & "[" & "^" & "&<>\s]{11}", "$" & "&" & "<" & "wbr" & "/>")
                    End If
                End If
                Me.RoleName.Text = fvalue
            Else
                Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
            End If

            If Me.RoleName.Text Is Nothing OrElse Me.RoleName.Text.Trim = "" Then
                ' An empty or blank name is shown as a non-breaking space rather than as nothing.
                Me.RoleName.Text = "&" & "nbsp;"
            End If

        End Sub

        '
        ' Set data into the RoleNameLabel controls.
        ' Called from the DataBind method to set the data into the web controls.
        ' This method is overridden in the Role Record control.
        '
    Overridable Sub SetRoleNameLabel()
    End Sub

    '
    ' Reset the RoleRecord Control's web child controls to their default values
    ' 
    Overridable Sub ResetControl()
    End Sub

    '
    ' Evaluate a formula against the record of this control
    ' 
    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If
      ' The variables are cleared first, so a reused evaluator never carries over variables from
      ' an earlier call.
      e.Variables.Clear()
      ' This code will add the variables to the formula evaluator.
      If Not variables Is Nothing Then
        Dim varEn As IEnumerator = variables.GetEnumerator
        Do While varEn.MoveNext
          Dim entry As KeyValuePair(Of String, Object) = CType(varEn.Current, KeyValuePair(Of String, Object))
          e.Variables.Add(entry.Key, entry.Value)
        Loop
      End If
      ' When no record is passed, the formula is evaluated against this control's record.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      e.CallingControl = Me
      Dim val As Object = e.Evaluate(formula)
      ' A null result is returned as an empty string, never as Nothing.
      If val Is Nothing Then
        Return ""
      End If
      If (Not String.IsNullOrEmpty(format)) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          ' Apply the format only when the formula does not format the value itself.
          Return BaseFormulaUtils.Format(val, format)
        End If
      End If
      Return val.ToString()
    End Function

    ''' <summary>
    ''' The overloads below fill in defaults: includeDS True, no format, no variables, and a new
    ''' evaluator.
    ''' </summary>
    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Overridable Sub RegisterPostback()
    End Sub

    '
    ' Save data from user interface controls to the database
    ' 
    Overridable Sub SaveData()
      ' Load the Record from the database since we are saving.
      LoadData()


      ' Only save the data if the page is valid and data exists.
      Dim recordPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), Panel)

      ' A hidden panel means LoadData found no record, so there is nothing to save.
      If Not IsNothing(recordPanel) AndAlso Not recordPanel.Visible Then
        Return
      End If

      ' Return if no data object is present.  Data Object is only present if 
      ' data was available at the time of page load.
      If IsNothing(Me.DataSource) Then
        Return
      End If

      ' Save data to database
      Me.Validate()
      Me.GetUIData()

      ' Only save to database if any value is changed
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
      End If

      Me.DataChanged = True
      Me.ResetData = True

      Dim theUserRoleTableControl As UserRoleTableControl = CType(MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
      ' The user list is saved after the role record.
      theUserRoleTableControl.SaveData()

    End Sub


    '
    ' Retrieve data from user interface controls to save the Role record Control
    ' 
    Overridable Sub GetUIData()

      Me.GetRoleName()

    End Sub

    '
    ' Get the data out of the RoleName control and save into a table
    ' This method is called from the GetUIData method to set the data into the record
    ' This method is overridden in the Role Record control.
    '
    Overridable Sub GetRoleName()
    End Sub


    ' 
    ' Create a where clause for the primary key of this record. 
    ' This function is called from LoadData() to load the record from the database. 
    ' 
    Overridable Function CreateWhereClause() As WhereClause

      Dim l_IsForeignKey As Boolean = false
      Dim l_IsDefaultSort As Boolean = false

      ' The filter on the shared table instance is cleared, so a filter set elsewhere cannot
      ' narrow this key lookup.
      RoleTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()
    ' Get the Primary Key value from the Query String.
    ' 
    Dim roleTablePK As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Role"))
    
    ' This code will raise an exception if the Primary Key Parameter is
    ' missing from the URL.
    ' This is important to preventing that a row is loaded without using
    ' all its Primary Key needed.

    If roleTablePK Is Nothing OrElse roleTablePK.Trim = "" Then

      ' The page stops here rather than loading a row without its key.
      Throw new Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Role"))

    End If


    ' Store the query string to the session.
    HttpContext.Current.Session("QueryString in Show-Role-Mobile") = roleTablePK

    ' The key may arrive as an XML key string or as a plain RoleID value. Both forms produce the
    ' same equality filter.
    If KeyValue.IsXmlKey(roleTablePK) Then

        ' load by the primary key in the query string
        Dim pkValue As KeyValue = KeyValue.XmlToKey(roleTablePK)
      wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseRoleTable.RoleID))


    Else

      ' The are some cases where the primary key was specified as a plain value, not as part of a key string.
      '   This happens when we are adding a new child-of-self record.

      ' load by the primary key in the query string
      wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, roleTablePK)


    End If

    Return wc

  End Function

    Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    RoleTable.Instance.InnerFilter = Nothing
    Dim wc As WhereClause = New WhereClause()

    Dim l_IsFK As Boolean=false
    Dim l_IsDefaultSort As Boolean = False
    Dim tableName As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)


    Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

            ' stripHTML defaults to False, so both texts are matched as given.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
        End Function

    ''' <summary>
    ''' This formats one candidate into a suggestion and appends it to resultList. It returns True
    ''' only when a new suggestion was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
      If stripHTML Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If
      ' The match is found with current-culture upper casing. pos is -1 when the search text is
      ' absent.
      Dim pos As Integer = resultItem.ToUpper(Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.currentThread.CurrentCulture))
      Dim returnValue As Boolean
      Dim resultListItem As String = ""
      ' Added to handle Words Starting with Search String
      Dim isSearchStringMatching As Boolean = false
      returnValue = false
      If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (pos <> 0)) Then
        ' Find the index of AutoTypeAheadWordSeparator + searchText in the string. 
        ' If found, remove all the characters before that, including the AutoTypeAheadWordSepartor
        Dim searchStringRegex As Regex = New Regex((AutoTypeAheadWordSeparators & Regex.Escape(prefixText)), RegexOptions.Ignorecase)
                If (searchStringRegex.IsMatch(resultItem)) Then
          ' Change the position to the start position of the matched search string
          pos = searchStringRegex.Match(resultItem).Index
          ' Set isSearchStringMatching to True so that ending quotes will be used only  
          ' if searchText exists at the beginning of a word
          ' For example, the search string is "Buy" and the resultItem is "Buy low now - at last"
          ' We want to ensure that this is not matched to "buy now" because of ending punctuation(quotes) 
          ' used for the beginning of the search phrase.  
          isSearchStringMatching = true
        End If
        If (pos >= 0 AndAlso resultItem.Chars(pos).ToString <> " ") Then
          ' In this case, the match string may be a part of the first word.
          ' For example "yBui" in "buy"
          Dim firstWordRegex As Regex = New Regex(("\S*" & (AutoTypeAheadWordSeparators & Regex.Escape(prefixText))), RegexOptions.Ignorecase)
          If (firstWordRegex.IsMatch(resultItem)) Then
            pos = firstWordRegex.Match(resultItem).Index
            isSearchStringMatching = true
          End If
        End If
      End If
      ' Added to handle AnyWhereInString Search
      If ((pos = 0) Or (isSearchStringMatching) Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
        If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
          Dim searchStringRegex As Regex = New Regex(("\S*" & Regex.Escape(prefixText)), RegexOptions.IgnoreCase)
          If ((StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso searchStringRegex.IsMatch(resultItem))) Then
            pos = searchStringRegex.Match(resultItem).Index
            isSearchStringMatching = true
          End If
          ' When the text from the match to the end fits, it is shown whole. For example, with a
          ' length of 30, pos 10 and columnLength 25, the remainder is 20 characters, so
          ' Substring(10) is used.
          If (((Len(resultItem) - pos)) <= columnLength) Then
            If (pos = 0) Then
              resultListItem = resultItem
            Else
              ' Everything matched should be displayed
                  resultListItem = resultItem.Substring(pos)
                End If
          Else
            ' Find the position of completeWord at the end of columnLength
            resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, pos, pos + columnLength, StringUtils.Direction.Forward)
          End If
        ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
          ' CType rounds half to even, so a columnLength of 25 gives 12 and a columnLength of 27
          ' gives 14.
          Dim midColumnLength As Integer = CType((columnLength / 2), Integer)
          If (Len(resultItem) <= columnLength) Then
            ' Return whole string
            resultListItem = resultItem
          Else
            ' When the match ends at or near the last character, or fewer than midColumnLength
            ' characters follow it, the window is taken from the end of the string instead.
            If (((pos + Len(prefixText)) >= (Len(resultItem) - 1)) OrElse ((Len(resultItem) - pos) < midColumnLength)) Then
              ' Get the substring from end
              resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) - columnLength), Len(resultItem) - 1, StringUtils.Direction.Backward)
            Else
              ' A match in the first half-window is shown from the start of the string.
              If ((pos <= midColumnLength)) Then
                ' Get the substring from start
                resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
              Else
                ' This takes a window that starts midColumnLength characters before the match. For
                ' example, with columnLength 20 and pos 35, the window is 25 to 45, which centres
                ' the match.
                resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, (pos - midColumnLength), ((pos - midColumnLength) + columnLength), StringUtils.Direction.Both)
              End If
            End If
          End If
        ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
          ' returns substring with whole words
          Dim spaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
          ' This moves pos to the first whitespace after the matched text, so the cut ends on a
          ' whole word. With no later whitespace, the cut ends at the end of the string.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(pos, 0), StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), pos + 1) Else endOfMatch = pos + 1
          If (spaceRegex.IsMatch(resultItem, endOfMatch)) Then
            pos = spaceRegex.Match(resultItem, endOfMatch).Index
          Else
            pos = resultItem.Length
          End If
          If (pos > Len(resultItem)) Then
            pos = Len(resultItem)
          End If
          ' If the text up to pos fits in columnLength, it is shown from the start. Otherwise a
          ' window of columnLength characters ending at pos is used.
          If (pos <= columnLength) Then
            resultListItem = resultItem.Substring(0, pos)
          Else
            ' Find the position of completeWord at the end of columnLength
            resultListItem = StringUtils.GetSubstringWithWholeWords(resultItem, (pos - columnLength), pos, StringUtils.Direction.Backward)
          End If
        End If
        ' The trimmed item must still contain the search text (ignoring case). Otherwise nothing
        ' is added and False is returned.
        Dim findPos2 As Integer = resultListItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
        ' If findPos2=-1, it indicates there is no occurance of searchText in resultItem
                If (findPos2 < 0) Then
                    Return False
                End If
        ' Truncate the string at line breaks
        Dim lineBreakRegex1 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
        Dim findPos1 As Integer = -1
        ' This searches forward from the match and cuts the text at the first line break after it.
        If (lineBreakRegex1.IsMatch(resultListItem, findPos2)) Then
          findPos1 = lineBreakRegex1.Match(resultListItem, findPos2).Index
        End If
        If (findPos1 > -1) Then
          resultListItem = resultListItem.Substring(0, findPos1)
        End If
        Dim lineBreakRegex2 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", (RegexOptions.IgnoreCase Or RegexOptions.RightToLeft))
        Dim findPos3 As Integer = -1
        ' This is a right-to-left search from the match. It finds the last line break before the
        ' match and drops that break and everything before it.
        If (lineBreakRegex2.IsMatch(resultListItem, findPos2)) Then
          findPos3 = lineBreakRegex2.Match(resultListItem, findPos2).Index
        End If
        If (findPos3 > -1) Then
          resultListItem = resultListItem.Substring((findPos3 + lineBreakRegex2.Match(resultListItem, findPos2).Length))
        End If
        ' resultList accumulates across calls, so empty items and items already listed are
        ' skipped. True is returned only when something new was added.
        If ((Not String.IsNullOrEmpty(resultListItem) AndAlso Not resultList.Contains(resultListItem))) Then
          resultList.Add(resultListItem)
          returnValue = true
        End If
      End If
      Return returnValue
    End Function

    '
    ' Validate data
    ' 
    Overridable Sub Validate()
    End Sub

    '
    ' Delete data
    ' 
    Overridable Sub Delete()
      ' Only delete data if IsNewRecord is false
      If (Me.IsNewRecord) Then
        Return
      End If

      ' Instantiate the primary key object from the string stored in ViewState.
      Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

      ' Delete the record from the database.
      BaseRoleTable.DeleteRecord(pkValue)
    End Sub

    '
    ' This event is raised just before the control is rendered.
    ' The data is reloaded and bound again when it has changed.
    '
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        ' The reload is wrapped in a transaction, and EndTransaction always runs in the Finally
        ' block.
        DbUtils.StartTransaction()

        Me.RegisterPostback()

        ' The page is not reloaded after an error. This keeps the posted values on screen next to
        ' the alert.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          Me.LoadData()
          Me.DataBind()
        End If

      Catch ex As Exception
        ' An error here is shown to the user as an alert instead of being raised.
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

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      ' IsNewRecord travels as the text "True" or "False". A missing or blank value keeps the
      ' current setting.
      Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
      If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecordText)
      End If

      Dim checkSumText As String = CType(ViewState("CheckSum"), String)
      If Not checkSumText Is Nothing AndAlso checkSumText.Trim <> "" Then
        Me.CheckSum = checkSumText
      End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
      ' These values are written before MyBase.SaveViewState, so they are part of the state it
      ' returns.
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      Me.ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState()
    End Function

    '
    ' Set the CancelButton control.
    '
    Public Overridable Sub SetCancelButton()
    End Sub

    '
    ' Set the DeleteButton control.
    '
    Public Overridable Sub SetDeleteButton()
    End Sub

    '
    ' Set the EditButton control.
    '
    Public Overridable Sub SetEditButton()
    End Sub

    '
    ' Event handler for the CancelButton
    '
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim target As String = ""

      Try
        ' A "target" parameter means the page is open as a popup. The popup is closed by script
        ' instead of redirecting.
        If Me.Page.Request("target") <> "" Then
          ' The page was opened as a popup, so close it instead of redirecting.
          shouldRedirect = False
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
        End If
      Catch ex As Exception
        shouldRedirect = False
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally

      End Try

      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.RedirectBack()
      End If
    End Sub

    '
    ' Event handler for the DeleteButton
    '
    Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Dim shouldRedirect As Boolean = True
      Dim target As String = ""

      Try
        ' Enclose all database retrieval/update code within a Transaction boundary
        DbUtils.StartTransaction()

        ' On a page refresh the delete is skipped, but the commit and popup handling below still
        ' run.
        If Not Me.Page.IsPageRefresh Then
          ' GetRecord throws when there is neither a record nor a key, and the Catch below turns
          ' that into an alert.
          If IsNothing(Me.GetRecord()) Then
            Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
          End If

          Me.Delete()
          Me.DataChanged = True
          Me.ResetData = True
        End If

        ' The delete is committed before any popup script is registered.
        Me.Page.CommitTransaction(sender)

        Dim field As String = ""
        Dim formula As String = ""
        Dim displayFieldName As String = ""
        Dim value As String = ""
        Dim id As String = ""

        ' Read the parameters that describe the calling popup, if any.
        If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
          target = Me.Page.GetDecryptedURLParameter("Target")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
          field = Me.Page.GetDecryptedURLParameter("IndexField")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
          formula = Me.Page.GetDecryptedURLParameter("Formula")
        End If
        If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
          displayFieldName = Me.Page.GetDecryptedURLParameter("DFKA")
        End If

        ' In a popup with an index field, the key and a display value are sent back to the opener.
        ' The display value comes from the formula if one is given, otherwise from the DFKA
        ' column, otherwise the key itself.
        If target <> "" AndAlso field <> "" Then
          If Me IsNot Nothing AndAlso Me.DataSource IsNot Nothing Then
            ' These values are read from the record held in memory, which is still available after
            ' Delete.
            id = Me.DataSource.GetValue(CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(field)).ToString()
            If formula <> "" Then
              Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
              variables.Add(CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.TableCodeName, Me.DataSource)
              value = EvaluateFormula(formula, Me.DataSource, Nothing, variables)
            ElseIf displayFieldName = "" Then
              value = id
            Else
              value = Me.DataSource.GetValue(CType(Me.DataSource.TableAccess, BaseClasses.Data.BaseTable).TableDefinition.ColumnList.GetByAnyName(displayFieldName)).ToString()
            End If
          End If
          If value Is Nothing Then
            value = id
          End If
          BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, id, value)
          shouldRedirect = False
        ElseIf target <> "" Then
          BaseClasses.Utils.MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
          shouldRedirect = False
        End If

      Catch ex As Exception
        ' Upon error, rollback the transaction
        Me.Page.RollBackTransaction(sender)
        ' On error the user stays on the page and sees the alert.
        shouldRedirect = False
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try

      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.RedirectBack()
      End If
    End Sub

    '
    ' Event handler for the EditButton
    '
    Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      ' The redirect URL is set on the Properties, Custom Properties or Actions.
      Dim url As String = "../Role/Edit-Role-Mobile.aspx?Role={PK}"

      ' RedirectStyle is copied from the request into the URL before the placeholders are
      ' resolved.
      If Me.Page.Request("RedirectStyle") <> "" Then
        url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If

      Dim shouldRedirect As Boolean = True
      Dim target As String = ""

      Try
        ' Enclose all database retrieval/update code within a Transaction boundary
        DbUtils.StartTransaction()

        ' {PK} and any other placeholders are resolved first by this control and then by the page.
        ' This throws when no record is available.
        url = Me.ModifyRedirectUrl(url, "", True)
        url = Me.Page.ModifyRedirectUrl(url, "", True)

      Catch ex As Exception
        ' Upon error, rollback the transaction
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True

        ' Report the error message to the end user
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try

      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        ' The redirect is outside the Try block, so the thread abort that ends the response is not
        ' reported as an error.
        Me.Page.Response.Redirect(url)
      End If
    End Sub

#End Region

#Region "Helper Properties"

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As New Hashtable

    Public Property RecordUniqueId() As String
        Get
            ' The key is kept in ViewState, so it survives postbacks.
            Return CType(Me.ViewState("BaseRoleRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseRoleRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' This gives a RoleRecord-typed view of the base control's data source.
    ''' </summary>
    Public Shadows Property DataSource() As RoleRecord
        Get
            Return CType(Me._DataSource, RoleRecord)
        End Get
        Set(ByVal value As RoleRecord)
            Me._DataSource = value
        End Set
    End Property

    Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property
    Private _checkSum As String

  '
  ' Gets or sets the total number of pages for the table.
  '
  Property TotalPages() As Integer
    Get
      Return Me._TotalPages
    End Get
    Set(ByVal value As Integer)
      Me._TotalPages = value
    End Set
  End Property
  Dim _TotalPages As Integer

  '
  ' Gets or sets the page index.
  '
  Property PageIndex() As Integer
    Get
      Return Me._PageIndex
    End Get
    Set(ByVal value As Integer)
      Me._PageIndex = value
    End Set
  End Property
  Dim _PageIndex As Integer

  '
  ' Gets or sets the Page Size.
  '
  Property PageSize() As Integer
    Get
      Return Me._PageSize
    End Get
    Set(ByVal value As Integer)
      Me._PageSize = value
    End Set
  End Property
  Dim _PageSize As Integer

  ' 
  ' Gets or sets the total number of records.
  ' 
  Property TotalRecords() As Integer
    Get
      Return Me._TotalRecords
    End Get
    Set(ByVal value As Integer)
      ' TotalPages is updated only when PageSize is already set and positive. For example, 45
      ' records with a PageSize of 10 give 5 pages.
      If PageSize > 0 Then
        TotalPages = CType(Math.Ceiling(value / PageSize), Integer)
      End If
      Me._TotalRecords = value
    End Set
  End Property
  Dim _TotalRecords As Integer

  Public Property DisplayLastPage() As Boolean
    Get
      Return Me._DisplayLastPage
    End Get
    Set(ByVal value As Boolean)
      Me._DisplayLastPage = value
    End Set
  End Property
  Dim _DisplayLastPage As Boolean

  Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
    Get
      ' The control is found by a recursive search on every access. The result is Nothing when no
      ' control has that ID.
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

  Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

  Public ReadOnly Property EditButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

  Public ReadOnly Property RoleName() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), System.Web.UI.WebControls.Literal)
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

    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Dim rec As RoleRecord = Nothing

      ' A failed lookup is ignored here. It only matters when the URL has placeholders to fill.
      Try
        rec = Me.GetRecord
      Catch
        ' the record might be deleted
      End Try

      ' A URL containing "{" needs record values, so it cannot be resolved without a record.
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If

      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Dim rec As RoleRecord = Nothing

      Try
        rec = Me.GetRecord
      Catch
        ' the record might be deleted
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If

      If includeSession Then
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function

    ''' <summary>
    ''' The lookup order is the loaded record, then a fresh load by RecordUniqueId, then an
    ''' exception.
    ''' </summary>
    Overridable Function GetRecord() As RoleRecord

      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If

      If Not Me.RecordUniqueId Is Nothing Then
        Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
      End If

      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

    End Function

#End Region

#Region "Helper Properties"

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        ' This gives the page typed as BaseApplicationPage, which the resource lookups,
        ' transactions and redirects here rely on.
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

#End Region

  End Class ' End of BaseRoleRecordControl

#End Region


End Namespace
