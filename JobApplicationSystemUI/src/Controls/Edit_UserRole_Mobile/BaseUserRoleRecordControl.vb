#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Client
Imports JobApplicationSystem.Business

#End Region

  
Namespace Controls.Edit_UserRole_Mobile

''' <summary>
''' Edits one UserRole row. The record comes from the view-state key, or else from the encrypted
''' UserRole URL parameter. The control fills the role and user drop-downs, and can save, delete or
''' cancel.
''' </summary>
Public Class BaseUserRoleRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
  
        ''' <summary>
        ''' Data sources use this delegate to run their formulas through this control's
        ''' EvaluateFormula overloads.
        ''' </summary>
        Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        
#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
             
        End Sub

        ''' <summary>
        ''' Handlers added with AddHandler do not survive a postback, so they are attached again on
        ''' every Load.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      
              AddHandler CancelButton.Click, AddressOf CancelButton_Click
            
              AddHandler RoleID.SelectedIndexChanged, AddressOf RoleID_SelectedIndexChanged
            
              AddHandler UserId0.SelectedIndexChanged, AddressOf UserId0_SelectedIndexChanged
            
	    End Sub
  
#End Region
        
#Region "Public Properties"

        ''' <summary>
        ''' Order matters here. The stored key is tried first, then the URL parameter, and the panel
        ''' is hidden whenever no record is found.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data for the control from the database
            
            ' The following code uses url parameters to load the data. Modify the code below for your own URL Parameters.
            ' You can modify the code to load the data based on any criteria of your choice (i.e. based on other controls on this page or user credentials).
            

            If Not RecordUniqueId Is Nothing AndAlso _
                RecordUniqueId.Trim <> "" Then
                ' Once DataBind has stored the key in view state, every later load takes this path
                ' and the query string is not read again.
                DataSource = JobApplicationSystem.Business.BaseUserRoleTable.GetRecord(RecordUniqueId, True)
                Exit Sub
            End If

            Dim wc As BaseClasses.Data.WhereClause = CreateWhereClause()
            ' The panel may be absent, so each use checks for Nothing.
            Dim userRolePanel As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If userRolePanel IsNot Nothing Then
               userRolePanel.Visible = True
            End If
            
            ' A blank record lets DataBind still fill the drop-downs. Hiding the panel is also
            ' what makes SaveData exit without saving.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                DataSource = New JobApplicationSystem.Business.UserRoleRecord
                
            If userRolePanel IsNot Nothing Then
               userRolePanel.Visible = False
            End If
            
                Exit Sub
            End If

            ' At most two rows are requested and only the first is used, so a user with several
            ' role rows opens whichever row the table returns first.
            Dim recList() As JobApplicationSystem.Business.UserRoleRecord = JobApplicationSystem.Business.UserRoleTable.GetRecords(wc, Nothing, 0, 2)
            If recList.Length = 0 Then
                ' Clearing RunQuery and hiding the panel marks the screen as having no record, so
                ' SaveData skips the save.
                wc.RunQuery = False
                
            If userRolePanel IsNot Nothing Then
               userRolePanel.Visible = False
            End If
            
                Exit Sub
            End If
            
            ' The record is read again by its own primary key, so later postbacks can reload it
            ' from RecordUniqueId without going back to the query string.
            DataSource = JobApplicationSystem.Business.BaseUserRoleTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            
        End Sub

        ''' <summary>
        ''' Session-held control values are cleared on every bind, so values saved earlier do not
        ''' override freshly bound data.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the data from DataSource to each control on the page.
            ' To do this, it calls the specific DataBind methods for each of the rendered subcontrols.
            ' The code for each of the subcontrols can be modified by modifying the individual
            ' DataBind methods in each of the subcontrols.

            ' The DataSource is set by the calling page before this method is called.
            ' To customize this control add your own formatting code, or override this method in
            ' UserRoleRecordControl.
            MyBase.DataBind()
            ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If DataSource Is Nothing Then
                ' With no record, the drop-downs keep their previous items and IsNewRecord is left
                ' unchanged.
                Exit Sub
            End If
                        
            ' Call the Set methods for each controls on the panel
            SetRoleID()
             
            SetRoleIDLabel()
             
            SetUserId0()
             
            SetUserIDLabel()
             
            SetCancelButton()
        
            ' IsNewRecord stays True until the record exists in the database. Delete relies on it,
            ' and it is kept in view state between postbacks.
            IsNewRecord = True
                  
            If (DataSource.IsCreated) Then
                IsNewRecord = False
                
                If Not DataSource.GetID Is Nothing Then
                   ' The saved key is what lets LoadData and GetRecord find this record again on a
                   ' postback.
                   RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If
            
            Dim shouldResetControl As Boolean 
            shouldResetControl = False
            
        End Sub

        Public Overridable Sub SetRoleID() 
            Dim defaultValue As System.String = Nothing  
            ' Three cases: a stored value is selected; an existing record with no value selects
            ' nothing; a new record uses the column default.
            If Not DataSource Is Nothing AndAlso DataSource.RoleIDSpecified Then
                defaultValue = DataSource.RoleID.ToString()
            ElseIf Not DataSource Is Nothing AndAlso DataSource.IsCreated Then
               defaultValue = Nothing
            Else
               defaultValue = JobApplicationSystem.Business.UserRoleTable.RoleID.DefaultValue
            End If
             
            ' Call Populate function to set the displayed value and the list of available items. 
            PopulateRoleIDDropDownList(defaultValue, 100)
                      
            
        End Sub

        
        Public Overridable Sub SetUserId0() 
            Dim defaultValue As System.String = Nothing  
            ' Same three cases as SetRoleID, applied to the user column.
            If Not DataSource Is Nothing AndAlso DataSource.UserId0Specified Then
                defaultValue = DataSource.UserId0.ToString()
            ElseIf Not DataSource Is Nothing AndAlso DataSource.IsCreated Then
               defaultValue = Nothing
            Else
               defaultValue = JobApplicationSystem.Business.UserRoleTable.UserId0.DefaultValue
            End If
             
            ' Call Populate function to set the displayed value and the list of available items. 
            PopulateUserId0DropDownList(defaultValue, 100)
                      
            
        End Sub

        
        Public Overridable Sub SetRoleIDLabel()
        End Sub
        
        Public Overridable Sub SetUserIDLabel()
        End Sub
        
        Public Overridable Sub ResetControl()
            ' Make any additional changes needed here.
            
        End Sub
        
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String _
                                                     , ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' Variables are cleared first, so an evaluator passed in again keeps nothing from its
            ' previous call.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim variableEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                Do While variableEnumerator.MoveNext()
                    e.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
                Loop
            End If

            If dataSourceForEvaluate Is Nothing Then
                ' With no record given, formulas are evaluated against this control's own record.
                e.DataSource = CType(Me.DataSource, BaseRecord)
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim o As Object = e.Evaluate(formula)
            If o Is Nothing Then
                ' A null result becomes an empty string, so callers never receive Nothing.
                Return ""
            ElseIf Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(o, format)
            Else
                Return o.ToString
            End If
         
        End Function
         
        ''' <summary>
        ''' This and the overloads below fill in defaults: includeDS True and no evaluator,
        ''' variables or format unless given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String _
                                                     , ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
         
        End Function
         
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String _
                                                     , ByVal variables As IDictionary(Of String, Object)) As String
            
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
                
        Public Overridable Sub RegisterPostback()
        End Sub
         
         
        Public Overridable Sub SaveData()
        
            ' LoadData runs again before the posted values are read, so GetUIData writes onto a
            ' freshly loaded record rather than onto the one bound at render time.
            LoadData()
            Dim userRolePanel As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
            If Not IsNothing(userRolePanel) Then
                ' A hidden panel means LoadData found no record, and saving then would add a row
                ' nobody chose.
                If Not userRolePanel.Visible Then
                    Exit Sub
                End If
            End If
            
            If IsNothing(Me.DataSource) Then 
                ' If the record can not be loaded display the error message.
                    Exit Sub
                                          
            ' This is a hook provided validate the DataSource before it is saved.
            End If
            ' Validate runs before the posted values are read, so it sees the record as loaded.
            Validate()
            
            ' This is a hook provided to read data from the UI/screen to the DataSource before it is saved.
            GetUIData()

            ' Save is skipped when Parse changed nothing, so an unchanged post makes no database
            ' write.
            If DataSource.IsAnyValueChanged Then
                DataSource.Save()
            End If
            
                  
            ' Set DataChanged and ResetControl to True to cause the control to get reset.
            ' This property is used by the parent control in case of a transactional form.
            DataChanged = True           
            ' These two flags make Control_PreRender reload and rebind, so the screen shows what
            ' was saved.
            ResetData = True
                
        End Sub

        Public Overridable Sub GetUIData()
            GetRoleID()
            
            GetUserId0()
            
        End Sub

        Public Overridable Sub GetRoleID()
                      
                ' The posted drop-down value is parsed into the RoleID column's type.
                DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), UserRoleTable.RoleID)
            
        End Sub
        
        Public Overridable Sub GetUserId0()
                      
                DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), UserRoleTable.UserId0)
            
        End Sub
        
         
        Public Overridable Function CreateWhereClause() As WhereClause

            Dim isWhereClauseInitialized As Boolean = False 
                
            ' The filter on the shared table instance is reset, so no earlier filter is combined
            ' with this query.
            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
              
            ' The UserRole parameter is decrypted before it is checked, so a missing parameter and
            ' one that decrypts to blank both raise the same UrlParamMissing error.
            Dim qs As String = [Page].Decrypt(Me.Page.Request.QueryString("UserRole"))
            If qs Is Nothing OrElse qs.Trim = "" Then 
                Throw New Exception([Page].GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "UserRole"))
            End If
               
            ' The decrypted parameter is stored under a fixed session key, so the last screen
            ' loaded wins.
            HttpContext.Current.Session("QueryString in Edit-UserRole-Mobile") = qs
                
            ' using url parameters
            If KeyValue.IsXmlKey(qs) Then
                ' The passed parameters are in Xml form.
                Dim pkValue As KeyValue = KeyValue.XmlToKey(qs)
                    
                
                ' Only UserId0 is read from the key, so the lookup matches on the user alone,
                ' whatever role the key also holds.
                wc.iAND(JobApplicationSystem.Business.UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobApplicationSystem.Business.UserRoleTable.UserId0))
                
            Else
                ' The passed parameters contain a simple value.
                
                wc.iAND(JobApplicationSystem.Business.UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, qs)
                
            End If
             
            Return wc
          
        End Function
         
        ''' <summary>
        ''' This overload always returns a where clause with no filters.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String _
                                                         , ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            UserRoleTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            Dim PerformSelect As Boolean = False

            
            Return wc
        
        End Function
        
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String _
                                                     , ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String _
                                                     , ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String _
                                                     , ByVal resultList As ArrayList) As Boolean
                                                                          
            ' This is the same as the full overload with stripHTML set to False.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
                                                      
        End Function
         
        
        ''' <summary>
        ''' This builds a snippet of resultItem around prefixText, limited to about columnLength
        ''' characters, and adds it to resultList. It returns True only when a new snippet was
        ''' added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String _
                                                    , ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            If stripHTML = True Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Find the first occurance of the searched string in the result.
            Dim indexOfSubString As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim finalResultItem As String = ""
            Dim foundWordsStartWith As Boolean = False
            Dim foundMatch As Boolean = False

            ' AutoTypeAheadWordSeparators goes into the pattern as written and is read as regular
            ' expression syntax; prefixText is matched as literal text.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not indexOfSubString = 0 Then
                Dim rx As RegularExpressions.Regex = New RegularExpressions.Regex(AutoTypeAheadWordSeparators + RegularExpressions.Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)

                If rx.IsMatch(resultItem) Then
                    indexOfSubString = rx.Match(resultItem).Index
                    foundWordsStartWith = True
                End If

                ' Here we are checking if prefixText is matched with the first few characters in the resultItem excluding the word separators (otherwise the search for prefixText beginning with one word separator will fail)
                If indexOfSubString >= 0 AndAlso resultItem.Chars(indexOfSubString).ToString() <> " " Then
                    Dim rx2 As RegularExpressions.Regex = New RegularExpressions.Regex("\S*" + AutoTypeAheadWordSeparators + RegularExpressions.Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)

                    If rx2.IsMatch(resultItem) Then
                        indexOfSubString = rx2.Match(resultItem).Index
                        foundWordsStartWith = True
                    End If
                End If
            End If

            ' Processing goes on only for a match at position 0, a match at the start of a word,
            ' or the anywhere mode.
            If indexOfSubString = 0 Or foundWordsStartWith Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim rx1 As RegularExpressions.Regex = New RegularExpressions.Regex("\S*" + RegularExpressions.Regex.Escape(prefixText), RegularExpressions.RegexOptions.IgnoreCase)

                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If rx1.IsMatch(resultItem) Then
                            indexOfSubString = rx1.Match(resultItem).Index
                            foundWordsStartWith = True
                        End If
                    End If

                    ' When the substring is near the end of the string, substring at the beginning of the string.
                    If (Len(resultItem) - indexOfSubString) <= columnLength Then
                        ' If no non-word characters exist before the found string then bring back the same resultItem.
                        If indexOfSubString = 0 Then
                            finalResultItem = resultItem

                        Else
                            finalResultItem = resultItem.Substring(indexOfSubString)

                        End If

                    Else
                        finalResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSubString, indexOfSubString + columnLength, StringUtils.Direction.Forward)
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds half to even: a columnLength of 30 gives 15, and 25 gives 12.
                    Dim displayCharsOnEachSide As Integer = CInt(columnLength / 2)

                    ' A result no longer than columnLength is shown whole.
                    If Len(resultItem) <= columnLength Then
                        finalResultItem = resultItem

                    ElseIf indexOfSubString + Len(prefixText) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - indexOfSubString) < displayCharsOnEachSide Then
                        ' For a match near the end, the last columnLength characters are kept,
                        ' widened to whole words leftward.
                        finalResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1) - columnLength, (Len(resultItem) - 1), StringUtils.Direction.Backward)

                    Else
                        If indexOfSubString <= displayCharsOnEachSide Then
                            finalResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)

                        Else
                            ' The window is centred on the match. Index 40 with columnLength 30
                            ' spans 25 to 55.
                            finalResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSubString - displayCharsOnEachSide, indexOfSubString - displayCharsOnEachSide + columnLength, StringUtils.Direction.Both)

                        End If
                    End If

                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim rx1 As RegularExpressions.Regex = New RegularExpressions.Regex("\s", RegularExpressions.RegexOptions.IgnoreCase)

                    ' The snippet ends at the first whitespace after the end of the match, or at the
                    ' end of the string.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfSubString, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfSubString + 1) Else endOfMatch = indexOfSubString + 1
                    If rx1.IsMatch(resultItem, endOfMatch) Then
                        indexOfSubString = rx1.Match(resultItem, endOfMatch).Index
                    Else
                        indexOfSubString = resultItem.Length
                    End If

                    If indexOfSubString > Len(resultItem) Then
                        indexOfSubString = Len(resultItem)
                    End If

                    If indexOfSubString <= columnLength Then
                        finalResultItem = resultItem.Substring(0, indexOfSubString)

                    Else
                        ' When the end point is past columnLength, the snippet is the columnLength
                        ' characters before it, widened to whole words.
                        finalResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfSubString - columnLength, indexOfSubString, StringUtils.Direction.Backward)
                    End If
                End If

                Dim prefixTextIndex As Integer = finalResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

                ' Trimming can cut the match away. The item is then dropped and False returned.
                If (prefixTextIndex < 0) Then
                    Return False
                End If

                Dim re1 As RegularExpressions.Regex = New RegularExpressions.Regex("(\r\n|\n)", RegularExpressions.RegexOptions.IgnoreCase)

                Dim lineBreakAfterIndex As Integer = (-1)

                ' Cutting at the first line break after the match keeps prefixTextIndex valid for the
                ' leftward search below.
                If re1.IsMatch(finalResultItem, prefixTextIndex) Then
                    lineBreakAfterIndex = re1.Match(finalResultItem, prefixTextIndex).Index
                End If

                If (lineBreakAfterIndex > (-1)) Then
                    finalResultItem = finalResultItem.Substring(0, lineBreakAfterIndex)

                End If

                ' RightToLeft searches leftward from prefixTextIndex, so this finds the last line break
                ' before the match, leaving one line.
                Dim re2 As RegularExpressions.Regex = New RegularExpressions.Regex("(\r\n|\n)", RegularExpressions.RegexOptions.IgnoreCase Or RegularExpressions.RegexOptions.RightToLeft)

                Dim lineBreakBeforeIndex As Integer = (-1)
                If re2.IsMatch(finalResultItem, prefixTextIndex) Then
                    lineBreakBeforeIndex = re2.Match(finalResultItem, prefixTextIndex).Index
                End If

                If (lineBreakBeforeIndex > (-1)) Then
                    finalResultItem = finalResultItem.Substring(lineBreakBeforeIndex + re2.Match(finalResultItem, prefixTextIndex).Length) 
                End If
                
                ' Empty snippets and ones already in resultList are skipped, so results stay
                ' unique across calls that share the list.
                If Not String.IsNullOrEmpty(finalResultItem) AndAlso Not resultList.Contains(finalResultItem) Then
                    resultList.Add(finalResultItem)
                    foundMatch = True
                End If
            End If
            
            Return foundMatch
        End Function
        
        Public Overridable Sub Validate()
            ' This is a hook provided to validate the DataSource before it is saved.
        End Sub

        ''' <summary>
        ''' New records are never deleted, because they have no stored key.
        ''' </summary>
        Public Overridable Sub Delete()
             
            ' Do not delete the record if it is a new one.
            If IsNewRecord Then
                Exit Sub
            End If

            ' RecordUniqueId holds the primary key as XML. DataBind sets it, so Delete has a key
            ' only after a bind of an existing record.
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            JobApplicationSystem.Business.UserRoleTable.DeleteRecord(pk)
            
        End Sub
         

