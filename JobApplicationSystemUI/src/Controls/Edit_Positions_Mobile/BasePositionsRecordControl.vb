#Region "Imports statements"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Data.Util
Imports JobApplicationSystem.Business.Util
Imports BaseClasses.Web.UI.WebControls

#End Region

Namespace Controls.Edit_Positions_Mobile

#Region "Class BasePositionsRecordControl"

	''' <summary>
	''' The BasePositionsRecordControl implements the user interface for the Positions_Mobile table.
	''' </summary>
	Public Class BasePositionsRecordControl
		Inherits BaseApplicationRecordControl


#Region "Section 1: Protected Member Variables."


	REM ShowStart  EditRegion FieldVariable ShowEnd
        ''' <summary>
        ''' The EvaluateFormulaDelegate is used for running formulas that may be defined on control datasource.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable

        Private _checkSum As String

        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _PageSize As Integer
        Private _TotalRecords As Integer
		Private _DisplayLastPage As Boolean
	REM ShowStart  EditRegion FieldVariable ShowEnd


#End Region

#Region "Section 2: Protected Member Variables."

	REM ShowStart  EditRegion RecLevel
        ''' <summary>
        ''' This method is the event handler for initializing the page.
        ''' </summary>
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init

        End Sub

        ''' <summary>
        ''' This method is called on subsequent requests and it is called before any update or event handling methods.
        ''' </summary>
        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

			' Register the event handlers of the controls
			AddHandler CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Image.TextChanged, AddressOf Image_TextChanged
            AddHandler Title.TextChanged, AddressOf Title_TextChanged

        End Sub


        ''' <summary>
        ''' This function loads the data from the database into the DataSource.
        ''' </summary>
        Public Overridable Sub LoadData()

            'Load using uniqueId'
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
				' Once a record has been bound, its key is kept in view state. Later loads go
				' straight to that key and do not read the query string again.
				Me.DataSource = PositionsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

			Dim wc As WhereClause = CreateWhereClause()
            Dim recordPanel As Panel
            recordPanel = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel")
            If recordPanel IsNot Nothing Then recordPanel.Visible = True
			' Without a usable where clause, an empty, unsaved record is bound and the panel is
			' hidden.
			If wc Is Nothing OrElse Not wc.RunQuery Then
				
                Me.DataSource = New PositionsRecord()
				' Initialize the panel
                If recordPanel IsNot Nothing Then recordPanel.Visible = False
				
                Return
			End If

			' Get the records to be displayed
			
			Dim recList() As PositionsRecord = PositionsTable.GetRecords(wc, Nothing, 0, 2)

			' Initialize the panel based on if user has access to view at least one record
			If recList.Length = 0 Then
				' No matching row: the panel is hidden and DataSource keeps whatever it held
				' before. SaveData later sees the hidden panel and saves nothing.
				wc.RunQuery = False
				If recordPanel IsNot Nothing Then recordPanel.Visible = False
				Return
			End If

			' Get the PK from the first record, then
			' do the full query based on the full pk. 

			Me.DataSource = PositionsTable.GetRecord(recList(0).GetID.ToXmlString(), True)

		End Sub


        ''' <summary>
        ''' This function binds the data of the DataSource to the controls.
        ''' </summary>
        Public Overrides Sub DataBind()

            ' The base binding runs first, before the field controls are filled from the record.
            MyBase.DataBind()

            ' Remove this line if you want the Add to be the default behavior when a user
            ' browses directly to the Add page.
            ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, the field setters are skipped, and IsNewRecord and
                ' RecordUniqueId keep their earlier values.
                Return
            End If

            ' This code uses the functional properties if available

            Me.SetImage()
            Me.SetImageLabel()
            Me.SetPhoto()
            Me.SetPhotoLabel()
            Me.SetTitle()
            Me.SetTitleLabel()
            Me.SetCancelButton()

			' Every record starts out as new. Only a record that already exists in the database
			' clears the flag and stores its key for later postbacks and for Delete.
			Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
				Me.IsNewRecord = False

                If Me.DataSource.GetID IsNot Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If


            Dim errorOccured As Boolean = False

        End Sub


        ''' <summary>
        ''' This method is used to set the value of controls based on the fields of the record.
        ''' </summary>
        Public Overridable Sub SetImage()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ImageSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(PositionsTable.Image)
                Me.Image.Text = formattedValue
            Else
                ' With no value set on the record, the text box shows the column's default value,
                ' formatted the same way as a stored value.
                Me.Image.Text = PositionsTable.Image.Format(PositionsTable.Image.DefaultValue)
            End If


            ' Setup the event handlers
            AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
        End Sub

        ''' <summary>
        ''' This method is used to set the value of controls based on the fields of the record.
        ''' </summary>
        Public Overridable Sub SetPhoto()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                ' Table name, column name and record key are each encrypted into the photo URL.
                ' This branch needs a record whose GetID is not Nothing.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(PositionsTable.Photo, Me.Page.Encrypt("Positions", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)

                Me.Photo.Visible = True
            Else
                ' With no stored photo, the image control is hidden rather than shown empty.
                Me.Photo.Visible = False

            End If

        End Sub

        ''' <summary>
        ''' This method is used to set the value of controls based on the fields of the record.
        ''' </summary>
        Public Overridable Sub SetTitle()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
                Dim formattedValue As String = Me.DataSource.Format(PositionsTable.Title0)
                Me.Title.Text = formattedValue
            Else
                Me.Title.Text = PositionsTable.Title0.Format(PositionsTable.Title0.DefaultValue)
            End If


            ' Setup the event handlers
            AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
        End Sub

        ''' <summary>
        ''' This method is used to set the value of literal control.
        ''' </summary>
        ''' <remarks>You can override this method to set the value to a different value.</remarks>
        Public Overridable Sub SetImageLabel()
            REM ShowStart  EditRegion Page FieldLabel
            REM ShowEnd
        End Sub

        ''' <summary>
        ''' This method is used to set the value of literal control.
        ''' </summary>
        ''' <remarks>You can override this method to set the value to a different value.</remarks>
        Public Overridable Sub SetPhotoLabel()
            REM ShowStart  EditRegion Page FieldLabel
            REM ShowEnd
        End Sub

        ''' <summary>
        ''' This method is used to set the value of literal control.
        ''' </summary>
        ''' <remarks>You can override this method to set the value to a different value.</remarks>
        Public Overridable Sub SetTitleLabel()
            REM ShowStart  EditRegion Page FieldLabel
            REM ShowEnd
        End Sub

       
        ''' <summary>
        ''' This method is for Resetting the Record Control
        ''' </summary> 
        Public Overridable Sub ResetControl()


        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' When no evaluator is supplied, a new one is created for this call only.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Initialize variables.
            e.Variables.Clear()

            If variables IsNot Nothing Then
                Dim en As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While en.MoveNext
                    e.Variables.Add(en.Current.Key, en.Current.Value)
                End While
            End If

            'Populate dataSource if not defined
            If dataSourceForEvaluate Is Nothing Then
                ' With no record given, the formula runs against this control's own record.
                e.DataSource = CType(Me.DataSource, BaseClasses.Data.BaseRecord)
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim result As Object = e.Evaluate(formula)

            ' A formula that evaluates to nothing yields an empty string, not Nothing.
            If result Is Nothing Then
                Return ""
            End If

            ' The format is applied only when one is given and the formula does not already call
            ' Format(. This stops a value from being formatted twice. For example, "Format(x,
            ' ...)" with format "N2" returns the evaluator's result as text. An empty formula with
            ' a format is still formatted.
            If (Not String.IsNullOrEmpty(format)) AndAlso
                (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If

            Return result.ToString()

        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="dataSourceForEvaluate">Specify the record to use as datasource.</param>
        ''' <param name="format">Specify the format.</param>
        ''' <param name="variables">Specify any variables if the formaula needs variables values to be referenced.</param>
        ''' <param name="includeDS">This is set to true if the call is made by passing the Dataset on this call.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions and variable(s) if passed on.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="dataSourceForEvaluate">Specify the record to use as datasource.</param>
        ''' <param name="format">Specify the format.</param>
        ''' <param name="variables">Specify any variables if the formaula needs variables values to be referenced.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions and variable(s) if passed on.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="dataSourceForEvaluate">Specify the record to use as datasource.</param>
        ''' <param name="format">Specify the format.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions and variable(s) if passed on.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="dataSourceForEvaluate">Specify the record to use as datasource.</param>
        ''' <param name="variables">Specify any variables if the formaula needs variables values to be referenced.</param>
        ''' <param name="e">Specify the formula evaluator instance</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions and variable(s) if passed on.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="dataSourceForEvaluate">Specify the record to use as datasource.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions and variable(s) if passed on.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <param name="includeDS">This is set to true if the call is made by passing the Dataset on this call.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This function lets you evaluate a formula.
        ''' </summary>
        ''' <param name="formula">Specify the formula to evaluate.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>In formula you can reference common functions.
        '''</remarks>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub RegisterPostback()

        End Sub

        ''' <summary>
        ''' This function is the event handler for any button click which requires saving the data.
        ''' </summary>
        Public Overridable Sub SaveData()

            ' Load the Panel Control so that ReportConfig can be accessed.
            LoadData()

            Dim recordPanel As System.Web.UI.WebControls.Panel = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel")
            If Not IsNothing(recordPanel) AndAlso recordPanel.Visible = False Then
                Exit Sub
            End If

            If IsNothing(Me.DataSource) Then
                Exit Sub
            End If


            Me.Validate()

            ' Only Image and Title0 are copied from the controls. Photo is never read back, so
            ' saving does not change it.
            Me.GetUIData()

            ' The database write happens only when a parsed value differs from the loaded one.
            ' Unchanged forms cause no update.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

			' These flags make PreRender reload the record from the database and bind it again
			' after the save.
			DataChanged = True
			ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            Me.GetImage()
            Me.GetTitle()
        End Sub


        ''' <summary>
        ''' This method retrieves the data from the controls and set it in the record.
        ''' </summary>
        ''' <remarks>Call Validate from this method to make sure that data is consistent with the control property values
        ''' and with the database schema. e.g. maximum length of value, data type and any other validations.</remarks>
        Public Overridable Sub GetImage()
            Me.DataSource.Parse(Me.Image.Text, PositionsTable.Image)
        End Sub

        ''' <summary>
        ''' This method retrieves the data from the controls and set it in the record.
        ''' </summary>
        ''' <remarks>Call Validate from this method to make sure that data is consistent with the control property values
        ''' and with the database schema. e.g. maximum length of value, data type and any other validations.</remarks>
        Public Overridable Sub GetTitle()
            Me.DataSource.Parse(Me.Title.Text, PositionsTable.Title0)
        End Sub


        ''' <summary>
        ''' This method creates the where clause using the URL parameter.
        ''' </summary>
        ''' <remarks>To customize the where clause creation override this method. </remarks>
        Public Overridable Function CreateWhereClause() As WhereClause
			' This CreateWhereClause is used for loading a single record.

			Dim hasFilters As Boolean = False
				
            ' Reset the control's record source
            PositionsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = New WhereClause()
			
			' The "Positions" query-string value is decrypted before use. A missing or blank value
			' throws, with "{URL}" in the resource message replaced by "Positions".
			Dim Positions_Mobile As String = Me.Page.Decrypt(CType(Me.Page, System.Web.UI.Page).Request.QueryString("Positions"))
			If Positions_Mobile Is Nothing OrElse Positions_Mobile.Trim = "" Then
				Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Positions"))
			Else
				' The decrypted key is also kept in session under a fixed name for this page.
				HttpContext.Current.Session("QueryString in Edit-Positions-Mobile") = Positions_Mobile
			End If

			' The key may come as an XML key or as a plain ID value. Both are reduced to an
			' equality test on ID0.
			If KeyValue.IsXmlKey(Positions_Mobile) Then
				Dim positionKey As KeyValue = KeyValue.XmlToKey(Positions_Mobile)
				wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, positionKey.GetColumnValueString(PositionsTable.ID0))
			Else ' Simple Key
				wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, Positions_Mobile)
			End If
			


            Return wc
        End Function

        ''' <summary>
        ''' This overload resets the inner filter and returns a clause with no conditions.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            'Reset the control's record source
            PositionsTable.Instance.InnerFilter = Nothing
			Dim wc As WhereClause = New WhereClause()
			Dim joinedTab As Boolean = False
			Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")

			
			
			Return wc
        End Function

		''' <summary>
		''' This function formats a suggestion for the auto-complete list and adds it to the result list.
		''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                ' Stripping Html Tags from prefixText and resultItem
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' The comparison uses case-insensitive, culture-aware upper casing. The result is -1
            ' when the prefix does not appear at all.
            Dim searchTextLoc As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim returnVal As String = ""
            Dim matchAtFirstWord As Boolean = False
            Dim suggestionFound As Boolean = False
            ' The following code searches for the closest word beginning when we search anywhere in the column value
            If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchTextLoc <> 0 Then
                Dim regmatch As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (regmatch.IsMatch(resultItem)) Then
                    searchTextLoc = regmatch.Match(resultItem).Index
                    matchAtFirstWord = True
                End If
                If searchTextLoc >= 0 AndAlso resultItem(searchTextLoc).ToString() <> " " Then ' In The above If condition we might go to the space before a word, so moving next to space is a word begging.
                    Dim regmatch1 As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If (regmatch1.IsMatch(resultItem)) Then
                        searchTextLoc = regmatch1.Match(resultItem).Index
                        matchAtFirstWord = True
                    End If
                End If
            End If

            ' Suggestions are built only for a match at the very start, a match at a word start,
            ' or any match in "anywhereinstring" mode.
            If searchTextLoc = 0 Or matchAtFirstWord Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim regmatch As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso (regmatch.IsMatch(resultItem)) Then
                        searchTextLoc = regmatch.Match(resultItem).Index
                        matchAtFirstWord = True
                    End If
                    ' If the rest of the value from the match fits in columnLength, it is kept
                    ' whole. For example, a 30-character value with a match at 10 and columnLength
                    ' 25 leaves 20 characters, which fits, so Substring(10) is returned. Longer
                    ' tails are cut forward at a whole-word boundary.
                    If Len(resultItem) - searchTextLoc <= columnLength Then
                        If searchTextLoc = 0 Then
                            returnVal = resultItem
                        Else
                            returnVal = resultItem.Substring(searchTextLoc)
                        End If
                    Else
                        returnVal = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc, searchTextLoc + columnLength, StringUtils.Direction.Forward)
                    End If
                ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' VB "/" divides as Double and the result is rounded to the Integer with
                    ' banker's rounding, so a columnLength of 25 gives 12 (12.5 rounds to even)
                    ' and 27 gives 14 (13.5 rounds to even).
                    Dim remStringLen As Integer = columnLength / 2
                    If Len(resultItem) <= columnLength Then
                        returnVal = resultItem
                    ElseIf searchTextLoc + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - searchTextLoc < remStringLen Then
                        returnVal = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                    ElseIf (searchTextLoc <= remStringLen) Then
                        returnVal = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        ' Otherwise the window is centred on the match. For example, with
                        ' columnLength 20 and a match at 40, whole words between 30 and 50 are
                        ' kept, extended in both directions.
                        returnVal = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc - remStringLen, searchTextLoc - remStringLen + columnLength, StringUtils.Direction.Both)
                    End If
                ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim regWhiteSpace As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' The search for whitespace starts at the end of the match. The end point
                    ' becomes the first whitespace from there, or the end of the value if there is
                    ' none.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchTextLoc, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchTextLoc + 1) Else endOfMatch = searchTextLoc + 1
                    If regWhiteSpace.IsMatch(resultItem, endOfMatch) Then
                        searchTextLoc = regWhiteSpace.Match(resultItem, endOfMatch).Index
                    Else
                        searchTextLoc = resultItem.Length
                    End If
                    ' Rechecking SerachTextLoc if > len then searchTextLoc = len
                    If searchTextLoc > Len(resultItem) Then
                        searchTextLoc = Len(resultItem)
                    End If
                    ' The window ends where the matched word ends. When that point is past
                    ' columnLength, only the last columnLength characters before it are kept,
                    ' trimmed to whole words.
                    If searchTextLoc <= columnLength Then
                        returnVal = resultItem.Substring(0, searchTextLoc)
                    Else
                        returnVal = StringUtils.GetSubstringWithWholeWords(resultItem, searchTextLoc - columnLength, searchTextLoc, StringUtils.Direction.Backward)
                    End If
                End If

                ' The windowing above can cut the prefix out of the text. A suggestion that no
                ' longer contains the prefix is rejected.
                Dim matchIndex As Integer = returnVal.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If matchIndex < 0 Then
                    Return False
                End If

                ' The suggestion is cut at the first line break at or after the match, so only the
                ' line holding the match remains. For example, "a\nfoo bar\nb" with prefix "foo"
                ' becomes "a\nfoo bar" here.
                Dim regLineChange As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim linechangesVar As Integer = -1
                If regLineChange.IsMatch(returnVal, matchIndex) Then
                    linechangesVar = regLineChange.Match(returnVal, matchIndex).Index
                End If
                If linechangesVar > -1 Then
                    returnVal = returnVal.Substring(0, linechangesVar)
                End If

                ' RightToLeft searches backward from matchIndex, so this finds the last line break
                ' before the match. Text up to and including that break is dropped, turning
                ' "a\nfoo bar" into "foo bar".
                Dim regLineChange1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim linechangesVar1 As Integer = -1
                If regLineChange1.IsMatch(returnVal, matchIndex) Then
                    linechangesVar1 = regLineChange1.Match(returnVal, matchIndex).Index
                End If
                If linechangesVar1 > -1 Then
                    returnVal = returnVal.Substring(linechangesVar1 + regLineChange1.Match(returnVal, matchIndex).Length)
                End If
                ' Empty results and duplicates are not added, so this method returns True only
                ' when it actually appended a new entry.
                If Not [String].IsNullOrEmpty(returnVal) AndAlso Not resultList.Contains(returnVal) Then
                    ' Added for Firefox because it does not uses first item in AutoCompleteExtender
                    resultList.Add(returnVal)
                    suggestionFound = True
                End If
            End If
            Return suggestionFound

        End Function


	REM ShowStart  EditRegion Validate
        Public Overridable Sub Validate()

			' Add validation code here. This code should not modify any values.  Its only purpose
			' is to indicate whether the data on the page is valid.  To do this, set 
			' Page.IsPageValid to False if you don't like the values in the record.
			' You can set an error message by specifying Page.ErrorOnPage.  This will
			' cause it to be displayed in the error label on the page.

        End Sub
	REM ShowEnd

			''' <summary>
			''' This function is called to delete the record.
			''' </summary>
        Public Overridable Sub Delete()
            ' A record that was never saved has no key to delete, so nothing is removed.
            If IsNewRecord Then
                Return
            End If
            ' RecordUniqueId holds the key in XML form, as written by DataBind.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)


            ' Delete the record
            PositionsTable.DeleteRecord(pkValue)

        End Sub
	REM ShowEnd


        ''' <summary>
        ''' This event is raised on every request by ASP.NET runtime. 
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            ' The reload runs inside a transaction that is always ended in Finally. Any exception
            ' becomes a browser alert instead of an error page.
            Try
                DbUtils.StartTransaction()

                ' This needs to be done on a post back.
                Me.RegisterPostback()

                ' The reload is skipped when the page has an error, so the values the user posted
                ' stay on screen.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                    ' Load data from the database into the data source with the appropriate
                    ' formatting.
                    Me.LoadData()

                    ' Load data from the data source to the UI.
                    Me.DataBind()

                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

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
            ' IsNewRecord and CheckSum come back from view state. Blank values are ignored, and
            ' "True" or "False" match what SaveViewState writes.
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These entries are written before the base call, so they are part of the saved state.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function


