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
Imports BaseClasses.Utils.StringUtils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_Role_Mobile

#Region "Section 1: Begin User-Modifiable Code for Namespace"


#End Region
  
  Public Class BaseRoleRecordControl
        Inherits BaseApplicationRecordControl
    
#Region "Section 2: Do not modify this section."
    
        ''' <summary>
        ''' The delegate is bound to this instance's EvaluateFormula when the control is
        ''' constructed.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
        End Sub
        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            ' Register the event handlers.
            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
            
            AddHandler Me.RoleName.TextChanged, AddressOf RoleName_TextChanged
            
        End Sub
        
        Public Overridable Sub LoadData()
            ' Load the Panel Record and the related records based on the Primary Key and set them into the datasource.
            
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' A non-empty RecordUniqueId comes back from ViewState on postback, so the record
                ' is reloaded by that key and the query string is not read again.
                Me.DataSource = BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
          
            ' CreateWhereClause throws when the decrypted "Role" parameter is missing or blank, so
            ' LoadData can only get past this point with a key in the URL.
            Dim joinClause As WhereClause = Me.CreateWhereClause()
            Dim PanelRecordControl As Panel = CType(MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), Panel)
            If Not (PanelRecordControl Is Nothing) Then
                PanelRecordControl.Visible = True
            End If
            ' A missing clause, or one marked not to run, binds a blank RoleRecord and hides the
            ' panel.
            If joinClause Is Nothing OrElse Not joinClause.RunQuery Then
                Me.DataSource = New RoleRecord
                If Not (PanelRecordControl Is Nothing) Then
                    PanelRecordControl.Visible = False
                End If
                Return
            End If
            
            ' Retrieve the record from the database 
            Dim recList As RoleRecord() = BaseRoleTable.GetRecords(joinClause, Nothing, 0, 2)
            
            ' When no role matches, DataSource is not assigned on this path and the panel is
            ' hidden, so SaveData returns before saving.
            If recList.Length = 0 Then
                joinClause.RunQuery = False
                If Not (PanelRecordControl Is Nothing) Then
                    PanelRecordControl.Visible = False
                End If
                Return
            End If
            
            ' Only the first of up to two matching rows is used, and it is fetched again by its
            ' own key.
            Me.DataSource = BaseRoleTable.GetRecord(recList(0).GetID.ToXmlString, True)
          
        End Sub
        
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession
            
        End Sub
        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession
            
        End Sub
        
        Public Overrides Sub DataBind()
            ' The DataBind method binds user interface controls to the values from the record.
            ' Formatting of the values is also performed here. If you wish to bind a control to a different value, or 
            '  do not want to use the automatic binding for a specific control, comment out (or remove) the call to Bind in this method.
            
            ' Call the base class's DataBind method.
            MyBase.DataBind
            ' Session-held control values are cleared after the base bind, so they are not applied
            ' again on a later bind.
            Me.ClearControlsFromSession()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without a record, no control is set and IsNewRecord keeps its previous value.
                Return
            End If
        
            ' Setup the data-bound controls.
            
                Me.SetRoleName()
            
                Me.SetRoleNameLabel()
            
                Me.SetCancelButton()
            ' A record counts as new unless its IsCreated flag is set. Only then is its key copied
            ' into RecordUniqueId, which lets later postbacks reload it by key.
            Me.IsNewRecord = true
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = false
                If Not (Me.DataSource.GetID Is Nothing) Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
                End If
            End If
          
    End Sub
        
#End Region

#Region "Section 3: Begin User-Modifiable Code for Section 3"
    ' You may enter custom code in this Region and it will be preserved.
  
        Public Overridable Sub SetRoleName()
            If Not (Me.DataSource) Is Nothing AndAlso (Me.DataSource.RoleNameSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(BaseRoleTable.RoleName)
                Me.RoleName.Text = formattedValue
            Else
                Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
            End If
            
            ' The TextChanged handler is added here each time the value is set, as well as in
            ' Control_Load.
            AddHandler Me.RoleName.TextChanged, AddressOf RoleName_TextChanged
        
        End Sub
        
    
        Public Overridable Sub SetRoleNameLabel()
        End Sub
        
        Public Overridable Sub ResetControl()
        
        End Sub
    
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Variables are cleared first, so a reused evaluator keeps none from an earlier call.
            e.Variables.Clear
            If Not (variables Is Nothing) Then
                Dim var As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While var.MoveNext
                    e.Variables.Add(var.Current.Key, var.Current.Value)
                Loop
            End If
            
            ' With no record passed in, the formula runs against this control's own record.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim rawvalue As Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing yields an empty string, not an exception.
            If rawvalue Is Nothing Then
                Return ""
            End If
            
            ' A format is applied only when one is given and the formula has no Format( call of
            ' its own. Otherwise the raw value's ToString is returned.
            If (Not String.IsNullOrEmpty(format)) Then
                ' return the raw value if the formula already has a Format() function call in it
                If String.IsNullOrEmpty(formula) OrElse (formula.IndexOf("Format(") < 0) Then
	                Return BaseFormulaUtilsGEN.Format(rawvalue, format)
	            End If
	        End If
            
            Return rawvalue.ToString
        
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        
    
        Public Overridable Sub RegisterPostback()
        End Sub
        
    
        Public Overridable Sub SaveData()
            ' Perform any processing required before saving the panel record and its related records.
            
            Me.LoadData
		
            Dim PanelRecordControl As Panel = CType(MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), Panel)
            
            ' A hidden panel means LoadData found no role, so saving returns without doing
            ' anything.
            If (Not (IsNothing(PanelRecordControl))) AndAlso Not PanelRecordControl.Visible Then
                Return
            End If
            
            If (IsNothing(Me.DataSource)) Then
                Return
            End If
          
            ' Validate runs before the UI values are parsed into the record, and a failing check
            ' is expected to throw and abort the save.
            Me.Validate
            
            ' Save the panel record.
            Me.GetUIData
            ' Save is called only when a parsed value actually differs from the loaded one.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save
            End If
      
            ' Both flags are set even when nothing changed, which forces PreRender to reload and
            ' rebind.
            Me.DataChanged = True
            Me.ResetData = True
        
        End Sub
        
        
        Public Overridable Sub GetUIData()
        
            
                Me.GetRoleName()
            
        End Sub
        
        Public Overridable Sub GetRoleName()
            Me.DataSource.Parse(Me.RoleName.Text, BaseRoleTable.RoleName)
        End Sub
        
  
        
        Public Overridable Function CreateWhereClause() As WhereClause
            ' This CreateWhereClause is used for loading the data.
            
            
            
            RoleTable.Instance.InnerFilter = Nothing ' This filter is targetted at data tabular list in this panel; This specific filter doesn't apply here. The data shown on this panel is controlled by the panel filters.
            Dim wc As WhereClause = New WhereClause
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected column header filters.
            ' 4. Foreign Key values.
            ' 5. Static clause from the content tabs.
            
                    
            Dim pkValue As String = Me.Page.Decrypt(Me.Page.Request.QueryString.Item("Role"))
          
            If pkValue Is Nothing OrElse pkValue.Trim = "" Then
                ' The resource text has "{URL}" replaced by the parameter name, so the message
                ' names "Role".
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Role"))
            End If
          
            ' The decrypted key is kept in Session under a page-specific name, overwriting any
            ' earlier value on each load.
            HttpContext.Current.Session("QueryString in Edit-Role-Mobile") = pkValue
            
            ' The key may arrive as an XML KeyValue or as a plain RoleID value, and both forms
            ' filter on RoleID only.
            If KeyValue.IsXmlKey(pkValue) Then
                Dim pkValueKey As KeyValue = KeyValue.XmlToKey(pkValue)
                wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo,  pkValueKey.GetColumnValueString(BaseRoleTable.RoleID))
            Else
                wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo,  pkValue)
            End If
            
            Return wc
        End Function
        
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        	' This CreateWhereClause method creates a clause from the search criteria entered in the Quick Search panel.
            RoleTable.Instance.InnerFilter = Nothing ' This filter is targetted at data tabular list in this panel; This specific filter doesn't apply here. The data shown on this panel is controlled by the panel filters.
            ' This overload adds no conditions, so the clause it returns matches every role.
            Dim wc As WhereClause = New WhereClause
            ' Compose the WHERE clause consiting of:
            ' 1. Static clause defined at design time.
            ' 2. User selected search criteria.
            ' 3. User selected column header filters.
            ' 4. Foreign Key values.
            ' 5. Static clause from the content tabs.
			
            Dim isTargetFullSearch As Boolean = False
            
            Dim APPRELATIVEVIRTUALPATH As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
    
            Return wc
      
        End Function
            
		Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
    		Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
		End Function
		
        Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText As String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
   			Dim displayableResultItem As String = ""
            Dim searchFound As Integer
            Dim isSearchTextFound As Boolean = False
           	If (stripHTML) Then
       	        prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
           	    resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
           	End If
			' The result is -1 when the prefix is absent and 0 when the result starts with it. The
			' comparison is case-insensitive under the current culture.
			searchFound = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
			Dim FoundAtWordBegin As Boolean = False
			' When AutoTypeAhead Search is made for the words begining with search string then
			' check for firstMatchedPosition to the position of search string. If not then
			' search for just search String
			If InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And searchFound <> 0 Then
				Dim regex As System.Text.RegularExpressions.Regex
            	regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators &  System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            	
            	If ( regex.IsMatch(resultItem) ) Then
					searchFound = regex.Match(resultItem).Index
					FoundAtWordBegin = True
            	End If
            	If searchFound >= 0 AndAlso resultItem.Chars(CInt(searchFound)).ToString <> " " Then
                	'If first match of the search string is not at the begining of the word then check for word begining that contains the searchString
                	Dim wholeWordSeparated As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                	If ( wholeWordSeparated.IsMatch(resultItem) ) Then
                    	searchFound = wholeWordSeparated.Match(resultItem).Index
                    	FoundAtWordBegin = True
                	End If
            	End If
			End If
            ' to display 125 round about characters with search string in the middle of the result
            If searchFound = 0 Or FoundAtWordBegin Or InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim regex As System.Text.RegularExpressions.Regex
                    ' Display string from first match of the search string to the end of the length defined for display.
                    regex = New System.Text.RegularExpressions.Regex("\S*" &  System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex.IsMatch(resultItem) Then
						searchFound = regex.Match(resultItem).Index
						FoundAtWordBegin = True
				    End If
                    ' if remaining character are less than column length
                    If (Len(resultItem) - searchFound <= columnLength) Then
                        If searchFound = 0 Then
                        	displayableResultItem = resultItem
                        Else
                        	displayableResultItem = resultItem.Substring(searchFound)
                		End If    
                    Else
                            ' avoid the partial match of the next word
                            displayableResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem,searchFound, (searchFound + columnLength), BaseClasses.Utils.StringUtils.Direction.Forward)
						
                    End If
                ElseIf InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds half to even. For example, columnLength 125 gives displayLength
                    ' 62, so a match within the first 62 characters shows the opening 125
                    ' characters.
                    Dim displayLength As Integer = CInt(columnLength / 2)
                    If (Len(resultItem) <= columnLength) Then
                        displayableResultItem = resultItem
                    ElseIf searchFound + Len(prefixText) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - searchFound) < displayLength Then
                    	' case where search result is at the end of the display result
							displayableResultItem = (BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) -1 - (columnLength), (Len(resultItem) - 1), BaseClasses.Utils.StringUtils.Direction.Backward))
                    ElseIf searchFound <= displayLength Then
                        ' case where search result is at the begining of the display result
                        ' if the search result is within the first 62 result characters
                        	displayableResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    Else
                            ' case where search result is in the middle of the display result
                        ' avoid partial first and end words
                        displayableResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, searchFound - displayLength, (searchFound - displayLength) + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                    End If
                ElseIf InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Displayable string would end just after the search string ends.
                    Dim regex As System.Text.RegularExpressions.Regex
                    ' The search for the next whitespace starts at the end of the
                    ' match. When none is found, the display runs to the end of the text.
                    regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(searchFound, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), searchFound + 1) Else endOfMatch = searchFound + 1
                    If regex.IsMatch(resultItem, endOfMatch) Then
                        searchFound = regex.Match(resultItem, endOfMatch).Index
                    Else
                        searchFound = resultItem.Length
                    End If
                    ' if the next space is found within the display length and there is space after display length
                    ' display the all characters till first empty space.
                    If searchFound > Len(resultItem) Then
                        searchFound = Len(resultItem)
                    End If
                    ' If that word end lies within columnLength, the text from the start up to it
                    ' is shown. Otherwise the columnLength characters before it are shown, cut to
                    ' whole words.
                    If searchFound <= columnLength Then
                        displayableResultItem = resultItem.Substring(0, searchFound)
                    Else
                        ' avoid partial word at the begining
                        displayableResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, searchFound - columnLength, searchFound, BaseClasses.Utils.StringUtils.Direction.Backward)
					End If
                End If
                ' removing the carriage returns from the displayable result if any.
                searchFound = displayableResultItem.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                ' If the resulting displayable string does not contain the search, return false.
                If searchFound < 0 Then
                    Return False
                End If
                Dim carriageReturnFound As Integer = -1
                Dim regex1 As System.Text.RegularExpressions.Regex, regex2 As System.Text.RegularExpressions.Regex
                ' Both CRLF and lone LF count as line breaks. The text is cut at the first break
                ' at or after the match.
                regex1 = New System.Text.RegularExpressions.Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regex1.IsMatch(displayableResultItem, searchFound) Then
                    carriageReturnFound = CInt(regex1.Match(displayableResultItem, searchFound).Index)
                End If
                Dim returnFound As Integer = carriageReturnFound
                ' cut the string the first carriage return found within the displayable result.
                If(returnFound > -1) Then
                    displayableResultItem = displayableResultItem.Substring(0, returnFound)
                End If
                Dim prevCarriageReturnFound As Integer = -1
                ' The right-to-left search from the match finds the nearest break before it. The
                ' text then starts after that break, skipping 2 characters for CRLF and 1 for LF.
                regex2 = New System.Text.RegularExpressions.Regex("(" & ChrW(13) & ChrW(10) & "|" & ChrW(10) & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                If regex2.IsMatch(displayableResultItem, searchFound) Then
                    prevCarriageReturnFound =	CInt(regex2.Match(displayableResultItem, searchFound).Index)
                End If
                returnFound = prevCarriageReturnFound
                ' cut the string from carriage return end found to begining of the display result.
                If returnFound > -1 Then
                    displayableResultItem = displayableResultItem.Substring(CInt(returnFound + regex2.Match(displayableResultItem, searchFound).Length))
                End If
                ' Empty or duplicate texts are not added, so True means a new entry was appended
                ' to resultList.
                If Not (String.IsNullOrEmpty(displayableResultItem) OrElse resultList.Contains(displayableResultItem)) Then
                    resultList.Add(displayableResultItem)
                    isSearchTextFound = True
                End If
            End If

            Return isSearchTextFound

        End Function
        
       
    Public Overridable Sub Validate()
        ' The validate method is called prior to performing a save operation.
        ' If the custom validation fails, throw an exception with an appropriate error message.
        	End Sub
	
   	
      
        
        Public Overridable Sub Delete()
            ' Perform any processing required before deleting the panel record and its related records.
            
            If Me.IsNewRecord Then
                Return
            End If
	
            ' RecordUniqueId must hold an XML key here. It is set by DataBind only for records
            ' that already exist, and new records return earlier.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
            BaseRoleTable.DeleteRecord(pkValue)
        
        End Sub
        
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Load data from the database.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback
                
                ' The reload and rebind is skipped after an error, so the values the user entered
                ' stay on screen. It runs only on refresh or after a save or reset has flagged it.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load the data from the database and update the user interface.
                    Me.LoadData
                    Me.DataBind
                End If
            
			Catch ex As Exception
                ' Any load failure is shown as a script alert instead of being thrown, and
                ' EndTransaction runs in every case.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
			End Try 
        End Sub
        
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
			
            ' IsNewRecord travels in ViewState as "True" or "False" text, which Boolean.Parse
            ' reads back. A missing or blank entry leaves the current value.
            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If Not ((isNewRecordText) Is Nothing) AndAlso (isNewRecordText.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
		
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not ((myCheckSum) Is Nothing) AndAlso (myCheckSum.Trim <> "") Then
                Me.CheckSum = myCheckSum
            End If
				
        End Sub
        
        Protected Overrides Function SaveViewState() As Object
            ' These values must be written before the base call, or they would not be part of the
            ' saved state.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState
        End Function
        
#End Region

    
#Region "Event Handler Delegates"


	Public Overridable Sub SetCancelButton()
	End Sub

	Public Overridable Sub CancelButton_Click (ByVal sender As Object, ByVal args As ImageClickEventArgs)
        			Dim isTransactionSuccess As Boolean = True
		Dim transactionErrorMessage As String = ""
	
		Try
			' In VB, comparing a string with <> treats Nothing as "", so a missing "target"
			' parameter is handled like an empty one. When a target is present, the popup is
			' closed by script and no redirect follows.
			If Me.Page.Request("target") <> ""	Then
				isTransactionSuccess = false
            	ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
		Catch ex As Exception
			isTransactionSuccess = false
    	    Me.Page.ErrorOnPage = True
      	    
    		' Report the error message to the end user
      	    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message) 
      	    
		Finally
			
	        
		End Try
         
		If isTransactionSuccess Then
            
            	
	        ' The flag is set before RedirectBack, so control values are saved to Session for the
	        ' page being returned to.
	        Me.Page.ShouldSaveControlsToSession = True
			Me.Page.RedirectBack()
        End If
	
	End Sub

        
    Protected Overridable Sub RoleName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
	End Sub

#End Region

#Region "Helper Properties"
    
    ' PreviousUIData is set when a Data changed, This is used to
    '  return things like the Previous Value, or DB Value of the last 
    '  changed field.
    public overridable Property PreviousUIData() As Hashtable
	Get
        return Me._PreviousUIData
	End Get
	Set(ByVal value As Hashtable)
		Me._PreviousUIData = value
	End Set
	End Property
	Private _PreviousUIData as HashTable = new HashTable()
    
    Public Property RecordUniqueId() As String
		Get
			' The key is kept in ViewState, so it survives postbacks without a database read.
			Return CType(ViewState("BaseRoleRecordControl_Rec"), String)
		End Get
		Set(ByVal value As String)
			ViewState("BaseRoleRecordControl_Rec") = value
		End Set
    End Property

    
    
    Shadows Public Property DataSource() As JobApplicationSystem.Business.RoleRecord
        Get
            ' This shadows the base DataSource, keeping the base field but typing it as
            ' RoleRecord.
            Return CType(Me._DataSource, JobApplicationSystem.Business.RoleRecord)
        End Get
        Set(ByVal value As JobApplicationSystem.Business.RoleRecord)
            Me._DataSource = value
        End Set
    End Property
	
	Public Overridable Property CheckSum As String
		Get
			Return Me._checkSum
		End Get
		Set (ByVal value As String)
			Me._checkSum = value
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
			' TotalPages is recomputed only when PageSize is above zero at the time TotalRecords
			' is set. For example, 45 records with PageSize 20 gives Ceiling(2.25) = 3.
			If Me.PageSize > 0 Then Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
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
  
    Public ReadOnly Property CancelButton() As ImageButton
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
       	End Get
    End Property

    
    
    
    
    Public ReadOnly Property RoleName() As TextBox
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), TextBox)
		End Get
    End Property

    Public ReadOnly Property RoleNameLabel() As Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), Literal)
		End Get
    End Property
    
    
    Public ReadOnly Property Title() As Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
		End Get
	End Property
    
#End Region

#Region "Helper Functions"
    
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function
	
	Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
		Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
	End Function
	
	Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
		Dim rec As RoleRecord = Nothing
		Try
			rec = Me.GetRecord()
		Catch ex As Exception
			' Do nothing, rec is not initialized
			' Expressions which need Record will not be evaluated.
		End Try
		' A failure from GetRecord is swallowed. A URL with no "{" can still be evaluated without
		' a record, but one that has a "{" needs a record and throws.
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If
	
		Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
	End Function
	
	Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
		Dim rec As RoleRecord = Nothing
		Try
			rec = Me.GetRecord()
		Catch ex As Exception
			' Do nothing, rec is not initialized
			' Expressions which need Record will not be evaluated.
		End Try
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If
		' When includeSession is True, the call uses the overload without that flag. Only False is
		' passed on explicitly.
		If (includeSession) Then
			Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
		Else
			Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
		End If	

	End Function
		
    ''' <summary>
    ''' The loaded DataSource comes first, then a fetch by RecordUniqueId. With neither available
    ''' this throws instead of returning Nothing.
    ''' </summary>
    Public Overridable Shadows Function GetRecord() As RoleRecord
		' The DataSource should be set before calling this method.
		' This method returns null when the Data Source Record does not exist and could not be created.
		If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        
        If Not RecordUniqueId Is Nothing Then
        	Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
	End Function

			
	Public Shadows ReadOnly Property Page() As BaseApplicationPage
		Get
			Return CType(MyBase.Page, BaseApplicationPage)
		End Get
	End Property

#End Region


  End Class
  
End Namespace
