' Manages one Departments record on an add page. It finds the record by the RecordUniqueId kept in
' ViewState or, failing that, by a key in the "Departments" query string, and binds its Name into
' a text box. On save it reads Name and any uploaded Photo back onto the record, writes it only
' when a value changed, and then saves the JobOpenings table control found on the page. PreRender
' reloads and rebinds inside a database transaction after a refresh or a save, and ViewState
' carries IsNewRecord, CheckSum and RecordUniqueId across postbacks. It also evaluates formulas
' against the record and trims type-ahead suggestions to a display window.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Web.UI
Imports BaseClasses.Utils

#End Region


Namespace Controls.Add_Departments

  ''' <summary>
  ''' Typed record control over DepartmentsRecord, whose DataSource, RecordUniqueId and Page members
  ''' shadow or extend the base application record control.
  ''' </summary>
  Public Class BaseDepartmentsRecordControl
    Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Section 2: Do not modify this section."

    'delegete for the evaulate formula call
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

    ''' <summary>
    ''' Backing store for PreviousUIData, created empty so the getter returns a Hashtable until a
    ''' caller replaces it.
    ''' </summary>
    Private _PreviousUIData As New System.Collections.Hashtable
#End Region

#Region "Section 3: Do not modify this section."

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

#End Region

#Region "Section 4: Do not modify this section."

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Event wiring is not kept across postbacks, so the handler is attached on each load, and
      ' SetName attaches it again whenever the control is bound.
      AddHandler Me.Name.TextChanged, AddressOf Name_TextChanged
    End Sub

#End Region

#Region "Section 5: Do not modify this section."

    ''' <summary>
    ''' Sets DataSource from one of three sources in order: the kept RecordUniqueId, then the where
    ''' clause built from the query string, then a blank record when no clause can be built.
    ''' </summary>
    Public Overridable Sub LoadData()
      ' Read data from database. Returns an empty record if no record is found.
      If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
        DataSource = DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
        Return
      End If

      Dim wc As WhereClause = Me.CreateWhereClause

      ' CreateWhereClause returns Nothing when the query string value is missing or blank before
      ' or after decryption, which leads to a new empty record here.
      If wc Is Nothing OrElse Not wc.RunQuery Then
        'Initialize an empty record
        DataSource = new DepartmentsRecord()
        Return
      End If

      ' Retrieve the record from the database
      Dim recList() As DepartmentsRecord = DepartmentsTable.GetRecords(wc, Nothing, 0, 2)
      ' With no match, DataSource keeps whatever it held before, which may be Nothing, and in that
      ' case DataBind stops at its Nothing check.
      If recList.Length = 0 Then
        wc.RunQuery = False
        Return
      End If

      ' Only the first matching row is used, and any second row returned is ignored.
      DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), DepartmentsRecord)

    End Sub
    
#End Region

