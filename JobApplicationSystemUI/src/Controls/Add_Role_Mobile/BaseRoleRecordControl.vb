#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic

Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.UI.Controls
Imports System.Text.RegularExpressions

#End Region

  
Namespace Controls.Add_Role_Mobile

#Region "Section 1: Using directives and beginning of class."

Public Class BaseRoleRecordControl
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: beginning of class."

    ''' <summary>
    ''' Bound through Me, so a subclass override of this EvaluateFormula overload is the one called
    ''' through the delegate.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Control events and data handling"
    
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
    End Sub


    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    
        ' Handlers added in code are not kept between requests, so they are attached again on
        ' every load.
        AddHandler CancelButton.Click, AddressOf CancelButton_Click
    
        AddHandler RoleName.TextChanged, AddressOf RoleName_TextChanged
    
    End Sub

    
    Public Overridable Sub LoadData()
    
        If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
            ' A key already held in view state takes precedence over the query string, so after
            ' the first bind, postbacks reload the same record.
            Me.DataSource = BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
    
        Dim wc As WhereClause = CreateWhereClause()
        ' Do we have a where condition in prev step. (RunQuery is true only if we have a where condition which also doesn't have values).
        If wc Is Nothing OrElse wc.RunQuery = False Then
            ' Don't run the query.
            Me.DataSource = New RoleRecord()
            Return
        End If
    
    
        ' Only the first match is used. At most two rows are requested from page 0.
        Dim recList() As RoleRecord = BaseRoleTable.GetRecords(wc, Nothing, 0, 2)
    
        ' If no record is returned from the query then stop here.
        If recList.Length = 0 Then
            wc.RunQuery = False
            Return
        End If
    
        Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), RoleRecord)
    
    End Sub

    
    Public Overrides Sub DataBind()
        MyBase.DataBind()
    
        Me.ClearControlsFromSession()
    
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If
    
        ' Below calls will set the values of web controls based on the values 
        ' from the database in the format appropriate for display.
    
        SetRoleName()
    
        SetRoleNameLabel()
    
        SetCancelButton()
    
        ' IsNewRecord is false only for a record that already exists in the database. The key is
        ' stored as XML because Delete and later loads read it back with KeyValue.XmlToKey.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    
        Dim hasRecord As Boolean = False
    
    End Sub


    Public Overridable Sub SetRoleName()
        If Not Me.DataSource Is Nothing AndAlso DataSource.RoleNameSpecified Then
    
            Dim formattedValue As String = Me.DataSource.Format(BaseRoleTable.RoleName)
            Me.RoleName.Text = formattedValue
    
        Else
    
            ' A record without a stored role name, such as a new one, shows the column's default
            ' value.
            Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
        
        End If
                  
        AddHandler RoleName.TextChanged, AddressOf RoleName_TextChanged
    End Sub             
          
    
    Public Overridable Sub SetRoleNameLabel()
                    
    End Sub
    
    Public Overridable Sub ResetControl()
        
    End Sub
    

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      
    
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
    
        ' An evaluator passed in for reuse is cleared first, so variables from an earlier call
        ' never leak into this evaluation.
        e.Variables.Clear()
        If (variables IsNot Nothing) Then
            Dim varEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While varEnum.MoveNext
                e.Variables.Add(varEnum.Current.Key, varEnum.Current.Value)
            Loop
        End If
        
    
        ' With no record given, the formula reads fields from this control's current record.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
    
        e.CallingControl = Me
        Dim objectResult As Object = e.Evaluate(formula)
    
        ' This is an error. However, formula evaluator returns an error string for debugging purposes.
        ' So, just return empty string.
        If objectResult Is Nothing Then
            ' The evaluator returns Nothing on error, and the caller gets an empty string instead
            ' of an exception.
            Return ""
        End If
    
        ' A formula that already contains Format( has its formatting applied inside the formula,
        ' so the format string is not applied a second time.
        If (format IsNot Nothing) AndAlso (format.Length > 0) Then
            ' Some scenarios:
            ' 1. The formula editor allows wrapping Format expression around format sub function, so it will already be applied.
            '     Don't apply it again. (e.g. result of formula will be a string, like =Format($RATE, "$#.00"))
            If (formula Is Nothing) OrElse (formula.Length <= 0) OrElse (formula.IndexOf("Format(") < 0) Then
                ' 2. The formula input may just be plain text. (That is, they are not formulas. Like "Favorites")
                Return BaseFormulaUtilsGEN.Format(objectResult, format)
            End If
        End If
    
        Return objectResult.ToString()
    
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
           
        ' Callers that give no evaluator get a new one created inside the full overload.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
               
    End Function

 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
           
        ' The shorter overloads default includeDS to True and pass no evaluator.
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
               
    End Function

 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
           
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
               
    End Function

 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
           
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
               
    End Function

 

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
           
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

        ' The record is reloaded before the form values are parsed into it. The posted text is
        ' then applied to the current stored row, or to a new record, and not to the object from
        ' the previous request.
        LoadData()
        If Me.DataSource Is Nothing Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Me.Validate()
        Me.GetUIData()

        ' Save runs only when parsing changed a value, so submitting an unedited form does not
        ' write to the database.
        If (Me.DataSource.IsAnyValueChanged) Then
            Me.DataSource.Save()
        End If
    
        ' Mark the record as changed. It will reset the record when page is redrawn.
        Me.DataChanged = True
        Me.ResetData = True

    End Sub


    Public Overridable Sub GetUIData()
          
        GetRoleName()

    End Sub

   
   
    Public Overridable Sub GetRoleName()
        Me.DataSource.Parse(Me.RoleName.Text, BaseRoleTable.RoleName)
    End Sub
    
   
    Public Overridable Function CreateWhereClause() As WhereClause
    
        ' Optimization: Set the InnerFilter for the master query to filter out rows from joins
        ' which will be excluded by the where clause.
        RoleTable.Instance.InnerFilter = Nothing
        ' The table's InnerFilter is shared through RoleTable.Instance and is cleared so that a
        ' filter from an earlier query does not narrow this one.
        Dim wc As WhereClause = New WhereClause()
        Dim isDeepLinked As Boolean = False ' Is this in a deep linking mode?
    
        ' ----------------
        ' Check if the page is using query string to pass the record(s) information
        ' and if the encrypted parameter is available
        ' ----------------
        Dim qs As String = Me.Page.Request.QueryString("Role")
        ' Returning Nothing here is what makes LoadData start a new role.
        If qs Is Nothing OrElse qs.Trim = "" Then
            Return Nothing
        End If
        
        ' The Role parameter is expected to be encrypted. A value that cannot be decrypted is
        ' treated like a missing parameter, and LoadData then binds a new empty record.
        qs = Me.Page.Decrypt(qs)
        
        
        If qs Is Nothing OrElse qs.Trim = "" Then
            ' The query string can not be deciphered, so return nothing and let the page figure out
            ' that the parameters in the query string are not valid.
            Return Nothing
        End If
        
    
        ' ----------------
        ' We are typically in a deep linking mode if we get to this point of the code.
        ' ----------------
    
                
        HttpContext.Current.Session("QueryString in Add-Role-Mobile") = qs
    
        ' An XML key from a search page binds by primary key only. Any other decrypted value is
        ' used directly as the RoleID.
        If KeyValue.IsXmlKey(qs) Then
            ' ----------------
            ' This page was accessed by a link from the Search page of this table or a related table.
            ' Bind only to the primary key of this table and ignore all other parameters in the query string.
            ' ----------------
            Dim pkValue As KeyValue = KeyValue.XmlToKey(qs)
    
            wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseRoleTable.RoleID))
            Return wc
        End If
    
        
        wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, qs)
        Return wc
            
    End Function
     
    
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
         
    
        ' Optimization: Set the InnerFilter for the master query to filter out rows from joins
        ' which will be excluded by the where clause.
        RoleTable.Instance.InnerFilter = Nothing
        Dim appRelativeVirtualPath As String
        Dim isSessionClear As Boolean = False
        Dim wc As WhereClause = New WhereClause
    
        appRelativeVirtualPath = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        Return wc
    
        
    End Function
    
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
           
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
            
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
    
        If (stripHtml) Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
            
        Dim indexMatchedString As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim beginningOfAddress As String = ""
        Dim wordStartsWithPrefix As Boolean = False
        Dim matchAll As Boolean = False
        
        ' Following code is used to find the string that starts with the word provided in prefixText
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And (indexMatchedString <> 0) Then 'founded string not begin with searched string
            ' The word separators are joined to the prefix as a regex pattern, so they must be
            ' valid regex syntax and cannot be plain literal text.
            Dim regex1 As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
    
            If regex1.IsMatch(resultItem) Then    'find 1. val
                indexMatchedString = regex1.Match(resultItem).Index
                wordStartsWithPrefix = True
            End If
                
            
            If indexMatchedString >= 0 AndAlso (resultItem.Chars(indexMatchedString).ToString() <> " ") Then
                Dim regex2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                                                ' \S*      any nonwhitespace character: [^ \f\n\r\t\v]
                                                '\S        matches any non-whitespace character
                                                ' [^ \f\n\r\t\v]
                                                ' \t	tab (HT/TAB), same as \u0009
                                                ' \n	newline (LF), same as \u000A
                                                ' \v	vertical tab (VT), same as \u000B
                                                ' \f	form feed (FF), same as \u000C
                                                ' \r	carriage return (CR), same as \u000D
    
                If regex2.IsMatch(resultItem) Then  ' find 2. val
                    indexMatchedString = regex2.Match(resultItem).Index
                    wordStartsWithPrefix = True
                End If
            End If
        End If
        
    
        ' Variable which denotes that we have find the matched string
        If (indexMatchedString = 0) Or wordStartsWithPrefix Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then 'searched text is the begin of the different words or anywhere in string
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then   'indicates, atbeginningofmatchedstring
                Dim Beginning1 As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase) 'if DisplayText set to atbeginningofmatchedstring, get 3. val
    
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then  'search is anywhere in string
                    If Beginning1.IsMatch(resultItem) Then
                        indexMatchedString = Beginning1.Match(resultItem).Index
                        wordStartsWithPrefix = True 'find 3. val
                    End If
                End If
    
                ' When the rest of the item from the match fits within columnLength, it is used as
                ' it is. Otherwise the suggestion is cut to whole words so that no word is split.
                If (Len(resultItem) - indexMatchedString <= columnLength) Then
                    If indexMatchedString = 0 Then
                        beginningOfAddress = resultItem
                    Else
                        beginningOfAddress = resultItem.Substring(indexMatchedString)
                    End If
                Else ' just keeps the columnLength letters
                    beginningOfAddress = StringUtils.GetSubstringWithWholeWords(resultItem, indexMatchedString, indexMatchedString + columnLength, StringUtils.Direction.Forward)
                End If
                        
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then 'indicates, inmiddleofmatchedstring
                            
                ' CType rounds to even on a .5 result, so a columnLength of 15 gives 8, and a
                ' columnLength of 20 gives 10.
                Dim indexColumnLength As Integer = CType(columnLength / 2, Integer) 'half of the columnLength searched texts begins with indexColumnLength
                If Len(resultItem) <= columnLength Then 'Fits the label whole string
                    beginningOfAddress = resultItem
                ElseIf ((indexMatchedString + Len(prefixText)) >= (Len(resultItem) - 1)) Or ((Len(resultItem) - indexMatchedString) < indexColumnLength) Then
                    'matched string is the one of the last given columnLength alphnumeric characters of string
                    beginningOfAddress = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf indexMatchedString <= indexColumnLength Then ' matched string is the one of the first given columnLength alphnumeric characters of string
                    beginningOfAddress = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else ' matched string is between the first and last given columnLength alphnumeric characters of string
                    ' Centres a columnLength window on the match. With a 50-character item, a
                    ' match at 25 and a columnLength of 20, the window runs from 15 to 35 and is
                    ' widened or narrowed to whole words.
                    beginningOfAddress = StringUtils.GetSubstringWithWholeWords(resultItem, indexMatchedString - indexColumnLength, indexMatchedString - indexColumnLength + columnLength, StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then ' indicates, atendofmatchedstring
                Dim End1 As Regex = New Regex("\s", RegexOptions.IgnoreCase) 'white character
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexMatchedString, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexMatchedString + 1) Else endOfMatch = indexMatchedString + 1
                If End1.IsMatch(resultItem, endOfMatch) Then
                    ' Extends the suggestion to the next whitespace after the end of the match, so the
                    ' matched word is shown complete. Without any later whitespace, the suggestion
                    ' runs to the end of the item.
                    indexMatchedString = End1.Match(resultItem, endOfMatch).Index 'last white character that byond the indexMatchedString
                Else
                    indexMatchedString = resultItem.Length 'to return only prefixText
                End If
                'if such characters not given return prefixText
                If (indexMatchedString > Len(resultItem)) Then
                    indexMatchedString = Len(resultItem)
                End If
                'get last columnLength characters
                'if indexMatchedString is less then or equal of columnLenght then return resultItem(0 ... indexMatchedString)
                If (indexMatchedString <= columnLength) Then
                    beginningOfAddress = resultItem.Substring(0, indexMatchedString)
                Else 'Take last given columnLength characters
                    beginningOfAddress = StringUtils.GetSubstringWithWholeWords(resultItem, indexMatchedString - columnLength, indexMatchedString, StringUtils.Direction.Backward)
                End If
            End If
                    
            'Check if still have a match
            Dim searchString As Integer = beginningOfAddress.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' Trimming to whole words can drop the matched text. Such a result is not offered as a
            ' suggestion.
            If searchString < 0 Then
                Return False
            End If
            ' replace only starting NewLine and beginning 
            ' remove potential NewLine
            Dim nlRegex As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newlinePosStart As Integer = -1
            If nlRegex.IsMatch(beginningOfAddress, searchString) Then
                newlinePosStart = nlRegex.Match(beginningOfAddress, searchString).Index
            End If
    
            If newlinePosStart > -1 Then
                ' Cuts at the first newline after the match starts, so a multi-line value yields
                ' only text up to the end of the line that matched.
                beginningOfAddress = beginningOfAddress.Substring(0, newlinePosStart)
            End If
                
            Dim nlRegexRtoL As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim newlinePosEnd As Integer = -1
            If nlRegexRtoL.IsMatch(beginningOfAddress, searchString) Then
                newlinePosEnd = nlRegexRtoL.Match(beginningOfAddress, searchString).Index
            End If
    
            If newlinePosEnd > -1 Then
                ' Removes everything up to and including the last newline before the match, so
                ' only the line holding the match is kept. With "Senior" + vbLf + "Developer" and
                ' prefix "dev", searchString is 7, the right-to-left search finds the newline at
                ' 6, and "Developer" remains.
                beginningOfAddress = beginningOfAddress.Substring(newlinePosEnd + nlRegexRtoL.Match(beginningOfAddress, searchString).Length)
            End If
       
            ' make sure we add a value that doesn't already exist in the list of suggestions
            If (beginningOfAddress IsNot Nothing AndAlso beginningOfAddress.Length <> 0 AndAlso Not resultList.Contains(beginningOfAddress)) Then
                resultList.Add(beginningOfAddress)
                matchAll = True
            End If
        End If
    
        Return matchAll
    End Function
    
      
    
    Public Overridable Sub Validate()
    
        ' Add any validation code. 
        ' Validation failures should be logged using: Me.Page.ErrorOnPage = True
    
    
    End Sub

    Public Overridable Sub Delete()    
        ' A record that was never saved has no row to delete.
        If Me.IsNewRecord Then
            Return
        End If
        ' Relies on DataBind having stored RecordUniqueId as an XML key.
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BaseRoleTable.DeleteRecord(pk)
    
        
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            ' Reloading is skipped when the page has an error, so the user's invalid input stays
            ' in the form and is not overwritten from the database.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors are shown as a script alert and not raised, so the page still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            ' The transaction is ended in Finally, so it is closed even when loading or binding
            ' fails.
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

        ' View state stores the flag as "True" or "False". A missing or empty entry leaves
        ' IsNewRecord unchanged.
        Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' IsNewRecord and CheckSum are written before the base call so they are included in the
        ' saved view state.
        Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        Me.ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function

    
    Public Overridable Sub SetCancelButton()
    
    End Sub

    
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
         	
        Dim url As String = ""
        Dim shouldRedirect As Boolean = True
		
        Try
            ' A target parameter means the page was opened as a popup, which is closed by script
            ' instead of redirecting back.
            If (Me.Page.Request("target") <> "") Then
                shouldRedirect = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
    
         
        Catch ex As Exception
            ' After an error the user stays on the page to see the alert.
            shouldRedirect = False
            Me.Page.ErrorOnPage = True
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        
        End Try
    
        If shouldRedirect Then
            ' The flag is set before RedirectBack.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()    
        End If
      
    End Sub

  
    Protected Overridable Sub RoleName_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 

    End Sub
#End Region

#Region "Section 3: Public properties for externally available control values."


    Private _PreviousUIData As Hashtable = New Hashtable

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property

    Public Property RecordUniqueId() As String
        Get
            ' Kept in view state so the record key survives postbacks without reading the query
            ' string again.
            Return CType(Me.ViewState("BaseRoleRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseRoleRecordControl_Rec") = value
        End Set
    End Property

    Public Property DataSource() As RoleRecord
        Get
            Return CType(Me._DataSource, RoleRecord)
        End Get
        Set(ByVal value As RoleRecord)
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
            If (Me.PageSize > 0) Then
                ' Rounds up for a final partial page. With 45 records and a page size of 20, this
                ' gives 3 pages. PageSize must be set first, because with a page size of 0
                ' TotalPages is left unchanged.
                Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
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

#End Region

#Region "Section 4: Helper properties for accessing child controls."

    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    Public ReadOnly Property RoleName() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    Public ReadOnly Property RoleNameLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
               
    ' Property for the title 		
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)	
        End Get					
    End Property
    
#End Region

#Region "Section 5: Helper functions for processing the URL."

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt as boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function 

    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function 

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As RoleRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' Ignore errors 
        End Try
        
        ' Ignoring errors from GetRecord leaves rec as Nothing. Only a URL with {…} placeholders
        ' needs a record, so only that case raises the localized error.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

 

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As RoleRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' Ignore errors 
        End Try
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            ' Without session values, the five-argument overload is called with False.
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

    Public Overridable Function GetRecord() As RoleRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        ' Never returns Nothing. A blank record stands in when no data source is bound and no
        ' record key is stored.
        Return New RoleRecord()
        
    End Function


#End Region

#Region "Section 6: Helper function to get the page."

    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Assumes the control is hosted on a BaseApplicationPage. Any other page type fails
            ' this cast.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property   

   
#End Region
	
End Class

#End Region

End Namespace
