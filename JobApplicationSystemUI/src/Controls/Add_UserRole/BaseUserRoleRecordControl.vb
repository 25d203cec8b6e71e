' Backs an ASP.NET record control for creating or editing one user-role link, holding a role
' selector and a user selector. LoadData picks the record: by the key kept in RecordUniqueId, else
' by the first match for the encrypted "UserRole" query parameter, else a blank new record.
' DataBind then fills both quick selectors and records whether the row already exists. SaveData
' reloads, copies the selector values back into the record and saves. It raises DataChanged and
' ResetData, which Control_PreRender checks inside a database transaction to reload and rebind.
' IsNewRecord, CheckSum and RecordUniqueId are kept in view state so they survive postbacks.
#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_UserRole

  '
  'Add-UserRole-Record control
  '
  Public Class BaseUserRoleRecordControl
    Inherits BaseApplicationRecordControl

#Region "Event Handlers"

#Region "Control and Page Event Handlers"


    ' Control state 
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub


    ''' <summary>
    ''' Handlers are attached on every Load because event wiring is not kept across postbacks. The
    ''' target handlers are empty overridables, so a subclass reacts to selector changes by
    ''' overriding them.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      AddHandler RoleID.SelectedIndexChanged, AddressOf Me.RoleID_SelectedIndexChanged
      AddHandler UserId0.SelectedIndexChanged, AddressOf Me.UserId0_SelectedIndexChanged
    End Sub


    ''' <summary>
    ''' The order is: a stored key first, then the query-string clause, then a blank record. A
    ''' non-empty RecordUniqueId comes from DataBind, or from code that sets it, and it wins over
    ''' the URL.
    ''' </summary>
    Public Overridable Sub LoadData()
      ' Load the data from the database into the DataSource
      If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        ' Reloading by key means every postback after the first bind works on a fresh copy from
        ' the database, not on a cached object.
        Me.DataSource = Business.BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
        Return
      End If

      ' CreateWhereClause returns Nothing when the "UserRole" parameter is missing or decrypts to
      ' blank. That case and a clause flagged not to run both lead to an unsaved new record.
      Dim wc As BaseClasses.Data.WhereClause = Me.CreateWhereClause()
      If wc Is Nothing OrElse Not wc.RunQuery Then
        Me.DataSource = New Business.UserRoleRecord()
        Return
      End If

      ' Load the data from the database into the DataSource
      Dim recList() As Business.UserRoleRecord = Business.BaseUserRoleTable.GetRecords(wc, Nothing, 0, 2)

      ' Up to two rows are fetched but only the first is used. With no match, RunQuery is cleared
      ' and DataSource keeps whatever it held before, which DataBind treats as nothing to show if
      ' it is Nothing.
      If recList.Length = 0 Then
        wc.RunQuery = False
        Return
      End If
      ' A copy of the fetched row is stored, so later edits through the UI go to that copy until
      ' SaveData calls Save.
      Me.DataSource = DirectCast(BaseClasses.Data.BaseRecord.Copy(recList(0), False), Business.UserRoleRecord)

    End Sub


    ' This is called whether the control is visible or not.
    Public Overrides Sub DataBind()
      ' The DataBind method binds the data in the DataSource to the
      ' controls that are on the panel.  You must call LoadData() before
      ' calling the base's DataBind() method.
      MyBase.DataBind()

      ' Session-held control values are dropped on every bind, so values saved from an earlier
      ' request cannot override freshly bound data.
      Me.ClearControlsFromSession()

      '
      ' Make sure that the DataSource is initialized.
      '
      If Me.DataSource Is Nothing Then
        Return
      End If

      ' The selectors are filled before IsNewRecord is decided. Because of this, SetRoleID and
      ' SetUserId0 read IsCreated themselves to choose between record values and URL values.
      Me.SetRoleID()
      Me.SetRoleIDLabel()
      Me.SetUserId0()
      Me.SetUserIDLabel()

      ' Verify if it is new record
      Me.IsNewRecord = True
      ' A record that exists in the database marks the control as editing. Its key is stored as
      ' XML in RecordUniqueId, which LoadData, GetRecord and Delete later turn back into a key.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        If Not Me.DataSource.GetID() Is Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
        End If
      End If

      Dim autoFireEvents As Boolean = False

    End Sub

    ''' <summary>
    ''' Works out the value to show in the role selector and makes sure the list holds a matching
    ''' item. It then wires the selector's click to open the role popup picker.
    ''' </summary>
    Public Overridable Sub SetRoleID()
      Dim selectedValue As String = Nothing
      ' An existing record supplies its stored RoleID. A new record takes a preset from the
      ' "RoleID" URL parameter, evaluated as a formula.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
        selectedValue = CType(Me.DataSource, BaseUserRoleRecord).RoleID.ToString
      Else
        selectedValue = EvaluateFormula("URL(""RoleID"")")
      End If

      ' An empty value resets the list to the localized "please select" item with value
      ' "--PLEASE_SELECT--". GetRoleID later reads this value back from the request.
      If selectedValue Is Nothing OrElse selectedValue = "" Then
        MiscUtils.ResetSelectedItem(Me.RoleID, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
      End If

      Me.RoleID.SetFieldMaxLength(50)

      Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
      Dim evaluator As FormulaEvaluator = New FormulaEvaluator()

      ' A database lookup happens only when the value is not blank and matches neither an item
      ' value nor an item display text. For example, a RoleID of 7 missing from the list triggers
      ' a query for role 7, and the found row is inserted as the selected item.
      If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.RoleID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.RoleID, selectedValue) Then
        Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
        Dim whereClause As WhereClause = New WhereClause()
        filter.AddFilter(New ColumnValueFilter(BaseRoleTable.RoleID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
        whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
        Try
          Dim itemValues() As RoleRecord = BaseRoleTable.GetRecords(whereClause, New OrderBy(False, False), 0, 1)
          Dim itemVariables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
          ' The item is added only when exactly one role row comes back. Any exception during the
          ' lookup is swallowed, leaving the list as it was.
          If Not itemValues Is Nothing AndAlso itemValues.Length = 1 Then
            Dim itemValue As RoleRecord = itemValues(0)
            Dim cvalue As String = Nothing
            Dim fvalue As String = Nothing
            If itemValue.RoleIDSpecified Then
              cvalue = itemValue.RoleID.ToString()
              Dim isExpandableNonCompositeForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
              ' The display text is chosen in order: the foreign key's display-as text when that
              ' column is set up for it, then the formatted RoleName, then the raw ID. For
              ' example, role 7 named "Reviewer" without display-as becomes item text "Reviewer"
              ' with value "7".
              If isExpandableNonCompositeForeignKey AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                fvalue = BaseUserRoleTable.GetDFKA(itemValue, BaseUserRoleTable.RoleID)
              End If
              ' Or is not short-circuiting here, but both operands are side-effect free, so the
              ' result is the same as OrElse.
              If (Not isExpandableNonCompositeForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                fvalue = itemValue.Format(BaseRoleTable.RoleName)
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

      ' The popup URL runs through the control's and then the page's expression evaluation before
      ' the query string is added. If it held "{" placeholders, EvaluateExpressions would need a
      ' record.
      Dim url As String = Me.ModifyRedirectUrl("../Role/Role-QuickSelector.aspx", "", True)
      url = Me.Page.ModifyRedirectUrl(url, "", True)
      ' Each picker option except the target client ID is encrypted with the page's Encrypt. The
      ' popup is told which field to show (RoleName), which to return (RoleID), and what the empty
      ' choice looks like.
      url = url & "?Target=" & Me.RoleID.ClientID & "&DFKA=" & Me.Page.Encrypt("RoleName", True) & "&IndexField=" & Me.Page.Encrypt("RoleID", True) & "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)

      ' AutoPostBack is passed as lowercase "true" or "false" so it is a valid JavaScript literal.
      ' The trailing "return false;" stops the browser's default click handling.
      Me.RoleID.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(Me.RoleID.AutoPostBack).ToLower() & ", event); return false;"
    End Sub

    ''' <summary>
    ''' Mirrors SetRoleID for the user selector, using the "UserId0" URL parameter and the user
    ''' table for the lookup.
    ''' </summary>
    Public Overridable Sub SetUserId0()
      Dim selectedValue As String = Nothing
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
        selectedValue = CType(Me.DataSource, BaseUserRoleRecord).UserId0.ToString
      Else
        selectedValue = EvaluateFormula("URL(""UserId0"")")
      End If

      If selectedValue Is Nothing OrElse selectedValue = "" Then
        MiscUtils.ResetSelectedItem(Me.UserId0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
      End If

      Me.UserId0.SetFieldMaxLength(50)

      Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
      Dim evaluator As FormulaEvaluator = New FormulaEvaluator()

      ' Same rule as for roles: a lookup only when the value is set and not already in the list by
      ' value or by text.
      If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.UserId0, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.UserId0, selectedValue) Then
        Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
        Dim whereClause As WhereClause = New WhereClause()
        filter.AddFilter(New ColumnValueFilter(BaseUserTable.UserId0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
        whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
        Try
          Dim itemValues() As UserRecord = BaseUserTable.GetRecords(whereClause, New OrderBy(False, False), 0, 1)
          Dim itemVariables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
          If Not itemValues Is Nothing AndAlso itemValues.Length = 1 Then
            Dim itemValue As UserRecord = itemValues(0)
            Dim cvalue As String = Nothing
            Dim fvalue As String = Nothing
            If itemValue.UserId0Specified Then
              cvalue = itemValue.UserId0.ToString()
              Dim isExpandableNonCompositeForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
              If isExpandableNonCompositeForeignKey AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                fvalue = BaseUserRoleTable.GetDFKA(itemValue, BaseUserRoleTable.UserId0)
              End If
              If (Not isExpandableNonCompositeForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                ' Unlike the role case, the fallback display text is the formatted user ID column,
                ' so without display-as the item text is the ID itself.
                fvalue = itemValue.Format(BaseUserTable.UserId0)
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

      Dim url As String = Me.ModifyRedirectUrl("../User/User-QuickSelector.aspx", "", True)
      url = Me.Page.ModifyRedirectUrl(url, "", True)
      ' The user popup gets a formula that shows last name, a comma and first name, instead of a
      ' display field. It returns the "UserID" field as the value.
      url = url & "?Target=" & Me.UserId0.ClientID & "&Formula=" & Me.Page.Encrypt("= Lastname + "", "" + Firstname", True) & "&IndexField=" & Me.Page.Encrypt("UserID", True) & "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)

      Me.UserId0.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(Me.UserId0.AutoPostBack).ToLower() & ", event); return false;"
    End Sub

    ''' <summary>
    ''' Empty by default. DataBind calls both label setters, so a subclass can fill RoleIDLabel or
    ''' UserIDLabel here.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel()
    End Sub

    Public Overridable Sub SetUserIDLabel()
    End Sub