#Region "Section 6: Do not modify this section."

    ''' <summary>
    ''' Runs the base bind and clears saved session controls, then stops if there is no record. It
    ''' then pushes field values into the UI and records whether the record is new, so that the next
    ''' postback can reload it by id.
    ''' </summary>
    Public Overrides Sub DataBind()
      MyBase.DataBind()
      Me.ClearControlsFromSession()
      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then Return
      Me.SetName()
      Me.SetNameLabel()
      Me.SetPhotoLabel()

      ' Load data for each record and table UI control.
      ' Ordering is important because child controls get 
      ' their parent ids from their parent UI controls.

      ' It is important to note that only controls which bind 
      'the dropdowns or perform database-specific 
      'activities need to be set in the DataBind() method.

      ' Save the current uniquerecordid in the ViewState.
      ' It will be used to identify the selected record when the user clicks Add/Cancel button
      Me.IsNewRecord = True
      ' For an existing record, storing its id as XML lets LoadData, Delete and GetRecord on the
      ' next request fetch it directly instead of re-reading the query string.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        If Me.DataSource.GetID IsNot Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
        End If
      End If
      ' JobOpenings table
      Dim ctlJobOpeningsTable As JobOpeningsTableControl
      Dim bFoundCtlJobOpeningsTable As Boolean = False
      ctlJobOpeningsTable = CType(MiscUtils.FindControlRecursively(MyBase.Page, "JobOpeningsTableControl"), JobOpeningsTableControl)
      ' The flag is never set to True, so the child table is reset only when the page reports a
      ' refresh.
      If bFoundCtlJobOpeningsTable OrElse Page.IsPageRefresh Then
        ctlJobOpeningsTable.ResetControl()
      End If
      Page.SetControl("JobOpeningsTableControl")

      
    End Sub

#End Region

#Region "Section 7: Do not modify this section."

    Public Overridable Sub SetName()
      ' Shows the record's own formatted Name when that field is specified, and otherwise the
      ' column default formatted the same way, so a blank record still shows the default.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.NameSpecified = True Then
        Dim formattedValue As String = Me.DataSource.Format(DepartmentsTable.Name)
        Me.Name.Text = formattedValue
      Else
        Me.Name.Text = DepartmentsTable.Name.Format(DepartmentsTable.Name.DefaultValue)
      End If
      AddHandler Me.Name.TextChanged, AddressOf Name_TextChanged
    End Sub

#End Region

#Region "Section 8: Do not modify this section."

    Public Overridable Sub SetNameLabel()

    End Sub

    Public Overridable Sub SetPhotoLabel()

    End Sub

#End Region

    Public Overridable Sub ResetControl()

    End Sub

#Region "Section 9: Do not modify this section."
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord, ByVal format As String, ByVal variables as system.Collections.Generic.IDictionary(Of String, object), ByVal  includeDS as Boolean, ByVal e As FormulaEvaluator) As String
      ' Every shorter overload forwards here. A caller may pass a reused evaluator, and Nothing
      ' makes a fresh one.
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If
      ' Clearing first keeps variables left in a reused evaluator from leaking into this
      ' evaluation.
      e.Variables.Clear()
      If Not variables Is Nothing Then
        For Each kvp As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If
      
      ' With no record given, formulas resolve field references against this control's own
      ' DataSource.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      
      e.CallingControl = Me
      Dim res As Object = e.Evaluate(formula)
      ' A formula that evaluates to Nothing yields an empty string, and the format is never
      ' applied to it.
      If res Is Nothing Then Return ""
      If Not string.IsNullOrEmpty(format) Then
        ' The format is applied only when the formula does not already call Format(. For example,
        ' a format given with a formula containing "Format(" returns the result's plain ToString.
        If string.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return BaseFormulaUtilsGEN.Format(res, format)
        End If
      End If
      Return res.ToString  
    End Function

    ''' <summary>
    ''' The shorter overloads below fill the omitted arguments with Nothing, includeDS True and a
    ''' new evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord, Byval format as String, ByVal variables as system.Collections.Generic.IDictionary(Of String, object), ByVal includeDS as Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord, Byval format as String, ByVal variables as system.Collections.Generic.IDictionary(Of String, object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord, Byval format as String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, true, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord, Byval variables as system.Collections.Generic.IDictionary(Of String, object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate as BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS as Boolean) As String
      Return EvaluateFormula(formula, nothing, Nothing, Nothing, includeDS, nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, nothing, Nothing, Nothing, true, nothing)
    End Function

#End Region

#Region "Section 10: Do not modify this section."

    Public Overridable Sub RegisterPostback()

    End Sub

#End Region

#Region "Section 11: Do not modify this section."

    ''' <summary>
    ''' Save order matters. LoadData first re-fetches the current record by id or URL key, then
    ''' Validate runs, and only then are UI values parsed onto that record. The child table is saved
    ''' after the parent record.
    ''' </summary>
    Public Overridable Sub SaveData()
      ' Load the Save Data

      Me.LoadData()
      Me.Validate()
      Me.GetUIData()
      
      ' A record with no changed values is not written, but the flags below are still set.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
      End If
      ' These flags make Control_PreRender reload and rebind the control after the save.
      Me.DataChanged = True
      Me.ResetData = True


        ' in this save, we also save the child table control.
        Dim ctlJobOpeningsTable As JobOpeningsTableControl
        ctlJobOpeningsTable = CType(MiscUtils.FindControlRecursively(MyBase.Page, "JobOpeningsTableControl"), JobOpeningsTableControl)
        ctlJobOpeningsTable.SaveData()
    End Sub

#End Region

#Region "Section 12: Customize as needed."

    Public Overridable Sub GetUIData()
      Me.GetName()
      Me.GetPhoto()
    End Sub

#End Region

#Region "Section 13: Do not modify this section."

    Public Overridable Sub GetName()

      ' Parsing converts the text box string into the Name column's type on the record, marking it
      ' changed only if the value differs.
      Me.DataSource.Parse(Me.Name.Text, DepartmentsTable.Name)
    End Sub
#End Region

#Region "Section 14: Do not modify this section."

    Public Overridable Sub GetPhoto()

    ' Only a posted file with a non-empty name and non-zero length is stored. An empty upload
    ' field therefore leaves any existing Photo value on the record untouched.
    If Not(Photo.PostedFile Is Nothing) AndAlso Photo.PostedFile.FileName.Length > 0 AndAlso Photo.PostedFile.ContentLength > 0 Then
      Dim fileContent AS Byte() = MiscUtils.GetFileContent(Photo.PostedFile)
      Me.DataSource.Parse(fileContent, DepartmentsTable.Photo)
    End If

    End Sub
#End Region

#Region "Section 15: Modify the CreateWhereClause function as needed."

    ''' <summary>
    ''' Builds the load filter from the encrypted "Departments" query string value and clears the
    ''' shared table's InnerFilter first. It returns Nothing when there is no usable value, and
    ''' otherwise a clause of the form ID0 equals the key.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
      ' This CreateWhereClause is used for loading the data.
      ' Create a where clause for the filter DepartmentsTable.Instance.InnerFilter.
      ' This function is called by the LoadData method to populate the page.
      Dim fromUrl As Boolean = False
      Dim fromSession As Boolean = False
      DepartmentsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()

        Dim urlValue As String = Me.Page.Request.QueryString("Departments")
        
        'Clear Filters
        If (urlValue Is Nothing OrElse urlValue.Trim() = "") Then Return Nothing
        
        ' A value that decrypts to blank is treated the same as a missing one.
        urlValue = Page.Decrypt(urlValue)
        If (urlValue Is Nothing OrElse urlValue.Trim() = "") Then Return Nothing

        ' The decrypted key is also kept in session under a page-specific name.
        HttpContext.Current.Session("QueryString in Add-Departments") = urlValue
        
        
        ' The key may arrive either as an XML key, from which the ID0 column value is extracted,
        ' or as a bare id compared directly.
        If BaseClasses.Data.KeyValue.IsXmlKey(urlValue) Then
          Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(urlValue)
       
          wc.iAND(DepartmentsTable.ID0, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValueString(DepartmentsTable.ID0))
        Else
          wc.iAND(DepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, urlValue)
        End If
        
              Return wc

    End Function

    ''' <summary>
    ''' Search overload: it clears InnerFilter and returns a where clause with no conditions, so a
    ''' search matches every record.
    ''' </summary>
    Public Overridable Function CreateWhereClause( ByVal searchText as String,
                                                   ByVal fromSearchControl As String,
                                                   ByVal AutoTypeAheadSearch  As String,
                                                   ByVal AutoTypeAheadWordSeparators  As String) As WhereClause
      'CreateWhereClause is used for searching.
      ' Create a where clause for the filter DepartmentsTable.Instance.InnerFilter.
      ' searchText is used only when called from dynamic query.
      ' It is the text typed into the search panel on the page.
      DepartmentsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      Dim fromUrl As Boolean = False
      Dim fromSession As Boolean = False


      Dim path As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"),String)

      Return wc
    End Function

    Public Overridable Function FormatSuggestions( ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer,ByVal  AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As System.Collections.ArrayList) As Boolean
      ' Convenience overload that leaves HTML in place.
      Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Decides whether resultItem yields a suggestion for prefixText. It locates the match by the
    ''' search mode, cuts a window of about columnLength characters by the display mode, narrows it
    ''' to the single line holding the match, and adds it to resultList if it is new. It returns
    ''' True only when something was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions( ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer,ByVal  AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String, ByVal resultList As System.Collections.ArrayList, BYVal stripHTML As Boolean) As Boolean


      If stripHTML Then
        prefixText = StringUtils.ConvertHTMLToPlainText(prefixText) 
        resultItem = StringUtils.ConvertHTMLToPlainText(resultItem) 
      End If
      
      ' Case-insensitive position of the prefix under the current culture, or -1 when the item
      ' does not contain it.
      Dim pos As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim searchResult As String = ""
      Dim atMatchedString As Boolean = False
      Dim add As Boolean = False

      
      ' In word-start mode, a match not at position 0 only counts when it follows a separator.
      If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And Not (pos = 0) Then
        
        ' AutoTypeAheadWordSeparators is inserted unescaped, so it must already be a valid regex
        ' fragment such as a character class. For example, with separators "[ ]" and prefix "res",
        ' the item "Human Resources" matches at 5, the space.
        Dim spaceSearch As New System.Text.RegularExpressions.Regex((AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        
        If spaceSearch.IsMatch(resultItem) Then
          pos = spaceSearch.Match(resultItem).Index
          atMatchedString = True
        End If

        ' When the match begins on a non-space separator, pos moves back to the start of the
        ' non-space run that contains it.
        If pos >= 0 AndAlso Not (resultItem(pos).ToString = " ") Then
          Dim spaceSearch2 As New System.Text.RegularExpressions.Regex(("\S*" + (AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText))), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If spaceSearch2.IsMatch(resultItem) Then
            pos = spaceSearch2.Match(resultItem).Index
            atMatchedString = True
          End If
        End If
        
      End If
      
      ' A suggestion is built only for a match at the very start, a confirmed word-start match, or
      ' any item in anywhere-in-string mode. Otherwise nothing is added and False is returned.
      If (pos = 0) Or atMatchedString Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        ' The window starts at the match. In anywhere mode it first moves back to the start of the
        ' word holding the match: "Human Resources" with prefix "sour" gives pos 6, and with
        ' columnLength 20 the window is "Resources".
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          Dim spaceSearch3 As New System.Text.RegularExpressions.Regex(("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso spaceSearch3.IsMatch(resultItem) Then
            pos = spaceSearch3.Match(resultItem).Index
            atMatchedString = True
          End If
          
          If (Len(resultItem) - pos) <= columnLength Then
            If pos = 0 Then
              searchResult = resultItem
            Else
              searchResult = resultItem.Substring(pos)
            End If
          Else
            
          ' Longer tails are cut to roughly columnLength characters from pos without splitting
          ' words.
          searchResult = StringUtils.GetSubstringWithWholeWords(resultItem, pos, (pos + columnLength), StringUtils.Direction.Forward)

          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

          ' Half the window width, rounded by the Integer conversion. For columnLength 10 this is
          ' 5.
          Dim midLen As Integer = CType(columnLength / 2,Integer)

          If (Len(resultItem) <= columnLength) Then
            searchResult = resultItem
          Else

            ' Cases: a match near the end takes the last columnLength characters, and a match in
            ' the first half takes the first columnLength. Any other match is roughly centred. For
            ' example, length 40, columnLength 10 and pos 20 give a window from 15 to 25.
            If ((((pos + Len(prefixText)) >= (Len(resultItem) - 1)) OrElse ((Len(resultItem) - pos) < midLen))) Then
              
            searchResult = StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) - columnLength), (Len(resultItem) - 1), StringUtils.Direction.Backward)

            Else

              If (pos <= midLen) Then
                
            searchResult = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)

              Else
              
            searchResult = StringUtils.GetSubstringWithWholeWords(resultItem, (pos - midLen), ((pos - midLen) + columnLength), StringUtils.Direction.Both)

              End If
            End If
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

          ' Moves pos to the first whitespace after the match, or to the end of the item. Example:
          ' "Human Resources" with prefix "hum" and columnLength 10 moves pos to 5 and yields
          ' "Human".
          Dim spaceSearch4 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          ' The search starts at pos, clamped to 0, and the end is then forced past pos so the
          ' whitespace search always moves forward.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(pos, 0), StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), pos + 1) Else endOfMatch = pos + 1
          If (spaceSearch4.IsMatch(resultItem, endOfMatch)) Then
            pos = spaceSearch4.Match(resultItem, endOfMatch).Index
          Else
            pos = resultItem.Length
          End If

          
          ' The window ends at the word end. If that lies within columnLength it starts at 0,
          ' otherwise it takes the last columnLength characters before it.
          If (pos > Len(resultItem)) Then pos = Len(resultItem)
          If (pos <= columnLength) Then
            searchResult = resultItem.Substring(0, pos)
          Else
            
            searchResult = StringUtils.GetSubstringWithWholeWords(resultItem, (pos - columnLength), pos, StringUtils.Direction.Backward)

          End If
        End If
        
        ' Word trimming can drop the prefix from the window, and in that case no suggestion is
        ' produced.
        Dim prefixPos As Integer = searchResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
        If prefixPos < 0 Then Return False

        Dim newRegexForSearch As New System.Text.RegularExpressions.Regex(("(\r\n|\n)"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim foundIndex1 As Integer = -1
        
        ' Cuts at the first line break after the match. prefixPos stays valid because the cut
        ' point is never before it.
        If (newRegexForSearch.IsMatch(searchResult, prefixPos)) Then
          foundIndex1 = newRegexForSearch.Match(searchResult, prefixPos).Index
        End If

        If (foundIndex1 > -1) Then
          searchResult = searchResult.Substring(0, foundIndex1)
        End If

        
        Dim singleLineRegex As New System.Text.RegularExpressions.Regex(("(\r\n|\n)"), (System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft))
        Dim foundIndex2 As Integer = -1
    
        ' The right-to-left search from prefixPos finds the last line break before the match.
        ' "Dept A" + line feed + "Human Resources" with prefix "hum" has prefixPos 7 and break 6,
        ' leaving "Human Resources".
        If (singleLineRegex.IsMatch(searchResult, prefixPos)) Then
          foundIndex2 = singleLineRegex.Match(searchResult, prefixPos).Index
        End If

        
        If (foundIndex2 > -1) Then
          searchResult = searchResult.Substring((foundIndex2 + singleLineRegex.Match(searchResult, prefixPos).Length))
        End If

        
        ' Duplicate and empty windows are skipped, so the same text is listed only once.
        If Not (String.IsNullOrEmpty(searchResult)) AndAlso Not (resultList.Contains(searchResult)) Then
          resultList.Add(searchResult)
          add = True
        End If
      End If
      
      Return add
    End Function

#End Region

#Region "Section 16: Do not modify this section."

    Public Overridable Sub Validate()

    End Sub

#End Region

#Region "Section 17: Do not modify this section."

    Public Overridable Sub Delete()

      ' A new record has nothing stored to delete. Otherwise the key comes from RecordUniqueId,
      ' which DataBind sets for existing records.
      If Me.IsNewRecord Then Return
      Dim pk As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      DepartmentsTable.DeleteRecord(pk)
    End Sub

#End Region

#Region "Section 18: Do not modify this section."

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

      Try
        ' The reload below runs inside this transaction, and Finally ends it whether or not an
        ' exception occurred.
        DbUtils.StartTransaction

        Me.RegisterPostback()

        ' Reloading is skipped while the page reports an error, so the values the user entered
        ' stay on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data if there is no error on the page and a postback
          ' has occured. Ideally, LoadData should be called in the Page.PreRender
          ' event but there are usually many event handlers on the page and the 
          ' order of execution may cause this method to get called before all the
          ' event handlers have finished execution. For example, if a user changes
          ' a certain value in one control and it causes some other controls to be 
          ' updated. And, assume that the PreRender method gets called before
          ' the event handler. In this case, if LoadData is called in PreRender
          ' then the changes made by the user in the event handler will not be
          ' visible (and may even get overridden by stale values) when the page
          ' is displayed. Therefore, LoadData is called in PreRender only if
          ' it is critical to page execution. Otherwise, it is called at the 
          ' beginning of the next postback.

          Me.LoadData()
          Me.DataBind()
        End If
      Catch ex As Exception
        ' Exceptions during reload or bind are shown to the user as a script alert instead of
        ' propagating.
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try

    End Sub
#End Region

#Region "Section 19: Do not modify this section."

    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores the values written by SaveViewState. Missing or blank entries leave the current
    ''' IsNewRecord and CheckSum as they are.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
      If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
        ' The stored text comes from Boolean.ToString, so it is "True" or "False" and parses back
        ' exactly.
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If
      Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
      If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
        Me.CheckSum = myCheckSum
      End If
      
    End Sub

    Protected Overrides Function SaveViewState() As Object
      ' Written before the base call so both entries are included in the state it returns.
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      Me.ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Section 21: Modify this section to add event handlers for postback controls  and other code as needed."

    ''' <summary>
    ''' Handler attached in Control_Load and SetName; it currently does nothing.
    ''' </summary>
    Protected Overridable Sub Name_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal Value As Hashtable)
        Me._PreviousUIData = Value
      End Set
    End Property

    'PUBLIC PROPERTY: RecordUniqueId
    Public Property RecordUniqueId() As String
      Get
        ' Kept in ViewState, so the record identity survives postbacks. DataBind sets it for
        ' existing records, and LoadData, Delete and GetRecord read it.
        Return CType(Me.ViewState("BaseDepartmentsRecordControl_Rec"), String)
      End Get

      Set(ByVal Value As String)
        Me.ViewState("BaseDepartmentsRecordControl_Rec") = Value
      End Set
    End Property

    'PUBLIC PROPERTY: DataSource
    Public Shadows Property DataSource() As DepartmentsRecord
      Get
        ' The base field is cast to DepartmentsRecord, so any other record type stored there
        ' raises an invalid cast.
        Return CType(Me._DataSource, DepartmentsRecord)
      End Get

      Set(ByVal Value As DepartmentsRecord)
        Me._DataSource = Value
      End Set
    End Property

    Private _checkSum As String
    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(value As String)
        Me._checkSum = value
      End Set
    End Property

#End Region

#Region "Section 22: Modify this section to redirect to different pages based on your model."


    'PUBLIC PROPERTY: TotalPages
    Private _TotalPages As System.Int32
    Public Property TotalPages() As System.Int32
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal Value As Integer)
        Me._TotalPages = Value
      End Set
    End Property

    'PUBLIC PROPERTY: PageIndex
  
    Private _PageIndex As System.Int32
    Public Property PageIndex() As System.Int32
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal Value As Integer)
        Me._PageIndex = Value
      End Set
    End Property

      'PUBLIC PROPERTY: PageSize
  
  Private _PageSize As System.Int32
  Public Property PageSize() As System.Int32
      Get
        Return Me._PageSize
      End Get
      Set(ByVal Value As Integer)
        Me._PageSize = Value
      End Set
    End Property

    'PUBLIC PROPERTY: TotalRecords
    Private _TotalRecords As System.Int32
    Public Property TotalRecords() As System.Int32
      Get
        Return Me._TotalRecords
      End Get
      Set(ByVal Value As Integer)
        ' TotalPages is recalculated only when PageSize is already positive, so PageSize must be
        ' set first. For example, 45 records with PageSize 10 gives Ceiling(4.5) = 5 pages.
        If Me.PageSize > 0 Then
          Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
        End If 
        Me._TotalRecords = Value
      End Set
    End Property

    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal Value As Boolean)
        Me._DisplayLastPage = Value
      End Set
    End Property