#End Region
        
#Region "Helper Functions"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' The PreRender event is raised just before the page is rendered.
            '
            ' Note: To support calling Me.RegisterPostback() when a child popup window returns,
            '       call Me.Page.IsReturningFromChild in your Page_PreRender code
            '       to determine if the current page is reloading due to posting back 
            '       from a child popup window.
                        
            ' Determine if the current page state is such that we need to reload the record
            ' Depending upon your app, you may want to make any changes to the code below

            ' The code below helps to retain the state of the control across round trips to the server.

            ' As a performance enhacement, the control restores the data to its previous state after a postback.
            ' This is because data sources (including Lookup controls), expect the data to be initialized
            ' only to its default state when the page loads for the first time.
            
            Try

                ' The reload runs inside a transaction. Any exception becomes a browser alert, and
                ' EndTransaction runs in every case.
                BaseClasses.Utils.DbUtils.StartTransaction()
            
               RegisterPostback()
               ' The reload is skipped when the page has an error, so the values the user posted
               ' stay in the controls instead of being replaced by the stored record.
               If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse _
                         Me.DataChanged OrElse _
                         Me.ResetData) Then
                    ' Reload the data in the control if any of the following conditions are true:
                    '   If Me.DataChanged is set to True in the LoadData method of the current or any other control on this page.
                    '   If the page is being refreshed.
                    '   If the Me.ResetData is set to True in the LoadData method of the current or any other control on this page.
                    ' You can also change the code to specify additional conditions.
                    LoadData()
                    DataBind()
                End If
            
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' You can add any other variables that you may also want to save in
            ' Session variables.
            
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' You can clear any other variables that you may have saved in the
            ' SaveControlsToSession function.
            ' Note:  Any Session variables that are critical for the page to load
            '        correctly should not be cleared here.  They should be cleared
            '        from the Page's ClearControlsFromSession function.

          
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            ' IsNewRecord is stored as text, and Boolean.Parse reads back the "True" or "False"
            ' that SaveViewState wrote. Missing or blank values leave the current setting.
            If Not isNewRecordValue Is Nothing AndAlso _
                            isNewRecordValue.Trim <> "" Then
                IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            
            Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
            If Not checkSumValue Is Nothing AndAlso _
                            checkSumValue.Trim <> "" Then
                Me.CheckSum = checkSumValue
            End If
                  
            ' Add code here to load other view state items.
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Stored as text and read back by LoadViewState, so the flag lasts across postbacks.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
          
            ' Add code here to save other view state items.

            Return MyBase.SaveViewState()
        End Function
        