#End Region


#Region "Generated event handlers that can be customized"
    Public Overridable Sub ResetControl()

    End Sub

#Region "format"
    ''' <summary>
    ''' Full overload that the shorter EvaluateFormula overloads end in. It evaluates a formula
    ''' against a record, with optional variables and an optional format.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If

      ' Variables are cleared first so that a caller-supplied evaluator reused across calls does
      ' not carry values from an earlier evaluation.
      e.Variables.Clear()

      If Not variables Is Nothing Then

        Dim varList As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator

        Do While varList.MoveNext()
          e.Variables.Add(varList.Current.Key, varList.Current.Value)
        Loop
      End If
      'DataSource Begin
      If dataSourceForEvaluate Is Nothing Then
        ' With no record given, the formula runs against this control's current DataSource, which
        ' may be Nothing before LoadData.
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      'DataSource End
      e.CallingControl = Me

      Dim o As Object = e.Evaluate(formula)

      ' A null result becomes an empty string, so callers such as SetRoleID can test for ""
      ' without a separate null check.
      If o Is Nothing Then
        Return ""
      End If

      If Not String.IsNullOrEmpty(format) Then
        ' The format is applied only when the formula does not call Format( itself, to avoid
        ' formatting a value twice. A blank or Nothing format returns the plain ToString result.
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return Data.BaseFormulaUtilsGEN.Format(o, format)
        End If
      End If

      Return o.ToString
    End Function

    ''' <summary>
    ''' The overloads below fill the missing arguments with Nothing and end in the six-argument
    ''' version. Only the (formula, includeDS) overload passes a caller-chosen includeDS; the others
    ''' pass True.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
#End Region

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' Empty by default. Control_PreRender calls it before any reload, so an override can register
    ''' postback triggers there.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    ''' <summary>
    ''' The save sequence is LoadData, Validate, read the UI into the record, then save. Loading
    ''' first makes the UI values land on the record named by RecordUniqueId or the query string,
    ''' not on a stale object.
    ''' </summary>
    Public Overridable Sub SaveData()

      ' If LoadData finds no match for the URL clause, DataSource keeps its earlier value and the
      ' UI values are parsed onto that.
      LoadData()
      Me.Validate()

      Me.GetUIData()

      ' Save runs only when parsing changed at least one column, so an unchanged form writes
      ' nothing.
      If Me.DataSource.IsAnyValueChanged Then

        Me.DataSource.Save()
      End If

      ' Both flags are raised even when nothing was saved. Control_PreRender reacts by reloading
      ' and rebinding.
      Me.DataChanged = True
      Me.ResetData = True

    End Sub

    ''' <summary>
    ''' The role is read before the user. Each getter parses the posted selector value into the
    ''' matching column of DataSource, which must already be loaded.
    ''' </summary>
    Public Overridable Sub GetUIData()

      Me.GetRoleID()
      Me.GetUserId0()
    End Sub

    Public Overridable Sub GetRoleID()
      ' The value comes from the page request for the selector, not from the control's in-memory
      ' list, so a value chosen in the popup is picked up.
      Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), Business.BaseUserRoleTable.RoleID)
    End Sub

    Public Overridable Sub GetUserId0()
      Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), Business.BaseUserRoleTable.UserId0)
    End Sub



    ''' <summary>
    ''' Builds the filter that LoadData uses when no record key is stored. It matches user-role rows
    ''' whose UserId0 equals the value passed in the encrypted "UserRole" parameter.
    ''' </summary>
    Public Overridable Overloads Function CreateWhereClause() As WhereClause
      Dim hasClauses As Boolean = False
      ' The table's shared inner filter is cleared, so a filter set elsewhere on the singleton
      ' does not narrow this query.
      UserRoleTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()


      Dim urlValue As String

      ' Returning Nothing here or after decryption tells LoadData to start a new record instead of
      ' querying.
      urlValue = Me.Page.Request.QueryString("UserRole")
      If urlValue Is Nothing OrElse urlValue.Trim = "" Then
        Return Nothing
      End If

      ' Decrypt the URL
      urlValue = Me.Page.Decrypt(urlValue)
      If urlValue Is Nothing OrElse urlValue.Trim = "" Then
        Return Nothing
      End If
      ' Save the query string value in a session variable.
      HttpContext.Current.Session("QueryString in Add-UserRole") = urlValue


      ' The decrypted value may be a full XML key, from which only its UserId0 column is taken, or
      ' a bare value used as is. For example, a bare "12" filters on UserId0 = 12.
      If KeyValue.IsXmlKey(urlValue) Then
        Dim keyVal As KeyValue = KeyValue.XmlToKey(urlValue)
        wc.iAND(BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, keyVal.GetColumnValueString(BaseUserRoleTable.UserId0))
      Else
        wc.iAND(BaseUserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, urlValue)
      End If

      Return wc
    End Function


    ''' <summary>
    ''' Search overload for text searches. It clears the shared inner filter and returns a
    ''' WhereClause with no filters added.
    ''' </summary>
    Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      Dim AppRelativeVirtualPath As String
      Dim hasValue As Boolean = False
      UserRoleTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()

      ' Get the name of the page.
      AppRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

      Return wc
    End Function


    ''' <summary>
    ''' Convenience overload that matches without stripping HTML.
    ''' </summary>
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

      Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)

    End Function

    ''' <summary>
    ''' Decides whether resultItem matches prefixText under the search mode and builds the text
    ''' shown in the suggestion list. It adds that text to resultList if new and reports whether it
    ''' did. wordStartPosition starts as the case-insensitive index of the prefix, or -1 when
    ''' absent.
    ''' </summary>
    Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

      If stripHTML Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
      End If

      'Return false if there is no match.
      Dim wordStartPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim DisplayString As String = ""
      Dim wordStartsWithStringIsTrue As Boolean = False
      Dim addedResultToList As Boolean = False
      ' AutoTypeAheadWordSeparators is joined into regex patterns as given, so it acts as pattern
      ' syntax; prefixText is escaped and matched literally.
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And wordStartPosition <> 0 Then

        ' wordstartsWith search handles special characters differently. For example, "wordstartingWith search will return both " strawberry bavarian cream" and "Lagerstroemia" im both have cream 
        'and strawberry will be returned for prefixText "str" because search begin with the beginning of a word and we are considering word to be be delimited by space character.  The 
        'wordstartsWith search handles this specially and ignores special characters and returns all words starting with search string.
        'It does this by searching starting with the entire string, then then sub parts of the string starting with the (space + prefix text).
        Dim substringsRegEx As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        ' In word-start mode a match of a separator followed by the prefix moves the start to that
        ' separator's index. The flag then marks the item as accepted even though the prefix is
        ' not at position 0.
        If (substringsRegEx.IsMatch(resultItem)) Then
          wordStartPosition = substringsRegEx.Match(resultItem).Index
          'wordstartswith flag is used to let the code know that special characters and space confuse this search. So, the normal test cannot be used to test and set the 
          ' last space after the first matching entity before the prefix text. To aid in that cause, this boolean is used.
          wordStartsWithStringIsTrue = True
        End If
        ' If the start still isn't on a space, it moves back to the beginning of the non-space run
        ' before the separator. The guard on -1 keeps the indexer in range when nothing matched.
        If wordStartPosition >= 0 AndAlso resultItem(wordStartPosition).ToString() <> " " Then
          Dim substringsRegEx1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If (substringsRegEx1.IsMatch(resultItem)) Then
            wordStartPosition = substringsRegEx1.Match(resultItem).Index
            wordStartsWithStringIsTrue = True
          End If
        End If

      End If

      ' An item is kept when the prefix starts the string, when word-start matching succeeded, or
      ' in anywhere-in-string mode. Otherwise the method returns False without touching the list.
      If (wordStartPosition = 0) Or wordStartsWithStringIsTrue Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        'check for where to put the matched word in the popup. 
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          'DisplayString begins with matched text and ends with space str + columnLength - space
          'First handle special case of"wordstartswith" processing. In wordsstartswith search, special characters are ignored. So leading punctuations are ommitted.
          'When search begins with search characters and then space, for eaxample, " strawberry"
          Dim substringsRegEx As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          ' In anywhere mode the start moves back to the beginning of the word holding the prefix.
          ' For example, "Senior Software Engineer" with prefix "soft" gives start 7.
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If (substringsRegEx.IsMatch(resultItem)) Then
              wordStartPosition = substringsRegEx.Match(resultItem).Index
              wordStartsWithStringIsTrue = True
            End If
          End If
          ' If the rest of the string fits, it is shown from the start. With columnLength 50 the
          ' example shows "Software Engineer" (24 − 7 = 17 characters). Longer tails are cut to
          ' whole words within columnLength.
          If Len(resultItem) - (wordStartPosition) <= (columnLength) Then
            If wordStartPosition = 0 Then
              DisplayString = resultItem
            Else
              DisplayString = resultItem.Substring((wordStartPosition))
            End If
          Else
            'End of string is more than columnLength so need to save on space, use word boundary on end of string so that partial words are not displayed.
            'Truncation is at end of string, so search backwards from string end until space or end of string occurs.
            DisplayString = StringUtils.GetSubstringWithWholeWords(resultItem, wordStartPosition, wordStartPosition + columnLength, StringUtils.Direction.Forward)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          'Display Text should be in the middle of long text.
          Dim remainder As Integer = CType(columnLength / 2, Integer)
          ' remainder is half of columnLength, rounded by CType. The cases are: the whole string
          ' fits; the match sits near the end, so the last columnLength characters are shown; the
          ' match is within remainder of the start, so the first columnLength are shown; otherwise
          ' a window starting remainder characters before the match is shown.
          If Len(resultItem) <= columnLength Then
            DisplayString = resultItem
          ElseIf (wordStartPosition + Len(prefixText)) >= Len(resultItem) - 1 OrElse Len(resultItem) - wordStartPosition < remainder Then
            DisplayString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
          ElseIf wordStartPosition <= remainder Then
            DisplayString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
          Else
            DisplayString = StringUtils.GetSubstringWithWholeWords(resultItem, wordStartPosition - remainder, wordStartPosition - remainder + columnLength, StringUtils.Direction.Both)
          End If
        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          'End Of matched String or ending with DisplayString.
          'search for one space after the the first matching entity before the prefix text. xxxxxprefixText[space]xxxxxxx or to the end of string 
          Dim substringsRegEx As Regex = New Regex("\s", RegexOptions.IgnoreCase)
          ' Move to the first whitespace after the end of the match, so the shown text ends with the
          ' matched word.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(wordStartPosition, 0), StringComparison.CurrentCultureIgnoreCase)
          ' The scan for the next whitespace starts just past the matched prefix, or one past the
          ' start when the prefix isn't found there. In the "Senior Software Engineer" example the
          ' match is at 7, so the scan starts at 11 and finds the space at 15.
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), wordStartPosition + 1) Else endOfMatch = wordStartPosition + 1
          ' With no whitespace after the match, the display ends at the string's end.
          If (substringsRegEx.IsMatch(resultItem, endOfMatch)) Then
            wordStartPosition = substringsRegEx.Match(resultItem, endOfMatch).Index
          Else
            wordStartPosition = resultItem.Length
          End If

          ' The end position is clamped to the string length so the Substring below stays in
          ' range.
          If wordStartPosition > Len(resultItem) Then
            wordStartPosition = Len(resultItem)
          End If
          'ending with DisplayString ends with str + columnLength + space
          If wordStartPosition <= columnLength Then
            ' Short prefixes are shown from the start. With columnLength 20 the example gives
            ' "Senior Software". With columnLength 10 a whole-word window from 5 to 15, cut
            ' backward, is used instead.
            DisplayString = resultItem.Substring(0, wordStartPosition)
          Else
            DisplayString = StringUtils.GetSubstringWithWholeWords(resultItem, wordStartPosition - columnLength, wordStartPosition, StringUtils.Direction.Backward)
          End If
        End If

        'Now make sure that the search beings with the prefixText.  
        Dim wordStartPosition1 As Integer = DisplayString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
        ' Truncation can cut the prefix out of the shown text. Such items are rejected so every
        ' suggestion visibly contains what was typed.
        If wordStartPosition1 < 0 Then
          Return False
        End If

        ' remove anything after a new line, including the new line character
        Dim lineWordStartPosition As Integer = -1
        ' Text from the first CRLF or LF at or after the match onward is dropped, keeping the
        ' suggestion on one line.
        Dim regExNewLineEnd As Regex = New Regex("(" & Chr(13) & Chr(10) & "|" & vbLf & ")", RegexOptions.IgnoreCase)
        If regExNewLineEnd.IsMatch(DisplayString, wordStartPosition1) Then
          lineWordStartPosition = regExNewLineEnd.Match(DisplayString, wordStartPosition1).Index
        End If
        If lineWordStartPosition > -1 Then
          DisplayString = DisplayString.Substring(0, lineWordStartPosition)
        End If

        ' remove anything before a new line, not including the new line.  
        Dim lineWordStartPosition2 As Integer = -1
        ' Scanning right to left from the match position finds the last line break before it. The
        ' text after that break is kept.
        Dim regExNewLineBeginning As Regex = New Regex("(" & Chr(13) & Chr(10) & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        If regExNewLineBeginning.IsMatch(DisplayString, wordStartPosition1) Then
          lineWordStartPosition2 = regExNewLineBeginning.Match(DisplayString, wordStartPosition1).Index
        End If
        If lineWordStartPosition2 > -1 Then
          ' The match is taken again to get the break's length, 2 for CRLF and 1 for LF, so the
          ' break itself is removed too.
          DisplayString = DisplayString.Substring(lineWordStartPosition2 + regExNewLineBeginning.Match(DisplayString, wordStartPosition1).Length)
        End If

        'Make sure that the string is not a duplicate before adding.
        If Not String.IsNullOrEmpty(DisplayString) AndAlso Not resultList.Contains(DisplayString) Then
          ' Only non-empty text not already listed is added. The return value tells the caller
          ' whether this item contributed a suggestion.
          resultList.Add(DisplayString)
          addedResultToList = True
        End If
      End If
      Return addedResultToList
    End Function



    ''' <summary>
    ''' Empty by default. SaveData calls it before reading the UI, so an override that throws stops
    ''' the save before anything is parsed or written.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub


    ''' <summary>
    ''' Deletes the stored record by key. A new record has nothing in the database yet, so the
    ''' method returns without doing anything.
    ''' </summary>
    Public Overridable Sub Delete()
      If (Me.IsNewRecord) Then
        Return
      End If

      ' RecordUniqueId holds the XML key set by DataBind. It must be non-empty here, since it is
      ' parsed straight into a key.
      Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
      Business.BaseUserRoleTable.DeleteRecord(pk)


    End Sub


    ''' <summary>
    ''' Runs late in the page cycle, after event handlers such as a save, so data changed during the
    ''' request is reloaded before rendering.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        ' The transaction is opened before any reload and closed in Finally, so it ends even when
        ' loading or binding throws.
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        ' A reload happens only without an earlier page error and only for a refresh, a save
        ' (DataChanged) or a requested reset. Otherwise the controls keep their posted state.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data and update the controls if:
          '	1. The page was refreshed.
          '	2. The setting for the data in the page changed (data was saved, or primary key was changed via a dependancy.
          '	3. The data was reset by the user.  Merge region.
          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        ' Errors are not rethrown; the message is shown to the user as a script alert registered
        ' under the "BUTTON_CLICK_MESSAGE" key.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub


    ' save control state
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores the flags written by SaveViewState. Missing or blank entries leave the current
    ''' values unchanged.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim val As String
      val = CType(ViewState("IsNewRecord"), String)
      If (Not val Is Nothing) AndAlso (val.Trim <> "") Then
        ' The flag is stored as Boolean.ToString, "True" or "False", which Boolean.Parse reads
        ' back.
        Me.IsNewRecord = Boolean.Parse(val)
      End If

      val = CType(ViewState("CheckSum"), String)
      If Not val Is Nothing AndAlso val.Trim <> "" Then
        Me.CheckSum = val
      End If
    End Sub


    Protected Overrides Function SaveViewState() As Object
      ' The values are written to ViewState before the base call so they are part of the state it
      ' returns.
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = Me.CheckSum

      Return MyBase.SaveViewState()
    End Function

#End Region

#End Region

#Region "Event Handler Delegation"
    ''' <summary>
    ''' Empty handlers wired in Control_Load; override them to react when the user changes either
    ''' selector.
    ''' </summary>
    Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

#End Region

#Region "Helper Properties"


    ''' <summary>
    ''' Exposes this control's EvaluateFormula through the data layer's delegate type, so other code
    ''' can evaluate formulas in this control's context.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return _PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        _PreviousUIData = value
      End Set
    End Property
    Private _PreviousUIData As Hashtable = New Hashtable()

    ''' <summary>
    ''' Kept in ViewState under a control-specific key, so the loaded record's key survives
    ''' postbacks and LoadData can reload it.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CType(ViewState("BaseUserRoleRecordControl_Rec"), String)
      End Get
      Set(ByVal value As String)
        ViewState("BaseUserRoleRecordControl_Rec") = value
      End Set
    End Property

    ''' <summary>
    ''' Typed view of the base class's _DataSource. The setter stores into the same field, so
    ''' base-class code sees the same record.
    ''' </summary>
    Public Shadows Property DataSource() As Business.UserRoleRecord
      Get
        Return CType(_DataSource, Business.UserRoleRecord)
      End Get
      Set(ByVal value As Business.UserRoleRecord)
        _DataSource = CType(value, Business.UserRoleRecord)
      End Set
    End Property


    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set(value As String)
        _checkSum = value
      End Set
    End Property
    Private _checkSum As String


    ' Declared as read/write property so that the value 
    ' can be changed easily.
    Public Property TotalPages() As Integer
      Get
        Return _TotalPages
      End Get
      Set(ByVal value As Integer)
        _TotalPages = value
      End Set
    End Property
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
      Get
        Return _PageIndex
      End Get
      Set(ByVal value As Integer)
        _PageIndex = value
      End Set
    End Property
    Private _PageIndex As Integer

    Public Property PageSize() As Integer
      Get
        Return _PageSize
      End Get
      Set(ByVal value As Integer)
        _PageSize = value
      End Set
    End Property
    Private _PageSize As Integer

    ''' <summary>
    ''' Setting this also recomputes TotalPages when PageSize is positive, so PageSize must be set
    ''' first. For example, 25 records with PageSize 10 gives Ceiling(2.5) = 3 pages; with PageSize
    ''' 0 TotalPages is left unchanged.
    ''' </summary>
    Public Property TotalRecords() As Integer
      Get
        Return _TotalRecords
      End Get
      Set(ByVal value As Integer)
        If PageSize > 0 Then
          TotalPages = CInt(Math.Ceiling(value / PageSize))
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

    ''' <summary>
    ''' The control tree is searched by ID on every access with no caching, so repeated use in one
    ''' method repeats the search.
    ''' </summary>
    Public ReadOnly Property RoleID() As BaseClasses.Web.UI.WebControls.QuickSelector
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), BaseClasses.Web.UI.WebControls.QuickSelector)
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

    Public ReadOnly Property UserId0() As BaseClasses.Web.UI.WebControls.QuickSelector
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), BaseClasses.Web.UI.WebControls.QuickSelector)
      End Get
    End Property

    Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    ''' <summary>
    ''' Both overloads pass the URL to the page's expression evaluation with this control as
    ''' context, which leads back to this control's EvaluateExpressions for record values.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As Business.UserRoleRecord = Nothing
      ' Errors from GetRecord are swallowed, leaving rec Nothing. That matters only when the URL
      ' has "{" placeholders, which need a record and raise the localized error.
      Try
        rec = Me.GetRecord
      Catch
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As Business.UserRoleRecord = Nothing
      Try
        rec = Me.GetRecord
      Catch
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      ' Without session values the five-argument overload is called with False. With them, the
      ' four-argument overload is used.
      If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function

    ' Get the currently loaded record.
    Public Overridable Function GetRecord() As Business.UserRoleRecord
      ' A blank new record is returned when none is loaded or kept in RecordUniqueId, so callers
      ' never get Nothing from this method.
      If Me.DataSource IsNot Nothing Then
        ' The loaded DataSource takes priority; the stored key is used only when nothing is
        ' loaded.
        Return Me.DataSource
      End If
      If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        ' The record is re-read from the database on each such call, not cached in DataSource.
        Return Business.BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
      End If

      Return New Business.UserRoleRecord
    End Function

    ''' <summary>
    ''' Typed view of the hosting page, needed for Encrypt, Decrypt, resource lookup and the error
    ''' flags used here. It assumes the page derives from BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

#End Region
  End Class

End Namespace