#End Region

#Region "Section 4: Public Member Variables."


        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get

            Set(ByVal Value As System.Collections.Hashtable)
                _PreviousUIData = Value
            End Set
        End Property 
        REM ShowStart  EditRegion Field   
        Public Property RecordUniqueId() As String
            Get
                ' The key lives in view state, so it survives postbacks of this control.
                Return CType(Me.ViewState("BasePositionsRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BasePositionsRecordControl_Rec") = value
            End Set
        End Property

        Public Shadows Property DataSource() As PositionsRecord
            Get
                ' DataSource hides the base property and casts the stored record to
                ' PositionsRecord.
                Return CType(Me._DataSource, PositionsRecord)
            End Get
            Set(value As PositionsRecord)
                Me._DataSource = value
            End Set
        End Property 

		Public Overridable Property CheckSum() As String
			Get
				Return Me._checkSum
			End Get

			Set(Value As String)
				Me._checkSum = Value
			End Set
		End Property 


		Public Property TotalPages() As Integer
			Get
				Return _TotalPages
			End Get

			Set(Value As Integer)
				_TotalPages = Value
			End Set
		End Property

		Public Property PageIndex() As Integer
			Get
				Return _PageIndex
			End Get

			Set(Value As Integer)
				_PageIndex = Value
			End Set
		End Property

		Public Property PageSize() As Integer
			Get
				Return _PageSize
			End Get

            Set(Value As Integer)
                _PageSize = Value
            End Set
        End Property

		Public Property TotalRecords() As Integer
			Get
				Return _TotalRecords
			End Get

			Set(ByVal Value As Integer)
                ' PageSize must be set before TotalRecords, or TotalPages is not updated. For
                ' example, 45 records with a page size of 20 give Ceiling(2.25) = 3 pages. A page
                ' size of 0 leaves TotalPages unchanged.
                If PageSize > 0 Then
                    TotalPages = Math.Ceiling(Value / PageSize)
                End If
                _TotalRecords = Value
			End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get

            Set(ByVal Value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property
	REM ShowEnd
#End Region

    
#Region "Section 5: Public Properties."


		Public ReadOnly Property CancelButton() As ImageButton
			Get
				' Each access searches the control tree again and returns Nothing if no control
				' has that ID.
				Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton")
			End Get
		End Property
        REM ShowStart    EditRegion Field
        Public ReadOnly Property Image() As TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Image")
            End Get
        End Property

        Public ReadOnly Property ImageLabel() As Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel")
            End Get
        End Property

        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo")
            End Get
        End Property

        Public ReadOnly Property PhotoLabel() As Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel")
            End Get
        End Property

        Public ReadOnly Property Title() As TextBox
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title")
            End Get
        End Property

        Public ReadOnly Property Title1() As Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1")
            End Get
        End Property

        Public ReadOnly Property TitleLabel() As Literal
            Get
                Return BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel")
            End Get
        End Property

	REM ShowEnd

#End Region

#Region "Section 6: Public Methods."

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As PositionsRecord = Nothing
            Try
                ' A failure to get the record is ignored here. It only matters when the URL
                ' contains a "{" expression that needs the record.
                rec = Me.GetRecord()
            Catch
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' If this page expression requieres a record and we could not get one,
                '  throw an exception.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function


        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As PositionsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' If this page expression requieres a record and we could not get one,
                '  throw an exception.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

			If includeSession Then
				Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
			Else
				' The extra False argument asks for expressions to be evaluated without session
				' values.
				Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
			End If
        End Function

        REM ShowStart  EditRegion Record

        Public Overridable Function GetRecord() As PositionsRecord
            ' The bound record is preferred. Otherwise the record is read by its stored key, and
            ' only a key of Nothing throws; an empty key is still passed to GetRecord.
            If (Not Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If

            If (Not Me.RecordUniqueId Is Nothing) Then
			    Return PositionsTable.GetRecord(Me.RecordUniqueId, True)
			Else
			    Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
            End If
        End Function
        REM ShowEnd

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' CType throws if the hosting page is not a BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
#End Region

#Region "Section 7: Event Handlers."

        REM ShowStart       EventHandler        Begin ApplyToPageAndSection BaseRecordControl REC CANCEL
        ''' <summary>
        ''' This method overides the SetCancelButton method.
        ''' </summary>
        Public Overridable Sub SetCancelButton()
            REM ShowStart  EditRegion Page FieldLabel
            REM ShowEnd

        End Sub


		''' <summary>
		''' This method is the event handler for the CancelButton.Click event.
		''' </summary>
		''' <remarks>The CancelButton allows you to navigate back to the previous page.  
        ''' Typically the PreviousPageRedirect method will handle the navigation.</remarks>
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As Web.UI.ImageClickEventArgs)
            Dim shouldRedirect As Boolean = True
            Dim navigateUrl As String = ""
            Try
                ' A non-empty "target" parameter means the page is shown as a popup. The popup is
                ' closed by script instead of redirecting.
                If Page.Request("target") <> "" Then
                    shouldRedirect = False
                    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If
            
                    
            Catch ex As Exception
                ' On error the user stays on the page with the error flag set, and the message is
                ' shown as an alert.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try
            If shouldRedirect Then
                ' Control values are saved to session before leaving, so the previous page can
                ' restore them.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.RedirectBack()
            End If
        End Sub
        REM ShowEnd

        Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

        End Sub

        Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

        End Sub
#End Region

    End Class

#End Region

End Namespace
