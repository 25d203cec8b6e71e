#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.MiscUtils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Role

#Region "Section 1: Do not modify this section."

''' <summary>
''' Record control for one RoleRecord on the Show-Role page. It loads the record by RecordUniqueId
''' or the URL "Role" parameter, shows its name, saves the nested user-role table and redirects to
''' the edit page.
''' </summary>
Public Class BaseRoleRecordControl 
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Exposes the overridable EvaluateFormula as a delegate so formula evaluation can call back
    ''' into this control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Event handlers are not kept across postbacks, so the handler is attached on every Load.
        ' DialogEditButton must exist by then, or AddHandler fails.
        AddHandler DialogEditButton.Click, AddressOf DialogEditButton_Click

    End Sub

#End Region

#Region "Helper Functions"

    Public Overridable Sub LoadData()
        ' Load current record from the database. Since all the UI components on this control are within the scope of a Record
        ' it is not enough that we load the record because the underlying schema may not even have a single column common with 
        ' Parent, e.g. a search result on EmployeeTable can have JobTitleRecord as a Parent. Therefore we must load the 
        ' underlying table's current record too i.e. EmployeeRecord.
        ' The following code generically loads current record of the underlying table by using the primary key in the URL.
        ' If a table has more than one primary key, additional URL parameters must be added below using the same pattern.
        If Not (RecordUniqueId Is Nothing) AndAlso Not (RecordUniqueId.Trim = "") Then
            ' Once RecordUniqueId is set, by DataBind after a created record or restored from view
            ' state, the URL is not read again. In that case the detail panel visibility is left
            ' as it was.
            DataSource = BaseRoleTable.GetRecord(RecordUniqueId, True)
            Return
        End If

        Dim pnlDetail As Panel
        Dim recList() As RoleRecord
        Dim wc As WhereClause = CreateWhereClause()
        pnlDetail = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), Panel)
        If pnlDetail IsNot Nothing Then pnlDetail.Visible = True

        ' An empty RoleRecord keeps DataSource non-null so DataBind still shows default values.
        ' Hiding the panel makes SaveData return before saving this empty record.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            ' Optimization: Don't run the query if we know in advance that no records will be returned.
            DataSource = New RoleRecord()
            If pnlDetail IsNot Nothing Then pnlDetail.Visible = False
            Return
        End If

        ' Retrieve the record from the database.
        recList = BaseRoleTable.GetRecords(wc, Nothing, 0, 2)
        ' On no match, DataSource is not replaced. The panel is hidden, which also makes SaveData
        ' skip both this record and the user-role table.
        If recList.Length = 0 Then
            wc.RunQuery = False
            If pnlDetail IsNot Nothing Then pnlDetail.Visible = False
            Return
        Else
            ' Only the first returned record is used. It is read again by its own key.
            DataSource = BaseRoleTable.GetRecord(recList(0).GetID.ToXmlString(), True)
        End If
    End Sub


  
    Public Overrides Sub DataBind()
        ' The DataBind method binds data to the User Interface (UI) elements (components).
        ' For example, the following code binds the UI Label component called 
        ' "FirstNameLabel" on the record control to the "FirstName" column
        ' in the Employee table.
        ' 
        ' FirstNameLabel.Text = Format(DataSource.FirstName)
        '
        ' However, the code to bind data to each UI element is already written in the 
        ' Set methods below. Note that each of the following called Set methods is
        ' within a section marked with a descriptive comment.
        ' Therefore there is no need to add extra code here.
        
        MyBase.DataBind()
        Me.ClearControlsFromSession()
  
        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' When there is no record, IsNewRecord, RecordUniqueId and the user-role table are
            ' left untouched.
            Return
        End If

        ' This is where you set the UI elements to the values from the database.
        
        SetRoleName()
        SetRoleNameLabel()
        SetDialogEditButton()

        ' Set IsNewRecord value from the DataSource.
        Me.IsNewRecord = True
        ' A created record stores its key in RecordUniqueId, so later LoadData calls read it by ID
        ' instead of the URL.
        If DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Not Me.DataSource.GetID Is Nothing Then Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
        
        Dim SectionUserRoleTableControl As UserRoleTableControl            
        Dim RenderUserRoleTableControl As Boolean = False
                
        SectionUserRoleTableControl =  CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
        ' If the SectionUserRoleTableControl table is in a replaced Control, then it's Visibility is determined on the ReplacementCondition attribute.
        ' For table in the Page: Rendering is determined on the Rendering Option attribute and by the Visibility property of the table.
        ' For table in the Section: Rendering is determined on the Rendering Option attribute and by the Visibility property of the table or section.
        If (RenderUserRoleTableControl OrElse Page.IsPageRefresh) Then
            SectionUserRoleTableControl.ResetControl()
        End If
        
        Page.SetControl("UserRoleTableControl")
        
    End Sub
    
 
        
    Public Overridable Sub SetRoleName()
        ' Set the RoleName Label control on the RoleRecord Record.
        
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.RoleNameSpecified Then

            ' The formatted name is HTML-encoded because a Literal writes its text without
            ' encoding.
            Dim formattedValue As String = Me.DataSource.Format(BaseRoleTable.RoleName)
            formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
            Me.RoleName.Text = formattedValue

        Else
        
            Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
        
        End If

        ' An empty name still renders as a non-breaking space rather than nothing.
        If Me.RoleName.Text Is Nothing OrElse Me.RoleName.Text.Trim = "" Then Me.RoleName.Text = "&nbsp;"

    End Sub
    Public Overridable Sub SetRoleNameLabel()
        
    End Sub
    Public Overridable Sub ResetControl()
    
    End Sub

  
  Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

        If e Is Nothing Then e = New FormulaEvaluator()

        ' Variables are cleared on every call so a reused evaluator cannot keep values from an
        ' earlier formula.
        e.Variables.Clear()

        If Not variables Is Nothing Then
            Dim iter As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While iter.MoveNext
                e.Variables.Add(iter.Current.Key, iter.Current.Value)
            Loop
        End If

        ' Without an explicit record, formulas run against this control's DataSource.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        
        e.CallingControl = Me
                
        Dim objValue As Object = e.Evaluate(formula)
        
        ' A null result becomes an empty string rather than an error.
        If objValue Is Nothing Then Return ""

        ' The format is applied only when the formula has no "Format(" call of its own, so the
        ' value is not formatted twice.
        If Not String.IsNullOrEmpty(format) Then
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(objValue, format)
            End If
        End If

        Return objValue.ToString()
        
    End Function
    
    
    ''' <summary>
    ''' The shorter overloads pass includeDS True unless it is given, and Nothing for the evaluator,
    ''' so a new FormulaEvaluator is created.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean) As String
        
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                ByVal format As String, _
                                ByVal variables As IDictionary(Of String, Object)) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                            ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                        ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                        ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                  ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

    End Function

    
  
    Public Overridable Sub RegisterPostback()
    End Sub
 
    ''' <summary>
    ''' The order matters. The record is reloaded first, hidden or missing records are skipped,
    ''' validation runs before UI values are copied, and the record is written only when something
    ''' changed.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' The SaveData method contains code for saving the user input back to the database.
        ' However, the code to save each field is already written in the following Get 
        ' methods (each in a section marked with comments). Therefore, there is no need to add 
        ' any extra code here.

        ' Lets make sure that there is a record to save.
        LoadData()

        ' Only save if we are not in a panel that could be hidden.
        Dim pnl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleRecordControlPanel"), Panel)
        ' A hidden panel means LoadData found no record. Returning here also skips the
        ' UserRoleTableControl save below.
        If Not IsNothing(pnl) AndAlso Not pnl.Visible Then Return

        ' Make sure that the DataSource is initialized.
        If IsNothing(Me.DataSource) Then
            Return
        End If
        
        ' Validate the data before saving.
        Me.Validate()
        
        ' Call the Set methods for each controls on the panel
        GetUIData()

        ' RoleName is a display-only Literal and GetRoleName reads nothing back. This condition
        ' therefore stays false unless an override changes record values.
        If Me.DataSource.IsAnyValueChanged Then
            ' Save the values in the control to the underlying record.
            ' Note: If you have big data in your project you may encounter OutOfMemoryException
            ' thrown by the CLR. See http://msdn.microsoft.com/en-us/library/t2ghe5k6(VS.71).aspx
            ' for more details.
            Me.DataSource.Save()
        End If

        ' Both flags make Control_PreRender reload and rebind this control after the save.
        Me.DataChanged = True
        Me.ResetData = True
        Dim SectionUserRoleTableControl As UserRoleTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)        
        ' The user-role rows are saved after the role record, so they see any change saved above.
        SectionUserRoleTableControl.SaveData()                
        
    End Sub

    Public Overridable Sub GetUIData()
       GetRoleName()
    End Sub
      
    Public Overridable Sub GetRoleName()


    End Sub

    Public Overridable Function CreateWhereClause() As WhereClause
    ' This CreateWhereClause is used for loading the current record.
    ' Since the default mode of the Record control is to Edit the 
    ' existing record, the where clause is used to determine which record to 
    ' load based on the input parameters (e.g. ID in the URL).
    ' However, in other modes (e.g. copy or new), this method is either (1) not used
    ' in the load data method or (2) ignored within the load data method. 
    ' In these cases the load data method must determine how to load the data.

    ' Therefore, you can put your own code here to change the where clause 
    ' depending on your scenario.
    
        RoleTable.Instance.InnerFilter = Nothing 
        Dim wc As WhereClause = New WhereClause()
        Dim ctxParam As String
        Dim ctxVal As String
        Dim isPopulateContext As Boolean = False

        ' Retrieve the record id from the URL parameter.
        Dim Role As String = Page.Decrypt(Page.Request.QueryString("Role"))

        ' A missing or blank "Role" parameter stops the page with a localized error that names the
        ' parameter.
        If Role Is Nothing OrElse Role.Trim() = "" Then
            Throw new Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Role"))
        End If
        ' The decrypted parameter is kept in session under "QueryString in Show-Role".
        HttpContext.Current.Session("QueryString in Show-Role") = Role        
        ' An XML key is unpacked to its RoleID value; any other text is compared to RoleID as it
        ' is.
        If KeyValue.IsXmlKey(Role) Then
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Role)
        
            wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseRoleTable.RoleID))
      Else
        ' Handling for simple URL parameters for backward compatablity
            
            wc.iAND(BaseRoleTable.RoleID, BaseFilter.ComparisonOperator.EqualsTo, Role)
      
      End If
        
        Return wc
    End Function
      
    ''' <summary>
    ''' No search, sort or filter conditions are added here, so the returned clause is empty.
    ''' </summary>
    Public Overridable Function CreateWhereClause(searchText As String, fromSearchControl As String, AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
        ' This CreateWhereClause() is used for loading the Search, Sort and Filter data in the Grid control.

        RoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

        Dim isCommonSearch As Boolean = False
        Dim isAdvancedSearch As Boolean = False
        Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")
        
        Return wc
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' By default, does not strip html tags from the output.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    ''' <summary>
    ''' Adds at most one entry to resultList. Returns True only when a new, non-empty string was
    ''' added. A duplicate, a cut string without the match, or a prefix that fails the search mode
    ''' all return False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' This function formats AutoTypeAhead suggestions for inclusion in the results list. It
        ' imposes the text selected in the Properties as to where the found text should appear in the results
        ' and returns only the text specified in the column length that is specified to appear in the suggestions list, not
        ' the entire stored value that contains the matched text possibly.
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Set Initial Variables
        Dim iIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim returnString As String = ""
        Dim bWordBoundary As Boolean = False, bFound As Boolean = False
     
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And iIndex <> 0 Then
            ' Deal with WordsStartingWithSearchString according to the word separators and get iIndex to the place 
            ' where the search string is
            Dim r1 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If r1.IsMatch(resultItem) Then
                iIndex = r1.Match(resultItem).Index
                bWordBoundary = True
            End If
            ' If the first letter of the match isn't blank, the first word of a match isn't being found. This is a special regular expression to cover this.
            If iIndex >= 0 AndAlso resultItem(iIndex).ToString <> " " Then
                Dim r2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If r2.IsMatch(resultItem) Then
                    iIndex = r2.Match(resultItem).Index
                    bWordBoundary = True
                End If
            End If
        End If

        ' A suggestion is produced only if the prefix starts the item, was found after a word
        ' separator, or the mode is "anywhereinstring".
        If iIndex = 0 Or bWordBoundary Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' Return the appropriate string if found
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' Create regular expression to find the beginning of the first matched word
                Dim r3 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase) 'beginning of first match's word
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso r3.IsMatch(resultItem) Then
                    iIndex = r3.Match(resultItem).Index
                    bWordBoundary = True
                End If
                ' Return the string starting at the beginning of the found text, adding whole words as possible
                If Len(resultItem) - iIndex <= columnLength Then
                    If iIndex = 0 Then
                        returnString = resultItem
                    Else
                        returnString = resultItem.Substring(iIndex)
                    End If
                Else
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex, iIndex + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' Return the string in the middle of the found text, adding whole words as possible
                Dim iHalfWay As Integer = columnLength / 2  ' In half of column length

                If Len(resultItem) <= columnLength Then
                    ' More column space than result, return whole result
                    returnString = resultItem
                ElseIf iIndex + Len(prefixText) >= Len(resultItem) - 1 Or Len(resultItem) - iIndex < iHalfWay Then
                    ' The found text was at the end of the string, return the end of the string
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf iIndex <= iHalfWay Then
                    ' The found text is found near the beginning of the string, return the beginning of the string
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    ' The found text was in the middle, get the hit in the middle
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex - iHalfWay, iIndex - iHalfWay + columnLength, StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' Display the found text at the end of the result string, adding whole words as possible
                Dim r1 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Get the end of the word of the found string
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(iIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), iIndex + 1) Else endOfMatch = iIndex + 1
                If r1.IsMatch(resultItem, endOfMatch) Then
                    iIndex = r1.Match(resultItem, endOfMatch).Index
                Else
                    iIndex = resultItem.Length
                End If

                ' Adjust the length if necessary
                If iIndex > Len(resultItem) Then
                    iIndex = Len(resultItem)
                End If

                ' Return the substring
                If iIndex <= columnLength Then
                    returnString = resultItem.Substring(0, iIndex)
                Else
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, iIndex - columnLength, iIndex, StringUtils.Direction.Backward)
                End If
            End If

            ' Remove all newline characters now that the substrings have been taken out.
            Dim iNewlineIndex As Integer = returnString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If iNewlineIndex < 0 Then
                Return False
            End If

            ' Remove all extra characters from the prefixText after the first occurrence of a newline.
            Dim checkForNewLine As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim firstNewLineAfterPrefixTextIndex As Integer = -1
            If checkForNewLine.IsMatch(returnString, iNewlineIndex) Then
                firstNewLineAfterPrefixTextIndex = checkForNewLine.Match(returnString, iNewlineIndex).Index
            End If
            If firstNewLineAfterPrefixTextIndex > -1 Then
                returnString = returnString.Substring(0, firstNewLineAfterPrefixTextIndex)
            End If

            ' Remove all extra characters from the start of the string to the last occurence of a newline.
            Dim checkForNewLineFromEnd As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim lastNewLineBeforePrefixTextInd As Integer = -1
            If checkForNewLineFromEnd.IsMatch(returnString, iNewlineIndex) Then
                lastNewLineBeforePrefixTextInd = checkForNewLineFromEnd.Match(returnString, iNewlineIndex).Index
            End If
            If lastNewLineBeforePrefixTextInd > -1 Then
                returnString = returnString.Substring(lastNewLineBeforePrefixTextInd + checkForNewLineFromEnd.Match(returnString, iNewlineIndex).Length)
            End If

            If Not String.IsNullOrEmpty(returnString) Then
                If Not resultList.Contains(returnString) Then
                    resultList.Add(returnString)
                    bFound = True
                End If
            End If
        Else
            Return False
        End If
        Return bFound
    End Function
    Public Overridable Sub Validate()
        
         
    End Sub
 
    ''' <summary>
    ''' Nothing is deleted for a new record. Otherwise RecordUniqueId must hold an XML key.
    ''' </summary>
    Public Overridable Sub Delete()
        ' Delete the current record from the database.
        If (Me.IsNewRecord) Then
            Return
        End If

        Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        BaseRoleTable.DeleteRecord(pk)
    End Sub


    ''' <summary>
    ''' Load and bind run inside one transaction. Errors become a script alert instead of
    ''' propagating, and EndTransaction always runs.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' This event occurs just before the record loads/reloads the data.
        ' If a record retains its state between round trips, the DataChanged
        ' property would be set to false. In this Is Not a Postback
        ' (it Is Not in a round-trip), the record will always reload its data.
        ' In this Is a Postback, the record will reload only if DataChanged Is
        ' set to True i.e. some data has been changed.

        Try
            BaseClasses.Utils.DbUtils.StartTransaction
            RegisterPostback()
            ' After an error the data is not reloaded, so the values the user entered stay on
            ' screen.
            If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                LoadData()
                DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction
        End Try

    End Sub
    Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

  
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

    End Sub
    
    ''' <summary>
    ''' Empty view state values are ignored, so IsNewRecord and CheckSum keep their current values.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        Dim isNewRecordText As String = ViewState("IsNewRecord")
        If Not (isNewRecordText Is Nothing) AndAlso (isNewRecordText.Trim <> "") Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
        Dim myCheckSum As String = ViewState("CheckSum")
        If Not (myCheckSum Is Nothing) AndAlso (myCheckSum.Trim <> "") Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' IsNewRecord and CheckSum are stored before the base state is saved, so they return through
    ''' LoadViewState on the next postback.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()
    End Function
    

#End Region

#Region "Public Methods."


  
    Public Overridable Sub SetDialogEditButton()
    End Sub
    ' event handler for Button with Layout
    Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' {PK} is replaced with this record's key by ModifyRedirectUrl, with encryption requested.
        Dim url As String = "../Role/Edit-Role.aspx?Role={PK}"

        ' RedirectStyle from the current request is carried over to the edit page.
        If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
       
        Dim shouldRedirect As Boolean = True
        Dim appRelativeVirtualPath As String = ""
        
        ' If building the URL fails, the transaction is rolled back, ErrorOnPage stops PreRender
        ' from rebinding, an alert is shown and no redirect happens.
        Try
            BaseClasses.Utils.DbUtils.StartTransaction
            url = Me.ModifyRedirectUrl(url, "",True)
            url = Page.ModifyRedirectUrl(url, "",True)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = false
            Page.ErrorOnPage = True
    
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)     
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction
        End Try
        If shouldRedirect Then
            Page.ShouldSaveControlsToSession = True
            ' This runs after Finally, so the transaction is already ended before
            ' Response.Redirect stops the page.
            Me.Page.Response.Redirect(url)
        End If
    End Sub
   
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    Private _PreviousUIData As Hashtable = New Hashtable
    
    ''' <summary>
    ''' Kept in view state so the record identity survives postbacks.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseRoleRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseRoleRecordControl_Rec") = value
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

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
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
            ' TotalPages is updated only when PageSize is above zero, so PageSize must be set
            ' first. For example, 45 records with PageSize 10 gives 5 pages.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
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
  
    Public ReadOnly Property DialogEditButton() As ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), ImageButton)
        End Get
    End Property

    Public ReadOnly Property RoleName() As Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), Literal)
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
    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
       Return Page.EvaluateExpressions(url, arg,bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
       Return Page.EvaluateExpressions(url, arg,bEncrypt, Me, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
       Dim rec As RoleRecord = Nothing
       Try
          rec = Me.GetRecord
       Catch ex As Exception
       End Try
       
       ' Placeholders need a record. Errors from GetRecord are swallowed, so a URL without "{"
       ' still works when no record is available.
       If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then 
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
       End If
       
       Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
         Dim rec As RoleRecord = Nothing
         Try
            rec = Me.GetRecord
         Catch ex As Exception
         End Try
         
         If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then 
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
         End If
         
         ' When includeSession is False, it is passed on as an explicit False argument.
         If includeSession
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
         Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
         End If
    End Function

    ''' <summary>
    ''' Lookup order is the loaded DataSource, then a fresh read by RecordUniqueId. If neither is
    ''' available, it throws a localized error.
    ''' </summary>
    Public Overridable Function GetRecord() As RoleRecord
        If Not (Me.DataSource Is Nothing) Then
            Return Me.DataSource
        End If
        
        If (Not Me.RecordUniqueId Is Nothing) Then
            Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        
    End Function

    ''' <summary>
    ''' Hides the base Page with a typed BaseApplicationPage. The cast fails if the control is
    ''' hosted on any other page type.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

End Class
   
End Namespace
