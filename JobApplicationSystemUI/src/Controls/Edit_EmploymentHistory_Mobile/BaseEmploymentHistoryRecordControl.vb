' Edits a single employment history record. The record's key arrives encrypted on the URL and is
' turned into a where clause, and the fetched record fills an applicant drop-down, two date boxes
' and three text boxes. Whenever the page was refreshed or SaveData raised the DataChanged and
' ResetData flags, PreRender reloads and rebinds through LoadData and then DataBind, inside one
' database transaction. SaveData reloads the record, runs Validate, copies the posted values back
' with GetUIData and saves. After binding, an existing record's key is kept in ViewState, so later
' postbacks fetch it by key instead of reading the URL.
#Region "Imports statements"

Option Strict On

Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Data.Database

#End Region

  
Namespace Controls.Edit_EmploymentHistory_Mobile
  
''' <summary>
''' Nearly every step is Overridable, so a derived class can replace one field's Set or Get method,
''' or one hook, and still use the load, bind and save sequence here.
''' </summary>
Public Class BaseEmploymentHistoryRecordControl
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' Delegate pointing at this control's EvaluateFormula; the constructor sets it, so it is ready
    ''' before any page event runs.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

#Region "Constructor"
    Public Sub New()

        ' AddressOf binds to the EvaluateFormula overload whose parameter list matches the
        ' delegate type.
        Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    End Sub

#End Region

#Region "Event Handlers"

    ' Page Event Handlers

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    ''' <summary>
    ''' Handlers added with AddHandler are not kept across postbacks, so they are attached again on
    ''' every Load. The text-change handlers are empty here and only give derived classes a place to
    ''' react.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
        AddHandler Me.ApplicantID.SelectedIndexChanged, AddressOf Me.ApplicantID_SelectedIndexChanged
        AddHandler Me.DateLeft.TextChanged, AddressOf Me.DateLeft_TextChanged
        AddHandler Me.DateStarted.TextChanged, AddressOf Me.DateStarted_TextChanged
        AddHandler Me.EmployerLocation.TextChanged, AddressOf Me.EmployerLocation_TextChanged
        AddHandler Me.EmployerName.TextChanged, AddressOf Me.EmployerName_TextChanged
        AddHandler Me.JobTitle.TextChanged, AddressOf Me.JobTitle_TextChanged
    End Sub

    ''' <summary>
    ''' Runs after any button handler in the page cycle, so it sees the flags that SaveData sets and
    ''' can show the values just saved.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' The transaction opened here is ended in the Finally block, even when loading or
            ' binding throws.
            DbUtils.StartTransaction()
            Me.RegisterPostback()

            ' Reload the data when the page was refreshed or the data has to be shown again
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                ' Binding follows loading, so the controls show the record that LoadData just
                ' chose.
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Any exception is shown in the browser as a script alert instead of ending the
            ' request.
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Either closes the popup window or sends the user back to the previous page; nothing is
    ''' saved.
    ''' </summary>
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Dim shouldRedirect As Boolean = True
        Try
            ' A non-empty "target" query parameter marks the page as opened in a popup. A startup
            ' script then closes the window and no redirect happens.
            If Me.Page.Request("target") <> "" Then
                ' Opened as a popup, so close it instead of redirecting
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
        Catch ex As Exception
            ' On failure the redirect is skipped and the page error flag is set, so the alert can
            ' be shown and PreRender does not reload over it.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
            MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        End Try

        If shouldRedirect Then
            ' Sets the page's flag to save control values to session, then returns through
            ' RedirectBack.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

    ''' <summary>
    ''' Takes a selection handed over through two session entries. Their keys are the list's
    ''' ClientID plus "_SelectedValue" and "_SelectedDisplayText", and both entries must be
    ''' non-empty.
    ''' </summary>
    Protected Overridable Sub ApplicantID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        Dim selectedValue As String = CStr(Me.Page.Session(Me.ApplicantID.ClientID & "_SelectedValue"))
        Dim selectedDisplayText As String = CStr(Me.Page.Session(Me.ApplicantID.ClientID & "_SelectedDisplayText"))
        If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
            ' The pair is added as a new last item and selected, so it shows even when the bound
            ' list did not contain it.
            Me.ApplicantID.Items.Add(New ListItem(selectedDisplayText, selectedValue))
            Me.ApplicantID.SelectedIndex = Me.ApplicantID.Items.Count - 1
            ' Both entries are removed after use, so a later postback does not add the same item
            ' again.
            Me.Page.Session.Remove(Me.ApplicantID.ClientID & "_SelectedValue")
            Me.Page.Session.Remove(Me.ApplicantID.ClientID & "_SelectedDisplayText")
        End If
    End Sub

    ''' <summary>
    ''' Empty hooks for the text boxes. Control_Load and the Set methods attach them, and derived
    ''' classes can override them.
    ''' </summary>
    Protected Overridable Sub DateLeft_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub DateStarted_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub EmployerLocation_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub EmployerName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

    Protected Overridable Sub JobTitle_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    End Sub

#End Region

#Region "Helper Properties"

    Public Overridable Property PreviousUIData As New Hashtable()

    ''' <summary>
    ''' Key of the bound record as an XML key string, kept in ViewState so it survives postbacks.
    ''' DataBind sets it for stored records; LoadData, GetRecord and Delete read it.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CStr(Me.ViewState("BaseEmploymentHistoryRecordControl_Rec"))
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the inherited _DataSource field. The getter's CType throws if a record of
    ''' another type was stored there.
    ''' </summary>
    Public Property DataSource() As EmploymentHistoryRecord
        Get
            Return CType(Me._DataSource, EmploymentHistoryRecord)
        End Get
        Set(ByVal value As EmploymentHistoryRecord)
            Me._DataSource = value
        End Set
    End Property