#End Region

#Region "Section 23: Do not modify this section."

    Public ReadOnly Property Name() As System.Web.UI.WebControls.TextBox
      Get
        ' Each access searches the control tree again, and it returns Nothing when no control with
        ' that id exists.
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "Name"), System.Web.UI.WebControls.TextBox)
      End Get
    End Property
    Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "NameLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "Photo"), System.Web.UI.WebControls.FileUpload)
      End Get
    End Property
    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "PhotoLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively((Me), "Title"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

#End Region

#Region "Section 24: Do not modify this section."

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      ' Placeholder expansion is delegated to the page, which receives this control as the record
      ' source.
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As Business.DepartmentsRecord = Nothing
      Try
        ' A failure while fetching the record is swallowed here and handled by the check that
        ' follows.
        rec = Me.GetRecord
      Catch ex As Exception
      End Try
      ' A URL containing "{" holds record placeholders, so it cannot be expanded without a record
      ' and raises a localized error instead.
      if rec Is Nothing AndAlso url.IndexOf("{") >=0 Then
        ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As Business.DepartmentsRecord = Nothing
      Try
        rec = Me.GetRecord
      Catch ex As Exception
      End Try
      if rec Is Nothing AndAlso url.IndexOf("{") >=0 Then
        ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      ' Without session values, False is passed explicitly to the five-argument overload.
      If includeSession Then
        return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function

    ''' <summary>
    ''' Never returns Nothing. When no data source is set, the record of a kept RecordUniqueId
    ''' is loaded, and otherwise a new blank record is returned.
    ''' </summary>
    Public Overridable Function GetRecord() As DepartmentsRecord
      ' Unlike LoadData, this never consults the query string.
      If Me.DataSource IS Nothing AndAlso RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
        return DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
      ElseIf Me.DataSource IS Nothing Then
        return new Business.DepartmentsRecord()
      Else
       return Me.DataSource
      End If
    End Function

    ' Get the Page
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        ' Narrows the page to the application page type, which supplies Decrypt, IsPageRefresh,
        ' ErrorOnPage and the expression helpers used above.
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

#End Region

  End Class

End Namespace