#End Region

#Region "SetCancelButton Sub Region "

        Public Overridable Sub SetCancelButton() 
        End Sub

#End Region
 

#Region "CreateWhereClause Functions"

        
        Public Overridable Function CreateWhereClause_RoleIDDropDownList() As WhereClause
        
            Dim wc As WhereClause = New WhereClause() 
            Return wc

            
        End Function
        
        
        Public Overridable Function CreateWhereClause_UserId0DropDownList() As WhereClause
        
            Dim wc As WhereClause = New WhereClause() 
            Return wc

            
        End Function
        

#End Region

#Region "Populate Lookup controls"
        
        Protected Overridable Sub PopulateRoleIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            RoleID.Items.Clear()  
            ' Add the Please Select item.
            RoleID.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

            ' Construct the where clause that is used to select related records.
            ' The WhereClause is built from Business Layer Page Data Handlers that specify the relationship as well as the
            ' values of the foreign keys used for the relationship that come from controls of supporting lookup pages.
            ' For Example:  (New JobApplicationSystem.Business.Product_Table()).CategoryId.GetValue(this.CategoryId)
            ' Returns a filter for the Product_Table's CategoryId foreign key column against the
            ' selected value from the CategoryID DropDownList control.
            ' This ensures that each related record shown in the RoleID lookup
            ' is related to the master record by CategoryID.
            Dim wc As WhereClause = CreateWhereClause_RoleIDDropDownList()
            ' Roles are listed by name, ascending.
            Dim orderByClause As OrderBy = New OrderBy(False, False)
            orderByClause.Add(JobApplicationSystem.Business.RoleTable.RoleName, OrderByItem.OrderDir.Asc)
            Dim pageSizeAndDistinct As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

            Dim recordList() As JobApplicationSystem.Business.RoleRecord = Nothing 
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

            ' When the where clause disables the query, only the Please Select item remains,
            ' though a selected value can still be added below.
            If wc.RunQuery Then
            Dim itemsAdded As Integer = 0

            Dim startingRecord As Integer = 0
            Dim recordAddedStrings As ArrayList = New ArrayList
            Do
                recordList = JobApplicationSystem.Business.RoleTable.GetRecords(wc, orderByClause, startingRecord, maxItems)
                For Each _Record As JobApplicationSystem.Business.RoleRecord In recordList
                    Dim value As string = nothing
                    Dim displayText As string = nothing
                    
                                        
                    If (_Record.RoleIDSpecified) Then
                        
                            value = _Record.RoleID.ToString()
                        
                    ' Values already in the list are skipped, and no more than maxItems rows are
                    ' added. Rows without a RoleID never reach this check.
                    If itemsAdded < maxItems AndAlso RoleID.Items.FindByValue(value) Is Nothing Then

                        ' Display text comes from the foreign key's display-as setting when that
                        ' applies. Otherwise it is the role name, and failing that the raw value.
                        Dim IsDFKA As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                        If IsDFKA AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then                           
                            displayText = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(_Record, JobApplicationSystem.Business.BaseUserRoleTable.RoleID)
                        End If
                        If Not IsDFKA Or String.IsNullOrEmpty(displayText) Then
                            displayText = _Record.Format(JobApplicationSystem.Business.RoleTable.RoleName)
                        End If

                        If displayText Is Nothing OrElse displayText.Trim = "" Then
                            displayText = value
                        End If

                        If IsNothing(displayText) Then
                            displayText = ""
                        End If

                        displayText = displayText.Trim
                        ' Long names are cut to 50 characters plus "...", so a 60-character name
                        ' shows as its first 50 characters and the dots.
                        If displayText.Length > 50 Then
                            displayText = displayText.Substring(0, 50) + "..."
                        End If

                        ' Search in the existing items with the same displayFieldValue.
                        Dim tempListItem As ListItem = RoleID.Items.FindByText(displayText)

                        ' When two roles share display text, both get the value appended. Roles
                        ' "Admin" with ids 3 and 7 show as "Admin (ID 3)" and "Admin (ID 7)", and
                        ' a third id 9 becomes "Admin (ID 9)".
                        If (Not IsNothing(tempListItem)) Then
                            recordAddedStrings.Add(displayText)
                            If Not String.IsNullOrEmpty(tempListItem.Value) Then
                                ' Ensure that the display text is different by adding Value to it.
                                tempListItem.Text = displayText & " (ID " & tempListItem.Value.Substring(0, Math.Min(tempListItem.Value.Length, 38)) & ")"
                            End If
                        End If
                        Dim displayTextListItem As ListItem = New ListItem(displayText, value)
                        RoleID.Items.Add(displayTextListItem)

                        If recordAddedStrings.Contains(displayText) AndAlso Not String.IsNullOrEmpty(value) Then
                            ' Ensure that the display text is different by adding Value to it.
                            displayTextListItem.Text = displayText & " (ID "  & value.Substring(0, Math.Min(value.Length, 38)) & ")"
                        End If

                        itemsAdded = itemsAdded + 1
                    End If
                    End If
                Next
                ' The loop stops when a batch returns fewer than maxItems rows or the cap is
                ' reached.
                startingRecord = startingRecord + 1
            Loop While recordList.Length = maxItems AndAlso itemsAdded < maxItems
            End If
            ' Perform any additional customizations on the SQL select query by modifying the 
            ' command object in the PreProcessViewCommand method of the JobApplicationSystem.Business.Role_BaseTable object.
                      
            ' Select the item in the DropDownList
            If selectedValue IsNot Nothing _
                    AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(RoleID, selectedValue) AndAlso _
                    Not MiscUtils.SetSelectedDisplayText(RoleID, selectedValue) Then

                ' A value missing from the capped list is looked up on its own, so the current
                ' role still shows even when it falls past the first maxItems entries.
                Dim aFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim dwc As WhereClause = New WhereClause()
                        
                aFilter.AddFilter(New ColumnValueFilter(JobApplicationSystem.Business.RoleTable.RoleID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
                dwc.AddFilter(aFilter, CompoundFilter.CompoundingOperators.And_Operator)
                Dim defaultRecord() As JobApplicationSystem.Business.RoleRecord = Nothing

                Try
                defaultRecord = JobApplicationSystem.Business.RoleTable.GetRecords(dwc, New OrderBy(false, false), 0, 1) 
                Dim selectedVariables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
 
                If Not defaultRecord Is Nothing AndAlso defaultRecord.Length = 1 Then
                    Dim _Record As JobApplicationSystem.Business.RoleRecord = defaultRecord(0)
                    
                    Dim value As string = nothing
                    Dim displayText As string = nothing
                        
                    If (_Record.RoleIDSpecified) Then
                        
                            value = _Record.RoleID.ToString()
                        

                    Dim IsDFKA As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                        If IsDFKA AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then                           
                           displayText = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(_Record, JobApplicationSystem.Business.BaseUserRoleTable.RoleID)
                        End If
                        If Not IsDFKA Or String.IsNullOrEmpty(displayText) Then
                            displayText = _Record.Format(JobApplicationSystem.Business.RoleTable.RoleName)
                        End If

                    

                    If displayText Is Nothing OrElse displayText.Trim = "" Then
                        displayText = value
                    End If

                        
                            ' ResetSelectedItem puts the looked-up record into the list as the
                            ' selection. If the lookup throws, the exception is swallowed and
                            ' nothing is selected.
                            MiscUtils.ResetSelectedItem(RoleID, New ListItem(displayText, value))
                    End If
                End If
                Catch
                ' In case of any exception, the RoleID items will not be added.
                End Try
            End If
                 
            ' If there are multiple display fields, then the parent/child relationship
            ' may no longer be correct. As a result, the SetSelectedDisplayText and
            ' SetSelectedValue functions may cause the parent select record to 
            ' change. If the select parent record has changed, then the child's
            ' value needs to be set to null.
            
                 
        End Sub
         
                
        Protected Overridable Sub PopulateUserId0DropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            UserId0.Items.Clear()  
            ' Add the Please Select item.
            UserId0.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

            ' Construct the where clause that is used to select related records.
            ' The WhereClause is built from Business Layer Page Data Handlers that specify the relationship as well as the
            ' values of the foreign keys used for the relationship that come from controls of supporting lookup pages.
            ' For Example:  (New JobApplicationSystem.Business.Product_Table()).CategoryId.GetValue(this.CategoryId)
            ' Returns a filter for the Product_Table's CategoryId foreign key column against the
            ' selected value from the CategoryID DropDownList control.
            ' This ensures that each related record shown in the UserId0 lookup
            ' is related to the master record by CategoryID.
            Dim wc As WhereClause = CreateWhereClause_UserId0DropDownList()
            Dim orderByClause As OrderBy = New OrderBy(False, False)
            ' Users are ordered by last name, then first name.
            orderByClause.Add(JobApplicationSystem.Business.UserTable.Lastname, OrderByItem.OrderDir.Asc)
            orderByClause.Add(JobApplicationSystem.Business.UserTable.Firstname, OrderByItem.OrderDir.Asc)
            Dim pageSizeAndDistinct As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

            Dim recordList() As JobApplicationSystem.Business.UserRecord = Nothing 
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

            If wc.RunQuery Then
            Dim itemsAdded As Integer = 0

            Dim startingRecord As Integer = 0
            Dim recordAddedStrings As ArrayList = New ArrayList
            Do
                recordList = JobApplicationSystem.Business.UserTable.GetRecords(wc, orderByClause, startingRecord, maxItems)
                For Each _Record As JobApplicationSystem.Business.UserRecord In recordList
                    Dim value As string = nothing
                    Dim displayText As string = nothing
                    
                                        
                    If (_Record.UserId0Specified) Then
                        
                            value = _Record.UserId0.ToString()
                        
                    ' Same cap and duplicate rules as the role list, applied to UserId0 values.
                    If itemsAdded < maxItems AndAlso UserId0.Items.FindByValue(value) Is Nothing Then

                        Dim IsDFKA As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                        If IsDFKA AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then                           
                            displayText = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(_Record, JobApplicationSystem.Business.BaseUserRoleTable.UserId0)
                        End If
                        If Not IsDFKA Or String.IsNullOrEmpty(displayText) Then
                            ' Without a display-as setting, the text shown for a user is the
                            ' formatted UserId0 itself.
                            displayText = _Record.Format(JobApplicationSystem.Business.UserTable.UserId0)
                        End If

                        If displayText Is Nothing OrElse displayText.Trim = "" Then
                            displayText = value
                        End If

                        If IsNothing(displayText) Then
                            displayText = ""
                        End If

                        displayText = displayText.Trim
                        If displayText.Length > 50 Then
                            displayText = displayText.Substring(0, 50) + "..."
                        End If

                        ' Search in the existing items with the same displayFieldValue.
                        Dim tempListItem As ListItem = UserId0.Items.FindByText(displayText)

                        ' Duplicate user display texts are told apart with " (ID value)", as in
                        ' the role list.
                        If (Not IsNothing(tempListItem)) Then
                            recordAddedStrings.Add(displayText)
                            If Not String.IsNullOrEmpty(tempListItem.Value) Then
                                ' Ensure that the display text is different by adding Value to it.
                                tempListItem.Text = displayText & " (ID " & tempListItem.Value.Substring(0, Math.Min(tempListItem.Value.Length, 38)) & ")"
                            End If
                        End If
                        Dim displayTextListItem As ListItem = New ListItem(displayText, value)
                        UserId0.Items.Add(displayTextListItem)

                        If recordAddedStrings.Contains(displayText) AndAlso Not String.IsNullOrEmpty(value) Then
                            ' Ensure that the display text is different by adding Value to it.
                            displayTextListItem.Text = displayText & " (ID "  & value.Substring(0, Math.Min(value.Length, 38)) & ")"
                        End If

                        itemsAdded = itemsAdded + 1
                    End If
                    End If
                Next
                startingRecord = startingRecord + 1
            Loop While recordList.Length = maxItems AndAlso itemsAdded < maxItems
            End If
            ' Perform any additional customizations on the SQL select query by modifying the 
            ' command object in the PreProcessViewCommand method of the JobApplicationSystem.Business.User_BaseTable object.
                      
            ' Select the item in the DropDownList
            If selectedValue IsNot Nothing _
                    AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(UserId0, selectedValue) AndAlso _
                    Not MiscUtils.SetSelectedDisplayText(UserId0, selectedValue) Then

                ' A user outside the capped list is looked up on its own, so the current selection
                ' still shows.
                Dim aFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim dwc As WhereClause = New WhereClause()
                        
                aFilter.AddFilter(New ColumnValueFilter(JobApplicationSystem.Business.UserTable.UserId0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
                dwc.AddFilter(aFilter, CompoundFilter.CompoundingOperators.And_Operator)
                Dim defaultRecord() As JobApplicationSystem.Business.UserRecord = Nothing

                Try
                defaultRecord = JobApplicationSystem.Business.UserTable.GetRecords(dwc, New OrderBy(false, false), 0, 1) 
                Dim selectedVariables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
 
                If Not defaultRecord Is Nothing AndAlso defaultRecord.Length = 1 Then
                    Dim _Record As JobApplicationSystem.Business.UserRecord = defaultRecord(0)
                    
                    Dim value As string = nothing
                    Dim displayText As string = nothing
                        
                    If (_Record.UserId0Specified) Then
                        
                            value = _Record.UserId0.ToString()
                        

                    Dim IsDFKA As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                        If IsDFKA AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then                           
                           displayText = JobApplicationSystem.Business.BaseUserRoleTable.GetDFKA(_Record, JobApplicationSystem.Business.BaseUserRoleTable.UserId0)
                        End If
                        If Not IsDFKA Or String.IsNullOrEmpty(displayText) Then
                            displayText = _Record.Format(JobApplicationSystem.Business.UserTable.UserId0)
                        End If

                    

                    If displayText Is Nothing OrElse displayText.Trim = "" Then
                        displayText = value
                    End If

                        
                            ' If this lookup throws, the exception is swallowed and the drop-down
                            ' is left without that user selected.
                            MiscUtils.ResetSelectedItem(UserId0, New ListItem(displayText, value))
                    End If
                End If
                Catch
                ' In case of any exception, the UserId0 items will not be added.
                End Try
            End If
                 
            ' If there are multiple display fields, then the parent/child relationship
            ' may no longer be correct. As a result, the SetSelectedDisplayText and
            ' SetSelectedValue functions may cause the parent select record to 
            ' change. If the select parent record has changed, then the child's
            ' value needs to be set to null.
            
                 
        End Sub
         
#End Region

#Region "Button Handlers "

        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

        
            Dim bPerformRedirectBack As Boolean = True
            Dim redirectUrl As String = ""

            Try
                
      ' A non-empty "target" request value means the screen is in a popup, so it is closed by
      ' script instead of redirecting. A missing value compares equal to "" in VB, so the redirect
      ' happens.
      If Me.Page.Request("target") <> "" Then
         bPerformRedirectBack = False
         ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
      End If
      
            Catch ex As Exception
                ' Report the error message to the end user
                bPerformRedirectBack = False
                ' After an error the alert is shown and no redirect happens, so the user stays on
                ' the page with the message.
                Me.Page.ErrorOnPage = True

                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Any code here will be called even if an error occurs in this method.
            End Try

            If bPerformRedirectBack Then
                ' Control values are kept in session before leaving, so they can be restored if
                ' the user comes back. Nothing is saved to the database.
                Me.Page.ShouldSaveControlsToSession = True
                ' it will transfer control to the previous page
                Me.Page.RedirectBack()
            End If

        End Sub 
      
        
#End Region

#Region " Set Prev Page Labels and Links "
        
#End Region

#Region "Handlers for RoleID"

        Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is generated due to one of the following scenarios:
            ' 1. User selects a different parent record through a popup window
            ' 2. User clicks on [Clear] link when a record is selected in the DropDownList control
            ' 3. If the control is an editable dropdown and a record is selected in the DropDownList control 
            '    and a different value is entered in the ComboBox portion of the control so that the selection no longer matches the text
         
            ' Retrieve the selected value from the session variable.
            
                Dim popupScreenSelectedTextOrig As String = [Page].Session(RoleID.ClientID + "_SelectedValue")
                Dim popupScreenSelectedText As String = CType([Page].Session(RoleID.ClientID + "_SelectedDisplayText"), String)
                ' A popup selection is handed over through two session keys built from the
                ' control's ClientID. Both must be non-empty for it to apply.
                If popupScreenSelectedText <> "" AndAlso _
                        popupScreenSelectedTextOrig <> "" Then
                    RoleID.Items.Add(New ListItem(popupScreenSelectedText, popupScreenSelectedTextOrig))
                    ' The item just added becomes the selection, whatever was selected before.
                    RoleID.SelectedIndex = RoleID.Items.Count - 1
                    ' The keys are removed after use, so the same popup selection is applied only
                    ' once.
                    [Page].Session.Remove(RoleID.ClientID + "_SelectedValue")
                    [Page].Session.Remove(RoleID.ClientID + "_SelectedDisplayText")
                End If

        End Sub 
       
        
#End Region

#Region "Handlers for UserId0"

        Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' This event is generated due to one of the following scenarios:
            ' 1. User selects a different parent record through a popup window
            ' 2. User clicks on [Clear] link when a record is selected in the DropDownList control
            ' 3. If the control is an editable dropdown and a record is selected in the DropDownList control 
            '    and a different value is entered in the ComboBox portion of the control so that the selection no longer matches the text
         
            ' Retrieve the selected value from the session variable.
            
                Dim popupScreenSelectedTextOrig As String = [Page].Session(UserId0.ClientID + "_SelectedValue")
                Dim popupScreenSelectedText As String = CType([Page].Session(UserId0.ClientID + "_SelectedDisplayText"), String)
                ' Same session handoff as the role drop-down, keyed by the UserId0 ClientID.
                If popupScreenSelectedText <> "" AndAlso _
                        popupScreenSelectedTextOrig <> "" Then
                    UserId0.Items.Add(New ListItem(popupScreenSelectedText, popupScreenSelectedTextOrig))
                    ' The newly added user item becomes the selection.
                    UserId0.SelectedIndex = UserId0.Items.Count - 1
                    ' Both keys are cleared, so a later SelectedIndexChanged does not add the item
                    ' again.
                    [Page].Session.Remove(UserId0.ClientID + "_SelectedValue")
                    [Page].Session.Remove(UserId0.ClientID + "_SelectedDisplayText")
                End If

        End Sub 
       
        
#End Region

#Region "Helper Properties"
        
        Public Overridable Property PreviousUIData() As Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Collections.Hashtable)
                _PreviousUIData = Value
            End Set
        End Property
        
        Private _PreviousUIData As New Collections.Hashtable

                       
        ' This function holds the unique identifier for the record currently being
        ' modified by the control.  The unique Id contains the columns from the 
        ' record's primary key in XML form.

        Public Property RecordUniqueId() As String
            Get
                ' The key is kept in view state under a name unique to this control, so it
                ' survives postbacks.
                Return CType(ViewState("BaseUserRoleRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseUserRoleRecordControl_Rec") = value
            End Set
        End Property
        
        ''' <summary>
        ''' This hides the base property with a typed one, and both share the same stored record.
        ''' </summary>
        Public Shadows Property DataSource() As UserRoleRecord
            Get
                Return CType(Me._DataSource, UserRoleRecord)
            End Get
            Set(ByVal value As UserRoleRecord)
                Me._DataSource = value
            End Set
        End Property

        ' This is either the unique id of the record in XML form or 
        ' the Where and OrderBy clauses serialized into a String because 
        ' the actual search criteria can be very lengthy. 
        ' This property is used to detect changes to multiple entries of
        ' a record in the Edit page, or selection of a different record
        ' in the Details page.
        
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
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

    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
            If PageSize > 0 Then
                ' TotalPages rounds up: 45 records with PageSize 20 gives 3. PageSize must be set
                ' first, since with 0 TotalPages keeps its old value.
                TotalPages = CType(System.Math.Ceiling(value / PageSize), Integer)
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

#End Region
  
#Region "Helper Properties"
  
        Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
            Get
                ' Each access searches the control tree again and returns Nothing when the control
                ' is absent.
                Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton) 
            End Get
        End Property
  
        Public ReadOnly Property RoleID() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RoleID"), System.Web.UI.WebControls.DropDownList) 
            End Get
        End Property
  
        Public ReadOnly Property RoleIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
  
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
  
        Public ReadOnly Property UserId0() As System.Web.UI.WebControls.DropDownList
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UserId0"), System.Web.UI.WebControls.DropDownList) 
            End Get
        End Property
  
        Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "UserIDLabel"), System.Web.UI.WebControls.Literal) 
            End Get
        End Property
  
#End Region
 
#Region "Helper Methods"

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return [Page].EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return [Page].EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
            
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As UserRoleRecord = Nothing

            Try
                rec = GetRecord()
            Catch ex As Exception
                ' Record could not be obtained. Pass a null to the utility function.
            Finally
                ' Any clean up code goes here 
            End Try

            ' A failed record lookup matters only when the URL has a { placeholder to fill.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Cannot evaluate the expression; raise an error
                Throw new Exception([Page].GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As UserRoleRecord = Nothing

            Try
                rec = GetRecord()
            Catch ex As Exception
                ' Record could not be obtained. Pass a null to the utility function.
            Finally
                ' Any clean up code goes here 
            End Try

            ' Same rule as the overload above. An unresolved record is an error only when
            ' placeholders are present.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Cannot evaluate the expression; raise an error
                Throw new Exception([Page].GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End If

            ' Without session values, False is passed on explicitly to the five-argument overload.
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End Function
        
        ''' <summary>
        ''' The loaded record is preferred. Failing that, it is read again by key from view state,
        ''' and with neither an error is raised.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRoleRecord

            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If

            If RecordUniqueId IsNot Nothing Then
                Return BaseUserRoleTable.GetRecord(RecordUniqueId, True)
            End If

            ' Record could not be identified as no unique record id is specified.
            Throw new Exception([Page].GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function

        ''' <summary>
        ''' This cast fails if the control is placed on a page not derived from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
	
#End Region
 
    End Class
   
End Namespace