#End Region

#Region "Business record Methods/Controls"

    ''' <summary>
    ''' Chooses the record from one of two sources: the key kept in ViewState when there is one,
    ''' otherwise the where clause built from the URL.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Retrieve the record and save it to the DataSource property.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Dim wc As WhereClause = Me.CreateWhereClause()
        ' The panel lookup returns Nothing when the markup has no such panel, and each use checks
        ' for that.
        Dim panelObject As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)

        If Not panelObject Is Nothing Then
            ' Shows the control (In case it was hidden previously by the DataBind() method)
            panelObject.Visible = True
        End If

        ' if the where clause is false, then there is no need to inquiry the database
        ' simply return nothing
        If wc Is Nothing OrElse wc.RunQuery = False Then

            Me.DataSource = New EmploymentHistoryRecord()

            If Not panelObject Is Nothing Then
                panelObject.Visible = False
            End If

            Return
        End If

        ' Retrieve the record and assign it to the DataSource property.
        ' Retrieve one more than the limit, so that the UI could know if there is more data
        ' than the limit
        Dim recList As EmploymentHistoryRecord() = BaseEmploymentHistoryTable.GetRecords(wc, Nothing, 0, 2)

        ' With no match, DataSource keeps its previous value, the where clause is disabled and the
        ' panel is hidden, so SaveData returns early.
        If recList.Length = 0 Then
            wc.RunQuery = False
            If Not panelObject Is Nothing Then
                panelObject.Visible = False
            End If
            Return
        End If
        ' The hit is fetched again by its own key through the same GetRecord call as the ViewState
        ' branch.
        Me.DataSource = BaseEmploymentHistoryTable.GetRecord(recList(0).GetID.ToXmlString(), True)
    End Sub

    ''' <summary>
    ''' The base binding runs first, then control values held in session are cleared. Each field's
    ''' Set method fills its control; the Label and button Set methods are empty hooks.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' Without a record the controls keep whatever they already show.
            Exit Sub
        End If

        Me.SetApplicantID()

        Me.SetApplicantIDLabel()
        Me.SetDateLeft()

        Me.SetDateLeftLabel()
        Me.SetDateStarted()

        Me.SetDateStartedLabel()
        Me.SetEmployerLocation()

        Me.SetEmployerLocationLabel()
        Me.SetEmployerName()

        Me.SetEmployerNameLabel()
        Me.SetJobTitle()

        Me.SetJobTitleLabel()
        Me.SetCancelButton()

        ' Remember whether the record is new or already stored
        Me.IsNewRecord = True
        ' IsNewRecord stays true unless the record reports IsCreated. It is persisted in ViewState
        ' and makes Delete do nothing for unsaved records.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            'Then it is an existing record
            If Me.DataSource.GetID() IsNot Nothing Then
                ' Storing the key switches later LoadData calls to a direct lookup by key.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    End Sub

    Public Overridable Sub ResetControl()
    End Sub

    ''' <summary>
    ''' Empty hook that PreRender calls on every request before any reload.
    ''' </summary>
    Public Overridable Sub RegisterPostback()
    End Sub

    Public Overridable Sub SaveData()
        ' Load the record first so that the values from the UI can be applied to it
        Me.LoadData()

        ' The record is not saved when its panel is hidden
        Dim panelObject As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)
        ' LoadData hides the panel when no record matches, so this check also stops saving in that
        ' case.
        If Not IsNothing(panelObject) AndAlso Not panelObject.Visible Then
            Return
        End If

        If IsNothing(Me.DataSource) Then
            Return
        End If

        ' Validate runs before the posted values are copied. It is empty here, and an override can
        ' throw to stop the save.
        Me.Validate()
        Me.GetUIData()

        ' Save runs only when parsing changed at least one value, so an unchanged form causes no
        ' write.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        ' Both flags are set even when nothing was saved, so the next PreRender reloads and
        ' rebinds.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Copies each control's current value into DataSource through the column's Parse, in a fixed
    ''' field order. DataSource must already be loaded, as SaveData does first.
    ''' </summary>
    Public Overridable Sub GetUIData()
        Me.GetApplicantID()
        Me.GetDateLeft()
        Me.GetDateStarted()
        Me.GetEmployerLocation()
        Me.GetEmployerName()
        Me.GetJobTitle()
    End Sub

    Public Overridable Sub GetApplicantID()
        ' The list's selected value, obtained through MiscUtils, is parsed into the ApplicantID
        ' column of the record.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicantID), BaseEmploymentHistoryTable.ApplicantID)
    End Sub

    Public Overridable Sub GetDateLeft()
        ' Date text is converted by the column's Parse, so it has to be in a form the column
        ' accepts.
        Me.DataSource.Parse(Me.DateLeft.Text, BaseEmploymentHistoryTable.DateLeft)
    End Sub

    Public Overridable Sub GetDateStarted()
        Me.DataSource.Parse(Me.DateStarted.Text, BaseEmploymentHistoryTable.DateStarted)
    End Sub

    Public Overridable Sub GetEmployerLocation()
        ' Each text box's raw text is parsed into its own column of the same record.
        Me.DataSource.Parse(Me.EmployerLocation.Text, BaseEmploymentHistoryTable.EmployerLocation)
    End Sub

    Public Overridable Sub GetEmployerName()
        Me.DataSource.Parse(Me.EmployerName.Text, BaseEmploymentHistoryTable.EmployerName)
    End Sub

    Public Overridable Sub GetJobTitle()
        Me.DataSource.Parse(Me.JobTitle.Text, BaseEmploymentHistoryTable.JobTitle)
    End Sub

    ''' <summary>
    ''' Builds the filter for the record to edit from the "EmploymentHistory" query parameter. The
    ''' table's InnerFilter is cleared first, so no earlier filter narrows the query.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        ' The record id is passed on the URL
        Dim recId As String = Me.Page.Decrypt(Me.Page.Request.QueryString("EmploymentHistory"))
        If recId Is Nothing OrElse recId.Trim = "" Then
            ' A missing or blank parameter throws the resource message with {URL} replaced by the
            ' parameter name. PreRender reports it as an alert.
            Throw New Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "EmploymentHistory"))
        End If
        ' The decrypted id is also kept in session under a fixed key.
        System.Web.HttpContext.Current.Session("QueryString in Edit-EmploymentHistory-Mobile") = recId

        ' The id can be an XML-serialised key, whose ID0 column value is extracted, or a plain
        ' value that is compared with ID0 directly.
        If KeyValue.IsXmlKey(recId) Then
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
            wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseEmploymentHistoryTable.ID0))
        Else
            wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recId)
        End If

        Return wc
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim appRelativeVirtualPath As String = CStr(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"))
        Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' Same as the full overload with HTML left in both strings.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ''' <summary>
    ''' Decides whether resultItem matches prefixText under the search mode, then cuts a window of
    ''' about columnLength characters around the match according to the display mode. The window is
    ''' trimmed to a single line and appended to resultList if it is new. Returns True only when an
    ''' item was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Find the position of the search text in the item
        Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim itemToAdd As String = ""
        Dim isFound As Boolean = False
        Dim isAdded As Boolean = False

        ' Look for the search text at the beginning of a word
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (index = 0) Then
            ' AutoTypeAheadWordSeparators is inserted as a raw regex fragment while the prefix is
            ' escaped, so the separator string must itself be a valid pattern.
            Dim regex1 As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex1.IsMatch(resultItem) Then
                index = regex1.Match(resultItem).Index
                isFound = True
            End If
            ' When the found position is not a space, \S* widens the match back to the start of
            ' the non-space run before the separator, so the display begins at a whole token.
            If index >= 0 AndAlso resultItem(index).ToString() <> " " Then
                Dim regex2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regex2.IsMatch(resultItem) Then
                    index = regex2.Match(resultItem).Index
                    isFound = True
                End If
            End If
        End If

        ' An item goes on only when the prefix starts it, a word-start match was found, or
        ' anywhere-in-string mode is set. Otherwise nothing is added and False is returned.
        If index = 0 Or isFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' Show the item from the beginning of the matched word
                Dim regex3 As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                ' In anywhere mode the start moves back to the beginning of the word that holds
                ' the match. For "Data Engineer" with "gin" it moves from 7 to 5.
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex3.IsMatch(resultItem) Then
                    index = regex3.Match(resultItem).Index
                    isFound = True
                End If
                ' If the rest of the item from the start fits in columnLength it is taken as it
                ' is. Otherwise GetSubstringWithWholeWords cuts forward from the start, limited to
                ' columnLength.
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
                ' Show the match in the middle of the item
                Dim subStringBeginIndex As Integer = CInt(columnLength / 2)
                ' A short item is shown whole. A match near the end shows the last columnLength
                ' characters, and a match inside the first half width shows the start. Otherwise
                ' the window starts half a width before the match: length 40, width 10, match at
                ' 20 gives 15 to 25.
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
                ' Show the item up to the end of the matched word
                Dim regex4 As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' The index moves to the first whitespace after the end of the match, or to the end of
                ' the item. The display then ends with the matched word.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                ' For "Senior Software Engineer" with "soft" at 7, the match ends at 11 and the
                ' next whitespace is at 15. With columnLength 20 the shown text is "Senior
                ' Software". Math.Max keeps the end at least one past index.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                If regex4.IsMatch(resultItem, endOfMatch) Then
                    index = regex4.Match(resultItem, endOfMatch).Index
                Else
                    index = resultItem.Length
                End If
                If index > Len(resultItem) Then
                    index = Len(resultItem)
                End If
                If index <= columnLength Then
                    itemToAdd = resultItem.Substring(0, index)
                Else
                    ' When the end lies beyond columnLength, the text is cut backward to whole
                    ' words, ending at index.
                    itemToAdd = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, StringUtils.Direction.backward)
                End If
            End If

            ' The search text must still be part of the item to add
            Dim prefixTextIndex As Integer = itemToAdd.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' If cutting to whole words removed the prefix, False is returned and nothing is
            ' added.
            If prefixTextIndex < 0 Then
                Return False
            End If

            ' Cut the item at the line break after the match
            Dim regex5 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim lineBreakAfterIndex As Integer = -1
            ' The search starts at the prefix, so the matched line is kept and everything from the
            ' first line break after the match is dropped.
            If regex5.IsMatch(itemToAdd, prefixTextIndex) Then
                lineBreakAfterIndex = regex5.Match(itemToAdd, prefixTextIndex).Index
            End If
            If lineBreakAfterIndex > -1 Then
                itemToAdd = itemToAdd.Substring(0, lineBreakAfterIndex)
            End If

            ' Cut the item at the line break before the match
            Dim regex6 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim lineBreakBeforeIndex As Integer = -1
            ' RightToLeft scans leftward from prefixTextIndex and finds the nearest break before
            ' the match. Text up to and including that break is dropped.
            If regex6.IsMatch(itemToAdd, prefixTextIndex) Then
                lineBreakBeforeIndex = regex6.Match(itemToAdd, prefixTextIndex).Index
            End If
            If lineBreakBeforeIndex > -1 Then
                itemToAdd = itemToAdd.Substring(lineBreakBeforeIndex + regex6.Match(itemToAdd, prefixTextIndex).Length)
            End If

            ' Empty results and items already in resultList are skipped, so repeated calls for the
            ' same text do not duplicate suggestions.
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
    ''' Does nothing for a record that was never stored. Otherwise it deletes by the key that
    ''' DataBind kept in RecordUniqueId, which must be an XML key string.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BaseEmploymentHistoryTable.DeleteRecord(pkValue)
    End Sub

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

    ''' <summary>
    ''' Restores IsNewRecord and CheckSum after the base state loads. Missing or blank entries leave
    ''' the current values.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CStr(ViewState("IsNewRecord"))
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            ' Boolean.Parse reads the "True" or "False" text that SaveViewState writes.
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If

        Dim myCheckSum As String = CStr(ViewState("CheckSum"))
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' The entries are written before the base call, so they are included in the state it
        ' returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Field Accessors"

    ''' <summary>
    ''' Picks the value to select: the record's applicant when it is specified, none for a stored
    ''' record without an applicant, or the column default otherwise. It then rebuilds the list with
    ''' up to 100 applications.
    ''' </summary>
    Public Overridable Sub SetApplicantID()

        Dim selectedValue As String = Nothing

        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).ApplicantIDSpecified Then
            selectedValue = CType(Me.DataSource, BaseEmploymentHistoryRecord).ApplicantID.ToString()
        ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
            'the data was retrieved from the database
            'and value was nothing so we leave selectedValue as Nothing
            selectedValue = Nothing
        Else
            selectedValue = BaseEmploymentHistoryTable.ApplicantID.DefaultValue
        End If
        Me.PopulateApplicantIDDropDownList(selectedValue, 100)
    End Sub

    Public Overridable Sub SetDateLeft()

        ' Client-side formatting receives the current culture's short date pattern without quotes
        ' and in lower case, so en-US "M/d/yyyy" becomes "m/d/yyyy".
        Me.DateLeft.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
        ' A value the record does not specify shows the column default, formatted the same way as
        ' a stored date.
        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).DateLeftSpecified Then
            Dim formattedValue = Me.DataSource.Format(BaseEmploymentHistoryTable.DateLeft)
            Me.DateLeft.Text = formattedValue
        Else
            Me.DateLeft.Text = BaseEmploymentHistoryTable.DateLeft.Format(BaseEmploymentHistoryTable.DateLeft.DefaultValue)
        End If
        AddHandler Me.DateLeft.TextChanged, AddressOf Me.DateLeft_TextChanged
    End Sub

    Public Overridable Sub SetDateStarted()

        Me.DateStarted.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).DateStartedSpecified Then
            Dim formattedValue = Me.DataSource.Format(BaseEmploymentHistoryTable.DateStarted)
            Me.DateStarted.Text = formattedValue
        Else
            Me.DateStarted.Text = BaseEmploymentHistoryTable.DateStarted.Format(BaseEmploymentHistoryTable.DateStarted.DefaultValue)
        End If
        AddHandler Me.DateStarted.TextChanged, AddressOf Me.DateStarted_TextChanged
    End Sub

    Public Overridable Sub SetEmployerLocation()

        ' As with the dates, an unspecified value falls back to the column's default, formatted by
        ' the column.
        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).EmployerLocationSpecified Then
            Dim formattedValue = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerLocation)
            Me.EmployerLocation.Text = formattedValue
        Else
            Me.EmployerLocation.Text = BaseEmploymentHistoryTable.EmployerLocation.Format(BaseEmploymentHistoryTable.EmployerLocation.DefaultValue)
        End If
        AddHandler Me.EmployerLocation.TextChanged, AddressOf Me.EmployerLocation_TextChanged
    End Sub

    Public Overridable Sub SetEmployerName()

        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).EmployerNameSpecified Then
            Dim formattedValue = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerName)
            Me.EmployerName.Text = formattedValue
        Else
            Me.EmployerName.Text = BaseEmploymentHistoryTable.EmployerName.Format(BaseEmploymentHistoryTable.EmployerName.DefaultValue)
        End If
        AddHandler Me.EmployerName.TextChanged, AddressOf Me.EmployerName_TextChanged
    End Sub

    Public Overridable Sub SetJobTitle()

        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseEmploymentHistoryRecord).JobTitleSpecified Then
            Dim formattedValue = Me.DataSource.Format(BaseEmploymentHistoryTable.JobTitle)
            Me.JobTitle.Text = formattedValue
        Else
            Me.JobTitle.Text = BaseEmploymentHistoryTable.JobTitle.Format(BaseEmploymentHistoryTable.JobTitle.DefaultValue)
        End If
        AddHandler Me.JobTitle.TextChanged, AddressOf Me.JobTitle_TextChanged
    End Sub

    Public Overridable Sub SetApplicantIDLabel()
    End Sub

    Public Overridable Sub SetDateLeftLabel()
    End Sub

    Public Overridable Sub SetDateStartedLabel()
    End Sub

    Public Overridable Sub SetEmployerLocationLabel()
    End Sub

    Public Overridable Sub SetEmployerNameLabel()
    End Sub

    Public Overridable Sub SetJobTitleLabel()
    End Sub

    Public Overridable Sub SetCancelButton()
    End Sub

    ''' <summary>
    ''' Adds no conditions of its own; a derived class can override it to narrow the applicant list.
    ''' </summary>
    Public Overridable Function CreateWhereClause_ApplicantIDDropDownList() As WhereClause
        Dim wc As WhereClause = New WhereClause()
        Return wc
    End Function

    ''' <summary>
    ''' Rebuilds the applicant list: first a "Please select" placeholder, then up to maxItems
    ''' applications ordered by last name and then first name. Finally it makes sure selectedValue
    ''' is selected.
    ''' </summary>
    Protected Overridable Sub PopulateApplicantIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

        Me.ApplicantID.Items.Clear()
        ' The placeholder always sits at index 0 with the fixed value "--PLEASE_SELECT--".
        Me.ApplicantID.Items.Insert(0, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

        Dim wc As WhereClause = CreateWhereClause_ApplicantIDDropDownList()
        Dim sortOrder As OrderBy = New OrderBy(False, False)
        sortOrder.Add(BaseApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
        sortOrder.Add(BaseApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)
        Dim itemValues() As ApplicationsRecord = Nothing

        If wc.RunQuery Then
            Dim counter As Integer = 0
            Dim pageNum As Integer = 0
            Dim listDuplicates As New ArrayList()

            ' Pages of maxItems records are read until a page comes back short or maxItems items
            ' have been added. Records whose id is unspecified or already listed are skipped and
            ' not counted.
            Do
                itemValues = BaseApplicationsTable.GetRecords(wc, sortOrder, pageNum, maxItems)
                For Each itemValue As ApplicationsRecord In itemValues
                    ' Create the item and add to the list.
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If itemValue.ID0Specified Then
                        cvalue = itemValue.ID0.ToString()
                        If counter < maxItems AndAlso Me.ApplicantID.Items.FindByValue(cvalue) Is Nothing Then

                            ' The display text is the foreign key's display-as text when the table
                            ' allows it, otherwise the formatted application id, otherwise the raw
                            ' id.
                            Dim isExpandableNonCompositeForeignKey As Boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
                            If isExpandableNonCompositeForeignKey AndAlso BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                                fvalue = BaseEmploymentHistoryTable.GetDFKA(itemValue, BaseEmploymentHistoryTable.ApplicantID)
                            End If
                            If (Not isExpandableNonCompositeForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                                fvalue = itemValue.Format(BaseApplicationsTable.ID0)
                            End If

                            If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                                fvalue = cvalue
                            End If

                            If IsNothing(fvalue) Then
                                fvalue = ""
                            End If

                            fvalue = fvalue.Trim()

                            ' Long texts keep 50 characters plus "...", so a 60-character name
                            ' shows as 53 characters.
                            If fvalue.Length > 50 Then
                                fvalue = fvalue.Substring(0, 50) & "..."
                            End If

                            ' Items with the same text show their id too
                            Dim dupItem As ListItem = Me.ApplicantID.Items.FindByText(fvalue)
                            If Not IsNothing(dupItem) Then
                                listDuplicates.Add(fvalue)
                                If Not String.IsNullOrEmpty(dupItem.Value) Then
                                    dupItem.Text = fvalue & " (ID " & dupItem.Value.Substring(0, Math.Min(dupItem.Value.Length, 38)) & ")"
                                End If
                            End If

                            Dim newItem As ListItem = New ListItem(fvalue, cvalue)
                            Me.ApplicantID.Items.Add(newItem)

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

        ' Select the value; when it is not in the list, look it up and add it
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.ApplicantID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicantID, selectedValue) Then
            Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            Dim selectedWc As WhereClause = New WhereClause()
            filter.AddFilter(New ColumnValueFilter(BaseApplicationsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            selectedWc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

            Try
                Dim rc() As ApplicationsRecord = BaseApplicationsTable.GetRecords(selectedWc, New OrderBy(False, False), 0, 1)
                If rc IsNot Nothing AndAlso rc.Length = 1 Then
                    Dim itemValue As ApplicationsRecord = rc(0)
                    Dim cvalue As String = Nothing
                    Dim fvalue As String = Nothing
                    If itemValue.ID0Specified Then
                        cvalue = itemValue.ID0.ToString()
                        Dim isExpandableNonCompositeForeignKey As Boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
                        If isExpandableNonCompositeForeignKey AndAlso BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                            fvalue = BaseEmploymentHistoryTable.GetDFKA(itemValue, BaseEmploymentHistoryTable.ApplicantID)
                        End If
                        If (Not isExpandableNonCompositeForeignKey) Or String.IsNullOrEmpty(fvalue) Then
                            fvalue = itemValue.Format(BaseApplicationsTable.ID0)
                        End If

                        If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                            fvalue = cvalue
                        End If
                        MiscUtils.ResetSelectedItem(Me.ApplicantID, New ListItem(fvalue, cvalue))
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region

#Region "Navigation Properties"
    ''' <summary>
    ''' Kept across postbacks by SaveViewState and LoadViewState.
    ''' </summary>
    Private _checkSum As String
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property

    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property

    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' TotalPages is recalculated only when PageSize is positive, so PageSize must be set
            ' first. 45 records with a page size of 10 give 5 pages.
            If PageSize > 0 Then
                TotalPages = CInt(Math.Ceiling(value / PageSize))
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

    ''' <summary>
    ''' Each accessor searches the control tree by ID on every call, and a control that is not found
    ''' gives Nothing.
    ''' </summary>
    Public ReadOnly Property ApplicantID() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property
    Public ReadOnly Property ApplicantIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property DateLeft() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property DateLeftLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property DateStartedLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property EmployerLocationLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property EmployerNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property JobTitle() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property JobTitleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Formula Processing"

    ''' <summary>
    ''' Reuses the given evaluator or creates one, replaces its variables with the supplied ones,
    ''' points it at dataSourceForEvaluate or at this control's record, then evaluates.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first means variables from an earlier call on the same evaluator do not carry
        ' over.
        e.Variables.Clear()

        ' Add the variables passed in
        If variables IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(pair.Key, pair.Value)
            Next
        End If

        ' Evaluate against the given record or the control's own record
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me

        Dim resultObj As Object = e.Evaluate(formula)
        If resultObj Is Nothing Then
            ' A null result becomes the empty string.
            Return ""
        End If

        ' format is applied only when the formula does not contain "Format(", so a formula that
        ' formats its own result is not formatted again.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtilsGEN.Format(resultObj, format)
        Else
            Return resultObj.ToString()
        End If
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        ' The shorter overloads fill in what is missing: no format, no variables, includeDS True
        ' and a new evaluator.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        ' Hands the URL to the page's expression evaluation, with this control as the context.
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        ' The four-argument form goes through this control's own EvaluateExpressions, so the
        ' record check there applies.
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean) As String
        ' Check if the DataSource is initialized.
        ' Rather, check if there is a record corresponding to the DataSource initialized.
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        ' A failure to get the record is ignored. The error is raised only when url contains "{",
        ' since a URL without braces needs no record values.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Cannot proceed evaluation of expression...
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean, includeSession As Boolean) As String
        ' Check if the DataSource is initialized.
        ' Rather, check if there is a record corresponding to the DataSource initialized.
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Cannot proceed evaluation of expression...
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        ' When includeSession is False it is passed on to the five-argument overload; when True
        ' the four-argument overload is used.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    ''' <summary>
    ''' Returns the bound record first, then a fresh lookup by RecordUniqueId, and throws when
    ''' neither exists. EvaluateExpressions catches that exception.
    ''' </summary>
    Public Overridable Function GetRecord() As EmploymentHistoryRecord

        If Not Me.DataSource Is Nothing Then
            Return DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
            Return BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

    ''' <summary>
    ''' Shadows Page with the application page type, so ErrorOnPage, Decrypt and GetResourceValue
    ''' can be reached. The cast throws if the control sits on a page of another type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

End Namespace
