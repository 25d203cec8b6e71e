Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Text
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Show_Positions_Mobile

' "BasePositionsRecordControl" implements the user interface for the "Positions" table.
  Public Class BasePositionsRecordControl
        Inherits BaseApplicationRecordControl
        ''' <summary>
        ''' Bound to the Overridable EvaluateFormula, so calls through this delegate reach a
        ''' subclass override.
        ''' </summary>
        Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub


    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setup the button events.

        Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.EditButton.Click, AddressOf EditButton_Click

    End Sub

    ''' <summary>
    ''' A stored RecordUniqueId takes precedence over the query string. On that path the panel
    ''' visibility is left as it was.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load the data for the control
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Load data from a Unique Record Identifier
            Me.DataSource = PositionsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' Load data from the current Query String

        ' Compute the Where, Order By and Join Clauses
        Dim wc As WhereClause = CreateWhereClause()
        ' Visible persists across postbacks, so the panel is shown again first. The branches below
        ' hide it when no record qualifies.
        Dim panel As Panel = MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel")
        If Not panel Is Nothing Then
            panel.Visible = True
        End If
        ' Without a runnable clause, the control binds a fresh, empty PositionsRecord and hides
        ' the panel.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            Me.DataSource = New PositionsRecord()
            If Not panel Is Nothing Then
                panel.Visible = False
            End If
            Return
        End If

        ' Only the first returned record is used. When none match, RunQuery is turned off and
        ' DataSource is left untouched, so it may still be Nothing, in which case DataBind returns
        ' early.
        Dim recList() AS PositionsRecord = PositionsTable.GetRecords(wc, Nothing, 0, 2)
        If recList.Length = 0 Then
            wc.RunQuery = False
            If Not panel Is Nothing Then
                panel.Visible = False
            End If
            Return
        End If

        ' The record is fetched again through its XML key, the same way the RecordUniqueId path
        ' loads it.
        Me.DataSource = PositionsTable.GetRecord(recList(0).GetID.ToXmlString, True)


    End Sub


    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the
        ' database record.  If you modify this, be sure to call MyBase.DataBind() to
        ' bind any data-aware controls in the control hierarchy to the their data source.
        MyBase.DataBind()

        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
        ' This setup the data binding for the specifed dependency.
        Call SetPhoto()

        ' This setup the data binding for the specifed dependency.
        Call SetPhotoLabel()

        ' This setup the data binding for the specifed dependency.
        Call SetTitle()

        ' This setup the data binding for the specifed dependency.
        Call SetTitleLabel()


        ' Setup the data binding for any user interface Action controls.
        Call SetCancelButton()
        Call SetDeleteButton()
        Call SetEditButton()

        ' IsNewRecord stays True unless DataSource.IsCreated. RecordUniqueId is refreshed from the
        ' record's key so that later postbacks, GetRecord and Delete work from it.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
      
        ' Setup the data binding for the child table's user interface
        Dim ctl As JobOpeningsTableControl
        Dim setControlFromSessionFailed As Boolean = False
        ' The job openings table is searched for across the whole page, not only under this
        ' control. It is reset only on a page refresh, before the page's SetControl is called for
        ' it.
        ctl = MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsTableControl")
        If setControlFromSessionFailed OrElse Me.Page.IsPageRefresh Then
            ctl.ResetControl()
        End If
        Me.Page.SetControl("JobOpeningsTableControl")

    End Sub

        Public Overridable Sub SetPhoto()
            ' Bind the value of the dependency to the DataSource for the UI control.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then

                ' The table name, column name and record key are each encrypted separately before
                ' going into the image URL. The image is hidden when the record has no photo
                ' value.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(PositionsTable.Photo, Page.Encrypt("Positions", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
                Me.Photo.Visible = True
            Else
                Me.Photo.Visible = False
            End If

        End Sub

        Public Overridable Sub SetTitle()
            ' Bind the value of the dependency to the DataSource for the UI control.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
                Dim fvalue As String = Me.DataSource.Format(PositionsTable.Title0)
                ' Encoded because Title is a Literal, which writes its text without encoding.
                fvalue = HttpUtility.HtmlEncode(fvalue)
                If Not IsNothing(fvalue) Then
                    ' After HtmlEncode the value holds no raw < or >, so this replace always runs
                    ' here. It appends <wbr/> after each run of 11 characters that are not spaces,
                    ' &, < or >, and after each entity, so long words can wrap. For example,
                    ' "Administrator" becomes "Administrat<wbr/>or" and "R&amp;D" becomes
                    ' "R&amp;<wbr/>D".
                    If fvalue.IndexOf("<") < 0 OrElse fvalue.IndexOf(">") < 0 Then fvalue = System.Text.RegularExpressions.Regex.Replace(fvalue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
                Me.Title.Text = fvalue
            Else
                ' Used when there is no data source or no title value.
                Me.Title.Text = PositionsTable.Title0.Format(PositionsTable.Title0.DefaultValue)
            End If

            ' An empty title is replaced with a non-breaking space so the Literal still renders
            ' content.
            If Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim() = "" Then
                Me.Title.Text = "&nbsp;"
            End If

        End Sub


    Public Overridable Sub SetPhotoLabel()
        ' Bind the value of the dependency to the DataSource for the UI control.

    End Sub

    Public Overridable Sub SetTitleLabel()
        ' Bind the value of the dependency to the DataSource for the UI control.

    End Sub

    Public Overridable Sub ResetControl()
    End Sub
        ''' <summary>
        ''' Variables already on a reused evaluator are cleared first. Without a record argument,
        ''' the formula runs against this control's DataSource, and a Nothing result gives "". The
        ''' format is applied only when one is given and the formula has no "Format(" call of its
        ''' own, so a self-formatting formula is not formatted twice. An empty formula with a format
        ''' is still formatted.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then e = New FormulaEvaluator()
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim vEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While vEnum.MoveNext
                    e.Variables.Add(vEnum.Current.Key, vEnum.Current.Value)
                End While
            End If
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)
            If result Is Nothing Then Return ""
            If Not (String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtils.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

           Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

           Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

           Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

           Public Overridable Function EvaluateFormula(ByVal formula As String,ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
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
        ' This code saves the dataobject on this page.  When you write your business logic code,
        ' you should put your logic in the DataSource Events section.

        ' Load data from the database before we save.
        Me.LoadData()

        ' If the control has a panel associated with it, check if it is visible.
        ' Visiblity of the panel in Edit Mode indicates that the record is in edit mode or new mode.
        Dim panel As Panel = MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel")
        ' A hidden panel means no record was found, and then neither this record nor the child
        ' openings are saved.
        If Not IsNothing(panel) AndAlso Not panel.Visible Then
            Return
        End If

        ' Make sure that the DataSource is initialized.
        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Validate the data before saving
        Me.Validate()

        ' Save data in the user interface to the dataobject
        Me.GetUIData()

        ' If any value was changed set the dataobject to Dirty so that it will be saved.
        If Me.DataSource.IsAnyValueChanged Then
            ' Save runs only when a value changed, but DataChanged and ResetData are set
            ' regardless, so PreRender reloads and rebinds.
            Me.DataSource.Save()
        End If

        ' Setting this structure  on the databinder will cause the databinder to rebind the
        ' user interface controls.
        Me.DataChanged = True
        Me.ResetData = True

        ' Call SaveData for child controls
        Dim ctl As JobOpeningsTableControl
        ctl = MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsTableControl")
        ' Child openings are saved after the parent record.
        ctl.SaveData()

    End Sub

    Public Overridable Sub GetUIData()
        ' This method is called by SaveData to retrieve data from the UI controls.  If you write code
        ' in the DataSource Events section, this method may be overriden to exit immediately.

        Call GetTitle()

    End Sub

    Public Overridable Sub GetTitle()

    End Sub

    Public Overridable Function CreateWhereClause() As WhereClause
        ' The CreateWhereClause function implements the "where" clause which determines which records
        ' will be displayed by the user interface web custom controls that use this component.
        '
        ' At runtime, the page will have the query string parameters that determine
        ' the currently viewed record.  Here, you compute a where clause that determines
        ' the current record based on these query string parameters.
        '
        ' If you add any tables, fields, or filters you should add the appropriate
        ' where clauses, table joins, and search parameters.

            Dim isFirstRunQuery As Boolean = False
            Dim isValidRunQuery As Boolean = False
            ' Remove Inner Filters from the base PositionsTable class
            PositionsTable.Instance.InnerFilter = Nothing

                Dim wc As WhereClause
                wc = New WhereClause()

                ' Compose the WHERE clause consiting of:
                ' 1. Static clause defined at design time.
                ' 2. User selected search criteria.
                ' 3. User selected facet filter.

                ' Retrieve the record id from the URL parameter


                    ' Get the pk value from the Query String

                    Dim Positions_pk As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Positions"))
                    ' Decryption happens before this check, so a missing parameter, a blank one,
                    ' or one that decrypts to nothing all throw. The {URL} placeholder in the
                    ' message is filled with "Positions". The exception propagates out of
                    ' LoadData, and in PreRender it is caught and shown as an alert.
                    If Positions_pk Is Nothing OrElse Positions_pk.Trim = "" Then
                        Throw New System.Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Positions"))
                    End If

                    ' Store query string parameters in session variable to retrieve this page in Pagination.
                    HttpContext.Current.Session("QueryString in Show-Positions-Mobile") = Positions_pk
                    ' The key may arrive in XML key form or as a plain value. Both become an
                    ' equality filter on ID0.
                    If KeyValue.IsXmlKey(Positions_pk) Then
                        Dim pkValue As KeyValue = KeyValue.XmlToKey(Positions_pk)

                          wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(PositionsTable.ID0))
                    Else
                        ' Handle a simple key.

                        wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, Positions_pk)
                    End If


            Return wc

    End Function

    
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl as String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' The CreateWhereClause function implements the "where" clause which determines which records
        ' will be displayed by the user interface web custom controls using this component.
        '
        ' Let's assume that the consumer of this control wants to display only records where the
        ' field "company_id" equals the value passed to the control via the URL.
        '
        ' 1. Change the table name in the code line that declares the wc variable to point to
        ' the table that contains the field in the filter condition.
        ' 2. Change the field name in the code line that builds the whereclause.
        ' 3. If you link to this table from multiple web controls on the same page then
        ' one solution would be to turn the string value into a public property which
        ' the web controls using this component would then set. You can leave the outer filter as is
        ' (with just the code that calls the RetrieveStringVariable). This way you
        ' can refine or override the filter in both controls.
        ' 4. If you are using the same "config.aspx?table=Companies&Company_id=789" link to both web
        ' controls based on this component, change the query string parameter to
        ' the same name.

            ' Remove Inner Filters from the base PositionsTable class
            PositionsTable.Instance.InnerFilter = Nothing

            Dim wc As WhereClause
            wc = New WhereClause()
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected facet filter.

            ' Declare a local variable that can be set by CreateWhereClause to "refresh" the
            ' listing panel, if we have redirected back to the control from another table.
            Dim isFirstRunQuery As Boolean = False
            Dim isValidRunQuery As Boolean = False
            Dim baseUrl As String = HttpContext.Current.Session("AppRelativeVirtualPath")

        Return wc
    End Function


    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer,  _
    ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
    ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
    ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
    ByVal resultList As ArrayList, _
    ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Case-insensitive search in the current culture. index is -1 when prefixText does not
        ' occur.
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim displayText As String = ""
        Dim matchstart As Boolean = False
        Dim found As Boolean = False
        Dim matchOne, matchTwo As System.Text.RegularExpressions.Regex

        ' Add left delimeter to the prefix if words having the prefixText in their middle or end need to be matched.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as regex text. prefixText is
            ' escaped, so regex metacharacters in it are matched literally.
            matchTwo = New Regex((AutoTypeAheadWordSeparators + Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If matchTwo.IsMatch(resultItem) Then
                index = matchTwo.Match(resultItem).Index
                matchstart = True
            End If

            ' This check is for handling the case: ' ABC'
            ' if the delimeter is not <space> and the word starts with the <delimeter>.
            If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                matchOne = New Regex((("\S*" + AutoTypeAheadWordSeparators) + Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If matchOne.IsMatch(resultItem) Then
                    index = matchOne.Match(resultItem).Index
                    matchstart = True
                End If
            End If
        End If

        ' Check if the words (all/the ones starting with the) prefixtext need to be matched and displayed.
        Dim reline As Regex
        Dim ind As Integer
        Dim index1 As Integer
        ' An item passes when the prefix starts it, when a word-start match was found, or when the
        ' mode is anywhereinstring. Otherwise nothing is added and False is returned.
        If index = 0 Or matchstart Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' By default display the text from beginning of the prefixtext.
                Dim matchstartDelim As Regex = New Regex("\S*" + Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso matchstartDelim.IsMatch(resultItem) Then
                    index = matchstartDelim.Match(resultItem).Index
                    matchstart = True
                End If

                ' if remaining string is less than columnLength then display the remaining string.
                If Len(resultItem) - index <= columnLength Then
                    If index = 0 Then
                        displayText = resultItem
                    Else
                        displayText = resultItem.Substring(index)
                    End If
                Else
                    displayText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, (index + columnLength))
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                ' VB converts the Double from / to Integer with round-half-to-even, so
                ' columnLength 25 gives remLen 12 and columnLength 27 gives 14.
                Dim remLen As Integer = columnLength / 2

                ' if the entire resultItem length is less than columnLength then display the entire string.
                If Len(resultItem) <= columnLength Then
                    displayText = resultItem

                    ' If the remianing resultItem length from the index till end is less than remLen, then display the last
                    ' columnLength part of the text in resultItem.
                ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - index < remLen Then
                    displayText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                Else
                    ' If the prefixtext appears in the initial part of the resultItem then display the first columnLength of the text.
                    If (index <= remLen) Then
                        displayText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength)
                        ' If the prefixtext appears in the middle or the end of the resule string then display 
                        ' text from (index - remLen) till (index + remLen).
                    Else
                        displayText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, (index - remLen), (index - remLen) + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                    End If
                End If

            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                Dim White As Regex = New Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Check the index of the next <space> from the current index.
                ' The next word in the text would start after the <space>
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If White.IsMatch(resultItem, endOfMatch) Then
                    index = White.Match(resultItem, endOfMatch).Index
                Else
                    ' If there are no words after the prefixtext then return the index at the length of resultItem.
                    index = resultItem.Length
                End If

                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    displayText = resultItem.Substring(0, index)
                Else
                    displayText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, (index - columnLength), index, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If
            ' The shortened text must still contain the prefix. A window that cut it off yields
            ' False.
            ind = displayText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

            If ind < 0 Then
                Return False
            End If

            ' Trim <CR> <LF>, if any.
            reline = New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            index1 = -1
            If reline.IsMatch(displayText, ind) Then
                Dim Tmatch As Match = reline.Match(displayText, ind)
                index1 = Tmatch.Index
            End If
            If index1 > -1 Then
                displayText = displayText.Substring(0, index1)
            End If
            ' Trim <CR> <LF> at the beginning of the string, if exist.
            Dim reline1 As Regex = New Regex("(" + ControlChars.CrLf + "|" + ControlChars.Lf + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim index2 As Integer = -1
            If reline1.IsMatch(displayText, ind) Then
                Dim Tmatch As Match = reline1.Match(displayText, ind)
                index2 = Tmatch.Index
            End If
            If index2 > -1 Then
                displayText = displayText.Substring(index2 + reline1.Match(displayText, ind).Length)
            End If


            ' Add the display text to the list only if it is not null and is not already present in the list.
            If Not String.IsNullOrEmpty(displayText) AndAlso Not resultList.Contains(displayText) Then
                resultList.Add(displayText)
                found = True
            End If
        End If
        Return found
    End Function


    Public Overridable Sub Validate()
                ' This is a good place to check to see that the LastChange timestamp is the same
                ' as the database before you save.


    End Sub

    Public Overridable Sub Delete()
        ' Nothing is deleted for a record that is still new. The key comes from RecordUniqueId,
        ' which DataBind keeps in step with the bound record.
        If Me.IsNewRecord Then return

        Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        PositionsTable.DeleteRecord(pkValue)

    End Sub


    ''' <summary>
    ''' Data is reloaded and rebound only on a refresh or after a change or reset, and only when no
    ''' error is flagged, so a first view is not loaded twice. Any exception becomes a client alert,
    ''' and EndTransaction runs in every case.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' If we are in the PreRender method, typically this means that a page event handler
        ' has been called (like a button-click handler).  Starting with this event, actions
        ' that modify the database should be wrapped in a transaction so that a consistent
        ' view of the data is presented to event handlers (ASPX and Business Logic Layer).
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                    ' Re-load the data on the page since we want to make sure the data displayed
                    ' is correct (matches what is in the database).  Note: the logic for
                    ' loading the data is encapsulated so it can be called from LoadState,
                    ' DelayedLoadPageState, or here.  Because of the "if" condition on this call,
                    ' we will not reload data twice on an initial page view.
                    '
                    Me.LoadData()
                    Me.DataBind()

                End If
        Catch ex As Exception
            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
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

        ' IsNewRecord round-trips as the text "True" or "False". A blank entry leaves the current
        ' value.
        Dim IsNewRecordViewState As String = ViewState("IsNewRecord")
        If Not IsNewRecordViewState Is Nothing AndAlso IsNewRecordViewState.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(IsNewRecordViewState)
        End If
        
        Dim CheckSumViewState As String = ViewState("CheckSum")
        If Not CheckSumViewState Is Nothing AndAlso CheckSumViewState.Trim <> "" Then
            Me.CheckSum = CheckSumViewState
        End If
        
    End Sub

    Protected Overrides Function SaveViewState() As Object

        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    
        ViewState("CheckSum") = Me.CheckSum
    
        Return MyBase.SaveViewState()
    End Function

    
    Public Overridable Sub SetCancelButton()
    End Sub
    
    Public Overridable Sub SetDeleteButton()
    End Sub
    
    Public Overridable Sub SetEditButton()
    End Sub
    
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        ' Nothing else need be done to cancel a record Edit unless you want additional
        ' cancel functionality like unlocking the record.

        Dim shouldRedirect As Boolean = True
        Dim nextPage As String = ""

        Try
            ' A non-empty target parameter makes the client run closePopupPage() instead of
            ' redirecting back.
            If Me.Page.Request("target") <> "" Then
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
        Catch ex As Exception
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try

        If shouldRedirect Then
            ' Set before RedirectBack so the page state is saved to session for the return.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

    Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        Dim shouldRedirect As Boolean = True
        Dim deleteTarget As String = ""

        Try
            DbUtils.StartTransaction
            ' A browser refresh that resubmits the click does not delete again, though the commit
            ' and Target handling still run.
            If Not Me.Page.IsPageRefresh Then
                    ' Make sure that a row is selected
                    If Me.GetRecord Is Nothing Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    End If
                    Me.Delete
                    Me.DataChanged = True
                    Me.ResetData = True
            End If
        ' The delete is committed before the Target parameters are read, so the code below runs
        ' after the record is gone. DataSource still holds the deleted record's values in memory,
        ' and they are read from there.
        Me.Page.CommitTransaction(sender)

            Dim deleteIndexField As String = ""
            Dim deleteFormula As String = ""
            Dim deleteDFKA As String = ""
            Dim recordKeyValue As String = ""
            Dim indexFieldValue As String = ""

                If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                    deleteTarget = Me.Page.GetDecryptedURLParameter("Target")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                    deleteIndexField = Me.Page.GetDecryptedURLParameter("IndexField")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                    deleteFormula = Me.Page.GetDecryptedURLParameter("Formula")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                    deleteDFKA = Me.Page.GetDecryptedURLParameter("DFKA")
                End If
                ' With both Target and IndexField, the key sent to the client comes from Formula
                ' first. The formula is evaluated with the record under its table code name.
                ' Otherwise the key comes from the DFKA column, and failing that from the index
                ' field's value. Either Target branch replaces the redirect with a client script.
                If deleteTarget <> "" AndAlso deleteIndexField <> "" Then
                    If Not Me Is Nothing AndAlso Not Me.DataSource Is Nothing Then
                        indexFieldValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(deleteIndexField)).ToString()
                        If deleteFormula <> "" Then
                            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                            variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
                            recordKeyValue = Me.EvaluateFormula(deleteFormula, Me.DataSource, Nothing, variables)
                        ElseIf deleteDFKA = "" Then
                            recordKeyValue = indexFieldValue
                        Else
                            recordKeyValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(deleteDFKA)).ToString()
                        End If
                    End If
                    If recordKeyValue Is Nothing Then recordKeyValue = indexFieldValue
                    MiscUtils.RegisterAddButtonScript(Me, deleteTarget, indexFieldValue, recordKeyValue)
                    shouldRedirect = False
                ElseIf deleteTarget <> "" Then
                    MiscUtils.RegisterAddButtonScript(Me, deleteTarget, Nothing, Nothing)
                    shouldRedirect = False
                End If
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub
    
    Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        ' Nothing else need be done unless you want to save the record before navigating to the redirect URL.
        Dim redirectUrl As String = "../Positions/Edit-Positions-Mobile.aspx?Positions={PK}"
        If Me.Page.Request("RedirectStyle") <> "" Then
            redirectUrl += "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
        End If

        Dim shouldRedirect As Boolean = True
        Dim nextPage As String = ""

        Try
            DbUtils.StartTransaction
            redirectUrl = Me.ModifyRedirectUrl(redirectUrl, "", True)
            redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "", True)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            ' Report the error message to the end user
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True

            ' Response.Redirect is outside the Try, so the abort it raises to end the response is
            ' not caught and reported as an error.
            Me.Page.Response.Redirect(redirectUrl)
        End If
    End Sub
    
        Public Overridable Property PreviousUIData() As Collections.Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Collections.Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property

        Private _PreviousUIData As New Collections.Hashtable

        ''' <summary>
        ''' Kept in ViewState so the record key survives postbacks.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BasePositionsRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BasePositionsRecordControl_Rec") = value
            End Set
        End Property

        Public Shadows Property DataSource() As PositionsRecord
            Get
                Return CType(Me._DataSource, PositionsRecord)
            End Get
            Set(ByVal value As PositionsRecord)
                Me._DataSource = value
            End Set
        End Property

        ' Control the checksum
        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property

    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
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

    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
        End Get
    End Property

    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property Title1() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

    Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String

        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        ' A failed record lookup is tolerated only when the URL has no "{" placeholders to fill.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String

        Dim rec As PositionsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Prefers the bound record, then reloads by RecordUniqueId, and throws rather than returning
    ''' Nothing when neither exists.
    ''' </summary>
    Public Overridable Function GetRecord() As PositionsRecord

        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If

        If Me.RecordUniqueId IsNot Nothing Then
            Return PositionsTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    
        ''' <summary>
        ''' The hosting page must derive from BaseApplicationPage, or DirectCast throws.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#Region "Helper Properties"
    
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(Value As Integer)
                _TotalPages = Value
            End Set
        End Property
        Private _TotalPages As Integer

    
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

    
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(value As Integer)
                _PageSize = value
            End Set
        End Property
        Private _PageSize As Integer

    
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(Value As Integer)
                ' Set PageSize first. With a PageSize of 0, TotalPages is left unchanged. Example:
                ' 45 records at PageSize 10 gives Ceiling(4.5), which is 5 pages.
                If PageSize > 0 Then
                    Me.TotalPages = CType(Math.Ceiling(Value/PageSize), Integer)
                End If
                _TotalRecords = Value
            End Set
        End Property
        Private _TotalRecords As Integer


        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
#End Region

End Class

End Namespace
