#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System.Text.RegularExpressions

Imports BaseClasses.Web.UI

#End Region

  
Namespace Controls.Add_Departments_Mobile


''' <summary>
''' Record control for one department that loads, binds, saves, cancels and deletes it, and formats
''' type-ahead suggestions.
''' </summary>
Public Class BaseDepartmentsRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Section 1: Do not modify this section."

        ''' <summary>
        ''' The delegate is bound to the overload matching its signature. Callers going through it
        ''' reach any override of that overload.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
        End Sub

        ' this function gets called first on Page_Load
        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Setup field event handlers.
        
            AddHandler CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Image.TextChanged, AddressOf Image_TextChanged
            AddHandler Name.TextChanged, AddressOf Name_TextChanged
            
        End Sub

        ''' <summary>
        ''' The order of lookup is fixed. A key already held in ViewState comes first, then the key
        ''' in the query string, and only then a new empty record.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the Current record based on RecordUniqueId.
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
                Me.DataSource = DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            
                Return
            End If

            ' No RecordUniqueId means a new record - but for Master/Detail we may have a relationship
            
            ' Load the record from the filter in case one exists.
            Dim wc As WhereClause = CreateWhereClause()

            ' No clause means there is no usable key in the address. That case, like a clause with
            ' RunQuery off, starts a new empty record.
            If wc Is Nothing OrElse (wc IsNot Nothing AndAlso Not wc.RunQuery) Then
                ' Initialize an empty record
                
                ' Since this is a new record, we don't want the record control to try to 
                ' reload this record, overriding the default values we want to display.
                ' So, we will keep a record of this, via IsNewRecord.
                Me.DataSource = New DepartmentsRecord()
                Return
            End If
            
            ' Retrieve the record from the database
            Dim recList() As DepartmentsRecord = DepartmentsTable.GetRecords(wc, Nothing, 0, 2)
            ' When nothing matches, DataSource is left as it was, so DataBind may return early
            ' without touching the controls.
            If recList.Length = 0 Then
				' it is possible there is no data because of the selection criteria.
				' in such a case we don't load anything.
                wc.RunQuery = False
                Return
            End If        
            ' Only the first returned record is used.
            Me.DataSource = CType(DepartmentsRecord.Copy(recList(0), False), DepartmentsRecord)
        End Sub     

        Public Overrides Sub DataBind()
            ' The DataBind method binds data from the record to the user interface.

            MyBase.DataBind()

            ClearControlsFromSession()

            ' Without a record, the field values and IsNewRecord keep their previous state.
            If Me.DataSource Is Nothing Then
                Return
            End If            

            ' For each field, check to see if a value is specified.  If a value is specified,
            ' then format the value for display.  If no value is specified, use the default value (formatted).

            
            SetImage()
            SetImageLabel()
            SetName()
            SetNameLabel()
            
            Me.SetCancelButton()                        
            
            ' Set IsNewRecord, if necessary.  If IsNewRecord is true, the record
            ' control will not load any values from the database, because it assumes
            ' we already set the values we want in the DataBind method.
            IsNewRecord = True
            If CType(Me.DataSource, DepartmentsRecord).IsCreated Then
                IsNewRecord = False
                
                If Me.DataSource.GetID() IsNot Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If                            
            End If

        
        
            Dim resetFilter As Boolean = False
        
        End Sub

        Public Overridable Sub SetImage()
            If Me.DataSource Is Nothing Then
                Me.Image.Text = DepartmentsTable.Image.Format(DepartmentsTable.Image.DefaultValue)
            ElseIf CType(Me.DataSource, DepartmentsRecord).ImageSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(DepartmentsTable.Image)
                Me.Image.Text = formattedValue
            Else
                Me.Image.Text = DepartmentsTable.Image.Format(DepartmentsTable.Image.DefaultValue)
            End If
            AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
            
        End Sub

        Public Overridable Sub SetName()
            If Me.DataSource Is Nothing Then
                Me.Name.Text = DepartmentsTable.Name.Format(DepartmentsTable.Name.DefaultValue)
            ElseIf CType(Me.DataSource, DepartmentsRecord).NameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(DepartmentsTable.Name)
                Me.Name.Text = formattedValue
            Else
                Me.Name.Text = DepartmentsTable.Name.Format(DepartmentsTable.Name.DefaultValue)
            End If
            AddHandler Me.Name.TextChanged, AddressOf Name_TextChanged
            
        End Sub

        Public Overridable Sub SetImageLabel()
            
        End Sub

        Public Overridable Sub SetNameLabel()
            
        End Sub

        Public Overridable Sub ResetControl()
        
            
        End Sub

        ''' <summary>
        ''' The evaluator's variables are cleared on each call, so a reused evaluator carries
        ''' nothing over. When no record is given, the control's own record is used. A Nothing
        ''' result yields "".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                ' Create our evaluator object.
                e = New FormulaEvaluator()
            End If
            
            e.Variables.Clear()
            
            ' Add variables, if any have been passed in.
            If variables IsNot Nothing Then
                Dim varEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While varEnumerator.MoveNext()
                    ' Keys from an IDictionary are unique and the collection was just cleared, so
                    ' Add meets no duplicate.
                    e.Variables.Add(varEnumerator.Current.Key, varEnumerator.Current.Value)
                End While
            End If
            
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = CType(Me.DataSource, BaseClasses.Data.BaseRecord)
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)

            If result Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                ' Only use the format string if the function used for the expression was not a format function
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If
            Return result.ToString()
        End Function 'EvaluateFormula

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula (formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula (formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula (formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula (formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula (formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula (formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula (formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub RegisterPostback()
        
        End Sub

        ''' <summary>
        ''' LoadData runs first so the UI values are parsed onto the current record rather than a
        ''' stale one. Validate runs before GetUIData, and Save runs only when a parsed value
        ''' differs.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' The SaveData method is called by the PreRender event handler to save
            ' the data from the user interface to the database.

            LoadData()
		
            Validate()            

            GetUIData()
            
            ' Only save if some value has been modified.

            If CType(Me.DataSource, DepartmentsRecord).IsAnyValueChanged Then
                CType(Me.DataSource, DepartmentsRecord).Save()
            End If 

            ' These flags are set even when nothing was saved, so PreRender reloads and rebinds
            ' the record.
            DataChanged = True
            ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            
            GetImage()
            GetName()
        End Sub

        Public Overridable Sub GetImage()
        
            Me.DataSource.Parse(Image.Text, DepartmentsTable.Image)
        End Sub
        
        Public Overridable Sub GetName()
        
            Me.DataSource.Parse(Name.Text, DepartmentsTable.Name)
        End Sub
        

        Public Overridable Function CreateWhereClause() As WhereClause
        
            ' Create a where clause for the filter DepartmentsDefaultView.
            ' This function is called by the LoadData method to help
            ' load the record.

            
            ' First clear any default filters the table has.
            DepartmentsTable.Instance.InnerFilter = Nothing
            
            Dim wc As WhereClause
            Dim recordKey As String
			Dim hasfilter As Boolean = False

            wc = New WhereClause()
        
         	
            ' Here we retrieve the unique identifier of the record to load
			' from the query string, possibly decrypting it.
           
            recordKey = Me.Page.Request.QueryString("Departments")
            
            ' Return false to indicate that the load should not proceed, since there
			' is no record defined.
            If recordKey Is Nothing OrElse recordKey.Trim() = "" Then
                Return Nothing
            End If

            recordKey = Me.Page.Decrypt(recordKey)
            If recordKey Is Nothing OrElse recordKey.Trim() = "" Then
                Return Nothing
            End If
            
            ' Add to session, so that it can be used in Add/Edit/Details pages.
            HttpContext.Current.Session("QueryString in " & "Add-Departments-Mobile") = recordKey

            ' An XML key is parsed for its ID0 value, and any other text is used directly as the
            ' ID0 value.
            If KeyValue.IsXmlKey(recordKey) Then
                ' Parse the key XML string, which identifies the record to load.	
                Dim pk As KeyValue = KeyValue.XmlToKey(recordKey)

                ' Make sure all primary key values are specified and set in the where clause.
				
                wc.iAND(DepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValueString(DepartmentsTable.ID0))
            
            Else
				' assume that the Id value itself is provided.
				
                wc.iAND(DepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recordKey)
            
            End If
                
            Return wc
        End Function

    

		''' <summary>
		''' This overload adds no conditions to the clause it returns.
		''' </summary>
		Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' This CreateWhereClause is called when the Table Control's Search buttons are used.
            
            ' First clear any default filters the table has.
            DepartmentsTable.Instance.InnerFilter = Nothing
            
            Dim wc As WhereClause = New WhereClause
            Dim bAnyFiltersChanged As Boolean = False
            Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
            
			Return wc 
        End Function        

        ''' <summary>
        ''' Returns True only when this call added a new entry to resultList.
        ''' </summary>
        Public Overridable Shadows Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
			Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
		End Function

        Public Overridable Shadows Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Both sides are upper-cased in the current culture. matchIndex is -1 when the prefix
            ' is absent and 0 when the item starts with it.
            Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim displayText As String = ""
            Dim bIsMatchFound As Boolean = False
            Dim bMatchFoundInText As Boolean = False

            ' If the match is found at the beginning of the string and AutoTypeAheadSearch is set to "wordsstartingwithsearchstring"
            If ((StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (Not (matchIndex = 0))) Then
                ' The word separators go into the pattern as regex text; prefixText is escaped and
                ' matched literally.
                Dim re2 As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If re2.IsMatch(resultItem) Then
                    matchIndex = re2.Match(resultItem).Index
                    bIsMatchFound = True
                End If
                ' If the found matching word is a substring of a longer string, remove remaining letters of the string.				
                If matchIndex >= 0 AndAlso Not resultItem(matchIndex).ToString() = " " Then
                    Dim re As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If re.IsMatch(resultItem) Then
                        matchIndex = re.Match(resultItem).Index
                        bIsMatchFound = True
                    End If
                End If

            End If
			
            ' set the value of display text.
            If (matchIndex = 0) Or bIsMatchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim re As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If re.IsMatch(resultItem) Then
                            matchIndex = re.Match(resultItem).Index
                            bIsMatchFound = True
                        End If
                    End If

                    ' If the rest of the item from the match fits in the column, it is shown
                    ' whole. For example, a length of 30, matchIndex 10 and columnLength 25 leave
                    ' 20, which is at most 25, so the text from index 10 is shown. Otherwise it is
                    ' cut to whole words.
                    If (Len(resultItem) - matchIndex) <= columnLength Then
                        If matchIndex = 0 Then
                            displayText = resultItem
                        Else
                            displayText = resultItem.Substring(matchIndex)
                        End If
                    Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex, matchIndex + columnLength, StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds halves to even, so a columnLength of 25 gives 12 and a
                    ' columnLength of 27 gives 14.
                    Dim halfColumnLength As Integer = CInt(columnLength / 2)
                    If Len(resultItem) <= columnLength Then
                        displayText = resultItem
                    Else
                        ' When the match sits near the end, the window is the last columnLength
                        ' characters ending at Len - 1. For example, with a length of 60 and a
                        ' columnLength of 20, the window is 39 to 59.
                        If ((matchIndex + Len(prefixText)) >= (Len(resultItem) - 1)) Or ((Len(resultItem) - matchIndex) < halfColumnLength) Then
                            displayText = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1) - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        ElseIf matchIndex <= halfColumnLength Then
                            displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            displayText = StringUtils.GetSubstringWithWholeWords(resultItem, (matchIndex - halfColumnLength), (matchIndex - halfColumnLength) + columnLength, StringUtils.Direction.Both)

                        End If
                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' In atendofmatchedstring mode, the match is extended to the next whitespace
                    ' after the match, or to the end of the text. For example, "Human Resources"
                    ' with prefix "hum" gives matchIndex 5 and displayText "Human" when
                    ' columnLength is at least 5.
                    Dim re2 As New Regex("\s", RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchIndex + 1) Else endOfMatch = matchIndex + 1
                    If re2.IsMatch(resultItem, endOfMatch) Then
                        matchIndex = re2.Match(resultItem, endOfMatch).Index
                    Else
                        matchIndex = resultItem.Length
                    End If
                    If matchIndex > Len(resultItem) Then
                        matchIndex = Len(resultItem)
                    End If
                    If matchIndex <= columnLength Then
                        displayText = resultItem.Substring(0, matchIndex)
                    Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - columnLength, matchIndex, StringUtils.Direction.Backward)
                    End If


                End If
                ' Evaluate resulting string to determine if a whole word was extracted from the resultItem
                Dim startIndex As Integer = displayText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If startIndex < 0 Then
                    Return False
                End If
                ' These patterns match CRLF or LF. The next steps cut displayText down to the
                ' single line that holds the match. The first cut is at the first line break at or
                ' after startIndex. It leaves startIndex valid for the backward search that
                ' follows.
                Dim rgx1 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)

                Dim firstLineFeedIndex As Integer = -1
                If rgx1.IsMatch(displayText, startIndex) Then
                    firstLineFeedIndex = rgx1.Match(displayText, startIndex).Index
                End If
                If firstLineFeedIndex > -1 Then
                    displayText = displayText.Substring(0, firstLineFeedIndex)
                End If
                ' With RightToLeft, startIndex is where the leftward scan starts, so this finds
                ' the last line break before the match. Adding the match length drops both
                ' characters of a CRLF, not only the LF.
                Dim rgx2 As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim lastLineFeedIndex As Integer = -1
                If rgx2.IsMatch(displayText, startIndex) Then
                    lastLineFeedIndex = rgx2.Match(displayText, startIndex).Index
                End If
                If lastLineFeedIndex > -1 Then
                    displayText = displayText.Substring(lastLineFeedIndex + rgx2.Match(displayText, startIndex).Length)
                End If
                ' Empty text and text already in resultList are skipped, so the list holds no
                ' duplicates.
                If Not String.IsNullOrEmpty(displayText) AndAlso Not resultList.Contains(displayText) Then
                    resultList.Add(displayText)
                    bMatchFoundInText = True
                End If


            End If


            Return bMatchFoundInText

        End Function

        Public Overridable Sub Validate()
            ' The Validate method is called by the SaveData method to ensure that
            ' the data is valid before saving to the database.

    		' use Me.Validator.CreateValidationError("custom message"); to throw an error
    		
        End Sub	

        ''' <summary>
        ''' A new record has no key, so nothing is deleted. Otherwise RecordUniqueId must hold the
        ''' XML key string that DataBind stored.
        ''' </summary>
        Public Overridable Sub Delete()
            ' This method is called to delete the record.
            ' Here we will provide the logic to delete the current record.
                       
            ' If we were previously unable to get a key, then there is nothing to
            ' delete.  The key may not have been found previously because the record
            ' had previously been deleted.
            If Me.IsNewRecord Then
                Return
            End If
                 
            ' Retrieve the primary key of the record to delete.
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            
            ' Delete current record.            
            DepartmentsTable.DeleteRecord(pk)
            
        End Sub
        
        ' this function gets called ON every postback
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Load and bind run inside one transaction. Exceptions become a browser alert instead
            ' of propagating, and EndTransaction runs on every path.
            Try
                DbUtils.StartTransaction
                
                Me.RegisterPostback()
                
                ' Rebinding is skipped when the page has an error, so the user's input stays on
                ' screen. Otherwise a rebind happens after a refresh, a save or a reset.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) then		
                    LoadData()            
                    DataBind()	
                End If  
				
				
            Catch ex As Exception
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
        

#End Region

#Region "Section 2: Do not modify this section."

        ''' <summary>
        ''' CType throws if the hosting page does not derive from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return (CType(MyBase.Page, BaseApplicationPage))
            End Get
        End Property

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim newRecordFlag As String = CType(ViewState("IsNewRecord"), String)
            If newRecordFlag IsNot Nothing AndAlso newRecordFlag.Trim <> "" Then
                ' The flag was written with Boolean.ToString, so it parses back to "True" or
                ' "False". Blank or missing entries leave the current value.
                Me.IsNewRecord = Boolean.Parse(newRecordFlag)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
            
        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' These entries must be written before MyBase.SaveViewState, which serializes
            ' ViewState.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function
        
        Public Overridable Sub SetCancelButton()
        
        End Sub

        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
            Dim causesValidation As Boolean = True
            Dim validationGroup As String = ""
            
            Try
				' When the page was opened as a pop-up, close it instead of redirecting back.
				If Me.Page.Request("target") <> "" Then
					' A pop-up closes through client script and skips the redirect. An exception
					' also skips the redirect and marks the page as in error.
					causesValidation = False
					ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
				End If
			Catch ex As Exception
				causesValidation = False
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try
            
            If causesValidation Then
				' Control values are saved to the session before redirecting back.
				Me.Page.ShouldSaveControlsToSession = True 
                Me.Page.RedirectBack()
            End If
        End Sub

		' event handler for TextChanged
		Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
            
        End Sub
		
		' event handler for TextChanged
		Protected Overridable Sub Name_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
            
        End Sub
        
		' Create Get, Set methods for column PreviousUIData
        Private _PreviousUIData As System.Collections.Hashtable = New Hashtable()

		Public Overridable Property [PreviousUIData]() As System.Collections.Hashtable
			Get
				Return Me._PreviousUIData	
			End Get
			Set(ByVal val As System.Collections.Hashtable)
				Me._PreviousUIData = val
			End Set
		End Property
		
		''' <summary>
		''' Kept in ViewState so the key survives postbacks.
		''' </summary>
		Public Property RecordUniqueId() As String			
			Get
				Return CType(Me.ViewState("BaseDepartmentsRecordControl_Rec"), String)
			End Get
			Set(ByVal value As String) 
				Me.ViewState("BaseDepartmentsRecordControl_Rec") = value
			End Set
		End Property 

		Public Property DataSource() As DepartmentsRecord
			Get
				Return (CType(Me._DataSource, DepartmentsRecord))
			End Get
			Set(ByVal value As DepartmentsRecord)
				Me._DataSource = value
			End Set
		End Property
		
		Private _checkSum As String 
		Public Overridable Property CheckSum() As String
			Get
				Return Me._checkSum
			End Get

			Set(ByVal value As String)
				Me._checkSum = value
			End Set
		End Property

        ' pagination variables
        
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal Value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _PageSize As Integer
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal Value As Integer)
                Me._PageSize = value
            End Set
        End Property


        Private _TotalRecords As Integer
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal Value As Integer)
                ' The "/" operator yields a Double before Ceiling. For example, 45 records with a
                ' PageSize of 10 give 4.5, which rounds up to 5 pages. With a PageSize of 0,
                ' TotalPages keeps its old value.
                If PageSize > 0 Then
                    Me.TotalPages = CType(Math.Ceiling(CType(value / PageSize, Double)), Integer)
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal Value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
		
        ''' <summary>
        ''' Each access searches the control tree by ID and returns Nothing if no match exists.
        ''' </summary>
        Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Name() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property        

#End Region


#Region "Form Functions"

		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            ' Call EvaluateExpressions from forms.js to handle pulling data from the current record.
            ' The "arg" parameter is not used in this function, since the current record is known.
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' This function is called when button is clicked whose redirect
            ' URL contains information from the current record, e.g. Value={Field1}
            Dim objCurrRec As DepartmentsRecord = Nothing
            
            Try
                objCurrRec = Me.GetRecord()
            Catch exc as Exception
            End Try
            
            ' GetRecord failures are ignored. A URL with a "{" expression still needs a record, so
            ' that case throws.
            If objCurrRec Is Nothing AndAlso url.IndexOf("{") >= 0 Then ' An expression to an unspecified record
                ' We requested some tableontrol data, but the record doesn't exist - abort
                Throw New Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return Me.EvaluateExpressions(url, arg, objCurrRec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
            ' This function is called when button is clicked whose redirect
            ' URL contains information from the current record, e.g. Value={Field1}
            Dim objCurrRec As DepartmentsRecord = Nothing
            
            Try
                objCurrRec = Me.GetRecord()
            Catch exc as Exception
            End Try
            
            If objCurrRec Is Nothing AndAlso url.IndexOf("{") >= 0 Then ' An expression to an unspecified record
                ' We requested some tableontrol data, but the record doesn't exist - abort
                Throw New Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            ' When includeSession is false, that choice is passed on as an explicit false.
            If (includeSession) Then
                Return Me.EvaluateExpressions(url, arg, objCurrRec, bEncrypt)
            Else
                Return Me.EvaluateExpressions(url, arg, objCurrRec, bEncrypt, false)
            End If
        End Function

        ''' <summary>
        ''' When no record is loaded, a new empty record is returned so that expressions in static
        ''' redirects can still be evaluated.
        ''' </summary>
        Public Overridable Function GetRecord() As DepartmentsRecord

			' This is called when the Current Record is needed.
            if Me.DataSource IsNot Nothing then
				Return Me.DataSource
			End If
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
				Return DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            End If
			
            ' Return a new record containing values likely to evaluate expressions in static redirects in links or Redirect.aspx.
            Return New DepartmentsRecord()
        End Function 'GetRecord

#End Region
  
  
End Class

  
End Namespace
